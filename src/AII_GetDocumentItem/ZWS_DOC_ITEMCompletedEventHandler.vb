Option Strict Off
Option Explicit On

Imports System
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace AII_GetDocumentItem

    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.4016")>  _
    Public Delegate Sub ZWS_DOC_ITEMCompletedEventHandler(ByVal sender As Object, ByVal e As ZWS_DOC_ITEMCompletedEventArgs)

End Namespace
