<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmEnterDocNum
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmEnterDocNum))
        Me.DocNumLabel = New System.Windows.Forms.Label
        Me.DocNumTextBox = New System.Windows.Forms.TextBox
        Me.SeparatorLabel = New System.Windows.Forms.Label
        Me.InstructionsLabel = New System.Windows.Forms.Label
        Me.DocNumsListBox = New System.Windows.Forms.ListBox
        Me.AddButton = New System.Windows.Forms.Button
        Me.StartButton = New System.Windows.Forms.Button
        Me.CancelButton = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'DocNumLabel
        '
        Me.DocNumLabel.AutoSize = True
        Me.DocNumLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.DocNumLabel.Location = New System.Drawing.Point(9, 192)
        Me.DocNumLabel.Name = "lblDocNum"
        Me.DocNumLabel.Size = New System.Drawing.Size(148, 20)
        Me.DocNumLabel.TabIndex = 1
        Me.DocNumLabel.Text = "Document Number : "
        '
        'DocNumTextBox
        '
        Me.DocNumTextBox.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.DocNumTextBox.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.DocNumTextBox.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.DocNumTextBox.Location = New System.Drawing.Point(151, 188)
        Me.DocNumTextBox.Name = "txtDocNum"
        Me.DocNumTextBox.Size = New System.Drawing.Size(263, 27)
        Me.DocNumTextBox.TabIndex = 2
        Me.DocNumTextBox.Text = ""
        '
        'SeparatorLabel
        '
        Me.SeparatorLabel.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.SeparatorLabel.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.SeparatorLabel.Location = New System.Drawing.Point(424, -2)
        Me.SeparatorLabel.Name = "lblSeparator"
        Me.SeparatorLabel.Size = New System.Drawing.Size(2, 179)
        Me.SeparatorLabel.TabIndex = 3
        '
        'InstructionsLabel
        '
        Me.InstructionsLabel.AutoSize = False
        Me.InstructionsLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.InstructionsLabel.Location = New System.Drawing.Point(6, 8)
        Me.InstructionsLabel.Name = "lblInstructions"
        Me.InstructionsLabel.Size = New System.Drawing.Size(408, 170)
        Me.InstructionsLabel.TabIndex = 4
        Me.InstructionsLabel.Text = "In the box below enter the document numbers to verify.  Scan the barcode to enter" & _
            " the document number or type the number in.  When all the documents are swiped o" & _
            "r typed in click ""Start"" to begin verifying."
        '
        'DocNumsListBox
        '
        Me.DocNumsListBox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.DocNumsListBox.ColumnWidth = 140
        Me.DocNumsListBox.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.DocNumsListBox.FormattingEnabled = True
        Me.DocNumsListBox.ItemHeight = 20
        Me.DocNumsListBox.Items.AddRange(New Object() {"201100001", "201100002", "201100003", "201100004", "201100005", "201100006", "201100007", "201100008", "201100009", "201100010", "201100011", "201100012", "201100013", "201100014", "201100015", "201100016", "201100017", "201100018", "201100019", "201100020", "201100021", "201100022", "201100023", "201100024", "201100025", "201100026"})
        Me.DocNumsListBox.Location = New System.Drawing.Point(432, 7)
        Me.DocNumsListBox.MultiColumn = True
        Me.DocNumsListBox.Name = "lstDocNums"
        Me.DocNumsListBox.ScrollAlwaysVisible = True
        Me.DocNumsListBox.SelectionMode = System.Windows.Forms.SelectionMode.MultiSimple
        Me.DocNumsListBox.Size = New System.Drawing.Size(154, 264)
        Me.DocNumsListBox.TabIndex = 5
        '
        'AddButton
        '
        Me.AddButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.AddButton.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.AddButton.Image = Global.Holders.Images.AddGreen
        Me.AddButton.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.AddButton.Location = New System.Drawing.Point(430, 277)
        Me.AddButton.Name = "btnAdd"
        Me.AddButton.Margin = New System.Windows.Forms.Padding(4, 2, 4, 2)
        Me.AddButton.Size = New System.Drawing.Size(156, 62)
        Me.AddButton.TabIndex = 6
        Me.AddButton.Text = "Add"
        Me.AddButton.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.AddButton.UseVisualStyleBackColor = True
        '
        'StartButton
        '
        Me.StartButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.StartButton.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.StartButton.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.StartButton.Image = Global.Holders.Images.StartGreen
        Me.StartButton.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.StartButton.Location = New System.Drawing.Point(298, 277)
        Me.StartButton.Name = "btnStart"
        Me.StartButton.Margin = New System.Windows.Forms.Padding(4, 2, 4, 2)
        Me.StartButton.Size = New System.Drawing.Size(128, 62)
        Me.StartButton.TabIndex = 8
        Me.StartButton.Text = "&Start"
        Me.StartButton.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.StartButton.UseVisualStyleBackColor = True
        '
        'CancelButton
        '
        Me.CancelButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CancelButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CancelButton.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CancelButton.Location = New System.Drawing.Point(26, 277)
        Me.CancelButton.Name = "btnCancel"
        Me.CancelButton.Size = New System.Drawing.Size(128, 62)
        Me.CancelButton.TabIndex = 10
        Me.CancelButton.Text = "&Cancel"
        Me.CancelButton.UseVisualStyleBackColor = True
        '
        'frmEnterDocNum
        '
        Me.AcceptButton = Me.AddButton
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        MyBase.CancelButton = Me.CancelButton
        Me.ClientSize = New System.Drawing.Size(591, 348)
        Me.Controls.Add(Me.InstructionsLabel)
        Me.Controls.Add(Me.DocNumLabel)
        Me.Controls.Add(Me.DocNumTextBox)
        Me.Controls.Add(Me.DocNumsListBox)
        Me.Controls.Add(Me.SeparatorLabel)
        Me.Controls.Add(Me.AddButton)
        Me.Controls.Add(Me.StartButton)
        Me.Controls.Add(Me.CancelButton)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmEnterDocNum"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Enter Document Numbers"
        Me.TopMost = True
        Me.ResumeLayout()

    End Sub
    Friend WithEvents DocNumLabel As System.Windows.Forms.Label
    Friend WithEvents DocNumTextBox As System.Windows.Forms.TextBox
    Friend WithEvents SeparatorLabel As System.Windows.Forms.Label
    Friend WithEvents InstructionsLabel As System.Windows.Forms.Label
    Friend WithEvents DocNumsListBox As System.Windows.Forms.ListBox
    Friend WithEvents AddButton As System.Windows.Forms.Button
    Friend WithEvents StartButton As System.Windows.Forms.Button
    Friend Shadows WithEvents CancelButton As System.Windows.Forms.Button
End Class
