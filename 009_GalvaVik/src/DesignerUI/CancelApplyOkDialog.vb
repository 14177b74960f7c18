Namespace DesignerUI

	''' <summary>
	''' Base of the property dialogs that close with OK or Cancel and can apply their changes without
	''' closing. OK applies and closes with DialogResult.OK, Apply applies and stays open, Cancel
	''' closes with DialogResult.Cancel. A dialog hooks ApplyChanges to write its settings back.
	''' </summary>
	Friend Class CancelApplyOkDialog
		Inherits System.Windows.Forms.Form

		Friend WithEvents pnlButtons As System.Windows.Forms.Panel
		Friend WithEvents btnOk As System.Windows.Forms.Button
		Friend WithEvents btnApply As System.Windows.Forms.Button
		Friend WithEvents btnCancel As System.Windows.Forms.Button

		''' <summary>
		''' Raised by OK and Apply before the dialog closes or the Apply button is disabled again.
		''' </summary>
		Friend Event ApplyChanges As EventHandler

		Friend Sub New()
			Me.pnlButtons = New System.Windows.Forms.Panel()
			Me.btnOk = New System.Windows.Forms.Button()
			Me.btnApply = New System.Windows.Forms.Button()
			Me.btnCancel = New System.Windows.Forms.Button()
			Me.pnlButtons.SuspendLayout()
			Me.SuspendLayout()

			Me.pnlButtons.Dock = System.Windows.Forms.DockStyle.Bottom
			Me.pnlButtons.Height = 40
			Me.pnlButtons.Name = "pnlButtons"
			Me.btnOk.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right
			Me.btnOk.Location = New System.Drawing.Point(Me.pnlButtons.Width - 243, 8)
			Me.btnOk.Name = "btnOk"
			Me.btnOk.Size = New System.Drawing.Size(75, 23)
			Me.btnOk.Text = "OK"
			Me.btnApply.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right
			Me.btnApply.Enabled = False
			Me.btnApply.Location = New System.Drawing.Point(Me.pnlButtons.Width - 162, 8)
			Me.btnApply.Name = "btnApply"
			Me.btnApply.Size = New System.Drawing.Size(75, 23)
			Me.btnApply.Text = "&Apply"
			Me.btnCancel.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right
			Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
			Me.btnCancel.Location = New System.Drawing.Point(Me.pnlButtons.Width - 81, 8)
			Me.btnCancel.Name = "btnCancel"
			Me.btnCancel.Size = New System.Drawing.Size(75, 23)
			Me.btnCancel.Text = "Cancel"
			Me.pnlButtons.Controls.Add(Me.btnOk)
			Me.pnlButtons.Controls.Add(Me.btnApply)
			Me.pnlButtons.Controls.Add(Me.btnCancel)

			Me.AcceptButton = Me.btnOk
			Me.CancelButton = Me.btnCancel
			Me.Controls.Add(Me.pnlButtons)
			Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
			Me.MaximizeBox = False
			Me.MinimizeBox = False
			Me.ShowInTaskbar = False
			Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
			Me.pnlButtons.ResumeLayout(False)
			Me.ResumeLayout(False)
		End Sub

		''' <summary>
		''' Set by a dialog when the user changes a value; it enables Apply until the next apply.
		''' </summary>
		Friend Property HasChanges() As Boolean
			Get
				Return Me.btnApply.Enabled
			End Get
			Set(ByVal value As Boolean)
				Me.btnApply.Enabled = value
			End Set
		End Property

		Private Sub btnOk_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnOk.Click
			RaiseEvent ApplyChanges(Me, EventArgs.Empty)
			Me.HasChanges = False
			Me.DialogResult = System.Windows.Forms.DialogResult.OK
			Me.Close()
		End Sub

		Private Sub btnApply_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnApply.Click
			RaiseEvent ApplyChanges(Me, EventArgs.Empty)
			Me.HasChanges = False
		End Sub

	End Class

End Namespace
