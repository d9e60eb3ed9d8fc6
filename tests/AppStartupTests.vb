Imports System.IO
Imports Xunit

Public Class AppStartupTests

    ' The format form is called with an exception as its argument (ConnectShipManagerXML) and
    ' with an empty argument list after text that was already joined (frmMain.7).
    <Fact>
    Public Sub WriteLogEntryAppendsTimeStampedLinesInBothForms()
        Dim logFile = Path.Combine(AppStartup.gLogFolder, String.Format("Log_{0:yyyyMMdd}.txt", Date.Now))
        Dim before = If(File.Exists(logFile), File.ReadAllLines(logFile).Length, 0)

        AppStartup.WriteLogEntry("Connect failed: {0}", New InvalidOperationException("no route"))
        AppStartup.WriteLogEntry("Error processing input {x}: closed", New Object() {})

        Dim added = File.ReadAllLines(logFile).Skip(before).ToArray()
        Assert.Equal(2, added.Length)
        Assert.Matches("^\d{4}-\d\d-\d\d \d\d:\d\d:\d\d\.\d{3}  Connect failed: System.InvalidOperationException: no route$", added(0))
        Assert.EndsWith("  Error processing input {x}: closed", added(1))
    End Sub

End Class
