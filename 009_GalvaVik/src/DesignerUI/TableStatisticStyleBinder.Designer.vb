Namespace DesignerUI

	Partial Friend Class TableStatisticStyleBinder
		Inherits TagBinderBase

		'UserControl overrides dispose to clean up the component list.
		Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
			If disposing Then
				If Not (components Is Nothing) Then
					components.Dispose()
				End If
			End If
			MyBase.Dispose(disposing)
		End Sub

		'Required by the Windows Form Designer
		Private components As System.ComponentModel.IContainer

		Friend WithEvents tblDBGrp As Global.GalvaVik.tableDatabaseGroup
		Friend WithEvents lblNoLinkedTables As System.Windows.Forms.Label
		Friend WithEvents pnlTableStat As System.Windows.Forms.Panel
		Friend WithEvents pnlRBs As System.Windows.Forms.Panel
		Friend WithEvents rbtnSum As System.Windows.Forms.RadioButton
		Friend WithEvents rbtnCount As System.Windows.Forms.RadioButton
		Friend WithEvents lblStatType As System.Windows.Forms.Label
		Friend WithEvents cmbField As System.Windows.Forms.ComboBox
		Friend WithEvents lblField As System.Windows.Forms.Label
		Friend WithEvents gbxDisplay As GalvaVik.DesignerUI.ClippedGroupBox

		'NOTE: The following procedure is required by the Windows Form Designer
		'It can be modified using the Windows Form Designer.  
		'Do not modify it using the code editor.
		<System.Diagnostics.DebuggerStepThrough()> _
		Private Sub InitializeComponent()
			Me.lblNoLinkedTables = New System.Windows.Forms.Label
			Me.pnlTableStat = New System.Windows.Forms.Panel
			Me.pnlRBs = New System.Windows.Forms.Panel
			Me.rbtnSum = New System.Windows.Forms.RadioButton
			Me.rbtnCount = New System.Windows.Forms.RadioButton
			Me.lblStatType = New System.Windows.Forms.Label
			Me.cmbField = New System.Windows.Forms.ComboBox
			Me.tblDBGrp = New Global.GalvaVik.tableDatabaseGroup
			Me.lblField = New System.Windows.Forms.Label
			Me.gbxDisplay = New GalvaVik.DesignerUI.ClippedGroupBox
			Me.pnlTableStat.SuspendLayout()
			Me.pnlRBs.SuspendLayout()
			Me.SuspendLayout()
			'
			'lblNoLinkedTables
			'
			Me.lblNoLinkedTables.Location = New System.Drawing.Point(10, -1)
			Me.lblNoLinkedTables.Name = "lblNoLinkedTables"
			Me.lblNoLinkedTables.Size = New System.Drawing.Size(282, 23)
			Me.lblNoLinkedTables.TabIndex = 7
			Me.lblNoLinkedTables.Text = "<no linked tables msg>"
			Me.lblNoLinkedTables.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
			'
			'pnlTableStat
			'
			Me.pnlTableStat.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
						Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
			Me.pnlTableStat.Controls.Add(Me.tblDBGrp)
			Me.pnlTableStat.Controls.Add(Me.pnlRBs)
			Me.pnlTableStat.Controls.Add(Me.lblStatType)
			Me.pnlTableStat.Controls.Add(Me.cmbField)
			Me.pnlTableStat.Controls.Add(Me.lblField)
			Me.pnlTableStat.Controls.Add(Me.gbxDisplay)
			Me.pnlTableStat.Location = New System.Drawing.Point(0, 0)
			Me.pnlTableStat.Name = "pnlTableStat"
			Me.pnlTableStat.Size = New System.Drawing.Size(499, 176)
			Me.pnlTableStat.TabIndex = 8
			'
			'pnlRBs
			'
			Me.pnlRBs.Controls.Add(Me.rbtnSum)
			Me.pnlRBs.Controls.Add(Me.rbtnCount)
			Me.pnlRBs.Location = New System.Drawing.Point(152, 127)
			Me.pnlRBs.Name = "pnlRBs"
			Me.pnlRBs.Size = New System.Drawing.Size(146, 33)
			Me.pnlRBs.TabIndex = 1
			'
			'rbtnSum
			'
			Me.rbtnSum.Location = New System.Drawing.Point(82, 5)
			Me.rbtnSum.Name = "rbtnSum"
			Me.rbtnSum.Size = New System.Drawing.Size(47, 24)
			Me.rbtnSum.TabIndex = 1
			Me.rbtnSum.Text = "Sum"
			'
			'rbtnCount
			'
			Me.rbtnCount.Anchor = System.Windows.Forms.AnchorStyles.None
			Me.rbtnCount.Location = New System.Drawing.Point(4, 5)
			Me.rbtnCount.Name = "rbtnCount"
			Me.rbtnCount.Size = New System.Drawing.Size(63, 24)
			Me.rbtnCount.TabIndex = 0
			Me.rbtnCount.Text = "Count"
			'
			'lblStatType
			'
			Me.lblStatType.Location = New System.Drawing.Point(23, 132)
			Me.lblStatType.Name = "lblStatType"
			Me.lblStatType.Size = New System.Drawing.Size(90, 23)
			Me.lblStatType.TabIndex = 10
			Me.lblStatType.Text = "&Statistic type:"
			Me.lblStatType.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
			'
			'cmbField
			'
			Me.cmbField.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
			Me.cmbField.Location = New System.Drawing.Point(152, 100)
			Me.cmbField.Name = "cmbField"
			Me.cmbField.Size = New System.Drawing.Size(121, 21)
			Me.cmbField.TabIndex = 0
			'
			'TableDatabaseGroup1
			'
			Me.tblDBGrp.Location = New System.Drawing.Point(13, 25)
			Me.tblDBGrp.Name = "TableDatabaseGroup1"
			Me.tblDBGrp.Size = New System.Drawing.Size(428, 72)
			Me.tblDBGrp.TabIndex = 11
			'
			'lblField
			'
			Me.lblField.Location = New System.Drawing.Point(23, 100)
			Me.lblField.Name = "lblField"
			Me.lblField.Size = New System.Drawing.Size(58, 23)
			Me.lblField.TabIndex = 8
			Me.lblField.Text = "&Field:"
			Me.lblField.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
			'
			'gbxDisplay
			'
			Me.gbxDisplay.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
						Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
			Me.gbxDisplay.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
			Me.gbxDisplay.Location = New System.Drawing.Point(3, 4)
			Me.gbxDisplay.LineText = "Display Properties"
			Me.gbxDisplay.Name = "gbxDisplay"
			Me.gbxDisplay.Size = New System.Drawing.Size(497, 14)
			Me.gbxDisplay.TabIndex = 7
			Me.gbxDisplay.TabStop = False
			'
			'TableStatisticStyleBinder
			'
			Me.AutoScroll = False
			Me.Controls.Add(Me.pnlTableStat)
			Me.Controls.Add(Me.lblNoLinkedTables)
			Me.Name = "TableStatisticStyleBinder"
			Me.Size = New System.Drawing.Size(499, 241)
			Me.pnlTableStat.ResumeLayout(False)
			Me.pnlRBs.ResumeLayout(False)
			Me.ResumeLayout(False)

		End Sub

	End Class

End Namespace
