' Prepares the options form on load and applies its settings to the live devices on close. Loading
' sets which settings panels are enabled, fills three serial-port lists with the machine's port
' names, subscribes to input changes from _dioControl, and then copies the saved settings into the
' controls. Closing stops the RFID reader, gives it the saved IP and antenna configuration, and
' restarts it. It then sets the printer's comm port, unsubscribes from _dioControl and gives it
' the saved PLC IP. A browse handler marks the line field red or white depending on whether its
' text passes IsIPAddress.
Imports RenleTro
Imports System.IO.Ports
Imports Holders

Partial Public Class frmOptions
    Inherits System.Windows.Forms.Form

    Friend WithEvents OkButton As Button
    Friend WithEvents HeaderLabel As Label
    Friend WithEvents RfidReadPowerProgressBar As ProgressBar
    Friend WithEvents RfidReadPowerTrackBar As TrackBar
    Friend WithEvents ReadPowerLabel As Label
    Friend WithEvents RfidEnvironmentProgressBar As ProgressBar
    Friend WithEvents RfidEnvironmentTrackBar As TrackBar
    Friend WithEvents ReaderGroupBox As GroupBox
    Friend WithEvents Antenna1ActiveCheckBox As CheckBox
    Friend WithEvents Antenna2ActiveCheckBox As CheckBox
    Friend WithEvents Antenna3ActiveCheckBox As CheckBox
    Friend WithEvents Antenna4ActiveCheckBox As CheckBox
    Friend WithEvents PlcGroupBox As GroupBox
    Friend WithEvents Antenna1CombinedCheckBox As CheckBox
    Friend WithEvents Antenna2CombinedCheckBox As CheckBox
    Friend WithEvents Antenna3CombinedCheckBox As CheckBox
    Friend WithEvents Antenna4CombinedCheckBox As CheckBox
    Friend WithEvents ConnectionPanel As Panel
    Friend WithEvents PortLabel2 As Label
    Friend WithEvents PlcIpTextBox As TextBox
    Friend WithEvents BrowseButton As Button
    Friend WithEvents InputBitOneLabel As Label
    Friend WithEvents InputBitTwoLabel As Label
    Friend WithEvents OptionsPanel As Panel
    Friend WithEvents UseSslCheckBox As CheckBox
    Friend WithEvents DelayLabel As Label
    Friend WithEvents DelayTextBox As TextBox
    Friend WithEvents UserLabel As Label
    Friend WithEvents UserTextBox As TextBox
    Friend WithEvents PasswordLabel2 As Label
    Friend WithEvents PasswordTextBox As TextBox
    Friend WithEvents HostLabel As Label
    Friend WithEvents HostTextBox2 As TextBox
    Friend Shadows WithEvents CancelButton As Button
    Friend WithEvents ScanLabel As Label
    Friend WithEvents DirectShipPrinterPortComboBox As ComboBox
    Friend WithEvents UseDirectShipOnlyCheckBox As CheckBox


    Private Sub PopulateOptions(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load


        ' A panel is enabled only when the view-only flag, as 1 or 0, equals the integer read from
        ' the embedded data. A stored 1 enables the panel in view-only mode, and a stored 0
        ' enables it otherwise.
        pnlGeneral.Enabled = (If(_isViewOnly, 1, 0) = EmbeddedDataReader.ReadInt32(9488))
        pnlSAPAII.Enabled = (If(_isViewOnly, 1, 0) = EmbeddedDataReader.ReadInt32(9492))
        pnlDatabase.Enabled = (If(_isViewOnly, 1, 0) = EmbeddedDataReader.ReadInt32(9496))
        pnlApplicator.Enabled = (If(_isViewOnly, 1, 0) = EmbeddedDataReader.ReadInt32(9500))
        pnlRFID.Enabled = (If(_isViewOnly, 1, 0) = EmbeddedDataReader.ReadInt32(9504))
        pnlDigitalIO.Enabled = (If(_isViewOnly, 1, 0) = EmbeddedDataReader.ReadInt32(9508))
        pnlEmailNotification.Enabled = (If(_isViewOnly, 1, 0) = EmbeddedDataReader.ReadInt32(9512))

        ' The database note labels are enabled only while the DBManager instance reports an open
        ' connection.
        lblDBNote.Enabled = DBManager.GetInstance.IsOpen
        lblDBNoteText.Enabled = lblDBNote.Enabled
        Dim rsCodes As String() = SerialPort.GetPortNames()
        ' The list is sorted with SegmentComparer, and the same sorted list fills all three port
        ' combo boxes, so they show identical entries in identical order.
        Array.Sort(rsCodes, New SegmentComparer)

        Dim ier As String
        For Each ier In rsCodes
            cboTopAppSerialPorts.Items.Add(ier)
            cboBottomAppSerialPort.Items.Add(ier)
            cboDirectShipPort.Items.Add(ier)

        Next

        ' This subscription is removed in ApplySettingsOnClose. Without that removal,
        ' OnInputsChanged would stay attached to _dioControl after the form closes.
        AddHandler _dioControl.InputsChanged, AddressOf OnInputsChanged
        LoadSettingsIntoForm()

    End Sub

    Private Sub ApplySettingsOnClose(ByVal sender As System.Object, ByVal e As FormClosingEventArgs) Handles MyBase.FormClosing

        ' The reader is stopped, and the call waits, before its IP and antenna configuration are
        ' replaced. Start then runs it with the new values.
        _readerControl.StopWithWait()
        _readerControl.IPAddress = SettingsModule.Settings.RFIDIP

        ' Read power and environment come from the saved settings, and the other three fields come
        ' from embedded integers. CByte throws an OverflowException if any of those integers falls
        ' outside 0 to 255.
        _readerControl.AntConfiguration = New RfidReader.AntennaConfiguration(SettingsModule.Settings.RFIDReadPower, CByte(EmbeddedDataReader.ReadInt32(9524)), SettingsModule.Settings.RFIDEnvironment, CByte(EmbeddedDataReader.ReadInt32(9528)), CType(CByte(EmbeddedDataReader.ReadInt32(9532)), RfidReader.TagType))

        _readerControl.Start()

        ' The printer uses the top applicator's saved port name, with the second argument taken
        ' from the embedded data.
        _printerControl.SetCommPort(SettingsModule.Settings.TopAppSerialPortName, EmbeddedDataReader.ReadInt32(9536))

        RemoveHandler _dioControl.InputsChanged, AddressOf OnInputsChanged
        _dioControl.SetIPAddress(SettingsModule.Settings.PLCIP)

    End Sub

    Private Sub OnSectionSelected(ByVal sender As System.Object, ByVal e As System.Windows.Forms.TreeViewEventArgs)

    End Sub

    Private Sub OnBrowseClick(ByVal sender As System.Object, ByVal e As System.EventArgs)

        ' Invalid trimmed text only turns the field red; nothing here stops the value from being
        ' kept.
        If Not IsIPAddress(txtLineNum.Text.Trim(), EmbeddedDataReader.ReadInt32(9540), EmbeddedDataReader.ReadInt32(9544)) Then
            txtLineNum.BackColor = Color.Red

        Else
            txtLineNum.BackColor = Color.White
        End If

    End Sub

End Class
