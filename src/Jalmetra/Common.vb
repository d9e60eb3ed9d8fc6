Imports System.Configuration

Namespace Global.JALMETRA.XR400.Infrastructure

    ''' <summary>
    ''' Configuration parameters by number (ECP): the appSettings value "ECP&lt;id&gt;" of the
    ''' program's config file, or the default when it has none.
    ''' </summary>
    Public NotInheritable Class Common

        Public Shared Function GetEcp(ByVal Id As Integer, ByVal DefaultValue As Integer) As Integer
            Dim Value As Integer
            If Integer.TryParse(ConfigurationManager.AppSettings("ECP" & Id), Value) Then Return Value
            Return DefaultValue
        End Function

    End Class

End Namespace
