' Calls a remote SOAP service that exposes one parameterless status-ping operation returning a
' string, either synchronously through Invoke or asynchronously through InvokeAsync. Asynchronous
' completion comes back through a cached callback, which wraps the raw result array in
' StatusPingInCompletedEventArgs and raises StatusPingInCompleted. Url and UseDefaultCredentials
' are shadowed so the class can track whether credentials were chosen by the caller or switched on
' automatically for a localhost endpoint.
Option Strict Off
Option Explicit On

Imports System
Imports System.ComponentModel
Imports System.Diagnostics
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace AII_Ping
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.4016"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="Z_AII_STATUS_PING_INSoapBinding", [Namespace]:="http://sic.it/xi/ping")>  _
    Public Class Z_AII_STATUS_PING_INService
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
        
        ''' <summary>
        ''' Created on the first asynchronous call and reused for later calls, so each request does
        ''' not need a new delegate.
        ''' </summary>
        Private StatusPingInOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' False only when the constructor enabled default credentials because the endpoint was
        ''' local; any assignment through the UseDefaultCredentials property sets it to true.
        ''' </summary>
        Private useDefaultCredentialsSetExplicitly As Boolean
        
        Public Sub New()
            MyBase.New
            ' The endpoint comes from application settings, and the localhost test below decides
            ' whether default credentials start enabled.
            Me.Url = My.MySettings.Default.Outbound_Verify_AII_Ping_Z_AII_STATUS_PING_INService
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
                MyBase.UseDefaultCredentials = value
                Me.useDefaultCredentialsSetExplicitly = true
            End Set
        End Property
        
        Public Event StatusPingInCompleted As StatusPingInCompletedEventHandler
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("", RequestElementName:="statusPing", RequestNamespace:="urn:sap.rfid.pelrebex.com", ResponseElementName:="statusPingResponse", ResponseNamespace:="urn:sap.rfid.pelrebex.com", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function StatusPingIn() As <System.Xml.Serialization.XmlElementAttribute("return", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> String
            ' Sends an empty argument list because the operation takes no parameters; the first
            ' element of the result array holds the "return" element.
            Dim results() As Object = Me.Invoke("StatusPingIn", New Object(-1) {})
            Return CType(results(0),String)
        End Function
        
        Public Overloads Sub StatusPingInAsync()
            Me.StatusPingInAsync(Nothing)
        End Sub
        
        Public Overloads Sub StatusPingInAsync(ByVal userState As Object)
            ' The delegate is created only once and then reused by every later asynchronous call.
            If (Me.StatusPingInOperationCompleted Is Nothing) Then
                Me.StatusPingInOperationCompleted = AddressOf Me.OnStatusPingInOperationCompleted
            End If
            Me.InvokeAsync("StatusPingIn", New Object(-1) {}, Me.StatusPingInOperationCompleted, userState)
        End Sub
        
        Private Sub OnStatusPingInOperationCompleted(ByVal arg As Object)
            ' Skips building event args when no handler is attached; arg is the completion object
            ' passed by InvokeAsync.
            If (Not (Me.StatusPingInCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent StatusPingInCompleted(Me, New StatusPingInCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Cancels a pending asynchronous call that was started with the same userState.
        ''' </summary>
        Public Shadows Sub CancelAsync(ByVal userState As Object)
            MyBase.CancelAsync(userState)
        End Sub
        
        Private Function IsLocalFileSystemWebService(ByVal url As String) As Boolean
            ' Null or empty input returns false before parsing; other strings go to System.Uri,
            ' which throws on relative or malformed URLs.
            If ((url Is Nothing)  _
                        OrElse (url Is String.Empty)) Then
                Return false
            End If
            Dim wsUri As System.Uri = New System.Uri(url)
            If ((wsUri.Port >= 1024)  _
                        AndAlso (String.Compare(wsUri.Host, "localHost", System.StringComparison.OrdinalIgnoreCase) = 0)) Then
                Return true
            End If
            Return false
        End Function
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.4016"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class StatusPingInCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            ' Kept so Result can read the first element after the error check.
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As String
            Get
                ' Throws if the call failed or was cancelled, so the result is returned only for a
                ' successful call.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class
End Namespace
