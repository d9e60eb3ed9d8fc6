Imports System.IO

''' <summary>
''' The program's start and the log that every part writes through: one time-stamped line per
''' entry, appended to a daily file in the Logs folder beside the program.
''' </summary>
Public Module AppStartup

    Public gLogFolder As String = Path.Combine(Application.StartupPath, "Logs") & Path.DirectorySeparatorChar

    Private ReadOnly _logLock As New Object

    <STAThread()>
    Public Sub Main()
        Application.EnableVisualStyles()
        Application.SetCompatibleTextRenderingDefault(False)
        WriteLogEntry("Outbound Verify started.")
        Application.Run(New frmMain())
    End Sub

    Public Sub WriteLogEntry(ByVal text As String)
        SyncLock _logLock
            Directory.CreateDirectory(gLogFolder)
            File.AppendAllText(Path.Combine(gLogFolder, String.Format("Log_{0:yyyyMMdd}.txt", Date.Now)),
                               String.Format("{0:yyyy-MM-dd HH:mm:ss.fff}  {1}{2}", Date.Now, text, Environment.NewLine))
        End SyncLock
    End Sub

    Public Sub WriteLogEntry(ByVal format As String, ByVal ParamArray args() As Object)
        If args.Length = 0 Then
            WriteLogEntry(format)
        Else
            WriteLogEntry(String.Format(format, args))
        End If
    End Sub

End Module
