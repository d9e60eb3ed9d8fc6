' Sends shipping, packing-list and store-to-store labels to the direct-ship, primary and auxiliary
' printers, chosen by the order's flags, distribution channel, department and settings. The text
' of each label is kept in per-package fields and the combined text is archived to file.
' CompletePackage stamps and logs a finished package, then raises PackageComplete. HandleLineItem
' moves the order and line cursors after each item; once the run is fully scanned, it releases the
' open package and switches the run to the shipment-split state. ResetDioOutputs turns every
' digital output off.
Imports Holders

Partial Public Class ShippingManager

    Private _packageComplete As PackageCompleteDelegate

#Region " Package Complete "

    ''' <summary>
    ''' Branches first on pack.Order.UseConnectShip, then on the WALMART channel, then on
    ''' UseDirectShipOnly and the department. A store-to-store label replaces whatever text the
    ''' branches built. If no branch sets label, the archive call receives Nothing.
    ''' </summary>
    Private Sub PrintShippingLabels(ByVal pack As DataTypes.PackageDetail)

        ' Sent to the auxiliary printer in place of the packing list when the dual-headed setting
        ' is off.
        Dim blankLabel As String = ""
        ' Clearing these first means a field is Nothing for this package unless a branch below
        ' sets it, instead of holding the previous package's text.
        Me._lastTagRead = Nothing
        Me._lastOrderRef = Nothing
        Me._auxiliaryLabel = Nothing
        Dim label As String = Nothing

        Dim itemCount As Integer = pack.DelDoc.Items.Count
        Me.LogInfo("PrintLabel", "Doc items: " & itemCount.ToString())
        ' A delivery document with no items prints and archives nothing.
        If (pack.DelDoc.Items.Count > 0) Then
            If (Not pack.Order.UseConnectShip) Then

                If (pack.DelItem.DistributionChannel = DistributionChannels.WALMART) Then

                    If (Not SettingsModule.Settings.UseDirectShipOnly) Then

                        ' A matching department prints on the direct-ship printer and caches in
                        ' _lastTagRead. Any other department prints on the primary printer and
                        ' caches in _lastOrderRef.
                        If (pack.DelItem.Dept = FIEDLER_CODE) Then

                            Me.LogInfo("PrintLabel", "Generate Direct Ship label on Zebra to load at Blakeman: " & Me._directShipPrinter.PortName)
                            Me._directShipPrinter.SendLabelFormat(pack.GetShippingLabelFormatAsString(EMULATE_ZEBRA))
                            label = pack.GetShippingLabelFormatAsString(USE_THERMAL_4x3_LABELS)
                            Me._lastTagRead = label

                        Else

                            Me.LogInfo("PrintLabel", "Generate Direct Ship label on Oki.")
                            Me._primaryPrinter.SendLabelFormat(pack.GetShippingLabelFormat(EMULATE_ZEBRA))
                            label = pack.GetShippingLabelFormatAsString(USE_THERMAL_4x3_LABELS)
                            Me._lastOrderRef = label

                            If (SettingsModule.Settings.UseDualHeadedPrinter) Then
                                Me.LogInfo("PrintLabel", "Generate Packing List on Zebra.")
                                Me._auxiliaryPrinter.SendLabelFormat(pack.GetPackingLabelFormat())
                                ' With the packing list appended after CRLF, the archived text
                                ' holds both the shipping label and the packing list.
                                label = label & CRLF & Text.Encoding.ASCII.GetString(pack.GetPackingLabelFormat())
                                Me._auxiliaryLabel = Text.Encoding.ASCII.GetString(pack.GetPackingLabelFormat())

                            ElseIf (Me._auxiliaryPrinter IsNot Nothing) Then
                                ' The auxiliary printer gets a blank format, but _auxiliaryLabel
                                ' still caches the packing-list text.
                                Me._auxiliaryPrinter.SendLabelFormat(blankLabel)
                                Me._auxiliaryLabel = Text.Encoding.ASCII.GetString(pack.GetPackingLabelFormat())
                            End If

                        End If

                    End If   ' IsNot Direct Ship Only

                Else
                    ' Any channel other than WALMART, when UseConnectShip is off, always prints on
                    ' the direct-ship printer, whatever the settings say.
                    Me.LogInfo("PrintLabel", "Generate Direct Ship label on Zebra to load at Blakeman: " & Me._directShipPrinter.PortName)
                    Me._directShipPrinter.SendLabelFormat(pack.GetShippingLabelFormatAsString(EMULATE_ZEBRA))
                    label = pack.GetShippingLabelFormatAsString(USE_THERMAL_4x3_LABELS)
                    Me._lastTagRead = label

                End If

            ElseIf (pack.DelItem.DistributionChannel = DistributionChannels.WALMART) Then

                ' With a TBD quantity of 1, the primary and auxiliary printers are both used. Any
                ' other quantity sends only a shipping label to the direct-ship printer.
                If (pack.Order.TBDQty = 1) Then
                    ' This is a single item, Direct Ship order.
                    Me.LogInfo("PrintLabel", "Generate Direct Ship label on Oki.")
                    Me._primaryPrinter.SendLabelFormat(pack.GetShippingLabelFormat(EMULATE_ZEBRA))

                    Me._lastOrderRef = pack.GetShippingLabelFormatAsString(USE_THERMAL_4x3_LABELS)
                    label = pack.GetShippingLabelFormatAsString(USE_THERMAL_4x3_LABELS)

                    Me.LogInfo("PrintLabel", "Generate Packing List on Zebra.")
                    Me._auxiliaryPrinter.SendLabelFormat(MultiItemPackListLabel.BuildPackingLabelPage1(pack))
                    Me._auxiliaryLabel = Text.Encoding.ASCII.GetString(pack.GetPackingLabelFormat())

                    ' Always append the Packing List onto the shipping label.
                    label = label & CRLF & Text.Encoding.ASCII.GetString(pack.GetPackingLabelFormat())

                    ' Page 1 holds 45 line items; with more, each further page of 50 goes to the
                    ' printers, the cached strings and the archived label.
                    If (pack.Order.LineItems.Count > 45) Then
                        ' Dividing an Integer with / yields a Double, so Ceiling rounds up partial
                        ' pages. For example, 120 items gives (120-45)/50 = 1.5, which rounds up
                        ' to 2, so pages 2 and 3 are printed. With 46 items, only page 2 is
                        ' printed.
                        For pageNum As Integer = 2 To 1 + CInt(Math.Ceiling((pack.Order.LineItems.Count - 45) / 50))
                            ' The primary printer gets the shipping-side page while the auxiliary
                            ' printer gets the full page. Each page is built again for every place
                            ' it is used.
                            Me._primaryPrinter.SendLabelFormat(MultiItemPackListLabel.BuildPackingLabelShippingSidePageX(pageNum))
                            Me._lastOrderRef = Me._lastOrderRef & Text.Encoding.ASCII.GetString(MultiItemPackListLabel.BuildPackingLabelPageX(pageNum, pack))

                            label = label & CRLF & Text.Encoding.ASCII.GetString(MultiItemPackListLabel.BuildPackingLabelPageX(pageNum, pack))

                            Me._auxiliaryPrinter.SendLabelFormat(MultiItemPackListLabel.BuildPackingLabelPageX(pageNum, pack))
                            Me._auxiliaryLabel = Me._auxiliaryLabel & Text.Encoding.ASCII.GetString(MultiItemPackListLabel.BuildPackingLabelPageX(pageNum, pack))
                        Next
                    End If

                    Me.SetStatusMessage("")

                Else

                    Me.LogInfo("PrintLabel", "Generate Direct Ship label on DummyPrinter: " & Me._directShipPrinter.PortName)
                    Me._directShipPrinter.SendLabelFormat(pack.GetShippingLabelFormatAsString(EMULATE_ZEBRA))
                    label = pack.GetShippingLabelFormatAsString(USE_THERMAL_4x3_LABELS)
                    Me._lastTagRead = label

                End If  ' If TBD = 1

            ElseIf (Not SettingsModule.Settings.UseDirectShipOnly) Then

                ' This repeats the department split from the first branch, applied to orders where
                ' UseConnectShip is on and the channel is not WALMART.
                If (pack.DelItem.Dept = FIEDLER_CODE) Then

                    Me.LogInfo("PrintLabel", "Generate Direct Ship label on DummyPrinter: " & Me._directShipPrinter.PortName)
                    Me._directShipPrinter.SendLabelFormat(pack.GetShippingLabelFormatAsString(EMULATE_ZEBRA))
                    label = pack.GetShippingLabelFormatAsString(USE_THERMAL_4x3_LABELS)
                    Me._lastTagRead = label

                Else

                    Me.LogInfo("PrintLabel", "Generate Direct Ship label on Oki.")
                    Me._primaryPrinter.SendLabelFormat(pack.GetShippingLabelFormat(EMULATE_ZEBRA))
                    label = pack.GetShippingLabelFormatAsString(USE_THERMAL_4x3_LABELS)
                    Me._lastOrderRef = label
                    If (SettingsModule.Settings.UseDualHeadedPrinter) Then
                        Me.LogInfo("PrintLabel", "Generate Packing List on Zebra.")
                        Me._auxiliaryPrinter.SendLabelFormat(pack.GetPackingLabelFormat())
                        label = label & CRLF & Text.Encoding.ASCII.GetString(pack.GetPackingLabelFormat())
                        Me._auxiliaryLabel = Text.Encoding.ASCII.GetString(pack.GetPackingLabelFormat())

                    ElseIf (Me._auxiliaryPrinter IsNot Nothing) Then
                        Me._auxiliaryPrinter.SendLabelFormat(blankLabel)
                        Me._auxiliaryLabel = Text.Encoding.ASCII.GetString(pack.GetPackingLabelFormat())
                    End If

                End If

            End If

            ' This check runs after every branch above. Because label is assigned here rather than
            ' appended to, the archive holds only the store-to-store text in this case.
            If (pack.DelItem.IsWalMartS2S) Then

                Me.LogInfo("PrintLabel", "Generate S2S: " & Me._directShipPrinter.PortName)
                Me._directShipPrinter.SendLabelFormat(pack.GetWalMartS2SLabelFormatAsString())

                label = pack.GetWalMartS2SLabelFormatAsString()
                Me._lastTagRead = label

            End If

            Me.ArchiveToFile("", label)

        End If

    End Sub

    ''' <summary>
    ''' A Nothing package is ignored. GenerateObsId runs before logging and raising the event, so
    ''' both come after it.
    ''' </summary>
    Private Sub CompletePackage(ByVal pack As DataTypes.PackageDetail)
        If (pack Is Nothing) Then
            Return
        End If
        pack.GenerateObsId()
        Me.LogPackageDetail("", pack)

        RaiseEvent PackageComplete(Me, pack)

    End Sub

    Private Sub OnPackageProcessed(ByVal pack As DataTypes.PackageDetail)
    End Sub

    ''' <summary>
    ''' Outside batch mode, each item advances _firstIncompleteLine. On a carton mismatch, the code
    ''' moves to the next order and restarts the line count at 0. In batch mode, it only logs the
    ''' document number of a completed order. Both modes then check whether the run is fully
    ''' scanned.
    ''' </summary>
    Private Sub HandleLineItem(ByVal item As DataTypes.LineItemDetail)

        If (Not Me._isBatchMode) Then

            Me._firstIncompleteLine += 1
            If (Me._currentRun.HasCartonMismatch) Then
                ' The bounds check stops _currentOrderIndex from passing the last order. At the
                ' last order, _firstIncompleteLine keeps counting instead of resetting.
                If (Me._currentOrderIndex < Me._orderDetails.Count) Then
                    Me.LogInfo("FlushPackageProduct()", Me._orderDetails(Me._currentOrderIndex).DelDoc.DocNum)
                    Me._currentOrderIndex += 1
                    Me._firstIncompleteLine = 0
                End If
            End If

        ElseIf (item.Order.IsComplete) Then
            Me.LogInfo("FlushPackageProduct()", item.Order.DelDoc.DocNum)
        End If

        If (Me._currentRun.IsFullyScanned) Then
            ' The package is released only when one is open; the state change still happens
            ' without one.
            If (Me._currentRun.CurrentPackage IsNot Nothing) Then
                Me.ReleaseCurrentPackage()
            End If
            ' Logs how many entries remain in GoodsIssuedQueue under the "NOT WANTED" label.
            Me.LogInfo("FlushPackageProduct()", "NOT WANTED = {0}", Me._currentRun.GoodsIssuedQueue.Count)
            Me.ChangeState(RunStates.SHIPMENT_SPLIT)
        End If

    End Sub

    ''' <summary>
    ''' Without a controller there is nothing to switch, so the call does nothing.
    ''' </summary>
    Private Sub ResetDioOutputs()
        If (Me._dioControl IsNot Nothing) Then
            Me._dioControl.SetAllOutputs(DIOControl.SWITCH_OFF)
        End If
    End Sub


#End Region


End Class
