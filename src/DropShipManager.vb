Imports Holders

Public Class DropShipManager

    Private Const DROP_SHIP_SALES_DIVISION As String = "PELVATIX"
    Private _initialized As Boolean
    Private m_ConnectShipManager As ConnectShipManager
    Private m_ShippingCodeDb As DBManager
    Private m_ShippingDb As DBManager2
    Private m_bInBatchMode As Boolean
    Private m_ShippingLabels As List(Of List(Of System.IO.MemoryStream))

    '---------------------------------------------------------------------------------
    ' IsInitialized -- Indicates whether the class is usable.
    '---------------------------------------------------------------------------------

    Public Sub New()
        _initialized = False
    End Sub
    Public ReadOnly Property IsInitialized() As Boolean
        Get
            Return _initialized
        End Get
    End Property

    '----------------------------------------------------------------------------
    ' CarrierIsDefined
    '
    ' Checks the BRIRONO.dbo.Carriers table to verify existance of a ConnectShip ready carrier.
    ' Queries on the VendorNumber which expected to be set by ConnectShip when the carrier 
    ' is ready to use.
    '
    ' Entry:	VendorNumber - the vendor number to use for database lookup in BRIRONO.dbo.Carriers.
    '
    ' Exit:		returns True if carrier defined and vendor number set.
    '           returns False if carrier is not defined in the Carriers table.
    '           returns False in case of error.
    '
    '----------------------------------------------------------------------------

    Public Function CarrierIsDefined(ByVal VendorNumber As String) As Boolean

        Try
            Dim CarrierName As String = Nothing
            Dim CarrierService As String = Nothing
            Dim IsCustomer As Boolean = False
            Dim BUPartner As String = Nothing
            Dim ShipMethod As String = Nothing
            ' Any exception, including use before Initialize has set m_ShippingCodeDb, returns
            ' False. A lookup error therefore looks the same as an undefined carrier.
            Return m_ShippingCodeDb.LookupCarrierInformation(VendorNumber, CarrierName, CarrierService, _
                IsCustomer, BUPartner, ShipMethod)
        Catch ex As Exception
            Return False
        End Try
    End Function

    '---------------------------------------------------------------------------------
    ' Initialize -- Creates the associated integration provider and preforms an initial
    '   connection pass at startup so that OUstomer messages can commence without delay.
    '  
    ' Typically this will only be called when initial to the spoolhandler thread, at
    ' app launch.
    '
    ' Constants and cached data are defined here for convienence.
    '---------------------------------------------------------------------------------

    Public Function Initialize() As Boolean
        ' Reinitializing shuts the current provider down before a new one replaces it.
        If IsInitialized Then
            Call Shutdown()
        End If
        m_ConnectShipManager = New ConnectShipManagerXML(Settings.ProgisticsServer) '  SMWHELM-85

        Initialize = m_ConnectShipManager.Initialize()
        Dim testResult As Boolean = m_ConnectShipManager.Test
        AppStartup.WriteLogEntry("ConnectShipManager.Test returned {0} (False Is Good)", IIf(testResult, "True", "False"))
        m_ShippingCodeDb = DBManager.GetInstance()
        m_ShippingDb = DBManager2.GetInstance()
        _initialized = Initialize
        AppStartup.WriteLogEntry("BatchMode set to False")
        Return Initialize
    End Function


    '---------------------------------------------------------------------------------
    ' Shutdown
    '
    ' Shuts down the shipping provider.  Typically called from the spoolhandler thread,
    '   when stopping the OUer app.  Also called within this object prior to initialization
    '   when reinitializing for rigor.
    '---------------------------------------------------------------------------------

    Public Sub Shutdown()
        m_ConnectShipManager.Shutdown()
        AppStartup.WriteLogEntry("BatchMode set to False")
        _initialized = False
    End Sub

    Public Function Test() As Boolean
        Test = m_ConnectShipManager.Test
    End Function

    '---------------------------------------------------------------------------------
    ' GetDropShipLabels
    ' 
    ' This function provides the calling client the information it needs to determine
    '   carrier name and service type and retrieves any associated files..

    Public Function GetDropShipLabels(ByVal Order As DataTypes.OrderDetail, _
                                      ByRef ErrorList As List(Of String)) As Boolean
        ' These early returns give False without adding to ErrorList, so callers must not rely
        ' on the list to explain every failure.
        If Not IsInitialized Then
            Return False
        End If

        If Order Is Nothing Then
            Return False
        End If

        ' ErrorList is ByRef, so a caller passing Nothing gets back the new list.
        If ErrorList Is Nothing Then
            ErrorList = New List(Of String)
        End If

        ' get the data needed before attempting to contact the shipper
        If Not CollectShipInformation(Order, ErrorList) Then
            Return False
        End If

        ' The carrier is contacted only after CollectShipInformation has filled in the
        ' carrier, country and billing data on the order.
        If Not m_ConnectShipManager.ShipAndPrintLabels(BRIRONO, Order, ErrorList) Then
            Return False
        End If

        Dim labelDir As String = LabelFolder
        Dim startdate As String = Date.Now.ToString("yyyy-MM-dd") & "_" & Order.DocNum
        If Now.TimeOfDay < New TimeSpan(14, 0, 0) Then
            startdate = Order.DocNum
        End If
        ' CreateDirectory also creates any missing parent folders of the label folder.
        If Not IO.Directory.Exists(labelDir) Then IO.Directory.CreateDirectory(labelDir)
        Dim pckgcounter As Integer = 1
        For Each line As DataTypes.LineItemDetail In Order.LineItems
            For Each pckg As DataTypes.PackageDetail In line.Packages
                Dim fn As String = String.Format("{0}_{1}_{2}", startdate, line.LineNum, pckg.LineItemPkgNum)
                Dim fp As String = IO.Path.Combine(labelDir, fn & ".zpl")
                ' Only the first label byte array of each package is saved. WriteAllBytes
                ' replaces any existing file with the same name.
                IO.File.WriteAllBytes(fp, pckg.ZPLLabelBytes(0))
                pckgcounter += 1
            Next
        Next

        ' All packages of the order are logged with this one timestamp. Logging starts only
        ' after every label file is written, so a file error throws to the caller before any
        ' result is recorded.
        Dim shiptime As DateTime = Date.Now()
        For Each line As DataTypes.LineItemDetail In Order.LineItems
            For Each pckg As DataTypes.PackageDetail In line.Packages
                m_ShippingCodeDb.LogShippingResults(shiptime, Order.DocNum, Order.BUPartner, pckg.LineItemPkgNum, pckg.MSN, pckg.TrackingNum)
            Next
        Next
        Return True
    End Function

    '---------------------------------------------------------------------------------
    ' VoidPackage-- Voids a single package item from Kewill's shipping system.
    '
    ' Exit:
    '   ErrorList - A list of error returned back, if any, back to the client.
    '   ErrorList not Nothing, and empty, means success.
    '  
    ' Modifies:
    '	 ErrorList
    '
    ' Returns:
    '	 Boolean indicating success or failure.
    '  Sets: False if error occurs during processing.
    '
    '---------------------------------------------------------------------------------
    Public Function VoidPackage(ByVal SC As String, ByVal MSN As String, ByRef ErrorList As List(Of String)) As Boolean
        ' SC and MSN must both be non-empty. Otherwise the void is not attempted and ErrorList
        ' is left as passed.
        If Not IsInitialized Then
            Return False
        End If
        If String.IsNullOrEmpty(SC) Then
            Return False
        End If

        If String.IsNullOrEmpty(MSN) Then
            Return False
        End If

        If ErrorList Is Nothing Then
            ErrorList = New List(Of String)
        End If


        If Not m_ConnectShipManager.VoidPackageLabels(SC, MSN, ErrorList) Then
            Return False
        End If

        Return True
    End Function

    '---------------------------------------------------------------------------------
    ' CollectShipInformation
    '
    ' Given the order object parameter, collect the carrier, country, sales division and
    ' 3rd Party Billing info, if chosen for an order.
    ' If any error occurs, add it to the error list and return False.
    ' If no error, complete the Third party billing info and returns true.

    Private Function CollectShipInformation(ByVal o As DataTypes.OrderDetail, ByRef er As List(Of String)) As Boolean

        If o Is Nothing Then
            Return False
        End If

        If er Is Nothing Then
            er = New List(Of String)
        End If

        ' check for database connection
        If Not m_ShippingCodeDb.IsOpen Then
            er.Add("No connection to shipping database.")
            Return False
        End If
        If Not m_ShippingDb.IsOpen Then
            m_ShippingDb.OpenDatabase(Settings.ADSIShippingDBConnectionString)
            If Not m_ShippingDb.IsOpen Then
                er.Add("No connection to MELVEFEN shipping database.")
                Return False
            End If
        End If
        Try
            ' cache the carrier information
            Dim VendorNumber As String = Nothing
            Dim CarrierName As String = Nothing
            Dim IsCustomer As Boolean = False
            Dim BUPartner As String = Nothing
            Dim ShipMethod As String = Nothing
            If Not m_ShippingCodeDb.LookupCarrierInformation(o.DelDoc.Delivery.Carrier.VendorNumber, VendorNumber, CarrierName, IsCustomer, _
                BUPartner, ShipMethod) Then
                Dim s As String = String.Format("SRSCERbt  VendorNumber = {0},  CarrierName = {1}", _
                        o.DelDoc.Delivery.Carrier.VendorNumber, _
                        o.DelDoc.Delivery.Carrier.Name)
                er.Add(s)
                Return False
            End If
            ' Carrier info is stored on the order before the later checks run. If a later step
            ' fails, the order still holds this data.
            o.SetCarrierInfo(VendorNumber, CarrierName, IsCustomer, BUPartner, ShipMethod)

            Dim CountrySymbol = m_ShippingCodeDb.LookupCountrySymbol(o.DelDoc.Delivery.ShipTo.Country)
            If CountrySymbol Is Nothing Then
                er.Add("PEQOQKtsq" & o.DelDoc.Delivery.ShipTo.Country)
                Return False
            Else : o.CountrySymbol = CountrySymbol
            End If

            ' get third party billing account                                '   GXLS-98
            Dim bThirdPartyBilling As Boolean = False
            Dim _distributionchannel As String = Nothing
            Dim _salesdivision As String = Nothing

            ' Every line item must have a known sales division, and one unknown code rejects
            ' the whole order. With no line items, no division is looked up and third-party
            ' billing stays off.
            For Each li As DataTypes.LineItemDetail In o.LineItems
                ' lookup customer service information for SalesDivCode
                Dim SalesDivision = m_ShippingCodeDb.LookupSalesDivision(li.DelItem.SalesDivCode)
                If SalesDivision Is Nothing Then
                    er.Add("OBCLck3sx" & li.DelItem.SalesDivCode)
                    Return False
                Else : li.SetSalesDivision(SalesDivision)
                End If

                ' Third-party billing applies to the order if any line item requests it.
                If li.ThirdPartyBilling Then
                    bThirdPartyBilling = True
                End If
                ' The channel and division used for the billing lookup come from the last line
                ' item only.
                _distributionchannel = li.DelItem.DistributionChannel
                _salesdivision = li.DelItem.SalesDivCode
            Next

            Dim ThirdPartyBillingCarrierAccountNo As String = Nothing
            Dim ThirdPartyBillingAddress As DataTypes.AddressInfo = Nothing

            If bThirdPartyBilling Then
                ' A failed lookup and an empty account number are both treated as missing
                ' billing information.
                If m_ShippingDb.LookupThirdPartyBillingInfo(o.BUPartner, _distributionchannel, _salesdivision, _
                                                            o.DelDoc.Delivery.Carrier.VendorNumber, _
                                                            ThirdPartyBillingCarrierAccountNo, ThirdPartyBillingAddress) = False _
                   OrElse String.IsNullOrEmpty(ThirdPartyBillingCarrierAccountNo) Then
                    er.Add("uqMyuph4x" & o.BUPartner)
                    Return False
                End If

                Dim ThirdPartyBillingCountrySymbol As String = m_ShippingCodeDb.LookupCountrySymbol(ThirdPartyBillingAddress.Country)
                If ThirdPartyBillingCountrySymbol Is Nothing Then
                    er.Add("BGIwPsQp2" & ThirdPartyBillingAddress.Country)
                    Return False
                Else : ThirdPartyBillingAddress.CountrySymbol = ThirdPartyBillingCountrySymbol
                End If
            End If

            ' This is called even without third-party billing, when it sets False with an
            ' empty account and address.
            o.SetThirdPartyBillingInfo(bThirdPartyBilling, ThirdPartyBillingCarrierAccountNo, ThirdPartyBillingAddress)

            Return True

        Catch ex As Exception
            ' Any exception during collection is logged and reported through the error list,
            ' and the method then returns False.
            AppStartup.WriteLogEntry("XZxFGQNb2" & ex.ToString)
            er.Add("FOEhCwAaH" & ex.ToString)
        End Try

        Return False
    End Function

End Class
