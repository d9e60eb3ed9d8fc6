' Stand-in for the three Zebra label printers (top, bottom, direct ship) on serial ports: socat
' makes a pseudo serial port pair for each; the program's ends are /dev/ttyUSB-ov-top,
' /dev/ttyUSB-ov-bottom and /dev/ttyUSB-ov-direct (the settings TopAppSerialPortName,
' BottomAppSerialPortName, DirectShipPrinterPort; under /dev/ttyUSB so that the serial port list
' shows them, which needs root), and this stand-in holds the other ends in /tmp. Each
' printer answers ~HI (host identification) and ~HS (host status, its three lines as the ZPL
' manual gives them) in lines framed CR ... LF, cancels its buffer on ~JA, and takes each
' ^XA ... ^XZ format into its buffer; it prints one buffered format every half second unless its
' paper is out or it is paused, writing it to printed/<printer>/label-NNNN.zpl beside Hosts.exe,
' and then sends its job-complete message. Console: "paper <printer> out|in", "pause <printer>
' on|off".
Imports System.IO
Imports System.Text
Imports System.Threading

Public Class PrinterHost

    Private Const JobComplete As String = "1dPQ###1d1B0AR0"
    Private ReadOnly mName As String
    Private ReadOnly mPort As FileStream
    Private ReadOnly mLock As New Object
    Private ReadOnly mBuffer As New Queue(Of String)
    Private mPaperOut As Boolean, mPaused As Boolean, mPrinted As Integer
    Private Shared ReadOnly mPrinters As New Dictionary(Of String, PrinterHost)(StringComparer.OrdinalIgnoreCase)
    Private Shared ReadOnly mSocat As New List(Of Process)

    Public Shared Sub Start()
        AddHandler AppDomain.CurrentDomain.ProcessExit, Sub(s, e) StopSocat()
        AddHandler Console.CancelKeyPress, Sub(s, e) StopSocat()
        For Each name In {"top", "bottom", "direct"}
            Dim link As String = "/dev/ttyUSB-ov-" & name, hostEnd As String = "/tmp/ov-printer-" & name & ".host"
            File.Delete(link) : File.Delete(hostEnd)
            mSocat.Add(Process.Start(New ProcessStartInfo("socat", String.Format("pty,raw,echo=0,link={0} pty,raw,echo=0,link={1}", link, hostEnd)) With {.UseShellExecute = False}))
            For attempt = 1 To 50
                If File.Exists(hostEnd) AndAlso File.Exists(link) Then Exit For
                Thread.Sleep(100)
            Next
            mPrinters(name) = New PrinterHost(name, hostEnd)
            Program.Log("printer", name & " on " & link)
        Next
        Program.Commands("paper") = Sub(args) mPrinters(args(0)).SetState(paperOut:=args(1).ToLowerInvariant() = "out", paused:=Nothing)
        Program.Commands("pause") = Sub(args) mPrinters(args(0)).SetState(paperOut:=Nothing, paused:=args(1).ToLowerInvariant() = "on")
    End Sub

    Private Shared Sub StopSocat()
        For Each p In mSocat
            If Not p.HasExited Then p.Kill()
        Next
    End Sub

    Private Sub New(ByVal name As String, ByVal device As String)
        mName = name
        mPort = New FileStream(device, FileMode.Open, FileAccess.ReadWrite, FileShare.ReadWrite, 1)
        Dim reader As New Thread(AddressOf Receive) With {.IsBackground = True}
        reader.Start()
        Dim printer As New Thread(AddressOf Print) With {.IsBackground = True}
        printer.Start()
    End Sub

    Private Sub SetState(ByVal paperOut As Boolean?, ByVal paused As Boolean?)
        SyncLock mLock
            If paperOut.HasValue Then mPaperOut = paperOut.Value
            If paused.HasValue Then mPaused = paused.Value
        End SyncLock
        Program.Log("printer", String.Format("{0}: paper {1}, {2}", mName, If(mPaperOut, "out", "in"), If(mPaused, "paused", "running")))
    End Sub

    Private Sub Send(ByVal text As String)
        Dim bytes As Byte() = Encoding.ASCII.GetBytes(text)
        SyncLock mPort
            mPort.Write(bytes, 0, bytes.Length)
            mPort.Flush()
        End SyncLock
    End Sub

    Private Sub Receive()
        Dim text As New StringBuilder()
        Dim buffer(4095) As Byte
        Do
            Dim n As Integer = mPort.Read(buffer, 0, buffer.Length)
            If n <= 0 Then Thread.Sleep(50) : Continue Do
            text.Append(Encoding.ASCII.GetString(buffer, 0, n))
            Do
                Dim s As String = text.ToString()
                Dim command As Integer = s.IndexOf("~"c)
                Dim format As Integer = s.IndexOf("^XA", StringComparison.Ordinal)
                If format >= 0 AndAlso (command < 0 OrElse format < command) Then
                    Dim formatEnd As Integer = s.IndexOf("^XZ", format, StringComparison.Ordinal)
                    If formatEnd < 0 Then Exit Do
                    SyncLock mLock
                        mBuffer.Enqueue(s.Substring(format, formatEnd + 3 - format))
                    End SyncLock
                    Program.Log("printer", mName & ": label format received")
                    text.Remove(0, formatEnd + 3)
                ElseIf command >= 0 AndAlso s.Length >= command + 3 Then
                    Answer(s.Substring(command, 3).ToUpperInvariant())
                    text.Remove(0, command + 3)
                Else
                    Exit Do
                End If
            Loop
        Loop
    End Sub

    Private Sub Answer(ByVal command As String)
        Select Case command
            Case "~HI"
                Send(vbCr & "ZT230-200dpi,V72.19.15Z,8,8192KB" & vbLf)
            Case "~HS"
                Dim formats As Integer
                SyncLock mLock
                    formats = mBuffer.Count
                End SyncLock
                ' aaa,b paper out,c pause,dddd label length,eee formats in buffer,f buffer full,g,h,iii,j,k,l
                Send(String.Format(vbCr & "030,{0},{1},1218,{2:000},0,0,0,000,0,0,0" & vbLf & vbCr & "001,0,0,0,1,2,6,0,00000000,1,000" & vbLf & vbCr & "1234,0" & vbLf,
                                   If(mPaperOut, 1, 0), If(mPaused, 1, 0), formats))
            Case "~JA"
                SyncLock mLock
                    mBuffer.Clear()
                End SyncLock
                Program.Log("printer", mName & ": buffer cancelled")
            Case Else
                Program.Log("printer", mName & ": command " & command & " ignored")
        End Select
    End Sub

    Private Sub Print()
        Dim folder As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "printed", mName)
        Directory.CreateDirectory(folder)
        Do
            Thread.Sleep(500)
            Dim label As String = Nothing
            SyncLock mLock
                If mBuffer.Count > 0 AndAlso Not mPaperOut AndAlso Not mPaused Then
                    label = mBuffer.Dequeue()
                    mPrinted += 1
                End If
            End SyncLock
            If label Is Nothing Then Continue Do
            Dim file As String = Path.Combine(folder, String.Format("label-{0:0000}.zpl", mPrinted))
            IO.File.WriteAllText(file, label)
            Program.Log("printer", mName & ": printed " & file)
            Send(JobComplete)
        Loop
    End Sub

End Class
