''' <summary>
''' Collects document numbers from the user before a start action. Each typed entry is uppercased,
''' then added directly when numeric or, when it begins with a letter, expanded into its document
''' numbers by the shared database manager's delivery batch lookup. Callers read the collected
''' numbers through DocNums.
''' </summary>
Public Class frmEnterDocNum
    Private db As DBManager2

    Public Sub New()
        InitializeComponent()
        Me.DocNumTextBox.Text = Nothing
        Me.DocNumsListBox.Items.Clear()
        Me.StartButton.Enabled = False
    End Sub

    Public ReadOnly Property DocNums() As List(Of String)
        Get
            ' Builds a new list on each read, so callers get a snapshot of the list box in display
            ' order.
            Dim ret As New List(Of String)
            For Each itm In DocNumsListBox.Items
                ret.Add(CStr(itm))
            Next
            Return ret
        End Get
    End Property

    Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)
        MyBase.OnLoad(e)
        ' db is only assigned here, so AddButton_Click depends on the form having loaded first.
        db = DBManager2.GetInstance()
        If Not db.IsOpen Then
            db.OpenDatabase(Global.Holders.SettingsModule.Settings.ADSIShippingDBConnectionString, 30)
        End If
    End Sub

    Private Sub AddButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AddButton.Click
        ' Uppercasing before the letter test means list entries are always uppercase.
        Dim doc_num = UCase(Me.DocNumTextBox.Text)
        If (doc_num = "") Then Return

        Dim batchNums As List(Of String) = Nothing
        ' A numeric entry such as 12345 is added as one document number with no database check.
        If (IsNumeric(doc_num)) Then
            batchNums = New List(Of String)
            batchNums.Add(doc_num)
        ElseIf Char.IsLetter(doc_num.Chars(0)) Then
            If Not db.LookupDeliveryBatch(doc_num, batchNums) Then
                RenleTro.Windows.Forms.BigMessageBox.Show("No documents exist for delivery " + doc_num, "No Documents!", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1, Nothing)
            End If
        Else
            Dim result = RenleTro.Windows.Forms.BigMessageBox.Show("Not a valid document or delivery number: " + doc_num, "Invalid Number", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1, Nothing)
        End If

        If batchNums IsNot Nothing Then
            For Each s In batchNums
                s = UCase(s)
                ' Duplicates are skipped, so entering the same delivery twice adds nothing.
                If Not DocNumsListBox.Items.Contains(s) Then
                    Dim idx = DocNumsListBox.Items.Add(s)
                End If
            Next
        End If
        Me.DocNumTextBox.Text = Nothing
        ' The text box is cleared even after an invalid entry, and Start stays disabled until at
        ' least one number is listed.
        StartButton.Enabled = DocNumsListBox.Items.Count > 0
    End Sub

    Private Sub StartButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles StartButton.Click
        'none, DialogResult built into button instance
    End Sub

End Class
