Imports System.Windows.Forms
Imports Xunit

' frmMain as AppStartup.Main runs it, shown under Xvfb against every stand-in, with messages
' pumped as the running program would.
Public Class MainWindowTests
    Implements IClassFixture(Of AllHostsFixture)

    Private ReadOnly mHosts As AllHostsFixture

    Public Sub New(ByVal hosts As AllHostsFixture)
        mHosts = hosts
    End Sub

    Private Shared Function PumpUntil(ByVal condition As Func(Of Boolean), ByVal seconds As Integer) As Boolean
        Dim deadline = Date.Now.AddSeconds(seconds)
        While Date.Now < deadline
            Application.DoEvents()
            If condition() Then Return True
            Threading.Thread.Sleep(50)
        End While
        Return condition()
    End Function

    Private Shared Function ButtonsOf(ByVal parent As Control) As IEnumerable(Of Button)
        Return parent.Controls.OfType(Of Button)().Concat(parent.Controls.Cast(Of Control)().SelectMany(AddressOf ButtonsOf))
    End Function

    ' Answers the next modal dialog as a person would: presses its button with that result.
    Private Shared Sub AnswerNextDialog(ByVal answer As DialogResult)
        Dim Answerer As New Timer With {.Interval = 200}
        AddHandler Answerer.Tick, Sub()
                                      For Each Open As Form In Application.OpenForms
                                          If Open.Modal Then
                                              For Each Choice As Button In ButtonsOf(Open)
                                                  If Choice.DialogResult = answer Then Answerer.Stop() : Choice.PerformClick() : Return
                                              Next
                                          End If
                                      Next
                                  End Sub
        Answerer.Start()
    End Sub

    ' The window opens with the line number and the devices' statuses connected; an input on
    ' the I/O base shows on the entry sensor; closing, answered Yes, stops the devices and closes the database.
    <Fact>
    Public Sub WindowShowsTheStationAndClosesItsDevices()
        Dim window As New frmMain()
        window.Show()
        Assert.True(PumpUntil(Function() window.tsslPrinterStatus.ForeColor = Drawing.Color.Black AndAlso
                                         window.tsslDigitalIOStatus.ForeColor = Drawing.Color.Black AndAlso
                                         window.tsslDatabaseStatus.ForeColor = Drawing.Color.Black AndAlso
                                         window.tsslRFIDStatus.ForeColor = Drawing.Color.Black, 20))
        Assert.Equal("1", window.lblConveyorNumValue.Text)
        Assert.True(window.btnStartStop.Visible AndAlso window.btnStartStop.Enabled)

        mHosts.Command("input 8 on")
        Assert.True(PumpUntil(Function() window.lblProductEntry.ImageIndex = 1, 10))

        AnswerNextDialog(DialogResult.Yes)
        window.Close()
        Assert.True(PumpUntil(Function() window.IsDisposed, 10))
        ' The printers' monitor threads end after their last poll (up to a 2 s reply wait), as
        ' they do before the program's process exits.
        Threading.Thread.Sleep(3000)
        Assert.False(DBManager.GetInstance().IsOpen)
    End Sub

End Class
