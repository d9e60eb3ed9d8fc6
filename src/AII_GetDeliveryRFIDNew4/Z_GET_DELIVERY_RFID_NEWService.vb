' Wraps one SOAP operation, ZwsDocGet, as a client proxy over SoapHttpClientProtocol, with a
' blocking call and an event-based asynchronous call. The blocking call sends an input identifier
' plus five arrays and replaces those arrays with the ones returned. Any failure is logged to a
' text file and then rethrown. The endpoint comes from application settings. A private flag
' records whether default credentials were chosen by the caller, and the constructor, the Url
' setter and the UseDefaultCredentials setter all read or write it.
Option Strict Off
Option Explicit On

Imports System
Imports System.ComponentModel
Imports System.Diagnostics
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace AII_GetDeliveryRFIDNew4
    
    ''' <summary>
    ''' The binding name and namespace given here must match the service description, because the
    ''' request elements are written in that namespace.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.4016"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="Z_GET_DELIVERY_RFID_NEWSoapBinding", [Namespace]:="urn:sap-com:document:sap:soap:functions:mc-style")>  _
    Public Class Z_GET_DELIVERY_RFID_NEWService
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
        
        ''' <summary>
        ''' Completion delegate for asynchronous calls, created on first use in ZwsDocGetAsync and
        ''' reused afterward.
        ''' </summary>
        Private ZwsDocGetOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' Becomes true when the UseDefaultCredentials setter runs, or when the constructor sees a
        ''' non-local endpoint. Only while it is false may the Url setter switch default credentials
        ''' off.
        ''' </summary>
        Private useDefaultCredentialsSetExplicitly As Boolean
        
        Public Sub New()
            MyBase.New
            Me.Url = Global.Outbound_Verify.My.MySettings.Default.Outbound_Verify_AII_GetDeliveryRFIDNew4_Z_GET_DELIVERY_RFID_NEWService
            ' A local endpoint (localhost on port 1024 or above) turns default credentials on
            ' without marking them explicit, so a later move to a remote URL can undo it.
            If (Me.IsLocalFileSystemWebService(Me.Url) = true) Then
                Me.UseDefaultCredentials = true
                Me.useDefaultCredentialsSetExplicitly = false
            Else
                Me.useDefaultCredentialsSetExplicitly = true
            End If
        End Sub
        
        Public Shadows Property Url() As String
            Get
                Return MyBase.Url
            End Get
            Set
                If (((Me.IsLocalFileSystemWebService(MyBase.Url) = true)  _
                            AndAlso (Me.useDefaultCredentialsSetExplicitly = false))  _
                            AndAlso (Me.IsLocalFileSystemWebService(value) = false)) Then
                    MyBase.UseDefaultCredentials = false
                End If
                MyBase.Url = value
            End Set
        End Property
        
        Public Shadows Property UseDefaultCredentials() As Boolean
            Get
                Return MyBase.UseDefaultCredentials
            End Get
            Set
                ' Any assignment here, even of the current value, counts as an explicit choice and
                ' stops the Url setter from changing credentials.
                MyBase.UseDefaultCredentials = value
                Me.useDefaultCredentialsSetExplicitly = true
            End Set
        End Property
        
        Public Event ZwsDocGetCompleted As ZwsDocGetCompletedEventHandler
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("", RequestNamespace:="urn:sap-com:document:sap:soap:functions:mc-style", ResponseNamespace:="urn:sap-com:document:sap:soap:functions:mc-style", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Sub ZwsDocGet(<System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> ByVal IvBtdExtid As String, <System.Xml.Serialization.XmlArrayAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified), System.Xml.Serialization.XmlArrayItemAttribute("item", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable:=false)> ByRef TAddr() As Zaddr1Val, <System.Xml.Serialization.XmlArrayAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified), System.Xml.Serialization.XmlArrayItemAttribute("item", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable:=false)> ByRef TDmDoc() As _ain_dmDoc, <System.Xml.Serialization.XmlArrayAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified), System.Xml.Serialization.XmlArrayItemAttribute("item", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable:=false)> ByRef TDocItem() As _ain_uiDocItemStr, <System.Xml.Serialization.XmlArrayAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified), System.Xml.Serialization.XmlArrayItemAttribute("item", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable:=false)> ByRef TLines() As Ztline, <System.Xml.Serialization.XmlArrayAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified), System.Xml.Serialization.XmlArrayItemAttribute("item", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable:=false)> ByRef TZlips() As ZLIPS)
            Dim results() As Object
            Try 
                ' The request carries the identifier and all five arrays. Results come back in
                ' parameter order without the identifier, so indexes 0 to 4 map to TAddr, TDmDoc,
                ' TDocItem, TLines and TZlips.
                results = Me.Invoke("ZwsDocGet", New Object() {IvBtdExtid, TAddr, TDmDoc, TDocItem, TLines, TZlips})
                TAddr = CType(results(0),Zaddr1Val())
                TDmDoc = CType(results(1),_ain_dmDoc())
                TDocItem = CType(results(2),_ain_uiDocItemStr())
                TLines = CType(results(3),Ztline())
                TZlips = CType(results(4),ZLIPS())
            Catch ex As System.Exception
                ' Appends a separator line with the local time, then the full exception text, to
                ' BWS_Error_Log.txt in the application's startup folder, creating the file if
                ' absent. The exception then propagates to the caller.
                Dim sw As IO.StreamWriter = IO.File.AppendText(String.Format("{0}\BWS_Error_Log.txt", Application.StartupPath))
                sw.WriteLine(String.Format("=============== {0} ===============" & vbCrLf & "{1}", DateTime.Now.ToString(), ex.ToString()))
                sw.Flush()
                sw.Close()
                Throw ex
            End Try
        End Sub
        
        Public Overloads Sub ZwsDocGetAsync(ByVal IvBtdExtid As String, ByVal TAddr() As Zaddr1Val, ByVal TDmDoc() As _ain_dmDoc, ByVal TDocItem() As _ain_uiDocItemStr, ByVal TLines() As Ztline, ByVal TZlips() As ZLIPS)
            Me.ZwsDocGetAsync(IvBtdExtid, TAddr, TDmDoc, TDocItem, TLines, TZlips, Nothing)
        End Sub
        
        Public Overloads Sub ZwsDocGetAsync(ByVal IvBtdExtid As String, ByVal TAddr() As Zaddr1Val, ByVal TDmDoc() As _ain_dmDoc, ByVal TDocItem() As _ain_uiDocItemStr, ByVal TLines() As Ztline, ByVal TZlips() As ZLIPS, ByVal userState As Object)
            ' The callback is built lazily so that repeated asynchronous calls share one delegate
            ' instance.
            If (Me.ZwsDocGetOperationCompleted Is Nothing) Then
                Me.ZwsDocGetOperationCompleted = AddressOf Me.OnZwsDocGetOperationCompleted
            End If
            ' Arrays are passed by value here, so the returned arrays reach the caller only
            ' through the completion event.
            Me.InvokeAsync("ZwsDocGet", New Object() {IvBtdExtid, TAddr, TDmDoc, TDocItem, TLines, TZlips}, Me.ZwsDocGetOperationCompleted, userState)
        End Sub
        
        Private Sub OnZwsDocGetOperationCompleted(ByVal arg As Object)
            ' With no subscribers the completion is dropped, including any error it carries.
            If (Not (Me.ZwsDocGetCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent ZwsDocGetCompleted(Me, New ZwsDocGetCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Cancels a pending ZwsDocGetAsync call that was started with the same userState.
        ''' </summary>
        Public Shadows Sub CancelAsync(ByVal userState As Object)
            MyBase.CancelAsync(userState)
        End Sub
        
        Private Function IsLocalFileSystemWebService(ByVal url As String) As Boolean
            If ((url Is Nothing)  _
                        OrElse (url Is String.Empty)) Then
                Return false
            End If
            ' Parsing needs an absolute URL, and a relative string makes the Uri constructor
            ' throw.
            Dim wsUri As System.Uri = New System.Uri(url)
            If ((wsUri.Port >= 1024)  _
                        AndAlso (String.Compare(wsUri.Host, "localHost", System.StringComparison.OrdinalIgnoreCase) = 0)) Then
                Return true
            End If
            Return false
        End Function
    End Class
    

End Namespace
