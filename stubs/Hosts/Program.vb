' Stand-ins for the hosts that Outbound Verify talks to. "Hosts.exe" starts every host; host names
' as arguments ("Hosts.exe sql") start only those. Each host prints one line per request it serves,
' prefixed with its name. Input a person gives a device is typed on the console, one command a line.
Imports System.Threading

Module Program

    Private ReadOnly ConsoleLock As New Object

    Sub Main(ByVal args() As String)
        Dim names As String() = If(args.Length = 0, New String() {"sql"}, args)
        For Each name In names
            Select Case name.ToLowerInvariant()
                Case "sql" : SqlServerHost.Start()
                Case Else : Log("hosts", "unknown host " & name)
            End Select
        Next
        Dim line As String = Console.ReadLine()
        While line IsNot Nothing
            If line.Trim() <> "" Then Log("hosts", "unknown command " & line)
            line = Console.ReadLine()
        End While
        Thread.Sleep(Timeout.Infinite)
    End Sub

    Public Sub Log(ByVal host As String, ByVal text As String)
        SyncLock ConsoleLock
            Console.WriteLine(host & ": " & text)
        End SyncLock
    End Sub

End Module
