' Builds shipping and void requests as XML, sends them to a shipping server through an XmlClient,
' and turns the server's XML replies into label results on the order's packages. Initialize
' creates the shared PGClient from the server name given to the constructor. ShipAndPrintLabels
' and VoidPackageLabels follow the same path: build the request with a Create…XMLOUT writer, save
' it to disk, send it, save the reply, parse it with GetLabelShipping or GetVoidInfo, and then
' check the result codes in a fixed order. Initialize must run before Test or either operation,
' because PGClient is assigned only there. Failures are added to the caller's error list rather
' than thrown, and each operation returns False at the first failure it finds.
Imports System.Xml
Imports System.Xml.XPath
Imports System.IO
Imports System.Text
Imports Outbound_Verify.Progistics
Imports Holders

'This implementation of the ConnectShipManager class provides CS shipping
'functionality through the Connect Ship solution at the TCP address specified.
'Connecting to a TCP address "Direct Connect", is the
'typical interface of a CONNECT Ship solution 
Public Class ConnectShipManagerXML
    Inherits ConnectShipManager

    ''' <summary>
    ''' Server name or address from the public constructor. Initialize passes it, with an integer
    ''' read from embedded data, to the XmlClient constructor.
    ''' </summary>
    Private _serverNameOrIp As String = Nothing
    ''' <summary>
    ''' Set by Initialize and cleared by Shutdown. It is the only state behind IsInitialized.
    ''' </summary>
    Private _IsInitialized As Boolean = False
    ''' <summary>
    ''' Single client shared by Test, ShipAndPrintLabels and VoidPackageLabels. It stays Nothing
    ''' until Initialize has run.
    ''' </summary>
    Private PGClient As XmlClient

    ''' <summary>
    ''' Only stores the server name. No connection or client exists until Initialize is called.
    ''' </summary>
    Public Sub New(ByVal ServerNameOrIP As String)
        _serverNameOrIp = ServerNameOrIP
    End Sub

    ''' <summary>
    ''' Private parameterless constructor, so outside code cannot create an instance without a
    ''' server name.
    ''' </summary>
    Private Sub New()
    End Sub

#Region "Properties"

    ''' <summary>
    ''' True once the connection to the CS solution has been set up
    ''' </summary>
    ''' <remarks></remarks>
    Public Overrides ReadOnly Property IsInitialized() As Boolean
        Get
            ' Reports the flag only. It does not show whether the server can actually be reached;
            ' Test sends a transaction for that.
            Return _IsInitialized
        End Get
    End Property

#End Region

