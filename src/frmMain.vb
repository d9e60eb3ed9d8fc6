Imports System.IO
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    'Required by the Windows Form Designer
    Private _components As System.ComponentModel.IContainer

    Friend WithEvents btnStartStop As System.Windows.Forms.Button
    Friend WithEvents btnOptions As System.Windows.Forms.Button
    Friend WithEvents lblStatus As System.Windows.Forms.Label
    Friend WithEvents picNALogo As System.Windows.Forms.PictureBox
    Friend WithEvents lblConveyorNumValue As System.Windows.Forms.Label
    Friend WithEvents lblSAPTx As System.Windows.Forms.Label
    Friend WithEvents lblSAPRx As System.Windows.Forms.Label
    Friend WithEvents txtSAPLastReply As System.Windows.Forms.TextBox
    Friend WithEvents lblSAPStatus As System.Windows.Forms.Label
    Friend WithEvents lblConveyorNum As System.Windows.Forms.Label
    Friend WithEvents ImageList1 As System.Windows.Forms.ImageList
    Friend WithEvents lblProductEntry As System.Windows.Forms.Label
    Friend WithEvents lblProductExit As System.Windows.Forms.Label
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents lblConveyorEnabled As System.Windows.Forms.Label
    Friend WithEvents txtReaderTest As System.Windows.Forms.TextBox
    Friend WithEvents btnStartStopReaderTest As System.Windows.Forms.Button
    Friend WithEvents tmrPeriodic As System.Windows.Forms.Timer
    Friend WithEvents ssStatus As System.Windows.Forms.StatusStrip
    Friend WithEvents tsslRFIDStatus As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents tsslPrinterStatus As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents tsslDigitalIOStatus As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents tsslDatabaseStatus As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents tsslSAPStatus As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents tsslDateTime As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents btnPauseResume As System.Windows.Forms.Button
    Friend WithEvents btnSkipLineItem As System.Windows.Forms.Button
    Friend WithEvents lvwOrders As ListViewEx
    Friend WithEvents colOrderDocNum As System.Windows.Forms.ColumnHeader
    Friend WithEvents colOrderExpQty As System.Windows.Forms.ColumnHeader
    Friend WithEvents colOrderActQty As System.Windows.Forms.ColumnHeader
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
    Friend WithEvents dgvInProgressStatus As System.Windows.Forms.DataGridView
    Friend WithEvents pnlLabelViewer As System.Windows.Forms.Panel
    Friend WithEvents btnCloseLabelViewer As System.Windows.Forms.Button
    Friend WithEvents btnNextLabel As System.Windows.Forms.Button
    Friend WithEvents btnPreviousLabel As System.Windows.Forms.Button
    Friend WithEvents lblLabelStatus As System.Windows.Forms.Label
    Friend WithEvents picLabel As System.Windows.Forms.PictureBox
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
    Private _currentBatchIndex As Integer = Holders.EmbeddedDataReader.ReadInt32(6880)
    Private _currentImageIndex As Integer = Holders.EmbeddedDataReader.ReadInt32(6884)
    ''' <summary>
    ''' Both flags are stored as Int32, and any nonzero value reads as True.
    ''' </summary>
    Private _canGoBack As Boolean = Holders.EmbeddedDataReader.ReadInt32(6888) <> 0
    Private _canGoForward As Boolean = Holders.EmbeddedDataReader.ReadInt32(6892) <> 0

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

End Class
