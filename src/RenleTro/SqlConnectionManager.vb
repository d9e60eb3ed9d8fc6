Imports System.Data.SqlClient

Namespace Global.RenleTro.Data

    ''' <summary>
    ''' One SQL Server connection and the commands run on it. Opening failures are logged, not
    ''' thrown: callers check IsOpen.
    ''' </summary>
    Public Class SqlConnectionManager

        Protected mSqlConnection As SqlConnection

        Protected Sub New()
        End Sub

        Public ReadOnly Property IsOpen As Boolean
            Get
                Return mSqlConnection IsNot Nothing AndAlso mSqlConnection.State = ConnectionState.Open
            End Get
        End Property

        Public Sub OpenDatabase(ByVal ConnectionString As String)
            OpenDatabase(ConnectionString, 15)
        End Sub

        Public Sub OpenDatabase(ByVal ConnectionString As String, ByVal TimeoutSeconds As Integer)
            Try
                CloseDatabase()
                Dim Builder As New SqlConnectionStringBuilder(ConnectionString)
                Builder.ConnectTimeout = TimeoutSeconds
                mSqlConnection = New SqlConnection(Builder.ConnectionString)
                mSqlConnection.Open()
            Catch ex As Exception
                TraceLog.WriteError("OpenDatabase: " & ex.Message)
            End Try
        End Sub

        Public Sub CloseDatabase()
            If mSqlConnection IsNot Nothing Then
                mSqlConnection.Close()
                mSqlConnection = Nothing
            End If
        End Sub

        ''' <summary>
        ''' A command on this connection; the text names its values @p0, @p1, ... in order.
        ''' </summary>
        Public Function NewCommand(ByVal SqlText As String, ByVal ParamArray Values() As Object) As SqlCommand
            Dim Command As SqlCommand = mSqlConnection.CreateCommand
            Command.CommandText = SqlText
            For i As Integer = 0 To Values.Length - 1
                Command.Parameters.AddWithValue("@p" & i, If(Values(i), DBNull.Value))
            Next
            Return Command
        End Function

        Public Function ExecuteNonQuery(ByVal Command As SqlCommand) As Integer
            SyncLock Me
                Return Command.ExecuteNonQuery()
            End SyncLock
        End Function

        ''' <summary>
        ''' The first column of the first row, or Nothing when there is no row or it is NULL.
        ''' </summary>
        Public Function ExecuteSingleItemQuery(ByVal Command As SqlCommand) As Object
            SyncLock Me
                Dim Result As Object = Command.ExecuteScalar()
                If Result Is DBNull.Value Then Return Nothing
                Return Result
            End SyncLock
        End Function

    End Class

    Public NotInheritable Class CustomConvert

        ''' <summary>A column value as text; NULL gives Nothing.</summary>
        Public Shared Shadows Function ToString(ByVal Value As Object) As String
            If Value Is Nothing OrElse Value Is DBNull.Value Then Return Nothing
            Return CStr(Value)
        End Function

        ''' <summary>A column value as a flag; NULL gives False.</summary>
        Public Shared Function ToBool(ByVal Value As Object) As Boolean
            If Value Is Nothing OrElse Value Is DBNull.Value Then Return False
            Return CBool(Value)
        End Function

    End Class

    Public NotInheritable Class TraceLog

        Public Shared Sub WriteError(ByVal Text As String)
            Global.Outbound_Verify.AppStartup.WriteLogEntry("[ERR] " & Text)
        End Sub

    End Class

End Namespace