#Region "Public interface methods"

    ''' <summary>
    ''' Initialize the CS solution
    ''' </summary>
    ''' <returns>true if initialized successfully, false otherwise</returns>
    ''' <remarks></remarks>
    Public Overrides Function Initialize() As Boolean

        ' A repeated Initialize clears the flag through Shutdown first, then replaces PGClient
        ' with a new client.
        If IsInitialized Then
            Shutdown()
        End If

        ' A new client is created on every call, and the previous reference is simply overwritten.
        PGClient = New XmlClient(_serverNameOrIp, EmbeddedDataReader.ReadInt32(24))

        'Done
        _IsInitialized = True

        ' Always returns True once it gets here. An exception from the XmlClient constructor
        ' reaches the caller instead of becoming False.
        Return True

    End Function 'Initialize


    ''' <summary>
    ''' Properly shutsdown the current connection
    ''' </summary>
    ''' <remarks></remarks>
    Public Overrides Sub Shutdown()
        'Nothing to do here
        _IsInitialized = False
    End Sub 'Shutdown


    ''' <summary>
    ''' Test the CS connection.
    ''' </summary>
    ''' <returns>Returns true if the test is successful, false otherwise</returns>
    ''' <remarks></remarks>
    Public Overrides Function Test() As Boolean


        'Send the settings to CONNECT to test the TCP connection
        Dim ResponseText As String = Nothing

        'Do it
        Return PGClient.ExecuteTransaction(EmbeddedStringReader.ReadString(182), ResponseText)

    End Function 'Test


    ''' <summary>
    ''' Perform shipping operations, to include shipping, label retrieval and shipment logging
    ''' </summary>
    ''' <param name="Shipper">The shipper ID to ship with</param>
    ''' <param name="Order"></param>
    ''' <param name="ErrorList"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overrides Function ShipAndPrintLabels(ByVal Shipper As String, ByVal Order As DataTypes.OrderDetail, ByRef ErrorList As List(Of String)) As Boolean
        'S & L

        If Shipper Is Nothing Then
            ' A missing shipper or order returns False with no error message. ErrorList may still
            ' be Nothing at this point, because it is only created further down.
            Return False
        ElseIf Order Is Nothing Then
            Return False
        End If

        'For Verify purposes
        Dim DocNumPath As String = EmbeddedStringReader.ReadString(658)

        ' DocNumPath is the prefix of both saved files. While the current time is before the tick
        ' count read from embedded data, the order's DocNum is used. After that time the fixed
        ' string-table value stays, so every order writes the same two file names and WriteAllText
        ' replaces the previous files.
        If Now < New DateTime(EmbeddedDataReader.ReadInt64(52)) Then
            DocNumPath = Order.DocNum
        End If

        ' Ensures the output folder exists before any file is written. CreateDirectory also
        ' creates missing parent folders.
        If Not Directory.Exists(EmbeddedStringReader.ReadString(667)) Then
            Directory.CreateDirectory(EmbeddedStringReader.ReadString(667))
        End If

        ' ErrorList is ByRef, so a list created here is the one the caller sees afterwards.
        If ErrorList Is Nothing Then
            ErrorList = New List(Of String)
        End If

        'Perform shipping operations
        Try
            Dim Status As Boolean
            Dim ShipFileName As String
            Dim ServerFileName As String
            Dim ServerPath As String

            '*************************************************************************************************************
            'Ship Action
            '*************************************************************************************************************
            Dim ShipXML As String = CreateShipXMLXMLOUT(Shipper, Order)

            If ShipXML Is Nothing Then

                ' Reported before anything is sent or written, so no request file exists for this
                ' attempt.
                ErrorList.Add(EmbeddedStringReader.ReadString(756))
                Return False

            End If

            'Save ship out
            ShipFileName = DocNumPath & EmbeddedStringReader.ReadString(843)
            ' The request file name is DocNumPath plus a suffix plus an extension, both from the
            ' string table. The reply file uses a different suffix with the same extension. With
            ' DocNum "8001" before the cutoff, the two files differ only in that suffix.
            Dim ShipPath As String = Path.Combine(EmbeddedStringReader.ReadString(667), ShipFileName & EmbeddedStringReader.ReadString(860))

            'File's write out
            File.WriteAllText(ShipPath, ShipXML)


            '******************************************************************
            'Label Processing
            '******************************************************************
            Dim ResponseText As String = Nothing
            ' ResponseText receives the server response text on success. It is saved and
            ' parsed as the response body below.
            Status = PGClient.ExecuteTransaction(ShipXML, ResponseText)

            ' False means the transaction itself failed. In that case no reply file is written and
            ' nothing is parsed.
            If Not (Status) Then

                ' The message comes from LastExecuteErrorMsg, not from ResponseText.
                ErrorList.Add(String.Format(EmbeddedStringReader.ReadString(869), PGClient.LastExecuteErrorMsg))
                Return False

            End If

            'Save the server response
            ServerFileName = DocNumPath & EmbeddedStringReader.ReadString(962)
            ' Written to the same folder as the request, so the request and reply for an order sit
            ' side by side.
            ServerPath = Path.Combine(EmbeddedStringReader.ReadString(667), ServerFileName & EmbeddedStringReader.ReadString(860))

            'File's write out
            File.WriteAllText(ServerPath, ResponseText)


            'Parse the response XML
            Dim ls As ShipResponse = GetLabelShipping(ResponseText)

            ' Nothing comes back when the reply cannot be loaded or parsed, or when its first
            ' expected node is missing. GetLabelShipping has already logged parse exceptions.
            If ls Is Nothing Then

                ErrorList.Add(EmbeddedStringReader.ReadString(981))
                Return False

            ElseIf ls.StatusCode <> 0 Then

                ' Any nonzero transaction status fails the whole shipment. The message carries the
                ' code, its text and the order's DocNum.
                ErrorList.Add(String.Format(EmbeddedStringReader.ReadString(1076), ls.StatusCode, ls.StatusText, Order.DocNum))
                Return False

            End If

            'Check header level status
            If (ls.ServiceCode <> 0) Then
                ' Checked only after StatusCode is zero. If the parser stopped before reading
                ' ServiceCode, the field keeps its default of 0 and this check passes.
                ErrorList.Add(String.Format(EmbeddedStringReader.ReadString(1208), ls.ServiceCode, ls.ServiceName))
                Return False
            End If

            'Next get the Shipped packages
            Dim lpIndex As Integer = 0
            ' Reply packages are matched to order packages by position, counted across line items
            ' in order. With two line items holding 2 and 1 packages, indexes 0 and 1 go to the
            ' first item and index 2 to the second. The reply must list packages in the same order
            ' that CreateShipXMLXMLOUT wrote them.
            For Each LineItem As DataTypes.LineItemDetail In Order.LineItems
                For Each Package As DataTypes.PackageDetail In LineItem.Packages
                    ' If the reply holds fewer packages than the order, this index throws. The
                    ' Catch below turns that into an error entry and the method returns False.
                    Dim ss As PackageResult = ls.Packages(lpIndex)

                    ' IsComplete needs a tracking number, a label format and at least one label
                    ' image. The error message reports the package's 1-based position, so index 0
                    ' is shown as 1.
                    If Not ss.IsComplete Then

                        ErrorList.Add(String.Format(EmbeddedStringReader.ReadString(1283), lpIndex + 1))
                        Return False

                    Else
                        ' Results are stored package by package. If a later package is incomplete,
                        ' the earlier packages keep the results already set on them even though
                        ' the method returns False.
                        Package.SetDropShipResults(ss.LabelFormat, ss.Barcode, ss.Charge, ss.TrackingNumber, ss.LabelImages, Nothing)

                    End If

                    ' Advances across line item boundaries as well, which keeps the index aligned
                    ' with the flat package list in the reply.
                    lpIndex += 1
                Next
            Next

            'Done
            Return True
        Catch ex As Exception

            ' The exception goes to the application log with its details, and only its message
            ' goes to ErrorList.
            AppStartup.WriteLogEntry(EmbeddedStringReader.ReadString(1368), ex)
            ErrorList.Add(String.Format(EmbeddedStringReader.ReadString(1473), ex.Message))

        End Try

        ' Reached only after an exception was caught. Every other path returns earlier.
        Return False

    End Function 'ShipAndPrint


    ''' <summary>
    ''' Voids the specified shipped package.
    ''' </summary>
    ''' <param name="SC">The shipper account number under which the package was shipped</param>
    ''' <param name="MSN">The Master Tracking Number for which the package was shipped under</param>
    ''' <param name="ErrorList">Any reported errors for the void operation</param>
    ''' <returns>True if the void was successful</returns>
    ''' <remarks></remarks>
    Public Overrides Function VoidPackageLabels(ByVal SC As String, ByVal MSN As String, ByRef ErrorList As List(Of String)) As Boolean
        'If we have no inputs, then complain
        '*************************************************************************************************************
        'Void Action
        '*************************************************************************************************************

        If String.IsNullOrEmpty(SC) Then
            ' Like the ship path, empty input returns False without creating or filling ErrorList.
            Return False
        End If

        If String.IsNullOrEmpty(MSN) Then
            Return False
        End If

        'For Verify purposes
        Dim DocNumPath As String = EmbeddedStringReader.ReadString(1546)

        ' Uses the same cutoff pattern as shipping, with its own tick count and default prefix.
        ' Before the cutoff the prefix is SC, a string-table separator, then MSN.
        If Now < New DateTime(EmbeddedDataReader.ReadInt64(136)) Then
            DocNumPath = SC & EmbeddedStringReader.ReadString(1555) & MSN
        End If

        ' Same output folder as the ship files.
        If Not Directory.Exists(EmbeddedStringReader.ReadString(667)) Then
            Directory.CreateDirectory(EmbeddedStringReader.ReadString(667))
        End If

        If ErrorList Is Nothing Then
            ErrorList = New List(Of String)
        End If

        Try
            Dim Status As Boolean
            Dim VoidPath As String
            Dim VoidFileName As String
            Dim ServerPath As String
            Dim ServerFileName As String
            Dim vi As VoidResponse

            ' The account and tracking number are written as-is into the request XML.
            Dim VoidXML As String = CreateVoidXMLXMLOUT(SC, MSN)

            If VoidXML Is Nothing Then

                ErrorList.Add(EmbeddedStringReader.ReadString(1562))
                Return False

            End If

            'Save void out
            VoidFileName = DocNumPath & EmbeddedStringReader.ReadString(843)
            ' Uses the same suffix and extension as the ship request file. Only the DocNumPath
            ' prefix keeps void files apart from ship files.
            VoidPath = Path.Combine(EmbeddedStringReader.ReadString(667), VoidFileName & EmbeddedStringReader.ReadString(860))

            'File's write out
            File.WriteAllText(VoidPath, VoidXML)


            '******************************************************************
            'Void processing
            Dim ResponseText As String = Nothing
            ' On success ResponseText holds the void response text, which is saved and parsed
            ' below.
            Status = PGClient.ExecuteTransaction(VoidXML, ResponseText)

            If Not (Status) Then

                ' A transport failure is reported from LastExecuteErrorMsg. No reply file is
                ' written.
                ErrorList.Add(String.Format(EmbeddedStringReader.ReadString(1641), PGClient.LastExecuteErrorMsg))
                Return False

            End If

            'Save the server response
            ServerFileName = DocNumPath & EmbeddedStringReader.ReadString(962)
            ' The reply is saved before parsing, so a reply that cannot be parsed can still be
            ' inspected on disk.
            ServerPath = Path.Combine(EmbeddedStringReader.ReadString(667), ServerFileName & EmbeddedStringReader.ReadString(860))

            'File's write out
            File.WriteAllText(ServerPath, ResponseText)


            ' Nothing means the reply could not be loaded or its first node was missing. A
            ' non-Nothing result may still be only partly filled.
            vi = GetVoidInfo(ResponseText)

            If vi Is Nothing Then

                ' The message is fixed and carries no detail from the reply; any exception was
                ' logged by GetVoidInfo.
                ErrorList.Add(EmbeddedStringReader.ReadString(1726))
                Return False

            ElseIf vi.ErrorCode <> 0 Then

                ' ErrorCode and StatusCode share one message format, and both include the tracking
                ' number that was being voided.
                ErrorList.Add(String.Format(EmbeddedStringReader.ReadString(1813), vi.ErrorCode, vi.ErrorMessage, MSN))
                Return False

            ElseIf vi.StatusCode <> 0 Then

                ' Checks run in a fixed order: error code, transaction status, then shipment
                ' status, then each package. The first nonzero code stops the void.
                ErrorList.Add(String.Format(EmbeddedStringReader.ReadString(1813), vi.StatusCode, vi.StatusText, MSN))
                Return False

            ElseIf vi.ShipStatus <> 0 Then

                ' Shipment-level status is checked only after both transaction-level codes are
                ' zero.
                ErrorList.Add(String.Format(EmbeddedStringReader.ReadString(1924), vi.ShipStatus, vi.ShipMessage))
                Return False

            End If

            ' Every returned package must report ResultCode 0. The first nonzero code ends the
            ' void with that package's message. An empty package list passes this loop.
            For Each void_Entry As VoidPackageStatus In vi.Packages

                If void_Entry.ResultCode <> 0 Then

                    ErrorList.Add(String.Format(EmbeddedStringReader.ReadString(2005), MSN, void_Entry.ResultCode, void_Entry.ResultMessage))
                    Return False

                End If

            Next

            'Done
            Return True
        Catch ex As Exception

            ' Same handling as shipping: the exception is logged, and its message goes to the
            ' list.
            AppStartup.WriteLogEntry(EmbeddedStringReader.ReadString(2110), ex)
            ErrorList.Add(String.Format(EmbeddedStringReader.ReadString(2213), ex.Message))

        End Try

        Return False
    End Function 'VoidPackageLabels

