''' <summary>
''' The program's constants: SAP delivery field codes, validation messages, SAP service paths and
''' client ids. Its name hides Microsoft.VisualBasic.Constants inside the program.
''' </summary>
Public Module Constants

    Public Const cTrue As Boolean = True
    Public Const cFalse As Boolean = False
    ' Results of the reader's commands (RfidReader): each starts at cSuccess and is set to cFail when
    ' the reply arrives without error, and the callers take True as success.
    Public Const cSuccess As Boolean = False
    Public Const cFail As Boolean = True

    ' SAP partner functions of a delivery's addresses (ADDR1_VAL.ADDR_GROUP).
    Public Const cAddrGroupShipTo As String = "WE"
    Public Const cAddrGroupBillTo As String = "RE"
    Public Const cAddrGroupCarrier As String = "SP"
    Public Const cAddressCSR As String = "EP"

    ' Text ids of a delivery's text lines (TLINE.TDNAME).
    Public Const cNameOfDeliveryType As String = "YTYP"
    Public Const cSpecialLabel2 As String = "YUE1"
    Public Const cPalletTagInfo2 As String = "YUE2"
    Public Const cPalletTagInfo3 As String = "YUE3"

    ' Paths of the SAP web services on SAPAIIServer:SAPAIIPort; the SAP client id is appended.
    Public Const cGetDeliveryServicePath As String = "/sap/bc/srt/rfc/sap/Z_GET_DELIVERY_RFID_NEW?sap-client="
    Public Const cGetDocumentItemServicePath As String = "/sap/bc/srt/rfc/sap/Z_GET_DOCUMENT_ITEM?sap-client="

    ' The SAP servers whose deliveries are in client 300; every other server uses client 110.
    Public Const cPortalServer As String = "rfidserver1.customer.example"
    Public Const cPortalServerDev As String = "rfidserver2.customer.example"
    Public Const cSAPClientId300 As Integer = 300
    Public Const cSAPClientId110 As Integer = 110

    ' Delivery validation messages; {0} is the index of the item or LIPS row.
    Public Const cSAPAIIErrorEmptyNameInAddr1 As String = "The ship-to address has no name."
    Public Const cSAPAIIErrorEmptyStreetInAddr1 As String = "The ship-to address has no street."
    Public Const cSAPAIIErrorEmptyCityInAddr1 As String = "The ship-to address has no city."
    Public Const cSAPAIIErrorEmptyRegionInAddr1 As String = "The ship-to address has no region."
    Public Const cSAPAIIErrorEmptyZipInAddr1 As String = "The ship-to address has no postal code."
    Public Const cSAPAIIErrorEmptyNameInEPAddr As String = "The customer service address has no name."
    Public Const cSAPAIIErrorNoShipAddr As String = "The delivery has no ship-to address."
    Public Const cSAPAIIErrorNoEPAddr As String = "The delivery has no customer service address."
    Public Const cSAPAIIErrorNoREAddr As String = "The delivery has no bill-to address."
    Public Const cSAPAIIErrorNoDocData As String = "The delivery has no document data."
    Public Const cSAPAIIErrorEmptyBUPartner As String = "The delivery document has no business partner."
    Public Const cSAPAIIErrorDocItemCountNotEqLIPSCnt As String = "The delivery has {0} document items but {1} LIPS rows."
    Public Const cSAPAIIErrorNoDocItemInfo As String = "The delivery has no document items."
    Public Const cSAPAIIErrorDuplicateDocItemId As String = "Document item {0} repeats an item id."
    Public Const cSAPAIIErrorDuplicateLIPSPOSNR As String = "LIPS row {0} repeats an item number."
    Public Const cSAPAIIErrorNoLIPSPOSNR As String = "Document item {0} has no LIPS row."
    Public Const cSAPAIIErrorEmptyProdIdInDocItem As String = "Document item {0} has no product id."
    Public Const cSAPAIIErrorEmptyProdDescInDocItem As String = "Document item {0} has no product description."
    Public Const cSAPAIIErrorNonPositiveExpQty As String = "Document item {0} has a negative expected quantity."
    Public Const cSAPAIIErrorNonPositiveActQty As String = "Document item {0} has a negative actual quantity."
    Public Const cSAPAIIErrorActQtyGTExpQty As String = "Document item {0} has more actual than expected quantity."
    Public Const cSAPAIIErrorEmptyBSTKDInLIPS As String = "LIPS row {0} has no customer purchase order."
    Public Const cSAPAIIErrorEmptyVGBELInLIPS As String = "LIPS row {0} has no reference document."
    Public Const cSAPAIIErrorEmptyEAN11InLIPS As String = "LIPS row {0} has no EAN."

    ' Label printing (ShippingManager): both the printed and the kept copy of a shipping label
    ' use the carrier's label when the order has one; the department whose labels go to the
    ' direct-ship printer; the line separator between kept labels.
    Public Const EMULATE_ZEBRA As Boolean = True
    Public Const USE_THERMAL_4x3_LABELS As Boolean = True
    Public Const FIEDLER_CODE As String = "FIEDLER"
    Public Const CRLF As String = vbCrLf

    ' SAP AII message numbers: the first one, and the reply that confirms goods issue.
    Public Const SAPMessageNum1 As Integer = 1
    Public Const MsgNumberGoodsIssuedToCustomer As Integer = 999

    ' The shipper that drop-ship orders are shipped under, and the folder where their labels are
    ' kept.
    Public Const BRIRONO As String = "BRIRONO"
    Public ReadOnly LabelFolder As String = IO.Path.Combine(Application.StartupPath, "Labels")

    ''' <summary>
    ''' Writes the settings to the program's configuration file.
    ''' </summary>
    Friend Sub UpdateConfigFile(ByVal Settings As My.MySettings)
        Settings.Save()
    End Sub

End Module

''' <summary>
''' Commands that a PML observation carries to SAP AII.
''' </summary>
Public NotInheritable Class SAPOrderCmds
    ''' <summary>Completes a delivery in SAP although not all of its cartons were shipped.</summary>
    Public Const FORCECOMPLETE As String = "FORCECOMPLETE"
End Class

''' <summary>
''' SAP distribution channels that route labels differently.
''' </summary>
Public NotInheritable Class DistributionChannels
    Public Const WALMART As String = "03"
End Class

''' <summary>
''' The status codes that SAP AII's reply carries in its process element (SAPReplyInfo.ExtCmd).
''' </summary>
Public NotInheritable Class AppControl
    Public NotInheritable Class SapSC
        Public Const code_SendOK As String = "OK"
        Public Const code_SendWarn As String = "WARN"
        Public Const code_SendError As String = "ERROR"
        Public Const code_SendFatal As String = "FATAL"
    End Class
End Class

''' <summary>
''' The program's prompts, formatted with their arguments.
''' </summary>
Public NotInheritable Class Translation
    Public Shared Function GetText(ByVal Text As String, ByVal ParamArray Args() As Object) As String
        Return String.Format(Text, Args)
    End Function
End Class

''' <summary>
''' Status flags of the I/O controller kept as files in the program's folder: a status is Running
''' while the file <controller>.<status> exists there.
''' </summary>
Public Module File_status

    Public Enum State
        Stopped
        Running
    End Enum

    Public Function GetPLCStatus(ByVal PLCName As String, ByVal StatusName As String, ByVal CheckFile As Boolean) As State
        If CheckFile AndAlso IO.File.Exists(IO.Path.Combine(Application.StartupPath, PLCName & "." & StatusName)) Then Return State.Running
        Return State.Stopped
    End Function

End Module
