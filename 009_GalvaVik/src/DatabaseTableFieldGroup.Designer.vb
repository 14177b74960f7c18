Partial Class DatabaseTableFieldGroup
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

    Friend WithEvents lblField As System.Windows.Forms.Label
    Friend WithEvents cmbField As GalvaVik.Designer.ComboBoxToolTip
    Friend WithEvents InfoTipField As GalvaVik.DesignerUI.InfoTip
    Friend WithEvents tblDBGroup As tableDatabaseGroup

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.lblField = New System.Windows.Forms.Label
        Me.cmbField = New GalvaVik.Designer.ComboBoxToolTip
        Me.InfoTipField = New GalvaVik.DesignerUI.InfoTip
        Me.tblDBGroup = New tableDatabaseGroup
        Me.SuspendLayout()
        '
        'lblField
        '
        Me.lblField.Location = New System.Drawing.Point(8, 72)
        Me.lblField.Name = "lblField"
        Me.lblField.Size = New System.Drawing.Size(117, 23)
        Me.lblField.TabIndex = 1
        Me.lblField.Text = "&Field:"
        Me.lblField.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'cmbField
        '
        Me.cmbField.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbField.Location = New System.Drawing.Point(145, 72)
        Me.cmbField.MaxDropDownItems = 22
        Me.cmbField.Name = "cmbField"
        Me.cmbField.Size = New System.Drawing.Size(190, 24)
        Me.cmbField.TabIndex = 3
        '
        'InfoTipField
        '
        Me.InfoTipField.Location = New System.Drawing.Point(340, 72)
        Me.InfoTipField.Name = "InfoTipField"
        Me.InfoTipField.Size = New System.Drawing.Size(16, 16)
        Me.InfoTipField.TabIndex = 20
        Me.InfoTipField.TabStop = False
        '
        'tblDBGroup
        '
        Me.tblDBGroup.Cursor = System.Windows.Forms.Cursors.Default
        Me.tblDBGroup.Location = New System.Drawing.Point(0, 0)
        Me.tblDBGroup.Name = "tblDBGroup"
        Me.tblDBGroup.Size = New System.Drawing.Size(440, 72)
        Me.tblDBGroup.TabIndex = 0
        '
        'DatabaseTableFieldGroup
        '
        Me.Controls.Add(Me.tblDBGroup)
        Me.Controls.Add(Me.InfoTipField)
        Me.Controls.Add(Me.cmbField)
        Me.Controls.Add(Me.lblField)
        Me.Name = "DatabaseTableFieldGroup"
        Me.Size = New System.Drawing.Size(440, 96)
        Me.ResumeLayout(False)

    End Sub

End Class
