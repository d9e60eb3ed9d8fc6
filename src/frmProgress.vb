Public Class frmProgress

    ' Each fetched delivery is one step of the bar, whose maximum is the number of deliveries.
    Public Const TOTAL_STEP_PERCENT As Integer = 1

    Public Overloads Sub Show(ByVal Text As String, ByVal Caption As String, ByVal CurValue As Integer, ByVal MaxValue As Integer)
        MyBase.Show()
        Me.Text = Caption
        Me.TextLabel.Text = Text
        Me.ProgressLabel.Text = String.Format("{0} of {1}", CurValue, MaxValue)
        Me.ProgressIndicator.Style = ProgressBarStyle.Continuous
        Me.ProgressIndicator.Maximum = MaxValue
        ' Set after Maximum; a value outside Minimum..Maximum throws ArgumentOutOfRangeException.
        Me.ProgressIndicator.Value = CurValue
        Me.ProgressIndicator.Update()
        ' Paints now rather than waiting for the message loop.
        Me.Update()
        Me.Activate()
    End Sub

End Class
