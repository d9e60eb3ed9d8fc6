' Opens and closes the TCP link to the reader, turns reader and tag-write error codes into text,
' and sends the parameter-block command synchronously. OpenSocket connects a new socket and starts
' an asynchronous receive into a ReceiveContext buffer, handled by ReceiveCallback, with a fresh
' FrameParser. SetParameterBlock builds a fixed-size command frame, clears _replyReceived and
' _replyQueue, and raises _awaitingSetParameterBlock. It then sends the frame, waits up to two
' seconds for the event, and takes one Packet from the queue. Connect must succeed first, because
' the command returns False while IsConnected is false.
Imports System.Net.Sockets
Imports RenleTro.Protocol.Reader.XR400Protocol

Partial Public Class RfidReader

#Region "Properties"
    Public ReadOnly Property DLLVersion() As String
        Get
            Return "v1.0.0.2"
        End Get
    End Property

    Public Property ActiveAntenna() As Antenna
        Get
            Return _activeAntenna
        End Get
        Set(ByVal value As Antenna)
            _activeAntenna = value
        End Set
    End Property

    Public ReadOnly Property GetVersion() As String
        Get
            Return String.Empty
        End Get
    End Property

    ''' <summary>
    ''' Default indexed property that turns a reader error code into text; the known codes run from
    ''' 20220 to 20292 in steps of 4, and any other value, such as 20221, gives "Undefined error:
    ''' 20221".
    ''' </summary>
    Default Friend ReadOnly Property ReaderErrorMsg(ByVal ErrCode As Long) As String
        Get
            Select Case ErrCode
                Case 20220
                    Return "Anti-collision error"
                Case 20224
                    Return "Tag not present error"
                Case 20228
                    Return "Checksum error"
                Case 20232
                    Return "No antenna available"
                Case 20236
                    Return "Time out error"
                Case 20240
                    Return "Invalid parameter block"
                Case 20244
                    Return "Read Failure"
                Case 20248
                    Return "Invalid command"
                Case 20252
                    Return "Data length error"
                Case 20256
                    Return "Write failure error"
                Case 20260
                    Return "Write protection error"
                Case 20264
                    Return "Too many tags near antenna error"
                Case 20268
                    Return "Impinj error"
                Case 20272
                    Return "Invalid Start Command"
                Case 20276
                    Return "The Reader CPU is not running correctly!"
                Case 20280
                    Return "The antenna did not connect!"
                Case 20284
                    Return "Hardware Write Protect Robust Failure Error!"
                Case 20288
                    Return "Another SDK Instance Exists"
                Case 20292
                    Return "This control does not operate with this hardware"
                Case Else
                    Return String.Format("Undefined error: {0}", ErrCode)
            End Select
        End Get
    End Property

    ''' <summary>
    ''' Same lookup for tag-write failures, whose codes continue the sequence from 20296 to 20392 in
    ''' steps of 4; unmatched codes get the same "Undefined error" text.
    ''' </summary>
    Public ReadOnly Property WriteTagErrorMsg(ByVal ErrCode As Long) As String
        Get
            Select Case ErrCode
                Case 20296
                    Return "Data length error"
                Case 20300
                    Return "Write kill failed - invalid kill in storage"
                Case 20304
                    Return "Write kill field failed - current kill field did not conform to protocol specification"
                Case 20308
                    Return "Write kill field failed - impinj specific error occured"
                Case 20312
                    Return "Write kill field failed - "
                Case 20316
                    Return "Write kill field failed - invalid tag responce"
                Case 20320
                    Return "Write access field failed - invalid access field"
                Case 20324
                    Return "Write access field failed - current access field did not conform to protocol"
                Case 20328
                    Return "Write access field failed - impinj specific error occurred"
                Case 20332
                    Return "Write access field failed - failure tag field"
                Case 20336
                    Return "Write access field failed - speacial failure condition"
                Case 20340
                    Return "Write access field failed - bad request"
                Case 20344
                    Return "Write access field failed - impinj specific error occurred"
                Case 20348
                    Return "Write reserved field failed - invalid tag responce"
                Case 20352
                    Return "Write reserved field failed - current reserved field did not conform to protocol"
                Case 20356
                    Return "Write Reserved field failed - impinj specific error occurred"
                Case 20360
                    Return "Write reserved field failed - invalid length"
                Case 20364
                    Return "Write reserved field failed - other failure"
                Case 20368
                    Return "Write reserved field failed - invalid tag data"
                Case 20372
                    Return "Write reserved field failed - impinj specific error occurred"
                Case 20376
                    Return "Write reserved field failed - tag memory overrun"
                Case 20380
                    Return "Write reserved field failed - tag memory locked error"
                Case 20384
                    Return "Write reserved field failed - Cryto failure"
                Case 20388
                    Return "Write reserved field failed - Insufficient power to perform the memory"
                Case 20392
                    Return "Write reserved field failed - Non-specific error from tag"
                Case Else
                    Return String.Format("Undefined error: {0}", ErrCode)
            End Select
        End Get
    End Property

#End Region

#Region "Private Methods"

    ''' <summary>
    ''' Errors are caught and not rethrown, so callers learn of a failed connect only through
    ''' IsConnected or _lastError.
    ''' </summary>
    Private Sub OpenSocket()
        Dim stateobject As New ReceiveContext
        ' A new parser for each connection means frame state held by the old parser object is no
        ' longer used.
        parser = New FrameParser()
        Try
            _connection = New Socket(AddressFamily.InterNetwork, SocketType.Stream, ProtocolType.Tcp)
            ' These 10-second timeouts apply to synchronous Send and Receive calls on the socket;
            ' NoDelay turns off Nagle batching so short command frames go out at once.
            _connection.ReceiveTimeout = 10000
            _connection.SendTimeout = 10000
            _connection.NoDelay = True
            _connection.Connect(_address, _port)
            ' Reads up to 1024 bytes into stateobject.ReceiveBuffer, so that buffer must hold at
            ' least 1024 bytes; the receive then continues through ReceiveCallback.
            Dim result As IAsyncResult = _connection.BeginReceive(stateobject.ReceiveBuffer, 0, 1024, SocketFlags.None, New AsyncCallback(AddressOf ReceiveCallback), stateobject)
        Catch ex As SocketException
            ' 10035 is the Winsock would-block code, and only that case sets _lastError to 20436;
            ' every other socket failure closes the socket and leaves _lastError as it was.
            If ex.ErrorCode = 10035 Then
                _lastError = 20436
            End If
            _connection.Close()
        Catch ex As Exception
            _connection.Close()
        End Try
    End Sub

#End Region

#Region "Public Methods"
    Public Sub Connect(ByVal IPAddress As String)
        ' Returns early when already connected, so the new address is ignored until Disconnect is
        ' called; this overload keeps whatever value _port already holds.
        If IsConnected = True Then Exit Sub
        _address = IPAddress
        OpenSocket()
    End Sub

    Public Sub Connect(ByVal IPAddress As String, ByVal Port As Integer)
        If IsConnected = True Then Exit Sub
        _address = IPAddress
        _port = Port
        OpenSocket()
    End Sub

    ''' <summary>
    ''' Exceptions are swallowed, so calling this when the socket was never opened or is already
    ''' closed has no effect.
    ''' </summary>
    Public Sub Disconnect()
        Try
            _connection.Shutdown(SocketShutdown.Both)
            _connection.Close()
        Catch ex As Exception
        End Try
    End Sub

    Public Function SetParameterBlock(ByVal Antenna As Integer, ByVal PowerLevel As Byte, ByVal Environment As Byte, ByVal Combined As Byte, ByVal TagProtocol As TagType, ByVal WritePower As Byte) As Boolean

        'Returned true if we succeeded on setting the parameter block
        Dim commandSuccess As Boolean = False

        'Used for processing commands.
        Dim result As Packet
        ' The new array is zero-filled, so any byte the code below does not set goes out as 0.
        Dim cmd_buffer(ParameterBlock - 1) As Byte

        If Not IsConnected Then
            Return False
        End If

        cmd_buffer(FirstByte) = DeviceBroadcast
        cmd_buffer(CommandOne) = SetParameterInstruction

        ' Bits are tested from lowest to highest, and each match overwrites the same antenna byte,
        ' so when several bits are set only the last matching one is sent. If none match, the byte
        ' stays 0.
        If ((Antenna And Antenna1bit) = Antenna1bit) Then

            cmd_buffer(1 + AntennaByte) = Antenna1bit

        End If

        If ((Antenna >> 1 And Antenna1bit) = Antenna1bit) Then

            cmd_buffer(1 + AntennaByte) = Antenna2bit

        End If

        If ((Antenna >> 2 And Antenna1bit) = Antenna1bit) Then

            cmd_buffer(1 + AntennaByte) = Antenna3bit

        End If

        If ((Antenna >> 3 And Antenna1bit) = Antenna1bit) Then

            cmd_buffer(1 + AntennaByte) = Antenna4bit

        End If

        cmd_buffer(PowerLevelByte) = PowerLevel
        cmd_buffer(EnvironmentByte) = Environment
        cmd_buffer(CombinedByte) = Combined

        cmd_buffer(TargetByte) = DefaultTargetByte
        cmd_buffer(Session_QByte) = DefaultSessionQByte
        cmd_buffer(ReservedByte) = DefaultReservedByte
        cmd_buffer(TagProtocolByte) = TagProtocol
        cmd_buffer(WritePowerByte) = WritePower

        ' Reset and Clear must happen before sending, so that an earlier signal or a leftover
        ' packet is not taken as this command's reply.
        _replyReceived.Reset()

        _replyQueue.Clear()

        ' The flag is cleared below on every path, including a failed send or a timeout.
        _awaitingSetParameterBlock = True

        If SendCommand(cmd_buffer) Then

            ' Blocks the calling thread for at most 2000 ms; the reply is taken from the queue
            ' only after the event is signalled.
            If _replyReceived.WaitOne(2000, False) Then

                result = _replyQueue.Dequeue()

                ' When the error bit is set in Quality, the first four payload bytes are read as
                ' an Int32 in machine byte order and stored in _lastError. The payload must hold
                ' at least four bytes, and the function still returns False.
                If ((result.Quality >> ErrorBitShift) And ErrorBit) = ErrorBit Then

                    _lastError = BitConverter.ToInt32(result.Payload.ToArray(), 0)

                Else

                    commandSuccess = True

                End If

            Else

                ' On timeout the user sees a modal message box, _lastError is not changed, and the
                ' function returns False.
                MessageBox.Show("Timeout!")

            End If

        End If

        _awaitingSetParameterBlock = False

        Return commandSuccess

    End Function

    ''' <summary>
    ''' Expands the configuration into the byte-level overload, applying it to the antenna bits
    ''' given in Antenna.
    ''' </summary>
    Public Function SetParameterBlock(ByVal Antenna As Integer, ByVal AntennaConfig As AntennaConfiguration) As Boolean

        Return SetParameterBlock(Antenna, AntennaConfig.ReadPower, AntennaConfig.Environment, AntennaConfig.CombinationGroup, AntennaConfig.TagType, AntennaConfig.WritePower)

    End Function

    Public Function SetParameterBlock(ByVal Value As AntennaConfiguration) As Boolean

        ' Applies one configuration using the All mask, which goes through the same bit tests as
        ' any other Antenna value.
        Return SetParameterBlock(All, Value.ReadPower, Value.Environment, Value.CombinationGroup, Value.TagType, Value.WritePower)

    End Function
#End Region

End Class
