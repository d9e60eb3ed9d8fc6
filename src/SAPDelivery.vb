' Fetches an outbound delivery document and its item list from remote web services, checks the
' returned data and maps it into the program's DeliveryDocument and DeliveryItem holders. Each
' public entry point runs three stages in order (fetch, validate, copy) and stops at the first
' stage that returns False. A single shared instance is reached through GetInstance, so the
' save/load flags set by one caller apply to every later call. When the load flag is set, delivery
' data is read from XML files on local disk instead of the web service. When the save flag is set,
' each successful live fetch is also written to those files.
Imports Holders
Imports Outbound_Verify.AII_GetDeliveryRFIDNew4

Public Class SAPDelivery

    ''' <summary>
    ''' Base folder for the local XML copies; each file name is this folder, the document number and
    ''' a fixed suffix joined with no separator.
    ''' </summary>
    Const AIIDeliveryDataPath As String = "C:\!Example Corp\R1712\Outbound Verify\AII Delivery Data\"

#Region "Class data"
    Private mSaveDelInfoToHD As Boolean = False
    Private mLoadDelInfoFromHD As Boolean = False
    ''' <summary>
    ''' Counter for numbering extra document-item dumps; SaveLocalSAPDeliveryInfo resets it to 1 and
    ''' SaveLocalSAPDocItemsInfo increments it before each write.
    ''' </summary>
    Private mDocItemCount As Integer = 0

    ''' <summary>
    ''' Sole instance, created when the class is first used; the constructor is private, so
    ''' GetInstance is the only way in.
    ''' </summary>
    Private Shared mSAPDel As New SAPDelivery
#End Region

