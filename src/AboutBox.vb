''' <summary>
''' The About dialog: the program's name, version and copyright from its assembly information.
''' </summary>
Public Class AboutBox
    Inherits Form

    Public Sub New()
        Text = "About " & My.Application.Info.Title
        FormBorderStyle = FormBorderStyle.FixedDialog
        MaximizeBox = False
        MinimizeBox = False
        StartPosition = FormStartPosition.CenterParent
        ClientSize = New Size(360, 140)
        Dim info As New Label With {.Dock = DockStyle.Fill, .TextAlign = ContentAlignment.MiddleCenter,
            .Text = My.Application.Info.ProductName & vbCrLf & "Version " & My.Application.Info.Version.ToString() & vbCrLf & My.Application.Info.Copyright}
        Dim ok As New Button With {.Text = "OK", .Dock = DockStyle.Bottom, .DialogResult = DialogResult.OK}
        ' The label must be added before the button: docking lays out the last-added control
        ' first, so the button takes its bottom strip and the label fills what remains; in the
        ' other order the label would cover the button.
        Controls.Add(info)
        Controls.Add(ok)
        ' Enter presses OK, and the button's DialogResult closes the dialog when it is shown with
        ' ShowDialog.
        AcceptButton = ok
    End Sub

End Class
