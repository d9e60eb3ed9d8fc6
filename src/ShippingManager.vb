' Coordinates a shipping run as one shared instance that ties an RFID scanner, up to three label
' printers and a digital I/O controller to a list of orders. Public calls and device event
' handlers only enqueue ShipEvent items onto a bounded blocking queue, which RunEventLoop drains
' on a worker thread. Run state and the order and package fields are guarded by _stateLock.
' Initialize must run first because it creates the queue, the signal and the worker, and wires the
' device handlers. Start loads orders into a PackageTracker, and Shutdown unwires the handlers and
' releases the worker.
Imports RenleTro.Utility
Imports System.Threading
Imports System.Drawing
Imports Holders

Partial Public Class ShippingManager
#Region "Class Data"
    'Singleton Class
    Private Shared _instance As New ShippingManager

    ''' <summary>
    ''' Raised to report changes in run state, status text and finished packages to listeners.
    ''' </summary>
    Public Event StateChange As StateChangeDelegate
    Public Event StatusChange As StatusChangeDelegate
    Public Event PackageComplete As PackageCompleteDelegate

    ''' <summary>
    ''' Both folder paths end with a backslash, so a file name joined to them lands inside the
    ''' folder.
    ''' </summary>
    Private Const RunLogsPath As String = "C:\!RenleTro\R1712\Outbound Verify\Run Logs\"
    Private Const LastLabelPath As String = "C:\!RenleTro\R1712\Outbound Verify\Last Label\"
    ''' <summary>
    ''' Taken by the properties, by Initialize, Start and Shutdown, and around _runState, so readers
    ''' on other threads see consistent values.
    ''' </summary>
    Private _stateLock As New Object

    ''' <summary>
    ''' These default instances are replaced by the controls passed to Initialize.
    ''' </summary>
    Private _dioControl As New DIOControl
    Private _scanner As New XR400Control

    ''' <summary>
    ''' Which printers are set depends on the settings: primary only when not direct-ship-only,
    ''' auxiliary only when dual-headed as well, and direct-ship always.
    ''' </summary>
    Private _primaryPrinter As PrinterControl
    Private _auxiliaryPrinter As PrinterControl
    Private _directShipPrinter As PrinterControl

    ''' <summary>
    ''' Cleared to Nothing at each Start so a new run does not match against the previous run's
    ''' reads.
    ''' </summary>
    Private _lastTagRead As String = Nothing
    Private _lastOrderRef As String = Nothing
    Private _auxiliaryLabel As String = Nothing

    ''' <summary>
    ''' A fresh instance starts Ready, which IsReady accepts without checking any device.
    ''' </summary>
    Private _runState As RunStates = RunStates.Ready
    Private _isBatchMode As Boolean
    Private _orderDetails As List(Of DataTypes.OrderDetail)
    ''' <summary>
    ''' These two indexes are set only when a run loads orders in sequence, not in batch mode.
    ''' </summary>
    Private _currentOrderIndex As Integer
    Private _firstIncompleteLine As Integer

    ''' <summary>
    ''' Placeholder tracker so TotalPackageCount and UnprocessedPackages have an object to read
    ''' before the first Start replaces it.
    ''' </summary>
    Private _currentRun As New PackageTracker(False)
    Private _workerThread As Thread
    Private _eventQueue As BlockingQueue(Of ShipEvent)
    Private _resumeSignal As ManualResetEvent

    Private _autoScanActive As Boolean = False
    Private _lastMessage As String = ""
    Private _allowSkip As Boolean = False
    Private _autoAdvance As Boolean = False
    Private _pauseReason As String

    Private _sapReplies As Queue(Of SAPAIIControl.SAPReplyInfo)

    Private _currentPackage As DataTypes.PackageDetail = Nothing
#End Region

