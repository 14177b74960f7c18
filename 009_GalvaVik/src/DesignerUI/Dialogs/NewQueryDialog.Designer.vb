Namespace DesignerUI.Dialogs
	Partial Friend Class NewQueryDialog
		Inherits System.Windows.Forms.Form

		'Form overrides dispose to clean up the component list.
		Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
			If disposing Then
				If Not components Is Nothing Then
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
		Friend WithEvents pnlButtons As System.Windows.Forms.Panel
		Friend WithEvents btnHelp As System.Windows.Forms.Button
		Friend WithEvents btnOk As System.Windows.Forms.Button
		Friend WithEvents tbxName As System.Windows.Forms.TextBox
		Friend WithEvents lblName As System.Windows.Forms.Label
		Friend WithEvents pnlTop As System.Windows.Forms.Panel
		Friend WithEvents btnCancel As System.Windows.Forms.Button

		<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
			Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(NewQueryDialog))
			Me.pnlButtons = New System.Windows.Forms.Panel
			Me.btnHelp = New System.Windows.Forms.Button
			Me.btnCancel = New System.Windows.Forms.Button
			Me.btnOk = New System.Windows.Forms.Button
			Me.pnlTop = New System.Windows.Forms.Panel
			Me.tbxName = New System.Windows.Forms.TextBox
			Me.lblName = New System.Windows.Forms.Label
			Me.pnlButtons.SuspendLayout()
			Me.pnlTop.SuspendLayout()
			Me.SuspendLayout()
			'
			'pnlButtons
			'
			Me.pnlButtons.Controls.Add(Me.btnHelp)
			Me.pnlButtons.Controls.Add(Me.btnCancel)
			Me.pnlButtons.Controls.Add(Me.btnOk)
			Me.pnlButtons.Location = New System.Drawing.Point(0, 48)
			Me.pnlButtons.Name = "pnlButtons"
			Me.pnlButtons.Size = New System.Drawing.Size(432, 32)
			Me.pnlButtons.TabIndex = 32
			'
			'btnHelp
			'
			Me.btnHelp.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
			Me.btnHelp.FlatStyle = System.Windows.Forms.FlatStyle.System
			Me.btnHelp.Location = New System.Drawing.Point(312, 8)
			Me.btnHelp.Name = "btnHelp"
			Me.btnHelp.TabIndex = 8
			Me.btnHelp.Text = "Help"
			'
			'btnCancel
			'
			Me.btnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
			Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
			Me.btnCancel.FlatStyle = System.Windows.Forms.FlatStyle.System
			Me.btnCancel.Location = New System.Drawing.Point(232, 8)
			Me.btnCancel.Name = "btnCancel"
			Me.btnCancel.TabIndex = 7
			Me.btnCancel.Text = "Cancel"
			'
			'btnOk
			'
			Me.btnOk.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
			Me.btnOk.DialogResult = System.Windows.Forms.DialogResult.OK
			Me.btnOk.FlatStyle = System.Windows.Forms.FlatStyle.System
			Me.btnOk.Location = New System.Drawing.Point(152, 8)
			Me.btnOk.Name = "btnOk"
			Me.btnOk.TabIndex = 6
			Me.btnOk.Text = "Next"
			'
			'pnlTop
			'
			Me.pnlTop.Controls.Add(Me.tbxName)
			Me.pnlTop.Controls.Add(Me.lblName)
			Me.pnlTop.Dock = System.Windows.Forms.DockStyle.Top
			Me.pnlTop.Location = New System.Drawing.Point(0, 0)
			Me.pnlTop.Name = "pnlTop"
			Me.pnlTop.Size = New System.Drawing.Size(394, 48)
			Me.pnlTop.TabIndex = 31
			'
			'tbxName
			'
			Me.tbxName.Location = New System.Drawing.Point(108, 16)
			Me.tbxName.Name = "tbxName"
			Me.tbxName.Size = New System.Drawing.Size(192, 20)
			Me.tbxName.TabIndex = 3
			Me.tbxName.Text = ""
			'
			'lblName
			'
			Me.lblName.Location = New System.Drawing.Point(16, 19)
			Me.lblName.Name = "lblName"
			Me.lblName.Size = New System.Drawing.Size(48, 16)
			Me.lblName.TabIndex = 2
			Me.lblName.Text = "&Name:"
			'
			'NewQueryDialog
			'
			Me.AcceptButton = Me.btnOk
			Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
			Me.CancelButton = Me.btnCancel
			Me.CausesValidation = False
			Me.ClientSize = New System.Drawing.Size(394, 88)
			Me.Controls.Add(Me.pnlTop)
			Me.Controls.Add(Me.pnlButtons)
			Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
			Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
			Me.MaximizeBox = False
			Me.MaximumSize = New System.Drawing.Size(1024, 200)
			Me.MinimizeBox = False
			Me.MinimumSize = New System.Drawing.Size(344, 120)
			Me.Name = "NewQueryDialog"
			Me.ShowInTaskbar = False
			Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
			Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
			Me.Text = "New Custom Query"
			Me.pnlButtons.ResumeLayout(False)
			Me.pnlTop.ResumeLayout(False)
			Me.ResumeLayout(False)

		End Sub

	End Class
End Namespace
