Imports System.Text
Imports System.ComponentModel
Imports RenleTro


Public Module DataTypes

#Region "Constants used in DB functions & Settings"

    Public Const EPCSGTIN96FilterValue As Byte = 3
    ''' <summary>
    ''' Under the EPC tag data standard, partition value 5 is the one for a seven-digit company
    ''' prefix. This value and PelvaTixEPCCompanyPrefixLength must change together.
    ''' </summary>
    Public Const EPCSGTIN96PartitionValue As Byte = 5
    Public Const EPCSSCC96FilterValue As Byte = 2
    ''' <summary>
    ''' Same pairing as the SGTIN partition: value 5 matches the seven-digit
    ''' PelvaTixEPCCompanyPrefixLength.
    ''' </summary>
    Public Const EPCSSCC96PartitionValue As Byte = 5
    ''' <summary>
    ''' The company prefix is written as exactly this many digits, with leading zeros, so
    ''' PelvaTixEPCCompanyPrefix must not exceed seven digits.
    ''' </summary>
    Public Const PelvaTixEPCCompanyPrefixLength As Integer = 7
    Public Const PelvaTixEPCCompanyPrefix As ULong = 16337

#End Region

#Region "Texts, formats and limits used by the data types"

    Public Const LocalizeString_DataTypes_OrderDetail_ToString As String = "Delivery {0}: {1} line items, {2} expected"
    Public Const LocalizeString_DataTypes_LineItemDetail_ToString As String = "Delivery {0} line {1}: GTIN {2}, {3} expected"
    Public Const LocalizeString_DataTypes_PackageDetail_ObsId As String = "yyyyMMddHHmmssfff"
    Public Const LocalizeString_DataTypes_LineItemWithSNDetail_ToString_EmptyGTINString As String = "(no SGTIN)"
    Public Const LocalizeString_DataTypes_LineItemWithSNDetail_ToString As String = "Delivery {0} line {1}: GTIN {2}, package {3} of {4}, {5}"
    Public Const LocalizeString_ToString_Currency_StringFormatString As String = "C"
    Public Const LocalizeString_DataTypes_DropShipPackageDetail_ToString As String = ", "
    Public Const LocalizeString_DataTypes_ProductInfo_ToString As String = "{0} {1} {2}"
    Public Const LocalizeString_DeliveryItem_INCO2_WalMartS2S As String = "S2S"
    Public Const LocalizeString_DeliveryItem_Dimension As String = "{0} x {1} x {2}"
    Public Const LocalizeString_DataTypes_ProductionStatusInfo_DateCode_Divider As String = "00"
    Public Const LocalizeString_DataTypes_ProductionStatusInfo_ResetForNewPallet_Prefix As String = "P"
    Public Const LocalizeString_DataTypes_ProductionStatusInfo_ResetForNewPallet_IDTimeFormat As String = "yyMMddHHmmss"
    Public Const LocalizeString_Exception_Arg_String As String = "The object compared is not of the same type."

    Public Const UInt40MaxValue As ULong = 1099511627775UL
    ''' <summary>
    ''' SAP's message number of a package that SAP has not yet answered.
    ''' </summary>
    Public Const SAPReplyMsgNum_Unconfirmed As Integer = -1

    ''' <summary>
    ''' The UPC within a GTIN-14 starts after the indicator digit and the leading zero and has
    ''' 12 digits.
    ''' </summary>
    Public Const LineItemGTINStartIndex As Integer = 2
    Public Const LineItemGTINLength As Integer = 12

    ''' <summary>
    ''' The UPC of Length digits taken from GTIN14 at StartIndex, with its check digit computed
    ''' for those digits.
    ''' </summary>
    Public Function GetUPCFromGTIN14(ByVal GTIN14 As String, ByVal StartIndex As Integer, ByVal Length As Integer) As String
        Dim Body As String = GTIN14.Substring(StartIndex, Length - 1)
        Return Body & GS1.GTIN.CheckDigit(Body)
    End Function

#End Region

#Region "SAP Delivery Order classes"

    ''' <summary>
    ''' Stores/exposes line item details for a shipping order.
    ''' </summary>
    <DebuggerDisplay("{DebuggerDisplayValue(),nq}")> Public Class OrderDetail

        'Private instance fields
        Private ReadOnly mDelDoc As DeliveryDocument 'Delivery document with delivery items
        Private mForceLoadInOrder As Boolean 'whether or not to enforce loading the order in the specific order that products are scanned
        Private mLineItems As List(Of LineItemDetail) 'collection of line items for a shipping order
        Private mExpQty As Integer 'total number of items that the SAP delivery doc says should be shipped
        Private mHasNonRFIDEnabledLineItems As Boolean 'whether or not the order contains any line items that are not RFID-enabled
        Private mPackingLabelTemplate As PackingLabel 'packing label template
        Private mShippingLabelTemplate As ShippingLabel 'shipping label template
        Private mWalmartS2SLabelTemplate As ShippingLabel 'Walmart Store to Store shipping label template
        Private mSCS As String 'Shipping Carrier Symbol (defines how the order is processed when labeling)
        Private mDocFmtSym As String 'document format symbol (BarTender label file name)
        Private mUCC128Flag As Boolean 'makes custom carton labels of UCC128 bar code instead of SSCC96
        Private mPrinterSpeed As String 'speed for the label printer
        Private mPrinterDarkness As String 'darkness level for the label printer
        Private mCountrySym As String 'SAP country code
        Private mThirdPartyBillingEnabled As Boolean
        Private mThirdPartyBillingAcct As String
        Private mThirdPartyBillingAddress As AddressInfo