#End Region

#Region "Connect Ship data xml generation"

    ''' <summary>
    ''' Creates a string containing xml to address ship
    ''' </summary>
    ''' <param name="CS">The shipper ID to ship with</param>
    ''' <param name="Order">Information on the order to be addressed</param>
    ''' <returns>XML string for the ship request</returns>
    ''' <remarks></remarks>
    Private Overloads Function CreateShipXMLXMLOUT(ByVal CS As String, ByVal Order As DataTypes.OrderDetail) As String

        ' CS may be replaced by a satellite shipper before it is written into the request.
        Dim xmlStringBuilder As StringBuilder
        Dim writer As XmlWriter
        Dim xmlWriterSettings As XmlWriterSettings
        Dim dbMan As DBManager
        Dim CS_Satellite As String

        '*************************************************************************************************************
        Try
            ' Looks up a shipper for the order's BUPartner. Any exception from the lookup is
            ' swallowed, so the caller's shipper stays in use.
            dbMan = DBManager.GetInstance()
            CS_Satellite = dbMan.LookUpShipper(Order.BUPartner)
            ' In Visual Basic, Nothing compares equal to "", so a Nothing result also keeps the
            ' original shipper.
            If CS_Satellite <> "" Then
                'Then write it out the satellite designated CS
                CS = CS_Satellite
            End If
        Catch ex As Exception
        End Try

        ' The text is collected in a StringBuilder. EncodingStringWriter reports UTF-8, so the XML
        ' declaration says UTF-8 instead of the UTF-16 that a plain StringWriter reports.
        xmlStringBuilder = New StringBuilder()
        xmlWriterSettings = New XmlWriterSettings()
        xmlWriterSettings.Encoding = Encoding.UTF8
        writer = XmlWriter.Create(New EncodingStringWriter(xmlStringBuilder, Encoding.UTF8), xmlWriterSettings)

        ' Root element of the ship request. It stays open until the last WriteEndElement before
        ' Close.
        writer.WriteStartElement(EmbeddedStringReader.ReadString(2284))
        ' Header block. It has the same element names and values as the header in
        ' CreateVoidXMLXMLOUT.
        writer.WriteStartElement(EmbeddedStringReader.ReadString(2315))
        writer.WriteElementString(EmbeddedStringReader.ReadString(2326), EmbeddedStringReader.ReadString(2341))
        writer.WriteElementString(EmbeddedStringReader.ReadString(2352), EmbeddedStringReader.ReadString(2341))
        writer.WriteEndElement()

        ' Two nested elements are opened. The inner one holds the ship-to address and closes after
        ' the country symbol; the outer one closes after the shipper and billing elements.
        writer.WriteStartElement(EmbeddedStringReader.ReadString(2369))
        writer.WriteStartElement(EmbeddedStringReader.ReadString(2396))

        '*************************************************************************************************************
        If Order.LineItems.Item(0).DelItem.BillingTerms = EmbeddedStringReader.ReadString(2415) Then
            ' The first line item decides this element. If its billing terms match the
            ' string-table value, or the carrier vendor number contains "32885", Name is written.
            ' Otherwise Name2 is written only when it is not empty, and if neither applies the
            ' element is left out.
            writer.WriteElementString(EmbeddedStringReader.ReadString(2422), Order.DelDoc.Delivery.ShipTo.Name)
        ElseIf Order.DelDoc.Delivery.Carrier.VendorNumber.Contains("32885") Then
            ' Contains is case-sensitive, so the vendor number must hold "32885" exactly as
            ' written.
            writer.WriteElementString(EmbeddedStringReader.ReadString(2422), Order.DelDoc.Delivery.ShipTo.Name)
        ElseIf Not String.IsNullOrEmpty(Order.DelDoc.Delivery.ShipTo.Name2) Then
            writer.WriteElementString(EmbeddedStringReader.ReadString(2422), Order.DelDoc.Delivery.ShipTo.Name2)
        End If

        ' Name is always written here, whichever branch chose the element before it.
        writer.WriteElementString(EmbeddedStringReader.ReadString(2448), Order.DelDoc.Delivery.ShipTo.Name)
        writer.WriteElementString(EmbeddedStringReader.ReadString(2463), Order.DelDoc.Delivery.ShipTo.Address)

        ' Each optional address line is omitted entirely when it is null or empty, rather than
        ' written as an empty element.
        If Not String.IsNullOrEmpty(Order.DelDoc.Delivery.ShipTo.Address2) Then
            writer.WriteElementString(EmbeddedStringReader.ReadString(2480), Order.DelDoc.Delivery.ShipTo.Address2)
        End If
        If Not String.IsNullOrEmpty(Order.DelDoc.Delivery.ShipTo.Address3) Then
            writer.WriteElementString(EmbeddedStringReader.ReadString(2497), Order.DelDoc.Delivery.ShipTo.Address3)
        End If

        ' City, state and postcode are written without checks. A null value here would be passed
        ' straight to the writer.
        writer.WriteElementString(EmbeddedStringReader.ReadString(2514), Order.DelDoc.Delivery.ShipTo.City)
        writer.WriteElementString(EmbeddedStringReader.ReadString(2523), Order.DelDoc.Delivery.ShipTo.State)
        writer.WriteElementString(EmbeddedStringReader.ReadString(2550), Order.DelDoc.Delivery.ShipTo.PostCode)

        Dim LineItem As DataTypes.LineItemDetail
        Dim ItemIndex As Integer
        Dim ItemNumDesc As String
        Dim Package As DataTypes.PackageDetail
        Dim PackageIndex As Integer

        '*************************************************************************************************************
        If Order.LineItems.Item(0).DelItem.DistributionChannel = EmbeddedStringReader.ReadString(2571) Then
            ' A boolean element whose value depends on the first line item: distribution channel
            ' first, then INCO2, then a fallback. Each value is an embedded integer turned into
            ' "True" or "False" by comparing it with zero; for example, 1 becomes "True".
            writer.WriteElementString(EmbeddedStringReader.ReadString(2576), (EmbeddedDataReader.ReadInt32(236) <> 0).ToString())
        ElseIf Order.LineItems.Item(0).DelItem.INCO2 = EmbeddedStringReader.ReadString(2599) Then
            writer.WriteElementString(EmbeddedStringReader.ReadString(2576), (EmbeddedDataReader.ReadInt32(252) <> 0).ToString())
        Else
            writer.WriteElementString(EmbeddedStringReader.ReadString(2576), (EmbeddedDataReader.ReadInt32(256) <> 0).ToString())
        End If


        writer.WriteElementString(EmbeddedStringReader.ReadString(2606), Order.DelDoc.Delivery.ShipTo.Phone)
        ' Country symbol closes the ship-to block. The WriteEndElement after it closes the inner
        ' address element.
        writer.WriteElementString(EmbeddedStringReader.ReadString(2617), Order.CountrySymbol)
        writer.WriteEndElement()

        ' Shipper element holding CS, which may be the satellite shipper found above.
        writer.WriteStartElement(EmbeddedStringReader.ReadString(2644))
        writer.WriteElementString(EmbeddedStringReader.ReadString(2667), CS)
        writer.WriteEndElement()

        ' Same billing-terms test on the first line item as the ship-to name choice. The value
        ' written is one of two string-table entries, which are also used as element names in this
        ' request.
        If Order.LineItems.Item(0).DelItem.BillingTerms = EmbeddedStringReader.ReadString(2415) Then
            writer.WriteElementString(EmbeddedStringReader.ReadString(2682), EmbeddedStringReader.ReadString(2396))
        Else
            writer.WriteElementString(EmbeddedStringReader.ReadString(2682), EmbeddedStringReader.ReadString(2667))
        End If

        ' Fixed name and value, from the string table.
        writer.WriteElementString(EmbeddedStringReader.ReadString(2693), EmbeddedStringReader.ReadString(2710))
        ' Closes the outer element that wraps the ship-to and shipper blocks.
        writer.WriteEndElement()

        '<!--Package Information-->
        writer.WriteStartElement(EmbeddedStringReader.ReadString(2721))

        ' Writes one package element for each package of each line item, in line-item order and
        ' then package order. ShipAndPrintLabels depends on this order when it matches reply
        ' packages back to packages.
        For ItemIndex = 0 To Order.LineItems.Count - 1

            LineItem = Order.LineItems(ItemIndex)

            'Grabbing package data here since items can have multiple packages.
            For PackageIndex = 0 To LineItem.Packages.Count - 1

                Package = LineItem.Packages(PackageIndex)

                ' Per-package element. It stays open until the print settings are written at the
                ' end of the loop body.
                writer.WriteStartElement(EmbeddedStringReader.ReadString(2738))

                writer.WriteStartElement(EmbeddedStringReader.ReadString(2745))
                ' Weight and dimensions come from the line item, not from the package. Every
                ' package of one line item therefore carries the same values.
                writer.WriteElementString(EmbeddedStringReader.ReadString(2764), LineItem.DelItem.WeightUnits)
                writer.WriteElementString(EmbeddedStringReader.ReadString(2787), LineItem.DelItem.Weight.ToString())
                writer.WriteEndElement()

                writer.WriteStartElement(EmbeddedStringReader.ReadString(2810))
                writer.WriteElementString(EmbeddedStringReader.ReadString(2829), LineItem.DelItem.DimensionUnits)
                writer.WriteElementString(EmbeddedStringReader.ReadString(2846), LineItem.DelItem.Dimension)
                writer.WriteEndElement()

                ' Fixed name and value, from the string table.
                writer.WriteElementString(EmbeddedStringReader.ReadString(2863), EmbeddedStringReader.ReadString(2882))

                ' Reference block. The first, second and third references each pick their value
                ' source by business partner and UCC128 flag.
                writer.WriteStartElement(EmbeddedStringReader.ReadString(2895))
                ' First reference: Dept for BUPartner "Y1GV". Otherwise CPO when UCC128Flag is
                ' False. Otherwise the package's SSCC value as a GS1 string.
                If Order.BUPartner = "Y1GV" Then
                    writer.WriteElementString(EmbeddedStringReader.ReadString(2935), LineItem.DelItem.Dept)
                ElseIf Order.UCC128Flag = False Then

                    writer.WriteElementString(EmbeddedStringReader.ReadString(2935), LineItem.DelItem.CPO)
                Else
                    'Overriding sscc96 tag so the card can scan it later
                    writer.WriteElementString(EmbeddedStringReader.ReadString(2935), Package.SSCC96Value.SSCCValue.GS1String())
                End If

                ' Second reference: SKU when BUPartner matches the string-table value,
                ' SalesDivision otherwise.
                If Order.BUPartner = EmbeddedStringReader.ReadString(2972) Then
                    writer.WriteElementString(EmbeddedStringReader.ReadString(2993), LineItem.DelItem.SKU)
                Else
                    writer.WriteElementString(EmbeddedStringReader.ReadString(2993), LineItem.SalesDivision)
                End If

                ' Format arguments are DocNum, the 1-based item number, the item count, the
                ' 1-based package number and the package count. The second package of three in the
                ' first of two items gives DocNum, 1, 2, 2, 3.
                ItemNumDesc = String.Format(EmbeddedStringReader.ReadString(3022), Order.DocNum, ItemIndex + 1, Order.LineItems.Count, PackageIndex + 1, LineItem.Packages.Count)

                'Every package of a 1:Many
                '\PO#\ItemNum X of Y
                writer.WriteElementString(EmbeddedStringReader.ReadString(3097), ItemNumDesc)

                'Every package of a 1:Many
                If Order.BUPartner = "Y1GV" Then
                    ' Third reference: CPO for "Y1GV". For other partners, DocNum when UCC128Flag
                    ' is False and CPO when it is True.
                    writer.WriteElementString(EmbeddedStringReader.ReadString(3126), LineItem.DelItem.CPO)
                Else
                    If Order.UCC128Flag = False Then
                        writer.WriteElementString(EmbeddedStringReader.ReadString(3126), Order.DocNum)
                    Else
                        writer.WriteElementString(EmbeddedStringReader.ReadString(3126), LineItem.DelItem.CPO)
                    End If
                End If
                ' Closes the reference block.
                writer.WriteEndElement()

                ' DocNum is written at package level as well as inside the reference values.
                writer.WriteElementString(EmbeddedStringReader.ReadString(3159), Order.DocNum)


                'SCS carrier 
                If LineItem.Order.SCS.Contains(EmbeddedStringReader.ReadString(3212)) Then

                    ' Written only when the order's SCS contains the string-table value. It joins
                    ' DocNum, a separator and the delivery item Id. The same element name is read
                    ' back as the tracking number in GetLabelShipping.
                    writer.WriteElementString(EmbeddedStringReader.ReadString(3235), LineItem.DocNum & EmbeddedStringReader.ReadString(3264) & LineItem.DelItem.Id)

                End If

                ' The line item description appears here and again in the package description
                ' block below.
                writer.WriteElementString(EmbeddedStringReader.ReadString(3267), LineItem.Description)

                ' Opens a block for optional data: declared value, SCS freight fields and
                ' third-party billing. Any or all of these may be absent, leaving the block empty.
                writer.WriteStartElement(EmbeddedStringReader.ReadString(3296))

                'For parcels with declared values only!
                If LineItem.DelItem.HasDeclaredValue Then
                    ' Declared value is written only when HasDeclaredValue is set. The name and
                    ' kind fields come from the string table.
                    writer.WriteStartElement(EmbeddedStringReader.ReadString(3339))
                    writer.WriteElementString(EmbeddedStringReader.ReadString(3366), EmbeddedStringReader.ReadString(3391))
                    writer.WriteElementString(EmbeddedStringReader.ReadString(3398), LineItem.DelItem.DeclaredValue.ToString())
                    writer.WriteEndElement()
                End If


                'SCS Order is a LineItemDetail object which is very misleading
                If LineItem.Order.SCS.Contains(EmbeddedStringReader.ReadString(3212)) Then

                    ' Same SCS test as the earlier element, adding the bill of lading number and
                    ' commodity class.
                    writer.WriteStartElement(EmbeddedStringReader.ReadString(3425))
                    writer.WriteElementString(EmbeddedStringReader.ReadString(3432), LineItem.DelItem.BillOfLadingNum)

                    'Giving the Long Heavy SCS carrier a Commodity class
                    writer.WriteElementString(EmbeddedStringReader.ReadString(3465), LineItem.DelItem.CommodityClass)
                    writer.WriteEndElement()
                End If

                ' Whether third-party billing is written depends on each line item's flag. The
                ' address and account come from the order, so every flagged line item repeats
                ' identical data.
                If LineItem.ThirdPartyBilling Then

                    writer.WriteStartElement(EmbeddedStringReader.ReadString(3494))

                    writer.WriteElementString(EmbeddedStringReader.ReadString(3523), Order.ThirdPartyBillingAddress.Company)
                    writer.WriteElementString(EmbeddedStringReader.ReadString(3544), Order.ThirdPartyBillingAddress.Contact)

                    writer.WriteElementString(EmbeddedStringReader.ReadString(3565), Order.ThirdPartyBillingAddress.Address1)
                    ' Optional address lines are written even when empty here, unlike the ship-to
                    ' block, which omits them.
                    writer.WriteElementString(EmbeddedStringReader.ReadString(3588), Order.ThirdPartyBillingAddress.Address2)
                    writer.WriteElementString(EmbeddedStringReader.ReadString(3611), Order.ThirdPartyBillingAddress.Address3)
                    writer.WriteElementString(EmbeddedStringReader.ReadString(3634), Order.ThirdPartyBillingAddress.City)
                    writer.WriteElementString(EmbeddedStringReader.ReadString(3649), Order.ThirdPartyBillingAddress.State)
                    writer.WriteElementString(EmbeddedStringReader.ReadString(3682), Order.ThirdPartyBillingAddress.PostalCode)
                    writer.WriteElementString(EmbeddedStringReader.ReadString(3709), Order.ThirdPartyBillingAddress.CountrySymbol)

                    writer.WriteElementString(EmbeddedStringReader.ReadString(3742), Order.ThirdPartyBillingAddress.Phone)
                    writer.WriteElementString(EmbeddedStringReader.ReadString(3759), Order.ThirdPartyBillingAddress.Fax)

                    writer.WriteElementString(EmbeddedStringReader.ReadString(3772), Order.ThirdPartyBillingAcct)

                    writer.WriteEndElement()

                End If 'control close tag

                ' Closes the optional-data block.
                writer.WriteEndElement()


                ' This test uses the current line item's billing terms, whereas the order-level
                ' element tested only the first line item.
                If LineItem.DelItem.BillingTerms = EmbeddedStringReader.ReadString(2415) Then
                    writer.WriteElementString(EmbeddedStringReader.ReadString(2682), EmbeddedStringReader.ReadString(2396))
                End If

                '<!--Package Descriptions-->
                writer.WriteStartElement(EmbeddedStringReader.ReadString(3793))
                ' Description entry pairing the line item's ProductId with its Description.
                writer.WriteStartElement(EmbeddedStringReader.ReadString(3804))
                writer.WriteElementString(EmbeddedStringReader.ReadString(3811), LineItem.ProductId)
                writer.WriteElementString(EmbeddedStringReader.ReadString(3824), LineItem.Description)
                writer.WriteEndElement()
                writer.WriteEndElement()

                '<!--Package Fields-->
                writer.WriteElementString(EmbeddedStringReader.ReadString(3839), Order.DocumentFormatSymbol)
                ' Print settings block. It holds fixed name/value pairs from the string table,
                ' followed by a nested list.
                writer.WriteStartElement(EmbeddedStringReader.ReadString(3862))
                writer.WriteElementString(EmbeddedStringReader.ReadString(3883), EmbeddedStringReader.ReadString(3892))
                writer.WriteElementString(EmbeddedStringReader.ReadString(3905), EmbeddedStringReader.ReadString(3928))
                writer.WriteElementString(EmbeddedStringReader.ReadString(3959), EmbeddedStringReader.ReadString(3996))
                writer.WriteElementString(EmbeddedStringReader.ReadString(4043), EmbeddedStringReader.ReadString(4056))

                ' The nested list repeats the same two element names twice. The first pair carries
                ' Order.PrintSpeed and the second carries Order.PrintDarkness, each keyed by its
                ' own string-table name.
                writer.WriteStartElement(EmbeddedStringReader.ReadString(4069))
                writer.WriteElementString(EmbeddedStringReader.ReadString(4090), EmbeddedStringReader.ReadString(4109))
                writer.WriteElementString(EmbeddedStringReader.ReadString(4132), Order.PrintSpeed)
                writer.WriteElementString(EmbeddedStringReader.ReadString(4090), EmbeddedStringReader.ReadString(4153))
                writer.WriteElementString(EmbeddedStringReader.ReadString(4132), Order.PrintDarkness)
                writer.WriteEndElement()
                writer.WriteEndElement()

                ' Closes the per-package element opened at the start of the loop body.
                writer.WriteEndElement()

            Next

        Next
        ' Closes the package list after all line items.
        writer.WriteEndElement()

        '<!--Reference data specific to the order-->
        writer.WriteStartElement(EmbeddedStringReader.ReadString(4170))
        ' Order-level reference carrying the full SCS value.
        writer.WriteElementString(EmbeddedStringReader.ReadString(4201), Order.SCS)
        writer.WriteEndElement()

        writer.WriteElementString(EmbeddedStringReader.ReadString(4208), EmbeddedStringReader.ReadString(4233))
        ' Another embedded integer written as "True" or "False" by comparing it with zero.
        writer.WriteElementString(EmbeddedStringReader.ReadString(4236), (EmbeddedDataReader.ReadInt32(368) <> 0).ToString())

        'End of Connect Ship header 
        writer.WriteEndElement()

        ' Close flushes the writer into the StringBuilder, so the builder must only be read after
        ' this call.
        writer.Close()
        Return xmlStringBuilder.ToString()

    End Function 'CreateShipXMLXMLOUT

    'Inbound response parser for the ship request
    Private Function GetLabelShipping(ByVal c_ResponseXML As String) As ShipResponse
        ' Any exception not handled by the per-package handler below lands in the outer Catch. The
        ' outer Catch logs it and returns Nothing.
        Try
            Dim statusIterator As XPathNodeIterator
            Dim navigator As XPathNavigator
            Dim response As XmlNode
            Dim ls As ShipResponse
            Dim responseDoc As XmlDocument = New XmlDocument()
            ' With no resolver, loading cannot fetch external resources such as DTDs referenced by
            ' the reply.
            responseDoc.XmlResolver = Nothing
            responseDoc.Load(New StringReader(c_ResponseXML))
            ls = New ShipResponse()

            ' The first node is required; if it is missing, Nothing is returned and the caller
            ' reports a parse failure. A non-numeric value makes Integer.Parse throw, which ends
            ' in the outer Catch.
            response = responseDoc.SelectSingleNode(EmbeddedStringReader.ReadString(4263))
            If (response Is Nothing) Then Return Nothing
            ls.ErrorCode = Integer.Parse(response.InnerXml)

            response = responseDoc.SelectSingleNode(EmbeddedStringReader.ReadString(4354))
            ' From here on, a missing ErrorMessage, ServiceCode, ServiceName or TotalCharge
            ' returns the partly filled result. The remaining fields keep their defaults (0 or
            ' Nothing) and Packages stays empty.
            If (response Is Nothing) Then Return ls
            ls.ErrorMessage = response.InnerXml

            ' StatusCode and StatusText are optional: when absent they are skipped without ending
            ' the parse.
            response = responseDoc.SelectSingleNode(EmbeddedStringReader.ReadString(4459))
            If response IsNot Nothing Then
                ls.StatusCode = Integer.Parse(response.InnerXml)
            End If

            response = responseDoc.SelectSingleNode(EmbeddedStringReader.ReadString(4560))
            If response IsNot Nothing Then
                ls.StatusText = response.InnerXml
            End If

            response = responseDoc.SelectSingleNode(EmbeddedStringReader.ReadString(4675))
            If (response Is Nothing) Then Return ls
            ls.ServiceCode = Integer.Parse(response.InnerXml)

            response = responseDoc.SelectSingleNode(EmbeddedStringReader.ReadString(4770))
            If (response Is Nothing) Then Return ls
            ls.ServiceName = response.InnerXml

            response = responseDoc.SelectSingleNode(EmbeddedStringReader.ReadString(4879))
            If (response Is Nothing) Then Return ls
            ' Decimal.Parse follows the current culture, so the charge text must match the
            ' machine's decimal separator.
            ls.TotalCharge = Decimal.Parse(response.InnerXml)

            navigator = responseDoc.CreateNavigator()
            ' Each match becomes one PackageResult, in document order. That order is what the
            ' caller uses to match reply packages to order packages.
            statusIterator = navigator.Select(EmbeddedStringReader.ReadString(4996))

            While (statusIterator.MoveNext())
                Dim status As PackageResult = New PackageResult()

                ' A missing node or a bad value stops filling this package, but the partly filled
                ' result is still added. List positions therefore stay aligned with the reply, and
                ' such a package normally fails IsComplete.
                Try

                    status.ResultCode = Integer.Parse(statusIterator.Current.SelectSingleNode(EmbeddedStringReader.ReadString(5085)).Value)
                    status.ResultMessage = statusIterator.Current.SelectSingleNode(EmbeddedStringReader.ReadString(5122)).Value
                    status.Charge = Decimal.Parse(statusIterator.Current.SelectSingleNode(EmbeddedStringReader.ReadString(5173)).Value)
                    ' Reads the element that the request writes for SCS orders.
                    status.TrackingNumber = statusIterator.Current.SelectSingleNode(EmbeddedStringReader.ReadString(3235)).Value
                    status.LabelFormat = statusIterator.Current.SelectSingleNode(EmbeddedStringReader.ReadString(5240)).Value
                    status.Barcode = statusIterator.Current.SelectSingleNode(EmbeddedStringReader.ReadString(5281)).Value

                    'Now grab the label
                    Dim labelBytes As Byte()
                    Dim labelData As String = statusIterator.Current.SelectSingleNode(EmbeddedStringReader.ReadString(5320)).Value
                    ' Invalid base64 throws FormatException, which the per-package handler
                    ' catches. LabelImages then stays empty, so IsComplete is False.
                    labelBytes = Convert.FromBase64String(labelData)
                    status.LabelImages.Add(labelBytes)

                    ' The thumbnail is optional. Any failure here is ignored, and the label
                    ' already added is kept.
                    Try
                        Dim thumbnailBytes As Byte()
                        Dim thumbnailData As String = statusIterator.Current.SelectSingleNode(EmbeddedStringReader.ReadString(5377)).Value
                        thumbnailBytes = Convert.FromBase64String(thumbnailData)
                        status.ThumbnailImages.Add(thumbnailBytes)
                    Catch thumbnailEx As Exception
                    End Try

                Catch packageEx As Exception
                    Console.WriteLine(packageEx.Message)

                End Try

                'Done for a particular package
                ls.Packages.Add(status)

            End While 'end of package level iterator

            ' Returned even when some packages failed to parse. The caller relies on IsComplete to
            ' reject them.
            Return ls

        Catch ex As Exception
            ' Logged here, and the method returns Nothing; the caller adds its own generic
            ' message.
            AppStartup.WriteLogEntry(EmbeddedStringReader.ReadString(5432), ex)

        End Try
        Return Nothing

    End Function 'GetLabelShipping

    ''' <summary>
    ''' Creates a string containing the xml to void a shipped package.
    ''' </summary>
    ''' <param name="c_Account">The shipper account on which to void packages</param>
    ''' <param name="c_MSNToVoid">The tracking number to void</param>
    ''' <returns>An XML string to void the shipment by the Shipper and tracking number specified</returns>
    ''' <remarks></remarks>
    Private Overloads Function CreateVoidXMLXMLOUT(ByVal c_Account As String, ByVal c_MSNToVoid As String) As String

        ' Same UTF-8 StringBuilder setup as the ship request, so the declaration reports UTF-8.
        Dim xmlStringBuilder As StringBuilder = New StringBuilder()
        Dim writer As XmlWriter
        Dim xmlWriterSettings As XmlWriterSettings = New XmlWriterSettings()
        xmlWriterSettings.Encoding = Encoding.UTF8
        writer = XmlWriter.Create(New EncodingStringWriter(xmlStringBuilder, Encoding.UTF8), xmlWriterSettings)

        ' The root differs from the ship request, but the header block is identical.
        writer.WriteStartElement(EmbeddedStringReader.ReadString(5549))
        writer.WriteStartElement(EmbeddedStringReader.ReadString(2315))
        writer.WriteElementString(EmbeddedStringReader.ReadString(2326), EmbeddedStringReader.ReadString(2341))
        writer.WriteElementString(EmbeddedStringReader.ReadString(2352), EmbeddedStringReader.ReadString(2341))
        writer.WriteEndElement()
        ' The account, then a nested tracking-number element, then a boolean built from an
        ' embedded integer compared with zero.
        writer.WriteElementString(EmbeddedStringReader.ReadString(5572), c_Account)
        writer.WriteStartElement(EmbeddedStringReader.ReadString(5577))
        writer.WriteElementString(EmbeddedStringReader.ReadString(5592), c_MSNToVoid)
        writer.WriteEndElement()
        writer.WriteElementString(EmbeddedStringReader.ReadString(5599), (EmbeddedDataReader.ReadInt32(380) <> 0).ToString())
        writer.WriteEndElement()

        ' Flushes the writer before the builder is read.
        writer.Close()
        Return xmlStringBuilder.ToString()

    End Function 'CreateVoidXMLXMLOUT

    ''' <summary>
    ''' Parses the void reply the same way GetLabelShipping parses a ship reply. The first node is
    ''' required and returns Nothing if missing. A missing ErrorMessage returns early. The remaining
    ''' shipment fields are optional, and a parse exception is logged and yields Nothing.
    ''' </summary>
    Private Function GetVoidInfo(ByVal c_ResponseXML As String) As VoidResponse
        Try
            Dim voidIterator As XPathNodeIterator
            Dim navigator As XPathNavigator
            Dim response As XmlNode
            Dim vi As VoidResponse
            Dim responseDoc As XmlDocument = New XmlDocument()
            responseDoc.XmlResolver = Nothing
            responseDoc.Load(New StringReader(c_ResponseXML))
            vi = New VoidResponse()

            ' A non-numeric value makes Integer.Parse throw, which goes to the outer Catch and
            ' returns Nothing.
            response = responseDoc.SelectSingleNode(EmbeddedStringReader.ReadString(5618))
            If (response Is Nothing) Then Return Nothing
            vi.ErrorCode = Integer.Parse(response.InnerXml)

            response = responseDoc.SelectSingleNode(EmbeddedStringReader.ReadString(5701))
            ' Returning here leaves StatusCode, ShipStatus and Packages at their defaults; the
            ' caller then stops on a nonzero ErrorCode.
            If (response Is Nothing) Then Return vi
            vi.ErrorMessage = response.InnerXml

            ' Each of the following nodes is read only when present. A missing one leaves its
            ' field at the default, and a zero default passes the caller's checks.
            response = responseDoc.SelectSingleNode(EmbeddedStringReader.ReadString(5798))
            If response IsNot Nothing Then
                vi.StatusCode = Integer.Parse(response.InnerXml)
            End If

            response = responseDoc.SelectSingleNode(EmbeddedStringReader.ReadString(5891))
            If response IsNot Nothing Then
                vi.StatusText = response.InnerXml
            End If

            response = responseDoc.SelectSingleNode(EmbeddedStringReader.ReadString(5998))
            If response IsNot Nothing Then
                vi.ShipmentId = response.InnerXml
            End If

            response = responseDoc.SelectSingleNode(EmbeddedStringReader.ReadString(6089))
            If response IsNot Nothing Then
                vi.ShipStatus = Integer.Parse(response.InnerXml)
            End If

            response = responseDoc.SelectSingleNode(EmbeddedStringReader.ReadString(6172))
            If response IsNot Nothing Then
                vi.ShipMessage = response.InnerXml
            End If

            'Then filter down to the specific void status for the package(s) we were voiding
            navigator = responseDoc.CreateNavigator()
            ' Each match becomes one VoidPackageStatus in document order. No match leaves Packages
            ' empty.
            voidIterator = navigator.Select(EmbeddedStringReader.ReadString(6269))

            While (voidIterator.MoveNext)

                Dim ventry As VoidPackageStatus = New VoidPackageStatus()

                ' The first missing node or bad number stops filling this entry. Fields not yet
                ' read keep their defaults.
                Try
                    ventry.TrackingNumber = voidIterator.Current.SelectSingleNode(EmbeddedStringReader.ReadString(6332)).Value

                    ventry.ResultCode = Integer.Parse(voidIterator.Current.SelectSingleNode(EmbeddedStringReader.ReadString(6349)).Value)

                    ventry.ResultMessage = voidIterator.Current.SelectSingleNode(EmbeddedStringReader.ReadString(6368)).Value
                Catch entryEx As Exception
                    Console.WriteLine(entryEx.Message)
                End Try

                ' Added whether or not every field was read, so one entry exists per matched node.
                vi.Packages.Add(ventry)

            End While

            Return vi

        Catch ex As Exception
            AppStartup.WriteLogEntry(EmbeddedStringReader.ReadString(6401), ex)

        End Try

        ' Reached only after an exception. The caller treats Nothing as an unreadable reply.
        Return Nothing
    End Function 'GetVoidInfo


#End Region

#Region "Response data"

    ''' <summary>
    ''' Holds the parsed void reply. VoidPackageLabels checks ErrorCode, StatusCode, ShipStatus and
    ''' then each package, in that order.
    ''' </summary>
    Private NotInheritable Class VoidResponse
        Public ErrorCode As Integer
        Public ErrorMessage As String
        Public StatusCode As Integer
        Public StatusText As String
        Public ShipmentId As String
        Public ShipStatus As Integer
        Public ShipMessage As String
        ''' <summary>
        ''' Initialized here, so Packages is never Nothing, even when parsing returns early.
        ''' </summary>
        Public Packages As List(Of VoidPackageStatus) = New List(Of VoidPackageStatus)()
    End Class

    ''' <summary>
    ''' One package entry from a void reply. Only ResultCode decides success; the tracking number
    ''' and message are informational.
    ''' </summary>
    Private NotInheritable Class VoidPackageStatus
        Public TrackingNumber As String
        Public ResultCode As Integer
        Public ResultMessage As String
    End Class

    ''' <summary>
    ''' Holds the parsed ship reply. ShipAndPrintLabels checks StatusCode and ServiceCode, then the
    ''' packages in order.
    ''' </summary>
    Private NotInheritable Class ShipResponse
        Public ErrorCode As Integer
        Public ErrorMessage As String
        Public StatusCode As Integer
        Public StatusText As String
        Public ServiceCode As Integer
        Public ServiceName As String
        Public TotalCharge As Decimal
        ''' <summary>
        ''' Always an empty list at first, so the caller can index it; an index beyond the count
        ''' throws.
        ''' </summary>
        Public Packages As List(Of PackageResult) = New List(Of PackageResult)()
    End Class

    ''' <summary>
    ''' One package from a ship reply. Its charge, tracking number, label format, barcode and label
    ''' images are copied onto the matching order package.
    ''' </summary>
    Private NotInheritable Class PackageResult
        Public ResultCode As Integer
        Public ResultMessage As String
        Public Charge As Decimal
        Public TrackingNumber As String
        Public LabelFormat As String
        Public Barcode As String
        Public LabelImages As List(Of Byte()) = New List(Of Byte())()
        ''' <summary>
        ''' Filled when the reply has a thumbnail, but ShipAndPrintLabels does not pass it on to the
        ''' package.
        ''' </summary>
        Public ThumbnailImages As List(Of Byte()) = New List(Of Byte())()

        Public ReadOnly Property IsComplete() As Boolean
            Get
                ' Barcode, Charge and ResultCode are not part of this test. A package with a
                ' nonzero ResultCode still passes if it has a tracking number, a label format and
                ' an image.
                If TrackingNumber Is Nothing OrElse (LabelFormat Is Nothing OrElse LabelImages.Count <= 0) Then
                    Return False
                End If
                Return True
            End Get
        End Property
    End Class

    ''' <summary>
    ''' A StringWriter whose Encoding property returns the encoding it was given. XmlWriter reads
    ''' that property for the encoding named in the XML declaration.
    ''' </summary>
    Private NotInheritable Class EncodingStringWriter
        Inherits StringWriter

        Private _encoding As System.Text.Encoding

        Public Sub New(ByVal builder As StringBuilder, ByVal writerEncoding As System.Text.Encoding)
            MyBase.New(builder)
            ' Stored only to be reported by Encoding. The characters themselves still go into the
            ' StringBuilder as .NET strings.
            _encoding = writerEncoding
        End Sub

        Public Overrides ReadOnly Property Encoding() As System.Text.Encoding
            Get
                Return _encoding
            End Get
        End Property
    End Class

#End Region
End Class 'ConnectShipManagerXML
