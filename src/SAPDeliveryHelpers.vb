Imports System.IO
Imports System.Web.Services.Protocols

''' <summary>
''' Helpers of the SAP delivery code (SAPDelivery): lists that are created on first use, string
''' tests and the delivery data folder.
''' </summary>
Public Module SAPDeliveryHelpers

    ''' <summary>Adds Item to List, creating the list when it is Nothing.</summary>
    Public Sub AddToList(Of T)(ByRef List As List(Of T), ByVal Item As T)
        If List Is Nothing Then List = New List(Of T)
        List.Add(Item)
    End Sub

    Public Function CountOfList(Of T)(ByVal List As List(Of T)) As Integer
        Return If(List Is Nothing, 0, List.Count)
    End Function

    Public Sub SortList(Of T)(ByVal List As List(Of T), ByVal Comparer As IComparer(Of T))
        List.Sort(Comparer)
    End Sub

    Public Function ExceptionMsg(ByVal ex As Exception) As String
        Return ex.Message
    End Function

    Public Function IsNothingOrEmptyString(ByVal Value As String) As Boolean
        Return String.IsNullOrEmpty(Value)
    End Function

    ''' <summary>SAP codes and server names compare without regard to case.</summary>
    Public Function StringSame(ByVal A As String, ByVal B As String) As Boolean
        Return String.Equals(A, B, StringComparison.OrdinalIgnoreCase)
    End Function

    Public Function StringCompare(ByVal A As String, ByVal B As String) As Integer
        Return String.CompareOrdinal(A, B)
    End Function

    ''' <summary>
    ''' Sends a SAP web service's calls to test client ClientId of the same server; 0 leaves the
    ''' service's own client.
    ''' </summary>
    Public Sub SetWebServiceTestEnvironment(ByVal Service As SoapHttpClientProtocol, ByVal ClientId As Integer)
        If ClientId <> 0 Then
            Service.Url = Text.RegularExpressions.Regex.Replace(Service.Url, "sap-client=\d*", "sap-client=" & ClientId)
        End If
    End Sub

    ' The delivery data folder is written with Windows separators; they are the platform's here.
    Public Function DirectoryExists(ByVal Path As String) As Boolean
        Return Directory.Exists(Path.Replace("\"c, IO.Path.DirectorySeparatorChar))
    End Function

    Public Sub CreateDirectory(ByVal Path As String)
        Directory.CreateDirectory(Path.Replace("\"c, IO.Path.DirectorySeparatorChar))
    End Sub

End Module
