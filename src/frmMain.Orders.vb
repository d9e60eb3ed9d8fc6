' Turns a delivery document into an order detail ready for labeling and RFID encoding.
' BuildOrderDetail drives the work: it reads the partner's force-load setting, resolves the
' shipping, S2S and packing label templates, looks up each item's product by GTIN and then gives
' every non-kit unit an SSCC-96 package identifier. Serial numbers come from a per-line shipping
' status counter that is read from the database before any package is built and saved back
' afterwards, so the next order on the same line continues the sequence. The smaller helpers
' prompt for document numbers, fetch a delivery document, and confirm stopping or resume the
' shipping manager.
Imports RenleTro
Imports RenleTro.Windows.Forms
Imports Holders

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Returns Nothing whenever a required step fails, after telling the user why, so callers must
    ''' treat Nothing as "do not ship".
    ''' </summary>
    Private Function BuildOrderDetail(ByVal delDoc As DataTypes.DeliveryDocument) As DataTypes.OrderDetail
        If delDoc Is Nothing Then Return Nothing

        ' When the item count equals a stored constant, the order is rejected before any database
        ' work is done.
        If delDoc.Items.Count = EmbeddedDataReader.ReadInt32(5576) Then
            ShowMessage(EmbeddedStringReader.ReadString(24907), EmbeddedStringReader.ReadString(24954))
            Return Nothing
        End If

        Dim bForceLoad As Boolean
        Dim bCarrierDefined As Boolean
        Dim OrderDetailObj As New DataTypes.OrderDetail(delDoc)

        '''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        'Check to see if this BUPartner must be loaded in order
        '''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        If _database.LookupBUPartnerForceLoadInOrder(delDoc.Delivery.BUPartner, bForceLoad) = False Then bForceLoad = EmbeddedDataReader.ReadInt32(5580) <> 0
        ' If the partner lookup returns False, the stored default set on the line above is used
        ' instead of any value the lookup left in bForceLoad.
        OrderDetailObj.ForceLoadInOrder = bForceLoad

        '''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        'Check the distribution channel of the first line item
        '''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        If delDoc.Items(EmbeddedDataReader.ReadInt32(5584)).DistributionChannel = EmbeddedStringReader.ReadString(25035) Then
            ' This runs after the partner setting, so a matching distribution channel overrides
            ' whatever the partner lookup decided.
            OrderDetailObj.ForceLoadInOrder = EmbeddedDataReader.ReadInt32(5596) <> 0
        End If

        '''''''''''''''''''''''''''''''''''''''''
        'Load the standard shipping label...
        '''''''''''''''''''''''''''''''''''''''''
        bCarrierDefined = _dropShipManager.CarrierIsDefined(delDoc.Delivery.Carrier.VendorNumber)
        ' A carrier known to the drop-ship manager gets its labels from GetDropShipLabels at the
        ' end, so the standard label is needed only for other carriers, and failing to find one
        ' aborts the order.
        If bCarrierDefined = False Then
            Dim ShpTemplate As ShippingLabel
            ShpTemplate = ResolveShippingLabel(delDoc.Delivery.BUPartner)
            If ShpTemplate Is Nothing Then Return Nothing
            OrderDetailObj.ShippingLabelTemplate = ShpTemplate
        End If

        '''''''''''''''''''''''''''''''''''''''''
        'Load the Walmart S2S label...
        '''''''''''''''''''''''''''''''''''''''''
        Dim walmartS2STmp As ShippingLabel = ResolveWalmartS2SLabel()
        ' The result is assigned even when it is Nothing: ResolveWalmartS2SLabel warns the user,
        ' but a missing S2S template does not stop the build.
        OrderDetailObj.WalmartS2SLabelTemplate = walmartS2STmp


        '''''''''''''''''''''
        'Load the packing label...
        '''''''''''''''''''''
        Dim PkgTemplate As PackingLabel
        PkgTemplate = ResolvePackingLabel(delDoc.Delivery.BUPartner)
        ' A missing packing label is also assigned as Nothing and does not abort, unlike the
        ' standard shipping label.
        OrderDetailObj.PackingLabelTemplate = PkgTemplate

        ''''''''''
        'Build a list of LineItemDetail objects from the delivery
        ''''''''''
        Dim LineItemNumber As Integer
        Dim TotalNumLI As Integer

        TotalNumLI = EmbeddedDataReader.ReadInt32(5600)
        LineItemNumber = EmbeddedDataReader.ReadInt32(5604)

        ' Items are visited in document order, and LineItemNumber advances once per item, so the
        ' numbering follows the delivery's order of items.
        For x As Integer = EmbeddedDataReader.ReadInt32(5608) To delDoc.Items.Count - EmbeddedDataReader.ReadInt32(5612)

            Dim delItem As DataTypes.DeliveryItem = delDoc.Items(x)

            '''''''''''''''''''''
            'Increment LineItemNumber
            '''''''''''''''''''''
            LineItemNumber += EmbeddedDataReader.ReadInt32(5616)

            '''''''''''''''''''''
            'Lookup up the ProductID from the EAN
            '''''''''''''''''''''
            Dim gtinTmp As New GS1.GTIN(delItem.EAN.PadLeft(EmbeddedDataReader.ReadInt32(5620), ChrW(EmbeddedDataReader.ReadInt32(5624))).Substring(EmbeddedDataReader.ReadInt32(5628), EmbeddedDataReader.ReadInt32(5632)), EmbeddedDataReader.ReadInt32(5636), EmbeddedDataReader.ReadInt32(5640) <> 0)
            ' The EAN is padded on the left with a stored fill character to a fixed width, and
            ' then a fixed-length piece is cut out, so EANs of different lengths reach the product
            ' lookup in one normalized form.
            Dim ProductInfoTmp As DataTypes.ProductInfo = _database.LookupProduct(gtinTmp.Data)
            ' A single unknown product discards the whole order, including the line items already
            ' added to OrderDetailObj.
            If ProductInfoTmp Is Nothing Then
                Dim sqlerror As String = String.Format(EmbeddedStringReader.ReadString(25040), delItem.EAN)
                BigMessageBox.Show(sqlerror, EmbeddedStringReader.ReadString(25141), CType(EmbeddedDataReader.ReadInt32(5644), MessageBoxButtons), CType(EmbeddedDataReader.ReadInt32(5648), MessageBoxIcon), CType(EmbeddedDataReader.ReadInt32(5652), MessageBoxDefaultButton), CType(EmbeddedDataReader.ReadInt32(5656), MessageBoxOptions))
                Return Nothing
            End If

            '''''''''''''''''''''
            'Load the declared value
            '''''''''''''''''''''
            Dim decVal As Integer = EmbeddedDataReader.ReadInt32(5660)
            ' decVal starts at one stored value and is passed to the lookup; when the lookup
            ' reports False, a second stored value replaces it.
            If _database.LookupDeclaredValue(delDoc.Delivery.BUPartner, ProductInfoTmp.ProductId, decVal) = False Then
                decVal = EmbeddedDataReader.ReadInt32(5664)
            End If
            delItem.DeclaredValue = decVal

            '''''''''''''''''''''
            'Load the case pack quantity...
            '''''''''''''''''''''
            If delItem.Uom = EmbeddedStringReader.ReadString(25168) Then
                ' Only items whose unit of measure matches the stored string take the product's
                ' case-pack quantity; every other unit gets a fixed stored quantity.
                delItem.CasePackQty = ProductInfoTmp.CasePackQty
            Else
                delItem.CasePackQty = EmbeddedDataReader.ReadInt32(5676)
            End If

            '''''''''''''''''''''''''''''''''''
            'Create the LineItemDetail object
            '''''''''''''''''''''''''''''''''''
            Dim LIDetail As New DataTypes.LineItemDetail(OrderDetailObj, delItem, LineItemNumber, gtinTmp, ProductInfoTmp.RFIDEnabled, ProductInfoTmp.IsAKit)
            ' Each LineItemDetail keeps a reference back to OrderDetailObj, which is why the order
            ' object is created before the loop.
            OrderDetailObj.AddLineItem(LIDetail)

        Next

        ''''''''''
        'Build the list of PackageDetail objects for the RFID data
        ''''''''''
        Dim GlobalPfxCnt As ULong
        ' The serial base depends only on the configured line number, so each packing line draws
        ' serials from its own block.
        GlobalPfxCnt = ComputeSerialBase()

        Dim RFIDCnt As Integer
        Dim ShippingStatus As Integer
        Dim SSCC_Serial As ULong
        Dim PackageDetailList As List(Of DataTypes.PackageDetail)
        Dim SSCC_Tmp As NorthernApex.RFID.EPCglobal.SSCC96

        '----------------------------------------------
        ' Get the shipping status so we know where to start
        ShippingStatus = GetShippingStatus()
        ' An unreadable status aborts the order before any package gets an identifier, so no
        ' serials are used up.
        If ShippingStatus = EmbeddedDataReader.ReadInt32(5684) Then Return Nothing
        '----------------------------------------------
        '''''''''''''''''''''''''''''''''''''''''
        'Loop thru each LineItemDetail and set the rfid SSCC & Identifier data
        '''''''''''''''''''''''''''''''''''''''''
        Dim SSCC_Index As Integer
        Dim LineItemDetailObj As DataTypes.LineItemDetail

        SSCC_Index = EmbeddedDataReader.ReadInt32(5688)

        ' Every line item, kit or not, receives a fresh list, so kit items end up with an empty
        ' Packages list rather than Nothing.
        For x As Integer = SSCC_Index To OrderDetailObj.LineItems.Count - EmbeddedDataReader.ReadInt32(5692)
            'Build a new package detail list
            '------------------------------
            LineItemDetailObj = OrderDetailObj.LineItems(x)
            PackageDetailList = New List(Of DataTypes.PackageDetail)
            '-------------------------------------

            If LineItemDetailObj.IsAKit = False Then
                'Skip the kit line items

                TotalNumLI += LineItemDetailObj.CurrentQty
                ' TotalNumLI is a running count across the whole order. It first skips the units
                ' an item already has, then advances once per new package, so each PackageDetail
                ' gets its position in the order.
                RFIDCnt = EmbeddedDataReader.ReadInt32(5696)

                'Start after the current quantity and go up to the expected quantity
                For y As Integer = LineItemDetailObj.CurrentQty + EmbeddedDataReader.ReadInt32(5700) To LineItemDetailObj.ExpQty

                    'record the index within the current qty
                    TotalNumLI += EmbeddedDataReader.ReadInt32(5704)


                    'Increment ShippingStatus
                    '-------------------------
                    ShippingStatus = (ShippingStatus + EmbeddedDataReader.ReadInt32(5708)) Mod EmbeddedDataReader.ReadInt32(5712)
                    ' The Mod wraps the counter back to zero, so serials stay between the base and
                    ' base plus the modulus minus one. With modulus M, a status of M-1 plus one
                    ' step of 1 becomes 0, and the next serial is the base itself.
                    SSCC_Serial = GlobalPfxCnt + CULng(ShippingStatus)
                    '-------------------------

                    SSCC_Tmp = New NorthernApex.RFID.EPCglobal.SSCC96(CByte(EmbeddedDataReader.ReadInt32(5716)), CByte(EmbeddedDataReader.ReadInt32(5720)), CULng(EmbeddedDataReader.ReadInt32(5724)), SSCC_Serial)

                    ' Filter, partition and company prefix are the same stored values for every
                    ' tag, so only the serial tells packages apart. y is the unit's number within
                    ' the item.
                    PackageDetailList.Add(New DataTypes.PackageDetail(LineItemDetailObj, TotalNumLI, y, SSCC_Tmp))

                    RFIDCnt += EmbeddedDataReader.ReadInt32(5728)

                Next
            End If

            ' When CurrentQty has already reached ExpQty, the inner loop never runs and the item
            ' gets an empty list.
            LineItemDetailObj.Packages = PackageDetailList

        Next


        '''''''''

        'Save the new shipping status
        '---------
        Dim CompletedStatus As Boolean = SetShippingStatus(ShippingStatus)
        '---------

        '----------------------------------------------------------
        'Special Handling for drop ship carriers
        '----------------------------------------------------------
        If bCarrierDefined = True Then
            Dim dropShipMsgs As List(Of String) = Nothing
            ' On failure, the messages the drop-ship manager puts into dropShipMsgs are shown
            ' together and the order is dropped.
            If _dropShipManager.GetDropShipLabels(OrderDetailObj, dropShipMsgs) = False Then
                ShowMessages(EmbeddedStringReader.ReadString(25175), dropShipMsgs)
                Return Nothing
            End If

        End If

        Return OrderDetailObj

    End Function
    ''' <summary>
    ''' Tries the partner's own packing template first, then a template stored under a shared
    ''' fallback key. It returns Nothing only after warning the user with the partner name.
    ''' </summary>
    Private Function ResolvePackingLabel(ByVal BUPartner As String) As PackingLabel
        Dim PkgTemplate As PackingLabel

        'Look for the BUPartner Packing Label Template
        PkgTemplate = LoadPackingLabel(BUPartner)

        If PkgTemplate Is Nothing Then
            PkgTemplate = LoadPackingLabel(EmbeddedStringReader.ReadString(25206))
        End If

        If PkgTemplate Is Nothing Then
            Dim msg As String
            msg = String.Format(EmbeddedStringReader.ReadString(25221), BUPartner, EmbeddedStringReader.ReadString(10497))
            BigMessageBox.Show(msg, EmbeddedStringReader.ReadString(25369), CType(EmbeddedDataReader.ReadInt32(5740), MessageBoxButtons), CType(EmbeddedDataReader.ReadInt32(5744), MessageBoxIcon), CType(EmbeddedDataReader.ReadInt32(5748), MessageBoxDefaultButton), CType(EmbeddedDataReader.ReadInt32(5752), MessageBoxOptions))
            Return Nothing
        Else
            Return PkgTemplate
        End If

    End Function


    ''' <summary>
    ''' Follows the same partner-then-fallback order as ResolvePackingLabel, but for the standard
    ''' shipping label. BuildOrderDetail aborts when this returns Nothing.
    ''' </summary>
    Private Function ResolveShippingLabel(ByVal BUPartner As String) As ShippingLabel
        Dim ShpTemplate As ShippingLabel

        'Look for the BUPartner Shipping Label Template
        ShpTemplate = LoadShippingLabel(BUPartner)

        If ShpTemplate Is Nothing Then
            ShpTemplate = LoadShippingLabel(EmbeddedStringReader.ReadString(25206))
        End If

        If ShpTemplate Is Nothing Then
            Dim msg As String
            msg = String.Format(EmbeddedStringReader.ReadString(25434), BUPartner, EmbeddedStringReader.ReadString(10497))
            BigMessageBox.Show(msg, EmbeddedStringReader.ReadString(25588), CType(EmbeddedDataReader.ReadInt32(5756), MessageBoxButtons), CType(EmbeddedDataReader.ReadInt32(5760), MessageBoxIcon), CType(EmbeddedDataReader.ReadInt32(5764), MessageBoxDefaultButton), CType(EmbeddedDataReader.ReadInt32(5768), MessageBoxOptions))
            Return Nothing
        Else
            Return ShpTemplate
        End If

    End Function

    ''' <summary>
    ''' Falls back to the shipping label stored under the shared fallback key when no S2S template
    ''' exists, and warns the user only when both are missing.
    ''' </summary>
    Private Function ResolveWalmartS2SLabel() As ShippingLabel
        Dim ShpTemplate As ShippingLabel

        'Look for the Walmart S2S Label Template
        ShpTemplate = LoadWalmartS2SLabel()

        If ShpTemplate Is Nothing Then
            ShpTemplate = LoadShippingLabel(EmbeddedStringReader.ReadString(25206))
        End If

        If ShpTemplate Is Nothing Then
            Dim strMsg As String = EmbeddedStringReader.ReadString(25655)
            BigMessageBox.Show(strMsg, EmbeddedStringReader.ReadString(25831), CType(EmbeddedDataReader.ReadInt32(5772), MessageBoxButtons), CType(EmbeddedDataReader.ReadInt32(5776), MessageBoxIcon), CType(EmbeddedDataReader.ReadInt32(5780), MessageBoxDefaultButton), CType(EmbeddedDataReader.ReadInt32(5784), MessageBoxOptions))
            Return Nothing
        Else
            Return ShpTemplate
        End If

    End Function

    Private Function ComputeSerialBase() As ULong
        Dim gl_nPfxCnt As Long = EmbeddedDataReader.ReadInt32(5788)
        Dim intRfidInc As Integer = SettingsModule.Settings.LineNum
        Return CULng(gl_nPfxCnt) + CULng(intRfidInc) * CULng(EmbeddedDataReader.ReadInt32(5792))
    End Function
    Private Function GetShippingStatus() As Integer
        Dim intShippingStatus As Integer
        Try
            ' If the lookup fails, the user is shown the line number and a stored fallback status
            ' is returned instead of the exception propagating.
            intShippingStatus = _database.LookupShippingStatus(SettingsModule.Settings.LineNum)
        Catch ex As Exception
            Dim msg As String = String.Format(EmbeddedStringReader.ReadString(25904), SettingsModule.Settings.LineNum)
            BigMessageBox.Show(msg, EmbeddedStringReader.ReadString(25141), CType(EmbeddedDataReader.ReadInt32(5796), MessageBoxButtons), CType(EmbeddedDataReader.ReadInt32(5800), MessageBoxIcon), CType(EmbeddedDataReader.ReadInt32(5804), MessageBoxDefaultButton), CType(EmbeddedDataReader.ReadInt32(5808), MessageBoxOptions))
            intShippingStatus = EmbeddedDataReader.ReadInt32(5812)
        End Try
        Return intShippingStatus
    End Function
    Private Function SetShippingStatus(ByVal shippingStatus As Integer) As Boolean
        Dim bResult As Boolean
        Try
            _database.UpdateShippingStatus(SettingsModule.Settings.LineNum, shippingStatus)
            ' The result comes from stored constants on both paths, so callers learn success or
            ' failure without the exception reaching them.
            bResult = EmbeddedDataReader.ReadInt32(5816) <> 0
        Catch ex As Exception
            Dim msg As String = String.Format(EmbeddedStringReader.ReadString(26046), SettingsModule.Settings.LineNum)
            BigMessageBox.Show(msg, EmbeddedStringReader.ReadString(25141), CType(EmbeddedDataReader.ReadInt32(5820), MessageBoxButtons), CType(EmbeddedDataReader.ReadInt32(5824), MessageBoxIcon), CType(EmbeddedDataReader.ReadInt32(5828), MessageBoxDefaultButton), CType(EmbeddedDataReader.ReadInt32(5832), MessageBoxOptions))
            bResult = EmbeddedDataReader.ReadInt32(5836) <> 0
        End Try
        Return bResult
    End Function
    Private Function LoadShippingLabel(ByVal BUPartner As String) As ShippingLabel
        Dim ShippingLabelTemplateStr As String
        Dim ShippingLabelTemplate As ShippingLabel = Nothing

        ' The template text can be Nothing when the partner has no template. In that case the
        ' method returns Nothing, which lets the Resolve methods try the fallback key.
        ShippingLabelTemplateStr = _database.LookupShippingLabelTemplate(BUPartner)

        Try
            ' Logging failures are swallowed so that a logger problem never prevents a label from
            ' loading.
            Logger.Log(EmbeddedStringReader.ReadString(26180), _
                       EmbeddedStringReader.ReadString(26237) & BUPartner & EmbeddedStringReader.ReadString(26262) & ShippingLabelTemplateStr)
        Catch ex As Exception
        End Try

        ' LabelFmt keeps a stored placeholder unless a template was parsed, so the second log line
        ' is written in both cases.
        Dim LabelFmt As String = EmbeddedStringReader.ReadString(7067)
        If ShippingLabelTemplateStr IsNot Nothing Then
            ShippingLabelTemplate = New ShippingLabel(ShippingLabelTemplateStr)
            LabelFmt = ShippingLabelTemplate.LabelFormat
        End If

        Try
            Logger.Log(EmbeddedStringReader.ReadString(26291), LabelFmt)
        Catch ex As Exception
        End Try

        Return ShippingLabelTemplate

    End Function

    Private Function LoadPackingLabel(ByVal BUPartner As String) As PackingLabel
        Dim PackingLabelTemplateStr As String
        Dim PackingLabelTemplate As PackingLabel = Nothing

        ' Mirrors LoadShippingLabel: a Nothing template string yields a Nothing PackingLabel, and
        ' both log writes ignore errors.
        PackingLabelTemplateStr = _database.LookupPackingLabelTemplate(BUPartner)

        Try
            Logger.Log(EmbeddedStringReader.ReadString(26344), _
                       EmbeddedStringReader.ReadString(26237) & BUPartner & EmbeddedStringReader.ReadString(26262) & PackingLabelTemplateStr)
        Catch ex As Exception
        End Try

        Dim LabelFmt As String = EmbeddedStringReader.ReadString(7067)
        If PackingLabelTemplateStr IsNot Nothing Then
            PackingLabelTemplate = New PackingLabel(PackingLabelTemplateStr)
            LabelFmt = PackingLabelTemplate.LabelFormat
        End If

        Try
            Logger.Log(EmbeddedStringReader.ReadString(26399), LabelFmt)
        Catch ex As Exception
        End Try

        Return PackingLabelTemplate


    End Function

    Private Function LoadWalmartS2SLabel() As ShippingLabel
        Dim WalmartS2SLabelTemplateStr As String
        Dim WalmartS2SLabel As ShippingLabel = Nothing

        ' The S2S template is not keyed by partner, so one template serves every order.
        WalmartS2SLabelTemplateStr = _database.LookupWalmartS2SLabelTemplate()

        Try
            Logger.Log(EmbeddedStringReader.ReadString(26460), _
                       EmbeddedStringReader.ReadString(26521) & WalmartS2SLabelTemplateStr)
        Catch ex As Exception
        End Try

        Dim LabelFmt As String = EmbeddedStringReader.ReadString(7067)
        If WalmartS2SLabelTemplateStr IsNot Nothing Then
            WalmartS2SLabel = New ShippingLabel(WalmartS2SLabelTemplateStr)
            LabelFmt = WalmartS2SLabel.LabelFormat
        End If

        Try
            Logger.Log(EmbeddedStringReader.ReadString(26544), LabelFmt)
        Catch ex As Exception
        End Try

        Return WalmartS2SLabel

    End Function


    Private Function PromptDocNums() As List(Of String)
        Using Form As New frmEnterDocNum
            ' DocNums is read before the Using block disposes the form. Any other dialog result
            ' returns Nothing, which callers must treat as cancelled.
            If CInt(Form.ShowDialog()) = EmbeddedDataReader.ReadInt32(5840) Then
                Return Form.DocNums
            End If
        End Using
        Return Nothing
    End Function

    Private Function FetchDeliveryDocument(ByVal Doc As String) As DataTypes.DeliveryDocument
        Dim delDoc As DataTypes.DeliveryDocument = Nothing
        Dim msgList As List(Of String) = Nothing
        ' The document number is trimmed for the lookup, while the untrimmed text appears in the
        ' error heading shown with the returned messages.
        If _sapDelivery.GetDeliveryDocument(Trim(Doc), delDoc, msgList) = False Then
            ShowMessages(String.Format(EmbeddedStringReader.ReadString(26601), Doc), msgList)
            Return Nothing
        Else
            Return delDoc
        End If
    End Function


    Private Sub ConfirmStop()
        Using Form As New frmStopDelivery
            ' The shipping manager stops only when the dialog result matches the stored value, so
            ' closing the dialog leaves shipping running.
            If CInt(Form.ShowDialog()) = EmbeddedDataReader.ReadInt32(5844) Then
                _shippingManager.Stop()
            End If
        End Using
    End Sub

    Private Sub ResumeDelivery()
        ' Resumes with no confirmation, unlike ConfirmStop.
        _shippingManager.Resume()
    End Sub
End Class
