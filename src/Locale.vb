''' <summary>
''' Texts of the RFIDLive database: SQL commands (their values are the command's parameters
''' @p0, @p1, ... in the order the caller hands them), column and parameter names, log captions.
''' </summary>
Public Enum LocalizedString
    BUPartner_Param
    ''' <summary>
    ''' Dat_ members give result column names, and three differ from their member names:
    ''' Dat_LabelDocumentSymbol is DocumentFormatSymbol, Dat_LabelFormatUCC128Enabled is
    ''' UCC128Enabled and Dat_TAG_Reader is ReaderId.
    ''' </summary>
    Dat_Shipper
    Dat_BUPartner
    Dat_CasePackQty
    Dat_Description
    Dat_ForceLoadInOrder
    Dat_GTIN14
    Dat_InvertLabel
    Dat_IsAKit
    Dat_LabelDocumentSymbol
    Dat_LabelFormatUCC128Enabled
    Dat_LabelTemplate
    Dat_MaxPerPallet
    Dat_ProductId
    Dat_RFIDEnabled
    Dat_Symbol
    Dat_TAG_Reader
    Dat_TAG_Timestamp
    ''' <summary>
    ''' Print defaults held as text rather than numbers: darkness 15 and speed 4.
    ''' </summary>
    Default_PrintDarkness
    Default_PrintSpeed
    ''' <summary>
    ''' Error captions end in ': ' so a message can be appended; Error_Caption14 and Error_Caption29
    ''' hold a {0} for String.Format instead, and appending to them would leave the {0} in the text.
    ''' </summary>
    Error_Caption2
    Error_Caption3
    Error_Caption9
    Error_Caption10
    Error_Caption11
    Error_Caption12
    Error_Caption13
    Error_Caption14
    Error_Caption16
    Error_Caption17
    Error_Caption21
    Error_Caption26
    Error_Caption27
    Error_Caption28
    Error_Caption29
    Error_Caption30
    Error_Caption31
    Error_Caption34
    Error_Caption40
    Error_Caption41
    Error_Caption42
    Error_Caption43
    ''' <summary>
    ''' Its value SCS is also the first column that sql_LookupCarrierInfo selects.
    ''' </summary>
    GridVal_LabelFormatSymbol
    InsertLastShippedPkgNum
    ''' <summary>
    ''' The tag-status insert takes EPC, GTIN14, reader, time, while the update takes EPC, reader,
    ''' time, so their argument lists are not interchangeable; both pallet variants put PalletId
    ''' just before the time.
    ''' </summary>
    InsertTagStatusSQLCmd
    InsertTagStatusSQLCmdWithPallet
    ''' <summary>
    ''' LabelPrtDark and LabelPrtSpd name the PrintDarkness and PrintSpeed columns that
    ''' sql_LookupCarrierInfo returns.
    ''' </summary>
    LabelPrtDark
    LabelPrtSpd
    Last_Shipped_Pkg_Num
    ''' <summary>
    ''' A .NET custom number format that pads to two digits without cutting: 1 formats as 01, 12 as
    ''' 12 and 123 as 123.
    ''' </summary>
    LineNum_Format
    LogSAPPostSQLCmd
    LogSAPReplySQLCmd
    LogSAPReplyUpdateSQLCmd
    LogShippingResults
    LogTagActivitySQLCmd
    LogTagActivityStatusStringNotSent
    LookupTagStatusSQLCmd
    Param_Suffix_ProdInd
    Param_Suffix_StackQTY
    ProdInd_Param
    ProductID_Param
    SalesDiv
    SetLastShippedPkgNum
    sp_GetShippingLabelTemplateList
    sp_LookupDeclaredValue
    sql_AddSLT
    sql_DeleteSLT
    sql_GetMaxCountFromMixHist
    sql_GetMixedLine
    sql_GetMixedLineIndicator
    sql_GetMixProdMaxCountFromMixHist
    sql_GetScanEndFromMixHist
    sql_LookupBupartnerForceLoadInOrder
    sql_LookupCarrierInfo
    sql_LookupCountrySymbol
    sql_LookupPackingLabelTemplate
    ''' <summary>
    ''' The columns selected here are the ones spelled by Dat_GTIN14, Dat_ProductId,
    ''' Dat_Description, Dat_InvertLabel, Dat_MaxPerPallet, Dat_RFIDEnabled, Dat_IsAKit and
    ''' Dat_CasePackQty, so the names and this query must change together.
    ''' </summary>
    sql_LookupProduct
    sql_LookupSalesDivision
    sql_LookupShipper
    sql_LookupShippingLabelTemplate
    sql_LookupShippingStatus
    sql_UpdateSLT
    SQL_Error_Caption3
    UpdatePalletTagIdSQLCmd
    UpdateTagStatusSQLCmd
    UpdateTagStatusSQLCmdWithPallet
    Walmart_S2SBUPartner
End Enum

''' <summary>
''' The texts are fixed literals in this class, not culture resources, so every culture gets the
''' same SQL, names and captions.
''' </summary>
Public NotInheritable Class Locale

    ''' <summary>
    ''' Each LocalizedString member has one entry here; the collection initializer calls Add, so a
    ''' repeated key throws when the class is first used, and a member added to the enum without an
    ''' entry makes Lookup fail.
    ''' </summary>
    Private Shared ReadOnly Texts As New Dictionary(Of LocalizedString, String) From {
        {LocalizedString.BUPartner_Param, "@BUPartner"},
        {LocalizedString.Dat_Shipper, "Shipper"},
        {LocalizedString.Dat_BUPartner, "BUPartner"},
        {LocalizedString.Dat_CasePackQty, "CasePackQty"},
        {LocalizedString.Dat_Description, "Description"},
        {LocalizedString.Dat_ForceLoadInOrder, "ForceLoadInOrder"},
        {LocalizedString.Dat_GTIN14, "GTIN14"},
        {LocalizedString.Dat_InvertLabel, "InvertLabel"},
        {LocalizedString.Dat_IsAKit, "IsAKit"},
        {LocalizedString.Dat_LabelDocumentSymbol, "DocumentFormatSymbol"},
        {LocalizedString.Dat_LabelFormatUCC128Enabled, "UCC128Enabled"},
        {LocalizedString.Dat_LabelTemplate, "LabelTemplate"},
        {LocalizedString.Dat_MaxPerPallet, "MaxPerPallet"},
        {LocalizedString.Dat_ProductId, "ProductId"},
        {LocalizedString.Dat_RFIDEnabled, "RFIDEnabled"},
        {LocalizedString.Dat_Symbol, "Symbol"},
        {LocalizedString.Dat_TAG_Reader, "ReaderId"},
        {LocalizedString.Dat_TAG_Timestamp, "TimeStamp"},
        {LocalizedString.Default_PrintDarkness, "15"},
        {LocalizedString.Default_PrintSpeed, "4"},
        {LocalizedString.Error_Caption2, "Product list: "},
        {LocalizedString.Error_Caption3, "Product or shipper lookup: "},
        {LocalizedString.Error_Caption9, "Shipping status lookup: "},
        {LocalizedString.Error_Caption10, "Shipping status read: "},
        {LocalizedString.Error_Caption11, "Shipping status update: "},
        {LocalizedString.Error_Caption12, "Tag activity log: "},
        {LocalizedString.Error_Caption13, "Tag status update: "},
        {LocalizedString.Error_Caption14, "BU partner lookup: {0}"},
        {LocalizedString.Error_Caption16, "Carrier lookup: "},
        {LocalizedString.Error_Caption17, "Tag status lookup: "},
        {LocalizedString.Error_Caption21, "Production status lookup: "},
        {LocalizedString.Error_Caption26, "Row read: "},
        {LocalizedString.Error_Caption27, "Shipping label template list: "},
        {LocalizedString.Error_Caption28, "Shipping label template save: "},
        {LocalizedString.Error_Caption29, "Declared value lookup: {0}"},
        {LocalizedString.Error_Caption30, "Packing label template lookup: "},
        {LocalizedString.Error_Caption31, "Country lookup: "},
        {LocalizedString.Error_Caption34, "Sales division lookup: "},
        {LocalizedString.Error_Caption40, "SAP post log: "},
        {LocalizedString.Error_Caption41, "SAP reply log: "},
        {LocalizedString.Error_Caption42, "Shipping label template lookup: "},
        {LocalizedString.Error_Caption43, "Shipping label template delete: "},
        {LocalizedString.GridVal_LabelFormatSymbol, "SCS"},
        {LocalizedString.InsertLastShippedPkgNum, "INSERT INTO ShippingStatus (LineNum, LastShippedPkgNum, TimeStamp) VALUES (@p0, @p1, @p2)"},
        {LocalizedString.InsertTagStatusSQLCmd, "INSERT INTO TagStatus (EPC, GTIN14, ReaderId, TimeStamp) VALUES (@p0, @p1, @p2, @p3)"},
        {LocalizedString.InsertTagStatusSQLCmdWithPallet, "INSERT INTO TagStatus (EPC, GTIN14, ReaderId, PalletId, TimeStamp) VALUES (@p0, @p1, @p2, @p3, @p4)"},
        {LocalizedString.LabelPrtDark, "PrintDarkness"},
        {LocalizedString.LabelPrtSpd, "PrintSpeed"},
        {LocalizedString.Last_Shipped_Pkg_Num, "LastShippedPkgNum"},
        {LocalizedString.LineNum_Format, "00"},
        {LocalizedString.LogSAPPostSQLCmd, "INSERT INTO SAPLog (SensorId, ReaderId, ObsId, PostTime, Status, StatusCode) VALUES (@p0, @p1, @p2, @p3, @p4, @p5)"},
        {LocalizedString.LogSAPReplySQLCmd, "INSERT INTO SAPLog (SensorId, ReaderId, ObsId, ReplyTime, Status, MessageNum, ExtCmd) VALUES (@p0, @p1, @p2, @p3, @p4, @p5, @p6)"},
        {LocalizedString.LogSAPReplyUpdateSQLCmd, "UPDATE SAPLog SET ReplyTime = @p3, Status = @p4, MessageNum = @p5, ExtCmd = @p6 WHERE ObsId = @p2"},
        {LocalizedString.LogShippingResults, "INSERT INTO ShippingResults (TimeStamp, DocNum, BUPartner, PkgNum, MSN, TrackingNum) VALUES (@p0, @p1, @p2, @p3, @p4, @p5)"},
        {LocalizedString.LogTagActivitySQLCmd, "INSERT INTO TagActivity (EPC, GTIN14, SensorId, ReaderId, Status, TimeStamp) VALUES (@p0, @p1, @p2, @p3, @p4, @p5)"},
        {LocalizedString.LogTagActivityStatusStringNotSent, "Not sent"},
        {LocalizedString.LookupTagStatusSQLCmd, "SELECT ReaderId, TimeStamp FROM TagStatus WHERE EPC = @p0"},
        {LocalizedString.Param_Suffix_ProdInd, "ProdInd"},
        {LocalizedString.Param_Suffix_StackQTY, "StackQty"},
        {LocalizedString.ProdInd_Param, "Line"},
        {LocalizedString.ProductID_Param, "@ProductID"},
        {LocalizedString.SalesDiv, "SalesDiv"},
        {LocalizedString.SetLastShippedPkgNum, "UPDATE ShippingStatus SET LastShippedPkgNum = @p1, TimeStamp = @p2 WHERE LineNum = @p0"},
        {LocalizedString.sp_GetShippingLabelTemplateList, "sp_GetShippingLabelTemplateList"},
        {LocalizedString.sp_LookupDeclaredValue, "sp_LookupDeclaredValue"},
        {LocalizedString.sql_AddSLT, "INSERT INTO ShippingLabelTemplates (BUPartner, Description, LabelTemplate) VALUES (@p0, @p1, @p2)"},
        {LocalizedString.sql_DeleteSLT, "DELETE FROM ShippingLabelTemplates WHERE BUPartner = @p0"},
        {LocalizedString.sql_GetMaxCountFromMixHist, "SELECT MAX(SerialNum) FROM MixHist WHERE GTIN14 = @p0 AND Indicator = @p1 AND ScanTime <= @p2"},
        {LocalizedString.sql_GetMixedLine, "SELECT MixedLine FROM MixHist WHERE GTIN14 = @p0 AND Indicator = @p1"},
        {LocalizedString.sql_GetMixedLineIndicator, "SELECT Indicator FROM MixHist WHERE GTIN14 = @p0 AND Indicator = @p1"},
        {LocalizedString.sql_GetMixProdMaxCountFromMixHist, "SELECT MAX(StackQty) FROM MixHist WHERE GTIN14 = @p0 AND Indicator = @p1 AND ScanTime <= @p2"},
        {LocalizedString.sql_GetScanEndFromMixHist, "SELECT MAX(ScanEnd) FROM MixHist WHERE GTIN14 = @p0 AND Indicator = @p1 AND ScanTime <= @p2"},
        {LocalizedString.sql_LookupBupartnerForceLoadInOrder, "SELECT ForceLoadInOrder FROM BUPartners WHERE BUPartner = @p0"},
        {LocalizedString.sql_LookupCarrierInfo, "SELECT SCS, DocumentFormatSymbol, UCC128Enabled, PrintSpeed, PrintDarkness FROM Carriers WHERE VendorNumber = @p0"},
        {LocalizedString.sql_LookupCountrySymbol, "SELECT Symbol FROM Countries WHERE CountryAbbr = @p0"},
        {LocalizedString.sql_LookupPackingLabelTemplate, "SELECT LabelTemplate FROM PackingLabelTemplates WHERE BUPartner = @p0"},
        {LocalizedString.sql_LookupProduct, "SELECT GTIN14, ProductId, Description, InvertLabel, MaxPerPallet, RFIDEnabled, IsAKit, CasePackQty FROM Products WHERE GTIN14 = @p0"},
        {LocalizedString.sql_LookupSalesDivision, "SELECT SalesDiv FROM SalesDivisions WHERE Code = @p0"},
        {LocalizedString.sql_LookupShipper, "SELECT Shipper FROM Shippers WHERE CustNum = @p0"},
        {LocalizedString.sql_LookupShippingLabelTemplate, "SELECT LabelTemplate FROM ShippingLabelTemplates WHERE BUPartner = @p0"},
        {LocalizedString.sql_LookupShippingStatus, "SELECT LastShippedPkgNum FROM ShippingStatus WHERE LineNum = @p0"},
        {LocalizedString.sql_UpdateSLT, "UPDATE ShippingLabelTemplates SET Description = @p1, LabelTemplate = @p2 WHERE BUPartner = @p0"},
        {LocalizedString.SQL_Error_Caption3, "Shipping results log: "},
        {LocalizedString.UpdatePalletTagIdSQLCmd, "UPDATE Pallets SET TagId = @p1 WHERE PalletId = @p0"},
        {LocalizedString.UpdateTagStatusSQLCmd, "UPDATE TagStatus SET ReaderId = @p1, TimeStamp = @p2 WHERE EPC = @p0"},
        {LocalizedString.UpdateTagStatusSQLCmdWithPallet, "UPDATE TagStatus SET ReaderId = @p1, PalletId = @p2, TimeStamp = @p3 WHERE EPC = @p0"},
        {LocalizedString.Walmart_S2SBUPartner, "S2S"}
    }

    ''' <summary>
    ''' The dictionary indexer throws KeyNotFoundException for a value with no entry, such as an
    ''' integer cast to LocalizedString that names no member.
    ''' </summary>
    Public Shared Function Lookup(ByVal Key As LocalizedString) As String
        Return Texts(Key)
    End Function

End Class

''' <summary>
''' SQL texts of the shipping database; their values are the command's parameters @p0, @p1, ...
''' </summary>
Public Enum SqlTexts
    LookUpBatch
    LookupThirdPartyBillingInfo
End Enum

Public NotInheritable Class SqlText

    Public Shared Function [Get](ByVal Text As SqlTexts) As String
        Select Case Text
            Case SqlTexts.LookUpBatch
                ' The ORDER BY returns a batch's deliveries in DocNum order.
                Return "SELECT DocNum FROM DeliveryBatches WHERE BatchId = @p0 ORDER BY DocNum"
            Case Else
                Return "SELECT ThirdPartyBillingAcct, Contact, Address1, Address2, Address3, City, State, PostalCode, Country, Company, Phone, Email, Fax, IsResidential" &
                       " FROM ThirdPartyBilling WHERE CustId = @p0 AND DistChannel = @p1 AND Division = @p2 AND CarrierCode = @p3"
        End Select
    End Function

End Class

''' <summary>
''' These are the billing query's columns plus LookUpBatch's DocNum, spelled exactly as in the
''' SELECTs of SqlText.Get, so renaming a column in one place needs the other changed too.
''' </summary>
Public NotInheritable Class SqlColumnNames
    Public Const DocNum As String = "DocNum"
    Public Const ThirdPartyBillingAcct As String = "ThirdPartyBillingAcct"
    Public Const Contact As String = "Contact"
    Public Const Address1 As String = "Address1"
    Public Const Address2 As String = "Address2"
    Public Const Address3 As String = "Address3"
    Public Const City As String = "City"
    Public Const State As String = "State"
    Public Const PostalCode As String = "PostalCode"
    Public Const Country As String = "Country"
    Public Const Company As String = "Company"
    Public Const Phone As String = "Phone"
    Public Const Email As String = "Email"
    Public Const Fax As String = "Fax"
    Public Const IsResidential As String = "IsResidential"
End Class
