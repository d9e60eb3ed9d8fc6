' Declares the reader's public enumerations, a private table of command codes, an input-level
' callback delegate and small nested helper classes, and adds one method that builds a
' frequency-channel request. AntennaConfiguration holds per-antenna settings. ReceiveContext pairs
' a socket with its own receive buffer. FrameParser keeps an offset, a length and one reusable
' Packet of strength, quality and payload bytes, and Refresh resets that Packet for reuse. Array
' sizes, indexes and reset values come from the embedded data table at run time.
Partial Public Class RfidReader

#Region " Enumerations "
	Public Enum TagType As Byte
		ALL = 0
		CLASS0 = &H1
		CLASS1 = &H2
		GEN2 = &H4
		''' <summary>
		''' TyPe2Rfid is only an alias, so it and GEN2 both equal 4.
		''' </summary>
		TyPe2Rfid = GEN2
	End Enum

	''' <summary>
	''' Each size has two names: SMALL equals BIT_64 (0), and LARGE equals BIT_96 (16).
	''' </summary>
	Public Enum TagLength As Byte
		BIT_64 = 0
		BIT_96 = 16
		LARGE = BIT_96
		SMALL = BIT_64
	End Enum

	''' <summary>
	''' The flags combine, so ERASE_ID Or ERASE_DATA gives 3.
	''' </summary>
	<Flags()> _
	Public Enum EraseOptions As Byte
		ERASE_NONE = &H0
		ERASE_ID = &H1
		ERASE_DATA = &H2
	End Enum

	<Flags()> _
	Public Enum WriteOptions As Byte
		WRITE_NONE = &H0
		WRITE_ID = &H1
		WRITE_DATA = &H2
		WRITE_KILLCODE_3BYTE = &H4
		''' <summary>
		''' &amp;HC is &amp;H8 Or &amp;H4, so the 4-byte value also carries the 3-byte bit: (&amp;HC
		''' And &amp;H4) = &amp;H4, and a 3-byte flag test passes for both.
		''' </summary>
		WRITE_KILLCODE_4BYTE = &HC
		''' <summary>
		''' These aliases add no new bits: WRITE_NO_DATA is 1, verify-ID-and-data is 3, and
		''' no-verify-ID is 2.
		''' </summary>
		WRITE_NO_DATA = WRITE_ID
		WRITE_DATA_VERIFY_ID_AND_DATA = WRITE_ID Or WRITE_DATA
		WRITE_DATA_NO_VERIFY_ID = WRITE_DATA
	End Enum

	''' <summary>
	''' LastStatusCode values. A field read that finds no tag leaves the status at NoTag (no
	''' error); the codes of the reader's error replies start at Initialization.
	''' </summary>
	Public Enum StatusCodes
		NoTag = 0
		Initialization = 1
	End Enum

	''' <summary>
	''' Several names share a value, such as Code5, Code13, Code14 and Code20 (all 5), so a byte
	''' turned back into a name cannot show which one was meant.
	''' </summary>
	Private Enum ReaderCommand As Byte
		Code1 = 1
		Code2 = 2
		Code3 = 3
		Code4 = 4
		Code5 = 5
		Code6 = 6
		Code7 = 7
		Code8 = 8
		Code9 = 9
		Code10 = 10
		Code11 = 11
		Code12 = 12
		Code13 = 5
		Code14 = 5
		Code15 = 13
		Code16 = 7
		Code17 = 14
		Code18 = 8
		Code19 = 10
		Code20 = 5
		Code21 = 15
		Code22 = 9
		Code23 = 13
		Code24 = 7
		Code25 = 16
		Code26 = 34
		Code27 = 6
		Code28 = 18
		Code29 = 19
		Code30 = 7
		Code31 = 20
		Code32 = 5
		Code33 = 35
		Code34 = 41
		Code35 = 36
		Code36 = 6
		Code37 = 24
		Code38 = 5
		Code39 = 25
		Code40 = 13
		Code41 = 49
		Code42 = 9
		Code43 = 51
		Code44 = 10
		Code45 = 50
		Code46 = 19
		Code47 = 52
		Code48 = 7
		Code49 = 26
		Code50 = 19
		Code51 = 27
		Code52 = 5
		Code53 = 6
		Code54 = 28
		Code55 = 29
		Code56 = 37
		Code57 = 25
		Code58 = 38
		Code59 = 5
		Code60 = 41
		Code61 = 12
		Code62 = 39
		Code63 = 8
		Code64 = 64
		Code65 = 65
		Code66 = 66
		Code67 = 67
	End Enum
#End Region

#Region " Delegates "
	Public Delegate Sub InputLevelChangeDelegate(ByVal sender As RfidReader, ByVal InputLevel As Byte)
#End Region

#Region " Classes "
	Public Class AntennaConfiguration
		Public AntennaPort As Antenna
		Public Connected As Boolean
		Public Combined As Boolean

		Public ReadPower, WritePower, Environment, CombinationGroup As Byte
		Public TagType As RfidReader.TagType
		Public Sub New(ByVal ReadPower As Byte, ByVal WritePower As Byte, ByVal Environment As Byte, ByVal CombinationGroup As Byte, ByVal TagType As RfidReader.TagType)
			Me.ReadPower = ReadPower
			Me.WritePower = WritePower
			Me.Environment = Environment
			Me.CombinationGroup = CombinationGroup
			Me.TagType = TagType
		End Sub
		''' <summary>
		''' Copies only the five settings, so AntennaPort, Connected and Combined keep their default
		''' values in the new object.
		''' </summary>
		Public Sub New(ByVal Config As AntennaConfiguration)
			Me.ReadPower = Config.ReadPower
			Me.WritePower = Config.WritePower
			Me.Environment = Config.Environment
			Me.CombinationGroup = Config.CombinationGroup
			Me.TagType = Config.TagType
		End Sub
	End Class

	Private NotInheritable Class ReceiveContext
		''' <summary>
		''' 8191 is &amp;H1FFF, the low 13 bits, so any value And ReceiveMask falls in 0..8191.
		''' </summary>
		Public Const ReceiveMask As Integer = 8191
		Public ReceiveBuffer As Byte() = New Byte(Holders.EmbeddedDataReader.ReadInt32(26224) - 1) {}
		Public ClientSocket As System.Net.Sockets.Socket = Nothing
	End Class

	Private NotInheritable Class Packet
		Public Strength As Byte
		Public Quality As Byte
		Public Payload As List(Of Byte) = New List(Of Byte)()
	End Class

	Private NotInheritable Class FrameParser
		Public Offset As Integer = Holders.EmbeddedDataReader.ReadInt32(26240)
		Public Length As Integer
		Public Record As RfidReader.Packet = New RfidReader.Packet()

		''' <summary>
		''' Clears the same Packet object rather than replacing it, so holders of Record see the
		''' reset. Length is left unchanged.
		''' </summary>
		Public Sub Refresh()
			Offset = Holders.EmbeddedDataReader.ReadInt32(26228)
			Record.Strength = CByte(Holders.EmbeddedDataReader.ReadInt32(26232))
			Record.Quality = CByte(Holders.EmbeddedDataReader.ReadInt32(26236))
			Record.Payload.Clear()
		End Sub
	End Class
