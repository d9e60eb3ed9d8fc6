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
    ' their last poll (up to a 2 s reply wait); their ports stay open until the program's process
    ' exits, so here they are closed as that exit would, and the next window's printers get their
    ' own replies.
    Private Shared Sub CloseAnsweringYes(ByVal window As frmMain)
        OnDialogs(Press(DialogResult.Yes))
        window.Close()
        PumpUntil(Function() window.IsDisposed, 10)
        Threading.Thread.Sleep(3000)
        Const Hidden = Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance
        For Each printer In {"_primaryPrinter", "_secondaryPrinter", "_directShipPrinter"}.Select(Function(name) GetType(frmMain).GetField(name, Hidden).GetValue(window))
            DirectCast(GetType(PrinterControl).GetField("CommPort", Hidden).GetValue(printer), ZebraComm).Close()
        Next
    End Sub

    ' After SAP's first ping, Start with the delivery or batch typed in the document dialog.
    Private Shared Sub StartRun(ByVal window As frmMain, ByVal docNum As String)
        Assert.True(PumpUntil(Function() SAPPingControl.GetInstance().Status AndAlso window.tsslRFIDStatus.ForeColor = Drawing.Color.Black, 280))
        OnDialogs(Press(DialogResult.OK), EnterDocNum(docNum))
        window.btnStartStop.PerformClick()
        Assert.True(PumpUntil(Function() ShippingManager.GetInstance().State = ShippingManager.RunStates.Running, 10))
    End Sub

    ' Stop, answered "stop now", then the short order's prompt answered as given; the run stops.
    Private Shared Sub StopRun(ByVal window As frmMain, ByVal shortOrderAnswer As DialogResult)
        OnDialogs(Press(DialogResult.OK), Press(shortOrderAnswer))
        window.btnStartStop.PerformClick()
        Assert.True(PumpUntil(Function() ShippingManager.GetInstance().State = ShippingManager.RunStates.Stopped, 10))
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

            StopRun(window, DialogResult.Yes)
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

            StopRun(window, DialogResult.No)
        Finally
            CloseAnsweringYes(window)
        End Try
    End Sub

    ' A fixed-order run (0080000003, whose partner forces load order), paused: Skip answered No
    ' keeps the first line item's packages; answered Yes, the run moves past them.
    <Fact>
    Public Sub SkipMovesAFixedOrderRunPastTheFirstLineItem()
        Dim window As New frmMain()
        window.Show()
        Dim manager = ShippingManager.GetInstance()
        Try
            StartRun(window, "0080000003")
            Assert.False(manager.AllowLoadInAnyOrder)
            window.btnPauseResume.PerformClick()
            Assert.True(PumpUntil(Function() manager.State = ShippingManager.RunStates.Paused AndAlso window.btnSkipLineItem.Enabled, 10))
            OnDialogs(Press(DialogResult.No))
            window.btnSkipLineItem.PerformClick()
            Assert.False(PumpUntil(Function() manager.UnprocessedPackages(0).LineNum <> 1, 2))

            OnDialogs(Press(DialogResult.Yes))
            window.btnSkipLineItem.PerformClick()
            Assert.True(PumpUntil(Function() manager.UnprocessedPackages.All(Function(p) p.LineNum = 2), 10))

            StopRun(window, DialogResult.No)
        Finally
            CloseAnsweringYes(window)
        End Try
    End Sub

    ' Options from the main window shows the saved settings; a line number of 10000 or an SAP
    ' port that is not a number keeps it open; OK saves the line number, SAP server and an
    ' antenna's active flag to the config file and a new dialog shows them; Cancel keeps them.
    <Fact>
    Public Sub OptionsOkSavesTheSettingsAndCancelKeepsThem()
        Dim window As New frmMain()
        window.Show()
        Dim settings = Global.Holders.SettingsModule.Settings
        Dim shown As New List(Of String), keptOpen As New List(Of Boolean)
        Dim active2 = settings.Antenna2Active
        Try
            OnDialogs(Sub(dialog)
                          Dim options = DirectCast(dialog, frmOptions)
                          shown.Add(options.txtLineNum.Text & " " & options.txtSAPAIIServer.Text)
                          For Each entry In {({"10000", "8002"}), ({"7", "80x"})}
                              options.txtLineNum.Text = entry(0)
                              options.txtSAPAIIPort.Text = entry(1)
                              OnDialogs(Sub(message) message.DialogResult = DialogResult.OK)
                              options.btnOK.PerformClick()
                              keptOpen.Add(options.Visible)
                          Next
                          options.txtSAPAIIPort.Text = "8002"
                          options.txtSAPAIIServer.Text = "localhost"
                          options.chkAnt2a.Checked = Not active2
                          options.btnOK.PerformClick()
                      End Sub)
            window.btnOptions.PerformClick()
            settings.Reload()
            Assert.Equal({"1 127.0.0.1"}, shown)
            Assert.Equal({True, True}, keptOpen)
            Assert.Equal({"7", "localhost"}, {CStr(settings.LineNum), settings.SAPAIIServer})
            Assert.Equal(Not active2, settings.Antenna2Active)

            OnDialogs(Sub(dialog)
                          Dim options = DirectCast(dialog, frmOptions)
                          shown.Add(options.txtLineNum.Text & " " & options.txtSAPAIIServer.Text)
                          options.txtLineNum.Text = "8"
                          options.btnCancel.PerformClick()
                      End Sub)
            window.btnOptions.PerformClick()
            Assert.Equal("7 localhost", shown.Last())
            Assert.Equal(7, settings.LineNum)
        Finally
            settings.LineNum = 1 : settings.SAPAIIServer = "127.0.0.1" : settings.Antenna2Active = active2
            settings.Save()
            CloseAnsweringYes(window)
        End Try
    End Sub

    ' In Options: the database test succeeds on the stand-in's catalogue and fails on a wrong one;
    ' the printer test on the stand-in's port reports the printer; the reader ping of a mistyped
    ' address shows red; an input switched on the I/O stand-in shows on its tab.
    <Fact>
    Public Sub OptionsTestsTheDatabasePrinterAndInputs()
        Dim window As New frmMain()
        window.Show()
        Dim captions As New List(Of String)
        Dim printer As String = Nothing, exitInput As Boolean, pingColor As Drawing.Color
        Try
            Assert.True(PumpUntil(Function() window.tsslPrinterStatus.ForeColor = Drawing.Color.Black AndAlso window.tsslDigitalIOStatus.ForeColor = Drawing.Color.Black, 20))
            OnDialogs(Sub(dialog)
                          Dim options = DirectCast(dialog, frmOptions)
                          options.tcMain.SelectedTab = options.tpDatabase
                          For Each catalogue In {"RFIDLive", "Nowhere"}
                              options.txtConnectionString.Text = options.txtConnectionString.Text.Replace("RFIDLive", catalogue)
                              OnDialogs(Sub(message)
                                            captions.Add(message.Text)
                                            message.DialogResult = DialogResult.OK
                                        End Sub)
                              options.btnTestConnStr.PerformClick()
                          Next
                          options.tcMain.SelectedTab = options.tpApplicator
                          options.btnAppTestSerialPort.PerformClick()
                          printer = options.lblTopAppSerialTestResultData.Text
                          options.tcMain.SelectedTab = options.tpRFID
                          options.txtRFIDIPAdrs.Text = "999.1.1.1"
                          options.btnRFIDPing.PerformClick()
                          pingColor = options.txtRFIDIPAdrs.BackColor
                          options.tcMain.SelectedTab = options.tpDigitalIO
                          mHosts.Command("input 12 on")
                          exitInput = PumpUntil(Function() options.lblProductExit.Text = "1", 10)
                          options.btnCancel.PerformClick()
                      End Sub)
            window.btnOptions.PerformClick()
            Assert.Equal({"Database Connection", "Error."}, captions)
            Assert.StartsWith("ZT230-200dpi,V72.19.15Z", printer)
            Assert.Equal(Drawing.Color.Red, pingColor)
            Assert.True(exitInput)
        Finally
            mHosts.Command("input 12 off")
            CloseAnsweringYes(window)
        End Try
    End Sub

    ' Options opened during a run is view-only: the sections it switches are disabled.
    <Fact>
    Public Sub OptionsDuringARunIsViewOnly()
        Dim window As New frmMain()
        window.Show()
        Dim enabledPanels As Integer = -1
        Try
            StartRun(window, "0080000002")
            OnDialogs(Sub(dialog)
                          With DirectCast(dialog, frmOptions)
                              enabledPanels = { .pnlGeneral, .pnlSAPAII, .pnlDatabase, .pnlApplicator, .pnlRFID, .pnlDigitalIO, .pnlEmailNotification}.Count(Function(panel) panel.Enabled)
                          End With
                          DirectCast(dialog, frmOptions).btnCancel.PerformClick()
                      End Sub)
            window.btnOptions.PerformClick()
            Assert.Equal(0, enabledPanels)

            StopRun(window, DialogResult.No)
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