#Region "Properties"
    Public ReadOnly Property State() As RunStates
        Get
            SyncLock _stateLock
                Return _runState
            End SyncLock
        End Get
    End Property


    ''' <summary>
    ''' Paused counts as active, but ManualPause, Complete and Ready do not, and Start refuses to
    ''' begin while a run is active.
    ''' </summary>
    Public ReadOnly Property IsActive() As Boolean
        Get
            Select Case State
                Case RunStates.ManualPause, RunStates.Complete, RunStates.Ready
                    Return False
                Case Else
                    Return True
            End Select
        End Get
    End Property


    Public ReadOnly Property IsRunning() As Boolean
        Get
            Return State = ShippingManager.RunStates.Running
        End Get
    End Property


    Public ReadOnly Property IsComplete() As Boolean
        Get
            Return State = RunStates.Complete
        End Get
    End Property


    ''' <summary>
    ''' Any state other than Ready needs every required device connected. For example, in
    ''' direct-ship-only mode only the direct-ship printer, the scanner and the I/O controller are
    ''' checked.
    ''' </summary>
    Public ReadOnly Property IsReady() As Boolean
        Get
            SyncLock _stateLock
                If _runState = RunStates.Ready Then
                    Return True
                End If

                If Not Settings.UseDirectShipOnly Then
                    If Not _primaryPrinter.IsConnected Then
                        Return False
                    End If

                    If Settings.UseDualHeadedPrinter Then
                        If Not _auxiliaryPrinter.IsConnected Then
                            Return False
                        End If
                    End If
                ElseIf Not _directShipPrinter.IsConnected Then
                    Return False
                End If

                If Not _scanner.IsConnected Then
                    Return False
                End If

                If Not _dioControl.IsConnected Then
                    Return False
                End If

                Return True
            End SyncLock
        End Get
    End Property

    Public ReadOnly Property OrderList() As System.Collections.Generic.List(Of DataTypes.OrderDetail)
        Get
            Return _orderDetails
        End Get
    End Property

    Public ReadOnly Property OrderCount() As Integer
        Get
            If _orderDetails Is Nothing Then
                Return 0
            Else
                Return _orderDetails.Count()
            End If
        End Get
    End Property

    Public ReadOnly Property TotalPackageCount() As Integer
        Get
            Return _currentRun.ExpectedCount
        End Get
    End Property

    Public ReadOnly Property UnprocessedPackages() As List(Of DataTypes.PackageDetail)
        Get
            Return _currentRun.AllPackages
        End Get
    End Property

    Public ReadOnly Property AllowLoadInAnyOrder() As Boolean
        Get
            Return _isBatchMode
        End Get
    End Property

    ''' <summary>
    ''' Counts orders whose IsComplete is False, and gives 0 when no orders are loaded.
    ''' </summary>
    Public ReadOnly Property NumOrdersShort() As Integer
        Get
            If _orderDetails Is Nothing Then
                Return 0
            End If

            Dim Result As Integer = 0
            For Index As Integer = 0 To (_orderDetails.Count() - 1)
                If Not _orderDetails(Index).IsComplete Then Result += 1
            Next

            Return Result
        End Get
    End Property

    ''' <summary>
    ''' Returns a reason only in the Paused state, so ManualPause yields Nothing. The nested lock
    ''' taken inside State is allowed because SyncLock is reentrant on the same thread.
    ''' </summary>
    Public ReadOnly Property PauseMessage() As String
        Get
            SyncLock _stateLock
                If State = RunStates.Paused AndAlso _pauseReason IsNot Nothing Then
                    Return _pauseReason
                End If
            End SyncLock

            Return Nothing
        End Get
    End Property
#End Region

