' Implements a UDP request/reply protocol for finding and talking to HEI devices. BuildBufferv1
' wraps each command in a frame carrying a sequence number, a CRC of the payload and the payload
' length. SendCommand sends it, and ReceiveReply matches the answer back on sequence number,
' length and CRC. FindDevices broadcasts a polling command and turns each qualifying reply's
' address into an HEIDevice. ParseBaseDefData and ParseIOData walk tagged byte streams of
' VarDataCode records into per-slot arrays and hand record bodies to the slot objects, while
' BuildIOData writes the same slot and record layout back out. All members are shared and keep no
' state between calls; the caller owns the UdpClient and picks sequence numbers.
Imports System.Net
Imports System.Net.Sockets

Public Class HeiProtocol

    ''' <summary>
    ''' Command byte values. FindDevices sends Polling as the whole payload and accepts replies
    ''' whose byte at offset 2 equals Response.
    ''' </summary>
    Public Enum CommandCode As Byte
        Polling = 0                   'Used to find device, returns device type
        ReadVerInfo = 1               'Reads version of system software
        ReadSupportInfo = 2           'Reads slot support bits for the device
        ReadDeviceInfo = 4            'Reads device config info
        PollingAll = 5                'Used to find device, returns device type and firmware ver for all modules
        WriteIO = 6                   'Writes output (read back is done)
        ReadIO = 7                    'Reads output (for verification)
        ReadBaseDef = 8               'Reads current (programmed) base definition
        QuerySetupData = 9
        EnumSetupData = 10
        ReadSetupData = 11            'Reads the specified parameter from the setup data field
        WriteSetupData = 12           'Writes the specified parameter into the setup data field
        DeleteSetupData = 13          'Erases the specified parameter from the setup data field
        ReadEthernetStats = 14        'Reads the Ethernet statistics
        WriteBaseDef = 15             'Writes base definition (sets slot assignments and verifies wirh read back)
        PetLink = 20                  'Used to reset communication wdt
        AddressedBroadcast = 21
        DataBroadcast = 22
        ReadModuleStatus = 23         'Reads diagnostuc status
        InitBaseDef = 24              'Programs base definition (sets up slot assignments)
        CCMRequest = 25
        KSeqRequest = 26
        BackplaneRequest = 27
        ExtendResponse = 28
        ACK = 32                      'Request/response from target module  32 to 63
        NAK = 33                      'Request/response from target module  32 to 63
        Response = 34                 'Request/response from target module  32 to 63
        SerialPort = 35
        WriteMemory = 36              'Low-level diagnostic function
        ReadMemory = 37               'Low-level diagnostic function
        EnumMemory = 38
        AccessMemory = 39
        ReadSharedRAM = 40
        WriteSharedRAM = 41
        WriteIONoRead = 48
        CommResponse = 49             'Request/response from target module  48 to 79
        CommReqACK = 50               'Request/response from target module  48 to 79
        CommNoReqACK = 51             'Request/response from target module  48 to 79
        RunProgram = 52               'program 48 to 71
        RemoteAPI = 53
        Notify = 54
        Completion = 55
        Proxy = 56
        QueryResponse = 85
        UserConfigPanel = 96
        WrietConfigData = 97
        ReadConfigData = 98
        Unsupported = 153
        SetOSLoad = 249               'Used to boot a CCM processor to the OS (actually lets OS load and run)
        Reboot = 250
    End Enum

    ''' <summary>
    ''' 16-bit identifiers for setup-data items. Several pairs share a low byte and differ only in
    ''' the &amp;H8000 bit. RXWXSettings and Settings have the same value, so converting &amp;H15
    ''' back to a name cannot tell the two apart.
    ''' </summary>
    Public Enum DataType As UShort
        IPAddress = &H10
        NodeNumber = &H20
        SubnetMask = &H30
        GatewayAddress = &H40
        EraseCount = &H50
        SerialSetup = &H11
        SetRam = &H8011
        SetupErrorLight = &H8012
        StartupSettings = &H13
        TimeOfDay = &H8013
        TypeString = &H33
        EncryptKeyFlash = &H14
        EncryptKeyRAM = &H8014
        ModuleSetup = &H24
        RXWXSettings = &H15
        Settings = &H15
        DriveSetup = &H25
        NodeName = &H16
        Description = &H26
        LinkMonitor = &H8006
        IPSetup = &H36
        WPLCSysInfo = &H46
        ERMConfig = &H56
        ERMInfo = &H8016
        DevComand = &H8026
        BaseDef = &H17
        RXWXNodeAddr1 = &H27
        RXWXNodeAddr2 = &H37
        RXWXNodeAddr3 = &H47
        RWIODef = &H57
        ERMDev00_03 = &H67
        ERMDev04_07 = &H77
        ERMDev08_11 = &H87
        ERMDev12_15 = &H97
        Reset = &H8010
        BootOS = &H23
        ModuleInitBase = &H8057
    End Enum

    ''' <summary>
    ''' FindDevices requires Config (&amp;H16) at offset 6 of a discovery reply.
    ''' </summary>
    Public Enum DataFormatCode As Byte
        BitIn = &H3               'format for input points
        BitOut = &H4              'format for discretes output points
        WordIn = &H5              'format for word input points
        WordOut = &H6             'format for word output points
        DWordIn = &H8             'format for double word input points
        DWordOut = &H9            'format for double word output points
        ByteIn = &H10             'format for analog input points
        ByteOut = &H11            'format for analog output points
        DoubleIn = &H11           'format for double input points
        DoubleOut = &H13          'format for double output points
        FloatIn = &H14            'format for float input points
        FloatOut = &H15           'format for float output points
        Config = &H16             'format for setup data
    End Enum

    ''' <summary>
    ''' Record tags in the byte streams read by ParseBaseDefData and ParseIOData and written by
    ''' BuildIOData. BeginSlot is followed by the slot number, and EndBlock (&amp;HFF) terminates a
    ''' stream.
    ''' </summary>
    Public Enum VarDataCode As Byte
        BeginSlot = &H0           'start of slot definition, must be followed by slot number
        ModuleDefinition = &H1
        ModuleStatus = &H2
        BitIn = &H3               'discretes input points
        BitOut = &H4              'discretes output points
        WordIn = &H5              'word input points
        WordOut = &H6             'word output points
        BeginBase = &H7           'start of base definition, usually followed by slot definitions
        DWordIn = &H8             'double word input points
        DWordOut = &H9            'double word output points
        Offset = &HA              'changes input or output point offset, followed by number
        Delay = &HD
        ByteIn = &H10             'analog input points
        ByteOut = &H11            'analog output points
        DoubleIn = &H12           'double input points
        DoubleOut = &H13          'double output points
        FloatIn = &H14            'float input
        FloatOut = &H15           'float output
        Config = &H16
        EndBlock = &HFF
    End Enum

    ''' <summary>
    ''' UDP port used both for the local bind in FindDevices and as the destination of every command
    ''' in SendCommand. If the bind fails because the port is taken, FindDevices returns an empty
    ''' list.
    ''' </summary>
    Public Const PORT As Integer = 28784

    ''' <summary>
    ''' Same values that BuildBufferv1 writes as literals for its first two header bytes, so
    ''' changing these constants alone does not change outgoing frames.
    ''' </summary>
    Public Const Type2Ver1PacketCode As Byte = &HB1
    Public Const Type2Ver1PacketLength As Byte = &H0

    ''' <summary>
    ''' Broadcasts a Polling command (a single zero byte) with sequence number 12 and collects one
    ''' HEIDevice per qualifying reply. Each ReceiveReply call waits up to two seconds, so the loop
    ''' ends only after a two-second window passes with no matching reply. Total time therefore
    ''' grows with the number of responders. Any exception discards everything found so far and
    ''' returns an empty list.
    ''' </summary>
    Public Shared Function FindDevices() As List(Of HEIDevice)

        Dim retList As New List(Of HEIDevice)
        Dim c As UdpClient = Nothing
        Try
            c = New UdpClient(New IPEndPoint(IPAddress.Any, PORT))
            Dim seq As UInt16 = 12
            Dim b() As Byte = {&H0}
            ' The send result is not checked; if sending fails, the first receive times out and
            ' the list comes back empty.
            SendCommand(c, IPAddress.Broadcast, seq, b)
            Dim bRepeat As Boolean = True

            Do
                Dim DataBuff() As Byte
                DataBuff = ReceiveReply(c, seq)
                If DataBuff IsNot Nothing Then
                    Select Case True
                        ' Only 38-byte (&H26) payloads with Response at offset 2 and Config at
                        ' offset 6 count as discovery answers. Other replies carrying the same
                        ' sequence number are read and ignored, which keeps the loop waiting.
                        Case DataBuff.Length = &H26
                            If DataBuff(&H2) = CommandCode.Response And DataBuff(&H6) = DataFormatCode.Config Then
                                Dim SerNo(&H2) As Byte
                                ' The serial number is the last three bytes, &H23 to &H25. The
                                ' address below is the four bytes at &H10 to &H13.
                                Array.Copy(DataBuff, &H23, SerNo, 0, SerNo.Length)
                                Dim addrs(&H3) As Byte
                                Array.Copy(DataBuff, &H10, addrs, 0, addrs.Length)
                                ' The four address bytes go through BytesToString and are parsed
                                ' back. If Parse throws, the Catch below empties the whole list.
                                Dim dev As New HEIDevice(IPAddress.Parse(BytesToString(addrs)))
                                retList.Add(dev)
                            End If
                        Case Else

                    End Select
                Else
                    Exit Do
                End If
            Loop
            ' Closes on the normal path; the Catch closes the client when anything fails.
            c.Close()
        Catch ex As Exception
            retList.Clear()
            If c IsNot Nothing Then c.Close()
        End Try

        Return retList

    End Function

    'Parses the base definition returned by QueryBaseDef
    Public Shared Function ParseBaseDefData(BaseDefData() As Byte) As HEISlotDefinition()

        ' Returns an array of CMaxSlots entries indexed by slot number, with Nothing for slots not
        ' described. It returns Nothing on any exception, such as reading past the end without an
        ' end tag or meeting a slot number of CMaxSlots or more. It also returns Nothing when an
        ' I/O point record appears at this top level.
        If BaseDefData Is Nothing Then Return Nothing

        Try
            ' Entry CNullSlot holds a placeholder definition, so a BeginBase record seen before
            ' any BeginSlot is parsed into it instead of into a missing slot.
            Dim slotArray(CMaxSlots - 1) As HEISlotDefinition
            Dim curSlotDef As New HEISlotDefinition
            curSlotDef.SlotNum = CNullSlot
            slotArray(CNullSlot) = curSlotDef

            Dim ind As Integer = 0
            Dim ignoreTillSlotComplete = False

            'If this is a WPLC Xue, skip class block at beginning
            If BaseDefData(ind) = VarDataCode.ModuleDefinition And BaseDefData(ind + 1) = &H1 Then
                ind += 2
                ignoreTillSlotComplete = True
            End If

            Dim EndHit As Boolean = False
            Dim IOLengthErrorHit As Boolean = False
            Do
                ' Each pass examines the record at ind. Every non-terminating case must move ind
                ' forward, or the loop would spin on the same byte.
                Select Case BaseDefData(ind)
                    Case VarDataCode.BeginSlot
                        ind += 1
                        curSlotDef = New HEISlotDefinition
                        ' Slot numbers below &HFF take one byte; otherwise BytesToUI16 reads 16
                        ' bits starting at that byte and two bytes are consumed. For example, 00
                        ' 03 selects slot 3 and leaves ind two bytes further on.
                        If BaseDefData(ind) < &HFF Then
                            curSlotDef.SlotNum = BaseDefData(ind)
                            ind += 1
                        Else
                            curSlotDef.SlotNum = BytesToUI16(BaseDefData, ind)
                            ind += 2
                        End If
                        ' A repeated slot number replaces the earlier entry. An index outside the
                        ' array throws, and the method returns Nothing.
                        slotArray(curSlotDef.SlotNum) = curSlotDef
                    Case VarDataCode.BeginBase
                        ' ParseSlot reads the base body into the current slot and returns the
                        ' index from which the walk continues.
                        ind = curSlotDef.ParseSlot(BaseDefData, ind)
                    Case VarDataCode.EndBlock
                        EndHit = True
                    ' Point records are handled only inside ParseSlot; meeting one at this level
                    ' makes the method return Nothing.
                    Case VarDataCode.BitIn, VarDataCode.BitOut, VarDataCode.WordIn, VarDataCode.WordOut, VarDataCode.DWordIn, _
                         VarDataCode.DWordOut, VarDataCode.ByteIn, VarDataCode.ByteOut, VarDataCode.DoubleIn, VarDataCode.DoubleOut, _
                         VarDataCode.FloatIn, VarDataCode.FloatOut
                        IOLengthErrorHit = True
                    ' Offset and Delay consume only their tag byte here.
                    Case VarDataCode.Offset
                        ind += 1
                    Case VarDataCode.Delay
                        ind += 1
                    ' Any other tag, including ModuleDefinition, ModuleStatus and Config, ends the
                    ' walk and keeps the slots gathered so far.
                    Case Else
                        EndHit = True
                End Select
            Loop Until (IOLengthErrorHit Or EndHit)

            If IOLengthErrorHit Then Return Nothing

            Return slotArray
        Catch ex As Exception
            Return Nothing
        End Try

    End Function

    'Parses the response from a CCM ReadIO command
    Public Shared Function ParseIOData(IOData() As Byte) As HEISlotIOData()
        ' Follows the same walk as ParseBaseDefData, but over I/O data. HEISlotIOData.ParseIOData
        ' decodes point records into the current slot and returns the index after the record.
        ' EndBlock, Config and any unknown tag end the walk and return the slots found. Records
        ' before the first BeginSlot go into the CNullSlot placeholder, and any exception returns
        ' Nothing.
        If IOData Is Nothing Then Return Nothing
        Try
            Dim slotArray(CMaxSlots - 1) As HEISlotIOData
            Dim curSlotDef As New HEISlotIOData
            curSlotDef.SlotNum = CNullSlot
            slotArray(CNullSlot) = curSlotDef

            Dim ind As Integer = 0
            Dim ignoreTillSlotComplete = False

            'If this is a WPLC Xue, skip class block at beginning
            If IOData(ind) = VarDataCode.ModuleDefinition And IOData(ind + 1) = &H1 Then
                ind += 2
                ignoreTillSlotComplete = True
            End If

            Dim EndHit As Boolean = False
            Dim IOLengthErrorHit As Boolean = False
            Do
                Select Case IOData(ind)
                    Case VarDataCode.BeginSlot
                        ind += 1
                        curSlotDef = New HEISlotIOData
                        ' One-byte slot number below &HFF, otherwise a 16-bit value read at that
                        ' byte, exactly as in ParseBaseDefData.
                        If IOData(ind) < &HFF Then
                            curSlotDef.SlotNum = IOData(ind)
                            ind += 1
                        Else
                            curSlotDef.SlotNum = BytesToUI16(IOData, ind)
                            ind += 2
                        End If
                        slotArray(curSlotDef.SlotNum) = curSlotDef
                    ' ModuleStatus, Offset and Delay each consume just their tag byte.
                    Case VarDataCode.ModuleStatus
                        ind += 1
                    Case VarDataCode.Offset
                        ind += 1
                    Case VarDataCode.BitIn, VarDataCode.BitOut, VarDataCode.WordIn, VarDataCode.WordOut, VarDataCode.DWordIn, _
                         VarDataCode.DWordOut, VarDataCode.ByteIn, VarDataCode.ByteOut, VarDataCode.DoubleIn, VarDataCode.DoubleOut, _
                         VarDataCode.FloatIn, VarDataCode.FloatOut
                        ind = curSlotDef.ParseIOData(IOData, ind)
                    Case VarDataCode.Delay
                        ind += 1
                    ' Config ends the walk the same way EndBlock does through Case Else.
                    Case VarDataCode.Config
                        EndHit = True
                    Case Else
                        EndHit = True

                End Select
            Loop Until (IOLengthErrorHit Or EndHit)

            If IOLengthErrorHit Then Return Nothing

            Return slotArray
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Serialises slots into a fixed 1280-byte (&amp;H4FF + 1) buffer. For each kept slot it writes
    ''' a BeginSlot tag, the slot number and the slot's ToBytes output, then ends with a single
    ''' &amp;HFF tag. Nothing entries are skipped, and with OutputsOnly set, so are slots whose
    ''' IsOutput is False. The whole buffer is returned, so bytes after the end tag are zero. Data
    ''' that would run past the buffer makes Array.Copy or the final store throw to the caller.
    ''' </summary>
    Public Shared Function BuildIOData(ByVal Slots() As HEISlotIOData, OutputsOnly As Boolean) As Byte()

        Dim QueryIOData(&H4FF) As Byte
        Dim curIndex As Integer = 0
        For Each s As HEISlotIOData In Slots
            If s Is Nothing Then Continue For
            If OutputsOnly And Not s.IsOutput Then Continue For
            QueryIOData(curIndex) = (VarDataCode.BeginSlot)
            curIndex += 1
            ' Example: slot 5 is written as 00 05. Slot numbers of &HFF or more take the two bytes
            ' from UI16ToBytes after the tag.
            If s.SlotNum < &HFF Then
                QueryIOData(curIndex) = s.SlotNum
                curIndex += 1
            Else
                Array.Copy(UI16ToBytes(s.SlotNum), 0, QueryIOData, curIndex, 2)
                curIndex += 2
            End If

            Dim encodedData() As Byte = s.ToBytes()
            Dim encodedDataLength As Integer = QueryIOData.Length
            Array.Copy(encodedData, 0, QueryIOData, curIndex, encodedData.Length)
            curIndex += encodedData.Length
        Next
        ' Same value as VarDataCode.EndBlock, which ParseBaseDefData treats as the end of the
        ' stream.
        QueryIOData(curIndex) = &HFF
        Return QueryIOData
    End Function

    ''' <summary>
    ''' Sends Command and waits up to two seconds for a reply with the same sequence number. Returns
    ''' Nothing if the send fails or no matching reply arrives. Queued datagrams with other sequence
    ''' numbers are consumed and dropped while waiting.
    ''' </summary>
    Public Shared Function SendReceive(UDPClient As UdpClient, IPAdrs As IPAddress, SeqNum As UInt16, Command() As Byte) As Byte()
        Dim ret() As Byte = Nothing

        If SendCommand(UDPClient, IPAdrs, SeqNum, Command) Then
            ret = ReceiveReply(UDPClient, SeqNum)
        End If
        Return ret

    End Function

    ''' <summary>
    ''' Wraps Command in a version-1 frame and sends it to IPAdrs on PORT. Any exception yields
    ''' False instead of propagating.
    ''' </summary>
    Public Shared Function SendCommand(UDPClient As UdpClient, IPAdrs As IPAddress, SeqNum As UInt16, Command() As Byte) As Boolean
        Try
            Dim sendBuffer() As Byte = BuildBufferv1(SeqNum, Command)
            Dim bytesSent As Integer = UDPClient.Send(sendBuffer, sendBuffer.Length, New IPEndPoint(IPAdrs, PORT))
            Return True
        Catch ex As Exception
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Returns the payload of the first datagram that passes three checks. Its sequence field at
    ''' offset 4 must equal CmdSeqNum, and its length field at offset 2 must equal the datagram
    ''' length minus CHdrLen. Its CRC field at offset 6 must also match CalcCRC of the payload.
    ''' Other datagrams are consumed and dropped. Returns Nothing if no datagram passes the sequence
    ''' and length checks before the deadline, and exceptions end the wait silently.
    ''' </summary>
    Public Shared Function ReceiveReply(UDPClient As UdpClient, CmdSeqNum As UInt16) As Byte()
        Dim RetVal() As Byte = Nothing
        Try
            Dim RcvEndPoint As New IPEndPoint(IPAddress.Any, 0)
            Dim t As DateTime = Now
            Dim Timeout As DateTime = t.AddSeconds(2)
            Dim recvdata() As Byte = New Byte(CDefBufferSize - 1) {}

            Do While (Now < Timeout)
                ' Checking Available first keeps the blocking Receive from waiting past the
                ' deadline. While nothing is queued, the loop spins without sleeping.
                If UDPClient.Available > 0 Then

                    recvdata = UDPClient.Receive(RcvEndPoint)
                    If recvdata.Length >= CHdrLen Then
                        Dim seqnum As UInt16 = BytesToUI16(recvdata, 4)
                        If seqnum = CmdSeqNum Then
                            Dim length As Integer = BytesToUI16(recvdata, 2)
                            ' Example: a length field of 38 requires the datagram to be CHdrLen +
                            ' 38 bytes long; anything else is skipped.
                            If length = recvdata.Length - CHdrLen Then
                                Dim CRC As UInt16 = BytesToUI16(recvdata, 6)
                                ' An upper bound of length - CHdrFromLen gives length -
                                ' CHdrFromLen + 1 bytes, copied from just after the header.
                                ReDim RetVal(length - CHdrFromLen)
                                Array.Copy(recvdata, CHdrLen, RetVal, 0, RetVal.Length)
                                If CRC = CalcCRC(RetVal) Then Exit Do
                            End If
                        End If
                    End If

                End If
            Loop
        Catch ex As Exception
        End Try

        Return RetVal
    End Function

    ''' <summary>
    ''' Computes the CRC over the whole buffer starting from 0. An empty buffer yields 0, because
    ''' the start-index check fails.
    ''' </summary>
    Public Shared Function CalcCRC(ByVal Buffer() As Byte) As UInt16
        Return CalcCRC(0, Buffer, 0, Buffer.Length)
    End Function

    ''' <summary>
    ''' Table-driven 16-bit CRC. For each byte, the high byte of the running value is XORed with the
    ''' data byte to pick a CRCTable entry. That entry is XORed into the running value shifted left
    ''' eight bits, and bits shifted out of the UInt16 are dropped. Example: the single byte
    ''' &amp;H01 from a start of 0 indexes entry 1 and gives &amp;HC0C1. StartingCRC lets a caller
    ''' continue over several pieces. A range starting or ending outside Buffer returns 0 instead of
    ''' throwing.
    ''' </summary>
    Public Shared Function CalcCRC(ByVal StartingCRC As UInt16, ByVal Buffer() As Byte, ByVal StartIndex As Integer, ByVal Length As Integer) As UInt16
        Dim i As Integer
        Dim crcval As UInt16 = StartingCRC

        If StartIndex > (Buffer.Length - 1) Then Return 0
        If (StartIndex + Length) > Buffer.Length Then Return 0

        For i = StartIndex To (StartIndex + Length - 1)
            crcval = (crcval << 8) Xor CRCTable(CUShort(crcval >> 8) Xor Buffer(i))
        Next

        Return crcval
    End Function

    ''' <summary>
    ''' Builds the outgoing frame from the header bytes &amp;HB1 00 00, then the sequence number,
    ''' the CRC of UserData and its length, then UserData itself. Each of the three fields is copied
    ''' as CVarDataSize bytes from UI16ToBytes. The array is sized for two-byte fields, so
    ''' CVarDataSize must stay 2. Example: a one-byte Polling payload gives a 3 + 6 + 1 = 10-byte
    ''' frame.
    ''' </summary>
    Private Shared Function BuildBufferv1(ByVal SequenceNum As UInt16, ByVal UserData() As Byte) As Byte()
        Dim RetVal() As Byte
        Dim curInd As Integer

        Dim header() As Byte = {&HB1, &H0, &H0}

        ReDim RetVal(header.Length + 2 + 2 + 2 + UserData.Length - 1)
        curInd = 0

        Array.Copy(header, 0, RetVal, curInd, header.Length)
        curInd += header.Length

        Array.Copy(UI16ToBytes(SequenceNum), 0, RetVal, curInd, CVarDataSize)
        curInd += CVarDataSize
        Array.Copy(UI16ToBytes(CalcCRC(UserData)), 0, RetVal, curInd, CVarDataSize)
        curInd += CVarDataSize

        Array.Copy(UI16ToBytes(UserData.Length), 0, RetVal, curInd, CVarDataSize)
        curInd += CVarDataSize

        Array.Copy(UserData, 0, RetVal, curInd, UserData.Length)
        curInd += UserData.Length
        Return RetVal
    End Function

    ''' <summary>
    ''' Holds 256 entries, one for each index value CalcCRC can form from the high byte XORed with a
    ''' data byte.
    ''' </summary>
    Private Shared ReadOnly CRCTable() As UInt16 = _
        {&H0, &HC0C1, &HC181, &H140, &HC301, &H3C0, &H280, &HC241, _
         &HC601, &H6C0, &H780, &HC741, &H500, &HC5C1, &HC481, &H440, _
         &HCC01, &HCC0, &HD80, &HCD41, &HF00, &HCFC1, &HCE81, &HE40, _
         &HA00, &HCAC1, &HCB81, &HB40, &HC901, &H9C0, &H880, &HC841, _
         &HD801, &H18C0, &H1980, &HD941, &H1B00, &HDBC1, &HDA81, &H1A40, _
         &H1E00, &HDEC1, &HDF81, &H1F40, &HDD01, &H1DC0, &H1C80, &HDC41, _
         &H1400, &HD4C1, &HD581, &H1540, &HD701, &H17C0, &H1680, &HD641, _
         &HD201, &H12C0, &H1380, &HD341, &H1100, &HD1C1, &HD081, &H1040, _
         &HF001, &H30C0, &H3180, &HF141, &H3300, &HF3C1, &HF281, &H3240, _
         &H3600, &HF6C1, &HF781, &H3740, &HF501, &H35C0, &H3480, &HF441, _
         &H3C00, &HFCC1, &HFD81, &H3D40, &HFF01, &H3FC0, &H3E80, &HFE41, _
         &HFA01, &H3AC0, &H3B80, &HFB41, &H3900, &HF9C1, &HF881, &H3840, _
         &H2800, &HE8C1, &HE981, &H2940, &HEB01, &H2BC0, &H2A80, &HEA41, _
         &HEE01, &H2EC0, &H2F80, &HEF41, &H2D00, &HEDC1, &HEC81, &H2C40, _
         &HE401, &H24C0, &H2580, &HE541, &H2700, &HE7C1, &HE681, &H2640, _
         &H2200, &HE2C1, &HE381, &H2340, &HE101, &H21C0, &H2080, &HE041, _
         &HA001, &H60C0, &H6180, &HA141, &H6300, &HA3C1, &HA281, &H6240, _
         &H6600, &HA6C1, &HA781, &H6740, &HA501, &H65C0, &H6480, &HA441, _
         &H6C00, &HACC1, &HAD81, &H6D40, &HAF01, &H6FC0, &H6E80, &HAE41, _
         &HAA01, &H6AC0, &H6B80, &HAB41, &H6900, &HA9C1, &HA881, &H6840, _
         &H7800, &HB8C1, &HB981, &H7940, &HBB01, &H7BC0, &H7A80, &HBA41, _
         &HBE01, &H7EC0, &H7F80, &HBF41, &H7D00, &HBDC1, &HBC81, &H7C40, _
         &HB401, &H74C0, &H7580, &HB541, &H7700, &HB7C1, &HB681, &H7640, _
         &H7200, &HB2C1, &HB381, &H7340, &HB101, &H71C0, &H7080, &HB041, _
         &H5000, &H90C1, &H9181, &H5140, &H9301, &H53C0, &H5280, &H9241, _
         &H9601, &H56C0, &H5780, &H9741, &H5500, &H95C1, &H9481, &H5440, _
         &H9C01, &H5CC0, &H5D80, &H9D41, &H5F00, &H9FC1, &H9E81, &H5E40, _
         &H5A00, &H9AC1, &H9B81, &H5B40, &H9901, &H59C0, &H5880, &H9841, _
         &H8801, &H48C0, &H4980, &H8941, &H4B00, &H8BC1, &H8A81, &H4A40, _
         &H4E00, &H8EC1, &H8F81, &H4F40, &H8D01, &H4DC0, &H4C80, &H8C41, _
         &H4400, &H84C1, &H8581, &H4540, &H8701, &H47C0, &H4680, &H8641, _
         &H8201, &H42C0, &H4380, &H8341, &H4100, &H81C1, &H8081, &H4040}

End Class
