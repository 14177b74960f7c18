Namespace DesignerUI.Dialogs
Partial Class VirtualForeignKeyDialog
    Inherits System.Windows.Forms.Form

    Friend WithEvents VirtualForeignKeyDialog As System.Windows.Forms.Form
    Friend WithEvents DBFTGroup As DatabaseTableFieldGroup
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents InfoTipPointToField As InfoTip
    Friend WithEvents InfoTipPointToTable As InfoTip
    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Friend WithEvents btnHelp As System.Windows.Forms.Button
    Friend WithEvents bntCancel As System.Windows.Forms.Button
    Friend WithEvents btnOk As System.Windows.Forms.Button
    Friend WithEvents pnlAdvanced As System.Windows.Forms.Panel
    Friend WithEvents pnlBasic As System.Windows.Forms.Panel
    Friend WithEvents pnlButtons As System.Windows.Forms.Panel
    Friend WithEvents cmbFieldName As GalvaVik.Designer.ComboBoxToolTip
    Friend WithEvents lblFieldName As System.Windows.Forms.Label
    Friend WithEvents cmbTableName As GalvaVik.Designer.ComboBoxToolTip
    Friend WithEvents lblTableName As System.Windows.Forms.Label
    Friend WithEvents lblForeignKeyName As System.Windows.Forms.Label
    Friend WithEvents cmbForeignKeyName As GalvaVik.Designer.ComboBoxToolTip
    Friend WithEvents lblCompositeForeignKey As System.Windows.Forms.Label
    Friend WithEvents lblDescription As System.Windows.Forms.Label
    Friend WithEvents btnAdvanced As Genghis.Windows.Forms.ThemedButton
    Friend WithEvents lblWarning As System.Windows.Forms.Label
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(VirtualForeignKeyDialog))
        Me.pnlBasic = New System.Windows.Forms.Panel
        Me.InfoTipPointToField = New GalvaVik.DesignerUI.InfoTip
        Me.InfoTipPointToTable = New GalvaVik.DesignerUI.InfoTip
        Me.Label1 = New System.Windows.Forms.Label
        Me.DBFTGroup = New DatabaseTableFieldGroup
        Me.lblWarning = New System.Windows.Forms.Label
        Me.btnAdvanced = New Genghis.Windows.Forms.ThemedButton
        Me.cmbFieldName = New GalvaVik.Designer.ComboBoxToolTip
        Me.lblFieldName = New System.Windows.Forms.Label
        Me.cmbTableName = New GalvaVik.Designer.ComboBoxToolTip
        Me.lblDescription = New System.Windows.Forms.Label
        Me.lblTableName = New System.Windows.Forms.Label
        Me.pnlAdvanced = New System.Windows.Forms.Panel
        Me.lblCompositeForeignKey = New System.Windows.Forms.Label
        Me.cmbForeignKeyName = New GalvaVik.Designer.ComboBoxToolTip
        Me.lblForeignKeyName = New System.Windows.Forms.Label
        Me.pnlButtons = New System.Windows.Forms.Panel
        Me.btnHelp = New System.Windows.Forms.Button
        Me.bntCancel = New System.Windows.Forms.Button
        Me.btnOk = New System.Windows.Forms.Button
        Me.pnlBasic.SuspendLayout()
        Me.pnlAdvanced.SuspendLayout()
        Me.pnlButtons.SuspendLayout()
        Me.SuspendLayout()
        '
        'pnlBasic
        '
        Me.pnlBasic.Controls.Add(Me.InfoTipPointToField)
        Me.pnlBasic.Controls.Add(Me.InfoTipPointToTable)
        Me.pnlBasic.Controls.Add(Me.Label1)
        Me.pnlBasic.Controls.Add(Me.DBFTGroup)
        Me.pnlBasic.Controls.Add(Me.lblWarning)
        Me.pnlBasic.Controls.Add(Me.btnAdvanced)
        Me.pnlBasic.Controls.Add(Me.cmbFieldName)
        Me.pnlBasic.Controls.Add(Me.lblFieldName)
        Me.pnlBasic.Controls.Add(Me.cmbTableName)
        Me.pnlBasic.Controls.Add(Me.lblDescription)
        Me.pnlBasic.Controls.Add(Me.lblTableName)
        Me.pnlBasic.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlBasic.Location = New System.Drawing.Point(0, 0)
        Me.pnlBasic.Name = "pnlBasic"
        Me.pnlBasic.Size = New System.Drawing.Size(440, 319)
        Me.pnlBasic.TabIndex = 28
        '
        'InfoTipPointToField
        '
        Me.InfoTipPointToField.AutomaticDelay = 500
        Me.InfoTipPointToField.AutoPopDelay = 5000
        Me.InfoTipPointToField.InfoText = ""
        Me.InfoTipPointToField.InitialDelay = 500
        Me.InfoTipPointToField.Location = New System.Drawing.Point(410, 178)
        Me.InfoTipPointToField.Name = "InfoTipPointToField"
        Me.InfoTipPointToField.Size = New System.Drawing.Size(16, 16)
        Me.InfoTipPointToField.TabIndex = 41
        '
        'InfoTipPointToTable
        '
        Me.InfoTipPointToTable.AutomaticDelay = 500
        Me.InfoTipPointToTable.AutoPopDelay = 5000
        Me.InfoTipPointToTable.InfoText = ""
        Me.InfoTipPointToTable.InitialDelay = 500
        Me.InfoTipPointToTable.Location = New System.Drawing.Point(410, 156)
        Me.InfoTipPointToTable.Name = "InfoTipPointToTable"
        Me.InfoTipPointToTable.Size = New System.Drawing.Size(16, 16)
        Me.InfoTipPointToTable.TabIndex = 40
        '
        'Label1
        '
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(8, 6)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(183, 22)
        Me.Label1.TabIndex = 39
        Me.Label1.Text = "From this database field:"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'DBFTGroup
        '
        Me.DBFTGroup.Location = New System.Drawing.Point(0, 31)
        Me.DBFTGroup.Name = "DBFTGroup"
        Me.DBFTGroup.NeedToAddQuery = True
        Me.DBFTGroup.Size = New System.Drawing.Size(440, 96)
        Me.DBFTGroup.TabIndex = 38
        '
        'lblWarning
        '
        Me.lblWarning.Location = New System.Drawing.Point(8, 210)
        Me.lblWarning.Name = "lblWarning"
        Me.lblWarning.Size = New System.Drawing.Size(408, 71)
        Me.lblWarning.TabIndex = 37
        '
        'btnAdvanced
        '
        Me.btnAdvanced.BackColor = System.Drawing.SystemColors.Control
        Me.btnAdvanced.Image = CType(resources.GetObject("btnAdvanced.Image"), System.Drawing.Image)
        Me.btnAdvanced.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.btnAdvanced.Location = New System.Drawing.Point(129, 284)
        Me.btnAdvanced.Name = "btnAdvanced"
        Me.btnAdvanced.Size = New System.Drawing.Size(87, 23)
        Me.btnAdvanced.TabIndex = 36
        Me.btnAdvanced.Text = "Advanced"
        Me.btnAdvanced.UseVisualStyleBackColor = False
        '
        'cmbFieldName
        '
        Me.cmbFieldName.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbFieldName.Location = New System.Drawing.Point(145, 180)
        Me.cmbFieldName.MaxDropDownItems = 20
        Me.cmbFieldName.Name = "cmbFieldName"
        Me.cmbFieldName.Size = New System.Drawing.Size(264, 21)
        Me.cmbFieldName.Sorted = True
        Me.cmbFieldName.TabIndex = 7
        '
        'lblFieldName
        '
        Me.lblFieldName.Location = New System.Drawing.Point(8, 181)
        Me.lblFieldName.Name = "lblFieldName"
        Me.lblFieldName.Size = New System.Drawing.Size(115, 19)
        Me.lblFieldName.TabIndex = 31
        Me.lblFieldName.Text = "F&ield:"
        '
        'cmbTableName
        '
        Me.cmbTableName.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbTableName.Location = New System.Drawing.Point(145, 156)
        Me.cmbTableName.MaxDropDownItems = 20
        Me.cmbTableName.Name = "cmbTableName"
        Me.cmbTableName.Size = New System.Drawing.Size(264, 21)
        Me.cmbTableName.Sorted = True
        Me.cmbTableName.TabIndex = 6
        '
        'lblDescription
        '
        Me.lblDescription.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblDescription.Location = New System.Drawing.Point(8, 131)
        Me.lblDescription.Name = "lblDescription"
        Me.lblDescription.Size = New System.Drawing.Size(167, 22)
        Me.lblDescription.TabIndex = 28
        Me.lblDescription.Text = "To this database field:"
        Me.lblDescription.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblTableName
        '
        Me.lblTableName.Location = New System.Drawing.Point(8, 159)
        Me.lblTableName.Name = "lblTableName"
        Me.lblTableName.Size = New System.Drawing.Size(127, 13)
        Me.lblTableName.TabIndex = 29
        Me.lblTableName.Text = "T&able or View:"
        '
        'pnlAdvanced
        '
        Me.pnlAdvanced.Controls.Add(Me.lblCompositeForeignKey)
        Me.pnlAdvanced.Controls.Add(Me.cmbForeignKeyName)
        Me.pnlAdvanced.Controls.Add(Me.lblForeignKeyName)
        Me.pnlAdvanced.Location = New System.Drawing.Point(0, 320)
        Me.pnlAdvanced.Name = "pnlAdvanced"
        Me.pnlAdvanced.Size = New System.Drawing.Size(438, 87)
        Me.pnlAdvanced.TabIndex = 29
        '
        'lblCompositeForeignKey
        '
        Me.lblCompositeForeignKey.Location = New System.Drawing.Point(8, 32)
        Me.lblCompositeForeignKey.Name = "lblCompositeForeignKey"
        Me.lblCompositeForeignKey.Size = New System.Drawing.Size(376, 16)
        Me.lblCompositeForeignKey.TabIndex = 38
        '
        'cmbForeignKeyName
        '
        Me.cmbForeignKeyName.Location = New System.Drawing.Point(145, 5)
        Me.cmbForeignKeyName.Name = "cmbForeignKeyName"
        Me.cmbForeignKeyName.Size = New System.Drawing.Size(263, 21)
        Me.cmbForeignKeyName.Sorted = True
        Me.cmbForeignKeyName.TabIndex = 8
        '
        'lblForeignKeyName
        '
        Me.lblForeignKeyName.Location = New System.Drawing.Point(8, 8)
        Me.lblForeignKeyName.Name = "lblForeignKeyName"
        Me.lblForeignKeyName.Size = New System.Drawing.Size(104, 16)
        Me.lblForeignKeyName.TabIndex = 35
        Me.lblForeignKeyName.Text = "Foreign key &name:"
        '
        'pnlButtons
        '
        Me.pnlButtons.Controls.Add(Me.btnHelp)
        Me.pnlButtons.Controls.Add(Me.bntCancel)
        Me.pnlButtons.Controls.Add(Me.btnOk)
        Me.pnlButtons.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.pnlButtons.Location = New System.Drawing.Point(0, 368)
        Me.pnlButtons.Name = "pnlButtons"
        Me.pnlButtons.Size = New System.Drawing.Size(438, 40)
        Me.pnlButtons.TabIndex = 30
        '
        'btnHelp
        '
        Me.btnHelp.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnHelp.Location = New System.Drawing.Point(317, 8)
        Me.btnHelp.Name = "btnHelp"
        Me.btnHelp.Size = New System.Drawing.Size(87, 23)
        Me.btnHelp.TabIndex = 20
        Me.btnHelp.Text = "Help"
        '
        'bntCancel
        '
        Me.bntCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.bntCancel.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.bntCancel.Location = New System.Drawing.Point(224, 8)
        Me.bntCancel.Name = "bntCancel"
        Me.bntCancel.Size = New System.Drawing.Size(87, 23)
        Me.bntCancel.TabIndex = 19
        Me.bntCancel.Text = "Cancel"
        '
        'btnOk
        '
        Me.btnOk.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnOk.Location = New System.Drawing.Point(131, 8)
        Me.btnOk.Name = "btnOk"
        Me.btnOk.Size = New System.Drawing.Size(87, 23)
        Me.btnOk.TabIndex = 18
        Me.btnOk.Text = "OK"
        '
        'VirtualForeignKeyDialog
        '
        Me.AcceptButton = Me.btnOk
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.CancelButton = Me.bntCancel
        Me.ClientSize = New System.Drawing.Size(440, 408)
        Me.Controls.Add(Me.pnlButtons)
        Me.Controls.Add(Me.pnlAdvanced)
        Me.Controls.Add(Me.pnlBasic)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "VirtualForeignKeyDialog"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Create Virtual Foreign Key"
        Me.pnlBasic.ResumeLayout(False)
        Me.pnlAdvanced.ResumeLayout(False)
        Me.pnlButtons.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
End Namespace
