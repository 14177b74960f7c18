Namespace DesignerUI
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class PageBuilderOrderedFieldSelector
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents lbxFields As System.Windows.Forms.ListBox
    Friend WithEvents lbxSelectedFields As System.Windows.Forms.ListBox
    Friend WithEvents lblSelectedFields As System.Windows.Forms.Label
    Friend WithEvents btnAddFields As Genghis.Windows.Forms.ThemedButton
    Friend WithEvents btnRemoveFields As Genghis.Windows.Forms.ThemedButton
    Friend WithEvents btnMoveUp As System.Windows.Forms.Button
    Friend WithEvents btnMoveDown As System.Windows.Forms.Button
    Friend WithEvents lblAvailableFields As System.Windows.Forms.Label
    Friend WithEvents InfoTip1 As InfoTip
    Friend WithEvents lblWarning As System.Windows.Forms.Label

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(PageBuilderOrderedFieldSelector))
        Me.lbxFields = New System.Windows.Forms.ListBox
        Me.lbxSelectedFields = New System.Windows.Forms.ListBox
        Me.lblAvailableFields = New System.Windows.Forms.Label
        Me.lblSelectedFields = New System.Windows.Forms.Label
        Me.btnAddFields = New Genghis.Windows.Forms.ThemedButton
        Me.btnRemoveFields = New Genghis.Windows.Forms.ThemedButton
        Me.btnMoveUp = New System.Windows.Forms.Button
        Me.btnMoveDown = New System.Windows.Forms.Button
        Me.InfoTip1 = New InfoTip
        Me.lblWarning = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'lbxFields
        '
        Me.lbxFields.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lbxFields.HorizontalScrollbar = True
        Me.lbxFields.Location = New System.Drawing.Point(9, 30)
        Me.lbxFields.Name = "lbxFields"
        Me.lbxFields.SelectionMode = System.Windows.Forms.SelectionMode.MultiExtended
        Me.lbxFields.Size = New System.Drawing.Size(200, 108)
        Me.lbxFields.TabIndex = 2
        '
        'lbxSelectedFields
        '
        Me.lbxSelectedFields.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lbxSelectedFields.HorizontalScrollbar = True
        Me.lbxSelectedFields.Location = New System.Drawing.Point(259, 29)
        Me.lbxSelectedFields.Name = "lbxSelectedFields"
        Me.lbxSelectedFields.SelectionMode = System.Windows.Forms.SelectionMode.MultiExtended
        Me.lbxSelectedFields.Size = New System.Drawing.Size(200, 108)
        Me.lbxSelectedFields.TabIndex = 4
        '
        'lblAvailableFields
        '
        Me.lblAvailableFields.Location = New System.Drawing.Point(10, 14)
        Me.lblAvailableFields.Name = "lblAvailableFields"
        Me.lblAvailableFields.Size = New System.Drawing.Size(141, 16)
        Me.lblAvailableFields.TabIndex = 1
        Me.lblAvailableFields.Text = "&Available fields:"
        Me.lblAvailableFields.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblSelectedFields
        '
        Me.lblSelectedFields.Location = New System.Drawing.Point(261, 13)
        Me.lblSelectedFields.Name = "lblSelectedFields"
        Me.lblSelectedFields.Size = New System.Drawing.Size(156, 16)
        Me.lblSelectedFields.TabIndex = 3
        Me.lblSelectedFields.Text = "Fields to be &searched:"
        Me.lblSelectedFields.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'btnAddFields
        '
        Me.btnAddFields.Image = CType(resources.GetObject("btnAddFields.Image"), System.Drawing.Image)
        Me.btnAddFields.Location = New System.Drawing.Point(220, 46)
        Me.btnAddFields.Name = "btnAddFields"
        Me.btnAddFields.Size = New System.Drawing.Size(28, 28)
        Me.btnAddFields.TabIndex = 5
        '
        'btnRemoveFields
        '
        Me.btnRemoveFields.Image = CType(resources.GetObject("btnRemoveFields.Image"), System.Drawing.Image)
        Me.btnRemoveFields.Location = New System.Drawing.Point(220, 76)
        Me.btnRemoveFields.Name = "btnRemoveFields"
        Me.btnRemoveFields.Size = New System.Drawing.Size(28, 28)
        Me.btnRemoveFields.TabIndex = 6
        '
        'btnMoveUp
        '
        Me.btnMoveUp.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnMoveUp.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnMoveUp.Location = New System.Drawing.Point(276, 141)
        Me.btnMoveUp.Name = "btnMoveUp"
        Me.btnMoveUp.Size = New System.Drawing.Size(78, 20)
        Me.btnMoveUp.TabIndex = 7
        Me.btnMoveUp.Text = "Move up"
        '
        'btnMoveDown
        '
        Me.btnMoveDown.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnMoveDown.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnMoveDown.Location = New System.Drawing.Point(359, 141)
        Me.btnMoveDown.Name = "btnMoveDown"
        Me.btnMoveDown.Size = New System.Drawing.Size(82, 20)
        Me.btnMoveDown.TabIndex = 8
        Me.btnMoveDown.Text = "Move down"
        '
        'InfoTip1
        '
        Me.InfoTip1.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.InfoTip1.InfoText = "The control will process the selected fields in the order in which they appear."
        Me.InfoTip1.Location = New System.Drawing.Point(463, 33)
        Me.InfoTip1.Name = "InfoTip1"
        Me.InfoTip1.Size = New System.Drawing.Size(16, 16)
        Me.InfoTip1.TabIndex = 20
        '
        'lblWarning
        '
        Me.lblWarning.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblWarning.Location = New System.Drawing.Point(6, 142)
        Me.lblWarning.Name = "lblWarning"
        Me.lblWarning.Size = New System.Drawing.Size(251, 13)
        Me.lblWarning.TabIndex = 21
        Me.lblWarning.Text = "Note: Not all database field types are searchable."
        '
        'PageBuilderOrderedFieldSelector
        '
        Me.Controls.Add(Me.lblWarning)
        Me.Controls.Add(Me.InfoTip1)
        Me.Controls.Add(Me.lblAvailableFields)
        Me.Controls.Add(Me.btnMoveDown)
        Me.Controls.Add(Me.btnMoveUp)
        Me.Controls.Add(Me.btnRemoveFields)
        Me.Controls.Add(Me.btnAddFields)
        Me.Controls.Add(Me.lblSelectedFields)
        Me.Controls.Add(Me.lbxSelectedFields)
        Me.Controls.Add(Me.lbxFields)
        Me.Name = "PageBuilderOrderedFieldSelector"
        Me.Size = New System.Drawing.Size(484, 173)
        Me.ResumeLayout(False)

    End Sub

End Class
End Namespace
