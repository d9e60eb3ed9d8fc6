Option Strict Off
Option Explicit On

Imports System.ComponentModel
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace AII_GetDocumentItem
    
    ''' <summary>
    ''' Client proxy for one SOAP operation, ZWS_DOC_ITEM, sent as document/literal wrapped XML
    ''' under the binding namespace. The synchronous call blocks and returns the item table through
    ''' a ByRef argument. The asynchronous overloads hand the same table to ZWS_DOC_ITEMCompleted
    ''' instead. Endpoint and credential handling come from the base SoapHttpClientProtocol,
    ''' adjusted by the shadowed Url and UseDefaultCredentials below.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.4016"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="Z_GET_DOCUMENT_ITEMSoapBinding", [Namespace]:="urn:sap-com:document:sap:rfc:functions"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class Z_GET_DOCUMENT_ITEMService
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
        
        ''' <summary>
        ''' Completion delegate, created lazily by the first ZWS_DOC_ITEMAsync call and kept for the
        ''' life of the instance.
        ''' </summary>
        Private ZWS_DOC_ITEMOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' False only while the credentials still hold the value the constructor chose for a
        ''' localhost endpoint. Once it is True, the Url setter stops touching
        ''' UseDefaultCredentials.
        ''' </summary>
        Private useDefaultCredentialsSetExplicitly As Boolean
        
        ''' <summary>
        ''' The endpoint comes from application settings. A localhost endpoint sends the current
        ''' Windows credentials. Any other endpoint is marked explicit at once, so later Url changes
        ''' never alter credentials for this instance.
        ''' </summary>
        Public Sub New()
            MyBase.New
            Me.Url = My.MySettings.Default.Outbound_Verify_AII_GetDocumentItem_Z_GET_DOCUMENT_ITEMService
            ' The settings value is parsed as a System.Uri here, so a relative or malformed
            ' endpoint makes the constructor throw rather than fall back.
            If (Me.IsLocalFileSystemWebService(Me.Url) = true) Then
                Me.UseDefaultCredentials = true
                Me.useDefaultCredentialsSetExplicitly = false
            Else
                Me.useDefaultCredentialsSetExplicitly = true
            End If
        End Sub
        
        ''' <summary>
        ''' Shadows the base Url so that a move off localhost drops credentials the constructor
        ''' switched on by itself. The test uses the old MyBase.Url, not value. Because this is
        ''' Shadows rather than Overrides, setting Url through a SoapHttpClientProtocol reference
        ''' skips the check.
        ''' </summary>
        Public Shadows Property Url() As String
            Get
                Return MyBase.Url
            End Get
            Set
                If (((Me.IsLocalFileSystemWebService(MyBase.Url) = true)  _
                            AndAlso (Me.useDefaultCredentialsSetExplicitly = false))  _
                            AndAlso (Me.IsLocalFileSystemWebService(value) = false)) Then
                    ' This writes MyBase directly rather than the shadowed property, so the flag
                    ' stays False and a later move back to localhost does not turn credentials on
                    ' again.
                    MyBase.UseDefaultCredentials = false
                End If
                MyBase.Url = value
            End Set
        End Property
        
        ''' <summary>
        ''' Any assignment here, even False, marks the choice as explicit, so later Url changes
        ''' leave credentials alone. Like Url, this applies only when called through this type.
        ''' </summary>
        Public Shadows Property UseDefaultCredentials() As Boolean
            Get
                Return MyBase.UseDefaultCredentials
            End Get
            Set
                MyBase.UseDefaultCredentials = value
                Me.useDefaultCredentialsSetExplicitly = true
            End Set
        End Property
        
        ''' <summary>
        ''' Raised only for calls started with ZWS_DOC_ITEMAsync. The synchronous ZWS_DOC_ITEM never
        ''' raises it.
        ''' </summary>
        Public Event ZWS_DOC_ITEMCompleted As ZWS_DOC_ITEMCompletedEventHandler
        
        ''' <summary>
        ''' The empty first argument sends an empty SOAPAction. With Wrapped style, the request body
        ''' is one ZWS_DOC_ITEM element holding unqualified IV_BTD_EXTID and T_DOC_ITEM elements,
        ''' and T_DOC_ITEM is written as a list of item elements. The table is ByRef, so the
        ''' caller's current contents are sent as input and then replaced by the server's table.
        ''' Faults and HTTP errors surface as exceptions from Invoke, and the caller's variable is
        ''' then left unchanged.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("", RequestNamespace:="urn:sap-com:document:sap:rfc:functions", ResponseNamespace:="urn:sap-com:document:sap:rfc:functions", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Sub ZWS_DOC_ITEM(<System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> ByVal IV_BTD_EXTID As String, <System.Xml.Serialization.XmlArrayAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified), System.Xml.Serialization.XmlArrayItemAttribute("item", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable:=false)> ByRef T_DOC_ITEM() As _AIN_UI_DOC_ITEM_STR)
            ' The argument array must follow this method's parameter order, because values are
            ' matched by position.
            Dim results() As Object = Me.Invoke("ZWS_DOC_ITEM", New Object() {IV_BTD_EXTID, T_DOC_ITEM})
            ' Overwrites the caller's variable. A table missing from the response leaves it
            ' Nothing.
            T_DOC_ITEM = CType(results(0),_AIN_UI_DOC_ITEM_STR())
        End Sub
        
        ''' <summary>
        ''' Passes Nothing as userState, so a handler cannot tell concurrent calls made through this
        ''' overload apart by UserState.
        ''' </summary>
        Public Overloads Sub ZWS_DOC_ITEMAsync(ByVal IV_BTD_EXTID As String, ByVal T_DOC_ITEM() As _AIN_UI_DOC_ITEM_STR)
            Me.ZWS_DOC_ITEMAsync(IV_BTD_EXTID, T_DOC_ITEM, Nothing)
        End Sub
        
        ''' <summary>
        ''' T_DOC_ITEM is ByVal here, so the caller's array is never replaced. The returned table
        ''' arrives only through ZWS_DOC_ITEMCompletedEventArgs.T_DOC_ITEM.
        ''' </summary>
        Public Overloads Sub ZWS_DOC_ITEMAsync(ByVal IV_BTD_EXTID As String, ByVal T_DOC_ITEM() As _AIN_UI_DOC_ITEM_STR, ByVal userState As Object)
            ' The delegate is created once and then reused for every asynchronous call on this
            ' instance.
            If (Me.ZWS_DOC_ITEMOperationCompleted Is Nothing) Then
                Me.ZWS_DOC_ITEMOperationCompleted = AddressOf Me.OnZWS_DOC_ITEMOperationCompleted
            End If
            ' Completion is posted through the synchronization context current at this call. If
            ' the call starts on the UI thread, ZWS_DOC_ITEMCompleted runs there and can update
            ' controls directly.
            Me.InvokeAsync("ZWS_DOC_ITEM", New Object() {IV_BTD_EXTID, T_DOC_ITEM}, Me.ZWS_DOC_ITEMOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Called through the cached delegate. The base class passes an InvokeCompletedEventArgs,
        ''' which is why the cast below never needs a type check.
        ''' </summary>
        Private Sub OnZWS_DOC_ITEMOperationCompleted(ByVal arg As Object)
            ' If no handler is attached, the result is dropped, including any error.
            If (Not (Me.ZWS_DOC_ITEMCompletedEvent) Is Nothing) Then
                ' Results, Error and Cancelled are copied into the typed args unchanged. The
                ' handler decides what to do with a failure when it reads T_DOC_ITEM.
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent ZWS_DOC_ITEMCompleted(Me, New ZWS_DOC_ITEMCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Cancels the pending call that was started with this userState. Its handler then sees
        ''' Cancelled as True, and reading T_DOC_ITEM throws.
        ''' </summary>
        Public Shadows Sub CancelAsync(ByVal userState As Object)
            MyBase.CancelAsync(userState)
        End Sub
        
        ''' <summary>
        ''' Decides whether an endpoint counts as a local development server. It needs both a port
        ''' of 1024 or above and the literal host name localhost, matched without regard to case.
        ''' </summary>
        Private Function IsLocalFileSystemWebService(ByVal url As String) As Boolean
            If ((url Is Nothing)  _
                        OrElse (url Is String.Empty)) Then
                Return false
            End If
            ' System.Uri throws UriFormatException for relative or malformed text, and that
            ' exception propagates to the constructor or Url setter.
            Dim wsUri As System.Uri = New System.Uri(url)
            If ((wsUri.Port >= 1024)  _
                        AndAlso (String.Compare(wsUri.Host, "localHost", System.StringComparison.OrdinalIgnoreCase) = 0)) Then
                Return true
            End If
            Return false
        End Function
    End Class
    
    ''' <summary>
    ''' XML type "_-AIN_-UI_DOC_ITEM_STR" in the rfc:functions namespace, with upper-case element
    ''' names. It carries the same fields as _ain_uiDocItemStr but cannot stand in for it on the
    ''' wire.
    ''' </summary>
    <System.SerializableAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "2.0.50727.4016"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute(TypeName:="_-AIN_-UI_DOC_ITEM_STR", [Namespace]:="urn:sap-com:document:sap:rfc:functions")>  _
    Public Class _AIN_UI_DOC_ITEM_STR
        
        ''' <summary>
        ''' The two GUID fields hold raw bytes, and the XmlSerializer turns them into base64 text on
        ''' the wire.
        ''' </summary>
        Private dOC_GUIDField() As Byte
        
        Private dOC_ITM_GUIDField() As Byte
        
        Private dOC_ITM_IDField As String
        
        Private aCTION_TYPEField As String
        
        Private pROD_IDField As String
        
        Private pROD_DESCField As String
        
        ''' <summary>
        ''' Both quantities are Decimal value types. They are always serialized, and an element
        ''' missing from the response leaves them at 0, so 0 and absent look the same to callers.
        ''' </summary>
        Private eXP_QUANTITYField As Decimal
        
        Private aCT_QUANTITYField As Decimal
        
        Private uOMField As String
        
        Private eXP_SRC_LOC_IDField As String
        
        Private eXP_SRC_LOC_TYPEField As String
        
        Private eXP_DST_LOC_IDField As String
        
        Private eXP_DST_LOC_TYPEField As String
        
        Private aCT_SRC_LOC_IDField As String
        
        Private aCT_SRC_LOC_TYPEField As String
        
        Private aCT_DST_LOC_IDField As String
        
        Private aCT_DST_LOC_TYPEField As String
        
        ''' <summary>
        ''' When the array is Nothing, the element is left out of the XML instead of being sent as
        ''' an empty base64 string.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, DataType:="base64Binary")>  _
        Public Property DOC_GUID() As Byte()
            Get
                Return Me.dOC_GUIDField
            End Get
            Set
                Me.dOC_GUIDField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, DataType:="base64Binary")>  _
        Public Property DOC_ITM_GUID() As Byte()
            Get
                Return Me.dOC_ITM_GUIDField
            End Get
            Set
                Me.dOC_ITM_GUIDField = value
            End Set
        End Property
        
        ''' <summary>
        ''' Unqualified form means the element carries no namespace prefix even though the type
        ''' itself lives in the rfc:functions namespace. Every property of this class follows the
        ''' same rule.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public Property DOC_ITM_ID() As String
            Get
                Return Me.dOC_ITM_IDField
            End Get
            Set
                Me.dOC_ITM_IDField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public Property ACTION_TYPE() As String
            Get
                Return Me.aCTION_TYPEField
            End Get
            Set
                Me.aCTION_TYPEField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public Property PROD_ID() As String
            Get
                Return Me.pROD_IDField
            End Get
            Set
                Me.pROD_IDField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public Property PROD_DESC() As String
            Get
                Return Me.pROD_DESCField
            End Get
            Set
                Me.pROD_DESCField = value
            End Set
        End Property
        
        ''' <summary>
        ''' A value with more decimal places than the server's field allows is sent as is. The type
        ''' does no rounding or range check.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public Property EXP_QUANTITY() As Decimal
            Get
                Return Me.eXP_QUANTITYField
            End Get
            Set
                Me.eXP_QUANTITYField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public Property ACT_QUANTITY() As Decimal
            Get
                Return Me.aCT_QUANTITYField
            End Get
            Set
                Me.aCT_QUANTITYField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public Property UOM() As String
            Get
                Return Me.uOMField
            End Get
            Set
                Me.uOMField = value
            End Set
        End Property
        
        ''' <summary>
        ''' The location fields come in ID and TYPE pairs. They are plain strings with no check that
        ''' both halves of a pair are set.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public Property EXP_SRC_LOC_ID() As String
            Get
                Return Me.eXP_SRC_LOC_IDField
            End Get
            Set
                Me.eXP_SRC_LOC_IDField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public Property EXP_SRC_LOC_TYPE() As String
            Get
                Return Me.eXP_SRC_LOC_TYPEField
            End Get
            Set
                Me.eXP_SRC_LOC_TYPEField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public Property EXP_DST_LOC_ID() As String
            Get
                Return Me.eXP_DST_LOC_IDField
            End Get
            Set
                Me.eXP_DST_LOC_IDField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public Property EXP_DST_LOC_TYPE() As String
            Get
                Return Me.eXP_DST_LOC_TYPEField
            End Get
            Set
                Me.eXP_DST_LOC_TYPEField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public Property ACT_SRC_LOC_ID() As String
            Get
                Return Me.aCT_SRC_LOC_IDField
            End Get
            Set
                Me.aCT_SRC_LOC_IDField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public Property ACT_SRC_LOC_TYPE() As String
            Get
                Return Me.aCT_SRC_LOC_TYPEField
            End Get
            Set
                Me.aCT_SRC_LOC_TYPEField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public Property ACT_DST_LOC_ID() As String
            Get
                Return Me.aCT_DST_LOC_IDField
            End Get
            Set
                Me.aCT_DST_LOC_IDField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public Property ACT_DST_LOC_TYPE() As String
            Get
                Return Me.aCT_DST_LOC_TYPEField
            End Get
            Set
                Me.aCT_DST_LOC_TYPEField = value
            End Set
        End Property
    End Class
    
    ''' <summary>
    ''' Typed completion arguments for ZWS_DOC_ITEMCompleted. They add the returned item table on
    ''' top of Error, Cancelled and UserState from the base class.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.4016"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class ZWS_DOC_ITEMCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' The raw Invoke results. Index 0 is the only output of the wrapped response, the returned
        ''' item table.
        ''' </summary>
        Private results() As Object
        
        ''' <summary>
        ''' Friend, so only this assembly's proxy creates these args. Results may still be filled
        ''' when Error is set.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property T_DOC_ITEM() As _AIN_UI_DOC_ITEM_STR()
            Get
                ' This throws before the table is read. Failure gives a TargetInvocationException
                ' wrapping Error, and cancellation gives an InvalidOperationException.
                Me.RaiseExceptionIfNecessary
                ' A response with no table yields Nothing here, not an empty array, so handlers
                ' should test for Nothing before looping.
                Return CType(Me.results(0),_AIN_UI_DOC_ITEM_STR())
            End Get
        End Property
    End Class
    
End Namespace
