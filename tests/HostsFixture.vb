Imports System.Diagnostics
Imports System.IO
Imports System.Net.Sockets
Imports System.Threading

''' <summary>
''' Starts the stand-in hosts (stubs/Hosts, built with the tests) for a test class and stops them
''' by their process id when the class is done.
''' </summary>
Public MustInherit Class HostsFixture
    Implements IDisposable

    ''' <summary>
    ''' This is the hosts process. It is started once per fixture and shared by all tests of the
    ''' class that uses the fixture, and Dispose stops it together with its children.
    ''' </summary>
    Private ReadOnly mHosts As Process

    Protected Sub New(ByVal hostNames As String, ByVal port As Integer)
        ' Set before anything runs, so the code under test writes its logs to a folder under the
        ' temp path.
        AppStartup.gLogFolder = Path.Combine(Path.GetTempPath(), "ov-test-logs") & Path.DirectorySeparatorChar
        ' Four levels up from the test output folder is taken as the root under which the hosts
        ' project's build output lies.
        Dim exe = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "../../../../stubs/Hosts/bin/Debug/net48/Hosts.exe"))
        ' The hosts run under mono with the host names as arguments. Input is redirected so
        ' Command can type on the hosts' console.
        mHosts = Process.Start(New ProcessStartInfo("mono", """" & exe & """ " & hostNames) With {
            .UseShellExecute = False, .RedirectStandardInput = True, .RedirectStandardOutput = True})
        ' Lines arrive on another thread, so a concurrent queue lets tests read Output while lines
        ' are still being added. The Nothing raised at end of stream is queued too.
        AddHandler mHosts.OutputDataReceived, Sub(s, e) Output.Enqueue(e.Data)
        mHosts.BeginOutputReadLine()
        ' Up to 100 attempts, 100 ms apart after each failure. If the host never becomes ready,
        ' the constructor returns anyway and the tests meet the failure.
        For attempt = 1 To 100
            If port = 0 Then
                ' A host without a port is ready once it has said where it listens.
                If Output.Count > 0 Then Exit For
                Thread.Sleep(100)
                Continue For
            End If
            Try
                ' A successful connect proves the port is listening, and Using closes the probe
                ' connection at once.
                Using client As New TcpClient("127.0.0.1", port)
                    Exit For
                End Using
            Catch ex As SocketException
                Thread.Sleep(100)
            End Try
        Next
    End Sub

    ''' <summary>The lines the hosts printed.</summary>
    Public ReadOnly Output As New Concurrent.ConcurrentQueue(Of String)

    ''' <summary>Types a command on the hosts' console.</summary>
    Public Sub Command(ByVal line As String)
        mHosts.StandardInput.WriteLine(line)
        ' Flushing makes the line reach the host now instead of waiting in the writer's buffer.
        mHosts.StandardInput.Flush()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If mHosts.HasExited Then Return
        ' pkill -P ends the children of the mono process first, because on Unix killing a parent
        ' alone leaves its children running.
        Process.Start("pkill", "-P " & mHosts.Id).WaitForExit()
        mHosts.Kill()
        ' Waiting here means the process has ended before the next class's fixture is created.
        mHosts.WaitForExit()
    End Sub

End Class

Public Class SqlHostFixture
    Inherits HostsFixture

    Public Sub New()
        ' Readiness is judged by port 1433, the SQL Server default.
        MyBase.New("sql", 1433)
    End Sub

End Class

Public Class SapHostFixture
    Inherits HostsFixture

    Public Sub New()
        MyBase.New("sap", 8002)
        ' The SAP settings point at the local host on the same port the base constructor waited
        ' for.
        Global.Holders.SettingsModule.Settings.SAPAIIServer = "127.0.0.1"
        Global.Holders.SettingsModule.Settings.SAPAIIPort = 8002
    End Sub

End Class

Public Class RfidHostFixture
    Inherits HostsFixture

    Public Sub New()
        MyBase.New("rfid", 3000)
    End Sub

End Class

Public Class PrinterHostFixture
    Inherits HostsFixture

    Public Sub New()
        ' With port 0 the base constructor waits only for the first output line. This loop then
        ' waits, with no time limit, for the line that announces the direct printer.
        MyBase.New("printer", 0)
        While Not Output.Any(Function(line) line IsNot Nothing AndAlso line.StartsWith("printer: direct"))
            Thread.Sleep(100)
        End While
    End Sub

    ''' <summary>The labels a stand-in printer has printed, in order.</summary>
    Public Function Printed(ByVal printer As String) As String()
        ' Each printer's labels are files in its own folder. They are sorted by path, and the
        ' summary's print order relies on that sort.
        Dim folder = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "../../../../stubs/Hosts/bin/Debug/net48/printed", printer))
        Return Directory.GetFiles(folder).OrderBy(Function(f) f).Select(Function(f) File.ReadAllText(f)).ToArray()
    End Function

End Class

Public Class DioHostFixture
    Inherits HostsFixture

    Public Sub New()
        MyBase.New("dio", 0)
    End Sub

End Class

Public Class DropShipHostFixture
    Inherits HostsFixture

    Public Sub New()
        ' Two hosts share one process, but only port 8003 is polled, so the SQL host itself is not
        ' waited for.
        MyBase.New("sql connectship", 8003)
        Global.Holders.SettingsModule.Settings.ProgisticsServer = "127.0.0.1"
    End Sub

End Class

Public Class AllHostsFixture
    Inherits HostsFixture

    Public Sub New()
        ' Every host starts in one process, and again only port 8003 is polled for readiness.
        MyBase.New("sql sap rfid printer dio connectship", 8003)
        With Global.Holders.SettingsModule.Settings
            .LineNum = 1
            .DBConnectionString = "Data Source=127.0.0.1;Initial Catalog=RFIDLive;User ID=outbound;Password=outbound"
            .ADSIShippingDBConnectionString = "Data Source=127.0.0.1;Initial Catalog=ADSIShipping;User ID=outbound;Password=outbound"
            .SAPAIIServer = "127.0.0.1"
            .SAPAIIPort = 8002
            .ProgisticsServer = "127.0.0.1"
            .RFIDIP = "127.0.0.1"
            .RFIDPort = 3000
            .TopAppSerialPortName = "/dev/ttyUSB-ov-top"
            .BottomAppSerialPortName = "/dev/ttyUSB-ov-bottom"
            .DirectShipPrinterPort = "/dev/ttyUSB-ov-direct"
            .PLCIP = "127.0.0.2"
        End With
        ' Pooled connections to an SQL host stopped with an earlier fixture would fail on reuse,
        ' so all pools are dropped first.
        System.Data.SqlClient.SqlConnection.ClearAllPools()
        ' A database test class leaves the managers open on its own stand-in, stopped since.
        DBManager.GetInstance().CloseDatabase()
        DBManager2.GetInstance().CloseDatabase()
    End Sub

End Class