#Region "Class properties"

    ''' <summary>
    ''' When True, every delivery fetched live with non-empty data is also written to disk as XML.
    ''' </summary>
    Public Property SaveDelInfoToHD As Boolean
        Get
            Return mSaveDelInfoToHD
        End Get
        Set(ByVal value As Boolean)
            mSaveDelInfoToHD = value
        End Set
    End Property

    ''' <summary>
    ''' When True, GetSAPDeliveryInfo skips the web service and reads the XML files written earlier
    ''' under the save flag.
    ''' </summary>
    Public Property LoadDelInfoFromHD As Boolean
        Get
            Return mLoadDelInfoFromHD
        End Get
        Set(ByVal value As Boolean)
            mLoadDelInfoFromHD = value
        End Set
    End Property

#End Region

#Region "Class services"
    Public Shared Function GetInstance() As SAPDelivery
        Return mSAPDel
    End Function

#End Region

#Region "Class methods"

    Private Sub New()
    End Sub

    ''' <summary>
    ''' Resets both outputs, then fetch, validate and copy run in that order; the copy stage reads
    ''' DmDoc(0) and the matching LIPS for each item, which the validation stage has already
    ''' checked. ErrorList is created by the fetch stage and collects messages from all three.
    ''' Returns True only when DelDoc is filled.
    ''' </summary>
    Public Function GetDeliveryDocument(ByVal ReqDocNum As String, ByRef DelDoc As DeliveryDocument, ByRef ErrorList As List(Of String)) As Boolean
        DelDoc = Nothing
        ErrorList = Nothing

        Dim DelInfo As SAPDeliveryInfo = Nothing
        If GetSAPDeliveryInfo(ReqDocNum, DelInfo, ErrorList) = 0 Then Return 0
        If ValidateSAPDeliveryInfo(DelInfo, ErrorList) = 0 Then Return 0
        If CopySAPDeliveryInfoToDeliveryDoc(ReqDocNum, DelInfo, DelDoc, ErrorList) = 0 Then Return 0
        Return 1
    End Function

    ''' <summary>
    ''' Lighter path returning only item ids and quantities; its validation stage always succeeds,
    ''' so failure comes from the fetch or from an exception during the copy.
    ''' </summary>
    Public Function GetDocumentItems(ByVal ReqDocNum As String, ByRef Items As List(Of DeliveryItem), ByRef ErrorMsg As String) As Boolean

        Dim DocItems As SAPDocItemsInfo = Nothing
        If GetSAPDocItemsInfo(ReqDocNum, DocItems, ErrorMsg) = 0 Then Return 0
        If ValidateSAPDocItemsInfo(DocItems, ErrorMsg) = 0 Then Return 0
        If CopySAPDocItemsInfoToDeliveryItemList(DocItems, Items, ErrorMsg) = 0 Then Return 0
        Return 1
    End Function
#End Region

#Region "Helper Methods Delivery Doc"

    Private mWSGetDelivery As New AII_GetDeliveryRFIDNew4.Z_GET_DELIVERY_RFID_NEWService

    ''' <summary>
    ''' Returns True when DelInfo ends up non-null. Results from the service are treated as missing
    ''' only if all five arrays come back empty; one non-empty array is enough to continue to
    ''' validation.
    ''' </summary>
    Private Function GetSAPDeliveryInfo(ByVal ReqDocNum As String, ByRef DelInfo As SAPDeliveryInfo, ByRef ErrorList As List(Of String)) As Boolean
        DelInfo = Nothing
        ' Reuses the caller's list when given, so messages add to earlier ones rather than
        ' replacing them.
        If ErrorList Is Nothing Then ErrorList = New List(Of String)
        If mLoadDelInfoFromHD = 0 Then
            Try
                Dim ClientId As Integer = GetSAPClientId()
                mWSGetDelivery.Url = "http://" & Settings.SAPAIIServer & ":" & Settings.SAPAIIPort.ToString() & Constants.cGetDeliveryServicePath & ClientId.ToString()

                DelInfo = New SAPDeliveryInfo(ReqDocNum)

                ' The service fills the five arrays of DelInfo through its ByRef parameters,
                ' replacing their one-element defaults.
                mWSGetDelivery.ZwsDocGet(ReqDocNum, DelInfo.Addr1Val, DelInfo.DmDoc, DelInfo.DocItem, DelInfo.TLine, DelInfo.LIPS)

                If DelInfo.Addr1Val.Length = 0 And DelInfo.DmDoc.Length = 0 And DelInfo.DocItem.Length = 0 And DelInfo.TLine.Length = 0 And DelInfo.LIPS.Length = 0 Then
                    DelInfo = Nothing
                    AddToList(ErrorList, "Couldn't get Delivery Info for Document # " & ReqDocNum & ". No data was returned.")
                End If

            Catch ex As Exception
                ' Any failure in the call leaves DelInfo Nothing, so the save step below is
                ' skipped and the function returns False.
                DelInfo = Nothing
                AddToList(ErrorList, ExceptionMsg(ex))
                AppStartup.WriteLogEntry("SAPDelivery GetSAPDeliveryInfo: " & ExceptionMsg(ex))
            End Try

            'Save this DelInfo to disk for later use in testing
            If mSaveDelInfoToHD And DelInfo Is Nothing = False Then
                SaveLocalSAPDeliveryInfo(ReqDocNum, DelInfo)
            End If

        Else
            DelInfo = LoadLocalSAPDeliveryInfo(ReqDocNum)
            If DelInfo Is Nothing Then AddToList(ErrorList, "Couldn't get Delivery Info for Document # " & ReqDocNum & ". Couldn't load it from local disk.")
        End If

        ' Is Nothing gives False for a filled DelInfo, and False = 0 is True, so this returns True
        ' on success.
        Return DelInfo Is Nothing = 0
    End Function

    ''' <summary>
    ''' Collects every problem found instead of stopping at the first, then returns True only if no
    ''' message was added beyond those already in the list on entry. For example, a ship-to address
    ''' with no street plus no bill-to address adds two messages and returns False.
    ''' </summary>
    Private Function ValidateSAPDeliveryInfo(ByVal DelInfo As SAPDeliveryInfo, ByRef ErrorList As List(Of String)) As Boolean
        If ErrorList Is Nothing Then ErrorList = New List(Of String)
        Dim InitNumError As Integer = CountOfList(ErrorList)
        Dim Found1, FoundEP, FoundRE As Boolean
        Found1 = Constants.cFalse
        FoundEP = Constants.cFalse
        FoundRE = Constants.cFalse
        ' Ship-to entries must have name, street, city, region and zip; the CSR address group
        ' needs only a name; bill-to only has to be present. Each of the three groups that never
        ' appears adds its own message below.
        For I As Integer = 0 To DelInfo.Addr1Val.Length - 1
            With DelInfo.Addr1Val(I)
                If .AddrGroup = Constants.cAddrGroupShipTo Then
                    Found1 = Constants.cTrue
                    'Validate the info
                    If IsNothingOrEmptyString(.Name1) Then AddToList(ErrorList, Constants.cSAPAIIErrorEmptyNameInAddr1)
                    If IsNothingOrEmptyString(.Street) Then AddToList(ErrorList, Constants.cSAPAIIErrorEmptyStreetInAddr1)
                    If IsNothingOrEmptyString(.City1) Then AddToList(ErrorList, Constants.cSAPAIIErrorEmptyCityInAddr1)
                    If IsNothingOrEmptyString(.Region) Then AddToList(ErrorList, Constants.cSAPAIIErrorEmptyRegionInAddr1)
                    If IsNothingOrEmptyString(.PostCode1) Then AddToList(ErrorList, Constants.cSAPAIIErrorEmptyZipInAddr1)
                ElseIf .AddrGroup = Constants.cAddressCSR Then
                    FoundEP = Constants.cTrue
                    If IsNothingOrEmptyString(.Name1) Then AddToList(ErrorList, Constants.cSAPAIIErrorEmptyNameInEPAddr)
                ElseIf .AddrGroup = Constants.cAddrGroupBillTo Then
                    FoundRE = Constants.cTrue
                End If
            End With
        Next

        If Found1 = Constants.cFalse Then AddToList(ErrorList, Constants.cSAPAIIErrorNoShipAddr)
        If FoundEP = Constants.cFalse Then AddToList(ErrorList, Constants.cSAPAIIErrorNoEPAddr)
        If FoundRE = Constants.cFalse Then AddToList(ErrorList, Constants.cSAPAIIErrorNoREAddr)

        ' Only the first DmDoc entry is checked, since the copy stage reads the business partner
        ' from element 0 alone.
        If DelInfo.DmDoc.Length < 1 Then
            AddToList(ErrorList, Constants.cSAPAIIErrorNoDocData)
        ElseIf IsNothingOrEmptyString(DelInfo.DmDoc(0).Bupartner) Then
            AddToList(ErrorList, Constants.cSAPAIIErrorEmptyBUPartner)
        End If

        ' Items and LIPS rows must pair up one to one; an empty item list is reported only when
        ' both counts are equal, so a count mismatch gives one message, not two.
        If DelInfo.DocItem.Length <> DelInfo.LIPS.Length Then
            AddToList(ErrorList, String.Format(Constants.cSAPAIIErrorDocItemCountNotEqLIPSCnt, DelInfo.DocItem.Length, DelInfo.LIPS.Length))
        ElseIf DelInfo.DocItem.Length = 0 Then
            AddToList(ErrorList, Constants.cSAPAIIErrorNoDocItemInfo)
        End If

        'Check for duplicate DocItem Ids
        For I As Integer = 0 To DelInfo.DocItem.Length - 1
            For J As Integer = I + 1 To DelInfo.DocItem.Length - 1
                If StringSame(DelInfo.DocItem(I).DocItmId, DelInfo.DocItem(J).DocItmId) = Constants.cTrue Then
                    AddToList(ErrorList, String.Format(Constants.cSAPAIIErrorDuplicateDocItemId, CStr(I)))
                    Exit For
                End If
            Next
        Next

        'Check for duplicate LIPS POSNRs
        For I As Integer = 0 To DelInfo.LIPS.Length - 1
            For J As Integer = I + 1 To DelInfo.LIPS.Length - 1
                If StringSame(DelInfo.LIPS(I).POSNR, DelInfo.LIPS(J).POSNR) = Constants.cTrue Then
                    AddToList(ErrorList, String.Format(Constants.cSAPAIIErrorDuplicateLIPSPOSNR, CStr(I)))
                    Exit For
                End If
            Next
        Next


        'Check for each DocItem if there's a LIPS by comparing the ID in DocItem with POSNR in LIPS
        Dim LIPS As ZLIPS

        ' Items are paired with LIPS rows by matching the item id against POSNR; an unmatched item
        ' here would otherwise fail with a null reference in the copy stage.
        For I As Integer = 0 To DelInfo.DocItem.Length - 1
            LIPS = DelInfo.FindLIPSByPOSNR(DelInfo.DocItem(I).DocItmId)
            If LIPS Is Nothing Then
                AddToList(ErrorList, String.Format(Constants.cSAPAIIErrorNoLIPSPOSNR, CStr(I)))
            End If

        Next

        'Validate the DocItem and LIPS details for each
        Dim ExpTotal As Integer = 0
        Dim DocItem As _ain_uiDocItemStr
        For I As Integer = 0 To DelInfo.DocItem.Length - 1
            DocItem = DelInfo.DocItem(I)
            If IsNothingOrEmptyString(DocItem.ProdId) Then AddToList(ErrorList, String.Format(Constants.cSAPAIIErrorEmptyProdIdInDocItem, CStr(I)))
            If IsNothingOrEmptyString(DocItem.ProdDesc) Then AddToList(ErrorList, String.Format(Constants.cSAPAIIErrorEmptyProdDescInDocItem, CStr(I)))
            ' Negative expected or actual quantities are flagged, and so is any actual quantity
            ' above the expected one.
            If DocItem.ExpQuantity < 0 Then AddToList(ErrorList, String.Format(Constants.cSAPAIIErrorNonPositiveExpQty, CStr(I)))
            If DocItem.ActQuantity < 0 Then AddToList(ErrorList, String.Format(Constants.cSAPAIIErrorNonPositiveActQty, CStr(I)))
            If DocItem.ExpQuantity >= 0 Then
                If DocItem.ActQuantity >= 0 Then
                    Dim DiffItm As Integer = CInt(DocItem.ExpQuantity) - CInt(DocItem.ActQuantity)
                    ExpTotal += DiffItm
                End If
            End If
            If DocItem.ActQuantity > DocItem.ExpQuantity Then AddToList(ErrorList, String.Format(Constants.cSAPAIIErrorActQtyGTExpQty, CStr(I)))
        Next

        Dim LipsItm As ZLIPS
        For I As Integer = 0 To DelInfo.LIPS.Length - 1
            LipsItm = DelInfo.LIPS(I)
            If IsNothingOrEmptyString(LipsItm.CustomerPurchaseOrder) Then AddToList(ErrorList, String.Format(Constants.cSAPAIIErrorEmptyBSTKDInLIPS, CStr(I)))
            If IsNothingOrEmptyString(LipsItm.ReferenceDocument) Then AddToList(ErrorList, String.Format(Constants.cSAPAIIErrorEmptyVGBELInLIPS, CStr(I)))
            If IsNothingOrEmptyString(LipsItm.Ean) Then AddToList(ErrorList, String.Format(Constants.cSAPAIIErrorEmptyEAN11InLIPS, CStr(I)))

        Next
        Return InitNumError = CountOfList(ErrorList)
    End Function

    ''' <summary>
    ''' Builds a fresh DeliveryDocument from validated data. Any exception discards the partial
    ''' document, adds the message to ErrorList, logs it, and the function returns False.
    ''' </summary>
    Private Function CopySAPDeliveryInfoToDeliveryDoc(ByVal DocNum As String, ByVal DelInfo As SAPDeliveryInfo, ByRef DelDoc As DeliveryDocument, ByRef ErrorList As List(Of String)) As Boolean

        DelDoc = New DeliveryDocument(DocNum)
        If ErrorList Is Nothing Then ErrorList = New List(Of String)
        Dim I As Integer

        Dim DocItm As DeliveryItem

        Try
            ' Address groups are matched by code: ship-to and bill-to fill their holders field by
            ' field, carrier takes only name and vendor number, and any other group is ignored. A
            ' later entry with the same group overwrites an earlier one.
            For Each Addr1 In DelInfo.Addr1Val
                Select Case Addr1.AddrGroup
                    Case Constants.cAddrGroupShipTo
                        With DelDoc.Delivery.ShipTo
                            .Name = Addr1.Name1
                            .Name2 = Addr1.Name2
                            .Name3 = Addr1.Name3
                            .Name4 = Addr1.Name4
                            .Address = Addr1.Street
                            .Address2 = Addr1.StrSuppl1
                            .Address3 = Addr1.StrSuppl2
                            .City = Addr1.City1
                            .Region = Addr1.Region
                            .PostCode = Addr1.PostCode1
                            .Country = Addr1.Country
                            .Phone = Addr1.TelNumber
                            .DC = Addr1.Locco
                        End With
                    Case Constants.cAddrGroupCarrier
                        With DelDoc.Delivery.Carrier
                            .Name = Addr1.Name1
                            .VendorNumber = Addr1.VendorNumber
                        End With
                    Case Constants.cAddrGroupBillTo
                        With DelDoc.Delivery.BillTo
                            .Name = Addr1.Name1
                            .Address = Addr1.Street
                            .City = Addr1.City1
                            .Region = Addr1.Region
                            .PostCode = Addr1.PostCode1
                            .Country = Addr1.Country
                            .Phone = Addr1.TelNumber
                            .DC = Addr1.Locco
                        End With

                End Select
            Next

            ' EndMessage receives the text of every line in order. The delivery type and the
            ' special-label and pallet-tag lines are taken from lines whose name matches the
            ' constants, with the last match winning. Missing or null values are normalised to an
            ' empty string.
            If DelInfo.TLine.Length >= 1 Then
                DelDoc.Delivery.EndMessage = New List(Of String)
                DelDoc.Delivery.Type = String.Empty
                For I = 0 To DelInfo.TLine.Length - 1
                    AddToList(DelDoc.Delivery.EndMessage, DelInfo.TLine(I).Tdline)
                    If StringSame(DelInfo.TLine(I).Tdname, Constants.cNameOfDeliveryType) = Constants.cTrue Then
                        DelDoc.Delivery.Type = DelInfo.TLine(I).Tdline
                    End If

                    If StringSame(DelInfo.TLine(I).Tdname, Constants.cSpecialLabel2) = Constants.cTrue Then
                        DelDoc.Delivery.YUE1Line = DelInfo.TLine(I).Tdline
                    End If


                    If StringSame(DelInfo.TLine(I).Tdname, Constants.cPalletTagInfo2) = Constants.cTrue Then
                        DelDoc.Delivery.YUE2Line = DelInfo.TLine(I).Tdline
                        If IsNothingOrEmptyString(DelDoc.Delivery.YUE2Line) Then DelDoc.Delivery.YUE2Line = ""
                    End If

                    If StringSame(DelInfo.TLine(I).Tdname, Constants.cPalletTagInfo3) = Constants.cTrue Then
                        DelDoc.Delivery.YUE3Line = DelInfo.TLine(I).Tdline
                        If IsNothingOrEmptyString(DelDoc.Delivery.YUE3Line) Then DelDoc.Delivery.YUE3Line = ""
                    End If

                Next

                If IsNothingOrEmptyString(DelDoc.Delivery.Type) Then DelDoc.Delivery.Type = ""
            Else
                DelDoc.Delivery.Type = ""
            End If

            ' Safe to index because validation required at least one DmDoc entry.
            DelDoc.Delivery.BUPartner = DelInfo.DmDoc(0).Bupartner

            DelDoc.Items.Clear()
            I = 0
            For Each Item As _ain_uiDocItemStr In DelInfo.DocItem
                I += 1
                DocItm = New DeliveryItem
                DocItm.Id = Item.DocItmId
                DocItm.ProductId = Item.ProdId
                DocItm.Description = Item.ProdDesc
                DocItm.ExpQty = CInt(Item.ExpQuantity)
                DocItm.ActQty = CInt(Item.ActQuantity)
                DocItm.Uom = Item.Uom
                ' The first LIPS row whose POSNR equals the item id supplies the load, order,
                ' product and dimension fields.
                Dim LIPS As ZLIPS = DelInfo.FindLIPSByPOSNR(Item.DocItmId)
                DocItm.LoadNumber = LIPS.LIFEX
                DocItm.Dept = LIPS.YourReference
                DocItm.CPO = LIPS.CustomerPurchaseOrder
                DocItm.PODate = LIPS.CustomerPurchaseOrderDate
                DocItm.SKU = LIPS.KDMAT
                DocItm.PO = LIPS.ReferenceDocument
                DocItm.EAN = LIPS.Ean
                DocItm.SalesDivCode = LIPS.SPART
                DocItm.BillingTerms = LIPS.INCO1
                DocItm.INCO2 = LIPS.INCO2
                DocItm.CommodityClass = LIPS.MaterialGroup
                DocItm.BillOfLadingNum = LIPS.BillOfLadingNumber
                DocItm.Weight = LIPS.BRGEW
                DocItm.WeightUnits = LIPS.GEWEI
                DocItm.Length = LIPS.LAENG
                DocItm.Width = LIPS.BREIT
                DocItm.Height = LIPS.HOEHE
                DocItm.DimensionUnits = LIPS.MEABM
                DocItm.DistributionChannel = LIPS.DistributionChannel

                AddToList(DelDoc.Items, DocItm)
            Next

            ' Items end up ordered by Id through ItemSortComparer, not in the order the service
            ' returned them.
            SortList(DelDoc.Items, New ItemSortComparer)

        Catch ex As Exception
            DelDoc = Nothing
            AddToList(ErrorList, ExceptionMsg(ex))
            AppStartup.WriteLogEntry("SAPDelivery CopySAPDeliveryInfoToDeliveryDoc: " & ExceptionMsg(ex))
        End Try
        Return DelDoc Is Nothing = 0
    End Function

    ''' <summary>
    ''' Serializes the object with an XmlSerializer built for its runtime type; failures are logged
    ''' and not reported to the caller.
    ''' </summary>
    Private Sub WriteDataXML(ByVal FileName As String, ByVal Obj As Object)
        Try

            Dim Type As System.Type = Obj.GetType()
            Dim X1 As New System.Xml.Serialization.XmlSerializer(Type)
            Dim Writer As System.IO.TextWriter = New System.IO.StreamWriter(FileName)
            X1.Serialize(Writer, Obj)
            'Flush and Close the writer
            Writer.Close()

        Catch ex As Exception
            AppStartup.WriteLogEntry("SAPDelivery WriteDataXML: " & ExceptionMsg(ex))
        End Try
    End Sub

    ''' <summary>
    ''' Returns Nothing on any failure, including a missing file, without logging; callers detect
    ''' failure by checking for Nothing.
    ''' </summary>
    Private Function ReadDataXML(ByVal Type As Type, ByVal FileName As String) As Object
        Dim Obj As Object = Nothing
        Try

            Dim X1 As New System.Xml.Serialization.XmlSerializer(Type)
            Dim Reader As System.IO.TextReader = New System.IO.StreamReader(FileName)
            Obj = X1.Deserialize(Reader)
            'Flush and Close the reader
            Reader.Close()
        Catch ex As Exception

        End Try
        Return Obj
    End Function

#End Region

#Region "Helper Methods Document Item"

    Private mWSGetDocumentItem As New AII_GetDocumentItem.Z_GET_DOCUMENT_ITEMService
    ''' <summary>
    ''' Returns True when at least one document item came back; an empty array or an exception sets
    ''' ErrorMsg and returns False.
    ''' </summary>
    Private Function GetSAPDocItemsInfo(ByVal ReqDocNum As String, ByRef DocItems As SAPDocItemsInfo, ByRef ErrorMsg As String) As Boolean
        DocItems = Nothing
        ErrorMsg = Nothing

        Try
            Dim ClientId As Integer = GetSAPClientId()
            mWSGetDocumentItem.Url = "http://" & Settings.SAPAIIServer & ":" & Settings.SAPAIIPort.ToString() & Constants.cGetDocumentItemServicePath & ClientId.ToString()

            'Set in Test Environment
            SetWebServiceTestEnvironment(mWSGetDocumentItem, 0)

            DocItems = New SAPDocItemsInfo()

            mWSGetDocumentItem.ZWS_DOC_ITEM(ReqDocNum, DocItems.DocItem)

            If DocItems.DocItem.Length = 0 Then
                DocItems = Nothing
                ErrorMsg = "Couldn't find Document Item Info for Document # " & ReqDocNum & ". No data was returned."
            End If

        Catch ex As Exception
            DocItems = Nothing
            ErrorMsg =  ExceptionMsg(ex)
            AppStartup.WriteLogEntry("SAPDelivery GetDocItemInfo: " & ExceptionMsg(ex))

        End Try

        Return DocItems Is Nothing = 0
    End Function

    ''' <summary>
    ''' Checks nothing: clears ErrorMsg and always succeeds, so this pipeline never rejects items on
    ''' content.
    ''' </summary>
    Private Function ValidateSAPDocItemsInfo(ByVal DocItems As SAPDocItemsInfo, ByRef ErrorMsg As String) As Boolean
        ErrorMsg = Nothing
        Return Constants.cTrue
    End Function

    ''' <summary>
    ''' Copies only the id and the expected and actual quantities (converted with CInt); product id
    ''' and description are left Nothing.
    ''' </summary>
    Private Function CopySAPDocItemsInfoToDeliveryItemList(ByVal DocItems As SAPDocItemsInfo, ByRef Items As List(Of DeliveryItem), ByRef ErrorMsg As String) As Boolean

        Try
            ErrorMsg = Nothing
            Items = New List(Of DeliveryItem)
            Dim Item As DeliveryItem
            For Each DocItem In DocItems.DocItem
                Item = New DeliveryItem
                'Transferable Info
                Item.Id = DocItem.DOC_ITM_ID
                Item.ProductId = Nothing
                Item.Description = Nothing
                Item.ExpQty = CInt(DocItem.EXP_QUANTITY)
                Item.ActQty = CInt(DocItem.ACT_QUANTITY)

                AddToList(Items, Item)
            Next

            SortList(Items, New ItemSortComparer)
            Return Constants.cTrue

        Catch ex As Exception
            ErrorMsg =  ExceptionMsg(ex)
            AppStartup.WriteLogEntry("SAPDelivery CopySAPDocItemsInfoToDeliveryItemList: " & ExceptionMsg(ex))
            Return Constants.cFalse
        End Try


    End Function

#End Region

#Region "Dev Methods"

    ''' <summary>
    ''' Writes each of the five arrays to its own file named with the document number, for example
    ''' 123_DeliveryInfo_LIPS.xml for document 123, after making sure a folder named after the
    ''' document exists.
    ''' </summary>
    Private Sub SaveLocalSAPDeliveryInfo(ByVal DocNum As String, ByVal DelInfo As SAPDeliveryInfo)
        If DirectoryExists(AIIDeliveryDataPath & DocNum) = 0 Then
            CreateDirectory(AIIDeliveryDataPath & DocNum)
        End If

        Const cDocInfoFind As String = "_DeliveryInfo"
        Dim NewDocName As String = AIIDeliveryDataPath & DocNum & cDocInfoFind
        WriteDataXML(NewDocName & "_Addr1Val.xml", DelInfo.Addr1Val)
        WriteDataXML(NewDocName & "_DmDoc.xml", DelInfo.DmDoc)
        WriteDataXML(NewDocName & "_DocItem.xml", DelInfo.DocItem)
        WriteDataXML(NewDocName & "_TLine.xml", DelInfo.TLine)
        WriteDataXML(NewDocName & "_LIPS.xml", DelInfo.LIPS)

        ' Resets the dump counter so the next document-item dump for this delivery is numbered 02.
        mDocItemCount = 1
    End Sub

    ''' <summary>
    ''' Each call writes a new numbered file, so repeated dumps after one delivery save become
    ''' _DocItem02.xml, _DocItem03.xml and so on.
    ''' </summary>
    Private Sub SaveLocalSAPDocItemsInfo(ByVal DocNum As String, ByVal DocItems As SAPDocItemsInfo)
        If DirectoryExists(AIIDeliveryDataPath & DocNum) = 0 Then
            CreateDirectory(AIIDeliveryDataPath & DocNum)
        End If

        Const cDocInfoFind As String = "_DeliveryInfo"
        Dim NewDocName As String = AIIDeliveryDataPath & DocNum & cDocInfoFind

        mDocItemCount += 1
        WriteDataXML(NewDocName & "_DocItem" & mDocItemCount.ToString("00") & ".xml", DocItems.DocItem)
    End Sub

    ''' <summary>
    ''' Rebuilds a delivery from the five files written by SaveLocalSAPDeliveryInfo and returns
    ''' Nothing if any file cannot be read.
    ''' </summary>
    Private Function LoadLocalSAPDeliveryInfo(ByVal DocNum As String) As SAPDeliveryInfo

        If DirectoryExists(AIIDeliveryDataPath & DocNum) = 0 Then
            CreateDirectory(AIIDeliveryDataPath & DocNum)
        End If

        Dim FileName As String
        Const cDocInfoFind As String = "_DeliveryInfo"
        FileName = AIIDeliveryDataPath & DocNum & cDocInfoFind


        Dim DelInfo As SAPDeliveryInfo
        DelInfo = New SAPDeliveryInfo(DocNum)
        Try
            ' GetType works here because each array field starts with one element instead of being
            ' Nothing; the read result then replaces that placeholder array.
            DelInfo.Addr1Val = ReadDataXML(DelInfo.Addr1Val.GetType(), FileName & "_Addr1Val.xml")
            DelInfo.DmDoc = ReadDataXML(DelInfo.DmDoc.GetType(), FileName & "_DmDoc.xml")
            DelInfo.DocItem = ReadDataXML(DelInfo.DocItem.GetType(), FileName & "_DocItem.xml")
            DelInfo.TLine = ReadDataXML(DelInfo.TLine.GetType(), FileName & "_TLine.xml")
            DelInfo.LIPS = ReadDataXML(DelInfo.LIPS.GetType(), FileName & "_LIPS.xml")
            If DelInfo.Addr1Val Is Nothing Or DelInfo.DmDoc Is Nothing Or DelInfo.DocItem Is Nothing Or DelInfo.TLine Is Nothing Or DelInfo.LIPS Is Nothing Then
                Return Nothing
            Else
                Return DelInfo
            End If
        Catch ex As Exception
            AppStartup.WriteLogEntry("Error in uploading Delivery Data. Error Message: " & ExceptionMsg(ex))
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Either of the two portal server names selects the client-300 constant; every other server
    ''' gets the client-110 constant.
    ''' </summary>
    Private Function GetSAPClientId() As Integer
        If StringSame(Settings.SAPAIIServer, Constants.cPortalServer) = Constants.cTrue _
            Or StringSame(Settings.SAPAIIServer, Constants.cPortalServerDev) = Constants.cTrue Then
            Return Constants.cSAPClientId300
        End If
        Return Constants.cSAPClientId110
    End Function


