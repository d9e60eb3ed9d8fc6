Imports System.Data.SqlClient
Imports System.Net

Partial Public Class frmOptions

    ' The printer test's baud rate (the printers take 9600) and the test results' captions.
    Private Const PrinterTestBaudRate As Integer = 9600
    Private Const CstrCLICK_TO_UPDATE As String = "Click Test to update."
    Private Const CstrCLICK_TO_EDIT As String = "Click to edit the port."
    Private Const CstrServerBLANK As String = "No printer found"

    ''' <summary>
    ''' True when Value is an IPv4 address whose four numbers each lie between Min and Max.
    ''' </summary>
    Private Function IsIPAddress(ByVal Value As String, ByVal Min As Integer, ByVal Max As Integer) As Boolean
        Dim Parts As String() = Value.Split("."c)
        If Parts.Length <> 4 Then Return False
        For Each Part In Parts
            If Not IsValidNumber(Part, Min, Max) Then Return False
        Next
        Return True
    End Function

End Class

''' <summary>
''' How the station ships: values of the ShippingOptions setting, as frmMain reads them; any
''' other value ships both.
''' </summary>
Public Enum ShippingOption
    PARCELTECH = 0
    PROGRESS_GCS = 1
End Enum

''' <summary>
''' The Options dialog's database connection test.
''' </summary>
Public NotInheritable Class SqlDBInterface

    Public Shared Sub OpenConnection(ByVal Connection As SqlConnection, ByVal ConnectionString As String)
        Connection.ConnectionString = ConnectionString
        Connection.Open()
    End Sub

    ''' <summary>Throws unless the login may read the database.</summary>
    Public Shared Sub OpenAuthenticationTable(ByVal Connection As SqlConnection)
        Using Command As New SqlCommand("SELECT 1", Connection)
            Command.ExecuteScalar()
        End Using
    End Sub

    Public Shared Sub CloseAndDisposeConnection(ByVal Connection As SqlConnection)
        Connection.Close()
        Connection.Dispose()
    End Sub

End Class

''' <summary>
''' Tooltips of the program's controls.
''' </summary>
Public NotInheritable Class Aesthetics

    Private Shared ReadOnly Tips As New ToolTip()

    Public Shared Sub SetTooltip(ByVal Target As Control, ByVal Text As String)
        Tips.SetToolTip(Target, Text)
    End Sub

End Class
