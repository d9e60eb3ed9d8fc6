''' <summary>
''' A titled entry in the program's log.
''' </summary>
Public NotInheritable Class Logger

    ''' <summary>
    ''' Joins the title and text with ': ', so Log("SAP", "timeout") writes "SAP: timeout", and the
    ''' line goes through the locked writer, which keeps lines from different threads whole.
    ''' </summary>
    Public Shared Sub Log(ByVal Title As String, ByVal Text As String)
        AppStartup.WriteLogEntry(Title & ": " & Text)
    End Sub

End Class

''' <summary>
''' Collects trace messages, which Log writes to the program's log when something has failed.
''' </summary>
Public NotInheritable Class ErrorLog

    ''' <summary>
    ''' Shared by all threads; every read or change locks on the list itself.
    ''' </summary>
    Private Shared ReadOnly _messages As New List(Of String)

    Public Shared Sub AddMessage(ByVal Format As String, ByVal ParamArray Args() As Object)
        SyncLock _messages
            ' The time stamp is taken when the message is added, not when Log writes it; with no
            ' Args the text is kept as-is, so a plain message that contains braces does not throw.
            _messages.Add(Date.Now.ToString("HH:mm:ss.fff ") & If(Args.Length = 0, Format, String.Format(Format, Args)))
        End SyncLock
    End Sub

    Public Shared Sub Log()
        SyncLock _messages
            For Each Message As String In _messages
                AppStartup.WriteLogEntry("Error log: " & Message)
            Next
            ' Clearing inside the same lock means a message added during the write is neither lost
            ' nor written twice.
            _messages.Clear()
        End SyncLock
    End Sub

End Class

Public NotInheritable Class Util

    ''' <summary>
    ''' The exception's type, message, inner exceptions and stack trace.
    ''' </summary>
    Public Shared Function ExceptionMessage(ByVal ex As Exception) As String
        Return ex.ToString()
    End Function

End Class

Namespace Core

    Public NotInheritable Class ErrorHandler

        Public Shared Sub LogExceptionToErrorLog(ByVal ex As Exception)
            ' The exception goes in as a format argument, so String.Format calls its ToString and
            ' logs the type, message, inner exceptions and stack trace.
            AppStartup.WriteLogEntry("Exception: {0}", ex)
        End Sub

    End Class

    Public NotInheritable Class MessageHandler

        Public Shared Sub ShowExclamation(ByVal Text As String, ByVal ex As Exception)
            ' Text is a prefix for the exception's message, as with captions ending in ': ' such
            ' as PrinterThreadCrash; a Nothing ex throws here.
            MessageBox.Show(Text & ex.Message, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Sub

    End Class

    Public NotInheritable Class LanguageResources

        Public Shared ReadOnly Property PrinterThreadCrash As String
            Get
                Return "The printer monitor has stopped after an error: "
            End Get
        End Property

    End Class

End Namespace