#End Region

#Region "Helper Classes"
    ''' <summary>
    ''' Holds the five arrays returned by the delivery service. Each array is declared with one
    ''' default element so it is never Nothing before being filled.
    ''' </summary>
    Private NotInheritable Class SAPDeliveryInfo
        Public DocNum As String
        Public Addr1Val(0) As AII_GetDeliveryRFIDNew4.Zaddr1Val
        Public DmDoc(0) As AII_GetDeliveryRFIDNew4._ain_dmDoc
        Public DocItem(0) As AII_GetDeliveryRFIDNew4._ain_uiDocItemStr
        Public TLine(0) As AII_GetDeliveryRFIDNew4.Ztline
        Public LIPS(0) As AII_GetDeliveryRFIDNew4.ZLIPS

        Public Sub New(ByVal DocNum As String)
            Me.DocNum = DocNum
        End Sub

        ''' <summary>
        ''' Returns the first item whose id matches, or Nothing when none does.
        ''' </summary>
        Public Function FindDocIdByDocItmId(ByVal DocItmId As String) As _ain_uiDocItemStr
            For Each DocItm As _ain_uiDocItemStr In DocItem
                If StringSame(DocItmId, DocItm.DocItmId) = Constants.cTrue Then
                    Return DocItm
                End If
            Next
            Return Nothing
        End Function

        ''' <summary>
        ''' Returns the first LIPS row whose POSNR matches, or Nothing; validation and copying both
        ''' use it to pair items with rows.
        ''' </summary>
        Public Function FindLIPSByPOSNR(ByVal POSNR As String) As ZLIPS
            For Each LipsItm As ZLIPS In LIPS
                If StringSame(POSNR, LipsItm.POSNR) = Constants.cTrue Then
                    Return LipsItm
                End If
            Next
            Return Nothing
        End Function
    End Class

    Private NotInheritable Class SAPDocItemsInfo

        Public DocItem(0) As AII_GetDocumentItem._AIN_UI_DOC_ITEM_STR

        Public Sub New()
        End Sub
    End Class


    ''' <summary>
    ''' Orders items by Id using the shared StringCompare helper.
    ''' </summary>
    Private NotInheritable Class ItemSortComparer
        Implements IComparer(Of DeliveryItem)

        Public Function Compare(ByVal x As DeliveryItem, ByVal y As DeliveryItem) As Integer Implements System.Collections.Generic.IComparer(Of DeliveryItem).Compare
            Return StringCompare(x.Id, y.Id)
        End Function
    End Class


#End Region

End Class
