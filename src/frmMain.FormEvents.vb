' Drives the main form of a shipping and labeling station: its lifecycle, its buttons and its
' periodic timer. On load it hides three placeholder buttons, initializes devices, refreshes the
' displays and device statuses, starts a one-second timer and opens the database. Closing asks for
' confirmation, worded differently when a shipping run is active, and devices are shut down once
' the form has closed. Most button handlers branch on the shipping manager's run state to start,
' stop, pause, resume or skip. The timer handler switches itself off while its work runs.
Imports RenleTro.Windows.Forms
Imports Holders
Imports System.ComponentModel
Imports System.Drawing.Printing
Imports System.Threading
Imports System.Web.Services.Protocols

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    Friend WithEvents LabelViewerPanel As System.Windows.Forms.Panel
    Friend WithEvents CloseLabelViewerButton As System.Windows.Forms.Button
    Friend WithEvents NextButton As System.Windows.Forms.Button
    Friend WithEvents PreviousButton As System.Windows.Forms.Button
    Friend WithEvents LabelStatusLabel As System.Windows.Forms.Label
    Friend WithEvents LabelPicture As System.Windows.Forms.PictureBox
    Friend WithEvents ActionButtonOne As System.Windows.Forms.Button
    Friend WithEvents ActionButtonTwo As System.Windows.Forms.Button
    Friend WithEvents ActionButtonThree As System.Windows.Forms.Button
    Friend WithEvents ActionButton As System.Windows.Forms.Button

    ''' <summary>
    ''' Calls CheckReadiness with a throwaway message variable and returns only its Boolean result,
    ''' so the readiness message is dropped.
    ''' </summary>
    Public ReadOnly Property AppReady() As Boolean
        Get
            Dim tmpDummyErrorMessage As String = vbNullString
            Return CheckReadiness(tmpDummyErrorMessage)
        End Get
    End Property

#Region " OLD "

