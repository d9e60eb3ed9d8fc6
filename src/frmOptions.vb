Imports System.Data.OleDb
Imports System.Management
Imports JALMETRA.XR400.DeviceControl
Imports JALMETRA.XR400.Infrastructure.Extensions
Imports JALMETRA.XR400.Infrastructure
Imports System.Windows.Forms.Design

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class frmOptions
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' When disposing is False (finalizer path), managed objects may already be finalized and
        ' must not be touched. Only designer components are released here, never the injected
        ' device controllers.
        If disposing Then
            If Not (_components Is Nothing) Then
                _components.Dispose()
            End If
        End If
        ' This runs whether or not disposing is True, so the base Form always gets to release its
        ' window handle and native resources.
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private _components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Controls are declared WithEvents so their Handles clauses stay attached when
    ''' InitializeComponent assigns the instances. Replacing one of these fields at run time moves
    ''' its handlers to the new control.
    ''' </summary>
    Friend WithEvents lblOptionName As System.Windows.Forms.Label
    Friend WithEvents lblSeparator As System.Windows.Forms.Label
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents ImageList1 As System.Windows.Forms.ImageList
    Friend WithEvents tcMain As System.Windows.Forms.TabControl
    Friend WithEvents tpGeneral As System.Windows.Forms.TabPage
    Friend WithEvents tpSAPAll As System.Windows.Forms.TabPage
    Friend WithEvents tpProgistics As System.Windows.Forms.TabPage
    Friend WithEvents tpDatabase As System.Windows.Forms.TabPage
    Friend WithEvents tpApplicator As System.Windows.Forms.TabPage
    Friend WithEvents tpRFID As System.Windows.Forms.TabPage
    Friend WithEvents tpDigitalIO As System.Windows.Forms.TabPage
    Friend WithEvents tpEmailnotification As System.Windows.Forms.TabPage
    Friend WithEvents pnlGeneral As System.Windows.Forms.Panel
    Friend WithEvents grpShippingSettings As System.Windows.Forms.GroupBox
    Friend WithEvents radConnectShipOnly As System.Windows.Forms.RadioButton
    Friend WithEvents radStandardShippingOnly As System.Windows.Forms.RadioButton
    Friend WithEvents radBoth As System.Windows.Forms.RadioButton
    Friend WithEvents lblLineNum As System.Windows.Forms.Label
    Friend WithEvents txtLineNum As System.Windows.Forms.TextBox
    Friend WithEvents pnlSAPAII As System.Windows.Forms.Panel
    Friend WithEvents lblSAPAIIServer As System.Windows.Forms.Label
    Friend WithEvents txtSAPAIIServer As System.Windows.Forms.TextBox
    Friend WithEvents lblSAPAIIPort As System.Windows.Forms.Label
    Friend WithEvents txtSAPAIIPort As System.Windows.Forms.TextBox
    Friend WithEvents pnlProgistics As System.Windows.Forms.Panel
    Friend WithEvents lblProgisticsServer As System.Windows.Forms.Label
    Friend WithEvents txtProgisticsServer As System.Windows.Forms.TextBox
    Friend WithEvents pnlDatabase As System.Windows.Forms.Panel
    Friend WithEvents lblConnectionString As System.Windows.Forms.Label
    Friend WithEvents txtConnectionString As System.Windows.Forms.TextBox
    Friend WithEvents btnTestConnStr As System.Windows.Forms.Button
    Friend WithEvents lblDBNote As System.Windows.Forms.Label
    Friend WithEvents lblDBNoteText As System.Windows.Forms.Label
    Friend WithEvents pnlApplicator As System.Windows.Forms.Panel
    Friend WithEvents lblBottomAppSerialTestResult As System.Windows.Forms.Label
    Friend WithEvents lblBottomAppSerialTestResultData As System.Windows.Forms.Label
    Friend WithEvents ChkUseDualHeadPrinter As System.Windows.Forms.CheckBox
    Friend WithEvents lblBottomSerialPort As System.Windows.Forms.Label
    Friend WithEvents cboBottomAppSerialPort As System.Windows.Forms.ComboBox
    Friend WithEvents lblAppSerialPort As System.Windows.Forms.Label
    Friend WithEvents cboTopAppSerialPorts As System.Windows.Forms.ComboBox
    Friend WithEvents btnAppTestSerialPort As System.Windows.Forms.Button
    Friend WithEvents lblTopAppSerialTestResult As System.Windows.Forms.Label
    Friend WithEvents lblTopAppSerialTestResultData As System.Windows.Forms.Label
    Friend WithEvents pnlRFID As System.Windows.Forms.Panel
    Friend WithEvents lblRFIDIPAdrs As System.Windows.Forms.Label
    Friend WithEvents txtRFIDIPAdrs As System.Windows.Forms.TextBox
    Friend WithEvents btnRFIDPing As System.Windows.Forms.Button
    Friend WithEvents lblRFIDPower As System.Windows.Forms.Label
    Friend WithEvents prgRFIDPower As System.Windows.Forms.ProgressBar
    Friend WithEvents trkRFIDPower As System.Windows.Forms.TrackBar
    Friend WithEvents lblRFIDEnvironment As System.Windows.Forms.Label
    Friend WithEvents prgRFIDEnvironment As System.Windows.Forms.ProgressBar
    Friend WithEvents trkRFIDEnvironment As System.Windows.Forms.TrackBar
    Friend WithEvents grpActiveAntennas As System.Windows.Forms.GroupBox
    Friend WithEvents chkAnt1a As System.Windows.Forms.CheckBox
    Friend WithEvents chkAnt2a As System.Windows.Forms.CheckBox
    Friend WithEvents chkAnt3a As System.Windows.Forms.CheckBox
    Friend WithEvents chkAnt4a As System.Windows.Forms.CheckBox
    Friend WithEvents grpCombinedAntennas As System.Windows.Forms.GroupBox
    Friend WithEvents chkAnt1c As System.Windows.Forms.CheckBox
    Friend WithEvents chkAnt2c As System.Windows.Forms.CheckBox
    Friend WithEvents chkAnt3c As System.Windows.Forms.CheckBox
    Friend WithEvents chkAnt4c As System.Windows.Forms.CheckBox
    Friend WithEvents pnlDigitalIO As System.Windows.Forms.Panel
    Friend WithEvents lblDIOIPAdrs As System.Windows.Forms.Label
    Friend WithEvents txtDIOIPAdrs As System.Windows.Forms.TextBox
    Friend WithEvents btnUpdate As System.Windows.Forms.Button
    Friend WithEvents lblProductEntry As System.Windows.Forms.Label
    Friend WithEvents lblProductExit As System.Windows.Forms.Label
    Friend WithEvents pnlEmailNotification As System.Windows.Forms.Panel
    Friend WithEvents chkEnableEmailNotifications As System.Windows.Forms.CheckBox
    Friend WithEvents lblSMTPServerName As System.Windows.Forms.Label
    Friend WithEvents txtSMTPServerName As System.Windows.Forms.TextBox
    Friend WithEvents lblFromAdrs As System.Windows.Forms.Label
    Friend WithEvents txtFromAddress As System.Windows.Forms.TextBox
    Friend WithEvents lblToAddress As System.Windows.Forms.Label
    Friend WithEvents txtToAddress As System.Windows.Forms.TextBox
    Friend WithEvents lblSubject As System.Windows.Forms.Label
    Friend WithEvents txtSubject As System.Windows.Forms.TextBox
    Friend WithEvents btnSendTestEmail As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents cboDirectShipPort As System.Windows.Forms.ComboBox
    Friend WithEvents ChkBoxUseDirectShipOnly As System.Windows.Forms.CheckBox

    Dim _hiddenPanel As Panel = Nothing

    ''' <summary>
    ''' These device controllers are supplied by the caller and shared with it. The form keeps
    ''' references only. Dispose releases _components and nothing else, so the caller still owns
    ''' these objects and must dispose them.
    ''' </summary>
    Dim _readerControl As XR400Control
    Dim _printerControl As PrinterControl
    Dim _bottomPrinterControl As PrinterControl
    Dim _dioControl As DIOControl

    ''' <summary>
    ''' Field initializers run before the constructor body, so Common.GetEcp(9800, 0) is called on
    ''' every construction, but the ViewOnly argument to New then replaces the value. With the
    ''' constructor shown here, this ECP value is never what the form ends up using.
    ''' </summary>
    Dim _isViewOnly As Boolean = CBool(Common.GetEcp(9800, 0)) ' EID 9800 Allow single use display only configuration instance of screen. CBool just in case of ECP being wrong.
    ''' <summary>
    ''' The existing comment applies here: this snapshot must be taken when settings are loaded for
    ''' the change check to work.
    ''' </summary>
    Dim _dbConnectionText As String = "" 'Original connection string is used to check whether anything was changed on the options screen or not, rather than blindingly saving it all back on form close

    Public Sub New(ByVal ReaderCtrl As XR400Control, ByVal TopPrinterCtrl As PrinterControl, ByVal BottomPrinterCtrl As PrinterControl, ByVal DIOCtrl As DIOControl, ByVal ViewOnly As Boolean)

        ' Add any initialization after the InitializeComponent() call.
        InitializeComponent()

        ' The controllers are stored after InitializeComponent, so designer code cannot see them
        ' during setup. Any use of them in control event handlers fired during InitializeComponent
        ' would find Nothing.
        _readerControl = ReaderCtrl
        _printerControl = TopPrinterCtrl
        _bottomPrinterControl = BottomPrinterCtrl
        _dioControl = DIOCtrl
        ' This overrides the ECP-derived default set above. Callers decide view-only mode, so pass
        ' the intended value explicitly rather than relying on the ECP setting.
        _isViewOnly = ViewOnly

    End Sub

End Class
