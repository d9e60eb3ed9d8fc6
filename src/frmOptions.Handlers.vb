' Event handlers and helpers for an options dialog. Numeric entries are checked by IsValidNumber
' against bounds read through EmbeddedDataReader.ReadInt32, and accepted text is normalized when
' focus leaves. Buttons run database, printer and RFID network checks on the UI thread. Trackbar
' values are mirrored into progress bars and labels. LoadSettingsIntoForm copies
' SettingsModule.Settings into the controls, and OK validates the entries before saving and
' closing.
Imports Holders

Partial Public Class frmOptions
    Inherits System.Windows.Forms.Form

    Private Sub ValidateLineNumberEntry(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtLineNum.Leave
        ' The text is rewritten through CInt only after IsValidNumber accepts it, so " 007"
        ' becomes "7". On rejection the entry is left exactly as typed.
        If IsValidNumber(txtLineNum.Text.Trim(), EmbeddedDataReader.ReadInt32(9548), EmbeddedDataReader.ReadInt32(9552)) Then txtLineNum.Text = CInt(txtLineNum.Text.Trim()).ToString()
    End Sub

    ''' <summary>
    ''' Runs on every keystroke and only recolors the text, never rewrites it, so a partly typed
    ''' port can stay on screen in red until it falls inside the bounds.
    ''' </summary>
    Private Sub UpdateSapAiiPortState(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtSAPAIIPort.TextChanged
        If Not IsValidNumber(txtSAPAIIPort.Text.Trim(), EmbeddedDataReader.ReadInt32(9556), EmbeddedDataReader.ReadInt32(9560)) Then
            txtSAPAIIPort.ForeColor = Color.Red
        Else
            txtSAPAIIPort.ForeColor = Color.Black
        End If
    End Sub

    ''' <summary>
    ''' Normalizes the port only when it passes its bounds, which are read from their own offsets.
    ''' An accepted "0080" becomes "80", and a rejected entry keeps its red text from the
    ''' TextChanged handler.
    ''' </summary>
    Private Sub ValidateSapAiiPort(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtSAPAIIPort.Leave
        If Not IsValidNumber(txtSAPAIIPort.Text.Trim(), EmbeddedDataReader.ReadInt32(9564), EmbeddedDataReader.ReadInt32(9568)) Then Return
        txtSAPAIIPort.Text = CInt(txtSAPAIIPort.Text.Trim()).ToString()
    End Sub

    ''' <summary>
    ''' The button is disabled while TestDatabaseConnection runs on the UI thread and is re-enabled
    ''' when that call returns.
    ''' </summary>
    Private Sub ToggleConnectButton(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnTestConnStr.Click
        btnTestConnStr.Enabled = False
        TestDatabaseConnection()
        btnTestConnStr.Enabled = True
    End Sub

    Private Sub RefreshPortSettings(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAppTestSerialPort.Click
        btnAppTestSerialPort.Enabled = False
        CheckPrinterConnection()
        ' CheckPrinterConnection has already run for the first head. The second head's results are
        ' refreshed only in dual-head mode. Otherwise both bottom result labels are blanked, so
        ' results from an earlier dual-head test are not left showing.
        If ChkUseDualHeadPrinter.Checked Then
            UpdatePrinter2Tab()
        Else
            lblBottomAppSerialTestResult.Text = ""
            lblBottomAppSerialTestResultData.Text = ""
        End If
        btnAppTestSerialPort.Enabled = True
    End Sub

    ''' <summary>
    ''' The Refresh paints the neutral gray before the Ping, because the Ping blocks the UI thread
    ''' until it returns. "No network", "no reply" and an address that cannot be pinged all show as
    ''' red.
    ''' </summary>
    Private Sub ValidateRfidIp(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRFIDPing.Click
        txtRFIDIPAdrs.BackColor = Color.White
        txtRFIDIPAdrs.ForeColor = Color.Gray
        txtRFIDIPAdrs.Refresh()
        Try
            ' AndAlso skips the Ping entirely when no network is available. A blank or unparsable
            ' address can make Ping throw, which the Catch below turns into red.
            If My.Computer.Network.IsAvailable AndAlso My.Computer.Network.Ping(txtRFIDIPAdrs.Text) Then
                txtRFIDIPAdrs.BackColor = Color.Green
                txtRFIDIPAdrs.ForeColor = Color.White
            Else
                txtRFIDIPAdrs.BackColor = Color.Red
                txtRFIDIPAdrs.ForeColor = Color.White
            End If
        Catch ex As Exception
            txtRFIDIPAdrs.BackColor = Color.Red
            txtRFIDIPAdrs.ForeColor = Color.White
        End Try
    End Sub

    ''' <summary>
    ''' The progress bar Value is set straight from the trackbar. This needs the bar's range to
    ''' cover the trackbar's range, or the assignment throws.
    ''' </summary>
    Private Sub UpdateRfidReadPowerDisplay(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles trkRFIDPower.ValueChanged
        prgRFIDPower.Value = trkRFIDPower.Value
        lblRFIDPower.Text = trkRFIDPower.Value.ToString()
    End Sub

    Private Sub UpdateRfidEnvironmentDisplay(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles trkRFIDEnvironment.ValueChanged
        prgRFIDEnvironment.Value = trkRFIDEnvironment.Value
        lblRFIDEnvironment.Text = trkRFIDEnvironment.Value.ToString()
    End Sub

    ''' <summary>
    ''' The trimmed text goes to the controller as typed, with no format check here. It takes effect
    ''' immediately, separately from OK and Cancel.
    ''' </summary>
    Private Sub ApplyPlcIpAddress(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnUpdate.Click
        _dioControl.SetIPAddress(Trim(txtDIOIPAdrs.Text))
    End Sub

    ''' <summary>
    ''' Settings are written and the dialog closes only when ValidateLineNumber returns True.
    ''' Otherwise the form stays open with the entries intact.
    ''' </summary>
    Private Sub OnOkButtonClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        If ValidateLineNumber() Then
            SaveToRegistrySettings()
            DialogResult = Windows.Forms.DialogResult.OK
            Close()
        End If
    End Sub

    ''' <summary>
    ''' Closes without calling SaveToRegistrySettings, so nothing edited in the dialog is written.
    ''' </summary>
    Private Sub OnCancelButtonClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        DialogResult = Windows.Forms.DialogResult.Cancel
        Close()
    End Sub

    ''' <summary>
    ''' Only fills controls from SettingsModule.Settings and writes nothing back.
    ''' </summary>
    Private Sub LoadSettingsIntoForm()
        txtLineNum.Text = SettingsModule.Settings.LineNum.ToString()
        ' PARCELTECH and PROGRESS_GCS each select a single-option radio button. Any other value
        ' falls through to radBoth.
        Select Case SettingsModule.Settings.ShippingOptions
            Case ShippingOption.PARCELTECH
                radStandardShippingOnly.Checked = True
            Case ShippingOption.PROGRESS_GCS
                radConnectShipOnly.Checked = True
            Case Else
                radBoth.Checked = True
        End Select
        txtSAPAIIServer.Text = SettingsModule.Settings.SAPAIIServer.Trim()
        txtSAPAIIPort.Text = SettingsModule.Settings.SAPAIIPort.ToString()
        txtProgisticsServer.Text = SettingsModule.Settings.ProgisticsServer.Trim()
        txtConnectionString.Text = SettingsModule.Settings.DBConnectionString.Trim()
        ' Keeps a trimmed copy of the loaded connection string in the field, separate from the
        ' text box, which the user can edit afterwards.
        _dbConnectionText = txtConnectionString.Text.Trim()

        ChkUseDualHeadPrinter.Checked = SettingsModule.Settings.UseDualHeadedPrinter
        ChkBoxUseDirectShipOnly.Checked = SettingsModule.Settings.UseDirectShipOnly
        ' Ports are matched by exact string equality, and non-string items are skipped. Exit For
        ' keeps the first match when names repeat. If nothing matches, SelectedItem is left as it
        ' was.
        For Each oItem As Object In cboTopAppSerialPorts.Items
            Dim sItem As String = TryCast(oItem, String)
            If sItem IsNot Nothing Then
                If (sItem = CType(SettingsModule.Settings.TopAppSerialPortName, String)) Then
                    cboTopAppSerialPorts.SelectedItem = oItem
                    Exit For
                End If
            End If
        Next
        For Each oItem As Object In cboBottomAppSerialPort.Items
            Dim sItem As String = TryCast(oItem, String)
            If sItem IsNot Nothing Then
                If (sItem = CType(SettingsModule.Settings.BottomAppSerialPortName, String)) Then
                    cboBottomAppSerialPort.SelectedItem = oItem
                    Exit For
                End If
            End If
        Next
        For Each oItem As Object In cboDirectShipPort.Items
            Dim sItem As String = TryCast(oItem, String)
            If sItem IsNot Nothing AndAlso (sItem = CType(SettingsModule.Settings.DirectShipPrinterPort, String)) Then
                cboDirectShipPort.SelectedItem = oItem
                Exit For
            End If
        Next
        txtRFIDIPAdrs.Text = SettingsModule.Settings.RFIDIP
        ' Setting the trackbar raises ValueChanged only when the value actually changes. If the
        ' saved power equals the trackbar's current value, no event fires, so the bar and label
        ' are set explicitly below. A saved value outside the trackbar's range throws here.
        trkRFIDPower.Value = SettingsModule.Settings.RFIDReadPower
        prgRFIDPower.Value = trkRFIDPower.Value
        lblRFIDPower.Text = trkRFIDPower.Value.ToString()
        ' The same explicit mirroring as for power, for the same reason.
        trkRFIDEnvironment.Value = SettingsModule.Settings.RFIDEnvironment
        prgRFIDEnvironment.Value = trkRFIDEnvironment.Value
        lblRFIDEnvironment.Text = trkRFIDEnvironment.Value.ToString()
        ' Each of the four antennas has two independent flags: combined in this block and active
        ' in the next.
        chkAnt1c.Checked = SettingsModule.Settings.Antenna1Combined
        chkAnt2c.Checked = SettingsModule.Settings.Antenna2Combined
        chkAnt3c.Checked = SettingsModule.Settings.Antenna3Combined
        chkAnt4c.Checked = SettingsModule.Settings.Antenna4Combined
        chkAnt1a.Checked = SettingsModule.Settings.Antenna1Active
        chkAnt2a.Checked = SettingsModule.Settings.Antenna2Active
        chkAnt3a.Checked = SettingsModule.Settings.Antenna3Active
        chkAnt4a.Checked = SettingsModule.Settings.Antenna4Active

        ' The PLC address is only displayed here. It reaches _dioControl only when the Update
        ' button is clicked.
        txtDIOIPAdrs.Text = SettingsModule.Settings.PLCIP
    End Sub
End Class
