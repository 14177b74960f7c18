Namespace DesignerUI
Partial Class FieldValueBinder
    Inherits TagBinderBase

    'UserControl overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso Not components Is Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following code is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me.gbxField = New GalvaVik.DesignerUI.ClippedGroupBox
        Me.cmbField = New System.Windows.Forms.ComboBox
        Me.cmbTableViewQuery = New System.Windows.Forms.ComboBox
        Me.lblFieldLabel = New System.Windows.Forms.Label
        Me.lblTableViewQueryLabel = New System.Windows.Forms.Label
        Me.lblDFKAText = New System.Windows.Forms.Label
        Me.ttpToolTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.lnkDisplayingFKs = New System.Windows.Forms.LinkLabel
        Me.chkEnableViewState = New System.Windows.Forms.CheckBox
        Me.SuspendLayout()
        '
        'gbxField
        '
        Me.gbxField.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gbxField.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.gbxField.LineText = "Field"
        Me.gbxField.Location = New System.Drawing.Point(0, 6)
        Me.gbxField.Name = "gbxField"
        Me.gbxField.Size = New System.Drawing.Size(558, 14)
        Me.gbxField.TabIndex = 0
        Me.gbxField.TabStop = False
        '
        'cmbField
        '
        Me.cmbField.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbField.Location = New System.Drawing.Point(128, 54)
        Me.cmbField.MaxDropDownItems = 22
        Me.cmbField.Name = "cmbField"
        Me.cmbField.Size = New System.Drawing.Size(320, 21)
        Me.cmbField.TabIndex = 1
        '
        'cmbTableViewQuery
        '
        Me.cmbTableViewQuery.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbTableViewQuery.Location = New System.Drawing.Point(128, 27)
        Me.cmbTableViewQuery.MaxDropDownItems = 22
        Me.cmbTableViewQuery.Name = "cmbTableViewQuery"
        Me.cmbTableViewQuery.Size = New System.Drawing.Size(320, 21)
        Me.cmbTableViewQuery.TabIndex = 0
        '
        'lblFieldLabel
        '
        Me.lblFieldLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblFieldLabel.Location = New System.Drawing.Point(8, 54)
        Me.lblFieldLabel.Name = "lblFieldLabel"
        Me.lblFieldLabel.Size = New System.Drawing.Size(112, 16)
        Me.lblFieldLabel.TabIndex = 17
        Me.lblFieldLabel.Text = "&Field:"
        Me.lblFieldLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblTableViewQueryLabel
        '
        Me.lblTableViewQueryLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTableViewQueryLabel.Location = New System.Drawing.Point(8, 27)
        Me.lblTableViewQueryLabel.Name = "lblTableViewQueryLabel"
        Me.lblTableViewQueryLabel.Size = New System.Drawing.Size(112, 16)
        Me.lblTableViewQueryLabel.TabIndex = 16
        Me.lblTableViewQueryLabel.Text = "&Table, view, or query:"
        Me.lblTableViewQueryLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblDFKAText
        '
        Me.lblDFKAText.AutoSize = True
        Me.lblDFKAText.Location = New System.Drawing.Point(134, 85)
        Me.lblDFKAText.Name = "lblDFKAText"
        Me.lblDFKAText.Size = New System.Drawing.Size(0, 16)
        Me.lblDFKAText.TabIndex = 36
        '
        'lnkDisplayingFKs
        '
        Me.lnkDisplayingFKs.Location = New System.Drawing.Point(127, 108)
        Me.lnkDisplayingFKs.Name = "lnkDisplayingFKs"
        Me.lnkDisplayingFKs.Size = New System.Drawing.Size(208, 15)
        Me.lnkDisplayingFKs.TabIndex = 38
        Me.lnkDisplayingFKs.TabStop = True
        Me.lnkDisplayingFKs.Text = "Displaying foreign key values"
        '
        'chkEnableViewState
        '
        Me.chkEnableViewState.Location = New System.Drawing.Point(128, 130)
        Me.chkEnableViewState.Name = "chkEnableViewState"
        Me.chkEnableViewState.Size = New System.Drawing.Size(320, 21)
        Me.chkEnableViewState.TabIndex = 39
        Me.chkEnableViewState.Text = "Enable View State"
        '
        'FieldValueBinder
        '
        Me.Controls.Add(Me.chkEnableViewState)
        Me.Controls.Add(Me.lnkDisplayingFKs)
        Me.Controls.Add(Me.lblDFKAText)
        Me.Controls.Add(Me.cmbField)
        Me.Controls.Add(Me.cmbTableViewQuery)
        Me.Controls.Add(Me.lblFieldLabel)
        Me.Controls.Add(Me.lblTableViewQueryLabel)
        Me.Controls.Add(Me.gbxField)
        Me.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Name = "FieldValueBinder"
        Me.Size = New System.Drawing.Size(558, 155)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents gbxField As GalvaVik.DesignerUI.ClippedGroupBox
    Friend WithEvents cmbField As System.Windows.Forms.ComboBox
    Friend WithEvents cmbTableViewQuery As System.Windows.Forms.ComboBox
    Friend WithEvents lblFieldLabel As System.Windows.Forms.Label
    Friend WithEvents lblTableViewQueryLabel As System.Windows.Forms.Label
    Friend WithEvents lblDFKAText As System.Windows.Forms.Label
    Friend WithEvents ttpToolTip As System.Windows.Forms.ToolTip
    Friend WithEvents lnkDisplayingFKs As System.Windows.Forms.LinkLabel
    Friend WithEvents chkEnableViewState As System.Windows.Forms.CheckBox
End Class
End Namespace
