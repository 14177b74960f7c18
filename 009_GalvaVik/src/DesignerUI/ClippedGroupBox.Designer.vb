Namespace DesignerUI

	Partial Friend Class ClippedGroupBox
		Inherits System.Windows.Forms.UserControl

		Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
			If disposing Then
				If Not (components Is Nothing) Then
					components.Dispose()
				End If
			End If
			MyBase.Dispose(disposing)

			IncrementDestructed()
		End Sub

		'Required by the Windows Form Designer
		Private components As System.ComponentModel.IContainer

		Friend WithEvents pnlLineContainer As System.Windows.Forms.Panel
		Friend WithEvents lblLineText As System.Windows.Forms.Label
		Friend WithEvents linePanel As System.Windows.Forms.Panel

		'NOTE: The following procedure is required by the Windows Form Designer
		'It can be modified using the Windows Form Designer.  
		'Do not modify it using the code editor.
		<System.Diagnostics.DebuggerStepThrough()> _
		Private Sub InitializeComponent()
			Me.pnlLineContainer = New System.Windows.Forms.Panel
			Me.lblLineText = New System.Windows.Forms.Label
			Me.linePanel = New System.Windows.Forms.Panel
			Me.pnlLineContainer.SuspendLayout()
			Me.SuspendLayout()
			'
			'pnlLineContainer
			'
			Me.pnlLineContainer.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
			Me.pnlLineContainer.Controls.Add(Me.lblLineText)
			Me.pnlLineContainer.Controls.Add(Me.linePanel)
			Me.pnlLineContainer.Location = New System.Drawing.Point(0, 0)
			Me.pnlLineContainer.Name = "pnlLineContainer"
			Me.pnlLineContainer.Size = New System.Drawing.Size(200, 14)
			Me.pnlLineContainer.TabIndex = 1
			'
			'lblLineText
			'
			Me.lblLineText.AutoSize = True
			Me.lblLineText.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
			Me.lblLineText.ForeColor = System.Drawing.Color.RoyalBlue
			Me.lblLineText.Location = New System.Drawing.Point(8, 0)
			Me.lblLineText.Name = "lblLineText"
			Me.lblLineText.Size = New System.Drawing.Size(38, 16)
			Me.lblLineText.TabIndex = 0
			Me.lblLineText.Text = "Label1"
			Me.lblLineText.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
			'
			'linePanel
			'
			Me.linePanel.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
						Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
			Me.linePanel.BackColor = System.Drawing.Color.Gray
			Me.linePanel.Location = New System.Drawing.Point(32, 8)
			Me.linePanel.Name = "linePanel"
			Me.linePanel.Size = New System.Drawing.Size(168, 1)
			Me.linePanel.TabIndex = 1
			'
			'ClippedGroupBox
			'
			Me.Controls.Add(Me.pnlLineContainer)
			Me.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
			Me.Name = "ClippedGroupBox"
			Me.Size = New System.Drawing.Size(200, 14)
			Me.pnlLineContainer.ResumeLayout(False)
			Me.ResumeLayout(False)

		End Sub

	End Class

End Namespace
