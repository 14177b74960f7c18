Partial Class OthersTab
	Inherits BaseToolBoxTab

	''' <summary>
	''' Component appears to not require this.
	'''</summary>
	''' <remarks></remarks>
	Private Sub InitializeComponent()
		Me.Location = New Point(0, 22)
		Me.Name = "ASPX && Other Controls"
		Me.Padding = New Padding(0) ' This is necessary in comparison with all other panels in .Net 4 to fix the alignment issues on Display page
		TabIndex = 1
		Text = "ASPX && Other Controls"

		trFields = New System.Windows.Forms.TreeView
		trFields.BorderStyle = System.Windows.Forms.BorderStyle.None
		trFields.Dock = System.Windows.Forms.DockStyle.Fill
		trFields.LineColor = System.Drawing.Color.Empty
		trFields.Location = New System.Drawing.Point(0, 0)
		trFields.Name = "trFields"
		trFields.TabIndex = 0

		Me.Controls.Add(trFields)

		Me.BackColor = SystemColors.Window
		Me.ForeColor = SystemColors.ControlText
	End Sub

End Class
