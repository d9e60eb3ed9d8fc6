Option Strict On

Imports System.Text.RegularExpressions
Imports Outbound_Verify.SAPAIIControl

Partial Public Class ShippingManager

#Region "members"
    Private _statusChangeHandler As ShippingManager.StatusChangeDelegate
#End Region

#Region "functions"

#Region "private functions"
    Private Sub ProcessReply(ByVal si As SAPReplyInfo)

        'check params
        If si Is Nothing Then
            LogAlert(My.Resources.LogRes_SMReplyText, My.Resources.LogRes_WarnSAPReplyNothing)
            Exit Sub
        End If


        'look for a sent goods issue package that matches.
        Dim gipd As DataTypes.PackageDetail = _currentRun.GoodsIssuePackage

        If gipd Is Nothing Then
            LogAlert(My.Resources.LogRes_SMStateText, My.Resources.LogRes_WarnNotAwaitRegSAPSN)
            Exit Sub
        End If

        'see that this matches with the sap reply info
        ' A mismatched ID is logged and the reply dropped; the package keeps waiting for its own.
        If Not gipd.ObsId = si.Id Then
            LogAlert(My.Resources.LogRes_SMStateText, My.Resources.LogRes_WarnSAPReplyIDMismatchSN)
            Exit Sub
        End If

        ' The slot is cleared once the IDs match, so each reply uses up the waiting package once.
        ' A second reply finds the slot empty and stops at the earlier check.
        _currentRun.GoodsIssuePackage = Nothing

        'package found.
        gipd.SetSAPReplyMsgNum(si.MessageNum)

        'log
        LogPackageDetail(My.Resources.LogRes_SMStateText, gipd)


        'if sap exited happy
        If si.MessageNum = MsgNumberGoodsIssuedToCustomer Then
            ' The count guard keeps Dequeue from throwing on an empty queue.
            If _currentRun.MatchedQueue.Count > 0 Then
                _currentRun.MatchedQueue.Dequeue()
            End If

            _currentRun.GoodsIssuedQueue.Enqueue(gipd)

            'increment confirmation amount
            gipd.LineItem.IncrementSAPConfirmedQty()

        Else
            ' A rejected package goes to AllPackages, which ProcessLineItems later groups by line
            ' item.
            _currentRun.AllPackages.Add(gipd)

            LogPackageDetail(My.Resources.LogRes_SAPNackPkgText, gipd)

            LogAlert(My.Resources.LogRes_SMStateText, My.Resources.LogRes_WarnSAPNAckMsgNumAttempts, _
                     si.MessageNum, si.Message)

            'post a failed message to the logger.
            LogPackageReply(gipd, si)

        End If
    End Sub
    Private Sub EnqueueReply(ByVal si As SAPReplyInfo)

        ' A Nothing reply is dropped here without logging, unlike in ProcessReply.
        If si Is Nothing Then Exit Sub

        'add sap message to buffer
        _sapReplies.Enqueue(si)

    End Sub
    Private Sub LogPackageReply(ByVal d As DataTypes.PackageDetail, ByVal ri As SAPReplyInfo)

        'condense message
        Dim strMsg As String = Trim(ri.Message)
        'condense message further by removing unnecessary stuff.
        strMsg = Regex.Replace(strMsg, My.Resources.LogRes_RegExReplacePattern_RemovePathSpaces, "")

        ' s(5) has six elements, indexes 0 to 5.
        Dim s(5) As String
        s(0) = My.Resources.LogRes_SAPNack
        s(1) = CStr(ri.MessageNum)
        s(2) = My.Resources.LogRes_ArgForMessageParseSAP
        s(3) = strMsg
        s(4) = My.Resources.LogRes_ArgForMessageParseNAckPkgInfo
        s(5) = String.Format(My.Resources.LogRes_ArgForMessageParseNAckPkgInfoFormat, _
                             d.ProductId, d.ProductDesc, d.LineItemPkgNum, d.LineItem.ExpQty, _
                             d.DeliveryCartonNum)
        ' Concat adds no separators, so the resource strings must carry their own.
        Dim s1 As String = String.Concat(s)

        ' This only pauses when the run is Running; otherwise the message is dropped.
        SetStatusMessage(s1)

    End Sub


    Private Sub ProcessPackageScan()
        ' A completed package is released first, so the later checks only see the incomplete
        ' state.
        If Not _currentRun.CurrentPackage Is Nothing Then

            LogStatus(My.Resources.LogRes_SMPackageScanText, My.Resources.LogRes_WarnReplacePkgComp)

            ReleaseCurrentPackage()

        End If


        If _currentRun.ConfirmedQueue.Count = 0 AndAlso _currentRun.StagedPackage IsNot Nothing Then

            LogStatus(My.Resources.LogRes_SMPackageScanText, My.Resources.LogRes_WarnReplacePkgIncomp)

            ConfirmPackageItems()

        End If

        If _currentRun.ConfirmedQueue.Count = 0 Then
            LogStatus(My.Resources.LogRes_SMPackageScanText, My.Resources.LogRes_WarnNoPackageQueued)
            Exit Sub
        End If

        'get package info.
        Dim d As DataTypes.PackageDetail

        ' The dequeued package becomes CurrentPackage, so the next scan releases it first.
        d = _currentRun.ConfirmedQueue.Dequeue()
        _currentRun.CurrentPackage = d

        LogPackageDetail(My.Resources.LogRes_SMPackageScanText, d)

        If d.LineItemIsComplete Then
            Dim li As DataTypes.LineItemDetail = d.LineItem
            Dim s(5) As String
            s(0) = li.DocNum
            s(1) = li.LineNum.ToString()
            s(2) = li.ProductId
            s(3) = li.GTINValue.ToString()
            s(4) = li.CurrentQty.ToString()
            s(5) = li.ExpQty.ToString()

            LogInfo(My.Resources.LogRes_SMLineItemText, String.Join(My.Resources.LogRes_ArgSeparator, s))

            'do updates on line item
            HandleLineItem(d.LineItem)
        End If

    End Sub
    Private Sub ReleaseCurrentPackage()

        Dim d As DataTypes.PackageDetail = _currentRun.CurrentPackage
        If d Is Nothing Then
            LogStatus(My.Resources.LogRes_SMReleaseText, My.Resources.LogRes_WarnProcPkgCompFin)
            Exit Sub
        End If


        _currentRun.CurrentPackage = Nothing


        LogPackageDetail(My.Resources.LogRes_SMReleaseText, d)

    End Sub
    Private Sub ProcessLineItems()
        ' Line items are not grouped in batch mode or when the run is not incomplete.
        If _isBatchMode = True Then Exit Sub
        If _currentRun.IsIncomplete = False Then Exit Sub

        If _currentRun.AllPackages.Count = 0 Then
            Exit Sub
        End If

        Dim c As Integer
        Dim d As DataTypes.PackageDetail = _currentRun.AllPackages(0)

        'count the packages that belong to the same line item.
        c = 1
        ' This counts only the entries at the front that share the first entry's LineNum. For
        ' LineNums 3,3,5,3, c ends at 2. The trailing 3 forms its own group on a later call.
        Do While _currentRun.AllPackages.Count > c AndAlso _currentRun.AllPackages(c).LineNum = d.LineNum
            c += 1
        Loop

        _currentRun.AllPackages.RemoveRange(0, c)
        _currentRun.ScannedCount += c

        LogInfo(My.Resources.LogRes_SMLineItemsText, My.Resources.LogRes_InfoLineItemPkgsRemoved, _
                d.LineItem.DelItem.Id, c)

        HandleLineItem(d.LineItem)
    End Sub


    Private Function AdvancePackage() As Boolean
        If _currentRun.PendingPackage IsNot Nothing Then
            LogAlert(My.Resources.LogRes_SMAdvanceText, My.Resources.LogRes_WarnPrevPkgPending)
            Return False
        End If

        If _currentRun.PendingQueue.Count = 0 Then
            LogAlert(My.Resources.LogRes_SMAdvanceText, My.Resources.LogRes_WarnNoPkgsPending)
            Return False
        End If

        ' While a goods issue is still awaiting its reply, no new package is dequeued. Instead the
        ' current package is completed, or the call fails if there is none.
        If _currentRun.GoodsIssuePackage IsNot Nothing Then
            If _currentPackage IsNot Nothing Then
                SetStatusMessage(My.Resources.LogRes_StatusPkgComplete)
                ' This blocks the calling thread for half a second after the status is set.
                Threading.Thread.Sleep(500)
                CompletePackage(_currentPackage)
                _currentPackage = Nothing
                Return True
            End If

            LogAlert(My.Resources.LogRes_SMAdvanceText, My.Resources.LogRes_WarnNoCurrentPkg)
            SetStatusMessage(My.Resources.LogRes_StatusNoCurrentPkg)
            Return False
        End If

        ' GoodsIssuePackage is set before CompletePackage, so ProcessReply can match the reply to
        ' this package.
        Dim d As DataTypes.PackageDetail = _currentRun.PendingQueue.Dequeue()
        _currentPackage = d
        _currentRun.PendingPackage = d
        PrintShippingLabels(d)
        _currentRun.GoodsIssuePackage = d
        CompletePackage(d)

        LogPackageDetail(My.Resources.LogRes_SMAdvanceText, d)

        Return True
    End Function
    Private Sub SetStatusMessage(ByVal msg As String)
        If State = RunStates.Running Then
            _pauseReason = msg
            ChangeState(RunStates.Paused)
        End If
    End Sub
    Private Sub RaiseStatusChanged()
        RaiseEvent StatusChange(Me)
    End Sub
#End Region

#End Region

    ''' <summary>
    ''' Adds an order to the run's orders and brings its line items up to the quantities SAP has
    ''' already recorded for its delivery (the document items' actual quantities).
    ''' </summary>
    Public Shared Sub amendWithSAPData(ByVal AllOrders As List(Of DataTypes.OrderDetail), ByVal Order As DataTypes.OrderDetail)
        AllOrders.Add(Order)
        Dim deliveryItems As List(Of DataTypes.DeliveryItem) = Nothing
        Dim errText As String = Nothing
        If Not SAPDelivery.GetInstance().GetDocumentItems(Order.DelDoc.DocNum, deliveryItems, errText) Then Return
        If deliveryItems.Count <> Order.LineItems.Count Then Return
        For index As Integer = 0 To deliveryItems.Count - 1
            If Order.LineItems(index).CurrentQty <> deliveryItems(index).ActQty Then
                Order.LineItems(index).UpdateSAPUPdatedQty(deliveryItems(index).ActQty)
            End If
        Next
    End Sub

End Class
