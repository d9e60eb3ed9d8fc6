Namespace Global.RenleTro.Logger

    ''' <summary>
    ''' Level-tagged entries in the program's log (AppStartup.WriteLogEntry).
    ''' </summary>
    Public NotInheritable Class AppLogger

        Public Const LEVEL_ERR As String = "ERR"

        Public Shared Sub LogMsg(ByVal Level As String, ByVal Format As String, ByVal ParamArray Args() As Object)
            Global.Outbound_Verify.AppStartup.WriteLogEntry("[" & Level & "] " & String.Format(Format, Args))
        End Sub

        ''' <summary>
        ''' The exception's type, message, inner exceptions and stack trace.
        ''' </summary>
        Public Shared Function ExceptionToString(ByVal ex As Exception) As String
            Return ex.ToString()
        End Function

    End Class

End Namespace