#Region "Class Methods"
    ''' <summary>
    ''' The private constructor leaves _instance, reached through GetInstance, as the only instance.
    ''' </summary>
    Private Sub New()
    End Sub

    Public Shared Function GetInstance() As ShippingManager
        Return _instance
    End Function

    ''' <summary>
    ''' The queue holds at most 2000 events. The Initialize event is queued last, after every device
    ''' field and handler has been assigned.
    ''' </summary>
    Public Sub Initialize(ByVal ReaderCtrl As XR400Control, ByVal TopPrinterCtrl As PrinterControl, ByVal BottomPrinterCtrl As PrinterControl, ByVal DirectShipPrinterCtrl As PrinterControl, ByVal DIOCtrl As DIOControl)
        SyncLock _stateLock
            ' The signal is set by Shutdown; until then the worker waits for events.
            _resumeSignal = New ManualResetEvent(False)
            _eventQueue = New BlockingQueue(Of ShipEvent)(2000)
            _sapReplies = New Queue(Of SAPAIIControl.SAPReplyInfo)()

            _eventQueue.Clear()

            _workerThread = New Thread(AddressOf RunEventLoop)
            _workerThread.Name = ""
            _workerThread.Start()

            _scanner = ReaderCtrl
            _scanner.TagLimit = XR400Control.TagLimitModes.Unlimited
            AddHandler _scanner.RFIDTagsRead, AddressOf ProcessRfidTags

            If Not Settings.UseDirectShipOnly Then
                _primaryPrinter = TopPrinterCtrl
                AddHandler _primaryPrinter.LabelPrinted, AddressOf NotifyPrinterStatus

                If Settings.UseDualHeadedPrinter Then
                    _auxiliaryPrinter = BottomPrinterCtrl
                    AddHandler _auxiliaryPrinter.LabelPrinted, AddressOf NotifyPrinterStatus
                End If
            End If

            _directShipPrinter = DirectShipPrinterCtrl
            AddHandler _directShipPrinter.LabelPrinted, AddressOf NotifyPrinterStatus

            _dioControl = DIOCtrl
            AddHandler _dioControl.InputsChanged, AddressOf OnInputsChanged

            QueueEvent(ShipEventTypes.Initialize, Nothing)
        End SyncLock
    End Sub

    ''' <summary>
    ''' Removes the same handlers Initialize added, under the same setting checks, so the settings
    ''' must match those used at Initialize. Setting the signal releases the worker.
    ''' </summary>
    Public Sub Shutdown()
        SyncLock _stateLock
            RemoveHandler _dioControl.InputsChanged, AddressOf OnInputsChanged

            If Not Settings.UseDirectShipOnly Then
                RemoveHandler _primaryPrinter.LabelPrinted, AddressOf NotifyPrinterStatus

                If Settings.UseDualHeadedPrinter Then
                    RemoveHandler _auxiliaryPrinter.LabelPrinted, AddressOf NotifyPrinterStatus
                End If
            End If

            RemoveHandler _directShipPrinter.LabelPrinted, AddressOf NotifyPrinterStatus
            RemoveHandler _scanner.RFIDTagsRead, AddressOf ProcessRfidTags

            _resumeSignal.Set()
        End SyncLock
    End Sub

    ''' <summary>
    ''' Returns False for an empty order list or while a run is active. Batch loading is requested
    ''' by the caller but turned off if any order has line items that are not RFID-enabled. For
    ''' example, with three orders where one has such an item, the run loads in sequence.
    ''' </summary>
    Public Function Start(ByVal OrderList As List(Of DataTypes.OrderDetail), ByVal AllowLoadInAnyOrder As Boolean) As Boolean
        If OrderList.Count() < 1 Then
            Return False
        End If

        If IsActive Then
            Return False
        End If

        _lastTagRead = Nothing
        _lastOrderRef = Nothing
        _auxiliaryLabel = Nothing

        If AllowLoadInAnyOrder Then
            For Each Order As DataTypes.OrderDetail In OrderList
                If Order.HasNonRFIDEnabledLineItems Then
                    AllowLoadInAnyOrder = False
                    Exit For
                End If
            Next
        End If

        SyncLock _stateLock
            _isBatchMode = AllowLoadInAnyOrder
            _orderDetails = OrderList
            _currentRun = New PackageTracker(_isBatchMode)

            For Each Order As DataTypes.OrderDetail In OrderList
                _currentRun.AddOrderPackages(Order)
                LogOrderDetail(Order)
            Next

            ' In sequence mode the run starts at the first incomplete line of the first order. If
            ' every line is complete, the index stays 0.
            If Not AllowLoadInAnyOrder Then
                _currentOrderIndex = 0
                _firstIncompleteLine = 0

                For LineIndex As Integer = 0 To OrderList(_currentOrderIndex).LineItems.Count() - 1
                    If Not OrderList(_currentOrderIndex).LineItems(LineIndex).IsComplete Then
                        _firstIncompleteLine = LineIndex
                        Exit For
                    End If
                Next
            End If

            ' Pending events from before this Start are discarded so they cannot act on the new
            ' run, and then the Start event is queued.
            _eventQueue.Clear()
            QueueEvent(ShipEventTypes.Start, Nothing)
        End SyncLock

        Return True
    End Function

    ''' <summary>
    ''' Pause, SkipLineItem and Resume only queue an event and sleep 100 ms to give the worker time
    ''' to act. They do not wait for it to finish.
    ''' </summary>
    Public Sub Pause()
        QueueEvent(ShipEventTypes.Pause, Nothing)
        Thread.Sleep(100)
    End Sub

    Public Sub SkipLineItem()
        QueueEvent(ShipEventTypes.SkipLineItem, Nothing)
        Thread.Sleep(100)
    End Sub

    Public Sub [Resume]()
        QueueEvent(ShipEventTypes.Resume, Nothing)
        Thread.Sleep(100)
    End Sub
#End Region

#Region "Debug Methods"
    ''' <summary>
    ''' These debug methods queue events that stand for hardware activity, so a run can be stepped
    ''' through without devices.
    ''' </summary>
    Public Sub DebugPackageEntry()
        QueueEvent(ShipEventTypes.DebugPackage, Nothing)
    End Sub

    Public Sub DebugTagRead()
        With (Me)
            .QueueEvent(ShipEventTypes.DebugTagSignal, "")
            QueueEvent(ShipEventTypes.DebugTagRead, Nothing)
        End With
    End Sub

    ''' <summary>
    ''' Queued in order: label start, label signal, then finalize. The worker takes them from the
    ''' queue in that order.
    ''' </summary>
    Public Sub DebugLabelApplied()
        QueueEvent(ShipEventTypes.DebugStartLabel, Nothing)
        QueueEvent(ShipEventTypes.DebugSignalLabel, Nothing)
        QueueEvent(ShipEventTypes.FinalizeLabel, Nothing)
    End Sub
#End Region
End Class
