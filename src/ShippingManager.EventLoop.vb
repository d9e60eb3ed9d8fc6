' A single background thread drains a queue of shipping events and passes each one through a state
' machine keyed on the current run state, holding _stateLock while it acts. Public members either
' queue events or read run state under the same lock, so callers on other threads never change
' state directly. ChangeState runs exit actions for the old state and then entry actions for the
' new one, and may queue follow-up events that the loop handles on a later pass. After every
' processed event a status change is raised, whether or not the event was acted on.
Imports System.Threading
Imports RenleTro.Utility
Imports Outbound_Verify.DataTypes
Imports Holders

Partial Public Class ShippingManager
#Region "Data"

#Region "Private Members"

  ' Event Processing Members
  Private Const ClassId As String = "ShippingManager"

#End Region

#End Region

#Region "Access Points"

  ''' <summary>This method is used to send the shutdown command to the queue.</summary>
  Public Sub [Stop]()
    ' This only moves a Running or Paused run to Stopped; it does not end the loop, which exits
    ' only when _resumeSignal is set while the queue is empty. The sleep gives the loop a short
    ' head start but does not wait for the transition.
    QueueEvent(ShipEventTypes.StopShipping)
    Thread.Sleep(500)
  End Sub

  Public Sub PrintLastLabel()
    ' The last tag read takes priority: it prints on the direct-ship printer; otherwise the last
    ' order reference prints on the primary printer, plus the auxiliary label when an auxiliary
    ' printer exists.
    If Not String.IsNullOrEmpty(_lastTagRead) Then
      _directShipPrinter.SendLabelFormat(_lastTagRead)
    ElseIf Not String.IsNullOrEmpty(_lastOrderRef) Then
      _primaryPrinter.SendLabelFormat(_lastOrderRef)
      If _auxiliaryPrinter IsNot Nothing Then
        _auxiliaryPrinter.SendLabelFormat(_auxiliaryLabel)
      End If
    End If
  End Sub

#End Region

#Region "Access Tokens"

  Public Function GetLocationSummary() As String
    SyncLock _stateLock
      ' Callers must handle Nothing when no run is loaded; the description is built inside the
      ' lock so the run cannot change mid-read.
      If _currentRun Is Nothing Then Return Nothing
      Return _currentRun.DescribeAllPackages()
    End SyncLock
  End Function
  Public Function GetInProgressStatus() As String
    SyncLock _stateLock
      If _currentRun Is Nothing Then Return Nothing
      Return _currentRun.DescribeSelectedPackages()
    End SyncLock
  End Function
  Public Function GetInProcessStatusList() As List(Of KeyValuePair(Of String, DataTypes.PackageDetail))
    SyncLock _stateLock
      If _currentRun Is Nothing Then Return Nothing
      Return _currentRun.BuildPackageEntries()
    End SyncLock
  End Function

  Public ReadOnly Property CanSkipLineItem() As Boolean
    Get
      SyncLock _stateLock
        ' Batch mode allows skipping even with no run loaded; otherwise skipping needs a loaded
        ' run that is still incomplete.
        If _isBatchMode Then Return True
        If _currentRun Is Nothing Then Return False
        Return _currentRun.IsIncomplete
      End SyncLock
    End Get
  End Property

  Public ReadOnly Property CanPrintLastLabel() As Boolean
    Get
      SyncLock _stateLock
        ' Concatenation treats Nothing as empty, so this is true when either value is set, e.g.
        ' tag Nothing and order "A1" gives "A1", which is True, matching the two branches of
        ' PrintLastLabel.
        Return Not String.IsNullOrEmpty(_lastTagRead & _lastOrderRef)
      End SyncLock
    End Get
  End Property

#End Region

#Region "Supporting Threading Method"

  ''' <summary>This method does the processing of the event queue.</summary>
  ''' <remarks>It owns the queue so no lock code is needed here.</remarks>
  Private Sub RunEventLoop()
    Try
      ' WaitAny wakes on either a new queued event or the resume signal; the returned index is
      ' ignored because the loop re-checks both conditions from the top.
      Dim EventList As WaitHandle() = New WaitHandle() {_eventQueue.WaitDequeue, _resumeSignal}
      LogEntry(ClassId, "Shipping Processing Thread started.")
      Dim Shutdown As Boolean = False
      Do Until Shutdown
        ' The inner handler keeps one failing pass from ending the thread; the outer one only
        ' catches failures outside the loop, after which the thread ends.
        Try
          ' Pending events are drained before the signal is checked, so everything already queued
          ' is processed before shutdown; WaitOne(0) polls without blocking.
          If HasPendingEvents() Then
            ProcessEvent(DequeueEvent())
          ElseIf _resumeSignal.WaitOne(0, False) Then
            LogEntry(ClassId, "Shutdown request received.")
            Shutdown = True
          Else
            'lock the thread until an event is received
            Dim SignaledIndex As Integer = WaitHandle.WaitAny(EventList)
          End If
        Catch ex As Exception
          AppStartup.WriteLogEntry("An unhandled exception occured in the processing thread." & ex.Message)
        End Try
      Loop
    Catch ex As Exception
      AppStartup.WriteLogEntry("An unhandled exception occured in the processing thread." & ex.Message)
    End Try
  End Sub

  Private Function HasPendingEvents() As Boolean
    Return Not _eventQueue.IsEmpty
  End Function

  Private Function DequeueEvent() As ShipEvent
    Return _eventQueue.Dequeue
  End Function

  Private Sub ProcessEvent(EventToProcess As ShipEvent)
    Try
      ' The state logged is the one before any transition this event causes.
      LogShipEvent(_runState, EventToProcess)
      SyncLock _stateLock
        ' Any event not listed under the current state is dropped after logging; while
        ' Initializing only StartShipping has an effect.
        Select Case _runState
          Case RunStates.Initializing
            Select Case EventToProcess.EventType
              Case ShipEventTypes.StartShipping
                ChangeState(RunStates.Running)
            End Select
          Case RunStates.Complete, RunStates.Stopped
            Select Case EventToProcess.EventType
              Case ShipEventTypes.StartShipping
                ChangeState(RunStates.Running)
              Case ShipEventTypes.ShutDown
                ' The run state is left unchanged here, and the half-second pause happens with the
                ' lock held.
                ResetDioOutputs()
                Thread.Sleep(500)
                ClearOutputs()
            End Select
          Case RunStates.Running
            Select Case EventToProcess.EventType
              Case ShipEventTypes.PauseShipping
                _pauseReason = Nothing
                ChangeState(RunStates.Paused)
              Case ShipEventTypes.StopShipping
                ChangeState(RunStates.Stopped)
              Case ShipEventTypes.TagRead
                HandlePackageChanged()
              Case ShipEventTypes.SerialScanned
                ProcessScan(TryCast(EventToProcess.Data, String))
              Case ShipEventTypes.ScanTimeout
                ResetScanState()
              Case ShipEventTypes.ContinueShipPackage
                ' A staged package has its items confirmed before the next pending package is
                ' staged.
                If _currentRun.StagedPackage IsNot Nothing Then
                  ConfirmPackageItems()
                End If
                StagePendingPackage()
              Case ShipEventTypes.WeightEnforcementPass
                ConfirmPackageItems()
              Case ShipEventTypes.SapReplyReceived
                ProcessReply(TryCast(EventToProcess.Data, SAPAIIControl.SAPReplyInfo))
              Case ShipEventTypes.PackageReady
                ProcessPackageScan()
              Case ShipEventTypes.ReleasePackage
                ReleaseCurrentPackage()
            End Select
          Case RunStates.Paused
            Select Case EventToProcess.EventType
              Case ShipEventTypes.SkipLineItem
                ProcessLineItems()
              Case ShipEventTypes.EnableAutoScan
                _autoScanActive = True
              Case ShipEventTypes.DisableAutoScan
                _autoScanActive = False
              Case ShipEventTypes.ResumeShipping
                ChangeState(RunStates.Running)
                ' Replies that arrive while paused are passed to EnqueueReply; on resume at most
                ' one buffered reply is processed here.
                If _sapReplies.Count > 0 Then ProcessReply(_sapReplies.Dequeue())
              Case ShipEventTypes.StopShipping
                ChangeState(RunStates.Stopped)
              Case ShipEventTypes.ContinueShipPackage
                If _currentRun.StagedPackage IsNot Nothing Then
                  ConfirmPackageItems()
                End If
                StagePendingPackage()
              Case ShipEventTypes.WeightEnforcementPass
                ConfirmPackageItems()
              Case ShipEventTypes.SapReplyReceived
                EnqueueReply(TryCast(EventToProcess.Data, SAPAIIControl.SAPReplyInfo))
              Case ShipEventTypes.PackageReady
                ProcessPackageScan()
              Case ShipEventTypes.ReleasePackage
                ReleaseCurrentPackage()
            End Select
        End Select
      End SyncLock
      ' Raised outside the lock so handlers can call the locked getters.
      RaiseStatusChanged()
    Catch ex As Exception
      AppStartup.WriteLogEntry("Unhandled Exception Shipping in Event Sorter." & ex.Message)
    End Try
  End Sub

  ''' <summary>
  ''' Called from ProcessEvent with _stateLock already held. Leaving Paused turns auto scan off, and
  ''' leaving Running clears outputs.
  ''' </summary>
  Private Sub ChangeState(newState As RunStates)
    Try
      Select Case _runState
        Case RunStates.Paused
          _autoScanActive = False
          _scanner.AutoScanning = False
        Case RunStates.Running
          ClearOutputs()
      End Select
      _runState = newState

      Select Case _runState
        Case RunStates.Paused
          If _allowSkip Then
            If Not _autoScanActive Then
              QueueEvent(ShipEventTypes.EnableAutoScan)
            End If
          ElseIf _autoScanActive Then
            QueueEvent(ShipEventTypes.DisableAutoScan)
          End If
          ClearOutputs()
          _lastMessage = ""
          _scanner.AutoScanning = _allowSkip
        Case RunStates.Running
          ResetDioOutputs()
        Case RunStates.Complete
          ClearOutputs()
        Case RunStates.Stopped
          ClearOutputs()
      End Select
      RaiseEvent StateChange(Me, _runState)
    Catch ex As Exception
      AppStartup.WriteLogEntry("Unhandled Exception Shipping in Change State." & ex.Message)
    End Try
  End Sub
#End Region

#Region "Event Sorting"

  ''' <summary>
  ''' Only enqueues; the event loop thread does all processing, so this can be called from any
  ''' thread, including from ChangeState inside the lock.
  ''' </summary>
  Private Sub QueueEvent(ByVal type As ShipEventTypes, Optional ByVal data As Object = Nothing)
    _eventQueue.Enqueue(New ShipEvent(type, data))
  End Sub

  Private Sub QueueEvent(ByVal evnt As ShipEvent)
    _eventQueue.Enqueue(evnt)
  End Sub

#End Region

#Region "Individual Event Transitions"

  Private Sub HandlePackageChanged()
    If _currentRun.LastMatched IsNot Nothing Then
      LogStatus("Package Change", "The previous package was reset.")
      ResetScanState()
    End If
    ' With no packages left, the scanner is not switched on and the status message explains why.
    If _currentRun.AllPackages.Count = 0 Then
      LogAlert("Package Change", "There are no packages left to process.")
      SetStatusMessage("No packages remain.")
      Return
    End If
    _scanner.AutoScanning = True
    ' In batch mode, or when the next package is RFID-enabled, the package stays in the list and
    ' auto scanning waits for reads. A non-RFID package is instead taken from the head, given an
    ' SGTIN-96, recorded as the last match, and placed on both the matched and pending queues
    ' before AdvancePackage moves on.
    If _isBatchMode Then
      _autoScanActive = True
    ElseIf _currentRun.AllPackages(0).IsRFIDEnabled Then
      _autoScanActive = True
    Else
      Dim NextPackage As DataTypes.PackageDetail = _currentRun.AllPackages(0)
      _currentRun.AllPackages.RemoveAt(0)
      NextPackage.AutoCreateSGTIN96()
      _currentRun.LastMatched = NextPackage
      LogPackageDetail("Package Change", NextPackage)
      _currentRun.MatchedQueue.Enqueue(NextPackage)
      _currentRun.PendingQueue.Enqueue(NextPackage)
      AdvancePackage()
    End If
  End Sub

#End Region

End Class
