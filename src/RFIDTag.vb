' Holds one RFID tag read: its raw bytes, protocol, a text ID built by formatting each byte, and
' its first and last read times. The reader picks one of three filled constructors by what it has:
' an antenna, class0PlusData, or a Class 1 CRC and kill code. Antenna reads set one of four
' per-antenna flags, both at construction and later through ReRead, and FullDescription turns
' those flags into text kept in the description field. Equality looks only at the text IDs.
Option Strict On
Imports RenleTro.RFID.EPCglobal

Public Class RFIDTag
  Implements IEquatable(Of RFIDTag)
  ''' <summary>
  ''' The caller's array is stored by reference, not copied, so ToByteArray returns the same array
  ''' that was passed in.
  ''' </summary>
  Private tagContents As Byte()
  Private ID As String = ""

  Private tagProtocol As RFIDProtocol
  ''' <summary>
  ''' Both times are taken when the object is created; ReRead and the LastRead setter change only
  ''' the last time, so FirstRead always reflects creation.
  ''' </summary>
  Private firstReadTime As DateTime = DateTime.Now
  Private lastReadTime As DateTime = DateTime.Now

  Private antCell As Antenna
  Private antE As String = ""

  ''' <summary>
  ''' One flag per antenna that has read the tag; they are set to True and never cleared, so they
  ''' gather every antenna seen across reads.
  ''' </summary>
  Private protSGTIN60 As Boolean
  Private protSGTIN64 As Boolean
  Private protSGTIN96 As Boolean
  Private protSGTIN198 As Boolean
  Private extCache As Byte()
  Private C0P As Byte()
  Private C1killCode As Byte
  Private C1crc As Int32

  Public Sub New()
    antE = ""
  End Sub

  Public Sub New(ByVal tagID As Byte(), ByVal protocol As RFIDProtocol, ByVal Ant As Antenna)
    tagContents = tagID
    tagProtocol = protocol
    antCell = Ant

    ' Sets the flag for the antenna that made the first read and seeds the description with that
    ' antenna's text. Any other Antenna value leaves the description empty.
    Select Case antCell
      Case Antenna.Antenna1
        protSGTIN60 = True
        antE = Holders.EmbeddedStringReader.ReadString(4233)
      Case Antenna.Antenna2
        protSGTIN64 = True
        antE = Holders.EmbeddedStringReader.ReadString(70522)
      Case Antenna.Antenna3
        protSGTIN96 = True
        antE = Holders.EmbeddedStringReader.ReadString(70530)
      Case Antenna.Antenna4
        protSGTIN198 = True
        antE = Holders.EmbeddedStringReader.ReadString(70538)
    End Select

    ' The ID is built by appending each byte, formatted with the same text, in array order; an
    ' empty array gives an empty ID, and tagID must not be Nothing because the loop enumerates it.
    For Each datum As Byte In tagID
      ID = ID & String.Format(Holders.EmbeddedStringReader.ReadString(70546), datum)
    Next
  End Sub

  ''' <summary>
  ''' No antenna is given here, so antCell keeps the enum's default value and no flag is set;
  ''' FullDescription then returns the empty description unless ReRead sets a flag later.
  ''' </summary>
  Public Sub New(ByVal tagID As Byte(), ByVal protocol As RFIDProtocol, ByVal class0PlusData As Byte())
    tagContents = tagID
    tagProtocol = protocol
    C0P = class0PlusData

    For Each datum As Byte In tagID
      ID = ID & String.Format(Holders.EmbeddedStringReader.ReadString(70546), datum)
    Next
  End Sub

  ''' <summary>
  ''' Like the class0PlusData constructor, this leaves every antenna flag unset and the description
  ''' empty.
  ''' </summary>
  Public Sub New(ByVal tagID As Byte(), ByVal protocol As RFIDProtocol, ByVal class1CRC As Int32, ByVal class1KillCode As Byte)
    tagContents = tagID
    tagProtocol = protocol
    C1crc = class1CRC
    C1killCode = class1KillCode

    For Each datum As Byte In tagID
      ID = ID & String.Format(Holders.EmbeddedStringReader.ReadString(70546), datum)
    Next
  End Sub

  Public ReadOnly Property FirstRead() As DateTime
    Get
      Return firstReadTime
    End Get
  End Property

  Public Property LastRead() As DateTime
    Get
      Return lastReadTime
    End Get
    Set(ByVal Value As DateTime)
      lastReadTime = Value
    End Set
  End Property

  Public ReadOnly Property Protocol() As RFIDProtocol
    Get
      Return tagProtocol
    End Get
  End Property

  Friend ReadOnly Property TagAntenna() As Antenna
    Get
      Return antCell
    End Get
  End Property

  ''' <summary>
  ''' For each set flag, this checks whether that antenna's seed text already appears in the
  ''' description and appends a second text only when it does not. The result is written back into
  ''' antE, so it persists across calls and across later ReRead calls.
  ''' </summary>
  Friend ReadOnly Property FullDescription() As String
    Get
      If protSGTIN60 Then
        If antE.IndexOf(Holders.EmbeddedStringReader.ReadString(4233)) = -1 Then antE = antE & Holders.EmbeddedStringReader.ReadString(70517)
      End If
      If protSGTIN64 Then
        If antE.IndexOf(Holders.EmbeddedStringReader.ReadString(70522)) = -1 Then antE = antE & Holders.EmbeddedStringReader.ReadString(70525)
      End If
      If protSGTIN96 Then
        If antE.IndexOf(Holders.EmbeddedStringReader.ReadString(70530)) = -1 Then antE = antE & Holders.EmbeddedStringReader.ReadString(70533)
      End If
      If protSGTIN198 Then
        If antE.IndexOf(Holders.EmbeddedStringReader.ReadString(70538)) = -1 Then antE = antE & Holders.EmbeddedStringReader.ReadString(70541)
      End If

      Return antE
    End Get
  End Property

  Public ReadOnly Property TagID() As String
    Get
      Return ID
    End Get
  End Property

  Public ReadOnly Property ToByteArray() As Byte()
    Get
      Return tagContents
    End Get
  End Property

  ''' <summary>
  ''' A new SGTIN96 is built from the text ID on every read, so the value always tracks ID and
  ''' nothing is cached.
  ''' </summary>
  Public ReadOnly Property SGTIN96Value() As String
    Get
      Dim tag96 As New SGTIN96(ID)
      Return tag96.GetEncodingString()
    End Get
  End Property

  Public ReadOnly Property Class0PlusData() As Byte()
    Get
      Return C0P
    End Get
  End Property

#Region " GS1 Class 1 tag information "

  Public ReadOnly Property Class1KillCode() As Byte
    Get
      Return C1killCode
    End Get
  End Property

  Public ReadOnly Property Class1CRC() As Int32
    Get
      Return C1crc
    End Get
  End Property

#End Region
  Public Overrides Function ToString() As String
    Return ID
  End Function

  ''' <summary>
  ''' Only the last read time and the flag of a recognised antenna change here; the description text
  ''' is not rebuilt until FullDescription is next read, and any other Antenna value updates just
  ''' the time.
  ''' </summary>
  Public Sub ReRead(ByVal lastread As DateTime, ByVal Ant As Antenna)
    lastReadTime = lastread

    Select Case Ant
      Case Antenna.Antenna1
        protSGTIN60 = True
      Case Antenna.Antenna2
        protSGTIN64 = True
      Case Antenna.Antenna3
        protSGTIN96 = True
      Case Antenna.Antenna4
        protSGTIN198 = True
    End Select
  End Sub
  Private Shared crc16Lookup As Int32() = New Int32() _
  {&H0000, &H1021, &H2042, &H3063, &H4084, &H50A5, &H60C6, &H70E7, _
   &H8108, &H9129, &HA14A, &HB16B, &HC18C, &HD1AD, &HE1CE, &HF1EF, _
   &H1231, &H210, &H3273, &H2252, &H52B5, &H4294, &H72F7, &H62D6, _
   &H9339, &H8318, &HB37B, &HA35A, &HD3BD, &HC39C, &HF3FF, &HE3DE, _
   &H2462, &H3443, &H420, &H1401, &H64E6, &H74C7, &H44A4, &H5485, _
   &HA56A, &HB54B, &H8528, &H9509, &HE5EE, &HF5CF, &HC5AC, &HD58D, _
   &H3653, &H2672, &H1611, &H630, &H76D7, &H66F6, &H5695, &H46B4, _
   &HB75B, &HA77A, &H9719, &H8738, &HF7DF, &HE7FE, &HD79D, &HC7BC, _
   &H48C4, &H58E5, &H6886, &H78A7, &H840, &H1861, &H2802, &H3823, _
   &HC9CC, &HD9ED, &HE98E, &HF9AF, &H8948, &H9969, &HA90A, &HB92B, _
   &H5AF5, &H4AD4, &H7AB7, &H6A96, &H1A71, &HA50, &H3A33, &H2A12, _
   &HDBFD, &HCBDC, &HFBBF, &HEB9E, &H9B79, &H8B58, &HBB3B, &HAB1A, _
   &H6CA6, &H7C87, &H4CE4, &H5CC5, &H2C22, &H3C03, &HC60, &H1C41, _
   &HEDAE, &HFD8F, &HCDEC, &HDDCD, &HAD2A, &HBD0B, &H8D68, &H9D49, _
   &H7E97, &H6EB6, &H5ED5, &H4EF4, &H3E13, &H2E32, &H1E51, &HE70, _
   &HFF9F, &HEFBE, &HDFDD, &HCFFC, &HBF1B, &HAF3A, &H9F59, &H8F78, _
   &H9188, &H81A9, &HB1CA, &HA1EB, &HD10C, &HC12D, &HF14E, &HE16F, _
   &H1080, &HA1, &H30C2, &H20E3, &H5004, &H4025, &H7046, &H6067, _
   &H83B9, &H9398, &HA3FB, &HB3DA, &HC33D, &HD31C, &HE37F, &HF35E, _
   &H2B1, &H1290, &H22F3, &H32D2, &H4235, &H5214, &H6277, &H7256, _
   &HB5EA, &HA5CB, &H95A8, &H8589, &HF56E, &HE54F, &HD52C, &HC50D, _
   &H34E2, &H24C3, &H14A0, &H481, &H7466, &H6447, &H5424, &H4405, _
   &HA7DB, &HB7FA, &H8799, &H97B8, &HE75F, &HF77E, &HC71D, &HD73C, _
   &H26D3, &H36F2, &H691, &H16B0, &H6657, &H7676, &H4615, &H5634, _
   &HD94C, &HC96D, &HF90E, &HE92F, &H99C8, &H89E9, &HB98A, &HA9AB, _
   &H5844, &H4865, &H7806, &H6827, &H18C0, &H8E1, &H3882, &H28A3, _
   &HCB7D, &HDB5C, &HEB3F, &HFB1E, &H8BF9, &H9BD8, &HABBB, &HBB9A, _
   &H4A75, &H5A54, &H6A37, &H7A16, &HAF1, &H1AD0, &H2AB3, &H3A92, _
   &HFD2E, &HED0F, &HDD6C, &HCD4D, &HBDAA, &HAD8B, &H9DE8, &H8DC9, _
   &H7C26, &H6C07, &H5C64, &H4C45, &H3CA2, &H2C83, &H1CE0, &HCC1, _
   &HEF1F, &HFF3E, &HCF5D, &HDF7C, &HAF9B, &HBFBA, &H8FD9, &H9FF8, _
   &H6E17, &H7E36, &H4E55, &H5E74, &H2E93, &H3EB2, &HED1, &H1EF0}


  ''' <summary>
  ''' Nothing returns &amp;HFFFF directly. An empty array skips the loop and returns the complement
  ''' of &amp;HFFFF masked to 16 bits, which is zero.
  ''' </summary>
  Private Shared Function CalculatePacketCRC(ByVal packet As Byte()) As Int32
    Dim crc As Int32 = &HFFFF
    If packet Is Nothing Then Return &HFFFF
    For Each c As Byte In packet
      ' Each byte picks a table entry with bits 8 to 15 of the running value XOR the byte, masked
      ' to 0..255, then XORs that entry into the value shifted left by 8. Bits above 15 never
      ' affect the index or the final masked result.
      crc = ((crc << &H8) Xor crc16Lookup(((crc >> &H8) Xor c) And &HFF))
    Next ' c
    ' The running value is inverted and masked, so only its low 16 bits are returned.
    Return (Not crc) And &HFFFF
  End Function

  ''' <summary>
  ''' The comparison is case-sensitive and uses only TagID. Two tags with the same ID are equal even
  ''' if their protocol, antenna flags or read times differ.
  ''' </summary>
  Public Overloads Function Equals(ByVal other As RFIDTag) As Boolean Implements IEquatable(Of RFIDTag).Equals
    Return (String.Compare(Me.TagID, other.TagID, False) = 0)
  End Function

End Class