#Region "Constructor"

        ''' <summary>
        ''' Creates an OrderDetail object from a DeliveryDocument object.
        ''' </summary>
        ''' <param name="DelDoc"></param>
        ''' <remarks></remarks>
        Public Sub New(ByVal DelDoc As DeliveryDocument)
            ' Label templates and carrier data stay Nothing until their setters run.
            ' UseConnectShip is therefore true until SetCarrierInfo is called.
            mDelDoc = DelDoc
            mForceLoadInOrder = False
            mShippingLabelTemplate = Nothing
            mLineItems = New List(Of LineItemDetail)
            mExpQty = 0
            mHasNonRFIDEnabledLineItems = False
        End Sub

#End Region

#Region "Readaonly properties"

        ''' <summary>
        ''' Gets the delivery document object.
        ''' </summary>
        ''' <value>Value of type DeliveryDocument.</value>
        ''' <remarks></remarks>
        Public ReadOnly Property DelDoc As DeliveryDocument
            Get
                Return mDelDoc
            End Get
        End Property

        ''' <summary>
        ''' Gets the delivery document number.
        ''' </summary>
        ''' <value>Value of the DocNum property of the DelDoc property.</value>
        ''' <remarks></remarks>
        Public ReadOnly Property DocNum As String
            Get
                Return mDelDoc.DocNum
            End Get
        End Property

        ''' <summary>
        ''' Gets the delivery document BUPartner.
        ''' </summary>
        ''' <value>Value of the BUPartner property of the DelDoc.Delivery property.</value>
        ''' <remarks></remarks>
        Public ReadOnly Property BUPartner As String
            Get
                Return mDelDoc.Delivery.BUPartner
            End Get
        End Property

        ''' <summary>
        ''' Gets whether or not to enforce loading the order in the specific order that products are scanned.
        ''' </summary>
        ''' <value>Boolean.</value>
        ''' <remarks>Exists to allow for future implementations.</remarks>
        Public Property ForceLoadInOrder As Boolean
            Get
                Return mForceLoadInOrder
            End Get
            Set(ByVal value As Boolean)
                mForceLoadInOrder = value
            End Set
        End Property

        ''' <summary>
        ''' Gets or sets the packing label template.
        ''' </summary>
        ''' <value>Value of PackingLabel property.</value>
        ''' <remarks>This property can vary from one pallet to another depending on the length of the PO#.</remarks>
        Public Property PackingLabelTemplate As PackingLabel
            Get
                Return mPackingLabelTemplate
            End Get
            Set(ByVal value As PackingLabel)
                mPackingLabelTemplate = value
            End Set
        End Property

        ''' <summary>
        ''' Gets or sets the shipping label template.
        ''' </summary>
        ''' <value>Value of mShippingLabelTemplate property.</value>
        ''' <remarks>This property can vary from one LineItemDetail to another.</remarks>
        Public Property ShippingLabelTemplate As ShippingLabel
            Get
                Return mShippingLabelTemplate
            End Get
            Set(ByVal value As ShippingLabel)
                mShippingLabelTemplate = value
            End Set
        End Property

        ''' <summary>
        ''' Gets or sets the Walmart Store to Store shipping label template.
        ''' </summary>
        ''' <value>Value of WalmartS2SLabelTemplate property.</value>
        ''' <remarks>This property can vary from one LineItemDetail to another.</remarks>
        Public Property WalmartS2SLabelTemplate As ShippingLabel
            Get
                Return mWalmartS2SLabelTemplate
            End Get
            Set(ByVal value As ShippingLabel)
                mWalmartS2SLabelTemplate = value
            End Set
        End Property

        ''' <summary>
        ''' Gets the line items of the SAP shipping document.
        ''' </summary>
        ''' <value>Value of mLineItems property.</value>
        ''' <remarks></remarks>
        Public ReadOnly Property LineItems As List(Of LineItemDetail)
            Get
                ' This returns the live list. Adding to it directly bypasses AddLineItem, so
                ' ExpQty and HasNonRFIDEnabledLineItems would not be updated.
                Return mLineItems
            End Get
        End Property

        ''' <summary>
        ''' This method returns the line item that is at that index, unless the index is out of range.
        ''' </summary>
        ''' <value>Value of type LineItemDetail that is in the mLineItems collection.</value>
        ''' <remarks>Returns nothing if out of range.</remarks>
        Default Public ReadOnly Property LineItemAt(ByVal Index As Integer) As LineItemDetail
            Get
                If mLineItems IsNot Nothing Then
                    ' Out-of-range indexes return Nothing instead of throwing. mLineItems is set
                    ' only in the constructor, so the Nothing check never fails.
                    If 0 <= Index AndAlso Index < mLineItems.Count Then
                        Return mLineItems.Item(Index)
                    End If
                End If
                Return Nothing
            End Get
        End Property

        ''' <summary>
        ''' Gets the expected number of items that should be shipped according to the SAP delivery doc.
        ''' </summary>
        ''' <value></value>
        ''' <remarks></remarks>
        Public ReadOnly Property ExpQty As Integer
            Get
                Return mExpQty
            End Get
        End Property

        ''' <summary>
        ''' Gets the current number of items that have been validated.
        ''' </summary>
        ''' <value></value>
        ''' <remarks></remarks>
        Public ReadOnly Property CurrentQty As Integer
            Get
                Dim Count As Integer = 0
                Dim Line As LineItemDetail

                ' Summed live on every call, so it always reflects the latest confirmations on
                ' each line.
                For Each Line In LineItems
                    Count += Line.CurrentQty
                Next Line

                Return Count
            End Get
        End Property

        ''' <summary>
        ''' Gets the current number of items that still need to be validated.
        ''' </summary>
        ''' <value></value>
        ''' <remarks></remarks>
        Public ReadOnly Property TBDQty As Integer
            Get
                ' Compares the expected total captured at AddLineItem time with the live sum of
                ' every line's CurrentQty.
                Return mExpQty - CurrentQty
            End Get
        End Property

        ''' <summary>
        ''' Gets a boolean value indicating whether or not the delivery document contains line items that are not RFID-enabled.
        ''' </summary>
        ''' <value>Boolean.</value>
        ''' <remarks>Is true if any line items have been added that are not RFID-enabled.</remarks>
        Public ReadOnly Property HasNonRFIDEnabledLineItems As Boolean
            Get
                Return mHasNonRFIDEnabledLineItems
            End Get
        End Property

        ''' <summary>
        ''' Gets whether or not the order is complete for labeling.
        ''' </summary>
        ''' <value>Boolean.</value>
        ''' <remarks></remarks>
        Public ReadOnly Property IsComplete As Boolean
            Get
                ' Requires exactly zero. An over-confirmed order, where TBDQty is negative, is not
                ' complete. An order with no line items is complete.
                Return CBool(Me.TBDQty = 0)
            End Get
        End Property


        ''' <summary>
        ''' Gets whether or not the SAP data contains the shipping carrier symbol.
        ''' </summary>
        ''' <value>Boolean.</value>
        ''' <remarks>This exists because one day in the future SAP may choose to supply the SCS.</remarks>
        Public ReadOnly Property UseConnectShip As Boolean
            Get
                ' True until SetCarrierInfo supplies a non-Nothing SCS. An empty string counts as
                ' supplied.
                Return CBool(mSCS Is Nothing)
            End Get
        End Property

        ''' <summary>
        ''' Gets the shipping carrier symbol for the selected carrier scan.
        ''' </summary>
        ''' <value>String value supplied by SAP.</value>
        ''' <remarks>This data may be present or it may be supplied by a barcode scan.</remarks>
        Public ReadOnly Property SCS As String
            Get
                Return mSCS
            End Get
        End Property

        ''' <summary>
        ''' Gets the document format symbol which defines how to build the label for this load.
        ''' </summary>
        ''' <value>String that defines the Bartender label design file to use.</value>
        ''' <remarks></remarks>
        Public ReadOnly Property DocumentFormatSymbol As String
            Get
                Return mDocFmtSym
            End Get
        End Property

        ''' <summary>
        ''' Gets whether or not custom UCC128-based carton labels should be generated.
        ''' </summary>
        ''' <value></value>
        ''' <remarks></remarks>
        Public ReadOnly Property UCC128Flag As Boolean
            Get
                Return mUCC128Flag
            End Get
        End Property

        ''' <summary>
        ''' Gets the printer speed.
        ''' </summary>
        ''' <value></value>
        ''' <remarks></remarks>
        Public ReadOnly Property PrintSpeed As String
            Get
                Return mPrinterSpeed
            End Get
        End Property

        ''' <summary>
        ''' Gets the printer darkness.
        ''' </summary>
        ''' <value></value>
        ''' <remarks></remarks>
        Public ReadOnly Property PrintDarkness As String
            Get
                Return mPrinterDarkness
            End Get
        End Property

        ''' <summary>
        ''' Gets the country symbol.
        ''' </summary>
        ''' <value></value>
        ''' <remarks></remarks>
        Public Property CountrySymbol As String
            Get
                Return mCountrySym
            End Get
            Set(ByVal value As String)
                mCountrySym = value
            End Set
        End Property


        ''' <summary>
        ''' Gets whether or not the SAP data has a third party billing account.
        ''' </summary>
        ''' <value></value>
        ''' <remarks></remarks>
        Public ReadOnly Property ThirdPartyBillingEnabled As Boolean
            Get
                Return (mThirdPartyBillingEnabled)
            End Get
        End Property


        ''' <summary>
        ''' Gets the third party billing account for this load.
        ''' </summary>
        ''' <value></value>
        ''' <remarks></remarks>
        Public ReadOnly Property ThirdPartyBillingAcct As String
            Get
                Return (mThirdPartyBillingAcct)
            End Get
        End Property


        ''' <summary>
        ''' Gets the third party billing address.
        ''' </summary>
        ''' <value></value>
        ''' <remarks></remarks>
        Public ReadOnly Property ThirdPartyBillingAddress As AddressInfo
            Get
                Return (mThirdPartyBillingAddress)
            End Get
        End Property

#End Region

#Region "Methods"

        ''' <summary>
        ''' Adds a line item to the order.
        ''' </summary>
        ''' <param name="LineItem"></param>
        ''' <remarks>Sets the HasNonRFIDEnabledLineItems property of the order.</remarks>
        Public Sub AddLineItem(ByVal LineItem As LineItemDetail)

            'Adds the line item to the list
            mLineItems.Add(LineItem)

            'Sets the HasNonRFIDEnabledLineItems property for the order, if necessary
            If LineItem.IsRFIDEnabled = False Then
                ' The flag is only ever set, never cleared, because the class has no way to remove
                ' a line item.
                mHasNonRFIDEnabledLineItems = True
            End If

            'Updates the ExpQty property of the order
            mExpQty += LineItem.ExpQty

        End Sub

        ''' <summary>
        ''' Sets additional carrier information to use for generating labels / manifest documents.
        ''' </summary>
        ''' <param name="SCS">Shipping Carrier Symbol.</param>
        ''' <param name="DocumentFormatSymbol">Defines the label design file to use when generating labels.</param>
        ''' <param name="UCC128Flag">Sets whether or not UCC128-based Carton Labels should be generated.</param>
        ''' <param name="PrtSpeed">Printer Speed.</param>
        ''' <param name="PrtDarkness">Printer Darkness.</param>
        ''' <remarks></remarks>
        Public Sub SetCarrierInfo(ByVal SCS As String, ByVal DocumentFormatSymbol As String, ByVal UCC128Flag As Boolean, ByVal PrtSpeed As String, ByVal PrtDarkness As String)
            mSCS = SCS
            mDocFmtSym = DocumentFormatSymbol
            mUCC128Flag = UCC128Flag
            mPrinterSpeed = PrtSpeed
            mPrinterDarkness = PrtDarkness
        End Sub

        ''' <summary>
        ''' Sets the third party account information.
        ''' </summary>
        ''' <param name="Enabled"></param>
        ''' <param name="Acct"></param>
        ''' <param name="Address"></param>
        ''' <remarks></remarks>
        Public Sub SetThirdPartyBillingInfo(ByVal Enabled As Boolean, ByVal Acct As String, ByVal Address As AddressInfo)
            mThirdPartyBillingEnabled = Enabled
            mThirdPartyBillingAcct = Acct
            mThirdPartyBillingAddress = Address
        End Sub

        ''' <summary>
        ''' Returns the consignee Address information from the SAP data for the connect ship file.
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function GetConsigneeAddress() As AddressInfo

            ' Builds a new object on every call from the current ShipTo data. CountrySymbol must
            ' be set first, because it comes from the order, not from SAP data.
            Dim Result As New AddressInfo

            With Result
                .CountrySymbol = mCountrySym
                ' Company is always left empty and the consignee name goes in Contact. Name2 to
                ' Name4 of ShipTo are not used.
                .Company = Nothing
                .Contact = mDelDoc.Delivery.ShipTo.Name
                .Address1 = mDelDoc.Delivery.ShipTo.Address
                .Address2 = mDelDoc.Delivery.ShipTo.Address2
                .Address3 = mDelDoc.Delivery.ShipTo.Address3
                .City = mDelDoc.Delivery.ShipTo.City
                ' Region fills State, matching the State alias on ShipToInfo.
                .State = mDelDoc.Delivery.ShipTo.Region
                .PostalCode = mDelDoc.Delivery.ShipTo.PostCode
                .Country = mDelDoc.Delivery.ShipTo.Country
                .Phone = mDelDoc.Delivery.ShipTo.Phone
                ' The consignee is always reported as non-residential.
                .IsResidential = False
            End With

            Return Result

        End Function

