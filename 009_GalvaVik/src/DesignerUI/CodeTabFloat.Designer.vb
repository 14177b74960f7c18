Namespace DesignerUI

Partial Class CodeTabFloat
    Inherits System.Windows.Forms.Form

    Friend WithEvents pnlContent As System.Windows.Forms.Panel
    Friend WithEvents OKButton As System.Windows.Forms.Button
    Friend Shadows WithEvents CancelButton As System.Windows.Forms.Button

    Private Sub InitializeComponent()
		Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(CodeTabFloat))
		Me.pnlContent = New System.Windows.Forms.Panel()
		Me.OKButton = New System.Windows.Forms.Button()
		Me.CancelButton = New System.Windows.Forms.Button()
		Me.SuspendLayout()
		'
		'pnlContent
		'
		Me.pnlContent.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) Or (System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right)), System.Windows.Forms.AnchorStyles)
		Me.pnlContent.Location = New System.Drawing.Point(0, 0)
		Me.pnlContent.Name = "pnlContent"
		Me.pnlContent.Size = New System.Drawing.Size(801, 315)
		Me.pnlContent.TabIndex = 0
		'
		'OKButton
		'
		Me.OKButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.OKButton.Location = New System.Drawing.Point(583, 321)
		Me.OKButton.Name = "OKButton"
		Me.OKButton.Size = New System.Drawing.Size(100, 28)
		Me.OKButton.TabIndex = 2
		Me.OKButton.Text = "OK"
		Me.OKButton.UseVisualStyleBackColor = True
		'
		'CancelButton
		'
		Me.CancelButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.CancelButton.Enabled = False
		Me.CancelButton.Location = New System.Drawing.Point(689, 321)
		Me.CancelButton.Name = "CancelButton"
		Me.CancelButton.Size = New System.Drawing.Size(100, 28)
		Me.CancelButton.TabIndex = 3
		Me.CancelButton.Text = "Cancel"
		Me.CancelButton.UseVisualStyleBackColor = True
		'
		'CodeTabFloat
		'
		Me.ClientSize = New System.Drawing.Size(801, 355)
		Me.Controls.Add(Me.CancelButton)
		Me.Controls.Add(Me.OKButton)
		Me.Controls.Add(Me.pnlContent)
		Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
		Me.Name = "CodeTabFloat"
		Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
		Me.ResumeLayout(False)

	End Sub

End Class
End Namespace
