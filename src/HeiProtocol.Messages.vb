Partial Public Class HeiProtocol

    ' A request's data: message type, module, command, then the command's data. A reply's data:
    ' the message type, a 2-byte status (RetCode), then the data.
    Public Enum MsgType As Byte
        IDRC = 1        'read command
        IDWC = 2        'write command
        IDRVER = 3      'read version
    End Enum

    Public Enum MSD As Byte
        BASE = &H10     'the I/O base itself
    End Enum

    Public Enum BaseIRCs As Byte
        BDEF = 1        'base definition
        IORC = 2        'I/O read
        STPDATA = 3     'setup data, followed by the 2-byte DataType
    End Enum

    Public Enum BaseIOWCs As Byte
        IOWC = 1        'I/O write, followed by the slots' output data
    End Enum

    Public Enum CmdInfo
        OFFSET_SIZE = 0
        OFFSET_STS = 1
        DATA_OFFSET = 3
    End Enum

    Public Enum RetCode As UShort
        OK = 0
    End Enum

    Public Enum HEIConfigBlockType As Byte
        SlotModuleIOData = VarDataCode.BeginSlot
    End Enum

    Private Const CMaxSlots As Integer = 64
    Private Const CNullSlot As Integer = 0
    Private Const CDefBufferSize As Integer = 2048
    ' A reply's header: packet code (2 bytes), data length, sequence number, CRC (2 bytes each).
    Private Const CHdrLen As Integer = 8
    Private Const CHdrFromLen As Integer = 1
    Private Const CVarDataSize As Integer = 2

    ' Multi-byte values are little-endian.
    Public Shared Function BytesToUI16(ByVal Buffer As Byte(), ByVal Index As Integer) As UInt16
        Return BitConverter.ToUInt16(Buffer, Index)
    End Function

    Public Shared Function UI16ToBytes(ByVal Value As UInt16) As Byte()
        Return BitConverter.GetBytes(Value)
    End Function

    Public Shared Function BytesToInt32(ByVal Buffer As Byte(), ByVal Index As Integer) As Integer
        Return BitConverter.ToInt32(Buffer, Index)
    End Function

    ''' <summary>The bytes as dotted decimal numbers, as an IP address is written.</summary>
    Public Shared Function BytesToString(ByVal Buffer As Byte()) As String
        Return String.Join(".", Buffer)
    End Function

End Class
