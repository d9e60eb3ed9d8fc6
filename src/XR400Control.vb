' Wraps an RFID reader in a worker thread that makes every device call: public members queue
' ThreadTask requests or set wait handles, and tsk_run connects, takes one queued task per pass
' and hands it to a tsk_ method that reports results and failures through events. A failed device
' call clears mIsConnected, so the next pass reconnects through tsk_initialize. Stop and
' StopWithWait signal the loop to leave, and every exit disconnects and raises Stopped.
' RestartReader does not use the device link; it works through the reader's web interface via
' getWebRequest.
Imports RenleTro
Imports RenleTro.Protocol.Reader.XR400Protocol

Public Class XR400Control

    Private Const MaxInstructionDelta As Integer = 250
    Public Const DefaultPort As Integer = 3000

    Private mIP As String = ""
    Private mPort As Integer = DefaultPort
    Private mName As String = ""
    Private mAntennaConfiguration As RfidReader.AntennaConfiguration
    ''' <summary>
    ''' WithEvents lets mXR400_InputLevelChange receive the reader's input events; the object exists
    ''' from construction, but only tsk_initialize connects it.
    ''' </summary>
    Private WithEvents mXR400 As RfidReader = New RfidReader
    ''' <summary>
    ''' The task the worker last dequeued; it is dispatched again on every pass until another task
    ''' is dequeued, and CurrentTask reports it.
    ''' </summary>
    Private mCurrentTask As ThreadTask = New ThreadTask
    Private mIsRunning As Boolean = False
    Private mIsConnected As Boolean = False
    Private mAutoScanning As Boolean = False
    ''' <summary>
    ''' Checked at the top of each pass; tsk_run clears it on exit so a later Start begins with a
    ''' running loop.
    ''' </summary>
    Private mStopping As Boolean = False
    Private mThread As Threading.Thread
    ''' <summary>
    ''' Stop signal: the worker polls it with a zero timeout at the end of each pass and in the Idle
    ''' case, so a stop is seen within one pass; Start resets it.
    ''' </summary>
    Private mEnablingThread As Threading.ManualResetEvent
    ''' <summary>
    ''' Set only while AutoScanning is True; on passes with no pending input-notify request it makes
    ''' the worker read the field.
    ''' </summary>
    Private mPauseThread As Threading.ManualResetEvent
    ''' <summary>
    ''' Set by the InputsToMonitor setter; the worker's 250 ms wait on it also paces the loop while
    ''' connected.
    ''' </summary>
    Private mTaskFlag As Threading.ManualResetEvent
    ''' <summary>
    ''' Shared between callers and the worker; StartTask and the worker lock it around Enqueue and
    ''' Dequeue.
    ''' </summary>
    Private mTaskQueue As Queue(Of ThreadTask)
    ''' <summary>
    ''' A single reused instance queued as the fallback after other tasks; its Task field is
    ''' rewritten to ReadFullField or Idle before each enqueue.
    ''' </summary>
    Private mDefaultTask As ThreadTask = New ThreadTask(ReaderTask.Idle)

    ''' <summary>
    ''' Bit mask passed unchanged as the first argument of setInputNotification.
    ''' </summary>
    Private mInputsToMonitor As Byte = 0

    'Delegates
    Public Delegate Sub RFIDTagsReadDelegate(ByVal sender As XR400Control, ByVal TagList As List(Of RFIDTag))
    Public Delegate Sub StatusChangeDelegate(ByVal sender As XR400Control, ByVal Status As ReaderTask)
    Public Delegate Sub ReaderStatusChangeDelegate(ByVal sender As XR400Control, ByVal AntStatus() As Boolean, ByVal AntComb() As Boolean)
    Public Delegate Sub InputLevelChangeDelegate(ByVal sender As XR400Control, ByVal InputLevel As Byte)
    Public Delegate Sub GetIOLevelDelegate(ByVal sender As XR400Control, ByVal InputLevel As Byte, ByVal OutputLevel As Byte)

    'Events
    Public Event RFIDTagsRead As RFIDTagsReadDelegate
    Public Event StatusChange As StatusChangeDelegate
    Public Event ReaderStatusChange As ReaderStatusChangeDelegate
    Public Event InputLevelChange As InputLevelChangeDelegate
    Public Event GetIOLevel As GetIOLevelDelegate

    ''' <summary>
    ''' Aliases share values, so ReadFullField also matches TagRead in the dispatch below; Stopped
    ''' and Errored appear in this class only as StatusChange values, never as dispatched tasks.
    ''' </summary>
    Public Enum ReaderTask As Byte
        Idle = 0
        Initializing = 1
        SetParameters = 2
        ReadFullField = 3
        SetInputNotify = 4
        SetOutput = 5
        GetReaderStatus = 6
        GetIO = 7
        AutoScanning = 8
        Stopped = 254
        Errored = 255
        TagRead = ReadFullField
        TagWrite = 9
        SystemFunctions = Initializing
        Shutdown = Stopped
    End Enum

    ' The reader model and its read trigger and filter, as the program creates the control.
    Public Enum TagType
        XR400
    End Enum
    Public Enum ReadTriggerControl
        Off
    End Enum
    Public Enum FilterControl
        Off
    End Enum
    Public Enum TagLimitModes
        Unlimited
    End Enum

    ''' <summary>How many tags one field read may report; Unlimited is the only mode.</summary>
    Public Property TagLimit As TagLimitModes = TagLimitModes.Unlimited


    ''' <summary>
    ''' Request record for the worker; AntConfig is read for SetParameters, and OutputSelectionMask
    ''' and OutputLevel are read for SetOutput.
    ''' </summary>
    Public Class ThreadTask
        Public AntConfig As RfidReader.AntennaConfiguration
        Public InputstoMonitor As Byte
        Public OutputSelectionMask As Byte
        Public OutputLevel As Byte
        Public TimeOut As Integer = 0
        Public Task As ReaderTask
        Sub New()
            Me.Task = ReaderTask.Idle
        End Sub
        Sub New(ByVal Task As ReaderTask)
            Me.Task = Task
        End Sub
    End Class

    ''' <summary>
    ''' The setter does not queue a task; it sets mTaskFlag, which stays set until the worker
    ''' reprograms input notification and resets it, so a value set before Start is applied once
    ''' connected.
    ''' </summary>
    Property InputsToMonitor() As Byte
        Set(ByVal value As Byte)
            mInputsToMonitor = value
            mTaskFlag.Set()
        End Set
        Get
            Return mInputsToMonitor
        End Get
    End Property

    Property IPAddress() As String
        Set(ByVal value As String)
            mIP = value
        End Set
        Get
            Return mIP
        End Get
    End Property
    Property Port() As Integer
        Set(ByVal value As Integer)
            mPort = value
        End Set
        Get
            Return mPort
        End Get
    End Property
    Property Name() As String
        Set(ByVal value As String)
            mName = value
        End Set
        Get
            Return mName
        End Get
    End Property
    Property AntConfiguration() As RfidReader.AntennaConfiguration
        Set(ByVal value As RfidReader.AntennaConfiguration)
            mAntennaConfiguration = value
        End Set
        Get
            Return mAntennaConfiguration
        End Get
    End Property
    Property UserName() As String = ""
    Property Password() As String = ""

    ReadOnly Property IsRunning() As Boolean
        Get
            Return mIsRunning
        End Get
    End Property
    ReadOnly Property IsConnected() As Boolean
        Get
            Return mIsConnected
        End Get
    End Property
    ReadOnly Property CurrentTask() As ReaderTask
        Get
            Return mCurrentTask.Task
        End Get
    End Property

    ''' <summary>
    ''' The setter also drives mPauseThread, so True makes the worker read on each pass and queue
    ''' ReadFullField as the default task.
    ''' </summary>
    Property AutoScanning() As Boolean
        Get
            Return mAutoScanning
        End Get
        Set(ByVal value As Boolean)
            mAutoScanning = value
            If mAutoScanning Then
                mPauseThread.Set()
            Else
                mPauseThread.Reset()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Each constructor chains to the parameterless New first so the queue and wait handles exist
    ''' before fields are assigned.
    ''' </summary>
    Sub New(ByVal IPAddress As String, ByVal Port As Integer, ByVal Name As String)
        Me.new()
        mIP = IPAddress
        mPort = Port
        mName = Name
    End Sub
    ''' <summary>
    ''' The model's name becomes Name, so TagType.XR400 gives "XR400".
    ''' </summary>
    Sub New(ByVal IPAddress As String, ByVal Port As Integer, ByVal Model As TagType, ByVal Trigger As ReadTriggerControl, ByVal Filter As FilterControl)
        Me.New(IPAddress, Port, Model.ToString())
    End Sub
    Sub New(ByVal IPAddress As String, ByVal Port As Integer, _
            ByVal UserName As String, ByVal Password As String, _
            ByVal Name As String)
        Me.new()
        mIP = IPAddress
        mPort = Port
        Me.UserName = UserName
        Me.Password = Password
        mName = Name
    End Sub
    ''' <summary>
    ''' All three events start unsignaled, so stop, auto-scan and input-notify are all off until
    ''' set.
    ''' </summary>
    Sub New()
        mTaskQueue = New Queue(Of ThreadTask)
        mTaskFlag = New Threading.ManualResetEvent(False)
        mEnablingThread = New Threading.ManualResetEvent(False)
        mPauseThread = New Threading.ManualResetEvent(False)
    End Sub

    ''' <summary>
    ''' Does nothing while running; the start task is queued before the thread starts, but the
    ''' worker only takes it once tsk_initialize has connected.
    ''' </summary>
    Sub Start(ByVal StartTask As ThreadTask)
        If mIsRunning Then Exit Sub
        If mTaskQueue Is Nothing Then mTaskQueue = New Queue(Of ThreadTask)
        mTaskQueue.Enqueue(StartTask)
        ' Clears a stop signal left over from an earlier run; without this, the new loop would
        ' leave at the end of its first pass.
        mEnablingThread.Reset()
        mThread = New Threading.Thread(AddressOf Me.tsk_run)
        mThread.Name = "Verify - " & mName
        mThread.Start()
        mIsRunning = True
    End Sub
    ''' <summary>
    ''' Initializing has no case in the dispatch, so after one pass it is replaced by the default
    ''' Idle, or by ReadFullField while auto-scanning.
    ''' </summary>
    Sub Start()
        Me.Start(New ThreadTask(ReaderTask.Initializing))
    End Sub
    ''' <summary>
    ''' Returns at once; IsRunning stays True until the worker finishes its current pass and runs
    ''' its cleanup.
    ''' </summary>
    Sub [Stop]()
        If Not mIsRunning Then Exit Sub
        mStopping = True
        mEnablingThread.Set()
    End Sub
    ''' <summary>
    ''' Join blocks the caller until tsk_run has finished, including its own Disconnect, so the
    ''' Disconnect here comes after the worker's.
    ''' </summary>
    Sub StopWithWait()
        If Not mIsRunning Then Exit Sub
        mStopping = True
        mEnablingThread.Set()
        mThread.Join()
        mXR400.Disconnect()
    End Sub

    ''' <summary>
    ''' Tasks run in FIFO order, one per loop pass, and only while connected; if mTaskQueue is
    ''' Nothing the request is silently dropped.
    ''' </summary>
    Sub StartTask(ByVal Task As ThreadTask)
        If mTaskQueue Is Nothing Then Exit Sub
        SyncLock mTaskQueue
            mTaskQueue.Enqueue(Task)
        End SyncLock
    End Sub
    ''' <summary>
    ''' Queued rather than sent directly so the device call happens on the worker thread between
    ''' other tasks.
    ''' </summary>
    Public Sub SetOutput(ByVal OutputMask As Byte, ByVal OutputLevel As Byte)
        Dim T As New ThreadTask(ReaderTask.SetOutput)
        T.OutputSelectionMask = OutputMask
        T.OutputLevel = OutputLevel
        StartTask(T)
    End Sub

    Private Sub tsk_run()

        Try
            Do Until mStopping

                ' A failed or incomplete connect leaves mIsConnected False, so tsk_initialize runs
                ' again on the next pass with no delay.
                If Not mIsConnected Then
                    'Attach to reader
                    mCurrentTask.Task = ReaderTask.Initializing
                    tsk_initialize()
                Else
                    ' Waits up to 250 ms for an input-notify request; if none arrives and
                    ' auto-scan is on, it reads here, and the ReadFullField case reads again, so
                    ' an auto-scanning pass does two reads.
                    If mTaskFlag.WaitOne(250, False) Then
                        tsk_setinputnotify()
                        mTaskFlag.Reset()
                    ElseIf mPauseThread.WaitOne(0, False) Then
                        tsk_read()
                    End If
                    ' Count is read outside the lock; only this thread dequeues, so a nonzero
                    ' count cannot drop to zero before the Dequeue below.
                    If mTaskQueue.Count > 0 Then
                        SyncLock mTaskQueue
                            mCurrentTask = mTaskQueue.Dequeue
                        End SyncLock
                        ' Raised for every dequeued task, including each default task queued
                        ' below.
                        RaiseEvent StatusChange(Me, mCurrentTask.Task)
                    End If
                    ' Initializing and AutoScanning do nothing here; Idle is where a stop is
                    ' noticed between tasks.
                    Select Case mCurrentTask.Task
                        Case ReaderTask.ReadFullField
                            tsk_read()
                        Case ReaderTask.SetParameters
                            tsk_setparameters(mCurrentTask)
                        Case ReaderTask.SetInputNotify
                            tsk_setinputnotify()
                        Case ReaderTask.SetOutput
                            tsk_setoutput(mCurrentTask)
                        Case ReaderTask.GetReaderStatus
                            tsk_getreaderstatus()
                        Case ReaderTask.GetIO
                            tsk_getIO()
                        Case ReaderTask.Idle
                            If mEnablingThread.WaitOne(0, False) Then Exit Do
                        Case ReaderTask.AutoScanning

                    End Select
                    ' Queues the default task behind anything already waiting, unless the current
                    ' task is already that default. For example, with auto-scan off and SetOutput
                    ' queued, pass 1 writes the outputs and queues Idle, and pass 2 runs Idle and
                    ' queues nothing.
                    If mAutoScanning Then
                        If mCurrentTask.Task <> ReaderTask.ReadFullField Then
                            mDefaultTask.Task = ReaderTask.ReadFullField
                            SyncLock mTaskQueue
                                mTaskQueue.Enqueue(mDefaultTask)
                            End SyncLock
                        End If
                    Else
                        If mCurrentTask.Task <> ReaderTask.Idle Then
                            mDefaultTask.Task = ReaderTask.Idle
                            SyncLock mTaskQueue
                                mTaskQueue.Enqueue(mDefaultTask)
                            End SyncLock
                        End If
                    End If
                End If

                'Check for stop
                If mEnablingThread.WaitOne(0, False) Then Exit Do
            Loop
            'Shutting Down
            mXR400.setOutput(CByte(0), CByte(0))
        Catch ex As Exception
            ' Any exception from a device call ends the loop here, so the output reset is skipped;
            ' subscribers see Errored and then Stopped.
            RaiseEvent StatusChange(Me, ReaderTask.Errored)
        End Try

        ' Runs on both the normal and the exception path; clearing mIsRunning and mStopping lets
        ' Start create a fresh thread.
        mIsConnected = False
        mIsRunning = False
        mStopping = False
        mXR400.Disconnect()
        RaiseEvent StatusChange(Me, ReaderTask.Stopped)
    End Sub
    ''' <summary>
    ''' An exception from Connect or the antenna calls is not caught here and ends tsk_run through
    ''' its catch.
    ''' </summary>
    Private Sub tsk_initialize()
        Dim lRB As Boolean = True
        ' Both arrays hold four entries, indices 0 to 3 for antennas 1 to 4.
        Dim ant(3) As Boolean
        Dim comb(3) As Boolean
        mXR400.Connect(mIP, mPort)
        lRB = mXR400.GetAntennaStatus(ant, comb)
        If lRB Then
            'If we have all four antennas ok, set the configuration on all of them
            If Array.TrueForAll(Of Boolean)(ant, AddressOf B2BE) Then
                lRB = mXR400.SetParameterBlock(mAntennaConfiguration)
                mXR400.ActiveAntenna = Antenna.Antenna1
            Else
                'One or more antennas bad...  Set them
                lRB = mXR400.SetParameterBlock(Antenna1bit, CType(99, Byte), CType(0, Byte), CByte(12), RfidReader.TagType.TyPe2Rfid, CByte(2))
                ' The active antenna ends as the highest-numbered good one; for example, ant =
                ' {True, False, True, False} configures antennas 1 and 3 and leaves antenna 3
                ' active.
                If ant(0) Then
                    'Set 1 if good
                    If lRB Then
                        lRB = mXR400.SetParameterBlock(Antenna1bit, mAntennaConfiguration)
                        mXR400.ActiveAntenna = Antenna.Antenna1
                    End If
                End If
                If ant(1) Then
                    'Set 2 if good
                    If lRB Then
                        lRB = mXR400.SetParameterBlock(Antenna2bit, mAntennaConfiguration)
                        mXR400.ActiveAntenna = Antenna.Antenna2
                    End If
                End If
                If ant(2) Then
                    'Set 3 if good
                    If lRB Then
                        lRB = mXR400.SetParameterBlock(Antenna3bit, mAntennaConfiguration)
                        mXR400.ActiveAntenna = Antenna.Antenna3
                    End If
                End If
                If ant(3) Then
                    'Set 4 if good
                    If lRB Then
                        lRB = mXR400.SetParameterBlock(Antenna4bit, mAntennaConfiguration)
                        mXR400.ActiveAntenna = Antenna.Antenna4
                    End If
                End If
            End If
        End If
        ' Connection counts as made only if the outputs can also be zeroed after the status event.
        If lRB Then
            RaiseEvent ReaderStatusChange(Me, ant, comb)
            If mXR400.setOutput(CByte(0), CByte(0)) Then mIsConnected = True
        Else
            If mXR400.LastStatusCode >= RfidReader.StatusCodes.Initialization Then
            End If
        End If

    End Sub
    ''' <summary>
    ''' The list starts empty and RFIDTagsRead is raised after every attempt, even a failed one,
    ''' with whatever the list holds.
    ''' </summary>
    Private Sub tsk_read()
        Dim tl As List(Of RFIDTag) = New List(Of RFIDTag)
        Try
            If mXR400.ReadFullField(tl) Then
            ElseIf mXR400.LastStatusCode <> RfidReader.StatusCodes.NoTag Then
                RaiseEvent StatusChange(Me, ReaderTask.Errored)
                mIsConnected = False
            End If
        Catch ex As Exception
            RaiseEvent StatusChange(Me, ReaderTask.Errored)
            mIsConnected = False
        End Try
        RaiseEvent RFIDTagsRead(Me, tl)
    End Sub

    ''' <summary>
    ''' This and the other tsk_ helpers share one rule: a False result raises Errored and clears
    ''' mIsConnected so the next pass reconnects.
    ''' </summary>
    Private Sub tsk_setparameters(ByVal Task As ThreadTask)
        If Not mXR400.SetParameterBlock(Task.AntConfig) Then
            RaiseEvent StatusChange(Me, ReaderTask.Errored)
            mIsConnected = False
        End If
    End Sub

    ''' <summary>
    ''' The current mInputsToMonitor mask is sent, so a value changed several times before the
    ''' worker wakes is applied once.
    ''' </summary>
    Private Sub tsk_setinputnotify()
        If Not mXR400.setInputNotification(mInputsToMonitor, 0) Then
            RaiseEvent StatusChange(Me, ReaderTask.Errored)
            mIsConnected = False
        End If
    End Sub

    Private Sub tsk_setoutput(ByVal Task As ThreadTask)
        If Not mXR400.setOutput(Task.OutputSelectionMask, Task.OutputLevel) Then
            RaiseEvent StatusChange(Me, ReaderTask.Errored)
            mIsConnected = False
        End If
    End Sub

    ''' <summary>
    ''' Raises ReaderStatusChange with the four antenna status and combination flags filled in by
    ''' the reader.
    ''' </summary>
    Private Sub tsk_getreaderstatus()
        'Reader status returns two boolean arrays so that we can read the configured status
        'and the connected status simultaneously.  These should match for initialized readers.
        Dim ant(3) As Boolean
        Dim comb(3) As Boolean
        If mXR400.GetAntennaStatus(ant, comb) Then
            RaiseEvent ReaderStatusChange(Me, ant, comb)
        Else
            RaiseEvent StatusChange(Me, ReaderTask.Errored)
            mIsConnected = False
        End If
    End Sub

    Private Sub tsk_getIO()
        Dim inputs As Byte
        Dim outputs As Byte
        ' getIO fills both bytes through its arguments before the event passes them on.
        If mXR400.getIO(inputs, outputs) Then
            RaiseEvent GetIOLevel(Me, inputs, outputs)
        Else
            RaiseEvent StatusChange(Me, ReaderTask.Errored)
            mIsConnected = False
        End If
    End Sub

    ''' <summary>
    ''' With Conditional("DEBUG"), calls to these helpers and the evaluation of their arguments are
    ''' removed from builds without DEBUG defined.
    ''' </summary>
    <System.Diagnostics.Conditional("DEBUG")> _
    Private Sub tsk_DEBUG(ByVal msg As String, ByVal ParamArray param() As Object)
        Outbound_Verify.ErrorLog.AddMessage("XR400 task """ & mName & """: " & msg, param)
    End Sub

    <System.Diagnostics.Conditional("DEBUG")> _
    Private Sub tsk_TRACE(ByVal msg As String, ByVal ParamArray param() As Object)
        Outbound_Verify.ErrorLog.AddMessage("XR400 thrd """ & mName & """: " & msg, param)
    End Sub

    <System.Diagnostics.Conditional("DEBUG")> _
    Private Sub tsk_exception(ByVal cEx As System.Exception)
        Outbound_Verify.ErrorLog.AddMessage("XR400 """ & mName & """ exception details will be added to error log")
        Outbound_Verify.ErrorLog.AddMessage("  Message: {0}", cEx.Message)
        Outbound_Verify.ErrorLog.AddMessage("  StackTrace: {0}", cEx.StackTrace)
    End Sub

    ''' <summary>
    ''' Identity predicate for Array.TrueForAll over the antenna flags.
    ''' </summary>
    Private Shared Function B2BE(ByVal val As Boolean) As Boolean
        Return val
    End Function

    ''' <summary>
    ''' POSTs with a 5 second timeout and the stored credentials. On success it returns the response
    ''' body. For a WebException that carries a response, it throws XR400Exception with the error
    ''' body. For one without a response, it returns Nothing. Other exceptions propagate, and
    ''' Finally aborts the request in every case.
    ''' </summary>
    Private Function getWebRequest(ByVal Url As String) As String
        Dim lWReq As System.Net.HttpWebRequest = CType(Net.HttpWebRequest.Create(Url), Net.HttpWebRequest)
        Dim response As Net.HttpWebResponse
        Dim rawResp As String
        rawResp = Nothing
        lWReq.Method = "POST"
        lWReq.Timeout = 5000
        lWReq.Credentials = New Net.NetworkCredential(UserName, Password)
        Try
            response = CType(lWReq.GetResponse(), Net.HttpWebResponse)
            Using reader As New IO.StreamReader(response.GetResponseStream())
                rawResp = reader.ReadToEnd()
            End Using
            Return rawResp
        Catch WebEx As System.Net.WebException
            If WebEx.Response IsNot Nothing Then
                Using reader As New IO.StreamReader(WebEx.Response.GetResponseStream())
                    rawResp = reader.ReadToEnd()
                End Using
                Throw New XR400Exception(rawResp)
            End If
        Finally
            lWReq.Abort()
        End Try
        Return rawResp
    End Function
    ''' <summary>
    ''' A non-Nothing reply to the restart request counts as accepted; the reader then has to answer
    ''' the address query with a non-empty body. Any exception, including XR400Exception or a Length
    ''' check on a Nothing reply, gives False.
    ''' </summary>
    Private Function restartServer() As Boolean
        Dim lSuccess As Boolean = False
        Dim lResponse As String = Nothing
        Try
            If getWebRequest(String.Format("http://{0}/server_restart.cgi", mIP, UserName, Password)) IsNot Nothing Then
                lResponse = getWebRequest(String.Format("http://{0}/pxyget.rp?Web/Parameters/Group/localIPaddress", mIP))
                If lResponse.Length > 0 Then
                    lSuccess = True
                End If
            End If
        Catch ex As Exception
            lSuccess = False
        End Try
        Return lSuccess
    End Function
    ''' <summary>
    ''' The host must answer a ping first; if it does not answer, or the ping throws, the method
    ''' returns False without making any web request.
    ''' </summary>
    Public Function RestartReader() As Boolean
        Dim lSuccess As Boolean = False
        'Try sending a restart request that immediately fails
        'because connection is lost.
        'then do request for ip
        'if it starts to respond, consider that a success
        Try
            If Not My.Computer.Network.Ping(mIP) Then Return False
        Catch ex As Exception
            Return False
        End Try
        lSuccess = restartServer()
        If lSuccess Then
            ' After a successful restart, a periodic 2500 ms timer is started whose callback
            ' writes a log message.
            Dim lRestartTimer As New System.Threading.Timer(New Threading.TimerCallback(AddressOf restart_timercallback))
            lRestartTimer.Change(2500, 2500)
        End If
        Return lSuccess
    End Function
    ''' <summary>
    ''' System.Threading.Timer callbacks run on a thread-pool thread, not on the worker thread.
    ''' </summary>
    Private Sub restart_timercallback(ByVal state As Object)
        Dim cTimer As Threading.Timer = CType(state, Threading.Timer)
        cTimer.Dispose()
        Outbound_Verify.ErrorLog.AddMessage("Reader restart timer elapsed")
    End Sub
    ''' <summary>
    ''' Relays the reader's input-level event with this control as the sender.
    ''' </summary>
    Private Sub mXR400_InputLevelChange(ByVal sender As RfidReader, ByVal InputLevel As Byte) Handles mXR400.InputLevelChange
        RaiseEvent InputLevelChange(Me, InputLevel)
    End Sub

End Class

''' <summary>
''' The reader's web interface answered a request with an error; the message is its reply.
''' </summary>
Public Class XR400Exception
    Inherits Exception

    ''' <summary>
    ''' getWebRequest passes the raw error body from the reader's reply as the message.
    ''' </summary>
    Public Sub New(ByVal Message As String)
        MyBase.New(Message)
    End Sub
End Class