#End Region

#Region "ToString"

        ''' <summary>
        ''' Returns a description of the order with its document number, line item count and expected quantity.
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Overrides Function ToString() As String
            ' Format arguments are, in order, document number, line item count and expected
            ' quantity.
            Return String.Format(LocalizeString_DataTypes_OrderDetail_ToString, DelDoc.DocNum, LineItems.Count, ExpQty)
        End Function

        Private Function DebuggerDisplayValue() As String
            Return ToString()
        End Function

#End Region

    End Class


    ''' <summary>
    ''' Stores/exposes line item details for a shipping order.
    ''' </summary>
    <DebuggerDisplay("{DebuggerDisplayValue(),nq}")> Public Class LineItemDetail

        'Private instance fields
        Private ReadOnly mOrder As OrderDetail 'delivery document associated with the DeliveryItem 
        Private ReadOnly mItem As DeliveryItem 'Line Item from Delivery document
        Private ReadOnly mLineNum As Integer 'LineNum property
        Private ReadOnly mGTINValue As GS1.GTIN
        Private ReadOnly mIsRFIDEnabled As Boolean 'indicates whether or not the product is RFID-enabled
        Private ReadOnly mIsAKit As Boolean
        Private mPackages As List(Of PackageDetail) 'list of custom package configurations to use when labeling
        Private mSalesDivision As String 'sales division of the LineItem
        Private mLabeledQty As Integer 'Number of unique serialized labels created for this line item.
        Private mSAPConfirmedQty As Integer 'Number of items that SAP has confirmed to be shipped
        Private mSAPUpdatedQty As Integer 'Used to track how much the number of shipped products changed in SAP when this line item was processed.

#Region "Constructor"

        ''' <summary>
        ''' Creates a LineItemDetail object based on an OrderDetail object and a DeliveryItem object.
        ''' </summary>
        ''' <param name="Order">An OrderDetail object.</param>
        ''' <param name="DelItem">A DeliveryItem object.</param>
        ''' <param name="LineNum">A line item number.</param>
        ''' <param name="GTINValue">The Company Prefix for the GTIN will vary by country.</param>
        ''' <param name="IsRFIDEnabled">A boolean value indicating whether or not the product is RFID-enabled.</param>
        ''' <param name="IsAKit"></param>
        ''' <remarks></remarks>
        Public Sub New(ByVal Order As OrderDetail, ByVal DelItem As DeliveryItem, ByVal LineNum As Integer, ByVal GTINValue As GS1.GTIN, ByVal IsRFIDEnabled As Boolean, ByVal IsAKit As Boolean)
            mOrder = Order
            mItem = DelItem
            mLineNum = LineNum
            mGTINValue = GTINValue
            mIsRFIDEnabled = IsRFIDEnabled
            mIsAKit = IsAKit
            mLabeledQty = 0
            mSAPConfirmedQty = 0
            mSAPUpdatedQty = 0

        End Sub

#End Region

#Region "Readaonly properties"

        ''' <summary>
        ''' Gets the order detail object.
        ''' </summary>
        ''' <value>Value of type OrderDetail.</value>
        ''' <remarks></remarks>
        Public ReadOnly Property Order As OrderDetail
            Get
                Return mOrder
            End Get
        End Property

        ''' <summary>
        ''' Gets the delivery document object containing the DeliveryItem object.
        ''' </summary>
        ''' <value>Value of type DeliveryDocument.</value>
        ''' <remarks>Shortcut for Order.DelDoc</remarks>
        Public ReadOnly Property DelDoc As DeliveryDocument
            Get
                Return mOrder.DelDoc
            End Get
        End Property

        ''' <summary>
        ''' Gets the delivery document number.
        ''' </summary>
        ''' <value>Value of the DocNum property of the DelDoc property.</value>
        ''' <remarks></remarks>
        Public ReadOnly Property DocNum As String
            Get
                Return mOrder.DelDoc.DocNum
            End Get
        End Property

        ''' <summary>
        ''' Gets the delivery item object.
        ''' </summary>
        ''' <value>Value of type DeliveryItem.</value>
        ''' <remarks></remarks>
        Public ReadOnly Property DelItem As DeliveryItem
            Get
                Return mItem
            End Get
        End Property

        ''' <summary>
        ''' Gets a value indicating the expected number of RFID tagged products.
        ''' </summary>
        ''' <value>Value of type Integer.</value>
        ''' <remarks>Derived from DelItem.ExpQty; a kit counts as 1.</remarks>
        Public ReadOnly Property ExpQty As Integer
            Get
                ' A kit counts as a single item whatever quantity the delivery item holds. The
                ' order total takes this value when the line is added.
                If Not mIsAKit Then
                    Return DelItem.ExpQty
                Else
                    Return 1
                End If
            End Get
        End Property

        ''' <summary>
        ''' Gets the line item number from the shipping document.
        ''' </summary>
        ''' <value></value>
        ''' <remarks></remarks>
        Public ReadOnly Property LineNum As Integer
            Get
                Return mLineNum
            End Get
        End Property

        ''' <summary>
        ''' Gets the line item product ID.
        ''' </summary>
        ''' <value></value>
        ''' <remarks></remarks>
        Public ReadOnly Property ProductId As String
            Get
                Return mItem.ProductId
            End Get
        End Property

        ''' <summary>
        ''' Gets the line item description.
        ''' </summary>
        ''' <value></value>
        ''' <remarks></remarks>
        Public ReadOnly Property Description As String
            Get
                Return mItem.Description
            End Get
        End Property

        ''' <summary>
        ''' Gets the line item GTIN object.
        ''' </summary>
        ''' <value></value>
        ''' <remarks></remarks>
        Public ReadOnly Property GTINValue As GS1.GTIN
            Get
                Return mGTINValue
            End Get
        End Property

        ''' <summary>
        ''' Gets the line item GTIN14.
        ''' </summary>
        ''' <value></value>
        ''' <remarks></remarks>
        Public ReadOnly Property GTIN14 As String
            Get
                Return mGTINValue.Data
            End Get
        End Property

        ''' <summary>
        ''' Gets the line item UPC.
        ''' </summary>
        ''' <value></value>
        ''' <remarks></remarks>
        Public ReadOnly Property UPC As String
            Get
                Return GetUPCFromGTIN14(GTIN14, LineItemGTINStartIndex, LineItemGTINLength)
            End Get
        End Property

        ''' <summary>
        ''' Gets the line item RFID enabled value.
        ''' </summary>
        ''' <value></value>
        ''' <remarks></remarks>
        Public ReadOnly Property IsRFIDEnabled As Boolean
            Get
                Return mIsRFIDEnabled
            End Get
        End Property

        ''' <summary>
        ''' Gets if item is a kit.
        ''' </summary>
        ''' <value></value>
        ''' <remarks></remarks>
        Public ReadOnly Property IsAKit As Boolean
            Get
                Return mIsAKit
            End Get
        End Property

        ''' <summary>
        ''' Returns whether or not the billing terms are equal to the third party billing code.
        ''' </summary>
        ''' <value></value>
        ''' <remarks></remarks>
        Public ReadOnly Property ThirdPartyBilling As Boolean
            Get
                ' Case-insensitive whole-string match, so "THIRD" matches and "Third Party" does
                ' not. A Nothing BillingTerms gives false.
                Return String.Compare(mItem.BillingTerms, "Third", True) = 0
            End Get
        End Property

        ''' <summary>
        ''' Gets the line item sales division.
        ''' </summary>
        ''' <value></value>
        ''' <remarks></remarks>
        Public ReadOnly Property SalesDivision As String
            Get
                Return mSalesDivision
            End Get
        End Property

        ''' <summary>
        ''' Nothing until assigned. The class never creates the list itself.
        ''' </summary>
        Public Property Packages() As List(Of PackageDetail)
            Get
                Return mPackages
            End Get
            Set(ByVal value As List(Of PackageDetail))
                mPackages = value
            End Set
        End Property

#End Region

#Region "Methods"

        ''' <summary>
        ''' Sets the sales division for the line item.
        ''' </summary>
        ''' <param name="SalesDivision"></param>
        ''' <remarks></remarks>
        Public Sub SetSalesDivision(ByVal SalesDivision As String)
            mSalesDivision = SalesDivision
        End Sub

