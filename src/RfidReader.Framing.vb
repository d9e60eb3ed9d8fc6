' Frames commands sent to an RFID reader over a socket and splits the reader's byte stream back
' into packets, each routed to the caller waiting for it. The constructor loads the connection
' settings, queue capacities, initial signal states and socket options through EmbeddedDataReader
' and EmbeddedStringReader. SendCommand wraps a command with two leading bytes and a trailing
' two-byte checksum from ComputeCrc, and records the outcome in _lastError. ReceiveCallback hands
' each received block to ParseFrames, which keeps its FrameParser across blocks and passes
' complete packets to DispatchMessage. DispatchMessage pairs each packet kind with an awaiting
' flag, a queue or list, and an AutoResetEvent, so a waiter must set its flag before the reply
' arrives or the packet is discarded.
Imports System.Net.Sockets
Imports System.Threading
Imports Holders

Partial Public Class RfidReader

    ''' <summary>
    ''' Raised from DispatchMessage, so handlers run on the thread that completes the asynchronous
    ''' receive, not on the caller's thread.
    ''' </summary>
    Public Event InputLevelChange As InputLevelChangeDelegate

#Region "Constructor"
    ''' <summary>
    ''' No value comes from arguments; of the values set here, only the address, user name and
    ''' password can be changed afterwards through the properties in this file.
    ''' </summary>
    Public Sub New()
        _address = EmbeddedStringReader.ReadString(70473)
        _port = EmbeddedDataReader.ReadInt32(23920)
        _channelId = CByte(EmbeddedDataReader.ReadInt32(23924))
        _priority = CByte(EmbeddedDataReader.ReadInt32(23928))
        _mode = CByte(EmbeddedDataReader.ReadInt32(23932))
        _userName = EmbeddedStringReader.ReadString(23567)
        _password = EmbeddedStringReader.ReadString(70504)
        _activeAntenna = CType(CByte(EmbeddedDataReader.ReadInt32(23936)), Antenna)

        ' Each queue is paired with an AutoResetEvent, and one Set releases a single waiter before
        ' the event resets itself.
        _replyQueue = New Queue(Of Packet)(EmbeddedDataReader.ReadInt32(23940))

        _replyReceived = New AutoResetEvent(EmbeddedDataReader.ReadInt32(23944) <> 0)
        ' Field-read packets go into a list rather than a queue, so every part of a multi-packet
        ' reply is kept until _fieldReadSignal is set.
        _collectedReplies = New List(Of Packet)

        _fieldReadSignal = New AutoResetEvent(EmbeddedDataReader.ReadInt32(23948) <> 0)

        _getIoQueue = New Queue(Of Packet)(EmbeddedDataReader.ReadInt32(23952))
        _getIoSignal = New AutoResetEvent(EmbeddedDataReader.ReadInt32(23956) <> 0)

        _parameterBlockQueue = New Queue(Of Packet)(EmbeddedDataReader.ReadInt32(23960))
        _parameterBlockSignal = New AutoResetEvent(EmbeddedDataReader.ReadInt32(23964) <> 0)

        _antennaStatusQueue = New Queue(Of Packet)(EmbeddedDataReader.ReadInt32(23968))
        _antennaStatusSignal = New AutoResetEvent(EmbeddedDataReader.ReadInt32(23972) <> 0)

        ' DispatchMessage keeps a packet of a given kind only while its flag is True.
        _isReadingField = EmbeddedDataReader.ReadInt32(23976) <> 0
        _awaitingSetOutput = EmbeddedDataReader.ReadInt32(23980) <> 0
        _awaitingInputNotification = EmbeddedDataReader.ReadInt32(23984) <> 0
        _awaitingGetIo = EmbeddedDataReader.ReadInt32(23988) <> 0
        _awaitingParameterBlock = EmbeddedDataReader.ReadInt32(23992) <> 0
        _awaitingAntennaStatus = EmbeddedDataReader.ReadInt32(23996) <> 0
        _awaitingSetParameterBlock = EmbeddedDataReader.ReadInt32(24000) <> 0

        _timeoutMs = EmbeddedDataReader.ReadInt32(24004)

        ' Family, type and protocol are stored as integers and cast to their enums; the timeouts
        ' govern synchronous calls such as Send in SendCommand.
        _connection = New Socket(CType(EmbeddedDataReader.ReadInt32(24008), AddressFamily), CType(EmbeddedDataReader.ReadInt32(24012), SocketType), CType(EmbeddedDataReader.ReadInt32(24016), ProtocolType))
        _connection.ReceiveTimeout = EmbeddedDataReader.ReadInt32(24020)
        _connection.SendTimeout = EmbeddedDataReader.ReadInt32(24024)
    End Sub
