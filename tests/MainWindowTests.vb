Imports System.Windows.Forms
Imports Xunit

' frmMain as AppStartup.Main runs it, shown under Xvfb against every stand-in, with messages
' pumped as the running program would.
Public Class MainWindowTests
    Implements IClassFixture(Of AllHostsFixture)

    Private ReadOnly mHosts As AllHostsFixture

    Public Sub New(ByVal hosts As AllHostsFixture)
        mHosts = hosts
    End Sub

    Private Shared Function PumpUntil(ByVal condition As Func(Of Boolean), ByVal seconds As Integer) As Boolean
        Dim deadline = Date.Now.AddSeconds(seconds)
        While Date.Now < deadline
            Application.DoEvents()
            If condition() Then Return True
            Threading.Thread.Sleep(50)
        End While
        Return condition()
    End Function

    Private Shared Function ButtonsOf(ByVal parent As Control) As IEnumerable(Of Button)
        Return parent.Controls.OfType(Of Button)().Concat(parent.Controls.Cast(Of Control)().SelectMany(AddressOf ButtonsOf))
    End Function

    ' Acts on the next modal dialogs opened after this call, in turn, as a person would, while the
    ' window's handler waits.
    Private Shared Sub OnDialogs(ByVal ParamArray actions() As Action(Of Form))
        Dim pending As New Queue(Of Action(Of Form))(actions)
        Dim handled As New HashSet(Of Form)(Application.OpenForms.Cast(Of Form)())
        Dim watcher As New Timer With {.Interval = 200}
        AddHandler watcher.Tick, Sub()
                                     For Each open As Form In Application.OpenForms.Cast(Of Form)().ToList()
                                         If open.Modal AndAlso open.Visible AndAlso handled.Add(open) Then
                                             If pending.Count = 1 Then watcher.Stop()
                                             pending.Dequeue()(open)
                                             Return
                                         End If
                                     Next
                                 End Sub
        watcher.Start()
    End Sub

    Private Shared Function Press(ByVal answer As DialogResult) As Action(Of Form)
        Return Sub(dialog) ButtonsOf(dialog).First(Function(b) b.DialogResult = answer).PerformClick()
    End Function

    Private Shared Function EnterDocNum(ByVal number As String) As Action(Of Form)
        Return Sub(dialog)
                   Dim entry = DirectCast(dialog, frmEnterDocNum)
                   entry.DocNumTextBox.Text = number
                   entry.AddButton.PerformClick()
                   entry.StartButton.PerformClick()
               End Sub
    End Function

    ' Closes the window, its exit prompt answered Yes. The printers' monitor threads end after
    ' their last poll (up to a 2 s reply wait), as they do before the program's process exits.
    Private Shared Sub CloseAnsweringYes(ByVal window As frmMain)
        OnDialogs(Press(DialogResult.Yes))
        window.Close()
        PumpUntil(Function() window.IsDisposed, 10)
        Threading.Thread.Sleep(3000)
    End Sub

    ' After SAP's first ping, Start with the delivery or batch typed in the document dialog.
    Private Shared Sub StartRun(ByVal window As frmMain, ByVal docNum As String)
        Assert.True(PumpUntil(Function() SAPPingControl.GetInstance().Status AndAlso window.tsslRFIDStatus.ForeColor = Drawing.Color.Black, 280))
        OnDialogs(Press(DialogResult.OK), EnterDocNum(docNum))
        window.btnStartStop.PerformClick()
        Assert.True(PumpUntil(Function() ShippingManager.GetInstance().State = ShippingManager.RunStates.Running, 10))
    End Sub

    ' The window opens with the line number and the devices' statuses connected; an input on
    ' the I/O base shows on the entry sensor; closing, answered Yes, stops the devices and closes
    ' the database.
    <Fact>
    Public Sub WindowShowsTheStationAndClosesItsDevices()
        Dim window As New frmMain()
        window.Show()
        Assert.True(PumpUntil(Function() window.tsslPrinterStatus.ForeColor = Drawing.Color.Black AndAlso
                                         window.tsslDigitalIOStatus.ForeColor = Drawing.Color.Black AndAlso
                                         window.tsslDatabaseStatus.ForeColor = Drawing.Color.Black AndAlso
                                         window.tsslRFIDStatus.ForeColor = Drawing.Color.Black, 20))
        Assert.Equal("1", window.lblConveyorNumValue.Text)
        Assert.True(window.btnStartStop.Visible AndAlso window.btnStartStop.Enabled)

        mHosts.Command("input 8 on")
        Assert.True(PumpUntil(Function() window.lblProductEntry.ImageIndex = 1, 10))

        CloseAnsweringYes(window)
        Assert.True(window.IsDisposed)
        Assert.False(DBManager.GetInstance().IsOpen)
    End Sub

    ' Start with one delivery number: after SAP's first ping the delivery is fetched, its order
    ' and line items are listed and the run starts; Stop, answered "stop now", ends it, and the
    ' short order's prompt is answered Yes (force-complete in SAP).
    <Fact>
    Public Sub StartListsTheDeliveryAndStopEndsTheRun()
        Dim window As New frmMain()
        window.Show()
        Try
            StartRun(window, "0080000001")
            Assert.Equal("0080000001", window.lvwOrders.Items.Cast(Of ListViewItem)().Single().Text)
            Assert.Equal({"100001", "100002", "100003"}, window.lvwLineItems.Items.Cast(Of ListViewItem)().Select(Function(item) item.Text))

            OnDialogs(Press(DialogResult.OK), Press(DialogResult.Yes))
            window.btnStartStop.PerformClick()
            Assert.True(PumpUntil(Function() ShippingManager.GetInstance().State = ShippingManager.RunStates.Stopped, 10))
        Finally
            CloseAnsweringYes(window)
        End Try
    End Sub

    ' A batch id starts both of its deliveries; selecting the second order shows its line items;
    ' Pause and Resume change the run's state.
    <Fact>
    Public Sub BatchIdStartsBothDeliveriesAndPauseResumes()
        Dim window As New frmMain()
        window.Show()
        Try
            StartRun(window, "BATCH01")
            Assert.Equal({"0080000001", "0080000002"}, window.lvwOrders.Items.Cast(Of ListViewItem)().Select(Function(item) item.Text))
            window.lvwOrders.Items(1).Selected = True
            Assert.True(PumpUntil(Function() window.lvwLineItems.Items.Count = 2, 5))

            window.btnPauseResume.PerformClick()
            Assert.True(PumpUntil(Function() ShippingManager.GetInstance().State = ShippingManager.RunStates.Paused, 10))
            window.btnPauseResume.PerformClick()
            Assert.True(PumpUntil(Function() ShippingManager.GetInstance().State = ShippingManager.RunStates.Running, 10))

            OnDialogs(Press(DialogResult.OK), Press(DialogResult.No))
            window.btnStartStop.PerformClick()
            Assert.True(PumpUntil(Function() ShippingManager.GetInstance().State = ShippingManager.RunStates.Stopped, 10))
        Finally
            CloseAnsweringYes(window)
        End Try
    End Sub

    ' Start with no line number is refused with the line-number message before anything runs.
    <Fact>
    Public Sub StartWithoutALineNumberIsRefused()
        Dim window As New frmMain()
        window.Show()
        Global.Holders.SettingsModule.Settings.LineNum = 0
        Dim message As String = Nothing
        Try
            OnDialogs(Sub(dialog)
                          message = String.Join(" ", dialog.Controls.Cast(Of Control)().SelectMany(Function(c) c.Controls.Cast(Of Control)()).Select(Function(c) c.Text))
                          Press(DialogResult.OK)(dialog)
                      End Sub)
            window.btnStartStop.PerformClick()
            Assert.Contains(String.Format(Global.Outbound_Verify.My.Resources.frmMain_ErrLineNumMissing, 0), message)
            Assert.Equal(ShippingManager.RunStates.Stopped, ShippingManager.GetInstance().State)
        Finally
            Global.Holders.SettingsModule.Settings.LineNum = 1
            CloseAnsweringYes(window)
        End Try
    End Sub

End Class