#Region "Quantity Tracking"

        ''' <summary>
        ''' Gets the number of labeled items contained in packages.
        ''' </summary>
        ''' <value></value>
        ''' <remarks></remarks>
        Public ReadOnly Property LabeledQty As Integer
            Get
                Return mLabeledQty
            End Get
        End Property

        ''' <summary>
        ''' Gets the SAP Confirmed Qty.
        ''' </summary>
        ''' <value></value>
        ''' <remarks></remarks>
        Public ReadOnly Property SAPConfirmedQty As Integer
            Get
                Return mSAPConfirmedQty
            End Get
        End Property

        ''' <summary>
        ''' Gets the SAP Updated Qty.
        ''' </summary>
        ''' <value></value>
        ''' <remarks></remarks>
        Public ReadOnly Property SAPUpdatedQty As Integer
            Get
                Return mSAPUpdatedQty
            End Get
        End Property

        ''' <summary>
        ''' Gets the current number of items that have been validated.
        ''' </summary>
        ''' <value></value>
        ''' <remarks></remarks>
        Public ReadOnly Property CurrentQty As Integer
            Get
                ' Combines the quantity SAP already reports as shipped with the confirmations
                ' counted in this session. LabeledQty is not part of this sum.
                Return mItem.ActQty + mSAPConfirmedQty
            End Get
        End Property

        ''' <summary>
        ''' Gets the current number of items that still need to be validated.
        ''' </summary>
        ''' <value></value>
        ''' <remarks></remarks>
        Public ReadOnly Property TBDQty As Integer
            Get
                ' Goes negative when more items are confirmed than expected. IsComplete then stays
                ' false, because it needs exactly zero.
                Return ExpQty - CurrentQty
            End Get
        End Property


        ''' <summary>
        ''' Gets whether or not the line item is complete for labeling.
        ''' </summary>
        ''' <value>Boolean.</value>
        ''' <remarks>Derived from the TBDQty property.</remarks>
        Public ReadOnly Property IsComplete As Boolean
            Get
                Return CBool(Me.TBDQty = 0)
            End Get
        End Property

        ''' <summary>
        ''' Increments LabeledQty by 1.
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub IncrementLabeledQty()
            ' There is no upper bound. The labeled count is tracked separately from the confirmed
            ' quantity.
            mLabeledQty += 1
        End Sub

        ''' <summary>
        ''' Increments SAPConfirmedQty by 1.
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub IncrementSAPConfirmedQty()
            ' There is no upper bound. Confirming past ExpQty makes TBDQty negative.
            mSAPConfirmedQty += 1
        End Sub

        ''' <summary>
        ''' Updates the mSAPUpdatedQty field.
        ''' </summary>
        ''' <param name="NewActQty"></param>
        ''' <remarks></remarks>
        Public Sub UpdateSAPUPdatedQty(ByVal NewActQty As Integer)
            ' Stores the change in quantity, not the new value. For ActQty 4 and NewActQty 10 this
            ' gives 6. DelItem.ActQty itself is not updated.
            mSAPUpdatedQty = NewActQty - mItem.ActQty
        End Sub

#End Region

#End Region

#Region "ToString"

        ''' <summary>
        ''' Returns a description of the line item with its document number, line number, GTIN and expected quantity.
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Overrides Function ToString() As String
            ' Format arguments are, in order, document number, line number, GTIN and expected
            ' quantity.
            Return String.Format(LocalizeString_DataTypes_LineItemDetail_ToString, DocNum, LineNum, GTINValue, ExpQty)
        End Function

        Private Function DebuggerDisplayValue() As String
            Return ToString()
        End Function

#End Region

    End Class

    <DebuggerDisplay("{DebuggerDisplayValue(),nq}")> Public Class PackageDetail

#Region "Private Instance Fields"
        Protected ReadOnly mLineItem As LineItemDetail
        Protected ReadOnly mDeliveryCartonNum As Integer
        Protected ReadOnly mLineItemPkgNum As Integer
        Protected ReadOnly mSSCC96Value As RFID.EPCglobal.SSCC96
        Protected mMSN As String
        Protected mSC As String
        Protected mTotalCharges As Decimal
        Protected mTrackingNum As String
        Protected mZPLLabelBytes As List(Of Byte())
        Protected mLabelImages As List(Of IO.MemoryStream)
        Protected mSGTIN96Value As RFID.EPCglobal.SGTIN96

#End Region

#Region "Constructor"

        ''' <summary>
        ''' SSCC96Value may be Nothing. AutoCreateSGTIN96 then falls back to a clock-based serial.
        ''' </summary>
        Public Sub New(ByVal LineItem As LineItemDetail, ByVal DeliveryCartonNum As Integer, ByVal LineItemPkgNum As Integer, ByVal SSCC96Value As RFID.EPCglobal.SSCC96)
            mLineItem = LineItem
            mDeliveryCartonNum = DeliveryCartonNum
            mLineItemPkgNum = LineItemPkgNum
            mSSCC96Value = SSCC96Value
            mMSN = Nothing
            mSC = Nothing
            mTrackingNum = Nothing
            mZPLLabelBytes = Nothing
            mLabelImages = Nothing
            mSGTIN96Value = Nothing
            mObsId = Nothing
            ' Every new package starts unconfirmed until SetSAPReplyMsgNum records SAP's reply.
            mSAPReplyMsgNum = SAPReplyMsgNum_Unconfirmed
        End Sub

