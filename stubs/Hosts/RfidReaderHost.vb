' Stand-in for the RFID reader (XR400): TCP on 127.0.0.1:3000 (setting RFIDPort), speaking the
' framing stated in stubs/embedded-data.txt (the stand-in's own choice, read from that file; the
' real reader's numbers are hidden). It keeps each antenna's parameters as they are set, reports
' antennas 1 to 4 as connected, keeps four input and four output pins, and reports the tags that
' are presented on the console: "tag <24 or 16 hex digits> [antenna 1-4]" puts a tag in the field
' for the reads of the next two seconds; "pin <1-4> on|off" sets an input pin; "drop" closes
' the program's connections (every one still open).
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Threading

Public Class RfidReaderHost

    Private Const Port As Integer = 3000
    Private Const FieldSeconds As Double = 2
    ' Commands (after the frame header) and reply types.
    Private Const CmdAntennaStatus As Byte = 2, CmdSetOutput As Byte = 5, CmdGetParameters As Byte = 8
    Private Const CmdReadField As Byte = &H22, CmdSetParameters As Byte = &H20, CmdInputNotify As Byte = 1
    Private Const ReplyAntennaStatus As Byte = 0, ReplyReadField As Byte = 14, ReplySetParameters As Byte = 15
    Private Const ReplyGetParameters As Byte = 16, ReplyIO As Byte = 44, ReplySetOutput As Byte = 45
    Private Const ReplyInputNotify As Byte = 46, ReplyInputChange As Byte = 47
    Private Const ErrorFlag As Byte = &H80, TagReport As Byte = 33
    ' The Antenna values that the program uses for antennas 1 to 4.
    Private Shared ReadOnly AntennaIds As Byte() = {160, 176, 192, 208}

    Private Shared mFraming As Dictionary(Of Integer, Integer)
    Private Shared ReadOnly mLock As New Object
    Private Shared mClient As Socket
    Private Shared ReadOnly mConnections As New List(Of Socket)
    ' Per antenna 1-4: power, environment, combined, tag protocol, write power.
    Private Shared ReadOnly mParameters(3)() As Byte
    Private Shared mInputs As Byte, mOutputs As Byte, mMonitoredInputs As Byte
    Private Shared ReadOnly mField As New List(Of KeyValuePair(Of Byte(), Integer))
    Private Shared ReadOnly mFieldUntil As New List(Of DateTime)

    Public Shared Sub Start()
        mFraming = ReadFraming(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "embedded-data.txt"))
        For i As Integer = 0 To 3
            mParameters(i) = New Byte(4) {}
        Next
        Program.Commands("tag") = AddressOf PresentTag
        Program.Commands("pin") = AddressOf SetInput
        Program.Commands("drop") = Sub(args) Drop()
        Dim listener As New TcpListener(IPAddress.Loopback, Port)
        listener.Start()
        Program.Log("rfid", "listening on 127.0.0.1:" & Port)
        Dim t As New Thread(Sub()
                                While True
                                    Dim client As Socket = listener.AcceptSocket()
                                    SyncLock mLock
                                        mClient = client
                                        mConnections.Add(client)
                                    End SyncLock
                                    Program.Log("rfid", "program connected")
                                    Dim worker As New Thread(Sub() Serve(client)) With {.IsBackground = True}
                                    worker.Start()
                                End While
                            End Sub) With {.IsBackground = True}
        t.Start()
    End Sub

    Private Shared Function ReadFraming(ByVal file As String) As Dictionary(Of Integer, Integer)
        Dim values As New Dictionary(Of Integer, Integer)
        For Each line In IO.File.ReadAllLines(file)
            Dim fields = line.Split("#"c)(0).Split({" "c, ChrW(9)}, StringSplitOptions.RemoveEmptyEntries)
            If fields.Length >= 2 Then values(Integer.Parse(fields(0))) = Integer.Parse(fields(1))
        Next
        Return values
    End Function

    Private Shared Function F(ByVal offset As Integer) As Integer
        Dim value As Integer
        mFraming.TryGetValue(offset, value)
        Return value
    End Function

    ' The program's checksum over buffer(start) .. buffer(last), as RfidReader.ComputeCrc works it.
    Private Shared Function Checksum(ByVal buffer As Byte(), ByVal start As Integer, ByVal last As Integer) As Integer
        Dim table(F(21868) - 1) As Integer
        For offset As Integer = 21872 To 23912 Step 8
            If F(offset) < table.Length Then table(F(offset)) = F(offset + 4)
        Next
        Dim value As Integer = F(19976)
        For i As Integer = start To last Step F(19992)
            value = (value >> F(19984)) Xor table((value Xor buffer(i)) And F(19988))
        Next
        Return value Xor F(19996)
    End Function

    Private Shared Sub Serve(ByVal client As Socket)
        Try
            Using stream As New NetworkStream(client, True)
                Dim headerSize As Integer = F(20000)
                Do
                    Dim first As Integer = stream.ReadByte()
                    If first < 0 Then Exit Do
                    If first <> F(20016) Then Continue Do
                    Dim header(headerSize - 1) As Byte
                    header(0) = CByte(first)
                    ReadExactly(stream, header, 1, headerSize - 1)
                    ' The command's length follows from its first bytes.
                    Dim start(1) As Byte
                    ReadExactly(stream, start, 0, 2)
                    Dim length As Integer
                    If start(0) <> 0 Then
                        length = start(1)
                    ElseIf start(1) = CmdReadField Then
                        length = 3
                    ElseIf start(1) = CmdSetParameters Then
                        length = 11
                    Else
                        length = 6
                    End If
                    Dim frame(headerSize + length + F(20004) - 1) As Byte
                    Array.Copy(header, frame, headerSize)
                    Array.Copy(start, 0, frame, headerSize, 2)
                    ReadExactly(stream, frame, headerSize + 2, frame.Length - headerSize - 2)
                    Dim sum As Integer = Checksum(frame, F(20036), frame.Length - F(20040) - F(19980))
                    Dim received As Integer = frame(frame.Length - F(20044)) Or (frame(frame.Length - F(20052)) << 8)
                    If received <> (sum And &HFFFF) Then
                        Program.Log("rfid", "frame with a bad checksum ignored")
                        Continue Do
                    End If
                    Dim command(length - 1) As Byte
                    Array.Copy(frame, headerSize, command, 0, length)
                    Dim reply As Byte() = Answer(command)
                    If reply IsNot Nothing Then stream.Write(reply, 0, reply.Length)
                Loop
            End Using
        Catch ex As IOException
        Catch ex As ObjectDisposedException
        End Try
        SyncLock mLock
            mConnections.Remove(client)
        End SyncLock
        Program.Log("rfid", "program disconnected")
    End Sub

    Private Shared Sub ReadExactly(ByVal stream As Stream, ByVal buffer As Byte(), ByVal offset As Integer, ByVal count As Integer)
        While count > 0
            Dim n As Integer = stream.Read(buffer, offset, count)
            If n = 0 Then Throw New IOException("closed")
            offset += n
            count -= n
        End While
    End Sub

    ' A reply frame: start byte, length (of itself, type, status and data), type, status, data.
    Private Shared Function Reply(ByVal type As Byte, ByVal status As Byte, ByVal ParamArray data As Byte()) As Byte()
        Dim frame As New List(Of Byte) From {CByte(F(20124)), CByte(3 + data.Length), CByte(type + F(20152)), status}
        frame.AddRange(data)
        Return frame.ToArray()
    End Function

    Private Shared Function Answer(ByVal command As Byte()) As Byte()
        SyncLock mLock
            Select Case command(0)
                Case CmdAntennaStatus
                    Dim combined As Byte = 0
                    For i As Integer = 0 To 3
                        If mParameters(i)(2) <> 0 Then combined = combined Or AntennaBit(i)
                    Next
                    Program.Log("rfid", "antenna status")
                    ' The data byte is fixed at &H33, which is the AntennaBit values of all four
                    ' antennas combined (1, 16, 2 and 32), so every antenna reads as connected
                    ' here whatever is cabled, unlike a physical reader, which reports the ports
                    ' it detects.
                    Return Reply(ReplyAntennaStatus, combined, &H33)
                Case CmdSetOutput
                    mOutputs = CByte((mOutputs And Not command(2)) Or (command(3) And command(2)))
                    Program.Log("rfid", "outputs " & Convert.ToString(mOutputs, 2).PadLeft(4, "0"c))
                    Return Reply(ReplySetOutput, 0, mOutputs)
                Case CmdGetParameters
                    If command(2) = 0 Then
                        Program.Log("rfid", "I/O read")
                        Return Reply(ReplyIO, mInputs, mOutputs)
                    End If
                    Dim antenna As Integer = Array.IndexOf(AntennaIds, command(2))
                    If antenna < 0 Then Return Reply(ReplyGetParameters, ErrorFlag, 6)
                    Dim p As Byte() = mParameters(antenna)
                    Program.Log("rfid", "parameters of antenna " & (antenna + 1) & " read")
                    Return Reply(ReplyGetParameters, 0, p(0), p(1), p(3), p(4))
                Case 0
                    Select Case command(1)
                        Case CmdSetParameters
                            Dim antenna As Integer = Array.IndexOf(New Byte() {1, 2, 4, 8}, command(2))
                            If antenna < 0 Then Return Reply(ReplySetParameters, ErrorFlag, 6)
                            mParameters(antenna) = New Byte() {command(3), command(4), command(5), command(9), command(10)}
                            Program.Log("rfid", String.Format("antenna {0}: power {1}, environment {2}, combined {3}, tag protocol {4}, write power {5}",
                                                              antenna + 1, command(3), command(4), command(5), command(9), command(10)))
                            Return Reply(ReplySetParameters, 0, 0)
                        Case CmdReadField
                            Return FieldReport()
                        Case CmdInputNotify
                            mMonitoredInputs = command(3)
                            Program.Log("rfid", "input notification for pins " & Convert.ToString(mMonitoredInputs, 2))
                            Return Reply(ReplyInputNotify, 0, 0)
                    End Select
            End Select
            Program.Log("rfid", "unknown command " & BitConverter.ToString(command))
            Return Reply(ReplySetOutput, ErrorFlag, 8)
        End SyncLock
    End Function

    ' Antenna n's bit in the status bytes: 1 and 3 in the low nibble, 2 and 4 in the high one.
    Private Shared Function AntennaBit(ByVal index As Integer) As Byte
        Return CByte(If(index Mod 2 = 0, 1, 16) << (index \ 2))
    End Function

    ' The tags in the field: their count, the antenna, then per tag a header (Gen2, ID length) and
    ' the ID in the reader's byte order (reversed).
    Private Shared Function FieldReport() As Byte()
        For i As Integer = mField.Count - 1 To 0 Step -1
            If mFieldUntil(i) < DateTime.Now Then mField.RemoveAt(i) : mFieldUntil.RemoveAt(i)
        Next
        Dim data As New List(Of Byte) From {CByte(mField.Count), 0, 0, 0, 0, 0, 0,
                                            If(mField.Count > 0, AntennaIds(mField(0).Value), CByte(0)), 0, 0}
        For Each tag In mField
            data.Add(CByte(If(tag.Key.Length = 12, &HB, &H8)))
            data.Add(0)
            data.AddRange(tag.Key.Reverse())
        Next
        If mField.Count > 0 Then Program.Log("rfid", "field read: " & mField.Count & " tag(s)")
        Return Reply(ReplyReadField, TagReport, data.ToArray())
    End Function

    Private Shared Sub PresentTag(ByVal args As String())
        Dim hex As String = args(0)
        Dim id(hex.Length \ 2 - 1) As Byte
        For i As Integer = 0 To id.Length - 1
            id(i) = Convert.ToByte(hex.Substring(2 * i, 2), 16)
        Next
        Dim antenna As Integer = If(args.Length > 1, Integer.Parse(args(1)) - 1, 0)
        SyncLock mLock
            mField.Add(New KeyValuePair(Of Byte(), Integer)(id, antenna))
            mFieldUntil.Add(DateTime.Now.AddSeconds(FieldSeconds))
        End SyncLock
        Program.Log("rfid", "tag " & hex & " in the field at antenna " & (antenna + 1))
    End Sub

    Private Shared Sub SetInput(ByVal args As String())
        Dim bit As Byte = CByte(1 << (Integer.Parse(args(0)) - 1))
        SyncLock mLock
            mInputs = If(args(1).ToLowerInvariant() = "on", mInputs Or bit, mInputs And Not bit)
            If (mMonitoredInputs And bit) <> 0 AndAlso mClient IsNot Nothing Then
                Try
                    mClient.Send(Reply(ReplyInputChange, 0, mInputs))
                Catch ex As SocketException
                End Try
            End If
        End SyncLock
    End Sub

    Private Shared Sub Drop()
        SyncLock mLock
            ' Shutdown first, so that the program sees its connection end at once, also while a
            ' Serve thread is blocked reading it.
            For Each connection In mConnections
                Try
                    connection.Shutdown(SocketShutdown.Both)
                Catch ex As SocketException
                End Try
                connection.Close()
            Next
            mClient = Nothing
        End SyncLock
    End Sub

End Class
