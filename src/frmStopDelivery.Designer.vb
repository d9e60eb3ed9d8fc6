<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmStopDelivery
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmStopDelivery))
        Me.PromptLabel = New System.Windows.Forms.Label
        Me.SeparatorLabel = New System.Windows.Forms.Label
        Me.CancelButton = New System.Windows.Forms.Button
        Me.StopNowButton = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'PromptLabel
        '
        Me.PromptLabel.AutoSize = False
        Me.PromptLabel.Font = New System.Drawing.Font("Tahoma", 16.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.PromptLabel.Location = New System.Drawing.Point(8, 8)
        Me.PromptLabel.Name = "lblPrompt"
        Me.PromptLabel.Size = New System.Drawing.Size(324, 112)
        Me.PromptLabel.TabIndex = 0
        Me.PromptLabel.Text = "Are you sure you want to cancel this truck's delivery?"
        '
        'SeparatorLabel
        '
        Me.SeparatorLabel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.SeparatorLabel.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.SeparatorLabel.Location = New System.Drawing.Point(-2, 158)
        Me.SeparatorLabel.Name = "lblSeparator"
        Me.SeparatorLabel.Size = New System.Drawing.Size(322, 6)
        Me.SeparatorLabel.TabIndex = 6
        '
        'CancelButton
        '
        Me.CancelButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CancelButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CancelButton.Font = New System.Drawing.Font("Tahoma", 14.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CancelButton.Location = New System.Drawing.Point(168, 170)
        Me.CancelButton.Name = "btnCancel"
        Me.CancelButton.Size = New System.Drawing.Size(156, 48)
        Me.CancelButton.TabIndex = 8
        Me.CancelButton.Text = "Cancel"
        Me.CancelButton.UseVisualStyleBackColor = False
        '
        'StopNowButton
        '
        Me.StopNowButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.StopNowButton.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.StopNowButton.Font = New System.Drawing.Font("Tahoma", 14.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.StopNowButton.Image = Global.Holders.Images.StopRed
        Me.StopNowButton.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.StopNowButton.Location = New System.Drawing.Point(8, 170)
        Me.StopNowButton.Margin = New System.Windows.Forms.Padding(2)
        Me.StopNowButton.Name = "btnStopNow"
        Me.StopNowButton.Size = New System.Drawing.Size(156, 48)
        Me.StopNowButton.TabIndex = 7
        Me.StopNowButton.Text = "Stop Now"
        Me.StopNowButton.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.StopNowButton.UseVisualStyleBackColor = False
        '
        'frmStopDelivery
        '
        Me.AcceptButton = Me.StopNowButton
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        MyBase.CancelButton = Me.CancelButton
        Me.ClientSize = New System.Drawing.Size(332, 224)
        Me.Controls.Add(Me.PromptLabel)
        Me.Controls.Add(Me.SeparatorLabel)
        Me.Controls.Add(Me.StopNowButton)
        Me.Controls.Add(Me.CancelButton)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmStopDelivery"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Stop Verification"
        Me.TopMost = True
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents PromptLabel As System.Windows.Forms.Label
    Friend WithEvents SeparatorLabel As System.Windows.Forms.Label
    Friend WithEvents StopNowButton As System.Windows.Forms.Button
    Friend Shadows WithEvents CancelButton As System.Windows.Forms.Button

End Class