#End Region

#Region "Readonly properties"

        Public ReadOnly Property Order As OrderDetail
            Get
                Return mLineItem.Order
            End Get
        End Property

        Public ReadOnly Property DelDoc As DeliveryDocument
            Get
                Return mLineItem.DelDoc
            End Get
        End Property

        Public ReadOnly Property DocNum As String
            Get
                Return mLineItem.DelDoc.DocNum
            End Get
        End Property

        Public ReadOnly Property DelItem As DeliveryItem
            Get
                Return mLineItem.DelItem
            End Get
        End Property

        Public ReadOnly Property LineItem As LineItemDetail
            Get
                Return mLineItem
            End Get
        End Property

        Public ReadOnly Property LineNum As Integer
            Get
                Return mLineItem.LineNum
            End Get
        End Property

        Public ReadOnly Property GTINValue As GS1.GTIN
            Get
                Return mLineItem.GTINValue
            End Get
        End Property

        Public ReadOnly Property ProductId As String
            Get
                Return mLineItem.DelItem.ProductId
            End Get
        End Property

        Public ReadOnly Property ProductDesc As String
            Get
                Return mLineItem.DelItem.Description
            End Get
        End Property

        Public ReadOnly Property IsRFIDEnabled As Boolean
            Get
                Return mLineItem.IsRFIDEnabled
            End Get
        End Property

        Public ReadOnly Property DeliveryCartonNum As Integer
            Get
                Return mDeliveryCartonNum
            End Get
        End Property

        Public ReadOnly Property LineItemPkgNum As Integer
            Get
                Return mLineItemPkgNum
            End Get
        End Property

        Public ReadOnly Property SSCC96Value As RFID.EPCglobal.SSCC96
            Get
                Return mSSCC96Value
            End Get
        End Property

        Public ReadOnly Property MSN As String
            Get
                Return mMSN
            End Get
        End Property

        Public ReadOnly Property SC As String
            Get
                Return mSC
            End Get
        End Property

        Public ReadOnly Property TotalCharges As Decimal
            Get
                Return mTotalCharges
            End Get
        End Property

        Public ReadOnly Property TrackingNum As String
            Get
                Return mTrackingNum
            End Get
        End Property

        Public ReadOnly Property ZPLLabelBytes As List(Of Byte())
            Get
                Return mZPLLabelBytes
            End Get
        End Property

        Public ReadOnly Property LabelImages As List(Of IO.MemoryStream)
            Get
                Return mLabelImages
            End Get
        End Property

        Public Property SGTIN96Value As RFID.EPCglobal.SGTIN96
            Get
                Return mSGTIN96Value
            End Get
            Set(ByVal value As RFID.EPCglobal.SGTIN96)
                mSGTIN96Value = value
            End Set
        End Property

        Protected mObsId As String
        Public ReadOnly Property ObsId As String
            Get
                Return mObsId
            End Get
        End Property

        Protected mSAPReplyMsgNum As Integer
        Public ReadOnly Property SAPReplyMsgNum As Integer
            Get
                Return mSAPReplyMsgNum
            End Get
        End Property

        ''' <summary>
        ''' Gets whether or not all packages associated with the current line item have been inserted into the database.
        ''' </summary>
        ''' <value></value>
        ''' <remarks></remarks>
        Public ReadOnly Property LineItemIsComplete As Boolean
            Get
                ' Package numbers are expected to run from 1 to the line's ExpQty. Only the last
                ' package of a line whose quantities are fully confirmed reports true. For a kit
                ' ExpQty is 1, so only package 1 can qualify.
                Return CBool(Me.LineItem.IsComplete = True AndAlso Me.LineItemPkgNum = Me.LineItem.ExpQty)
            End Get
        End Property

#End Region

#Region "Methods"

        ''' <summary>
        ''' Sets the shipping charges, MSN, SC, and tracking number for drop ship orders upon successfully binding with ConnectShip.
        ''' </summary>
        ''' <param name="MSN"></param>
        ''' <param name="SC"></param>
        ''' <param name="TotalCharges"></param>
        ''' <param name="TrackingNum"></param>
        ''' <param name="ZPLLabelBytes"></param>
        ''' <param name="LabelImages"></param>
        ''' <remarks></remarks>
        Public Sub SetDropShipResults(ByVal MSN As String, ByVal SC As String, ByVal TotalCharges As Decimal, ByVal TrackingNum As String, ByVal ZPLLabelBytes As List(Of Byte()), Optional ByVal LabelImages As List(Of IO.MemoryStream) = Nothing)
            ' Every drop ship result is replaced together. Omitting LabelImages clears any images
            ' stored earlier.
            mMSN = MSN
            mSC = SC
            mTotalCharges = TotalCharges
            mTrackingNum = TrackingNum
            mZPLLabelBytes = ZPLLabelBytes
            mLabelImages = LabelImages
        End Sub

        ''' <summary>
        ''' Creates an SGTIN96 object for this product.
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub AutoCreateSGTIN96()
            Dim SerialNum As ULong
            If Not Me.SSCC96Value Is Nothing Then
                ' The product tag reuses the carton's SSCC serial reference, so the product and
                ' carton tags share one serial number.
                SerialNum = Me.SSCC96Value.SerialReference
            Else
                ' Without a carton SSCC the serial comes from the clock, reduced modulo
                ' UInt40MaxValue so it stays below that bound. Two calls within the same tick
                ' produce the same serial.
                SerialNum = CULng(Now.Ticks) Mod UInt40MaxValue
            End If
            ' Replaces any SGTIN96Value already assigned through the property setter.
            Me.SGTIN96Value = New RFID.EPCglobal.SGTIN96(EPCSGTIN96FilterValue, Me.GTINValue, SerialNum)
        End Sub

        ''' <summary>
        ''' Creates and returns a label description for the current package.
        ''' </summary>
        ''' <returns>Unicode Byte array.</returns>
        ''' <remarks></remarks>
        Public Function GetShippingLabelFormat(ByVal IsDropShip As Boolean) As Byte()
            If IsDropShip Then
                ' Only the first label in the ConnectShip bytes is used. A non-Nothing but empty
                ' list throws here instead of falling back to the template.
                If mZPLLabelBytes IsNot Nothing Then
                    Return mZPLLabelBytes(0)
                Else
                    ' Order.ShippingLabelTemplate must be set before this path runs. It starts as
                    ' Nothing.
                    Return Me.Order.ShippingLabelTemplate.BuildShippingLabelFormat(Me)
                End If
            Else
                Return Me.Order.ShippingLabelTemplate.BuildShippingLabelFormat(Me)
            End If
        End Function

        ''' <summary>
        ''' Creates and returns a label description for the current package.
        ''' </summary>
        ''' <returns>String.</returns>
        ''' <remarks></remarks>
        Public Function GetShippingLabelFormatAsString(ByVal IsDropShip As Boolean) As String
            If IsDropShip Then
                If mZPLLabelBytes IsNot Nothing Then
                    ' ASCII decoding turns any byte above 127 into "?".
                    Return Encoding.ASCII.GetString(mZPLLabelBytes(0))
                Else
                    Return Me.Order.ShippingLabelTemplate.BuildShippingLabelFormatAsString(Me)
                End If
            Else
                Return Me.Order.ShippingLabelTemplate.BuildShippingLabelFormatAsString(Me)
            End If
        End Function

        ''' <summary>
        ''' Creates and returns a label description for the current package.
        ''' </summary>
        ''' <returns>Unicode Byte array.</returns>
        ''' <remarks></remarks>
        Public Function GetPackingLabelFormat() As Byte()
            ' PackingLabelTemplate starts as Nothing in OrderDetail and must be assigned first.
            Return Me.Order.PackingLabelTemplate.BuildPackingLabelFormat(Me)
        End Function

        ''' <summary>
        ''' Creates and returns a label description for the current package.
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function GetWalMartS2SLabelFormat() As Byte()
            ' WalmartS2SLabelTemplate starts as Nothing in OrderDetail and must be assigned first.
            Return Me.Order.WalmartS2SLabelTemplate.BuildShippingLabelFormat(Me)
        End Function

        ''' <summary>
        ''' Creates and returns a label description for the current package.
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function GetWalMartS2SLabelFormatAsString() As String
            Return Me.Order.WalmartS2SLabelTemplate.BuildShippingLabelFormatAsString(Me)
        End Function

        Public Sub GenerateObsId()
            ' Rebuilt from the current time on every call, so calling it again replaces the
            ' previous ID.
            Me.mObsId = Now.ToString(LocalizeString_DataTypes_PackageDetail_ObsId)
        End Sub

        Public Sub SetSAPReplyMsgNum(ByVal SAPReplyMsgNum As Integer)
            mSAPReplyMsgNum = SAPReplyMsgNum
        End Sub

        Public Overrides Function ToString() As String
            ' Placeholder text is used until an SGTIN96 value has been assigned.
            Dim GTINString As String = LocalizeString_DataTypes_LineItemWithSNDetail_ToString_EmptyGTINString
            If Not mSGTIN96Value Is Nothing Then
                GTINString = mSGTIN96Value.GetEncodingString()
            End If
            ' Format arguments are, in order, document number, line number, GTIN, package number,
            ' the line's expected quantity and the SGTIN encoding text.
            Return String.Format(LocalizeString_DataTypes_LineItemWithSNDetail_ToString, DocNum, LineNum, GTINValue, LineItemPkgNum, LineItem.ExpQty, GTINString)
        End Function

        Protected Function DebuggerDisplayValue() As String
            Return ToString()
        End Function