#End Region


#Region "Methods"

    ''' <summary>
    ''' Table-driven checksum: each byte is XORed into the running value, masked to index _crcTable,
    ''' and the entry is XORed with the value shifted right, with a final XOR at the end. The start
    ''' value, shift, mask, step, final XOR and how far the loop stops short of endingIndex all come
    ''' from storage.
    ''' </summary>
    Private Shared Function ComputeCrc(ByVal startingIndex As Integer, ByVal endingIndex As Integer, ByVal buffer() As Byte) As Integer
        Dim checksum As Integer = EmbeddedDataReader.ReadInt32(19976)
        For i As Integer = startingIndex To endingIndex - EmbeddedDataReader.ReadInt32(19980) Step EmbeddedDataReader.ReadInt32(19992)
            checksum = (checksum >> EmbeddedDataReader.ReadInt32(19984)) Xor _crcTable((checksum Xor buffer(i)) And EmbeddedDataReader.ReadInt32(19988))
        Next i
        Return checksum Xor EmbeddedDataReader.ReadInt32(19996)
    End Function


    ''' <summary>
    ''' The frame is longer than the command by two stored amounts. Two fixed bytes go in front, the
    ''' command is copied after them, and the checksum's low byte and then its high byte go at the
    ''' end.
    ''' </summary>
    Private Function SendCommand(ByVal commandBytes() As Byte) As Boolean
        Dim bytesSent As Integer
        Dim bytesToSend(commandBytes.Length + EmbeddedDataReader.ReadInt32(20000) + EmbeddedDataReader.ReadInt32(20004) - 1) As Byte

        bytesSent = EmbeddedDataReader.ReadInt32(20008)
        bytesToSend(EmbeddedDataReader.ReadInt32(20012)) = CByte(EmbeddedDataReader.ReadInt32(20016))
        bytesToSend(EmbeddedDataReader.ReadInt32(20020)) = CByte(EmbeddedDataReader.ReadInt32(20024))

        System.Array.Copy(commandBytes, EmbeddedDataReader.ReadInt32(20028), bytesToSend, EmbeddedDataReader.ReadInt32(20032), commandBytes.Length)

        ' The checksum is computed before its own bytes are written, over the frame from a stored
        ' start to a stored distance short of the end.
        Dim commandChecksum As Integer = ComputeCrc(EmbeddedDataReader.ReadInt32(20036), bytesToSend.Length - EmbeddedDataReader.ReadInt32(20040), bytesToSend)

        'Now copy the checksum
        bytesToSend(bytesToSend.Length - EmbeddedDataReader.ReadInt32(20044)) = Convert.ToByte(commandChecksum And EmbeddedDataReader.ReadInt32(20048))
        ' Convert.ToByte throws OverflowException above 255, so the mask after the shift must keep
        ' each value in byte range.
        bytesToSend(bytesToSend.Length - EmbeddedDataReader.ReadInt32(20052)) = Convert.ToByte((commandChecksum >> EmbeddedDataReader.ReadInt32(20056)) And EmbeddedDataReader.ReadInt32(20060))
        ' Setting the code before sending leaves it in place on success, where LastStatusCode
        ' reports it.
        _lastError = EmbeddedDataReader.ReadInt32(20064)

        Try
            bytesSent = _connection.Send(bytesToSend)

            ' A short send is not retried; it gets its own error code and a failure result.
            If bytesSent <> bytesToSend.Length Then
                _lastError = EmbeddedDataReader.ReadInt32(20068)
                Return EmbeddedDataReader.ReadInt32(20072) <> 0
            End If
        Catch hostEx As Exception
            ' Any exception from Send ends up here with its own code, including a timeout or a
            ' socket that is not connected.
            _lastError = EmbeddedDataReader.ReadInt32(20076)
            Return EmbeddedDataReader.ReadInt32(20080) <> 0
        End Try

        Return EmbeddedDataReader.ReadInt32(20084) <> 0
    End Function

    ''' <summary>
    ''' Receives data from the reader and hands it to the frame parser
    ''' </summary>
    ''' <remarks>Starts the next receive after each block of data</remarks>
    Private Sub ReceiveCallback(ByVal ar As System.IAsyncResult)

        Dim bytesRead As Integer
        Dim socketErrorCode As SocketError

        Try
            ' If the socket has disconnected, the callback returns without posting another
            ' receive, and the receive loop ends.
            If _connection.Connected Then

                Dim commandInfo As ReceiveContext = CType(ar.AsyncState, ReceiveContext)
                bytesRead = _connection.EndReceive(ar, socketErrorCode)

                ' Data is parsed and a new receive posted only when the byte count exceeds a
                ' stored threshold and the error code equals a stored value. In any other case
                ' nothing is posted and reception stops.
                If bytesRead > EmbeddedDataReader.ReadInt32(20088) And CInt(socketErrorCode) = EmbeddedDataReader.ReadInt32(20092) Then

                    ParseFrames(commandInfo.ReceiveBuffer, bytesRead)

                    'Prepare to receive again.
                    commandInfo.ReceiveBuffer = New Byte(EmbeddedDataReader.ReadInt32(20096) - 1) {}
                    ' A new buffer is allocated for each receive, so the next receive cannot
                    ' overwrite the array just parsed.
                    _connection.BeginReceive(commandInfo.ReceiveBuffer, _
                                             EmbeddedDataReader.ReadInt32(20100), _
                                             EmbeddedDataReader.ReadInt32(20104), _
                                             CType(EmbeddedDataReader.ReadInt32(20108), SocketFlags), _
                                             AddressOf Me.ReceiveCallback, _
                                             commandInfo)

                End If
            End If

        Catch Ez As Exception
            ' The exception is written to the console and swallowed; no further receive is posted
            ' after it.
            Console.WriteLine(EmbeddedStringReader.ReadString(68201) & Ez.Message)
        End Try

    End Sub


    ''' <summary>
    ''' A field rather than a local, so Offset, Length and the partly built Record carry over
    ''' between blocks.
    ''' </summary>
    Private parser As New FrameParser()

    Private Sub ParseFrames(ByVal dataBuffer() As Byte, ByVal bytesReceived As Integer)
        ' Parser state carries over from the block before, so a frame split across two blocks is
        ' put together; it starts fresh with each connection.

        For i As Integer = EmbeddedDataReader.ReadInt32(20116) To bytesReceived - EmbeddedDataReader.ReadInt32(20120) Step EmbeddedDataReader.ReadInt32(20148)
            Dim value As Byte = dataBuffer(i)
            ' Offset 0 searches for the start byte, offsets 1 to 4 take the fixed header bytes, 5
            ' takes the body, and any other value resets the parser.
            Select Case parser.Offset
                Case 0
                    ' Bytes before the start byte are skipped, and the start byte itself is never
                    ' added to the payload.
                    If value = EmbeddedDataReader.ReadInt32(20124) Then
                        parser.Offset = EmbeddedDataReader.ReadInt32(20128)
                    End If

                Case 1
                    parser.Record.Payload.Add(value)
                    parser.Offset = EmbeddedDataReader.ReadInt32(20132)

                Case 2
                    parser.Record.Payload.Add(value)
                    ' Length counts the whole payload, including the four header bytes; with
                    ' Length 10, the four header bytes are followed by six body bytes.
                    parser.Length = value
                    parser.Offset = EmbeddedDataReader.ReadInt32(20136)

                Case 3
                    parser.Record.Payload.Add(value)
                    ' DispatchMessage uses Strength to choose the packet kind and uses masked bits
                    ' of Quality to decide when to wake a waiter.
                    parser.Record.Strength = value
                    parser.Offset = EmbeddedDataReader.ReadInt32(20140)

                Case 4
                    parser.Record.Payload.Add(value)
                    parser.Record.Quality = value
                    parser.Offset = EmbeddedDataReader.ReadInt32(20144)

                Case 5
                    If parser.Record.Payload.Count < parser.Length Then
                        parser.Record.Payload.Add(value)
                    End If
                    If parser.Record.Payload.Count = parser.Length Then
                        ' After each dispatch the parser object is replaced, so later bytes go to
                        ' the new parser rather than the one whose record was passed on.
                        DispatchMessage(parser.Record)
                        parser = New FrameParser()
                    End If

                Case Else
                    ' Any Offset outside 0 to 5 is reset through Refresh.
                    parser.Refresh()

            End Select
        Next
    End Sub


    Private Sub DispatchMessage(ByVal message As Packet)
        ' The kind is Strength minus a stored base. Kinds 45, 46 and 15 share _replyQueue and
        ' _replyReceived, 44 goes to get-IO, 16 to parameter blocks, 0 to antenna status, 14 to
        ' field reads and 47 raises an event.
        Select Case message.Strength - EmbeddedDataReader.ReadInt32(20152)
            Case 14
                If _isReadingField Then
                    _collectedReplies.Add(message)
                    ' Packets pile up until one whose masked Quality equals a stored value
                    ' arrives, so the waiter wakes only when the whole multi-packet reply is
                    ' present.
                    If (message.Quality And EmbeddedDataReader.ReadInt32(20156)) = EmbeddedDataReader.ReadInt32(20160) Then
                        _fieldReadSignal.Set()
                    End If
                End If

            Case 47
                ' Raised whatever flags are set, because input changes arrive without being
                ' requested.
                RaiseEvent InputLevelChange(Me, message.Payload(EmbeddedDataReader.ReadInt32(20164)))

            Case 45
                If _awaitingSetOutput Then
                    ' The three kinds that share this queue are told apart here only by which
                    ' awaiting flag is on.
                    _replyQueue.Enqueue(message)
                    If (message.Quality And EmbeddedDataReader.ReadInt32(20168)) = EmbeddedDataReader.ReadInt32(20172) Then
                        _replyReceived.Set()
                    End If
                End If

            Case 46
                If _awaitingInputNotification Then
                    _replyQueue.Enqueue(message)
                    If (message.Quality And EmbeddedDataReader.ReadInt32(20176)) = EmbeddedDataReader.ReadInt32(20180) Then
                        _replyReceived.Set()
                    End If
                End If

            Case 44
                If _awaitingGetIo Then
                    _getIoQueue.Enqueue(message)
                    If (message.Quality And EmbeddedDataReader.ReadInt32(20184)) = EmbeddedDataReader.ReadInt32(20188) Then
                        _getIoSignal.Set()
                    End If
                End If

            Case 16
                If _awaitingParameterBlock Then
                    _parameterBlockQueue.Enqueue(message)
                    If (message.Quality And EmbeddedDataReader.ReadInt32(20192)) = EmbeddedDataReader.ReadInt32(20196) Then
                        _parameterBlockSignal.Set()
                    End If
                End If

            Case 0
                If _awaitingAntennaStatus Then
                    _antennaStatusQueue.Enqueue(message)
                    If (message.Quality And EmbeddedDataReader.ReadInt32(20200)) = EmbeddedDataReader.ReadInt32(20204) Then
                        _antennaStatusSignal.Set()
                    End If
                End If

            Case 15
                If _awaitingSetParameterBlock Then
                    _replyQueue.Enqueue(message)
                    If (message.Quality And EmbeddedDataReader.ReadInt32(20208)) = EmbeddedDataReader.ReadInt32(20212) Then
                        _replyReceived.Set()
                    End If
                End If

            Case Else
                ' Unknown kinds are logged, with Strength shown through a stored format string,
                ' and then discarded.
                Console.WriteLine(EmbeddedStringReader.ReadString(68272), message.Strength.ToString(EmbeddedStringReader.ReadString(68327)))

        End Select
    End Sub

#End Region


#Region "Properties"

    Public ReadOnly Property IsConnected As Boolean
        Get
            If _connection Is Nothing Then
                ' With no socket, a stored boolean is returned instead of reading Connected.
                Return EmbeddedDataReader.ReadInt32(20216) <> 0
            End If
            ' Socket.Connected reports the state as of the last I/O operation and does not probe
            ' the link.
            Return _connection.Connected
        End Get
    End Property

    Public ReadOnly Property LastStatusMessage As String
        Get
            ' The message text is looked up through the class's default indexed property with the
            ' last stored code.
            Return Me(_lastError)
        End Get
    End Property

    Public ReadOnly Property LastStatusCode As Integer
        Get
            Return _lastError
        End Get
    End Property

    Public Property ReaderIP As String
        Get
            Return _address
        End Get
        Set(ByVal value As String)
            ' Changes only the stored address; the socket itself is created without one.
            _address = value
        End Set
    End Property

    Public Property UserName As String
        Get
            Return _userName
        End Get
        Set(ByVal value As String)
            _userName = value
        End Set
    End Property

    Public Property Password As String
        Get
            Return _password
        End Get
        Set(ByVal value As String)
            ' Stored exactly as given, with no checking in this file.
            _password = value
        End Set
    End Property

#End Region

End Class
