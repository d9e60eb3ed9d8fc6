Namespace Global.NA.UtilityManager

    ''' <summary>
    ''' Joins the fields of one log line.
    ''' </summary>
    Public NotInheritable Class Tokens

        Public Enum Context
            ''' <summary>Fields of the shipping run's statistics lines, separated by "|".</summary>
            PARSE_EXECUTION
        End Enum

        Public Shared Function BuildDelimitedString(ByVal Kind As Context, ByVal Fields() As String) As String
            Select Case Kind
                Case Context.PARSE_EXECUTION
                    Return String.Join("|", Fields)
                Case Else
                    Throw New ArgumentOutOfRangeException("Kind")
            End Select
        End Function

    End Class

    Public NotInheritable Class ExceptionManager

        ''' <summary>
        ''' The messages of an exception and of each inner exception, outermost first.
        ''' </summary>
        Public Shared Function GetMessagePath(ByVal ex As Exception) As String
            Dim Messages As New List(Of String)
            While ex IsNot Nothing
                Messages.Add(ex.Message)
                ex = ex.InnerException
            End While
            Return String.Join(" -> ", Messages)
        End Function

    End Class

End Namespace
