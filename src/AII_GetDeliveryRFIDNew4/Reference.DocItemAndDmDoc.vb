' Defines the XML shapes of two record types exchanged with a SOAP web service in the functions
' mc-style namespace, and the event arguments handed back when an asynchronous document-get call
' finishes. XmlSerializer maps each public property to an unqualified child element, writing byte
' arrays as base64 text and Decimal fields as plain numbers. The event arguments keep the object
' array passed to their constructor and expose five typed tables by fixed position, with header
' records in slot 1 and item records in slot 2. Every result accessor first rethrows any error or
' cancellation of the call, so results can only be read after a successful completion.
Option Strict Off
Option Explicit On

Imports System.ComponentModel
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace AII_GetDeliveryRFIDNew4
    
    ''' <summary>
    ''' One line of a document, pairing expected and actual quantities and source and destination
    ''' locations. The XML type name is set explicitly and differs from the class name, so renaming
    ''' the class leaves the wire format alone, while changing TypeName or the namespace breaks
    ''' matching with the service schema.
    ''' </summary>
    <System.SerializableAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "2.0.50727.4016"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute(TypeName:="_-ain_-uiDocItemStr", [Namespace]:="urn:sap-com:document:sap:soap:functions:mc-style")>  _
    Public Class _ain_uiDocItemStr
        
        ''' <summary>
        ''' Holds the identifier of the owning document as raw bytes. It links this line to the
        ''' header record whose Docguid carries the same bytes.
        ''' </summary>
        Private docGuidField() As Byte
        
        ''' <summary>
        ''' Holds the line's own identifier as raw bytes, next to the readable DocItmId string.
        ''' </summary>
        Private docItmGuidField() As Byte
        
        Private docItmIdField As String
        
        Private actionTypeField As String
        
        Private prodIdField As String
        
        Private prodDescField As String
        
        ''' <summary>
        ''' Expected and actual quantities are value types with no matching Specified flags, so both
        ''' are always serialized and an unset quantity goes out as 0, not as a missing element.
        ''' </summary>
        Private expQuantityField As Decimal
        
        Private actQuantityField As Decimal
        
        Private uomField As String
        
        Private expSrcLocIdField As String
        
        Private expSrcLocTypeField As String
        
        Private expDstLocIdField As String
        
        Private expDstLocTypeField As String
        
        Private actSrcLocIdField As String
        
        Private actSrcLocTypeField As String
        
        Private actDstLocIdField As String
        
        Private actDstLocTypeField As String
        
        ''' <summary>
        ''' Serialized as base64 text. A Nothing array leaves the element out of the XML, while an
        ''' empty array writes an empty element, so the two cases differ on the wire.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, DataType:="base64Binary")>  _
        Public Property DocGuid() As Byte()
            Get
                ' Returns the stored array itself, not a copy, so a caller that changes its bytes
                ' changes this record as well.
                Return Me.docGuidField
            End Get
            Set
                ' Keeps the caller's array reference. Later changes the caller makes to that array
                ' show up here too.
                Me.docGuidField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, DataType:="base64Binary")>  _
        Public Property DocItmGuid() As Byte()
            Get
                Return Me.docItmGuidField
            End Get
            Set
                Me.docItmGuidField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public Property DocItmId() As String
            Get
                Return Me.docItmIdField
            End Get
            Set
                Me.docItmIdField = value
            End Set
        End Property
        
        ''' <summary>
        ''' Kept as free text. No allowed values are checked here, so any string, Nothing included,
        ''' passes through to the XML unchanged.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public Property ActionType() As String
            Get
                Return Me.actionTypeField
            End Get
            Set
                Me.actionTypeField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public Property ProdId() As String
            Get
                Return Me.prodIdField
            End Get
            Set
                Me.prodIdField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public Property ProdDesc() As String
            Get
                Return Me.prodDescField
            End Get
            Set
                Me.prodDescField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public Property ExpQuantity() As Decimal
            Get
                Return Me.expQuantityField
            End Get
            Set
                Me.expQuantityField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public Property ActQuantity() As Decimal
            Get
                Return Me.actQuantityField
            End Get
            Set
                Me.actQuantityField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public Property Uom() As String
            Get
                Return Me.uomField
            End Get
            Set
                Me.uomField = value
            End Set
        End Property
        
        ''' <summary>
        ''' The four expected location fields and the four actual location fields form matching ID
        ''' and type pairs for source and destination, each serialized as its own independent
        ''' element.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public Property ExpSrcLocId() As String
            Get
                Return Me.expSrcLocIdField
            End Get
            Set
                Me.expSrcLocIdField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public Property ExpSrcLocType() As String
            Get
                Return Me.expSrcLocTypeField
            End Get
            Set
                Me.expSrcLocTypeField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public Property ExpDstLocId() As String
            Get
                Return Me.expDstLocIdField
            End Get
            Set
                Me.expDstLocIdField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public Property ExpDstLocType() As String
            Get
                Return Me.expDstLocTypeField
            End Get
            Set
                Me.expDstLocTypeField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public Property ActSrcLocId() As String
            Get
                Return Me.actSrcLocIdField
            End Get
            Set
                Me.actSrcLocIdField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public Property ActSrcLocType() As String
            Get
                Return Me.actSrcLocTypeField
            End Get
            Set
                Me.actSrcLocTypeField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public Property ActDstLocId() As String
            Get
                Return Me.actDstLocIdField
            End Get
            Set
                Me.actDstLocIdField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public Property ActDstLocType() As String
            Get
                Return Me.actDstLocTypeField
            End Get
            Set
                Me.actDstLocTypeField = value
            End Set
        End Property
    End Class
    
    ''' <summary>
    ''' Header record of a document, carrying its identifiers, partner references and two numeric
    ''' date fields. Its items arrive separately as _ain_uiDocItemStr records, linked through the
    ''' document GUID bytes.
    ''' </summary>
    <System.SerializableAttribute(),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="urn:sap-com:document:sap:soap:functions:mc-style", TypeName:="_-ain_-dmDoc"),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "2.0.50727.4016"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class _ain_dmDoc
        
        ''' <summary>
        ''' Each string field is written only when it is not Nothing, so unset text fields are left
        ''' out of the XML.
        ''' </summary>
        Private clientField As String
        
        Private docguidField() As Byte
        
        Private docidField As String
        
        Private refdocidField As String
        
        Private doctypeField As String
        
        Private actiontypeField As String
        
        ''' <summary>
        ''' Both date fields are stored as Decimal, not DateTime, and nothing here converts them.
        ''' Any date encoding is left to the caller, and an unset value is still sent as 0.
        ''' </summary>
        Private duedateField As Decimal
        
        Private expirydateField As Decimal
        
        Private bupartnerField As String
        
        ''' <summary>
        ''' Address references are kept as raw byte arrays and serialized as base64, like the
        ''' document GUID.
        ''' </summary>
        Private buaddressguidField() As Byte
        
        Private shiptopartyField As String
        
        Private shiptoaddressgField() As Byte
        
        Private lofsysField As String
        
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public Property Client() As String
            Get
                Return Me.clientField
            End Get
            Set
                Me.clientField = value
            End Set
        End Property
        
        ''' <summary>
        ''' The property name differs from DocGuid in the item class only by letter case, and each
        ''' class has its own distinct XML element name.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, DataType:="base64Binary")>  _
        Public Property Docguid() As Byte()
            Get
                Return Me.docguidField
            End Get
            Set
                Me.docguidField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public Property Docid() As String
            Get
                Return Me.docidField
            End Get
            Set
                Me.docidField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public Property Refdocid() As String
            Get
                Return Me.refdocidField
            End Get
            Set
                Me.refdocidField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public Property Doctype() As String
            Get
                Return Me.doctypeField
            End Get
            Set
                Me.doctypeField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public Property Actiontype() As String
            Get
                Return Me.actiontypeField
            End Get
            Set
                Me.actiontypeField = value
            End Set
        End Property
        
        ''' <summary>
        ''' No range or format check is made, so a negative or fractional value is accepted and
        ''' serialized as it is.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public Property Duedate() As Decimal
            Get
                Return Me.duedateField
            End Get
            Set
                Me.duedateField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public Property Expirydate() As Decimal
            Get
                Return Me.expirydateField
            End Get
            Set
                Me.expirydateField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public Property Bupartner() As String
            Get
                Return Me.bupartnerField
            End Get
            Set
                Me.bupartnerField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, DataType:="base64Binary")>  _
        Public Property Buaddressguid() As Byte()
            Get
                Return Me.buaddressguidField
            End Get
            Set
                Me.buaddressguidField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public Property Shiptoparty() As String
            Get
                Return Me.shiptopartyField
            End Get
            Set
                Me.shiptopartyField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, DataType:="base64Binary")>  _
        Public Property Shiptoaddressg() As Byte()
            Get
                Return Me.shiptoaddressgField
            End Get
            Set
                Me.shiptoaddressgField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public Property Lofsys() As String
            Get
                Return Me.lofsysField
            End Get
            Set
                Me.lofsysField = value
            End Set
        End Property
    End Class
    
    ''' <summary>
    ''' Carries the result of an asynchronous document-get call to its Completed handler. The base
    ''' class stores the error, cancellation flag and user state, and this class adds the raw result
    ''' array.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.4016"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class ZwsDocGetCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Raw results in a fixed order: 0 addresses, 1 document headers, 2 document items, 3
        ''' lines, 4 the final table. The accessors below depend on this order.
        ''' </summary>
        Private results() As Object
        
        ''' <summary>
        ''' Friend scope means only code in this assembly can build the arguments, which keeps the
        ''' result array and its order under the proxy's control.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            ' The base constructor must receive the error and cancellation state so that
            ' RaiseExceptionIfNecessary can rethrow them later.
            MyBase.New(exception, cancelled, userState)
            ' Stores the caller's array reference directly. If the array has fewer than five
            ' slots, the higher accessors throw IndexOutOfRangeException.
            Me.results = results
        End Sub
        
        Public ReadOnly Property TAddr() As Zaddr1Val()
            Get
                ' Throws TargetInvocationException wrapping the call's error, or
                ' InvalidOperationException when the call was cancelled, so a failed call never
                ' returns partial tables.
                Me.RaiseExceptionIfNecessary
                ' CType returns Nothing for an empty slot and throws InvalidCastException when the
                ' slot holds anything other than this array type.
                Return CType(Me.results(0),Zaddr1Val())
            End Get
        End Property
        
        Public ReadOnly Property TDmDoc() As _ain_dmDoc()
            Get
                Me.RaiseExceptionIfNecessary
                ' Slot 1 holds the header records. Swapping this index with slot 2 would cause an
                ' invalid cast, because the two classes are unrelated types.
                Return CType(Me.results(1),_ain_dmDoc())
            End Get
        End Property
        
        Public ReadOnly Property TDocItem() As _ain_uiDocItemStr()
            Get
                Me.RaiseExceptionIfNecessary
                ' Slot 2 holds the item records, whose DocGuid bytes point back to a header's
                ' Docguid.
                Return CType(Me.results(2),_ain_uiDocItemStr())
            End Get
        End Property
        
        Public ReadOnly Property TLines() As Ztline()
            Get
                Me.RaiseExceptionIfNecessary
                ' Same pattern as the other accessors. The cast happens on every read, so repeated
                ' reads return the same array instance, not a fresh copy.
                Return CType(Me.results(3),Ztline())
            End Get
        End Property
        
        Public ReadOnly Property TZlips() As ZLIPS()
            Get
                Me.RaiseExceptionIfNecessary
                ' Last slot. Reading it also checks for errors first, so the accessors can be read
                ' in any order, and each one rethrows on its own.
                Return CType(Me.results(4),ZLIPS())
            End Get
        End Property
    End Class
    
End Namespace
