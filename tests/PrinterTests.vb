Imports System.Collections.Concurrent
Imports Xunit

' PrinterControl as frmMain.DevicesAndStart sets it up, against the stand-in printers on pseudo serial ports.
Public Class PrinterTests
    Implements IClassFixture(Of PrinterHostFixture)

    Private ReadOnly mHosts As PrinterHostFixture
    ''' <summary>
    ''' xUnit creates a new class instance for each test, so each test starts with an empty event
    ''' collection.
    ''' </summary>
    Private ReadOnly mEvents As New BlockingCollection(Of String)

    Public Sub New(ByVal hosts As PrinterHostFixture)
        mHosts = hosts
    End Sub

    Private Function StartPrinter(ByVal port As String) As PrinterControl
        Dim printer As New PrinterControl
        ' Opens at 9600 baud on a pseudo serial port that the hosts process provides.
        Assert.True(printer.SetCommPort(port, 9600))
        ' Handlers are attached before Start so the first status event is not missed.
        AddHandler printer.StatusChanged, Sub(s, connected) mEvents.Add("status " & connected)
        AddHandler printer.LabelPrinted, Sub(s) mEvents.Add("printed")
        AddHandler printer.PrintQueueEmpty, Sub(s) mEvents.Add("empty")
        printer.Start()
        ' The first event after Start must be the connected status. If nothing arrives within 10
        ' seconds, NextEvent gives "none" and this check fails.
        Assert.Equal("status True", NextEvent())
        Return printer
    End Function

    Private Function NextEvent() As String
        Dim e As String = Nothing
        ' Returns "none" instead of throwing when no event arrives in 10 seconds, so a missing
        ' event fails as an unequal value.
        Return If(mEvents.TryTake(e, 10000), e, "none")
    End Function

    <Fact>
    Public Sub TwoLabelsArriveInOrderAndEachIsReportedPrinted()
        Dim printer = StartPrinter("/dev/ttyUSB-ov-top")
        Try
            printer.SendLabelFormat("^XA^FO50,50^FDCarton 1^FS^XZ")
            ' The second label is sent as bytes to cover the other overload.
            printer.SendLabelFormat(Text.Encoding.ASCII.GetBytes("^XA^FO50,50^FDCarton 2^FS^XZ"))
            ' Three events are expected: two printed events, in any position among the first two,
            ' and the queue-empty event last.
            Dim events = Enumerable.Range(1, 3).Select(Function(i) NextEvent()).ToArray()
            Assert.Equal(2, events.Count(Function(e) e = "printed"))
            Assert.Equal("empty", events.Last())
            ' The printed folder keeps labels from earlier tests as well, so only its last two
            ' files are compared.
            Assert.Equal({"^XA^FO50,50^FDCarton 1^FS^XZ", "^XA^FO50,50^FDCarton 2^FS^XZ"}, mHosts.Printed("top").Skip(mHosts.Printed("top").Length - 2))
        Finally
            printer.Stop()
        End Try
    End Sub

    <Fact>
    Public Sub PaperOutKeepsTheQueueUntilItIsCleared()
        Dim printer = StartPrinter("/dev/ttyUSB-ov-bottom")
        Try
            mHosts.Command("paper bottom out")
            ' The sleeps let paper-out take effect before the label is queued, then give the
            ' printer time in which it would have printed.
            Threading.Thread.Sleep(300)
            printer.SendLabelFormat("^XA^FDWaiting^FS^XZ")
            Threading.Thread.Sleep(1500)
            Assert.Equal(1, printer.GetQueueCount())
            Dim id As String = Nothing, status As String = Nothing
            Assert.True(printer.TestCommPort("/dev/ttyUSB-ov-bottom", id, status))
            ' The second status field reads 1 while paper is out; a printer with paper reports 0
            ' there, as the status "030,0,0," in the last test shows.
            Assert.Equal("1", status.Split(","c)(1))
            ' Neither printed nor empty has arrived, since the connected status was already taken
            ' in StartPrinter.
            Assert.Equal(0, mEvents.Count)

            mHosts.Command("paper bottom in")
            Assert.Equal("printed", NextEvent())
            Assert.Equal("empty", NextEvent())
        Finally
            printer.Stop()
        End Try
    End Sub

    <Fact>
    Public Sub TestCommPortGivesTheHostIdAndStatusOrFalse()
        Dim printer As New PrinterControl
        Dim id As String = Nothing, status As String = Nothing
        Assert.True(printer.TestCommPort("/dev/ttyUSB-ov-direct", id, status))
        Assert.StartsWith("ZT230", id)
        Assert.StartsWith("030,0,0,", status)
        ' A path with no port behind it returns False instead of throwing.
        Assert.False(printer.TestCommPort("/tmp/ov-no-such-port", id, status))
    End Sub

End Class
