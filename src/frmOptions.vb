Imports System.Data.OleDb
Imports System.Management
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
            ' The Nothing check covers a Dispose call made when InitializeComponent never ran,
            ' because InitializeComponent creates this container as its first step.
            If Not (_components Is Nothing) Then
                ' ImageList1 is created with Me._components as its container, so this call also
                ' releases the image list. The form's child controls are released separately,
                ' through the Controls collection, by MyBase.Dispose.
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
    ''' <summary>
    ''' The label is 2 pixels high with a Fixed3D border, so it draws a horizontal rule at y=40,
    ''' between the title and tcMain at y=50.
    ''' </summary>
    Friend WithEvents lblSeparator As System.Windows.Forms.Label
    ''' <summary>
    ''' The form sets btnOK as AcceptButton, so pressing Enter in the dialog triggers it.
    ''' </summary>
    Friend WithEvents btnOK As System.Windows.Forms.Button
    ''' <summary>
    ''' The form sets btnCancel as CancelButton, so pressing Esc triggers it.
    ''' </summary>
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    ''' <summary>
    ''' ImageList1 is the only object added to _components, which ties its lifetime to the form's
    ''' Dispose.
    ''' </summary>
    Friend WithEvents ImageList1 As System.Windows.Forms.ImageList
    ''' <summary>
    ''' The tabs appear in the order their pages are added in InitializeComponent: General, SAP AII,
    ''' ConnectShip, Database, Printers, RFID Reader, Digital I/O, E-mail.
    ''' </summary>
    Friend WithEvents tcMain As System.Windows.Forms.TabControl
    Friend WithEvents tpGeneral As System.Windows.Forms.TabPage
    ''' <summary>
    ''' The page field is spelled tpSAPAll while its panel is pnlSAPAII, so code must use each name
    ''' exactly as declared.
    ''' </summary>
    Friend WithEvents tpSAPAll As System.Windows.Forms.TabPage
    ''' <summary>
    ''' This page's caption is "ConnectShip".
    ''' </summary>
    Friend WithEvents tpProgistics As System.Windows.Forms.TabPage
    Friend WithEvents tpDatabase As System.Windows.Forms.TabPage
    ''' <summary>
    ''' This page's caption is "Printers"; it holds all three printer port selectors.
    ''' </summary>
    Friend WithEvents tpApplicator As System.Windows.Forms.TabPage
    Friend WithEvents tpRFID As System.Windows.Forms.TabPage
    Friend WithEvents tpDigitalIO As System.Windows.Forms.TabPage
    Friend WithEvents tpEmailnotification As System.Windows.Forms.TabPage
    ''' <summary>
    ''' Every pnl* panel is docked Fill, so at run time it takes the tab page's client area and its
    ''' designer Location and Size are overridden.
    ''' </summary>
    Friend WithEvents pnlGeneral As System.Windows.Forms.Panel
    Friend WithEvents grpShippingSettings As System.Windows.Forms.GroupBox
    ''' <summary>
    ''' The three radio buttons share grpShippingSettings, so checking one unchecks the others. None
    ''' is checked in InitializeComponent.
    ''' </summary>
    Friend WithEvents radConnectShipOnly As System.Windows.Forms.RadioButton
    Friend WithEvents radStandardShippingOnly As System.Windows.Forms.RadioButton
    Friend WithEvents radBoth As System.Windows.Forms.RadioButton
    Friend WithEvents lblLineNum As System.Windows.Forms.Label
    ''' <summary>
    ''' txtLineNum has no input restriction here, so any text can reach code that reads it.
    ''' </summary>
    Friend WithEvents txtLineNum As System.Windows.Forms.TextBox
    Friend WithEvents pnlSAPAII As System.Windows.Forms.Panel
    Friend WithEvents lblSAPAIIServer As System.Windows.Forms.Label
    Friend WithEvents txtSAPAIIServer As System.Windows.Forms.TextBox
    Friend WithEvents lblSAPAIIPort As System.Windows.Forms.Label
    ''' <summary>
    ''' The port is entered as free text; nothing in InitializeComponent limits it to digits.
    ''' </summary>
    Friend WithEvents txtSAPAIIPort As System.Windows.Forms.TextBox
    Friend WithEvents pnlProgistics As System.Windows.Forms.Panel
    Friend WithEvents lblProgisticsServer As System.Windows.Forms.Label
    Friend WithEvents txtProgisticsServer As System.Windows.Forms.TextBox
    Friend WithEvents pnlDatabase As System.Windows.Forms.Panel
    Friend WithEvents lblConnectionString As System.Windows.Forms.Label
    ''' <summary>
    ''' Multiline lets a long connection string wrap inside the 560x60 box.
    ''' </summary>
    Friend WithEvents txtConnectionString As System.Windows.Forms.TextBox
    Friend WithEvents btnTestConnStr As System.Windows.Forms.Button
    Friend WithEvents lblDBNote As System.Windows.Forms.Label
    ''' <summary>
    ''' The text "The database is connected." is fixed at design time and does not depend on any
    ''' connection attempt.
    ''' </summary>
    Friend WithEvents lblDBNoteText As System.Windows.Forms.Label
    Friend WithEvents pnlApplicator As System.Windows.Forms.Panel
    Friend WithEvents lblBottomAppSerialTestResult As System.Windows.Forms.Label
    Friend WithEvents lblBottomAppSerialTestResultData As System.Windows.Forms.Label
    ''' <summary>
    ''' This checkbox sits between the top-printer and bottom-printer controls.
    ''' </summary>
    Friend WithEvents ChkUseDualHeadPrinter As System.Windows.Forms.CheckBox
    Friend WithEvents lblBottomSerialPort As System.Windows.Forms.Label
    ''' <summary>
    ''' DropDownList style means only listed items can be chosen. InitializeComponent adds no items,
    ''' so the list stays empty until it is filled.
    ''' </summary>
    Friend WithEvents cboBottomAppSerialPort As System.Windows.Forms.ComboBox
    Friend WithEvents lblAppSerialPort As System.Windows.Forms.Label
    ''' <summary>
    ''' The top port combo also uses DropDownList and starts with no items.
    ''' </summary>
    Friend WithEvents cboTopAppSerialPorts As System.Windows.Forms.ComboBox
    Friend WithEvents btnAppTestSerialPort As System.Windows.Forms.Button
    Friend WithEvents lblTopAppSerialTestResult As System.Windows.Forms.Label
    Friend WithEvents lblTopAppSerialTestResultData As System.Windows.Forms.Label
    Friend WithEvents pnlRFID As System.Windows.Forms.Panel
    Friend WithEvents lblRFIDIPAdrs As System.Windows.Forms.Label
    Friend WithEvents txtRFIDIPAdrs As System.Windows.Forms.TextBox
    Friend WithEvents btnRFIDPing As System.Windows.Forms.Button
    Friend WithEvents lblRFIDPower As System.Windows.Forms.Label
    ''' <summary>
    ''' With Maximum 255 and the default Minimum 0 on both this bar and trkRFIDPower, a track value
    ''' fits the progress bar without scaling.
    ''' </summary>
    Friend WithEvents prgRFIDPower As System.Windows.Forms.ProgressBar
    ''' <summary>
    ''' TickFrequency 16 places a tick every 16 units across 0 to 255.
    ''' </summary>
    Friend WithEvents trkRFIDPower As System.Windows.Forms.TrackBar
    Friend WithEvents lblRFIDEnvironment As System.Windows.Forms.Label
    ''' <summary>
    ''' prgRFIDEnvironment and trkRFIDEnvironment share the range 0 to 15, so their values map one
    ''' to one.
    ''' </summary>
    Friend WithEvents prgRFIDEnvironment As System.Windows.Forms.ProgressBar
    Friend WithEvents trkRFIDEnvironment As System.Windows.Forms.TrackBar
    ''' <summary>
    ''' The four "a" checkboxes in this group use the same in-group positions as the "c" checkboxes
    ''' in grpCombinedAntennas, so antenna N lines up in both groups.
    ''' </summary>
    Friend WithEvents grpActiveAntennas As System.Windows.Forms.GroupBox
    Friend WithEvents chkAnt1a As System.Windows.Forms.CheckBox
    Friend WithEvents chkAnt2a As System.Windows.Forms.CheckBox
    Friend WithEvents chkAnt3a As System.Windows.Forms.CheckBox
    Friend WithEvents chkAnt4a As System.Windows.Forms.CheckBox
    ''' <summary>
    ''' The "c" checkboxes are labelled 1 to 4, matching their "a" counterparts.
    ''' </summary>
    Friend WithEvents grpCombinedAntennas As System.Windows.Forms.GroupBox
    Friend WithEvents chkAnt1c As System.Windows.Forms.CheckBox
    Friend WithEvents chkAnt2c As System.Windows.Forms.CheckBox
    Friend WithEvents chkAnt3c As System.Windows.Forms.CheckBox
    Friend WithEvents chkAnt4c As System.Windows.Forms.CheckBox
    Friend WithEvents pnlDigitalIO As System.Windows.Forms.Panel
    Friend WithEvents lblDIOIPAdrs As System.Windows.Forms.Label
    Friend WithEvents txtDIOIPAdrs As System.Windows.Forms.TextBox
    Friend WithEvents btnUpdate As System.Windows.Forms.Button
    ''' <summary>
    ''' lblProductEntry and lblProductExit get no Text in InitializeComponent and start blank.
    ''' </summary>
    Friend WithEvents lblProductEntry As System.Windows.Forms.Label
    Friend WithEvents lblProductExit As System.Windows.Forms.Label
    Friend WithEvents pnlEmailNotification As System.Windows.Forms.Panel
    ''' <summary>
    ''' The checkbox starts unchecked. The SMTP and address fields below are not disabled by
    ''' InitializeComponent.
    ''' </summary>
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
    ''' <summary>
    ''' Label1 is the caption for cboDirectShipPort.
    ''' </summary>
    Friend WithEvents Label1 As System.Windows.Forms.Label
    ''' <summary>
    ''' The direct-ship combo also uses DropDownList and starts with no items.
    ''' </summary>
    Friend WithEvents cboDirectShipPort As System.Windows.Forms.ComboBox
    Friend WithEvents ChkBoxUseDirectShipOnly As System.Windows.Forms.CheckBox

    ''' <summary>
    ''' _hiddenPanel starts as Nothing, and neither the constructor nor InitializeComponent sets it,
    ''' so any reader must handle Nothing.
    ''' </summary>
    Dim _hiddenPanel As Panel = Nothing

    ''' <summary>
    ''' These device controllers are supplied by the caller and shared with it. The form keeps
    ''' references only. Dispose releases _components and nothing else, so the caller still owns
    ''' these objects and must dispose them.
    ''' </summary>
    Dim _readerControl As XR400Control
    ''' <summary>
    ''' The top and bottom printer fields share one type, so they are told apart only by which
    ''' constructor argument fills each.
    ''' </summary>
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

    ''' <summary>
    ''' Construction runs in three steps: field initializers first (including the Common.GetEcp
    ''' call), then InitializeComponent builds the controls, then the arguments are stored.
    ''' </summary>
    Public Sub New(ByVal ReaderCtrl As XR400Control, ByVal TopPrinterCtrl As PrinterControl, ByVal BottomPrinterCtrl As PrinterControl, ByVal DIOCtrl As DIOControl, ByVal ViewOnly As Boolean)

        ' Add any initialization after the InitializeComponent() call.
        InitializeComponent()

        ' The controllers are stored after InitializeComponent, so designer code cannot see them
        ' during setup. Any use of them in control event handlers fired during InitializeComponent
        ' would find Nothing.
        _readerControl = ReaderCtrl
        ' The TopPrinterCtrl argument goes into _printerControl, whose name has no "Top".
        _printerControl = TopPrinterCtrl
        _bottomPrinterControl = BottomPrinterCtrl
        ' No argument is checked for Nothing here, so a missing controller is stored as Nothing
        ' and only fails when it is used.
        _dioControl = DIOCtrl
        ' This overrides the ECP-derived default set above. Callers decide view-only mode, so pass
        ' the intended value explicitly rather than relying on the ECP setting.
        _isViewOnly = ViewOnly

    End Sub

    'NOTE: The following procedure is required by the Windows Form Designer
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me._components = New System.ComponentModel.Container()
        Me.lblOptionName = New System.Windows.Forms.Label()
        Me.lblSeparator = New System.Windows.Forms.Label()
        Me.tcMain = New System.Windows.Forms.TabControl()
        Me.btnOK = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.tpGeneral = New System.Windows.Forms.TabPage()
        Me.pnlGeneral = New System.Windows.Forms.Panel()
        Me.tpSAPAll = New System.Windows.Forms.TabPage()
        Me.pnlSAPAII = New System.Windows.Forms.Panel()
        Me.tpProgistics = New System.Windows.Forms.TabPage()
        Me.pnlProgistics = New System.Windows.Forms.Panel()
        Me.tpDatabase = New System.Windows.Forms.TabPage()
        Me.pnlDatabase = New System.Windows.Forms.Panel()
        Me.tpApplicator = New System.Windows.Forms.TabPage()
        Me.pnlApplicator = New System.Windows.Forms.Panel()
        Me.tpRFID = New System.Windows.Forms.TabPage()
        Me.pnlRFID = New System.Windows.Forms.Panel()
        Me.tpDigitalIO = New System.Windows.Forms.TabPage()
        Me.pnlDigitalIO = New System.Windows.Forms.Panel()
        Me.tpEmailnotification = New System.Windows.Forms.TabPage()
        Me.pnlEmailNotification = New System.Windows.Forms.Panel()
        Me.lblLineNum = New System.Windows.Forms.Label()
        Me.txtLineNum = New System.Windows.Forms.TextBox()
        Me.grpShippingSettings = New System.Windows.Forms.GroupBox()
        Me.radStandardShippingOnly = New System.Windows.Forms.RadioButton()
        Me.radConnectShipOnly = New System.Windows.Forms.RadioButton()
        Me.radBoth = New System.Windows.Forms.RadioButton()
        Me.lblSAPAIIServer = New System.Windows.Forms.Label()
        Me.txtSAPAIIServer = New System.Windows.Forms.TextBox()
        Me.lblSAPAIIPort = New System.Windows.Forms.Label()
        Me.txtSAPAIIPort = New System.Windows.Forms.TextBox()
        Me.lblProgisticsServer = New System.Windows.Forms.Label()
        Me.txtProgisticsServer = New System.Windows.Forms.TextBox()
        Me.lblConnectionString = New System.Windows.Forms.Label()
        Me.txtConnectionString = New System.Windows.Forms.TextBox()
        Me.btnTestConnStr = New System.Windows.Forms.Button()
        Me.lblDBNote = New System.Windows.Forms.Label()
        Me.lblDBNoteText = New System.Windows.Forms.Label()
        Me.lblAppSerialPort = New System.Windows.Forms.Label()
        Me.cboTopAppSerialPorts = New System.Windows.Forms.ComboBox()
        Me.btnAppTestSerialPort = New System.Windows.Forms.Button()
        Me.lblTopAppSerialTestResult = New System.Windows.Forms.Label()
        Me.lblTopAppSerialTestResultData = New System.Windows.Forms.Label()
        Me.ChkUseDualHeadPrinter = New System.Windows.Forms.CheckBox()
        Me.lblBottomSerialPort = New System.Windows.Forms.Label()
        Me.cboBottomAppSerialPort = New System.Windows.Forms.ComboBox()
        Me.lblBottomAppSerialTestResult = New System.Windows.Forms.Label()
        Me.lblBottomAppSerialTestResultData = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.cboDirectShipPort = New System.Windows.Forms.ComboBox()
        Me.ChkBoxUseDirectShipOnly = New System.Windows.Forms.CheckBox()
        Me.lblRFIDIPAdrs = New System.Windows.Forms.Label()
        Me.txtRFIDIPAdrs = New System.Windows.Forms.TextBox()
        Me.btnRFIDPing = New System.Windows.Forms.Button()
        Me.lblRFIDPower = New System.Windows.Forms.Label()
        Me.prgRFIDPower = New System.Windows.Forms.ProgressBar()
        Me.trkRFIDPower = New System.Windows.Forms.TrackBar()
        Me.lblRFIDEnvironment = New System.Windows.Forms.Label()
        Me.prgRFIDEnvironment = New System.Windows.Forms.ProgressBar()
        Me.trkRFIDEnvironment = New System.Windows.Forms.TrackBar()
        Me.grpActiveAntennas = New System.Windows.Forms.GroupBox()
        Me.grpCombinedAntennas = New System.Windows.Forms.GroupBox()
        Me.chkAnt1a = New System.Windows.Forms.CheckBox()
        Me.chkAnt1c = New System.Windows.Forms.CheckBox()
        Me.chkAnt2a = New System.Windows.Forms.CheckBox()
        Me.chkAnt2c = New System.Windows.Forms.CheckBox()
        Me.chkAnt3a = New System.Windows.Forms.CheckBox()
        Me.chkAnt3c = New System.Windows.Forms.CheckBox()
        Me.chkAnt4a = New System.Windows.Forms.CheckBox()
        Me.chkAnt4c = New System.Windows.Forms.CheckBox()
        Me.lblDIOIPAdrs = New System.Windows.Forms.Label()
        Me.txtDIOIPAdrs = New System.Windows.Forms.TextBox()
        Me.btnUpdate = New System.Windows.Forms.Button()
        Me.lblProductEntry = New System.Windows.Forms.Label()
        Me.lblProductExit = New System.Windows.Forms.Label()
        Me.chkEnableEmailNotifications = New System.Windows.Forms.CheckBox()
        Me.lblSMTPServerName = New System.Windows.Forms.Label()
        Me.txtSMTPServerName = New System.Windows.Forms.TextBox()
        Me.lblFromAdrs = New System.Windows.Forms.Label()
        Me.txtFromAddress = New System.Windows.Forms.TextBox()
        Me.lblToAddress = New System.Windows.Forms.Label()
        Me.txtToAddress = New System.Windows.Forms.TextBox()
        Me.lblSubject = New System.Windows.Forms.Label()
        Me.txtSubject = New System.Windows.Forms.TextBox()
        Me.btnSendTestEmail = New System.Windows.Forms.Button()
        Me.ImageList1 = New System.Windows.Forms.ImageList(Me._components)
        Me.SuspendLayout()
        '
        'lblOptionName
        '
        Me.lblOptionName.Location = New System.Drawing.Point(12, 8)
        Me.lblOptionName.Size = New System.Drawing.Size(400, 28)
        Me.lblOptionName.Name = "lblOptionName"
        Me.lblOptionName.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.0!, System.Drawing.FontStyle.Bold)
        Me.lblOptionName.Text = "Options"
        Me.Controls.Add(Me.lblOptionName)
        '
        'lblSeparator
        '
        Me.lblSeparator.Location = New System.Drawing.Point(12, 40)
        Me.lblSeparator.Size = New System.Drawing.Size(600, 2)
        Me.lblSeparator.Name = "lblSeparator"
        Me.lblSeparator.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Controls.Add(Me.lblSeparator)
        '
        'tcMain
        '
        Me.tcMain.Location = New System.Drawing.Point(12, 50)
        Me.tcMain.Size = New System.Drawing.Size(600, 400)
        Me.tcMain.Name = "tcMain"
        Me.Controls.Add(Me.tcMain)
        '
        'btnOK
        '
        Me.btnOK.Location = New System.Drawing.Point(426, 460)
        Me.btnOK.Size = New System.Drawing.Size(90, 30)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Text = "OK"
        Me.Controls.Add(Me.btnOK)
        '
        'btnCancel
        '
        Me.btnCancel.Location = New System.Drawing.Point(522, 460)
        Me.btnCancel.Size = New System.Drawing.Size(90, 30)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Text = "Cancel"
        Me.Controls.Add(Me.btnCancel)
        '
        'tpGeneral
        '
        Me.tpGeneral.Name = "tpGeneral"
        Me.tpGeneral.Text = "General"
        Me.tcMain.TabPages.Add(Me.tpGeneral)
        '
        'pnlGeneral
        '
        Me.pnlGeneral.Location = New System.Drawing.Point(0, 0)
        Me.pnlGeneral.Size = New System.Drawing.Size(592, 374)
        Me.pnlGeneral.Name = "pnlGeneral"
        Me.pnlGeneral.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tpGeneral.Controls.Add(Me.pnlGeneral)
        '
        'tpSAPAll
        '
        Me.tpSAPAll.Name = "tpSAPAll"
        Me.tpSAPAll.Text = "SAP AII"
        Me.tcMain.TabPages.Add(Me.tpSAPAll)
        '
        'pnlSAPAII
        '
        Me.pnlSAPAII.Location = New System.Drawing.Point(0, 0)
        Me.pnlSAPAII.Size = New System.Drawing.Size(592, 374)
        Me.pnlSAPAII.Name = "pnlSAPAII"
        Me.pnlSAPAII.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tpSAPAll.Controls.Add(Me.pnlSAPAII)
        '
        'tpProgistics
        '
        Me.tpProgistics.Name = "tpProgistics"
        Me.tpProgistics.Text = "ConnectShip"
        Me.tcMain.TabPages.Add(Me.tpProgistics)
        '
        'pnlProgistics
        '
        Me.pnlProgistics.Location = New System.Drawing.Point(0, 0)
        Me.pnlProgistics.Size = New System.Drawing.Size(592, 374)
        Me.pnlProgistics.Name = "pnlProgistics"
        Me.pnlProgistics.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tpProgistics.Controls.Add(Me.pnlProgistics)
        '
        'tpDatabase
        '
        Me.tpDatabase.Name = "tpDatabase"
        Me.tpDatabase.Text = "Database"
        Me.tcMain.TabPages.Add(Me.tpDatabase)
        '
        'pnlDatabase
        '
        Me.pnlDatabase.Location = New System.Drawing.Point(0, 0)
        Me.pnlDatabase.Size = New System.Drawing.Size(592, 374)
        Me.pnlDatabase.Name = "pnlDatabase"
        Me.pnlDatabase.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tpDatabase.Controls.Add(Me.pnlDatabase)
        '
        'tpApplicator
        '
        Me.tpApplicator.Name = "tpApplicator"
        Me.tpApplicator.Text = "Printers"
        Me.tcMain.TabPages.Add(Me.tpApplicator)
        '
        'pnlApplicator
        '
        Me.pnlApplicator.Location = New System.Drawing.Point(0, 0)
        Me.pnlApplicator.Size = New System.Drawing.Size(592, 374)
        Me.pnlApplicator.Name = "pnlApplicator"
        Me.pnlApplicator.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tpApplicator.Controls.Add(Me.pnlApplicator)
        '
        'tpRFID
        '
        Me.tpRFID.Name = "tpRFID"
        Me.tpRFID.Text = "RFID Reader"
        Me.tcMain.TabPages.Add(Me.tpRFID)
        '
        'pnlRFID
        '
        Me.pnlRFID.Location = New System.Drawing.Point(0, 0)
        Me.pnlRFID.Size = New System.Drawing.Size(592, 374)
        Me.pnlRFID.Name = "pnlRFID"
        Me.pnlRFID.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tpRFID.Controls.Add(Me.pnlRFID)
        '
        'tpDigitalIO
        '
        Me.tpDigitalIO.Name = "tpDigitalIO"
        Me.tpDigitalIO.Text = "Digital I/O"
        Me.tcMain.TabPages.Add(Me.tpDigitalIO)
        '
        'pnlDigitalIO
        '
        Me.pnlDigitalIO.Location = New System.Drawing.Point(0, 0)
        Me.pnlDigitalIO.Size = New System.Drawing.Size(592, 374)
        Me.pnlDigitalIO.Name = "pnlDigitalIO"
        Me.pnlDigitalIO.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tpDigitalIO.Controls.Add(Me.pnlDigitalIO)
        '
        'tpEmailnotification
        '
        Me.tpEmailnotification.Name = "tpEmailnotification"
        Me.tpEmailnotification.Text = "E-mail"
        Me.tcMain.TabPages.Add(Me.tpEmailnotification)
        '
        'pnlEmailNotification
        '
        Me.pnlEmailNotification.Location = New System.Drawing.Point(0, 0)
        Me.pnlEmailNotification.Size = New System.Drawing.Size(592, 374)
        Me.pnlEmailNotification.Name = "pnlEmailNotification"
        Me.pnlEmailNotification.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tpEmailnotification.Controls.Add(Me.pnlEmailNotification)
        '
        'lblLineNum
        '
        Me.lblLineNum.Location = New System.Drawing.Point(12, 16)
        Me.lblLineNum.Size = New System.Drawing.Size(120, 20)
        Me.lblLineNum.Name = "lblLineNum"
        Me.lblLineNum.Text = "Line number"
        Me.pnlGeneral.Controls.Add(Me.lblLineNum)
        '
        'txtLineNum
        '
        Me.txtLineNum.Location = New System.Drawing.Point(140, 14)
        Me.txtLineNum.Size = New System.Drawing.Size(80, 20)
        Me.txtLineNum.Name = "txtLineNum"
        Me.pnlGeneral.Controls.Add(Me.txtLineNum)
        '
        'grpShippingSettings
        '
        Me.grpShippingSettings.Location = New System.Drawing.Point(12, 50)
        Me.grpShippingSettings.Size = New System.Drawing.Size(300, 110)
        Me.grpShippingSettings.Name = "grpShippingSettings"
        Me.grpShippingSettings.Text = "Shipping"
        Me.pnlGeneral.Controls.Add(Me.grpShippingSettings)
        '
        'radStandardShippingOnly
        '
        Me.radStandardShippingOnly.Location = New System.Drawing.Point(12, 20)
        Me.radStandardShippingOnly.Size = New System.Drawing.Size(260, 24)
        Me.radStandardShippingOnly.Name = "radStandardShippingOnly"
        Me.radStandardShippingOnly.Text = "Standard shipping only"
        Me.grpShippingSettings.Controls.Add(Me.radStandardShippingOnly)
        '
        'radConnectShipOnly
        '
        Me.radConnectShipOnly.Location = New System.Drawing.Point(12, 48)
        Me.radConnectShipOnly.Size = New System.Drawing.Size(260, 24)
        Me.radConnectShipOnly.Name = "radConnectShipOnly"
        Me.radConnectShipOnly.Text = "ConnectShip only"
        Me.grpShippingSettings.Controls.Add(Me.radConnectShipOnly)
        '
        'radBoth
        '
        Me.radBoth.Location = New System.Drawing.Point(12, 76)
        Me.radBoth.Size = New System.Drawing.Size(260, 24)
        Me.radBoth.Name = "radBoth"
        Me.radBoth.Text = "Both"
        Me.grpShippingSettings.Controls.Add(Me.radBoth)
        '
        'lblSAPAIIServer
        '
        Me.lblSAPAIIServer.Location = New System.Drawing.Point(12, 16)
        Me.lblSAPAIIServer.Size = New System.Drawing.Size(120, 20)
        Me.lblSAPAIIServer.Name = "lblSAPAIIServer"
        Me.lblSAPAIIServer.Text = "SAP AII server"
        Me.pnlSAPAII.Controls.Add(Me.lblSAPAIIServer)
        '
        'txtSAPAIIServer
        '
        Me.txtSAPAIIServer.Location = New System.Drawing.Point(140, 14)
        Me.txtSAPAIIServer.Size = New System.Drawing.Size(300, 20)
        Me.txtSAPAIIServer.Name = "txtSAPAIIServer"
        Me.pnlSAPAII.Controls.Add(Me.txtSAPAIIServer)
        '
        'lblSAPAIIPort
        '
        Me.lblSAPAIIPort.Location = New System.Drawing.Point(12, 46)
        Me.lblSAPAIIPort.Size = New System.Drawing.Size(120, 20)
        Me.lblSAPAIIPort.Name = "lblSAPAIIPort"
        Me.lblSAPAIIPort.Text = "SAP AII port"
        Me.pnlSAPAII.Controls.Add(Me.lblSAPAIIPort)
        '
        'txtSAPAIIPort
        '
        Me.txtSAPAIIPort.Location = New System.Drawing.Point(140, 44)
        Me.txtSAPAIIPort.Size = New System.Drawing.Size(80, 20)
        Me.txtSAPAIIPort.Name = "txtSAPAIIPort"
        Me.pnlSAPAII.Controls.Add(Me.txtSAPAIIPort)
        '
        'lblProgisticsServer
        '
        Me.lblProgisticsServer.Location = New System.Drawing.Point(12, 16)
        Me.lblProgisticsServer.Size = New System.Drawing.Size(120, 20)
        Me.lblProgisticsServer.Name = "lblProgisticsServer"
        Me.lblProgisticsServer.Text = "ConnectShip server"
        Me.pnlProgistics.Controls.Add(Me.lblProgisticsServer)
        '
        'txtProgisticsServer
        '
        Me.txtProgisticsServer.Location = New System.Drawing.Point(140, 14)
        Me.txtProgisticsServer.Size = New System.Drawing.Size(300, 20)
        Me.txtProgisticsServer.Name = "txtProgisticsServer"
        Me.pnlProgistics.Controls.Add(Me.txtProgisticsServer)
        '
        'lblConnectionString
        '
        Me.lblConnectionString.Location = New System.Drawing.Point(12, 16)
        Me.lblConnectionString.Size = New System.Drawing.Size(160, 20)
        Me.lblConnectionString.Name = "lblConnectionString"
        Me.lblConnectionString.Text = "Connection string"
        Me.pnlDatabase.Controls.Add(Me.lblConnectionString)
        '
        'txtConnectionString
        '
        Me.txtConnectionString.Location = New System.Drawing.Point(12, 40)
        Me.txtConnectionString.Size = New System.Drawing.Size(560, 60)
        Me.txtConnectionString.Name = "txtConnectionString"
        Me.txtConnectionString.Multiline = True
        Me.pnlDatabase.Controls.Add(Me.txtConnectionString)
        '
        'btnTestConnStr
        '
        Me.btnTestConnStr.Location = New System.Drawing.Point(12, 108)
        Me.btnTestConnStr.Size = New System.Drawing.Size(120, 28)
        Me.btnTestConnStr.Name = "btnTestConnStr"
        Me.btnTestConnStr.Text = "Test"
        Me.pnlDatabase.Controls.Add(Me.btnTestConnStr)
        '
        'lblDBNote
        '
        Me.lblDBNote.Location = New System.Drawing.Point(12, 146)
        Me.lblDBNote.Size = New System.Drawing.Size(60, 20)
        Me.lblDBNote.Name = "lblDBNote"
        Me.lblDBNote.Text = "Note:"
        Me.pnlDatabase.Controls.Add(Me.lblDBNote)
        '
        'lblDBNoteText
        '
        Me.lblDBNoteText.Location = New System.Drawing.Point(72, 146)
        Me.lblDBNoteText.Size = New System.Drawing.Size(500, 40)
        Me.lblDBNoteText.Name = "lblDBNoteText"
        Me.lblDBNoteText.Text = "The database is connected."
        Me.pnlDatabase.Controls.Add(Me.lblDBNoteText)
        '
        'lblAppSerialPort
        '
        Me.lblAppSerialPort.Location = New System.Drawing.Point(12, 16)
        Me.lblAppSerialPort.Size = New System.Drawing.Size(140, 20)
        Me.lblAppSerialPort.Name = "lblAppSerialPort"
        Me.lblAppSerialPort.Text = "Top printer port"
        Me.pnlApplicator.Controls.Add(Me.lblAppSerialPort)
        '
        'cboTopAppSerialPorts
        '
        Me.cboTopAppSerialPorts.Location = New System.Drawing.Point(160, 14)
        Me.cboTopAppSerialPorts.Size = New System.Drawing.Size(200, 21)
        Me.cboTopAppSerialPorts.Name = "cboTopAppSerialPorts"
        Me.cboTopAppSerialPorts.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.pnlApplicator.Controls.Add(Me.cboTopAppSerialPorts)
        '
        'btnAppTestSerialPort
        '
        Me.btnAppTestSerialPort.Location = New System.Drawing.Point(370, 12)
        Me.btnAppTestSerialPort.Size = New System.Drawing.Size(90, 26)
        Me.btnAppTestSerialPort.Name = "btnAppTestSerialPort"
        Me.btnAppTestSerialPort.Text = "Test"
        Me.pnlApplicator.Controls.Add(Me.btnAppTestSerialPort)
        '
        'lblTopAppSerialTestResult
        '
        Me.lblTopAppSerialTestResult.Location = New System.Drawing.Point(12, 44)
        Me.lblTopAppSerialTestResult.Size = New System.Drawing.Size(200, 20)
        Me.lblTopAppSerialTestResult.Name = "lblTopAppSerialTestResult"
        Me.pnlApplicator.Controls.Add(Me.lblTopAppSerialTestResult)
        '
        'lblTopAppSerialTestResultData
        '
        Me.lblTopAppSerialTestResultData.Location = New System.Drawing.Point(220, 44)
        Me.lblTopAppSerialTestResultData.Size = New System.Drawing.Size(360, 20)
        Me.lblTopAppSerialTestResultData.Name = "lblTopAppSerialTestResultData"
        Me.pnlApplicator.Controls.Add(Me.lblTopAppSerialTestResultData)
        '
        'ChkUseDualHeadPrinter
        '
        Me.ChkUseDualHeadPrinter.Location = New System.Drawing.Point(12, 74)
        Me.ChkUseDualHeadPrinter.Size = New System.Drawing.Size(250, 24)
        Me.ChkUseDualHeadPrinter.Name = "ChkUseDualHeadPrinter"
        Me.ChkUseDualHeadPrinter.Text = "Dual-headed printer"
        Me.pnlApplicator.Controls.Add(Me.ChkUseDualHeadPrinter)
        '
        'lblBottomSerialPort
        '
        Me.lblBottomSerialPort.Location = New System.Drawing.Point(12, 106)
        Me.lblBottomSerialPort.Size = New System.Drawing.Size(140, 20)
        Me.lblBottomSerialPort.Name = "lblBottomSerialPort"
        Me.lblBottomSerialPort.Text = "Bottom printer port"
        Me.pnlApplicator.Controls.Add(Me.lblBottomSerialPort)
        '
        'cboBottomAppSerialPort
        '
        Me.cboBottomAppSerialPort.Location = New System.Drawing.Point(160, 104)
        Me.cboBottomAppSerialPort.Size = New System.Drawing.Size(200, 21)
        Me.cboBottomAppSerialPort.Name = "cboBottomAppSerialPort"
        Me.cboBottomAppSerialPort.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.pnlApplicator.Controls.Add(Me.cboBottomAppSerialPort)
        '
        'lblBottomAppSerialTestResult
        '
        Me.lblBottomAppSerialTestResult.Location = New System.Drawing.Point(12, 134)
        Me.lblBottomAppSerialTestResult.Size = New System.Drawing.Size(200, 20)
        Me.lblBottomAppSerialTestResult.Name = "lblBottomAppSerialTestResult"
        Me.pnlApplicator.Controls.Add(Me.lblBottomAppSerialTestResult)
        '
        'lblBottomAppSerialTestResultData
        '
        Me.lblBottomAppSerialTestResultData.Location = New System.Drawing.Point(220, 134)
        Me.lblBottomAppSerialTestResultData.Size = New System.Drawing.Size(360, 20)
        Me.lblBottomAppSerialTestResultData.Name = "lblBottomAppSerialTestResultData"
        Me.pnlApplicator.Controls.Add(Me.lblBottomAppSerialTestResultData)
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(12, 166)
        Me.Label1.Size = New System.Drawing.Size(140, 20)
        Me.Label1.Name = "Label1"
        Me.Label1.Text = "Direct-ship printer port"
        Me.pnlApplicator.Controls.Add(Me.Label1)
        '
        'cboDirectShipPort
        '
        Me.cboDirectShipPort.Location = New System.Drawing.Point(160, 164)
        Me.cboDirectShipPort.Size = New System.Drawing.Size(200, 21)
        Me.cboDirectShipPort.Name = "cboDirectShipPort"
        Me.cboDirectShipPort.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.pnlApplicator.Controls.Add(Me.cboDirectShipPort)
        '
        'ChkBoxUseDirectShipOnly
        '
        Me.ChkBoxUseDirectShipOnly.Location = New System.Drawing.Point(12, 196)
        Me.ChkBoxUseDirectShipOnly.Size = New System.Drawing.Size(250, 24)
        Me.ChkBoxUseDirectShipOnly.Name = "ChkBoxUseDirectShipOnly"
        Me.ChkBoxUseDirectShipOnly.Text = "Direct ship only"
        Me.pnlApplicator.Controls.Add(Me.ChkBoxUseDirectShipOnly)
        '
        'lblRFIDIPAdrs
        '
        Me.lblRFIDIPAdrs.Location = New System.Drawing.Point(12, 16)
        Me.lblRFIDIPAdrs.Size = New System.Drawing.Size(120, 20)
        Me.lblRFIDIPAdrs.Name = "lblRFIDIPAdrs"
        Me.lblRFIDIPAdrs.Text = "Reader IP address"
        Me.pnlRFID.Controls.Add(Me.lblRFIDIPAdrs)
        '
        'txtRFIDIPAdrs
        '
        Me.txtRFIDIPAdrs.Location = New System.Drawing.Point(140, 14)
        Me.txtRFIDIPAdrs.Size = New System.Drawing.Size(160, 20)
        Me.txtRFIDIPAdrs.Name = "txtRFIDIPAdrs"
        Me.pnlRFID.Controls.Add(Me.txtRFIDIPAdrs)
        '
        'btnRFIDPing
        '
        Me.btnRFIDPing.Location = New System.Drawing.Point(310, 12)
        Me.btnRFIDPing.Size = New System.Drawing.Size(80, 26)
        Me.btnRFIDPing.Name = "btnRFIDPing"
        Me.btnRFIDPing.Text = "Ping"
        Me.pnlRFID.Controls.Add(Me.btnRFIDPing)
        '
        'lblRFIDPower
        '
        Me.lblRFIDPower.Location = New System.Drawing.Point(12, 50)
        Me.lblRFIDPower.Size = New System.Drawing.Size(120, 20)
        Me.lblRFIDPower.Name = "lblRFIDPower"
        Me.pnlRFID.Controls.Add(Me.lblRFIDPower)
        '
        'prgRFIDPower
        '
        Me.prgRFIDPower.Location = New System.Drawing.Point(140, 50)
        Me.prgRFIDPower.Size = New System.Drawing.Size(200, 16)
        Me.prgRFIDPower.Name = "prgRFIDPower"
        Me.prgRFIDPower.Maximum = 255
        Me.pnlRFID.Controls.Add(Me.prgRFIDPower)
        '
        'trkRFIDPower
        '
        Me.trkRFIDPower.Location = New System.Drawing.Point(350, 44)
        Me.trkRFIDPower.Size = New System.Drawing.Size(220, 45)
        Me.trkRFIDPower.Name = "trkRFIDPower"
        Me.trkRFIDPower.Maximum = 255
        Me.trkRFIDPower.TickFrequency = 16
        Me.pnlRFID.Controls.Add(Me.trkRFIDPower)
        '
        'lblRFIDEnvironment
        '
        Me.lblRFIDEnvironment.Location = New System.Drawing.Point(12, 100)
        Me.lblRFIDEnvironment.Size = New System.Drawing.Size(120, 20)
        Me.lblRFIDEnvironment.Name = "lblRFIDEnvironment"
        Me.pnlRFID.Controls.Add(Me.lblRFIDEnvironment)
        '
        'prgRFIDEnvironment
        '
        Me.prgRFIDEnvironment.Location = New System.Drawing.Point(140, 100)
        Me.prgRFIDEnvironment.Size = New System.Drawing.Size(200, 16)
        Me.prgRFIDEnvironment.Name = "prgRFIDEnvironment"
        Me.prgRFIDEnvironment.Maximum = 15
        Me.pnlRFID.Controls.Add(Me.prgRFIDEnvironment)
        '
        'trkRFIDEnvironment
        '
        Me.trkRFIDEnvironment.Location = New System.Drawing.Point(350, 94)
        Me.trkRFIDEnvironment.Size = New System.Drawing.Size(220, 45)
        Me.trkRFIDEnvironment.Name = "trkRFIDEnvironment"
        Me.trkRFIDEnvironment.Maximum = 15
        Me.pnlRFID.Controls.Add(Me.trkRFIDEnvironment)
        '
        'grpActiveAntennas
        '
        Me.grpActiveAntennas.Location = New System.Drawing.Point(12, 150)
        Me.grpActiveAntennas.Size = New System.Drawing.Size(270, 80)
        Me.grpActiveAntennas.Name = "grpActiveAntennas"
        Me.grpActiveAntennas.Text = "Active antennas"
        Me.pnlRFID.Controls.Add(Me.grpActiveAntennas)
        '
        'grpCombinedAntennas
        '
        Me.grpCombinedAntennas.Location = New System.Drawing.Point(300, 150)
        Me.grpCombinedAntennas.Size = New System.Drawing.Size(270, 80)
        Me.grpCombinedAntennas.Name = "grpCombinedAntennas"
        Me.grpCombinedAntennas.Text = "Combined antennas"
        Me.pnlRFID.Controls.Add(Me.grpCombinedAntennas)
        '
        'chkAnt1a
        '
        Me.chkAnt1a.Location = New System.Drawing.Point(12, 30)
        Me.chkAnt1a.Size = New System.Drawing.Size(56, 24)
        Me.chkAnt1a.Name = "chkAnt1a"
        Me.chkAnt1a.Text = "1"
        Me.grpActiveAntennas.Controls.Add(Me.chkAnt1a)
        '
        'chkAnt1c
        '
        Me.chkAnt1c.Location = New System.Drawing.Point(12, 30)
        Me.chkAnt1c.Size = New System.Drawing.Size(56, 24)
        Me.chkAnt1c.Name = "chkAnt1c"
        Me.chkAnt1c.Text = "1"
        Me.grpCombinedAntennas.Controls.Add(Me.chkAnt1c)
        '
        'chkAnt2a
        '
        Me.chkAnt2a.Location = New System.Drawing.Point(74, 30)
        Me.chkAnt2a.Size = New System.Drawing.Size(56, 24)
        Me.chkAnt2a.Name = "chkAnt2a"
        Me.chkAnt2a.Text = "2"
        Me.grpActiveAntennas.Controls.Add(Me.chkAnt2a)
        '
        'chkAnt2c
        '
        Me.chkAnt2c.Location = New System.Drawing.Point(74, 30)
        Me.chkAnt2c.Size = New System.Drawing.Size(56, 24)
        Me.chkAnt2c.Name = "chkAnt2c"
        Me.chkAnt2c.Text = "2"
        Me.grpCombinedAntennas.Controls.Add(Me.chkAnt2c)
        '
        'chkAnt3a
        '
        Me.chkAnt3a.Location = New System.Drawing.Point(136, 30)
        Me.chkAnt3a.Size = New System.Drawing.Size(56, 24)
        Me.chkAnt3a.Name = "chkAnt3a"
        Me.chkAnt3a.Text = "3"
        Me.grpActiveAntennas.Controls.Add(Me.chkAnt3a)
        '
        'chkAnt3c
        '
        Me.chkAnt3c.Location = New System.Drawing.Point(136, 30)
        Me.chkAnt3c.Size = New System.Drawing.Size(56, 24)
        Me.chkAnt3c.Name = "chkAnt3c"
        Me.chkAnt3c.Text = "3"
        Me.grpCombinedAntennas.Controls.Add(Me.chkAnt3c)
        '
        'chkAnt4a
        '
        Me.chkAnt4a.Location = New System.Drawing.Point(198, 30)
        Me.chkAnt4a.Size = New System.Drawing.Size(56, 24)
        Me.chkAnt4a.Name = "chkAnt4a"
        Me.chkAnt4a.Text = "4"
        Me.grpActiveAntennas.Controls.Add(Me.chkAnt4a)
        '
        'chkAnt4c
        '
        Me.chkAnt4c.Location = New System.Drawing.Point(198, 30)
        Me.chkAnt4c.Size = New System.Drawing.Size(56, 24)
        Me.chkAnt4c.Name = "chkAnt4c"
        Me.chkAnt4c.Text = "4"
        Me.grpCombinedAntennas.Controls.Add(Me.chkAnt4c)
        '
        'lblDIOIPAdrs
        '
        Me.lblDIOIPAdrs.Location = New System.Drawing.Point(12, 16)
        Me.lblDIOIPAdrs.Size = New System.Drawing.Size(120, 20)
        Me.lblDIOIPAdrs.Name = "lblDIOIPAdrs"
        Me.lblDIOIPAdrs.Text = "PLC IP address"
        Me.pnlDigitalIO.Controls.Add(Me.lblDIOIPAdrs)
        '
        'txtDIOIPAdrs
        '
        Me.txtDIOIPAdrs.Location = New System.Drawing.Point(140, 14)
        Me.txtDIOIPAdrs.Size = New System.Drawing.Size(160, 20)
        Me.txtDIOIPAdrs.Name = "txtDIOIPAdrs"
        Me.pnlDigitalIO.Controls.Add(Me.txtDIOIPAdrs)
        '
        'btnUpdate
        '
        Me.btnUpdate.Location = New System.Drawing.Point(310, 12)
        Me.btnUpdate.Size = New System.Drawing.Size(80, 26)
        Me.btnUpdate.Name = "btnUpdate"
        Me.btnUpdate.Text = "Update"
        Me.pnlDigitalIO.Controls.Add(Me.btnUpdate)
        '
        'lblProductEntry
        '
        Me.lblProductEntry.Location = New System.Drawing.Point(12, 56)
        Me.lblProductEntry.Size = New System.Drawing.Size(200, 20)
        Me.lblProductEntry.Name = "lblProductEntry"
        Me.pnlDigitalIO.Controls.Add(Me.lblProductEntry)
        '
        'lblProductExit
        '
        Me.lblProductExit.Location = New System.Drawing.Point(12, 84)
        Me.lblProductExit.Size = New System.Drawing.Size(200, 20)
        Me.lblProductExit.Name = "lblProductExit"
        Me.pnlDigitalIO.Controls.Add(Me.lblProductExit)
        '
        'chkEnableEmailNotifications
        '
        Me.chkEnableEmailNotifications.Location = New System.Drawing.Point(12, 12)
        Me.chkEnableEmailNotifications.Size = New System.Drawing.Size(300, 24)
        Me.chkEnableEmailNotifications.Name = "chkEnableEmailNotifications"
        Me.chkEnableEmailNotifications.Text = "E-mail notifications"
        Me.pnlEmailNotification.Controls.Add(Me.chkEnableEmailNotifications)
        '
        'lblSMTPServerName
        '
        Me.lblSMTPServerName.Location = New System.Drawing.Point(12, 46)
        Me.lblSMTPServerName.Size = New System.Drawing.Size(120, 20)
        Me.lblSMTPServerName.Name = "lblSMTPServerName"
        Me.lblSMTPServerName.Text = "SMTP server"
        Me.pnlEmailNotification.Controls.Add(Me.lblSMTPServerName)
        '
        'txtSMTPServerName
        '
        Me.txtSMTPServerName.Location = New System.Drawing.Point(140, 44)
        Me.txtSMTPServerName.Size = New System.Drawing.Size(300, 20)
        Me.txtSMTPServerName.Name = "txtSMTPServerName"
        Me.pnlEmailNotification.Controls.Add(Me.txtSMTPServerName)
        '
        'lblFromAdrs
        '
        Me.lblFromAdrs.Location = New System.Drawing.Point(12, 76)
        Me.lblFromAdrs.Size = New System.Drawing.Size(120, 20)
        Me.lblFromAdrs.Name = "lblFromAdrs"
        Me.lblFromAdrs.Text = "From"
        Me.pnlEmailNotification.Controls.Add(Me.lblFromAdrs)
        '
        'txtFromAddress
        '
        Me.txtFromAddress.Location = New System.Drawing.Point(140, 74)
        Me.txtFromAddress.Size = New System.Drawing.Size(300, 20)
        Me.txtFromAddress.Name = "txtFromAddress"
        Me.pnlEmailNotification.Controls.Add(Me.txtFromAddress)
        '
        'lblToAddress
        '
        Me.lblToAddress.Location = New System.Drawing.Point(12, 106)
        Me.lblToAddress.Size = New System.Drawing.Size(120, 20)
        Me.lblToAddress.Name = "lblToAddress"
        Me.lblToAddress.Text = "To"
        Me.pnlEmailNotification.Controls.Add(Me.lblToAddress)
        '
        'txtToAddress
        '
        Me.txtToAddress.Location = New System.Drawing.Point(140, 104)
        Me.txtToAddress.Size = New System.Drawing.Size(300, 20)
        Me.txtToAddress.Name = "txtToAddress"
        Me.pnlEmailNotification.Controls.Add(Me.txtToAddress)
        '
        'lblSubject
        '
        Me.lblSubject.Location = New System.Drawing.Point(12, 136)
        Me.lblSubject.Size = New System.Drawing.Size(120, 20)
        Me.lblSubject.Name = "lblSubject"
        Me.lblSubject.Text = "Subject"
        Me.pnlEmailNotification.Controls.Add(Me.lblSubject)
        '
        'txtSubject
        '
        Me.txtSubject.Location = New System.Drawing.Point(140, 134)
        Me.txtSubject.Size = New System.Drawing.Size(300, 20)
        Me.txtSubject.Name = "txtSubject"
        Me.pnlEmailNotification.Controls.Add(Me.txtSubject)
        '
        'btnSendTestEmail
        '
        Me.btnSendTestEmail.Location = New System.Drawing.Point(140, 170)
        Me.btnSendTestEmail.Size = New System.Drawing.Size(140, 28)
        Me.btnSendTestEmail.Name = "btnSendTestEmail"
        Me.btnSendTestEmail.Text = "Send test e-mail"
        Me.pnlEmailNotification.Controls.Add(Me.btnSendTestEmail)
        '
        'frmOptions
        '
        Me.AcceptButton = Me.btnOK
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(624, 500)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Name = "frmOptions"
        Me.Text = "Options"
        Me.ResumeLayout(False)
    End Sub

End Class