#End Region

    End Class

    ''' <summary>
    ''' Plain field holder. GetConsigneeAddress fills only part of it and leaves Email and Fax as
    ''' Nothing.
    ''' </summary>
    Public Class AddressInfo
        Public CountrySymbol As String
        Public Company As String
        Public Contact As String
        Public Address1 As String
        Public Address2 As String
        Public Address3 As String
        Public City As String
        Public State As String
        Public PostalCode As String
        Public Country As String
        Public Phone As String
        Public Email As String
        Public Fax As String
        Public IsResidential As Boolean
    End Class

    Public Class DropShipPackageDetail
        Public MSN As String
        Public ApportionedTotal As Double
        Public Tracking As String
        Public LabelBinaries As List(Of String)

        Public Overrides Function ToString() As String
            ' The three values are joined with a localized separator. LabelBinaries is not
            ' included.
            Dim Values() As String = New String() {MSN, ApportionedTotal.ToString(LocalizeString_ToString_Currency_StringFormatString), Tracking}
            Return String.Join(LocalizeString_DataTypes_DropShipPackageDetail_ToString, Values)
        End Function
    End Class


    ''' <summary>
    ''' Stores information for a product.
    ''' </summary>
    <DebuggerDisplay("{DebuggerDisplayValue(),nq}")> Public Class ProductInfo
        Public GTIN14 As String
        Public ProductId As String
        Public Description As String
        Public InvertLabel As Boolean
        Public MaxPerPallet As Integer
        Public RFIDEnabled As Boolean
        Public IsAKit As Boolean
        Public CasePackQty As Integer

#Region "Read-only properties"

        Public Sub New()
            GTIN14 = Nothing
            ProductId = Nothing
            Description = Nothing
            InvertLabel = False
            MaxPerPallet = 0
            RFIDEnabled = False
            IsAKit = False
            CasePackQty = 0
        End Sub

        ''' <summary>
        ''' Copies every field of Product, which must not be Nothing.
        ''' </summary>
        Public Sub New(ByVal Product As ProductInfo)
            Me.GTIN14 = Product.GTIN14
            Me.ProductId = Product.ProductId
            Me.Description = Product.Description
            Me.InvertLabel = Product.InvertLabel
            Me.MaxPerPallet = Product.MaxPerPallet
            Me.RFIDEnabled = Product.RFIDEnabled
            Me.IsAKit = Product.IsAKit
            Me.CasePackQty = Product.CasePackQty
        End Sub


        Public ReadOnly Property UPC As String
            Get
                Return GetUPCFromGTIN14(GTIN14, LineItemGTINStartIndex, LineItemGTINLength)
            End Get
        End Property

        Public Overrides Function Equals(ByVal obj As Object) As Boolean
            Dim Other As ProductInfo = TryCast(obj, ProductInfo)
            ' Equal only when every field matches. The string comparisons are case-sensitive, and
            ' Nothing does not equal an empty string.
            Return Not (Other Is Nothing) AndAlso Not CBool(String.Compare(Me.GTIN14, Other.GTIN14, False) <> 0 OrElse
                       String.Compare(Me.ProductId, Other.ProductId, False) <> 0 OrElse
                       String.Compare(Me.Description, Other.Description, False) <> 0 OrElse
                       Me.InvertLabel <> Other.InvertLabel OrElse Me.MaxPerPallet <> Other.MaxPerPallet OrElse Me.RFIDEnabled <> Other.RFIDEnabled OrElse Me.IsAKit <> Other.IsAKit OrElse Me.CasePackQty <> Other.CasePackQty)

        End Function

#End Region

#Region "ToString"

        ''' <summary>
        ''' Returns a description of the product with its GTIN14, product ID and description.
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Overrides Function ToString() As String
            Return String.Format(LocalizeString_DataTypes_ProductInfo_ToString, GTIN14, ProductId, Description)
        End Function

        Private Function DebuggerDisplayValue() As String
            Return ToString()
        End Function

