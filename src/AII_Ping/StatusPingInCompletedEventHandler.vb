Option Strict Off
Option Explicit On

Imports System
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace AII_Ping

    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.4016")>  _
    Public Delegate Sub StatusPingInCompletedEventHandler(ByVal sender As Object, ByVal e As StatusPingInCompletedEventArgs)

End Namespace
