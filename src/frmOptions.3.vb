Imports Holders
Imports RenleTro.CW

Partial Public Class frmOptions
    Inherits System.Windows.Forms.Form

    Private Sub ValidateLineNumberEntry(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' The text is rewritten through CInt only after EnsureValidValue accepts it, so " 007"
        ' becomes "7". On rejection the entry is left exactly as typed.
        If EnsureValidValue(HostTextBox.Text.Trim(), EmbeddedDataReader.ReadInt32(9548), EmbeddedDataReader.ReadInt32(9552)) Then HostTextBox.Text = CInt(HostTextBox.Text.Trim()).ToString()
    End Sub

    ''' <summary>
    ''' This only recolours the port box while typing. It never changes the text, so an out-of-range
    ''' port stays visible in red.
    ''' </summary>
    Private Sub UpdateSapAiiPortState(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If Not EnsureValidValue(SapAiiPortTextBox.Text.Trim(), EmbeddedDataReader.ReadInt32(9556), EmbeddedDataReader.ReadInt32(9560)) Then
            SapAiiPortTextBox.ForeColor = Color.Red
        Else
            SapAiiPortTextBox.ForeColor = Color.Black
        End If
    End Sub

    ''' <summary>
    ''' After an accepted entry, the port is normalised to a plain integer, so "0080" becomes "80".
    ''' </summary>
    Private Sub ValidateSapAiiPort(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If Not EnsureValidValue(SapAiiPortTextBox.Text.Trim(), EmbeddedDataReader.ReadInt32(9564), EmbeddedDataReader.ReadInt32(9568)) Then Return
        SapAiiPortTextBox.Text = CInt(SapAiiPortTextBox.Text.Trim()).ToString()
    End Sub

    ''' <summary>
    ''' The button is disabled while the load runs so it cannot be clicked again. If the load
    ''' throws, the button is not re-enabled.
    ''' </summary>
    Private Sub ToggleConnectButton(ByVal sender As System.Object, ByVal e As System.EventArgs)
        BrowseButton2.Enabled = False
        LoadTopBottomAppsDLM()
        BrowseButton2.Enabled = True
    End Sub

    ''' <summary>
    ''' The second printer is checked only for a dual-headed setup. Otherwise its status labels are
    ''' cleared so no earlier result stays on screen.
    ''' </summary>
    Private Sub RefreshPortSettings(ByVal sender As System.Object, ByVal e As System.EventArgs)
        DisconnectButton.Enabled = False
        CheckPrinterConnection()
        If UseDualHeadedPrinterCheckBox.Checked Then
            CheckSecondPrinterConnection()
        Else
            StatusLabel.Text = ""
            BodyLabel.Text = ""
        End If
        DisconnectButton.Enabled = True
    End Sub

    ''' <summary>
    ''' The Refresh paints the neutral gray before the Ping, because the Ping blocks the UI thread
    ''' until it returns. Both "no network" and "no reply" show as red.
    ''' </summary>
    Private Sub ValidateRfidIp(ByVal sender As System.Object, ByVal e As System.EventArgs)
        RfidIpTextBox.BackColor = Color.White
        RfidIpTextBox.ForeColor = Color.Gray
        RfidIpTextBox.Refresh()
        If My.Computer.Network.IsAvailable AndAlso My.Computer.Network.Ping(RfidIpTextBox.Text) Then
            RfidIpTextBox.BackColor = Color.Green
            RfidIpTextBox.ForeColor = Color.White
        Else
            RfidIpTextBox.BackColor = Color.Red
            RfidIpTextBox.ForeColor = Color.White
        End If
    End Sub

    ''' <summary>
    ''' ProgressBar.Value throws if it falls outside the bar's own range, so this bar's range must
    ''' cover the track bar's range.
    ''' </summary>
    Private Sub UpdateRfidReadPowerDisplay(ByVal sender As System.Object, ByVal e As System.EventArgs)
        RfidReadPowerProgressBar.Value = RfidReadPowerTrackBar.Value
        HeaderLabel.Text = RfidReadPowerTrackBar.Value.ToString()
    End Sub

    Private Sub UpdateRfidEnvironmentDisplay(ByVal sender As System.Object, ByVal e As System.EventArgs)
        RfidEnvironmentProgressBar.Value = RfidEnvironmentTrackBar.Value
        ReadPowerLabel.Text = RfidEnvironmentTrackBar.Value.ToString()
    End Sub

    ''' <summary>
    ''' The trimmed text is passed on as entered, with no format check here.
    ''' </summary>
    Private Sub ApplyPlcIpAddress(ByVal sender As System.Object, ByVal e As System.EventArgs)
        _dioControl.SetIPAddress(Trim(PlcIpTextBox.Text))
    End Sub

    ''' <summary>
    ''' Settings are written and the dialog closes only when ConfirmSettings returns True. Otherwise
    ''' the form stays open with the entries intact.
    ''' </summary>
    Private Sub OnOkButtonClick(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If ConfirmSettings() Then
            ReWriteSettings()
            DialogResult = Windows.Forms.DialogResult.OK
            Close()
        End If
    End Sub

    Private Sub OnCancelButtonClick(ByVal sender As System.Object, ByVal e As System.EventArgs)
        DialogResult = Windows.Forms.DialogResult.Cancel
        Close()
    End Sub

    Private Sub LoadSettingsIntoForm()
        HostTextBox.Text = SettingsModule.Settings.LineNum.ToString()
        ' Any shipping option other than the two named ones falls back to the third radio button,
        ' so one mode is always checked.
        Select Case SettingsModule.Settings.ShippingOptions
            Case ShippingOption.PARCELTECH
                SecondaryModeRadio.Checked = True
            Case ShippingOption.PROGRESS_GCS
                PrimaryModeRadio.Checked = True
            Case Else
                FallbackModeRadio.Checked = True
        End Select
        SapAiiServerTextBox.Text = SettingsModule.Settings.SAPAIIServer.Trim()
        SapAiiPortTextBox.Text = SettingsModule.Settings.SAPAIIPort.ToString()
        ProgisticsServerTextBox.Text = SettingsModule.Settings.ProgisticsServer.Trim()
        DbConnectionStringTextBox.Text = SettingsModule.Settings.DBConnectionString.Trim()
        _dbConnectionText = DbConnectionStringTextBox.Text.Trim()

        UseDualHeadedPrinterCheckBox.Checked = SettingsModule.Settings.UseDualHeadedPrinter
        UseDirectShipOnlyCheckBox.Checked = SettingsModule.Settings.UseDirectShipOnly
        ' Only string items are compared, and the first match wins. When no item matches, the
        ' combo box keeps its current selection.
        For Each oItem As Object In TopAppSerialPortComboBox.Items
            Dim sItem As String = TryCast(oItem, String)
            If sItem IsNot Nothing Then
                If (sItem = CType(SettingsModule.Settings.TopAppSerialPortName, String)) Then
                    TopAppSerialPortComboBox.SelectedItem = oItem
                    Exit For
                End If
            End If
        Next
        For Each oItem As Object In BottomAppSerialPortComboBox.Items
            Dim sItem As String = TryCast(oItem, String)
            If sItem IsNot Nothing Then
                If (sItem = CType(SettingsModule.Settings.BottomAppSerialPortName, String)) Then
                    BottomAppSerialPortComboBox.SelectedItem = oItem
                    Exit For
                End If
            End If
        Next
        For Each oItem As Object In DirectShipPrinterPortComboBox.Items
            Dim sItem As String = TryCast(oItem, String)
            If sItem IsNot Nothing AndAlso (sItem = CType(SettingsModule.Settings.DirectShipPrinterPort, String)) Then
                DirectShipPrinterPortComboBox.SelectedItem = oItem
                Exit For
            End If
        Next
        RfidIpTextBox.Text = SettingsModule.Settings.RFIDIP
        ' TrackBar.Value throws ArgumentOutOfRangeException if the saved value lies outside the
        ' track bar's Minimum to Maximum, so the stored power must stay within that range.
        RfidReadPowerTrackBar.Value = SettingsModule.Settings.RFIDReadPower
        ' The bar and label are set directly here, so they show the loaded value without depending
        ' on the change handler.
        RfidReadPowerProgressBar.Value = RfidReadPowerTrackBar.Value
        HeaderLabel.Text = RfidReadPowerTrackBar.Value.ToString()
        RfidEnvironmentTrackBar.Value = SettingsModule.Settings.RFIDEnvironment
        RfidEnvironmentProgressBar.Value = RfidEnvironmentTrackBar.Value
        ReadPowerLabel.Text = RfidEnvironmentTrackBar.Value.ToString()
        Antenna1CombinedCheckBox.Checked = SettingsModule.Settings.Antenna1Combined
        Antenna2CombinedCheckBox.Checked = SettingsModule.Settings.Antenna2Combined
        Antenna3CombinedCheckBox.Checked = SettingsModule.Settings.Antenna3Combined
        Antenna4CombinedCheckBox.Checked = SettingsModule.Settings.Antenna4Combined
        Antenna1ActiveCheckBox.Checked = SettingsModule.Settings.Antenna1Active
        Antenna2ActiveCheckBox.Checked = SettingsModule.Settings.Antenna2Active
        Antenna3ActiveCheckBox.Checked = SettingsModule.Settings.Antenna3Active
        Antenna4ActiveCheckBox.Checked = SettingsModule.Settings.Antenna4Active

        PlcIpTextBox.Text = SettingsModule.Settings.PLCIP
    End Sub
End Class
