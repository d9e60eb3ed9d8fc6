' Drives a serial-attached printer: callers open the port, send command strings and read text
' replies one line at a time, while received bytes are parsed on the receive thread. Incoming
' bytes are split into CR/LF-framed lines, which go into a locked reply queue that GetReply
' drains, and into unframed status text, which is checked for a job-complete message that raises
' PQJobComplete. Query methods clear the queue, send a command and then wait, so a reply is
' matched to its command only by arrival order. The nested RxHistoryLogger keeps recent raw bytes
' and dumps them as hex when a short status message arrives.
Imports System.IO.Ports
Imports System.Threading
Imports Holders

Public Class ZebraComm

	Public Delegate Sub PQJobCompleteDelegate(ByVal sender As ZebraComm)
	''' <summary>
	''' Raised on the thread that parses received data (the DataReceived thread or the Mono poll
	''' thread), not on the caller's thread.
	''' </summary>
	Public Event PQJobComplete As PQJobCompleteDelegate

	Public ReadOnly Property PortName() As String
		Get
			Return sp.PortName
		End Get
	End Property
	Public ReadOnly Property IsOpen() As Boolean
		Get
			Return sp.IsOpen
		End Get
	End Property
	Private sp As SerialPort
	Private portLock As New Object
	''' <summary>
	''' Set True by Open and on every receive; set False when GetReply times out.
	''' </summary>
	Private isOn As Boolean
	''' <summary>
	''' Line being built after a CR; Nothing means incoming bytes are outside a line and go to the
	''' status text.
	''' </summary>
	Private strLineBuffer As System.Text.StringBuilder = Nothing
	''' <summary>
	''' Kept across lines until a '0' or '1' arrives while it holds at least 14 characters.
	''' </summary>
	Private strStatusBuffer As System.Text.StringBuilder = Nothing
	''' <summary>
	''' Reply lines, oldest first; always accessed under SyncLock queue and capped at 1000 by
	''' EnqueueReply.
	''' </summary>
	Private queue As Queue(Of String)
	Private printerStatus As String = Nothing
	Private RxHistory As New RxHistoryLogger

	Public Sub New()
		' These settings apply until SetPortConfig or the parameterized Open replaces them.
		sp = New SerialPort
		sp.BaudRate = 25600
		sp.Parity = IO.Ports.Parity.None
		sp.DataBits = 8
		sp.StopBits = StopBits.One
		sp.Handshake = Handshake.None
		queue = New Queue(Of String)(10)
	End Sub
	Public Sub SetPortConfig(ByVal PortName As String, ByVal BaudRate As Integer, ByVal Parity As IO.Ports.Parity, ByVal DataBits As Integer, ByVal StopBits As IO.Ports.StopBits, ByVal Handshake As IO.Ports.Handshake)

		' Assignments run in order and exceptions are swallowed, so a bad value leaves the earlier
		' properties changed and skips the rest; SerialPort rejects a PortName change while open,
		' which is why the Open overload closes first.
		Try
			sp.PortName = PortName
			sp.BaudRate = BaudRate
			sp.Parity = Parity
			sp.DataBits = DataBits
			sp.StopBits = StopBits
			sp.Handshake = Handshake
		Catch ex As Exception
		End Try
	End Sub
	Public Sub Open()
		SyncLock portLock
			If sp.IsOpen Then
				sp.Close()
			End If
			' Removing before adding leaves exactly one subscription however often Open is called;
			' removing an absent handler does nothing.
			RemoveHandler sp.DataReceived, AddressOf SerialDataReceivedEventHandler
			AddHandler sp.DataReceived, AddressOf SerialDataReceivedEventHandler
			' Open failures are swallowed and isOn is still set, so callers must check IsOpen.
			Try
				sp.Open()
				StartReceivePolling()
			Catch ex As Exception
			End Try
			isOn = True
		End SyncLock
	End Sub
	Public Sub Open(ByVal PortName As String, ByVal BaudRate As Integer, ByVal Parity As IO.Ports.Parity, ByVal DataBits As Integer, ByVal StopBits As IO.Ports.StopBits, ByVal Handshake As IO.Ports.Handshake)
		SyncLock portLock
			If sp.IsOpen Then
				sp.Close()
			End If
			SetPortConfig(PortName, BaudRate, Parity, DataBits, StopBits, Handshake)
			RemoveHandler sp.DataReceived, AddressOf SerialDataReceivedEventHandler
			AddHandler sp.DataReceived, AddressOf SerialDataReceivedEventHandler
			Try
				sp.Open()
				StartReceivePolling()
			Catch ex As Exception
			End Try
			isOn = True
		End SyncLock
	End Sub
	Private pollThread As Thread
	' Mono's SerialPort never raises DataReceived, so under Mono a thread watches for received
	' bytes while the port is open and runs the same handler.
	Private Sub StartReceivePolling()
		' Outside Mono the DataReceived event does the work, so no thread is started.
		If Type.GetType("Mono.Runtime") Is Nothing Then Return
		Dim port As SerialPort = sp
		pollThread = New Thread(Sub()
									' The loop also ends once a later call replaces pollThread, so
									' reopening leaves only the newest poller running.
									While port.IsOpen AndAlso Thread.CurrentThread Is pollThread
										Try
											If port.BytesToRead > 0 Then SerialDataReceivedEventHandler(port, Nothing)
										Catch ex As Exception
										End Try
										Thread.Sleep(20)
									End While
								End Sub) With {.IsBackground = True}
		pollThread.Start()
	End Sub
	Public Sub Close()
		If sp.IsOpen Then
			sp.Close()
		End If
		RemoveHandler sp.DataReceived, AddressOf SerialDataReceivedEventHandler
	End Sub

	Public Function GetHostId() As String
		Dim hostId As String = Nothing

		If Not IsOpen Then
			Throw New Exception("Port is not open.")
		End If
		Try
			' Dropping queued lines first makes the next line received count as the answer to this
			' command.
			SyncLock queue
				queue.Clear()
			End SyncLock
			SendData("~HI" & Chr(13))
			hostId = GetReply(2000)
		Catch ex As Exception
		End Try
		Return hostId
	End Function
	Public Function GetHostStatus() As String
		Dim status As String
		Dim hostStatus As String = Nothing
		Dim controlString As String = Nothing
		Dim modeString As String = Nothing
		If Not IsOpen Then
			Throw New Exception("Port is not open.")
		End If
		Try
			SyncLock queue
				queue.Clear()
			End SyncLock
			SendData("~HS" & Chr(13))
			hostStatus = GetReply(2000)
			' Each line gets its own 2-second wait, so this can take about 6 seconds; only a
			' missing first line yields Nothing, later missing lines join as empty text.
			If (hostStatus IsNot Nothing) Then
				controlString = GetReply(2000)
			End If
			If (controlString IsNot Nothing) Then
				modeString = GetReply(2000)
			End If
		Catch ex As Exception
		End Try
		status = Nothing
		If hostStatus IsNot Nothing Then
			status = String.Concat(hostStatus, vbCrLf, controlString, vbCrLf, modeString)
		End If

		Return status
	End Function
	Public Function GetConfig() As String
		Dim configuration As String = Nothing

		If Not IsOpen Then
			Throw New Exception("Port is not open.")
		End If
		Try
			SyncLock queue
				queue.Clear()
			End SyncLock
			SendData("~HQES" & Chr(13))
			configuration = GetReply(2000)
		Catch ex As Exception
		End Try
		Return configuration
	End Function
	Public Sub SendData(ByVal data As String)
		' Write failures, including timeouts after 2000 ms, are swallowed silently.
		sp.WriteTimeout = 2000
		Try
			sp.Write(data)
		Catch ex As Exception
		End Try
	End Sub
	Public Sub SendData(ByVal data() As Byte)
		SendData(data, 0, data.Length)
	End Sub

	Public Sub SendData(ByVal data() As Byte, ByVal offset As Integer, ByVal count As Integer)

		sp.WriteTimeout = 2000
		Try
			sp.Write(data, offset, count)
		Catch ex As Exception
			' Unlike the string overload, a failed byte write beeps.
			Beep()
		End Try
	End Sub
	Public Function GetReply(Optional ByVal millisecondsTimeout As Integer = 2000) As String
		Dim TimerElapsed As New AutoResetEvent(False)
		' One-shot timer (period 0) that signals TimerElapsed once millisecondsTimeout passes.
		Dim HardcopyPollTimer = New System.Threading.Timer(AddressOf OnHardcopyPollExpired, TimerElapsed, millisecondsTimeout, 0)

		Do While queue.Count = 0
			' The queue is rechecked only when WaitOne returns, after 1 s or when the timer fires;
			' with 2000 ms and no reply it checks at about 1000 ms, then returns Nothing at 2000
			' ms, and a reply arriving mid-wait is seen up to 1 s late.
			If TimerElapsed.WaitOne(1000, False) Then
				isOn = False
				HardcopyPollTimer.Dispose()
				Return Nothing
			End If
		Loop
		HardcopyPollTimer.Dispose()

		SyncLock queue
			Return queue.Dequeue
		End SyncLock
	End Function

	' called when the HardcopyPollTimer expires
	Private Sub OnHardcopyPollExpired(ByVal state As Object)
		Dim TimerElapsed As AutoResetEvent = TryCast(state, AutoResetEvent)
		If (TimerElapsed IsNot Nothing) Then
			TimerElapsed.Set()
		End If
	End Sub


	Private Sub SerialDataReceivedEventHandler(ByVal sender As Object, ByVal e As SerialDataReceivedEventArgs)
		Try
			' Only the current port is accepted; the Mono poller passes the port and Nothing
			' arguments, which works while that port is still sp.
			If Object.Equals(sender, sp) Then
				isOn = True
				' A 10000-byte buffer; reads repeat until nothing is pending, and each chunk is
				' parsed in order so partial lines carry over.
				Dim buff(9999) As Byte
				While (sp.BytesToRead > 0)
					Dim iBytesRead As Integer = sp.Read(buff, 0, buff.Length)
					ProcessDataBlock(buff, iBytesRead)
				End While
			End If
		Catch ex As Exception
			AppStartup.WriteLogEntry("Error in Outbound Verify: " & vbCrLf & ex.ToString())
		End Try
	End Sub


	' process a block of incoming bytes.
	Private Sub ProcessDataBlock(ByVal buff() As Byte, ByVal iSize As Integer)
		' Example: CR, 'O', 'K', LF starts a line at CR, appends O and K, then LF enqueues "OK"
		' and leaves the line; CR then LF after text enqueues the text and then an empty line.
		Dim strLine As String
		Dim idx As Integer = 0
		For idx = 0 To iSize - 1
			Dim b As Byte = buff(idx)
			' Every byte is recorded, including those the cases below drop.
			RxHistory.Store(b)
			Select Case b
				Case &HD
					If (strLineBuffer IsNot Nothing) Then
						EnqueueReply(strLineBuffer.ToString)
					End If
					strLineBuffer = New System.Text.StringBuilder
				Case &HA
					If (strLineBuffer IsNot Nothing) Then
						strLine = strLineBuffer.ToString()
						EnqueueReply(strLine)
					End If
					strLineBuffer = Nothing
				' Inside a line, '0' and '1' are ordinary text. Outside a line, they are part of the
				' unframed status text until it holds a whole job-complete message (14 characters:
				' two, then two more, then "###1d1B0AR"); then the digit ends it and runs the
				' job-complete check, and is not kept.
				Case &H30, &H31
					If (strLineBuffer IsNot Nothing) Then
						strLineBuffer.Append(Chr(b))
					ElseIf (strStatusBuffer IsNot Nothing) AndAlso strStatusBuffer.Length >= 14 Then
						printerStatus = strStatusBuffer.ToString()
						strStatusBuffer = Nothing
						PQJobCompleteReceived(printerStatus) 'Job completion received
					Else
						If (strStatusBuffer Is Nothing) Then strStatusBuffer = New System.Text.StringBuilder
						strStatusBuffer.Append(Chr(b))
					End If
				' Catches printable bytes other than '0' and '1', which the earlier case takes
				' first; remaining control bytes and bytes above 0x7F are discarded.
				Case &H20 To &H7F
					If (strLineBuffer IsNot Nothing) Then
						strLineBuffer.Append(Chr(b))
					Else
						If (strStatusBuffer Is Nothing) Then
							strStatusBuffer = New System.Text.StringBuilder
						End If
						strStatusBuffer.Append(Chr(b))
					End If
			End Select
		Next
	End Sub
	Private Sub EnqueueReply(ByVal strLine As String)
		SyncLock queue
			' Drops the oldest line so unread replies cannot grow past 1000.
			If (queue.Count >= 1000) Then
				queue.Dequeue()
			End If
			queue.Enqueue(strLine)
		End SyncLock
	End Sub
	Private Sub PQJobCompleteReceived(ByVal completeStatusString As String)
		' Short strings are logged and the raw byte history is dumped; ProcessDataBlock only
		' passes strings of 14 or more characters.
		If completeStatusString.Length < 13 Then
			AppStartup.WriteLogEntry("PQ Job Incomplete TEST" & completeStatusString.ToString())
			RxHistory.WriteToFile()
			Return
		End If

		' Case-insensitive; text not starting with "1d" is silently discarded. Substring(4, 10)
		' covers characters 4 to 13, so "1dAB###1d1B0AR" raises the event.
		If String.Compare(completeStatusString.Substring(0, 2), "1d", True) = 0 Then
			If completeStatusString.Length < 13 Then
				AppStartup.WriteLogEntry("PQ Job Incomplete " & completeStatusString.ToString())
				Return
			End If
			If String.Compare(completeStatusString.Substring(4, 10), "###1d1B0AR", True) = 0 Then
				OnPQJobComplete()
			Else
				AppStartup.WriteLogEntry("PQ Job Incomplete " & completeStatusString.ToString())
			End If
		End If
	End Sub

	Private Sub OnPQJobComplete()
		' With no subscribers RaiseEvent does nothing.
		RaiseEvent PQJobComplete(Me)
	End Sub

	Public Class RxHistoryLogger
		Private Const rxStoreLimit As Integer = 5000
		Dim rxQueue As New Queue(Of Byte)

		Public Sub Store(ByVal b As Byte)
			' Trims to 5000 before adding, so at most 5001 bytes are held.
			While rxQueue.Count > rxStoreLimit
				rxQueue.Dequeue()
			End While
			rxQueue.Enqueue(b)
		End Sub

		Public Sub WriteToFile()
			' A snapshot copy, so the pool thread never touches the live queue while Store keeps
			' adding.
			Dim buffOfRxContents As Byte() = New Byte(rxQueue.Count - 1) {}
			rxQueue.CopyTo(buffOfRxContents, 0)
			ThreadPool.QueueUserWorkItem(AddressOf WriteBufferToFile, buffOfRxContents)
		End Sub

		Private Sub WriteBufferToFile(ByVal state As Object)
			Dim buff As Byte() = TryCast(state, Byte())
			If (buff Is Nothing) Then
				Return
			End If
			Try
				Dim dir = "C:\OV_truck\" + " Device Diagnostics"
				Dim filePrefix As String = "BurnInTestLogs_"
				Dim date_and_time = DateTime.Now
				' The name uses the date and the minute-of-hour ("mm"), so dumps sharing both
				' append to one file.
				Dim filename = (filePrefix & " " & date_and_time.ToString("yyyy-MM-dd mm") & ".txt")
				Dim str As String = ""
				Dim strbytes As String = ""
				Dim strchars As String = ""
				str = str & "Rx history " & date_and_time.ToString("HH:mm:ss") & vbCrLf
				Dim i As Integer
				For i = 0 To buff.Length - 1
					' Flushes a row before the 17th, 33rd and later bytes, giving 16 bytes per
					' row: hex, "|", then characters.
					If i Mod 16 = 0 And i <> 0 Then
						Dim strs() As String = New String() {str, strbytes, "|", strchars, vbCrLf}
						str = String.Concat(strs)
						strbytes = ""
						strchars = ""
					End If

					Dim b = buff(i)

					' Lowercase hex without zero padding: 10 becomes "a", 255 becomes "ff".
					strbytes = String.Concat(strbytes, b.ToString("x"), " ")
					If b > 31 And b < 128 Then
						strchars = String.Concat(strchars, Chr(b))
					Else
						strchars = String.Concat(strchars, ".")
					End If
				Next

				' Only the final row is padded to 56 characters before its "|".
				strbytes = strbytes.PadRight(56, " "c)
				Dim strSingles() As String = New String() {str, strbytes, "|", strchars, vbCrLf}
				str = String.Concat(strSingles)
				If Not dir.EndsWith("\") Then
					dir = String.Concat(dir, "\")
				End If
				If Not IO.Directory.Exists(dir) Then
					IO.Directory.CreateDirectory(dir)
				End If
				' A Static local persists across calls, so appends from pool threads on the same
				' logger take turns.
				Static fileLock As New Object
				SyncLock fileLock
					IO.File.AppendAllText(dir & filename, str)
				End SyncLock
			Catch ex As Exception
				AppStartup.WriteLogEntry("Write Rx to log file" & ex.ToString())
			End Try
		End Sub
	End Class ' RxHistoryLogger
End Class
