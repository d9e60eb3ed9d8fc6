' Turns raw tag strings from the scanner into SGTIN96 values and moves the matching package
' through a pending, staged and confirmed pipeline held on _currentRun. ProcessScan parses each
' read with ParseEpc and drops repeats and tags already assigned. It then matches the tag against
' the run, queues the matched package and calls AdvancePackage. StagePendingPackage moves the
' single pending package into the single staged slot. ConfirmPackageItems then empties that slot,
' queues the package as confirmed and reconciles line-item quantities with the delivery document.
' ResetScanState clears the last match so that the next read can be matched.
Option Explicit On
Option Strict On
Imports RenleTro.RFID.EPCglobal
Imports Holders

Partial Public Class ShippingManager

#Region " Private Vars "

#End Region

    'Creates and returns an SGTIN96 object based on the specified tag string.
    'The error parameter is set to a user-friendly error message when the tag cannot be validated.
    Private Function ParseEpc(ByVal tag As String, ByRef errText As String) As SGTIN96

        ' Every path that returns Nothing also sets errText, so a caller can test the result for
        ' Nothing and then log errText.
        If tag Is Nothing Then
            errText = EmbeddedStringReader.ReadString(61091)
            Return Nothing
        End If

        'Validate tag is SGTIN96 ...
        If tag.Length <> EmbeddedDataReader.ReadInt32(18132) Then
            errText = String.Format(EmbeddedStringReader.ReadString(61142), tag)
            Return Nothing
        End If

        ' After the length check, a segment at a fixed position in the tag must equal a stored
        ' marker before the SGTIN96 constructor is tried.
        If tag.Substring(EmbeddedDataReader.ReadInt32(18136), EmbeddedDataReader.ReadInt32(18140)) <> EmbeddedStringReader.ReadString(61199) Then
            errText = String.Format(EmbeddedStringReader.ReadString(61204), tag)
            Return Nothing
        End If

        ' Starting from Nothing means a constructor exception falls through to the final Return
        ' and yields Nothing, with the error text set in the Catch.
        Dim sgtin96 As SGTIN96 = Nothing
        Try
            sgtin96 = New SGTIN96(tag)
        Catch ex As Exception
            LogException(ex)
            errText = String.Format(EmbeddedStringReader.ReadString(61261), tag)
        End Try

        Return sgtin96

    End Function 'ParseEpc

    'Processes the specified tag read by the scanner.
    Private Sub ProcessScan(ByVal tag As String)

        ' _lastMessage is updated before parsing, so a repeated raw string is dropped even when it
        ' failed to parse; it is reported only once until a different string arrives.
        If _lastMessage = tag Then Return
        _lastMessage = tag

        'Perform initialization ...
        Dim errText As String = Nothing
        Dim packageDetail As DataTypes.PackageDetail
        Dim sgtin96 As SGTIN96 = ParseEpc(tag, errText)

        ' errText is always set here, because ParseEpc sets it on every Nothing path.
        If sgtin96 Is Nothing Then
            LogStatus("ProcessTagEvent", errText)
            Return
        End If

        'CHECK SCAN
        packageDetail = _currentRun.LastMatched
        ' Re-reading the tag that was just matched is ignored without logging.
        If packageDetail IsNot Nothing AndAlso sgtin96.Equals(packageDetail.SGTIN96Value) Then Return

        ' A tag that is already tied to a package in the run is ignored, so one label is never
        ' assigned twice.
        packageDetail = _currentRun.FindPackageByTag(sgtin96)
        If packageDetail IsNot Nothing Then Return

        Dim routeMessage As String
        Dim auditMessage As String

        ' While auto-scan is inactive, the read is reported to the log and the status line but is
        ' never matched.
        If Not _autoScanActive Then
            LogAlert("ProcessTagEvent", EmbeddedStringReader.ReadString(61332), sgtin96.GetEncodingString())
            SetStatusMessage(String.Format(EmbeddedStringReader.ReadString(61395), sgtin96.GetUPCString(), sgtin96.GetEncodingString()))
            Return
        End If

        packageDetail = _currentRun.LastMatched
        ' The branch above has already returned for a repeat of LastMatched, so reaching here with
        ' a tagged LastMatched means a different tag arrived before the previous match was
        ' cleared; the read is reported as a mismatch and dropped. A LastMatched without a tag
        ' falls through to matching.
        If packageDetail IsNot Nothing AndAlso packageDetail.SGTIN96Value IsNot Nothing Then

            'Mismatching item & pkg number
            LogAlert("ProcessTagEvent", EmbeddedStringReader.ReadString(61567), packageDetail.SGTIN96Value.GetEncodingString(), sgtin96.GetEncodingString())
            SetStatusMessage(String.Format(EmbeddedStringReader.ReadString(61666), packageDetail.SGTIN96Value.GetUPCString(), packageDetail.SGTIN96Value.GetEncodingString(), sgtin96.GetUPCString(), sgtin96.GetEncodingString()))
            Return

        End If

        ' When the tag does not fit the run, non-batch mode names the package found at a stored
        ' index of AllPackages as the expected one, while batch mode reports only the scanned tag.
        If Not _currentRun.MatchScannedTag(sgtin96) Then

            If Not _isBatchMode Then
                packageDetail = _currentRun.AllPackages(EmbeddedDataReader.ReadInt32(18204))
                routeMessage = String.Format(EmbeddedStringReader.ReadString(61922), packageDetail.GTINValue, sgtin96.GetUPCString(), sgtin96.GetEncodingString())
                auditMessage = String.Format(EmbeddedStringReader.ReadString(62037), packageDetail.GTINValue.ToString().Substring(EmbeddedDataReader.ReadInt32(18216), EmbeddedDataReader.ReadInt32(18220)), packageDetail.ProductId, packageDetail.LineItemPkgNum, packageDetail.LineItem.ExpQty, sgtin96.GetUPCString(), sgtin96.GetEncodingString())
            Else
                routeMessage = String.Format(EmbeddedStringReader.ReadString(62305), sgtin96.GetUPCString(), sgtin96.GetEncodingString())
                auditMessage = String.Format(EmbeddedStringReader.ReadString(62378), sgtin96.GetUPCString(), sgtin96.GetEncodingString())
            End If

            LogAlert("ProcessTagEvent", routeMessage)
            SetStatusMessage(auditMessage)
            Return

        End If

        ' LastMatched is read only after MatchScannedTag has returned True, and that package is
        ' what gets queued as pending before AdvancePackage runs.
        _autoScanActive = EmbeddedDataReader.ReadInt32(18248) <> 0
        packageDetail = _currentRun.LastMatched
        _scanner.AutoScanning = EmbeddedDataReader.ReadInt32(18252) <> 0
        _currentRun.PendingQueue.Enqueue(packageDetail)
        LogPackageDetail("ProcessTagEvent", packageDetail)
        AdvancePackage()

    End Sub 'ProcessScan

    Private Sub ResetScanState()

        ' The scanner's auto-scanning is set even when there is no match to clear.
        _scanner.AutoScanning = EmbeddedDataReader.ReadInt32(18256) <> 0
        Dim packageDetail As DataTypes.PackageDetail = _currentRun.LastMatched

        ' With nothing matched, only the expected package or the batch text is reported, and the
        ' state is left as it was.
        If packageDetail Is Nothing Then
            Dim statusText As String
            If Not _isBatchMode Then
                packageDetail = _currentRun.AllPackages(EmbeddedDataReader.ReadInt32(18260))
                ' The GTIN slice is appended to the format text itself, and String.Format then
                ' fills in the product, package number, expected quantity and carton number.
                Dim messageFormat As String = EmbeddedStringReader.ReadString(62499) & packageDetail.GTINValue.ToString().Substring(EmbeddedDataReader.ReadInt32(18264), EmbeddedDataReader.ReadInt32(18268))
                statusText = String.Format(messageFormat, packageDetail.ProductId, packageDetail.LineItemPkgNum, packageDetail.LineItem.ExpQty, packageDetail.DeliveryCartonNum)
            Else
                statusText = EmbeddedStringReader.ReadString(62657)
            End If
            LogAlert(EmbeddedStringReader.ReadString(62694), EmbeddedStringReader.ReadString(62723))
            SetStatusMessage(statusText)
            Return
        End If

        ' Clearing LastMatched lets the mismatch branch of ProcessScan stop rejecting new tags.
        _currentRun.LastMatched = Nothing
        LogPackageDetail(EmbeddedStringReader.ReadString(62694), packageDetail)

    End Sub 'ResetScanState

    Private Sub StagePendingPackage()

        ' The staged slot holds one package; if it is occupied, the pending package waits, so a
        ' staged package is never overwritten.
        If _currentRun.PendingPackage Is Nothing Then
            LogStatus(EmbeddedStringReader.ReadString(23432), EmbeddedStringReader.ReadString(62772))
            Return
        End If

        If _currentRun.StagedPackage IsNot Nothing Then
            LogStatus(EmbeddedStringReader.ReadString(23432), EmbeddedStringReader.ReadString(62835))
            Return
        End If

        Dim packageDetail As DataTypes.PackageDetail = _currentRun.PendingPackage
        _currentRun.StagedPackage = packageDetail
        _currentRun.PendingPackage = Nothing
        LogPackageDetail(EmbeddedStringReader.ReadString(23432), packageDetail)
        AdvancePackage()

    End Sub 'StagePendingPackage

    Private Sub ConfirmPackageItems()

        If _currentRun.StagedPackage Is Nothing Then
            LogStatus(EmbeddedStringReader.ReadString(62888), EmbeddedStringReader.ReadString(62915))
            Return
        End If

        Dim deliveryItems As List(Of DataTypes.DeliveryItem)
        Dim errText As String
        Dim success As Boolean
        Dim packageDetail As DataTypes.PackageDetail = _currentRun.StagedPackage
        ' The slot is emptied, the labeled quantity is counted and the package is queued as
        ' confirmed before the delivery lookup, so confirmation stands even if the lookup fails.
        _currentRun.StagedPackage = Nothing
        packageDetail.LineItem.IncrementLabeledQty()
        _currentRun.ConfirmedQueue.Enqueue(packageDetail)

        deliveryItems = Nothing
        errText = Nothing
        success = SAPDelivery.GetInstance().GetDocumentItems(packageDetail.DelDoc.DocNum, deliveryItems, errText)

        If success Then
            ' Reconciliation runs only when the counts are equal, and items are paired by
            ' position: delivery item 2 updates line item 2. A line is updated and logged only
            ' when its quantities differ.
            If deliveryItems IsNot Nothing AndAlso deliveryItems.Count = packageDetail.Order.LineItems.Count Then
                For index As Integer = 0 To deliveryItems.Count - 1
                    Dim lineItem As DataTypes.LineItemDetail = packageDetail.Order.LineItems(index)
                    Dim deliveryItem As DataTypes.DeliveryItem = deliveryItems(index)
                    If lineItem.CurrentQty <> deliveryItem.ActQty Then
                        lineItem.UpdateSAPUPdatedQty(deliveryItem.ActQty)
                        Dim fields As String() = New String() {lineItem.DocNum, lineItem.LineNum.ToString(), lineItem.ProductId, lineItem.GTINValue.ToString(), lineItem.CurrentQty.ToString(), lineItem.ExpQty.ToString()}
                        LogInfo(EmbeddedStringReader.ReadString(62984), String.Join(EmbeddedStringReader.ReadString(7142), fields))
                    End If
                Next
            Else
                LogStatus(EmbeddedStringReader.ReadString(62984), EmbeddedStringReader.ReadString(63013))
            End If
        Else
            ' A failed lookup that returns no message still gets a fallback text for the log.
            If errText Is Nothing Then
                errText = EmbeddedStringReader.ReadString(63116)
            End If
            LogStatus(EmbeddedStringReader.ReadString(62984), EmbeddedStringReader.ReadString(63155), errText)
        End If

        ' The package is logged and OnPackageProcessed is raised whether or not reconciliation
        ' succeeded.
        LogPackageDetail(EmbeddedStringReader.ReadString(62888), packageDetail)
        OnPackageProcessed(packageDetail)

    End Sub 'ConfirmPackageItems

End Class 'ShippingManager
