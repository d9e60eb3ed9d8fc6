' Drives a serial label printer through a ZebraComm object and reports its state through events.
' Start launches a below-normal-priority background thread. Every 100 ms it polls the host status
' under LockObject, reads the print queue count from the reply, and tries to reopen the port
' whenever it is closed. Changes in connection state and a queue that has just drained are raised
' as StatusChanged and PrintQueueEmpty from that thread. Label data sent from other threads takes
' the same lock, so sends and polls never interleave on the port. Stop only sets a flag that the
' loop checks at the top of each cycle.
Option Explicit On
Option Strict On

Imports System.IO.Ports
Public Class PrinterControl
    'printer only supports 9600 set rate
    Const PrinterBaudRate As Integer = 9600

    ''' <summary>
    ''' Each event passes this instance as the sender so one handler can serve several printer
    ''' controls.
    ''' </summary>
    Public Delegate Sub LabelPrintedDelegate(ByVal sender As PrinterControl)
    Public Delegate Sub PrintQueueEmptyDelegate(ByVal sender As PrinterControl)
    Public Delegate Sub StatusChangedDelegate(ByVal sender As PrinterControl, ByVal IsConnected As Boolean)

    Public Event PrintQueueEmpty As PrintQueueEmptyDelegate
    Public Event LabelPrinted As LabelPrintedDelegate
    Public Event StatusChanged As StatusChangedDelegate

    ''' <summary>
    ''' Guards every use of CommPort by the polling thread and the public send and open methods;
    ''' SyncLock is re-entrant, so a method already holding it may call SendLabelFormat.
    ''' </summary>
    Private LockObject As New Object
    Private PrinterThread As Threading.Thread   'background thread to monitor serial port and connection to printer
    Private _IsRunning As Boolean = False       'true if running
    ''' <summary>
    ''' Read by the polling loop before each cycle and reset to False by the loop itself when it
    ''' exits, so Stop followed by Start can run the thread again.
    ''' </summary>
    Private StopFlag As Boolean = False         'true if ok to stop
    Private _IsConnected As Boolean = False     'true if connected to the printer
    Private Status As String = Nothing          'printer status: either error or not ready message
    ''' <summary>
    ''' Fifth comma-separated field of the last status reply, or 0 while disconnected or when the
    ''' reply could not be parsed.
    ''' </summary>
    Private _QueueCount As Integer = 0          'last print queue count
    Private CommPort As New ZebraComm           'class contain state machine to talk to printer

    Public Sub New()
        ' Forwards ZebraComm's job-complete notification as LabelPrinted, whichever thread
        ' ZebraComm raises it on.
        AddHandler CommPort.PQJobComplete, AddressOf _EventPQJobComplete
    End Sub

    ''' <summary>
    ''' gets if printer control is running or is not running
    ''' </summary>
    Public ReadOnly Property IsRunning() As Boolean
        Get
            Return _IsRunning
        End Get
    End Property

    ''' <summary>
    ''' return if the port is open
    ''' </summary>
    ''' <remarks>true if port is open, false if port is closed</remarks>
    Public ReadOnly Property IsPortOpen() As Boolean
        Get
            Return CommPort.IsOpen
        End Get
    End Property

    Public ReadOnly Property IsConnected() As Boolean
        Get
            Return _IsConnected
        End Get
    End Property

    ''' <summary>
    ''' gets the current name of the comm port or a blank string if the comm port is closed
    ''' </summary>
    Public ReadOnly Property PortName() As String
        Get
            Return CommPort.PortName
        End Get
    End Property

    ''' <summary>
    ''' opens the comm port of the printer
    ''' </summary>
    Public Function SetCommPort( _
                        ByVal PortName As String, _
                        ByVal BaudRate As Integer, _
                        ByVal Parity As System.IO.Ports.Parity, _
                        ByVal DataBits As Integer, _
                        ByVal StopBits As System.IO.Ports.StopBits, _
                        ByVal Handshake As System.IO.Ports.Handshake _
                            ) As Boolean
        SyncLock LockObject
            ' Opened under the lock so the polling thread cannot use the port while it is being
            ' reconfigured.
            CommPort.Open(PortName, BaudRate, Parity, DataBits, StopBits, Handshake)
            Return CommPort.IsOpen
        End SyncLock
    End Function

    Public Function SetCommPort( _
                        ByVal PortName As String, _
                        ByVal BaudRate As Integer _
                            ) As Boolean
        Return SetCommPort( _
                    PortName, _
                    BaudRate, _
                    PortSetting.Parity, _
                    PortSetting.DataBits, _
                    PortSetting.StopBits, _
                    PortSetting.FlowControl _
                        )
    End Function

    Public Function SetCommPort(ByVal PortName As String) As Boolean
        ' Uses the fixed 9600 rate that the printer requires, plus the shared PortSetting values
        ' for framing and flow control.
        Return SetCommPort( _
                    PortName, _
                    PrinterBaudRate, _
                    PortSetting.Parity, _
                    PortSetting.DataBits, _
                    PortSetting.StopBits, _
                    PortSetting.FlowControl _
                        )
    End Function


    ''' <summary>
    ''' Returns True only when both the host id and the host status requests return a non-Nothing
    ''' reply. If the id is read but the status request fails, HostId is set back to Nothing. If the
    ''' port is closed, neither ByRef argument is changed.
    ''' </summary>
    Private Function _CheckPrinterStatus(ByVal CommPort As ZebraComm, ByRef HostId As String, ByRef HostStatus As String) As Boolean
        Dim ReadyForPrinting As Boolean = False

        If CommPort.IsOpen Then
            HostId = CommPort.GetHostId()

            If HostId IsNot Nothing Then
                HostStatus = CommPort.GetHostStatus() 'get status on the printer
                If HostStatus IsNot Nothing Then

                    ReadyForPrinting = True
                Else
                    HostId = Nothing
                End If
            End If
        End If

        Return (ReadyForPrinting)
    End Function


    ''' <summary>
    ''' printing thread start
    ''' </summary>
    Public Sub Start()
        ' This check is made before the lock is taken. _IsRunning stays True after Stop until the
        ' loop actually exits, so calling Start in that window returns without starting a new
        ' thread.
        If _IsRunning Then Exit Sub 'return if the loop is already running
        SyncLock LockObject

            PrinterThread = New Threading.Thread(AddressOf _PrintingLoop)
            PrinterThread.Priority = Threading.ThreadPriority.BelowNormal
            PrinterThread.Start()

            _IsRunning = True
        End SyncLock
    End Sub

    ''' <summary>
    ''' printing thread stop
    ''' </summary>
    Public Sub [Stop]()
        If Not _IsRunning Then Exit Sub
        SyncLock LockObject
            ' The thread is not joined here. It finishes its current cycle, which can include the
            ' 100 ms sleep and a status request, and then clears _IsRunning.
            StopFlag = True
        End SyncLock
    End Sub

    Public Sub [SendLabelFormat](ByVal LabelFormat As String)
        SyncLock LockObject
            CommPort.SendData(LabelFormat)
        End SyncLock
    End Sub

    Public Sub [SendLabelFormat](ByVal LabelFormat() As Byte)
        SyncLock LockObject
            CommPort.SendData(LabelFormat)
        End SyncLock
    End Sub


    Public Function GetQueueCount() As Integer
        Return _QueueCount
    End Function

    Private Sub _PrintingLoop()
        ' The cancel is sent only once per thread run, on the first cycle where the port is found
        ' open, not on the first cycle overall.
        Dim FirstLoop As Boolean = True     'true if first loop, this is used to flush printer in case it was busy
        Dim LastQueueCount As Integer       'queue count from last interation

        Try

            While Not StopFlag
                System.Threading.Thread.Sleep(100) 'delay a little bit
                ' These snapshots are taken before the lock so that the changes made in this cycle
                ' can be compared against them after the lock is released.
                Dim LastStatus As Boolean = IsConnected 'get last status
                LastQueueCount = _QueueCount 'get last count from.
                SyncLock LockObject
                    If CommPort.IsOpen Then
                        If FirstLoop Then 'if is first loop then
                            Call _SendCancel() 'sends a cancel command in case a print is running
                            FirstLoop = False
                        End If

                        Status = CommPort.GetHostStatus
                        If Status IsNot Nothing Then
                            _IsConnected = True
                            Try
                                ' Example: a reply whose fields split as "a,b,c,d,3" gives a count
                                ' of 3. A reply with fewer than five fields, or a non-numeric
                                ' fifth field, throws and is handled as a disconnect with a count
                                ' of 0.
                                _QueueCount = CInt(Status.Split(","c)(4))
                            Catch ex As Exception
                                _IsConnected = False
                                _QueueCount = 0
                                Core.ErrorHandler.LogExceptionToErrorLog(ex)
                            End Try
                        Else
                            _IsConnected = False
                            _QueueCount = 0
                        End If
                    Else
                        _IsConnected = False
                        Status = Nothing
                        _QueueCount = 0
                        Try
                            ' Retried on every 100 ms cycle while the port is closed. Each failure
                            ' is logged, so a missing port produces a steady stream of log
                            ' entries.
                            CommPort.Open()
                        Catch ex As Exception
                            Core.ErrorHandler.LogExceptionToErrorLog(ex)
                        End Try
                    End If
                End SyncLock

                'check to see if connected status changed
                If _IsConnected <> LastStatus Then
                    ' Raised outside the lock and on the polling thread, so handlers must marshal
                    ' to the UI themselves.
                    Call _NotifyStatus(_IsConnected)
                End If

                'check queue count 
                If (_QueueCount = 0) And (LastQueueCount <> 0) Then
                    'printer queue is now empty
                    Call _NotifyQueueEmpty()
                End If
            End While

            _IsRunning = False
            StopFlag = False
        Catch ex As Exception
            ' Any unhandled error ends the thread; the flags are reset so that Start can be called
            ' again.
            _IsRunning = False
            StopFlag = False
            Core.ErrorHandler.LogExceptionToErrorLog(ex)
            Core.MessageHandler.ShowExclamation(Core.LanguageResources.PrinterThreadCrash, ex)
        End Try

    End Sub

    Public Function TestCommPort( _
                        ByVal PortName As String, _
                        ByVal BaudRate As Integer, _
                        ByVal Parity As Parity, _
                        ByVal DataBits As Integer, _
                        ByVal StopBits As StopBits, _
                        ByVal Handshake As Handshake, _
                        ByRef HostId As String, _
                        ByRef HostStatus As String _
                            ) As Boolean

        Dim Status As Boolean = False 'ok status


        If (CommPort IsNot Nothing) Then

            ' When the requested port is the one this control already has open, it is queried
            ' under the lock rather than opened a second time.
            If (PortName = CommPort.PortName) And (CommPort.IsOpen = True) Then

                SyncLock LockObject
                    Status = _CheckPrinterStatus(CommPort, HostId, HostStatus)
                End SyncLock

                Return (Status)
            End If
        End If

        ' Otherwise a temporary connection is opened with the given settings, queried, and closed,
        ' so the control's own port is not touched.
        Dim TestComm As New ZebraComm
        TestComm.Open(PortName, BaudRate, Parity, DataBits, StopBits, Handshake)

        Status = _CheckPrinterStatus(TestComm, HostId, HostStatus)

        TestComm.Close()

        Return (Status)
    End Function

    Public Function TestCommPort( _
                        ByVal PortName As String, _
                        ByVal BaudRate As Integer, _
                        ByRef HostId As String, _
                        ByRef HostStatus As String _
                            ) As Boolean
        Return TestCommPort( _
                            PortName, _
                            BaudRate, _
                            PortSetting.Parity, _
                            PortSetting.DataBits, _
                            PortSetting.StopBits, _
                            PortSetting.FlowControl, _
                            HostId, _
                            HostStatus _
                                )
    End Function

    Public Function TestCommPort( _
                        ByVal PortName As String, _
                        ByRef HostId As String, _
                        ByRef HostStatus As String _
                            ) As Boolean
        Return TestCommPort( _
                    PortName, _
                    PrinterBaudRate, _
                    PortSetting.Parity, _
                    PortSetting.DataBits, _
                    PortSetting.StopBits, _
                    PortSetting.FlowControl, _
                    HostId, _
                    HostStatus _
                        )
    End Function

    Private Sub _SendCancel()
        If Not CommPort.IsOpen Then Exit Sub
        ' Goes through SendLabelFormat, which takes LockObject again. This works because the
        ' polling loop already holds that lock, and SyncLock is re-entrant on the same thread.
        SendLabelFormat("~JA")
    End Sub

    Private Sub _EventPQJobComplete(ByVal sender As ZebraComm)
        'something was printed notify
        Call _NotifyLabelPrinted()
    End Sub

    Private Sub _NotifyQueueEmpty()
        RaiseEvent PrintQueueEmpty(Me)
    End Sub

    Private Sub _NotifyStatus(ByVal IsConnected As Boolean)
        RaiseEvent StatusChanged(Me, IsConnected)
    End Sub

    Private Sub _NotifyLabelPrinted()
        RaiseEvent LabelPrinted(Me)
    End Sub

End Class
