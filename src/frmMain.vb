Imports System.IO
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    'Required by the Windows Form Designer
    Private _components As System.ComponentModel.IContainer

    ''' <summary>
    ''' The run buttons are each 130 wide and placed 138 apart on the top row, so they sit at x 8,
    ''' 146, 284, 422 and 560 with an 8-pixel gap between them.
    ''' </summary>
    Friend WithEvents btnStartStop As System.Windows.Forms.Button
    Friend WithEvents btnOptions As System.Windows.Forms.Button
    ''' <summary>
    ''' Spans x 8 to 712, ending just left of the right-hand column at x 720 that holds the line
    ''' number, sensors and SAP fields.
    ''' </summary>
    Friend WithEvents lblStatus As System.Windows.Forms.Label
    ''' <summary>
    ''' Zoom scales the image to fit 116 by 60 while keeping its aspect ratio.
    ''' </summary>
    Friend WithEvents picNALogo As System.Windows.Forms.PictureBox
    Friend WithEvents lblConveyorNumValue As System.Windows.Forms.Label
    Friend WithEvents lblSAPTx As System.Windows.Forms.Label
    Friend WithEvents lblSAPRx As System.Windows.Forms.Label
    Friend WithEvents txtSAPLastReply As System.Windows.Forms.TextBox
    Friend WithEvents lblSAPStatus As System.Windows.Forms.Label
    Friend WithEvents lblConveyorNum As System.Windows.Forms.Label
    ''' <summary>
    ''' Labels pick images by index, so inserting or reordering images here changes what every later
    ''' index shows.
    ''' </summary>
    Friend WithEvents ImageList1 As System.Windows.Forms.ImageList
    Friend WithEvents lblProductEntry As System.Windows.Forms.Label
    Friend WithEvents lblProductExit As System.Windows.Forms.Label
    ''' <summary>
    ''' Two 50 percent columns and two 50 percent rows split its 296 by 56 area into four 148 by 28
    ''' cells.
    ''' </summary>
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    ''' <summary>
    ''' The leading spaces in its Text move the caption right, clear of the 16-pixel image drawn at
    ''' MiddleLeft.
    ''' </summary>
    Friend WithEvents lblConveyorEnabled As System.Windows.Forms.Label
    ''' <summary>
    ''' This field and the Reader Test button start hidden.
    ''' </summary>
    Friend WithEvents txtReaderTest As System.Windows.Forms.TextBox
    Friend WithEvents btnStartStopReaderTest As System.Windows.Forms.Button
    ''' <summary>
    ''' Created inside _components, so Dispose releases it with that container. Its 1000 ms interval
    ''' gives one tick per second while enabled.
    ''' </summary>
    Friend WithEvents tmrPeriodic As System.Windows.Forms.Timer
    Friend WithEvents ssStatus As System.Windows.Forms.StatusStrip
    Friend WithEvents tsslRFIDStatus As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents tsslPrinterStatus As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents tsslDigitalIOStatus As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents tsslDatabaseStatus As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents tsslSAPStatus As System.Windows.Forms.ToolStripStatusLabel
    ''' <summary>
    ''' Spring makes this item take the strip's leftover width. Its text is right-aligned, so it
    ''' shows at the far right.
    ''' </summary>
    Friend WithEvents tsslDateTime As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents btnPauseResume As System.Windows.Forms.Button
    Friend WithEvents btnSkipLineItem As System.Windows.Forms.Button
    ''' <summary>
    ''' With MultiSelect and HideSelection both False, at most one delivery is selected, and it
    ''' stays highlighted when focus moves. Column widths add up to 330, inside the 340-pixel width.
    ''' </summary>
    Friend WithEvents lvwOrders As ListViewEx
    Friend WithEvents colOrderDocNum As System.Windows.Forms.ColumnHeader
    Friend WithEvents colOrderExpQty As System.Windows.Forms.ColumnHeader
    Friend WithEvents colOrderActQty As System.Windows.Forms.ColumnHeader
    ''' <summary>
    ''' Column widths 80, 150, 60 and 60 add up to 350, inside the 356-pixel width.
    ''' </summary>
    Friend WithEvents lvwLineItems As ListViewEx
    Friend WithEvents colLineItemProductId As System.Windows.Forms.ColumnHeader
    Friend WithEvents colLineItemDescription As System.Windows.Forms.ColumnHeader
    Friend WithEvents colLineItemExpQty As System.Windows.Forms.ColumnHeader
    Friend WithEvents colLineItemActQty As System.Windows.Forms.ColumnHeader
    Friend WithEvents lblLineItemTotals As System.Windows.Forms.Label
    Friend WithEvents lblOrderTotals As System.Windows.Forms.Label
    Friend WithEvents lblTotalLineItemCurrentQty As System.Windows.Forms.Label
    Friend WithEvents lblTotalLineItemExpQty As System.Windows.Forms.Label
    Friend WithEvents lblTotalOrderCurrentQty As System.Windows.Forms.Label
    Friend WithEvents lblTotalOrderExpQty As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents lblLineItemsDocNumValue As System.Windows.Forms.Label
    Friend WithEvents lblLoadOrderStatus As System.Windows.Forms.Label
    ''' <summary>
    ''' AutoGenerateColumns is False, so binding a data source adds no columns by itself; they have
    ''' to be defined in code. The grid is 1008 wide, leaving an 8-pixel margin on each side of the
    ''' 1024 form.
    ''' </summary>
    Friend WithEvents dgvInProgressStatus As System.Windows.Forms.DataGridView
    ''' <summary>
    ''' It is added to the form's Controls first, which puts it on top of the z-order, above the
    ''' lists it overlaps while visible.
    ''' </summary>
    Friend WithEvents pnlLabelViewer As System.Windows.Forms.Panel
    Friend WithEvents btnCloseLabelViewer As System.Windows.Forms.Button
    Friend WithEvents btnNextLabel As System.Windows.Forms.Button
    Friend WithEvents btnPreviousLabel As System.Windows.Forms.Button
    Friend WithEvents lblLabelStatus As System.Windows.Forms.Label
    Friend WithEvents picLabel As System.Windows.Forms.PictureBox
    ''' <summary>
    ''' InitializeComponent gives these three buttons only a position and a 60 by 60 size, at x 698,
    ''' 764 and 830.
    ''' </summary>
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents Button2 As System.Windows.Forms.Button
    Friend WithEvents Button3 As System.Windows.Forms.Button
    Friend WithEvents btnPrintLastLabel As System.Windows.Forms.Button

    Private _readerControl As XR400Control
    Private _primaryPrinter As PrinterControl
    Private _secondaryPrinter As PrinterControl
    Private _directShipPrinter As PrinterControl
    Private _digitalIo As DIOControl
    Private _shippingManager As ShippingManager
    Private _dropShipManager As DropShipManager
    ''' <summary>
    ''' Initial value is read from embedded data when the form is constructed. VB runs field
    ''' initializers before the constructor body, so this value is set before InitializeComponent.
    ''' </summary>
    Private _currentIndex As Integer = Holders.EmbeddedDataReader.ReadInt32(6876)

    Private _database As DBManager

    Private _sapPingControl As SAPPingControl
    Private _sapAii As SAPAIIControl
    Private _sapDelivery As SAPDelivery

    ''' <summary>
    ''' Each inner list is one batch of label images. _currentBatchIndex selects the batch and
    ''' _currentImageIndex selects the image within it.
    ''' </summary>
    Private _labelBatches As List(Of List(Of MemoryStream))
    ''' <summary>
    ''' The five embedded reads use offsets 4 apart, from 6876 to 6892, one Int32 each.
    ''' </summary>
    Private _currentBatchIndex As Integer = Holders.EmbeddedDataReader.ReadInt32(6880)
    Private _currentImageIndex As Integer = Holders.EmbeddedDataReader.ReadInt32(6884)
    ''' <summary>
    ''' Both flags are stored as Int32, and any nonzero value reads as True.
    ''' </summary>
    Private _canGoBack As Boolean = Holders.EmbeddedDataReader.ReadInt32(6888) <> 0
    Private _canGoForward As Boolean = Holders.EmbeddedDataReader.ReadInt32(6892) <> 0

    ''' <summary>
    ''' InitializeComponent sets ClientSize to these values. The fixed coordinates fit this size:
    ''' the right column ends at 720 + 296 = 1016, leaving an 8-pixel margin.
    ''' </summary>
    Private Const DesignWidth As Integer = 1024
    Private Const DesignHeight As Integer = 768

    Public Sub New()
        InitializeComponent()
        ' Must follow InitializeComponent, because the controls it lays out do not exist until
        ' then.
        ApplyFormLayout(Me)
    End Sub

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' When disposing is False, the call comes from the finalizer and other managed objects may
        ' already be finalized, so _components is only touched on an explicit Dispose.
        If disposing Then
            If Not (_components Is Nothing) Then
                _components.Dispose()
            End If
        End If
        ' Runs in both cases so the base form always releases its own resources, including the
        ' window handle.
        MyBase.Dispose(disposing)
    End Sub

    'NOTE: The following procedure is required by the Windows Form Designer
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me._components = New System.ComponentModel.Container()
        Me.btnStartStop = New System.Windows.Forms.Button()
        Me.btnPauseResume = New System.Windows.Forms.Button()
        Me.btnSkipLineItem = New System.Windows.Forms.Button()
        Me.btnPrintLastLabel = New System.Windows.Forms.Button()
        Me.btnOptions = New System.Windows.Forms.Button()
        Me.picNALogo = New System.Windows.Forms.PictureBox()
        Me.lblStatus = New System.Windows.Forms.Label()
        Me.lblConveyorNum = New System.Windows.Forms.Label()
        Me.lblConveyorNumValue = New System.Windows.Forms.Label()
        Me.ImageList1 = New System.Windows.Forms.ImageList(Me._components)
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.lblProductEntry = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.lblProductExit = New System.Windows.Forms.Label()
        Me.lblConveyorEnabled = New System.Windows.Forms.Label()
        Me.lblSAPStatus = New System.Windows.Forms.Label()
        Me.lblSAPTx = New System.Windows.Forms.Label()
        Me.lblSAPRx = New System.Windows.Forms.Label()
        Me.txtSAPLastReply = New System.Windows.Forms.TextBox()
        Me.txtReaderTest = New System.Windows.Forms.TextBox()
        Me.btnStartStopReaderTest = New System.Windows.Forms.Button()
        Me.lvwOrders = New ListViewEx()
        Me.colOrderDocNum = New System.Windows.Forms.ColumnHeader()
        Me.colOrderExpQty = New System.Windows.Forms.ColumnHeader()
        Me.colOrderActQty = New System.Windows.Forms.ColumnHeader()
        Me.lblOrderTotals = New System.Windows.Forms.Label()
        Me.lblTotalOrderExpQty = New System.Windows.Forms.Label()
        Me.lblTotalOrderCurrentQty = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.lblLoadOrderStatus = New System.Windows.Forms.Label()
        Me.lvwLineItems = New ListViewEx()
        Me.colLineItemProductId = New System.Windows.Forms.ColumnHeader()
        Me.colLineItemDescription = New System.Windows.Forms.ColumnHeader()
        Me.colLineItemExpQty = New System.Windows.Forms.ColumnHeader()
        Me.colLineItemActQty = New System.Windows.Forms.ColumnHeader()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.lblLineItemsDocNumValue = New System.Windows.Forms.Label()
        Me.lblLineItemTotals = New System.Windows.Forms.Label()
        Me.lblTotalLineItemExpQty = New System.Windows.Forms.Label()
        Me.lblTotalLineItemCurrentQty = New System.Windows.Forms.Label()
        Me.dgvInProgressStatus = New System.Windows.Forms.DataGridView()
        Me.pnlLabelViewer = New System.Windows.Forms.Panel()
        Me.picLabel = New System.Windows.Forms.PictureBox()
        Me.lblLabelStatus = New System.Windows.Forms.Label()
        Me.btnPreviousLabel = New System.Windows.Forms.Button()
        Me.btnNextLabel = New System.Windows.Forms.Button()
        Me.btnCloseLabelViewer = New System.Windows.Forms.Button()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.Button2 = New System.Windows.Forms.Button()
        Me.Button3 = New System.Windows.Forms.Button()
        Me.ssStatus = New System.Windows.Forms.StatusStrip()
        Me.tsslRFIDStatus = New System.Windows.Forms.ToolStripStatusLabel()
        Me.tsslPrinterStatus = New System.Windows.Forms.ToolStripStatusLabel()
        Me.tsslDigitalIOStatus = New System.Windows.Forms.ToolStripStatusLabel()
        Me.tsslDatabaseStatus = New System.Windows.Forms.ToolStripStatusLabel()
        Me.tsslSAPStatus = New System.Windows.Forms.ToolStripStatusLabel()
        Me.tsslDateTime = New System.Windows.Forms.ToolStripStatusLabel()
        Me.tmrPeriodic = New System.Windows.Forms.Timer(Me._components)
        CType(Me.picNALogo, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.dgvInProgressStatus, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picLabel, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.pnlLabelViewer.SuspendLayout()
        Me.ssStatus.SuspendLayout()
        Me.SuspendLayout()
        '
        'Run buttons: image and caption are set by ConfigureButton for each run state.
        '
        Me.btnStartStop.Location = New System.Drawing.Point(8, 8)
        Me.btnStartStop.Size = New System.Drawing.Size(130, 60)
        Me.btnStartStop.Image = Holders.Images.StartGreen
        Me.btnStartStop.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnPauseResume.Location = New System.Drawing.Point(146, 8)
        Me.btnPauseResume.Size = New System.Drawing.Size(130, 60)
        Me.btnPauseResume.Image = Holders.Images.PauseBlue
        Me.btnPauseResume.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnSkipLineItem.Location = New System.Drawing.Point(284, 8)
        Me.btnSkipLineItem.Size = New System.Drawing.Size(130, 60)
        Me.btnSkipLineItem.Image = Holders.Images.SkipBlue
        Me.btnSkipLineItem.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnPrintLastLabel.Location = New System.Drawing.Point(422, 8)
        Me.btnPrintLastLabel.Size = New System.Drawing.Size(130, 60)
        Me.btnPrintLastLabel.Image = Holders.Images.printer
        Me.btnPrintLastLabel.Text = "Print Last Label"
        Me.btnPrintLastLabel.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnOptions.Location = New System.Drawing.Point(560, 8)
        Me.btnOptions.Size = New System.Drawing.Size(130, 60)
        Me.btnOptions.Image = My.Resources.Settings
        Me.btnOptions.Text = "Options"
        Me.btnOptions.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.picNALogo.Location = New System.Drawing.Point(900, 8)
        Me.picNALogo.Size = New System.Drawing.Size(116, 60)
        Me.picNALogo.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        '
        'Run state and line number
        '
        Me.lblStatus.Location = New System.Drawing.Point(8, 76)
        Me.lblStatus.Size = New System.Drawing.Size(704, 36)
        Me.lblStatus.Font = New System.Drawing.Font("Microsoft Sans Serif", 16.0!, System.Drawing.FontStyle.Bold)
        Me.lblStatus.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.lblConveyorNum.Location = New System.Drawing.Point(720, 76)
        Me.lblConveyorNum.Size = New System.Drawing.Size(60, 36)
        Me.lblConveyorNum.Text = "Line"
        Me.lblConveyorNum.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblConveyorNumValue.Location = New System.Drawing.Point(780, 76)
        Me.lblConveyorNumValue.Size = New System.Drawing.Size(100, 36)
        Me.lblConveyorNumValue.Font = New System.Drawing.Font("Microsoft Sans Serif", 16.0!, System.Drawing.FontStyle.Bold)
        Me.lblConveyorNumValue.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Sensors and conveyor: image 0 off, 1 on, 2 conveyor stopped, 3 conveyor running
        '
        Me.ImageList1.ColorDepth = System.Windows.Forms.ColorDepth.Depth32Bit
        Me.ImageList1.ImageSize = New System.Drawing.Size(16, 16)
        Me.ImageList1.Images.Add(My.Resources.XButton)
        Me.ImageList1.Images.Add(My.Resources.That)
        Me.ImageList1.Images.Add(Holders.Images.StopRed)
        Me.ImageList1.Images.Add(Holders.Images.StartGreen)
        Me.TableLayoutPanel1.ColumnCount = 2
        Me.TableLayoutPanel1.RowCount = 2
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(720, 116)
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(296, 56)
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.Label1, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.lblProductEntry, 1, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.Label2, 0, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.lblProductExit, 1, 1)
        Me.Label1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label1.Text = "Entry sensor"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblProductEntry.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblProductEntry.ImageList = Me.ImageList1
        Me.lblProductEntry.ImageIndex = 0
        Me.lblProductEntry.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Label2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label2.Text = "Exit sensor"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblProductExit.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblProductExit.ImageList = Me.ImageList1
        Me.lblProductExit.ImageIndex = 0
        Me.lblProductExit.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblConveyorEnabled.Location = New System.Drawing.Point(720, 176)
        Me.lblConveyorEnabled.Size = New System.Drawing.Size(296, 24)
        Me.lblConveyorEnabled.Text = "      Conveyor"
        Me.lblConveyorEnabled.ImageList = Me.ImageList1
        Me.lblConveyorEnabled.ImageIndex = 2
        Me.lblConveyorEnabled.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblConveyorEnabled.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'SAP posts and replies
        '
        Me.lblSAPStatus.Location = New System.Drawing.Point(720, 204)
        Me.lblSAPStatus.Size = New System.Drawing.Size(296, 22)
        Me.lblSAPStatus.Text = "SAP AII"
        Me.lblSAPTx.Location = New System.Drawing.Point(720, 228)
        Me.lblSAPTx.Size = New System.Drawing.Size(144, 24)
        Me.lblSAPTx.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblSAPTx.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.lblSAPRx.Location = New System.Drawing.Point(872, 228)
        Me.lblSAPRx.Size = New System.Drawing.Size(144, 24)
        Me.lblSAPRx.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblSAPRx.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.txtSAPLastReply.Location = New System.Drawing.Point(720, 258)
        Me.txtSAPLastReply.Size = New System.Drawing.Size(296, 80)
        Me.txtSAPLastReply.Multiline = True
        Me.txtSAPLastReply.ReadOnly = True
        Me.txtReaderTest.Location = New System.Drawing.Point(720, 344)
        Me.txtReaderTest.Size = New System.Drawing.Size(200, 20)
        Me.txtReaderTest.Visible = False
        Me.btnStartStopReaderTest.Location = New System.Drawing.Point(926, 342)
        Me.btnStartStopReaderTest.Size = New System.Drawing.Size(90, 24)
        Me.btnStartStopReaderTest.Text = "Reader Test"
        Me.btnStartStopReaderTest.Visible = False
        '
        'Deliveries and their totals
        '
        Me.lvwOrders.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.colOrderDocNum, Me.colOrderExpQty, Me.colOrderActQty})
        Me.lvwOrders.FullRowSelect = True
        Me.lvwOrders.HideSelection = False
        Me.lvwOrders.MultiSelect = False
        Me.lvwOrders.View = System.Windows.Forms.View.Details
        Me.lvwOrders.Location = New System.Drawing.Point(8, 120)
        Me.lvwOrders.Size = New System.Drawing.Size(340, 300)
        Me.colOrderDocNum.Text = "Delivery"
        Me.colOrderDocNum.Width = 150
        Me.colOrderExpQty.Text = "Expected"
        Me.colOrderExpQty.Width = 90
        Me.colOrderActQty.Text = "Shipped"
        Me.colOrderActQty.Width = 90
        Me.lblOrderTotals.Location = New System.Drawing.Point(8, 426)
        Me.lblOrderTotals.Size = New System.Drawing.Size(150, 22)
        Me.lblOrderTotals.Text = "Totals"
        Me.lblTotalOrderExpQty.Location = New System.Drawing.Point(160, 426)
        Me.lblTotalOrderExpQty.Size = New System.Drawing.Size(90, 22)
        Me.lblTotalOrderCurrentQty.Location = New System.Drawing.Point(252, 426)
        Me.lblTotalOrderCurrentQty.Size = New System.Drawing.Size(90, 22)
        Me.Label3.Location = New System.Drawing.Point(8, 450)
        Me.Label3.Size = New System.Drawing.Size(150, 22)
        Me.Label3.Text = "Load in any order"
        Me.lblLoadOrderStatus.Location = New System.Drawing.Point(160, 450)
        Me.lblLoadOrderStatus.Size = New System.Drawing.Size(90, 22)
        '
        'Line items of the selected delivery and their totals
        '
        Me.lvwLineItems.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.colLineItemProductId, Me.colLineItemDescription, Me.colLineItemExpQty, Me.colLineItemActQty})
        Me.lvwLineItems.FullRowSelect = True
        Me.lvwLineItems.View = System.Windows.Forms.View.Details
        Me.lvwLineItems.Location = New System.Drawing.Point(356, 120)
        Me.lvwLineItems.Size = New System.Drawing.Size(356, 300)
        Me.colLineItemProductId.Text = "Product"
        Me.colLineItemProductId.Width = 80
        Me.colLineItemDescription.Text = "Description"
        Me.colLineItemDescription.Width = 150
        Me.colLineItemExpQty.Text = "Expected"
        Me.colLineItemExpQty.Width = 60
        Me.colLineItemActQty.Text = "Shipped"
        Me.colLineItemActQty.Width = 60
        Me.Label4.Location = New System.Drawing.Point(356, 426)
        Me.Label4.Size = New System.Drawing.Size(70, 22)
        Me.Label4.Text = "Delivery"
        Me.lblLineItemsDocNumValue.Location = New System.Drawing.Point(428, 426)
        Me.lblLineItemsDocNumValue.Size = New System.Drawing.Size(120, 22)
        Me.lblLineItemTotals.Location = New System.Drawing.Point(356, 450)
        Me.lblLineItemTotals.Size = New System.Drawing.Size(190, 22)
        Me.lblLineItemTotals.Text = "Totals"
        Me.lblTotalLineItemExpQty.Location = New System.Drawing.Point(548, 450)
        Me.lblTotalLineItemExpQty.Size = New System.Drawing.Size(80, 22)
        Me.lblTotalLineItemCurrentQty.Location = New System.Drawing.Point(630, 450)
        Me.lblTotalLineItemCurrentQty.Size = New System.Drawing.Size(80, 22)
        '
        'Where each package is
        '
        Me.dgvInProgressStatus.AllowUserToAddRows = False
        Me.dgvInProgressStatus.AllowUserToDeleteRows = False
        Me.dgvInProgressStatus.AutoGenerateColumns = False
        Me.dgvInProgressStatus.ReadOnly = True
        Me.dgvInProgressStatus.RowHeadersVisible = False
        Me.dgvInProgressStatus.Location = New System.Drawing.Point(8, 478)
        Me.dgvInProgressStatus.Size = New System.Drawing.Size(1008, 232)
        '
        'Label viewer for drop-ship label images
        '
        Me.pnlLabelViewer.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnlLabelViewer.Controls.Add(Me.picLabel)
        Me.pnlLabelViewer.Controls.Add(Me.lblLabelStatus)
        Me.pnlLabelViewer.Controls.Add(Me.btnPreviousLabel)
        Me.pnlLabelViewer.Controls.Add(Me.btnNextLabel)
        Me.pnlLabelViewer.Controls.Add(Me.btnCloseLabelViewer)
        Me.pnlLabelViewer.Location = New System.Drawing.Point(200, 100)
        Me.pnlLabelViewer.Size = New System.Drawing.Size(620, 560)
        Me.pnlLabelViewer.Visible = False
        Me.picLabel.Location = New System.Drawing.Point(10, 10)
        Me.picLabel.Size = New System.Drawing.Size(598, 480)
        Me.picLabel.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.lblLabelStatus.Location = New System.Drawing.Point(10, 504)
        Me.lblLabelStatus.Size = New System.Drawing.Size(300, 40)
        Me.btnPreviousLabel.Location = New System.Drawing.Point(320, 500)
        Me.btnPreviousLabel.Size = New System.Drawing.Size(90, 44)
        Me.btnPreviousLabel.Text = "Previous"
        Me.btnNextLabel.Location = New System.Drawing.Point(416, 500)
        Me.btnNextLabel.Size = New System.Drawing.Size(90, 44)
        Me.btnNextLabel.Text = "Next"
        Me.btnCloseLabelViewer.Location = New System.Drawing.Point(512, 500)
        Me.btnCloseLabelViewer.Size = New System.Drawing.Size(96, 44)
        Me.btnCloseLabelViewer.Text = "Close"
        Me.Button1.Location = New System.Drawing.Point(698, 8)
        Me.Button1.Size = New System.Drawing.Size(60, 60)
        Me.Button2.Location = New System.Drawing.Point(764, 8)
        Me.Button2.Size = New System.Drawing.Size(60, 60)
        Me.Button3.Location = New System.Drawing.Point(830, 8)
        Me.Button3.Size = New System.Drawing.Size(60, 60)
        '
        'Status bar: reader, printers, digital I/O, database, SAP, clock
        '
        Me.ssStatus.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsslRFIDStatus, Me.tsslPrinterStatus, Me.tsslDigitalIOStatus, Me.tsslDatabaseStatus, Me.tsslSAPStatus, Me.tsslDateTime})
        Me.tsslDateTime.Spring = True
        Me.tsslDateTime.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.tmrPeriodic.Interval = 1000
        '
        'frmMain
        '
        Me.ClientSize = New System.Drawing.Size(DesignWidth, DesignHeight)
        Me.Controls.Add(Me.pnlLabelViewer)
        Me.Controls.Add(Me.btnStartStop)
        Me.Controls.Add(Me.btnPauseResume)
        Me.Controls.Add(Me.btnSkipLineItem)
        Me.Controls.Add(Me.btnPrintLastLabel)
        Me.Controls.Add(Me.btnOptions)
        Me.Controls.Add(Me.Button1)
        Me.Controls.Add(Me.Button2)
        Me.Controls.Add(Me.Button3)
        Me.Controls.Add(Me.picNALogo)
        Me.Controls.Add(Me.lblStatus)
        Me.Controls.Add(Me.lblConveyorNum)
        Me.Controls.Add(Me.lblConveyorNumValue)
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.Controls.Add(Me.lblConveyorEnabled)
        Me.Controls.Add(Me.lblSAPStatus)
        Me.Controls.Add(Me.lblSAPTx)
        Me.Controls.Add(Me.lblSAPRx)
        Me.Controls.Add(Me.txtSAPLastReply)
        Me.Controls.Add(Me.txtReaderTest)
        Me.Controls.Add(Me.btnStartStopReaderTest)
        Me.Controls.Add(Me.lvwOrders)
        Me.Controls.Add(Me.lblOrderTotals)
        Me.Controls.Add(Me.lblTotalOrderExpQty)
        Me.Controls.Add(Me.lblTotalOrderCurrentQty)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.lblLoadOrderStatus)
        Me.Controls.Add(Me.lvwLineItems)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.lblLineItemsDocNumValue)
        Me.Controls.Add(Me.lblLineItemTotals)
        Me.Controls.Add(Me.lblTotalLineItemExpQty)
        Me.Controls.Add(Me.lblTotalLineItemCurrentQty)
        Me.Controls.Add(Me.dgvInProgressStatus)
        Me.Controls.Add(Me.ssStatus)
        Me.Name = "frmMain"
        Me.Text = "Outbound Verify"
        CType(Me.picNALogo, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.dgvInProgressStatus, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picLabel, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.pnlLabelViewer.ResumeLayout(False)
        Me.ssStatus.ResumeLayout(False)
        Me.ssStatus.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()
    End Sub

End Class
