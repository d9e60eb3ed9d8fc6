''' <summary>
''' Byte-backed antenna codes and integer-backed RFID tag protocol identifiers.
''' </summary>
Public Enum Antenna As Byte
    ANTENNA1 = 160
    ANTENNA2 = 176
    ANTENNA3 = 192
    ANTENNA4 = 208
    ANTENNA5 = 161
    ANTENNA6 = 177
    ANTENNA7 = 193
    ANTENNA8 = 209
End Enum

Public Enum RFIDProtocol As Integer
    EPCClass0 = 0
    EPCClass1 = 1
    EPCGen2 = 2
    ISO180006B = 3
    Unknown = 4
    ''' <summary>
    ''' GEN2 aliases EPCGen2, so both names share the value 2 and compare equal.
    ''' </summary>
    GEN2 = EPCGen2
    IPX256 = 5
    IPX64 = 6
End Enum
