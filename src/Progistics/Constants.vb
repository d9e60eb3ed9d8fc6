Namespace Progistics.Constants

    ''' <summary>
    ''' The ConnectShip XML processor's request settings and the XML client's messages.
    ''' </summary>
    Public Module XmlProcessorConstants

        Public Const C_XMLSERVER_URI_SCHEME As String = "http"
        Public Const CONTENT_TYPE_XMLSERVER_REQUEST_MSGS As String = "text/xml"
        Public Const ERRNUM_XMLCLIENT_ERRMSG_UNKNOWN_XML_CLIENT_ERROR As Integer = 1

        ''' <summary>The message text with the given number.</summary>
        Public Function L10N(ByVal MessageNumber As Integer) As String
            Select Case MessageNumber
                Case ERRNUM_XMLCLIENT_ERRMSG_UNKNOWN_XML_CLIENT_ERROR
                    Return "Unknown XML client error."
                Case Else
                    Return "Message " & MessageNumber & "."
            End Select
        End Function

        Public Sub Assert(ByVal Condition As Boolean)
            Debug.Assert(Condition)
        End Sub

    End Module

    ''' <summary>The XML client's switches.</summary>
    Public NotInheritable Class XmlClientSwitches
        Public Const KEEP_ALIVE_ALWAYS_ENABLED As Integer = 1
        Public Const AUTO_DETECT_RESPONSE_ENCODING_TRUE As Integer = 1
    End Class

End Namespace