#End Region

#Region " Methods "
	Public Function SetFrequencyChannel(ByVal Powerlevel As Byte, ByVal Frequency As Byte) As Boolean
		Dim tempData(Holders.EmbeddedDataReader.ReadInt32(21824) - 1), Response(Holders.EmbeddedDataReader.ReadInt32(21828) - 1) As Byte
		' The connection check runs before any request byte is written, so a disconnected reader
		' fails fast with InvalidOperationException.
		If Not IsConnected Then Throw New InvalidOperationException(Holders.EmbeddedStringReader.ReadString(70106))
		tempData(Holders.EmbeddedDataReader.ReadInt32(21832)) = CByte(Holders.EmbeddedDataReader.ReadInt32(21836))
		tempData(Holders.EmbeddedDataReader.ReadInt32(21840)) = CByte(Holders.EmbeddedDataReader.ReadInt32(21844))
		tempData(Holders.EmbeddedDataReader.ReadInt32(21848)) = CByte(Holders.EmbeddedDataReader.ReadInt32(21852))
		tempData(Holders.EmbeddedDataReader.ReadInt32(21856)) = CByte(_activeAntenna)
		' The caller's power and frequency bytes are stored unchanged, without a range check.
		tempData(Holders.EmbeddedDataReader.ReadInt32(21860)) = Powerlevel
		tempData(Holders.EmbeddedDataReader.ReadInt32(21864)) = Frequency
	End Function
#End Region
End Class
