' Declares the callback signatures, run states and shipping event codes that ShippingManager and
' its parts share, and adds log helpers to the nested PackageTracker. BuildPackageEntries pairs
' each tracked package slot with a resource-text location label. The AppendPackageSection
' overloads write a labelled section into a StringBuilder and pass one package, or Nothing, to
' AppendPackageDetail, which formats its identifiers.
Imports System.Net.Sockets
Imports System.Collections.Generic
Imports System.Text
Imports RenleTro

Partial Public Class ShippingManager


    ''' <summary>
    ''' Each callback receives the sending manager, so one handler can serve several managers.
    ''' </summary>
    Public Delegate Sub PackageCompleteDelegate(ByVal ShippingMgr As ShippingManager, ByVal Pkg As DataTypes.PackageDetail)
    Public Delegate Sub StateChangeDelegate(ByVal ShippingMgr As ShippingManager, ByVal State As RunStates)
    Public Delegate Sub StatusChangeDelegate(ByVal ShippingMgr As ShippingManager)

    ''' <summary>
    ''' Members without an explicit value are numbered by position from zero, so Complete is 3 and
    ''' Stopped is 4; inserting a member shifts every later value, including the aliases that point
    ''' at them.
    ''' </summary>
    Public Enum RunStates
        Initializing
        Running
        Paused
        Complete
        Stopped
        ManualPause
        ' A new manager is Ready, which is handled as Stopped (a run can be started); a run whose
        ' packages are all scanned (shipment split) is Complete.
        Ready = Stopped
        SHIPMENT_SPLIT = Complete
        eNormalRunning = Running
    End Enum

    ''' <summary>
    ''' The simulation events continue the numbering after FinalizeLabel, so adding a member above
    ''' them changes their values too.
    ''' </summary>
    Public Enum ShipEventTypes
        InitComplete
        StartDelivery
        PauseDelivery
        SkipLineItem
        ResumeDelivery
        StopDelivery
        PackageEntry
        TagRead
        PackageEntryComplete
        LabelPrinted
        LabelApplied
        SAPReply
        PackageExit
        PackageExitComplete
        SerialScanned
        ScanTimeout
        WeightEnforcementPass
        PackageReady
        ReleasePackage
        ShutDown
        EnableAutoScan
        DisableAutoScan
        DoorClosed
        DoorOpened
        VestStationLightBarrierBlocked
        VestStationLightBarrierCleared
        DebugPackage
        DebugTagRead
        DebugTagSignal
        DebugStartLabel
        DebugSignalLabel
        FinalizeLabel
        ' The simulation's events (SimulationManager).
        NothingToDo
        ScanGTIN
        SendSCC
        SendSAPReply
        RemoveBox
        RemoveBoxLast
        ClearAlarmGTIN
        ClearAlarmBoxType
        ' The names the parts queue and handle; one event under two names is one value.
        Initialize = InitComplete
        Start = StartDelivery
        StartShipping = StartDelivery
        Pause = PauseDelivery
        PauseShipping = PauseDelivery
        [Resume] = ResumeDelivery
        ResumeShipping = ResumeDelivery
        StopShipping = StopDelivery
        SAPReplyRead = SAPReply
        SapReplyReceived = SAPReply
        ReceivePrinterReply = LabelPrinted
        ContinueShipPackage = LabelPrinted
        MCCom = SerialScanned
    End Enum


    Private NotInheritable Partial Class PackageTracker

        ''' <summary>
        ''' Returns five label/package pairs in a fixed order, from last matched to current; each
        ''' value is whatever the slot holds when the list is built.
        ''' </summary>
        Public Function BuildPackageEntries() As List(Of KeyValuePair(Of String, DataTypes.PackageDetail))
            Dim PackageAndEntry As New List(Of KeyValuePair(Of String, DataTypes.PackageDetail))
            Dim EntryData As New KeyValuePair(Of String, DataTypes.PackageDetail)

            EntryData = New KeyValuePair(Of String, DataTypes.PackageDetail)(My.Resources.Location_LastMatched, LastMatched)
            PackageAndEntry.Add(EntryData)

            EntryData = New KeyValuePair(Of String, DataTypes.PackageDetail)(My.Resources.Location_Pending, PendingPackage)
            PackageAndEntry.Add(EntryData)

            EntryData = New KeyValuePair(Of String, DataTypes.PackageDetail)(My.Resources.Location_GoodsIssue, GoodsIssuePackage)
            PackageAndEntry.Add(EntryData)

            EntryData = New KeyValuePair(Of String, DataTypes.PackageDetail)(My.Resources.Location_Staged, StagedPackage)
            PackageAndEntry.Add(EntryData)

            EntryData = New KeyValuePair(Of String, DataTypes.PackageDetail)(My.Resources.Location_Current, CurrentPackage)
            PackageAndEntry.Add(EntryData)
            Return PackageAndEntry
        End Function
        ''' <summary>
        ''' The text starts with the PkgID_Unavailable resource and then gets the product id. Each
        ''' encoded tag present is added through the SSCC_key_tag format. A Nothing package gets the
        ''' PkgID_None text instead.
        ''' </summary>
        Private Sub AppendPackageDetail(ByVal LogEntry As StringBuilder, ByVal TransactionData As DataTypes.PackageDetail)
            Dim pkgID As String = My.Resources.PkgID_Unavailable
            If TransactionData IsNot Nothing Then
                pkgID = String.Concat(pkgID, TransactionData.ProductId)
                If TransactionData.SSCC96Value IsNot Nothing Then
                    pkgID = String.Concat(pkgID, String.Format(My.Resources.SSCC_key_tag, TransactionData.SSCC96Value.GetEncodingString))
                End If
                If TransactionData.SGTIN96Value IsNot Nothing Then
                    pkgID = String.Concat(pkgID, String.Format(My.Resources.SSCC_key_tag, TransactionData.SGTIN96Value.GetEncodingString))
                End If
            Else
                pkgID = String.Concat(pkgID, My.Resources.PkgID_None)
            End If
            LogEntry.Append(pkgID)
        End Sub
        ''' <summary>
        ''' For a single slot, the text is the label followed by the Package_Detail resource and
        ''' then that package's details.
        ''' </summary>
        Private Sub AppendPackageSection(ByVal LogEntry As StringBuilder, ByVal TagType As String, ByVal TagData As DataTypes.PackageDetail)
            LogEntry.Append(String.Concat(TagType, My.Resources.Package_Detail))
            AppendPackageDetail(LogEntry, TagData)
        End Sub
        ''' <summary>
        ''' The item count is always written. A package's details follow only when the count exceeds
        ''' Log_Max_Item_Details; for example, with a setting of 3 and 5 items, the item at index 3
        ''' is written, while with exactly 3 items the None text is written. A Nothing list would
        ''' fail at Count.
        ''' </summary>
        Private Sub AppendPackageSection(ByVal LogEntry As StringBuilder, ByVal TagType As String, ByVal TagData As List(Of DataTypes.PackageDetail))
            Dim ReportDetail As String = String.Concat(TagType, My.Resources.Package_Detail, _
                                                       CStr(TagData.Count))
            LogEntry.Append(ReportDetail)
            If TagData.Count > My.Settings.Log_Max_Item_Details Then
                AppendPackageDetail(LogEntry, TagData(My.Settings.Log_Max_Item_Details))
            Else
                AppendPackageDetail(LogEntry, Nothing)
            End If
        End Sub
        ''' <summary>
        ''' Same as the list overload, except the detail shown is the queue's head, read with Peek
        ''' so the queue is left unchanged.
        ''' </summary>
        Private Sub AppendPackageSection(ByVal LogEntry As StringBuilder, ByVal TagType As String, ByVal TagData As Queue(Of DataTypes.PackageDetail))
            Dim ReportDetail As String = String.Concat(TagType, My.Resources.Package_Detail, _
                                                       CStr(TagData.Count))
            LogEntry.Append(ReportDetail)
            If TagData.Count > My.Settings.Log_Max_Item_Details Then
                AppendPackageDetail(LogEntry, TagData.Peek())
            Else
                AppendPackageDetail(LogEntry, Nothing)
            End If
        End Sub
    End Class
End Class
