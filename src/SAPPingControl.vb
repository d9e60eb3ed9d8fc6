' Runs one background thread that waits two minutes, calls a SOAP ping service and records whether
' the reply was "SUCCESS", then repeats. Callers get the shared instance from GetInstance. Start
' launches the loop, and Stop sets a flag that the loop checks only between pings. StatusChanged
' is raised whenever the success state flips. The endpoint URL is rebuilt from settings and a
' client number on every pass.
Option Strict Off
Option Explicit On
Imports System.Threading
Imports Holders

Public Class SAPPingControl

    ''' <summary>
    ''' Created with the type; because the constructor is private, this is the only instance.
    ''' </summary>
    Private Shared mSAPPingCtrl As New SAPPingControl

    Public Delegate Sub StatusChangedDelegate(ByVal NewStatus As Boolean)
    ''' <summary>
    ''' Raised only from the ping thread, so handlers run on that thread.
    ''' </summary>
    Public Event StatusChanged As StatusChangedDelegate

    Private mWSPing As AII_Ping.Z_AII_STATUS_PING_INService
    Private mLockObj As New Object
    Private mPingThread As Thread

    Private mIsRunning As Boolean = False
    Private mStopRequested As Boolean = False

    Private mCurrentStatus As Boolean = False

    Private Sub New()
        mWSPing = New AII_Ping.Z_AII_STATUS_PING_INService
    End Sub

    Public ReadOnly Property Status() As Boolean
        Get
            Return mCurrentStatus
        End Get
    End Property

    Public Shared Function GetInstance() As SAPPingControl
        Return mSAPPingCtrl
    End Function

    Public Sub Start()
        ' mIsRunning is checked and set under the lock, so concurrent calls start at most one
        ' thread.
        SyncLock mLockObj
            If mIsRunning Then
                Exit Sub
            End If

            mPingThread = New Thread(AddressOf mPingThread_Method)
            mPingThread.Name = "SAP Ping Thread"
            mPingThread.Start()

            mIsRunning = True
        End SyncLock
    End Sub

    Public Sub [Stop]()
        SyncLock mLockObj
            If Not mIsRunning Then
                Exit Sub
            End If
            ' This only requests a stop. The thread exits after its current sleep and ping finish,
            ' which can take about two minutes.
            mStopRequested = True
        End SyncLock
    End Sub

    Private Sub mPingThread_Method()
        Try
            While Not mStopRequested
                ' The wait comes before the ping, so the first ping happens two minutes after
                ' Start.
                Thread.Sleep(120000)
                Dim NewValue As String = Nothing
                Try
                    Dim clientId As Integer = GetSAPClientId()
                    mWSPing.Url = "http://" + SettingsModule.Settings.SAPAIIServer + ":" + SettingsModule.Settings.SAPAIIPort.ToString + "/XISOAPAdapter/MessageServlet?channel=:" + "INT_AII:S_INT_DATA_SAP_AII_FROM_AP:SAP_AII_PING_SEND:SAP_AII_PING_DATA_RECEIVE:RECEIVE;mshcn=SAPRQ2;qos=BE&praLoc=ServiceMappingEntry:1eb907b4-4a7b-3bb5-d1b0-07320cfdd1f6&TokenName=sapopu-token&prxTmt=120000&srvAck=true&willFrc=true&prxRqt=202&" + clientId.ToString
                    NewValue = mWSPing.StatusPingIn()
                Catch ex As Exception
                End Try

                Dim prevStatus As Boolean = mCurrentStatus
                ' Any exception leaves NewValue as Nothing, which counts as failure. For example,
                ' an unreachable server turns true into false and raises the event once.
                mCurrentStatus = If(NewValue IsNot Nothing AndAlso NewValue = "SUCCESS", True, False)
                If mCurrentStatus <> prevStatus Then
                    OnStatusChanged(mCurrentStatus)
                End If
            End While
            ' These flags are cleared only when the loop ends, so a Start issued while the loop is
            ' still winding down is ignored.
            mIsRunning = False
            mStopRequested = False
        Catch ex As Exception
            ' An exception from a StatusChanged handler lands here and ends the loop; both flags
            ' are cleared so Start works again.
            AppStartup.WriteLogEntry("Error occured while pinging SAP" & ex.Message)
            mIsRunning = False
            mStopRequested = False
        End Try
    End Sub
    Private Function GetSAPClientId() As Integer
        ' ToUpper makes the host comparison case-insensitive. Two hosts map to 110, two others to
        ' 100, and any other host to 0.
        If (SettingsModule.Settings.SAPAIIServer.ToUpper() = "SAPNWSTG.NEX.CORP.PVT" OrElse SettingsModule.Settings.SAPAIIServer.ToUpper() = "SAPTEST.NEX.CORP.PVT") Then
            Return 110
        ElseIf (SettingsModule.Settings.SAPAIIServer.ToUpper() = "SAPNWDEV.NEX.CORP.PVT" OrElse SettingsModule.Settings.SAPAIIServer.ToUpper() = "SAPDEV.NEX.CORP.PVT") Then
            Return 100
        Else
            Return 000
        End If
    End Function
    Private Sub OnStatusChanged(ByVal NewStatus As Boolean)
        RaiseEvent StatusChanged(NewStatus)
    End Sub


End Class
