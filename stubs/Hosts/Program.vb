' Stand-ins for the hosts that Outbound Verify talks to. "Hosts.exe" starts every host; host names
' as arguments ("Hosts.exe sql") start only those. Each host prints one line per request it serves,
' prefixed with its name. Input a person gives a device is typed on the console, one command a line.
Imports System.Threading

Module Program

    Private ReadOnly ConsoleLock As New Object

    ''' <summary>Console commands, by their first word; each host adds its own.</summary>
    Public ReadOnly Commands As New Dictionary(Of String, Action(Of String()))(StringComparer.OrdinalIgnoreCase)

    Sub Main(ByVal args() As String)
        Dim names As String() = If(args.Length = 0, New String() {"sql", "sap", "rfid", "printer", "dio", "connectship"}, args)
        For Each name In names
            Select Case name.ToLowerInvariant()
                Case "sql" : SqlServerHost.Start()
                Case "sap" : SapHost.Start()
                Case "rfid" : RfidReaderHost.Start()
                Case "printer" : PrinterHost.Start()
                Case "dio" : DioHost.Start()
                Case "connectship" : ConnectShipHost.Start()
                Case Else : Log("hosts", "unknown host " & name)
            End Select
        Next
        Dim line As String = Console.ReadLine()
        While line IsNot Nothing
            Dim words As String() = line.Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries)
            If words.Length > 0 Then
                If Commands.ContainsKey(words(0)) Then
                    Commands(words(0))(words.Skip(1).ToArray())
                    Log("hosts", "done: " & line)
                Else
                    Log("hosts", "unknown command " & line)
                End If
            End If
            line = Console.ReadLine()
        End While
        Thread.Sleep(Timeout.Infinite)
    End Sub

    ''' <summary>Serves HTTP requests under the prefix, each on a pool thread.</summary>
    Public Sub ServeHttp(ByVal prefix As String, ByVal serve As Action(Of Net.HttpListenerContext))
        Dim listener As New Net.HttpListener()
        listener.Prefixes.Add(prefix)
        listener.Start()
        Dim t As New Thread(Sub()
                                While True
                                    Dim context = listener.GetContext()
                                    ThreadPool.QueueUserWorkItem(Sub(state) serve(context))
                                End While
                            End Sub) With {.IsBackground = True}
        t.Start()
    End Sub

    Public Sub Log(ByVal host As String, ByVal text As String)
        SyncLock ConsoleLock
            Console.WriteLine(host & ": " & text)
        End SyncLock
    End Sub

End Module
