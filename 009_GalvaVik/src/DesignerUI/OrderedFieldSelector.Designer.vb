Namespace DesignerUI
Partial Friend Class OrderedFieldSelector
	Inherits TagBinderControlBase

#Region " Windows Form Designer generated code "

	Friend Sub New()
		MyBase.New()

		'This call is required by the Windows Form Designer.
		InitializeComponent()
	End Sub

	'UserControl1 overrides dispose to clean up the component list.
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

	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.
	'Do not modify it using the code editor.
	Friend WithEvents lbxFields As System.Windows.Forms.ListBox
	Friend WithEvents lbxSelectedFields As System.Windows.Forms.ListBox
	Friend WithEvents lblSelectedFields As System.Windows.Forms.Label
	Friend WithEvents btnAddFields As Genghis.Windows.Forms.ThemedButton
	Friend WithEvents btnRemoveFields As Genghis.Windows.Forms.ThemedButton
	Friend WithEvents btnMoveUp As System.Windows.Forms.Button
	Friend WithEvents btnMoveDown As System.Windows.Forms.Button
    Friend WithEvents lblTableViewQuery As System.Windows.Forms.Label
    Friend WithEvents cmbTableViewQuery As System.Windows.Forms.ComboBox
    Friend WithEvents lblAvailableFields As System.Windows.Forms.Label
    Friend WithEvents InfoTip1 As GalvaVik.DesignerUI.InfoTip
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(OrderedFieldSelector))
        Me.lbxFields = New System.Windows.Forms.ListBox
        Me.lbxSelectedFields = New System.Windows.Forms.ListBox
        Me.lblAvailableFields = New System.Windows.Forms.Label
        Me.lblSelectedFields = New System.Windows.Forms.Label
        Me.btnAddFields = New Genghis.Windows.Forms.ThemedButton
        Me.btnRemoveFields = New Genghis.Windows.Forms.ThemedButton
        Me.btnMoveUp = New System.Windows.Forms.Button
        Me.btnMoveDown = New System.Windows.Forms.Button
        Me.lblTableViewQuery = New System.Windows.Forms.Label
        Me.cmbTableViewQuery = New System.Windows.Forms.ComboBox
        Me.InfoTip1 = New GalvaVik.DesignerUI.InfoTip
        Me.SuspendLayout()
        '
        'lbxFields
        '
        Me.lbxFields.HorizontalScrollbar = True
        Me.lbxFields.Location = New System.Drawing.Point(9, 56)
        Me.lbxFields.Name = "lbxFields"
        Me.lbxFields.SelectionMode = System.Windows.Forms.SelectionMode.MultiExtended
        Me.lbxFields.Size = New System.Drawing.Size(200, 108)
        Me.lbxFields.TabIndex = 2
        '
        'lbxSelectedFields
        '
        Me.lbxSelectedFields.HorizontalScrollbar = True
        Me.lbxSelectedFields.Location = New System.Drawing.Point(256, 56)
        Me.lbxSelectedFields.Name = "lbxSelectedFields"
        Me.lbxSelectedFields.SelectionMode = System.Windows.Forms.SelectionMode.MultiExtended
        Me.lbxSelectedFields.Size = New System.Drawing.Size(200, 108)
        Me.lbxSelectedFields.TabIndex = 4
        '
        'lblAvailableFields
        '
        Me.lblAvailableFields.Location = New System.Drawing.Point(10, 40)
        Me.lblAvailableFields.Name = "lblAvailableFields"
        Me.lblAvailableFields.Size = New System.Drawing.Size(141, 16)
        Me.lblAvailableFields.TabIndex = 1
        Me.lblAvailableFields.Text = "&Available fields:"
        Me.lblAvailableFields.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblSelectedFields
        '
        Me.lblSelectedFields.Location = New System.Drawing.Point(261, 39)
        Me.lblSelectedFields.Name = "lblSelectedFields"
        Me.lblSelectedFields.Size = New System.Drawing.Size(156, 16)
        Me.lblSelectedFields.TabIndex = 3
        Me.lblSelectedFields.Text = "&Selected fields:"
        Me.lblSelectedFields.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'btnAddFields
        '
        Me.btnAddFields.Image = CType(resources.GetObject("btnAddFields.Image"), System.Drawing.Image)
        Me.btnAddFields.Location = New System.Drawing.Point(220, 72)
        Me.btnAddFields.Name = "btnAddFields"
        Me.btnAddFields.Size = New System.Drawing.Size(28, 28)
        Me.btnAddFields.TabIndex = 2
        '
        'btnRemoveFields
        '
        Me.btnRemoveFields.Image = CType(resources.GetObject("btnRemoveFields.Image"), System.Drawing.Image)
        Me.btnRemoveFields.Location = New System.Drawing.Point(220, 116)
        Me.btnRemoveFields.Name = "btnRemoveFields"
        Me.btnRemoveFields.Size = New System.Drawing.Size(28, 28)
        Me.btnRemoveFields.TabIndex = 3
        '
        'btnMoveUp
        '
        Me.btnMoveUp.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnMoveUp.Location = New System.Drawing.Point(276, 167)
        Me.btnMoveUp.Name = "btnMoveUp"
        Me.btnMoveUp.Size = New System.Drawing.Size(78, 20)
        Me.btnMoveUp.TabIndex = 5
        Me.btnMoveUp.Text = "Move up"
        '
        'btnMoveDown
        '
        Me.btnMoveDown.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnMoveDown.Location = New System.Drawing.Point(359, 167)
        Me.btnMoveDown.Name = "btnMoveDown"
        Me.btnMoveDown.Size = New System.Drawing.Size(82, 20)
        Me.btnMoveDown.TabIndex = 6
        Me.btnMoveDown.Text = "Move down"
        '
        'lblTableViewQuery
        '
        Me.lblTableViewQuery.AutoSize = True
        Me.lblTableViewQuery.Location = New System.Drawing.Point(8, 13)
        Me.lblTableViewQuery.Name = "lblTableViewQuery"
        Me.lblTableViewQuery.Size = New System.Drawing.Size(109, 16)
        Me.lblTableViewQuery.TabIndex = 8
        Me.lblTableViewQuery.Text = "Table, view or query:"
        Me.lblTableViewQuery.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'cmbTableViewQuery
        '
        Me.cmbTableViewQuery.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbTableViewQuery.Location = New System.Drawing.Point(139, 8)
        Me.cmbTableViewQuery.Name = "cmbTableViewQuery"
        Me.cmbTableViewQuery.Size = New System.Drawing.Size(320, 21)
        Me.cmbTableViewQuery.TabIndex = 0
        '
        'InfoTip1
        '
        Me.InfoTip1.AutomaticDelay = 500
        Me.InfoTip1.AutoPopDelay = 5000
        Me.InfoTip1.InfoText = "The filter control will process the selected fields in the order in which they ap" & _
            "pear."
        Me.InfoTip1.InitialDelay = 500
        Me.InfoTip1.Location = New System.Drawing.Point(463, 59)
        Me.InfoTip1.Name = "InfoTip1"
        Me.InfoTip1.Size = New System.Drawing.Size(16, 16)
        Me.InfoTip1.TabIndex = 20
        '
        'OrderedFieldSelector
        '
        Me.Controls.Add(Me.InfoTip1)
        Me.Controls.Add(Me.lblAvailableFields)
        Me.Controls.Add(Me.cmbTableViewQuery)
        Me.Controls.Add(Me.lblTableViewQuery)
        Me.Controls.Add(Me.btnMoveDown)
        Me.Controls.Add(Me.btnMoveUp)
        Me.Controls.Add(Me.btnRemoveFields)
        Me.Controls.Add(Me.btnAddFields)
        Me.Controls.Add(Me.lblSelectedFields)
        Me.Controls.Add(Me.lbxSelectedFields)
        Me.Controls.Add(Me.lbxFields)
        Me.Name = "OrderedFieldSelector"
        Me.Size = New System.Drawing.Size(484, 194)
        Me.ResumeLayout(False)

    End Sub

#End Region

End Class
End Namespace