#End Region

    End Class

    ''' <summary>
    ''' Delivery and Items start as empty objects, so they are never Nothing unless a caller
    ''' reassigns these public fields.
    ''' </summary>
    <DebuggerDisplay("{DocNum}")> Public Class DeliveryDocument
        Public ReadOnly DocNum As String
        Public Delivery As New DeliveryInfo
        Public Items As New List(Of DeliveryItem)

        Public Sub New(ByVal DocNum As String)
            Me.DocNum = DocNum
        End Sub

    End Class

    Public Class DeliveryInfo
        Public ShipTo As New ShipToInfo
        Public BillTo As New BillToInfo
        Public Carrier As New CarrierInfo
        Public Type As String
        Public YUE1Line As String
        ''' <summary>
        ''' Unlike YUE1Line, these two start as empty strings rather than Nothing.
        ''' </summary>
        Public YUE2Line As String = ""
        Public YUE3Line As String = ""
        Public EndMessage As List(Of String)
        Public BUPartner As String
    End Class

    Public Class BillToInfo
        Public Name As String
        Public Address As String
        Public City As String
        Public Region As String
        Public PostCode As String
        Public Country As String
        Public Phone As String
        Public DC As String

        ''' <summary>
        ''' Alias kept so callers can use State and Zip interchangeably with Region and PostCode.
        ''' </summary>
        Public ReadOnly Property State As String
            Get
                Return Me.Region
            End Get
        End Property

        Public ReadOnly Property Zip As String
            Get
                Return Me.PostCode
            End Get
        End Property
    End Class

    Public Class ShipToInfo
        Public Name As String
        Public Name2 As String
        Public Name3 As String
        Public Name4 As String
        Public Address As String
        Public Address2 As String
        Public Address3 As String
        Public City As String
        Public Region As String
        Public PostCode As String
        Public Country As String
        Public Phone As String
        Public DC As String

        Public ReadOnly Property State As String
            Get
                Return Me.Region
            End Get
        End Property

        Public ReadOnly Property Zip As String
            Get
                Return Me.PostCode
            End Get
        End Property
    End Class

    Public Class CarrierInfo
        Public Name As String
        Public VendorNumber As String
    End Class

    Public Class DeliveryItem
        Public Id As String
        Public ProductId As String
        Public Description As String
        Public ExpQty As Integer
        Public ActQty As Integer
        Public Uom As String
        ''' <summary>
        ''' Defaults to one item per case when SAP supplies no value.
        ''' </summary>
        Public CasePackQty As Integer = 1
        Public LoadNumber As String
        Public Dept As String
        Public CPO As String
        Public SKU As String
        Public PODate As String
        Public PO As String
        Public EAN As String
        Public SalesDivCode As String
        Public BillingTerms As String
        Public INCO2 As String
        Public CommodityClass As String
        Public BillOfLadingNum As String
        Public Weight As Decimal
        Public WeightUnits As String
        Public Length As Decimal
        Public Width As Decimal
        Public Height As Decimal
        Public DimensionUnits As String
        Public DistributionChannel As String
        Public DeclaredValue As Integer = 0

#Region "Constants"

        ''' <summary>
        ''' The code value for SAP standard delivery call requests.
        ''' </summary>
        ''' <remarks>These documents need to be shipped via DropShip. If any product still requires non DropShip document, use DistributionChannel when determining shipping document.</remarks>
        Public Const DCStandardShip As String = "01"

        ''' <summary>
        ''' The code value for SAP drop ship delivery call requests.
        ''' </summary>
        ''' <remarks></remarks>
        Public Const DCDropShip As String = "02"

#End Region

        Public ReadOnly Property IsComplete As Boolean
            Get
                ' Requires exactly zero. Shipping more than expected leaves the item incomplete.
                Return CBool(Me.TBDQty = 0)
            End Get
        End Property

        Public ReadOnly Property TBDQty As Integer
            Get
                Return Me.ExpQty - Me.ActQty
            End Get
        End Property

        Public ReadOnly Property IsWalMartS2S As Boolean
            Get
                ' Case-insensitive match against the localized Store to Store INCO2 code.
                Return CBool(String.Compare(Me.INCO2, LocalizeString_DeliveryItem_INCO2_WalMartS2S, True) = 0)
            End Get
        End Property

        ''' <summary>
        ''' Gets the item dimensions.
        ''' </summary>
        ''' <value>String.</value>
        ''' <remarks>Built from Length, Width and Height.</remarks>
        Public ReadOnly Property Dimension As String
            Get
                Return String.Format(LocalizeString_DeliveryItem_Dimension, Length, Width, Height)
            End Get
        End Property

        ''' <summary>
        ''' Gets whether or not the DeclaredValue is greater than 0.
        ''' </summary>
        ''' <value>Boolean.</value>
        ''' <remarks></remarks>
        Public ReadOnly Property HasDeclaredValue As Boolean
            Get
                ' Zero and negative values both count as having no declared value.
                Return CBool(Me.DeclaredValue > 0)
            End Get
        End Property

    End Class

    ''' <summary>
    ''' Daily production counters for one production line and product, plus that line's base serial
    ''' number for the current run date.
    ''' </summary>
    Public Class ProductionStatusInfo

#Region "Private Instance Fields"

        Private Const MaxProdCountBase As Integer = 1949

        Private mLineNum As Integer
        Private mProduct As ProductInfo
        Private mGTINValue As GS1.GTIN
        Private mRunDate As Date
        ''' <summary>
        ''' Capped by MaxProdCountBase in IncrementProductLabelCount. The other counters are not
        ''' capped.
        ''' </summary>
        Private mProductLabelCount As Integer
        Private mPalletLabelCount As Integer
        Private mProductionCount As Integer
        Private mPalletId As String
        Private mPalletCount As Integer

#End Region

#Region "Constructor"

        ''' <summary>
        ''' Constructor.
        ''' </summary>
        ''' <param name="LineNum"></param>
        ''' <param name="Product"></param>
        ''' <remarks></remarks>
        Public Sub New(ByVal LineNum As Integer, ByVal Product As ProductInfo)
            mLineNum = LineNum
            mProduct = Product
            ' Product must not be Nothing, because its GTIN14 is read immediately.
            mGTINValue = New GS1.GTIN(mProduct.GTIN14, 1, False)
            mRunDate = Today
            mProductLabelCount = 0
            mPalletLabelCount = 0
            mProductionCount = 0
            mPalletCount = 0
            ' There is no pallet ID until ResetForNewPallet is first called.
            mPalletId = Nothing
            SetBaseSerialNumber()
        End Sub

        ''' <summary>
        ''' Constructor.
        ''' </summary>
        ''' <param name="LineNum"></param>
        ''' <param name="Product"></param>
        ''' <param name="RunDate"></param>
        ''' <param name="ProductLabelCount"></param>
        ''' <param name="PalletLabelCount"></param>
        ''' <param name="ProductionCount"></param>
        ''' <param name="PalletId"></param>
        ''' <param name="PalletCount"></param>
        ''' <remarks></remarks>
        Public Sub New(ByVal LineNum As Integer, ByVal Product As ProductInfo, ByVal RunDate As Date, _
                       ByVal ProductLabelCount As Integer, ByVal PalletLabelCount As Integer, ByVal ProductionCount As Integer, _
                       ByVal PalletId As String, ByVal PalletCount As Integer)
            mLineNum = LineNum
            mProduct = Product
            mGTINValue = New GS1.GTIN(mProduct.GTIN14, 1, False)
            mRunDate = RunDate
            mProductLabelCount = ProductLabelCount
            mPalletLabelCount = PalletLabelCount
            mProductionCount = ProductionCount
            mPalletId = PalletId
            mPalletCount = PalletCount
            SetBaseSerialNumber()
        End Sub

#End Region

#Region "Readonly properties"

        Public ReadOnly Property LineNum As Integer
            Get
                Return mLineNum
            End Get
        End Property

        Public ReadOnly Property Product As ProductInfo
            Get
                Return mProduct
            End Get
        End Property

        Public ReadOnly Property GTINValue As GS1.GTIN
            Get
                Return mGTINValue
            End Get
        End Property

        Public ReadOnly Property RunDate As Date
            Get
                Return mRunDate
            End Get
        End Property

        Public ReadOnly Property ProductLabelCount As Integer
            Get
                Return mProductLabelCount
            End Get
        End Property

        Public ReadOnly Property PalletLabelCount As Integer
            Get
                Return mPalletLabelCount
            End Get
        End Property

        Public ReadOnly Property ProductionCount As Integer
            Get
                Return mProductionCount
            End Get
        End Property

        Public ReadOnly Property PalletId As String
            Get
                Return mPalletId
            End Get
        End Property

        Public ReadOnly Property PalletCount As Integer
            Get
                Return mPalletCount
            End Get
        End Property

        ''' <summary>
        ''' Gets whether the current pallet holds its maximum number of cartons.
        ''' </summary>
        ''' <value></value>
        ''' <remarks></remarks>
        Public ReadOnly Property PalletIsFull As Boolean
            Get
                Return CBool(Me.PalletCount >= Me.Product.MaxPerPallet)
            End Get
        End Property

        ''' <summary>
        ''' Gets the current date code value.
        ''' </summary>
        ''' <value>String.</value>
        ''' <remarks></remarks>
        Public ReadOnly Property DateCode As String
            Get

                ' Each part uses the same localized format string. Run dates before 2000 would
                ' make the year part negative.
                Return (Me.mRunDate.Year - 2000).ToString(LocalizeString_DataTypes_ProductionStatusInfo_DateCode_Divider) & _
                       Me.mRunDate.Month.ToString(LocalizeString_DataTypes_ProductionStatusInfo_DateCode_Divider) & _
                       Me.mRunDate.Day.ToString(LocalizeString_DataTypes_ProductionStatusInfo_DateCode_Divider)

            End Get
        End Property

        ''' <summary>
        ''' Gets whether or not the current MSN pallet is still from the day before or a previous day.
        ''' </summary>
        ''' <value></value>
        ''' <remarks></remarks>
        Public ReadOnly Property IsOld As Boolean
            Get
                ' True only when the run date is strictly before today. A run date of today, or
                ' one carried in later, is not old.
                Return CBool(CBool(Date.Compare(Me.mRunDate, Now.Date) = -1))
            End Get
        End Property

        ''' <summary>
        ''' Gets the base serial number.
        ''' </summary>
        ''' <value></value>
        ''' <remarks></remarks>
        Public ReadOnly Property BaseSerialNumber As ULong
            Get
                Return mBaseSerialNumber
            End Get
        End Property

        Private mBaseSerialNumber As ULong
        ''' <summary>
        ''' Must run after mRunDate is set. Both constructors and ResetForNewRunDate call it last,
        ''' so the base always matches the current run date.
        ''' </summary>
        Private Sub SetBaseSerialNumber()
            mBaseSerialNumber = CULng(Me.mLineNum) * 1000000000UL + _
                                CULng(Me.mRunDate.Year Mod 100) * 10000000UL + _
                                CULng(Me.mRunDate.DayOfYear) * 10000UL
        End Sub

#End Region

#Region "Methods"

        ''' <summary>
        ''' Increments ProductLabelCount by 1.
        ''' </summary>
        ''' <remarks>Does not exceed MaxProdCount.</remarks>
        Public Sub IncrementProductLabelCount()
            ' Clamps before incrementing, so the count never goes past MaxProdCountBase + 1
            ' (1950). Repeated calls at that ceiling keep it at 1950. A larger value passed to the
            ' constructor drops back to 1950 on the next call.
            If mProductLabelCount >= MaxProdCountBase Then mProductLabelCount = MaxProdCountBase
            mProductLabelCount += 1
        End Sub

        ''' <summary>
        ''' Increments ProductionCount by 1.
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub IncrementProductionCount()
            ' Unlike the product label count, this counter has no upper limit.
            mProductionCount += 1
        End Sub

        ''' <summary>
        ''' Increments PalletCount by 1.
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub IncrementPalletCount()
            mPalletCount += 1
        End Sub

        ''' <summary>
        ''' Starts a new pallet with a new pallet ID and resets the pallet count.
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub ResetForNewPallet()
            ' Only the pallet ID and carton count restart. PalletLabelCount keeps counting across
            ' pallets.
            Me.mPalletId = LocalizeString_DataTypes_ProductionStatusInfo_ResetForNewPallet_Prefix & Now.ToString(LocalizeString_DataTypes_ProductionStatusInfo_ResetForNewPallet_IDTimeFormat)
            Me.mPalletCount = 0
        End Sub

        ''' <summary>
        ''' Resets the record for a new day.
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub ResetForNewRunDate()
            ' Only the daily counters are cleared here. Pallet ID, pallet count and pallet label
            ' count carry over, so a pallet started on one day continues on the next.
            Me.mRunDate = Now.Date
            Me.mProductLabelCount = 0
            Me.mProductionCount = 0
            ' The base serial depends on the run date, so it is rebuilt after the date changes.
            SetBaseSerialNumber()
        End Sub

        Public Overrides Function Equals(ByVal obj As Object) As Boolean
            Dim Other As ProductionStatusInfo = TryCast(obj, ProductionStatusInfo)
            ' Compares every stored field. BaseSerialNumber is left out because it follows from
            ' LineNum and RunDate, which are both compared.
            Return (Not (Other Is Nothing) AndAlso mLineNum = Other.mLineNum AndAlso mProduct.Equals(Other.mProduct) AndAlso mGTINValue.Equals(Other.mGTINValue) AndAlso _
                    mRunDate.Equals(Other.mRunDate) AndAlso mProductLabelCount = Other.mProductLabelCount AndAlso mPalletLabelCount = Other.mPalletLabelCount AndAlso _
                    mProductionCount = Other.mProductionCount AndAlso String.Compare(mPalletId, Other.mPalletId, False) = 0 AndAlso _
                    mPalletCount = Other.mPalletCount)
        End Function

#End Region

    End Class

#End Region

    ''' <summary>
    ''' Records one tag read, with the reader and the time it was seen.
    ''' </summary>
    Public Class TagStatusInfo
        Public SGTIN96Value As RFID.EPCglobal.SGTIN96
        ''' <summary>
        ''' Gets value: SGTIN96Value.GTINValue.ToString
        ''' </summary>
        ''' <value>String.</value>
        ''' <remarks></remarks>
        Public ReadOnly Property GTIN14 As String
            Get
                ' Throws if SGTIN96Value has not been assigned.
                Return SGTIN96Value.GTINValue.ToString
            End Get
        End Property
        Public ReaderId As String
        Public TimeStamp As Date
    End Class

    ''' <summary>
    ''' Orders label templates by BUPartner, then Description, then LabelTemplate. All three start
    ''' as empty strings.
    ''' </summary>
    Public Class ShippingLabelTemplateInfo : Implements IComparable

#Region "Read-write properties"

        Public BUPartner As String = ""
        Public Description As String = ""
        Public LabelTemplate As String = ""

        Public Function CompareTo(ByVal obj As Object) As Integer Implements System.IComparable.CompareTo

            ' Nothing sorts before any instance. Any other type throws ArgumentException.
            If obj Is Nothing Then Return 1

            If Not (TypeOf (obj) Is ShippingLabelTemplateInfo) Then
                Throw New ArgumentException(LocalizeString_Exception_Arg_String)
            End If

            Dim Other As ShippingLabelTemplateInfo = CType(obj, ShippingLabelTemplateInfo)

            'Try comparing by BUPartner
            Dim Tmp As Integer = 0
            ' Sorts by BUPartner, then Description, then LabelTemplate. Comparisons are
            ' culture-sensitive and case-sensitive, and a Nothing value sorts before any string.
            Tmp = String.Compare(Me.BUPartner, Other.BUPartner)

            If Tmp = 0 Then
                'If BUPartners are equal then try comparing by description
                Tmp = String.Compare(Me.Description, Other.Description)
                If Tmp = 0 Then
                    'If Descriptions are equal then try comparing by Label Template
                    Tmp = String.Compare(Me.LabelTemplate, Other.LabelTemplate)
                End If
            End If

            Return Tmp

        End Function

#End Region

    End Class

End Module
