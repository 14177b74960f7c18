Imports GalvaVik.Designer.BinderUtils
Imports System.Windows.Forms
Namespace DesignerUI
Partial Class TableStyleBinder
    Inherits TagBinderBase

    Friend WithEvents cbxHideUntilSearched As System.Windows.Forms.CheckBox
    Friend WithEvents lblHideUntilSearched As System.Windows.Forms.Label
    Private WithEvents cmbQueryPanelTable As System.Windows.Forms.ComboBox
    Private components As System.ComponentModel.IContainer
    Friend WithEvents pnlTableProperties As System.Windows.Forms.Panel
    Friend WithEvents cmbSecondarySortOrder As System.Windows.Forms.ComboBox
    Friend WithEvents cmbSortOrder As System.Windows.Forms.ComboBox
    Friend WithEvents lblSecondarySortOrder As System.Windows.Forms.Label
    Friend WithEvents lblDefaultSortOrder As System.Windows.Forms.Label
    Friend WithEvents lblDefaultTableSize As System.Windows.Forms.Label
    Friend WithEvents gbxTableProperties As ClippedGroupBox
    Friend WithEvents pnlSortByOrder As System.Windows.Forms.Panel
    Friend WithEvents rbtnSortByAscending As System.Windows.Forms.RadioButton
    Friend WithEvents rbtnSortByDescending As System.Windows.Forms.RadioButton
    Friend WithEvents pnlAlwaysSortByOrder As System.Windows.Forms.Panel
    Friend WithEvents rbtnAlwaysSortByDescending As System.Windows.Forms.RadioButton
    Friend WithEvents rbtnAlwaysSortByAscending As System.Windows.Forms.RadioButton
    Friend WithEvents txtPageSize As IntegerTextBox
    Friend WithEvents lblPKDescription As System.Windows.Forms.Label

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.pnlTableProperties = New System.Windows.Forms.Panel
        Me.lblPKDescription = New System.Windows.Forms.Label
        Me.pnlAlwaysSortByOrder = New System.Windows.Forms.Panel
        Me.rbtnAlwaysSortByDescending = New System.Windows.Forms.RadioButton
        Me.rbtnAlwaysSortByAscending = New System.Windows.Forms.RadioButton
        Me.pnlSortByOrder = New System.Windows.Forms.Panel
        Me.rbtnSortByDescending = New System.Windows.Forms.RadioButton
        Me.rbtnSortByAscending = New System.Windows.Forms.RadioButton
        Me.txtPageSize = New IntegerTextBox
        Me.cmbSecondarySortOrder = New System.Windows.Forms.ComboBox
        Me.cmbSortOrder = New System.Windows.Forms.ComboBox
        Me.lblSecondarySortOrder = New System.Windows.Forms.Label
        Me.lblDefaultSortOrder = New System.Windows.Forms.Label
        Me.lblDefaultTableSize = New System.Windows.Forms.Label
        Me.gbxTableProperties = New GalvaVik.DesignerUI.ClippedGroupBox
        Me.lblHideUntilSearched = New System.Windows.Forms.Label
        Me.cbxHideUntilSearched = New System.Windows.Forms.CheckBox
        Me.pnlTableProperties.SuspendLayout()
        Me.pnlAlwaysSortByOrder.SuspendLayout()
        Me.pnlSortByOrder.SuspendLayout()
        Me.SuspendLayout()
        '
        'pnlTableProperties
        '
        Me.pnlTableProperties.Controls.Add(Me.cbxHideUntilSearched)
        Me.pnlTableProperties.Controls.Add(Me.lblHideUntilSearched)
        Me.pnlTableProperties.Controls.Add(Me.lblPKDescription)
        Me.pnlTableProperties.Controls.Add(Me.pnlAlwaysSortByOrder)
        Me.pnlTableProperties.Controls.Add(Me.pnlSortByOrder)
        Me.pnlTableProperties.Controls.Add(Me.txtPageSize)
        Me.pnlTableProperties.Controls.Add(Me.cmbSecondarySortOrder)
        Me.pnlTableProperties.Controls.Add(Me.cmbSortOrder)
        Me.pnlTableProperties.Controls.Add(Me.lblSecondarySortOrder)
        Me.pnlTableProperties.Controls.Add(Me.lblDefaultSortOrder)
        Me.pnlTableProperties.Controls.Add(Me.lblDefaultTableSize)
        Me.pnlTableProperties.Controls.Add(Me.gbxTableProperties)
        Me.pnlTableProperties.Location = New System.Drawing.Point(0, 0)
        Me.pnlTableProperties.Name = "pnlTableProperties"
        Me.pnlTableProperties.Size = New System.Drawing.Size(589, 198)
        Me.pnlTableProperties.TabIndex = 21
        '
        'lblPKDescription
        '
        Me.lblPKDescription.AutoSize = True
        Me.lblPKDescription.Location = New System.Drawing.Point(159, 87)
        Me.lblPKDescription.Name = "lblPKDescription"
        Me.lblPKDescription.Size = New System.Drawing.Size(257, 13)
        Me.lblPKDescription.TabIndex = 26
        Me.lblPKDescription.Text = "If no sort order is specified, Primary Key order is used."
        '
        'pnlAlwaysSortByOrder
        '
        Me.pnlAlwaysSortByOrder.Controls.Add(Me.rbtnAlwaysSortByDescending)
        Me.pnlAlwaysSortByOrder.Controls.Add(Me.rbtnAlwaysSortByAscending)
        Me.pnlAlwaysSortByOrder.Location = New System.Drawing.Point(475, 112)
        Me.pnlAlwaysSortByOrder.Name = "pnlAlwaysSortByOrder"
        Me.pnlAlwaysSortByOrder.Size = New System.Drawing.Size(114, 48)
        Me.pnlAlwaysSortByOrder.TabIndex = 4
        '
        'rbtnAlwaysSortByDescending
        '
        Me.rbtnAlwaysSortByDescending.Location = New System.Drawing.Point(0, 24)
        Me.rbtnAlwaysSortByDescending.Name = "rbtnAlwaysSortByDescending"
        Me.rbtnAlwaysSortByDescending.Size = New System.Drawing.Size(114, 24)
        Me.rbtnAlwaysSortByDescending.TabIndex = 1
        Me.rbtnAlwaysSortByDescending.Text = "Descending"
        '
        'rbtnAlwaysSortByAscending
        '
        Me.rbtnAlwaysSortByAscending.Location = New System.Drawing.Point(0, 0)
        Me.rbtnAlwaysSortByAscending.Name = "rbtnAlwaysSortByAscending"
        Me.rbtnAlwaysSortByAscending.Size = New System.Drawing.Size(114, 24)
        Me.rbtnAlwaysSortByAscending.TabIndex = 0
        Me.rbtnAlwaysSortByAscending.Text = "Ascending"
        '
        'pnlSortByOrder
        '
        Me.pnlSortByOrder.Controls.Add(Me.rbtnSortByDescending)
        Me.pnlSortByOrder.Controls.Add(Me.rbtnSortByAscending)
        Me.pnlSortByOrder.Location = New System.Drawing.Point(475, 56)
        Me.pnlSortByOrder.Name = "pnlSortByOrder"
        Me.pnlSortByOrder.Size = New System.Drawing.Size(114, 48)
        Me.pnlSortByOrder.TabIndex = 2
        '
        'rbtnSortByDescending
        '
        Me.rbtnSortByDescending.Location = New System.Drawing.Point(0, 24)
        Me.rbtnSortByDescending.Name = "rbtnSortByDescending"
        Me.rbtnSortByDescending.Size = New System.Drawing.Size(114, 24)
        Me.rbtnSortByDescending.TabIndex = 1
        Me.rbtnSortByDescending.Text = "Descending"
        '
        'rbtnSortByAscending
        '
        Me.rbtnSortByAscending.Location = New System.Drawing.Point(0, 0)
        Me.rbtnSortByAscending.Name = "rbtnSortByAscending"
        Me.rbtnSortByAscending.Size = New System.Drawing.Size(114, 24)
        Me.rbtnSortByAscending.TabIndex = 0
        Me.rbtnSortByAscending.Text = "Ascending"
        '
        'txtPageSize
        '
        Me.txtPageSize.Location = New System.Drawing.Point(159, 31)
        Me.txtPageSize.Name = "txtPageSize"
        Me.txtPageSize.Size = New System.Drawing.Size(40, 20)
        Me.txtPageSize.TabIndex = 0
        '
        'cmbSecondarySortOrder
        '
        Me.cmbSecondarySortOrder.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbSecondarySortOrder.Location = New System.Drawing.Point(159, 116)
        Me.cmbSecondarySortOrder.MaxDropDownItems = 22
        Me.cmbSecondarySortOrder.Name = "cmbSecondarySortOrder"
        Me.cmbSecondarySortOrder.Size = New System.Drawing.Size(309, 21)
        Me.cmbSecondarySortOrder.TabIndex = 3
        '
        'cmbSortOrder
        '
        Me.cmbSortOrder.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbSortOrder.Location = New System.Drawing.Point(159, 61)
        Me.cmbSortOrder.MaxDropDownItems = 22
        Me.cmbSortOrder.Name = "cmbSortOrder"
        Me.cmbSortOrder.Size = New System.Drawing.Size(309, 21)
        Me.cmbSortOrder.TabIndex = 1
        '
        'lblSecondarySortOrder
        '
        Me.lblSecondarySortOrder.AutoSize = True
        Me.lblSecondarySortOrder.Location = New System.Drawing.Point(8, 117)
        Me.lblSecondarySortOrder.Name = "lblSecondarySortOrder"
        Me.lblSecondarySortOrder.Size = New System.Drawing.Size(108, 13)
        Me.lblSecondarySortOrder.TabIndex = 25
        Me.lblSecondarySortOrder.Text = "Secondary sort order:"
        Me.lblSecondarySortOrder.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblDefaultSortOrder
        '
        Me.lblDefaultSortOrder.AutoSize = True
        Me.lblDefaultSortOrder.Location = New System.Drawing.Point(8, 63)
        Me.lblDefaultSortOrder.Name = "lblDefaultSortOrder"
        Me.lblDefaultSortOrder.Size = New System.Drawing.Size(91, 13)
        Me.lblDefaultSortOrder.TabIndex = 24
        Me.lblDefaultSortOrder.Text = "Default sort order:"
        Me.lblDefaultSortOrder.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblDefaultTableSize
        '
        Me.lblDefaultTableSize.AutoSize = True
        Me.lblDefaultTableSize.Location = New System.Drawing.Point(8, 32)
        Me.lblDefaultTableSize.Name = "lblDefaultTableSize"
        Me.lblDefaultTableSize.Size = New System.Drawing.Size(91, 13)
        Me.lblDefaultTableSize.TabIndex = 22
        Me.lblDefaultTableSize.Text = "Default table si&ze:"
        Me.lblDefaultTableSize.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'gbxTableProperties
        '
        Me.gbxTableProperties.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gbxTableProperties.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.gbxTableProperties.LineText = "Table Properties"
        Me.gbxTableProperties.Location = New System.Drawing.Point(0, 8)
        Me.gbxTableProperties.Name = "gbxTableProperties"
        Me.gbxTableProperties.Size = New System.Drawing.Size(569, 14)
        Me.gbxTableProperties.TabIndex = 21
        Me.gbxTableProperties.TabStop = False
        '
        'lblHideUntilSearched
        '
        Me.lblHideUntilSearched.AutoSize = True
        Me.lblHideUntilSearched.Location = New System.Drawing.Point(11, 154)
        Me.lblHideUntilSearched.Name = "lblHideUntilSearched"
        Me.lblHideUntilSearched.Size = New System.Drawing.Size(145, 13)
        Me.lblHideUntilSearched.TabIndex = 27
        Me.lblHideUntilSearched.Text = "Hide data until searched:"
        '
        'cbxHideUntilSearched
        '
        Me.cbxHideUntilSearched.AutoSize = True
        Me.cbxHideUntilSearched.Location = New System.Drawing.Point(159, 154)
        Me.cbxHideUntilSearched.Name = "cbxHideUntilSearched"
        Me.cbxHideUntilSearched.Size = New System.Drawing.Size(15, 14)
        Me.cbxHideUntilSearched.TabIndex = 28
        Me.cbxHideUntilSearched.UseVisualStyleBackColor = True
        '
        'TableStyleBinder
        '
        Me.Controls.Add(Me.pnlTableProperties)
        Me.Name = "TableStyleBinder"
        Me.Size = New System.Drawing.Size(589, 201)
        Me.pnlTableProperties.ResumeLayout(False)
        Me.pnlTableProperties.PerformLayout()
        Me.pnlAlwaysSortByOrder.ResumeLayout(False)
        Me.pnlSortByOrder.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
End Class
End Namespace