#End Region

    Protected Overrides Sub OnLoad(ByVal e As EventArgs)
        MyBase.OnLoad(e)

        Dim tmpPackingLabel As New PackingLabel()
        Dim tmpShippingLabel As New ShippingLabel()

        ' These three buttons share HandlePlaceholderEvent below, which has an empty body.
        Button1.Visible = False
        Button2.Visible = False
        Button3.Visible = False

        ' The steps run in order: devices, then the display and device status refreshes, then the
        ' timer, and finally the database. UpdateSapStatus runs only after EnsureDatabaseOpen.
        InitializeDevices()
        ShowLineNumber()
        ResetDisplay()
        UpdateStateDisplay()
        UpdateClock()
        Refresh()
        UpdateReaderStatus()
        UpdatePrinterStatus()
        UpdateDioStatus()

        ' With a 1000 ms interval, HandlePollTimerTick calls OnTimerTick about once per second.
        tmrPeriodic.Interval = 1000
        tmrPeriodic.Enabled = True

        EnsureDatabaseOpen()
        UpdateSapStatus()
        ClearStatusDisplays()

    End Sub

    Protected Overrides Sub OnFormClosing(ByVal e As System.Windows.Forms.FormClosingEventArgs)
        MyBase.OnFormClosing(e)

        ' Only a close started by the user is prompted for. Other close reasons go through without
        ' any dialog.
        If _shippingManager.IsActive Then
            If e.CloseReason = CloseReason.UserClosing Then

                ' Settings.LineNum fills the {0} placeholder in the translated prompt.
                Dim myMessage As String = Translation.GetText(" Exit application without completing order line {0} ?", Settings.LineNum)

                ' Only No cancels the close. The default button is Button2, which is No, so
                ' pressing Enter keeps the application open.
                Select Case BigMessageBox.Show(myMessage, "Warning", MessageBoxButtons.YesNo, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button2, MessageBoxOptions.DefaultDesktopOnly)
                    Case Windows.Forms.DialogResult.No
                        e.Cancel = True
                End Select
            End If
        Else
            If e.CloseReason = CloseReason.UserClosing Then
                Dim myMessage As String = Translation.GetText(" Exit application ?", Settings.LineNum)

                ' Any result other than Yes, including Cancel, keeps the form open.
                If BigMessageBox.Show(myMessage, "Warning", MessageBoxButtons.YesNoCancel, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button2, MessageBoxOptions.DefaultDesktopOnly) <> Windows.Forms.DialogResult.Yes Then
                    e.Cancel = True
                End If
            End If
        End If
    End Sub

    Protected Overrides Sub OnFormClosed(ByVal e As System.Windows.Forms.FormClosedEventArgs)
        ' ShutdownDevices runs before the base call, so devices are released before any FormClosed
        ' subscribers run.
        ShutdownDevices()
        MyBase.OnFormClosed(e)
    End Sub
    Private Sub HandleAboutClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles picNALogo.Click
        AboutBox.Show()
    End Sub
    ''' <summary>
    ''' Although the handler is named for the previous label, it handles SelectedIndexChanged. That
    ''' event also fires when the selection is cleared, and in that case the selected index falls
    ''' back to 0.
    ''' </summary>
    Private Sub HandlePreviousLabelClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lvwOrders.SelectedIndexChanged
        If lvwOrders.SelectedIndices.Count > 0 Then
            SetSelectedIndex(lvwOrders.SelectedIndices.Item(0))
        Else
            SetSelectedIndex(0)
        End If
    End Sub
    Private Sub HandleLabelSelectionChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lvwOrders.DoubleClick
        If lvwOrders.SelectedIndices.Count > 0 Then
            Dim selectedIndex As Integer = lvwOrders.SelectedIndices.Item(0)
            ' A double-click is ignored if there is no manager or no order list.
            If _shippingManager Is Nothing Then
                Return
            End If
            Dim orderList As List(Of DataTypes.OrderDetail) = _shippingManager.OrderList
            If orderList Is Nothing Then
                Return
            End If
            ' The index is bounds-checked against the list. For example, with 3 orders the valid
            ' indices are 0 to 2, and an index of 3 is ignored.
            If selectedIndex >= 0 And selectedIndex < orderList.Count Then
                ' The label viewer opens, after its batches are built, only for an order that has
                ' no ShippingLabelTemplate. An order that has a template hides the viewer instead.
                If orderList(selectedIndex).ShippingLabelTemplate Is Nothing Then
                    BuildLabelBatches(orderList(selectedIndex))
                    pnlLabelViewer.Show()
                Else
                    pnlLabelViewer.Hide()
                End If
            End If
        End If
    End Sub
    Private Sub HandlePlaceholderEvent(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click, Button2.Click, Button3.Click
    End Sub
    Private Sub HandleRunStateChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnStartStop.Click
        ' A click during Initializing does nothing. Complete or Stopped starts a new run, and
        ' Running or Paused goes through ConfirmStop.
        Select Case _shippingManager.State
            Case ShippingManager.RunStates.Initializing
            Case ShippingManager.RunStates.Complete, ShippingManager.RunStates.Stopped
                StartShipping()
            Case ShippingManager.RunStates.Running, ShippingManager.RunStates.Paused
                ConfirmStop()
        End Select
    End Sub
    Private Sub HandlePauseResumeClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPauseResume.Click
        ' Pause and resume toggle only between Running and Paused. Every other state ignores the
        ' click.
        Select Case _shippingManager.State
            Case ShippingManager.RunStates.Initializing
            Case ShippingManager.RunStates.Complete, ShippingManager.RunStates.Stopped
            Case ShippingManager.RunStates.Running
                _shippingManager.Pause()
            Case ShippingManager.RunStates.Paused
                _shippingManager.Resume()
        End Select
    End Sub
    Private Sub HandleSkipLineClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSkipLineItem.Click
        ' A skip is offered only when loading in any order is off and the run is Paused. In every
        ' other state, including Running, the click does nothing.
        If Not _shippingManager.AllowLoadInAnyOrder Then
            Select Case _shippingManager.State
                Case ShippingManager.RunStates.Initializing
                Case ShippingManager.RunStates.Complete, ShippingManager.RunStates.Stopped
                Case ShippingManager.RunStates.Running
                Case ShippingManager.RunStates.Paused

                    ' The default button is No, so a stray Enter press does not skip the line
                    ' item.
                    Dim tmpUserResult = BigMessageBox.Show("Are you sure you want to skip the current Line Item?", "Skip Line Item", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2, MessageBoxOptions.DefaultDesktopOnly)

                    If tmpUserResult = DialogResult.Yes Then
                        _shippingManager.SkipLineItem()
                    End If

            End Select
        End If
    End Sub
    Private Sub HandlePrintLastLabelClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPrintLastLabel.Click
        ' Printing happens only when the manager reports a qualifying previous label. Otherwise a
        ' warning is shown and nothing is printed.
        If _shippingManager.CanPrintLastLabel Then
            _shippingManager.PrintLastLabel()

            BigMessageBox.Show("Last label printed successfully.", "Printing Last Label", MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1, MessageBoxOptions.DefaultDesktopOnly)
        Else
            BigMessageBox.Show("There has been no qualifying label before this one. Continue printing label?", "Printing Last Label", MessageBoxButtons.YesNo, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button2, MessageBoxOptions.DefaultDesktopOnly)
        End If
    End Sub
    Private Sub HandleOptionsClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOptions.Click
        ' The dialog receives the reader, both printers, the digital I/O and whether a run is
        ' active.
        Dim tmpfrmOptions = New frmOptions(_readerControl, _primaryPrinter, _secondaryPrinter, _digitalIo, _shippingManager.IsActive)
        Try
            If tmpfrmOptions.ShowDialog() = System.Windows.Forms.DialogResult.OK Then

                ' After OK, the PML sensor id is rebuilt from the line label text, then the
                ' database is reopened and the line number redisplayed, so changed settings take
                ' effect.
                _sapAii.PMLSensorId = BuildLineLabelText()

                EnsureDatabaseOpen()
                ShowLineNumber()
            End If
        Finally
            'dispose of the resource
            If tmpfrmOptions IsNot Nothing Then
                tmpfrmOptions.Dispose()
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Clicking the database status label retries opening the database.
    ''' </summary>
    Private Sub HandleRefreshRequest(ByVal sender As Object, ByVal e As System.EventArgs) Handles tsslDatabaseStatus.Click
        EnsureDatabaseOpen()
    End Sub
    Private Sub HandlePollTimerTick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tmrPeriodic.Tick
        ' The timer is disabled before OnTimerTick and re-enabled after it, which restarts the
        ' 1000 ms interval once the work ends. A slow tick therefore cannot overlap the next one.
        tmrPeriodic.Enabled = False
        OnTimerTick()
        tmrPeriodic.Enabled = True
    End Sub

End Class
