Namespace Global.RenleTro.Windows.Forms

    ''' <summary>
    ''' A message box in large type, for a station screen read from a distance.
    ''' </summary>
    Public NotInheritable Class BigMessageBox

        ''' <summary>
        ''' Shows the text and the buttons asked for and returns the DialogResult of the button
        ''' pressed. Options may be Nothing; DefaultDesktopOnly and ServiceNotification keep the
        ''' box on top.
        ''' </summary>
        Public Shared Function Show(ByVal Text As String, ByVal Caption As String, ByVal Buttons As MessageBoxButtons,
                                    ByVal IconKind As MessageBoxIcon, ByVal DefaultButton As MessageBoxDefaultButton,
                                    ByVal Options As MessageBoxOptions) As DialogResult
            ' The Using block disposes the form and both panels once the dialog closes;
            ' ShowDialog's result is returned from inside it, before disposal.
            Using Box As New Form, Layout As New TableLayoutPanel, ButtonRow As New FlowLayoutPanel
                Box.Text = Caption
                Box.Font = New Font(SystemFonts.MessageBoxFont.FontFamily, 16.0F)
                Box.FormBorderStyle = FormBorderStyle.FixedDialog
                Box.StartPosition = FormStartPosition.CenterScreen
                Box.MinimizeBox = False
                Box.MaximizeBox = False
                Box.AutoSize = True
                Box.AutoSizeMode = AutoSizeMode.GrowAndShrink
                ' Only these two option flags have an effect here, and either one alone makes the
                ' box TopMost; any other option bits are ignored.
                Box.TopMost = (Options And (MessageBoxOptions.DefaultDesktopOnly Or MessageBoxOptions.ServiceNotification)) <> 0

                Layout.AutoSize = True
                Layout.ColumnCount = 2
                Layout.Padding = New Padding(12)
                ' Icon kinds without a picture, such as None, get no PictureBox, leaving column 0
                ' of the first row empty beside the text.
                Dim Image As Icon = IconOf(IconKind)
                If Image IsNot Nothing Then Layout.Controls.Add(New PictureBox With {.Image = Image.ToBitmap(), .SizeMode = PictureBoxSizeMode.AutoSize}, 0, 0)
                ' A maximum height of 0 leaves the height unlimited, so long text wraps at 900
                ' pixels and the label grows downward.
                Layout.Controls.Add(New Label With {.Text = Text, .AutoSize = True, .MaximumSize = New Size(900, 0)}, 1, 0)
                ButtonRow.AutoSize = True
                ButtonRow.FlowDirection = FlowDirection.RightToLeft
                ButtonRow.Dock = DockStyle.Fill
                Layout.Controls.Add(ButtonRow, 0, 1)
                Layout.SetColumnSpan(ButtonRow, 2)

                Dim Results As DialogResult() = ResultsOf(Buttons)
                Dim Pressed As New List(Of Button)
                For Each Result As DialogResult In Results
                    ' The caption is the enum name, for example "OK", "Retry" or "Cancel", so
                    ' button text is not localized.
                    Dim Choice As New Button With {.Text = Result.ToString(), .DialogResult = Result, .AutoSize = True}
                    Pressed.Add(Choice)
                Next
                ' A RightToLeft flow puts the first control added at the right edge, so adding in
                ' reverse shows the buttons left to right in ResultsOf's order, for example Yes No
                ' Cancel.
                For i As Integer = Pressed.Count - 1 To 0 Step -1
                    ButtonRow.Controls.Add(Pressed(i))
                Next
                ' Button1, Button2 and Button3 divided by &H100 give 0, 1 and 2; the cap keeps the
                ' index in range, so Button3 with YesNo picks index 1, No.
                Dim DefaultIndex As Integer = Math.Min(Pressed.Count - 1, DefaultButton \ &H100)
                Box.AcceptButton = Pressed(DefaultIndex)
                ' Escape presses the last button, so YesNo answers No and OK-only answers OK.
                Box.CancelButton = Pressed(Pressed.Count - 1)
                Box.Controls.Add(Layout)
                ' Initial focus on the default button lets Enter or Space choose it at once.
                Box.ActiveControl = Pressed(DefaultIndex)
                Return Box.ShowDialog()
            End Using
        End Function

        ''' <summary>
        ''' OK and any value without its own case give a single OK button.
        ''' </summary>
        Private Shared Function ResultsOf(ByVal Buttons As MessageBoxButtons) As DialogResult()
            Select Case Buttons
                Case MessageBoxButtons.OKCancel
                    Return {DialogResult.OK, DialogResult.Cancel}
                Case MessageBoxButtons.AbortRetryIgnore
                    Return {DialogResult.Abort, DialogResult.Retry, DialogResult.Ignore}
                Case MessageBoxButtons.YesNoCancel
                    Return {DialogResult.Yes, DialogResult.No, DialogResult.Cancel}
                Case MessageBoxButtons.YesNo
                    Return {DialogResult.Yes, DialogResult.No}
                Case MessageBoxButtons.RetryCancel
                    Return {DialogResult.Retry, DialogResult.Cancel}
                Case Else
                    Return {DialogResult.OK}
            End Select
        End Function

        ''' <summary>
        ''' Icon kinds that share a value with these four get the same icon; any other kind returns
        ''' Nothing.
        ''' </summary>
        Private Shared Function IconOf(ByVal IconKind As MessageBoxIcon) As Icon
            Select Case IconKind
                Case MessageBoxIcon.Error
                    Return SystemIcons.Error
                Case MessageBoxIcon.Warning
                    Return SystemIcons.Warning
                Case MessageBoxIcon.Question
                    Return SystemIcons.Question
                Case MessageBoxIcon.Information
                    Return SystemIcons.Information
                Case Else
                    Return Nothing
            End Select
        End Function

    End Class

End Namespace
