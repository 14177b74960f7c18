Imports System.Windows.Forms

Namespace Designer
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class VirtualPrimaryKeyDlg
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Required method for Designer support - do not modify
    ''' the contents of this method with the code editor.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(VirtualPrimaryKeyDlg))
        Me.BtnOK = New System.Windows.Forms.Button
        Me.BtnCancel = New System.Windows.Forms.Button
        Me.Label1 = New System.Windows.Forms.Label
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.LblField4 = New System.Windows.Forms.Label
        Me.LblField3 = New System.Windows.Forms.Label
        Me.LblField2 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.BtnHelp = New System.Windows.Forms.Button
        Me.DBFTGroup = New DatabaseTableFieldGroup
        Me.InfoTipField4 = New GalvaVik.DesignerUI.InfoTip
        Me.InfoTipField3 = New GalvaVik.DesignerUI.InfoTip
        Me.InfoTipField2 = New GalvaVik.DesignerUI.InfoTip
        Me.CmbCompositeKeyField4 = New ComboBoxToolTip
        Me.CmbCompositeKeyField3 = New ComboBoxToolTip
        Me.CmbCompositeKeyField2 = New ComboBoxToolTip
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'BtnOK
        '
        Me.BtnOK.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.BtnOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.BtnOK.Enabled = False
        Me.BtnOK.Location = New System.Drawing.Point(132, 252)
        Me.BtnOK.Name = "BtnOK"
        Me.BtnOK.Size = New System.Drawing.Size(87, 23)
        Me.BtnOK.TabIndex = 10
        Me.BtnOK.Text = "OK"
        Me.BtnOK.UseVisualStyleBackColor = True
        '
        'BtnCancel
        '
        Me.BtnCancel.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.BtnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.BtnCancel.Location = New System.Drawing.Point(225, 252)
        Me.BtnCancel.Name = "BtnCancel"
        Me.BtnCancel.Size = New System.Drawing.Size(87, 23)
        Me.BtnCancel.TabIndex = 12
        Me.BtnCancel.Text = "Cancel"
        Me.BtnCancel.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(8, 3)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(321, 13)
        Me.Label1.TabIndex = 2
        Me.Label1.Text = "(OPTIONAL) Select additional fields for composite virtual primary keys:"
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.InfoTipField4)
        Me.Panel1.Controls.Add(Me.InfoTipField3)
        Me.Panel1.Controls.Add(Me.InfoTipField2)
        Me.Panel1.Controls.Add(Me.LblField4)
        Me.Panel1.Controls.Add(Me.CmbCompositeKeyField4)
        Me.Panel1.Controls.Add(Me.LblField3)
        Me.Panel1.Controls.Add(Me.CmbCompositeKeyField3)
        Me.Panel1.Controls.Add(Me.LblField2)
        Me.Panel1.Controls.Add(Me.CmbCompositeKeyField2)
        Me.Panel1.Controls.Add(Me.Label1)
        Me.Panel1.Location = New System.Drawing.Point(-1, 142)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(440, 103)
        Me.Panel1.TabIndex = 4
        '
        'LblField4
        '
        Me.LblField4.AutoSize = True
        Me.LblField4.Location = New System.Drawing.Point(8, 75)
        Me.LblField4.Name = "LblField4"
        Me.LblField4.Size = New System.Drawing.Size(41, 13)
        Me.LblField4.TabIndex = 7
        Me.LblField4.Text = "Field &4:"
        '
        'LblField3
        '
        Me.LblField3.AutoSize = True
        Me.LblField3.Location = New System.Drawing.Point(8, 50)
        Me.LblField3.Name = "LblField3"
        Me.LblField3.Size = New System.Drawing.Size(41, 13)
        Me.LblField3.TabIndex = 5
        Me.LblField3.Text = "Field &3:"
        '
        'LblField2
        '
        Me.LblField2.AutoSize = True
        Me.LblField2.Location = New System.Drawing.Point(8, 25)
        Me.LblField2.Name = "LblField2"
        Me.LblField2.Size = New System.Drawing.Size(41, 13)
        Me.LblField2.TabIndex = 3
        Me.LblField2.Text = "Field &2:"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(7, 11)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(143, 13)
        Me.Label2.TabIndex = 13
        Me.Label2.Text = "Virtual primary key field:"
        '
        'BtnHelp
        '
        Me.BtnHelp.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.BtnHelp.Location = New System.Drawing.Point(318, 252)
        Me.BtnHelp.Name = "BtnHelp"
        Me.BtnHelp.Size = New System.Drawing.Size(87, 23)
        Me.BtnHelp.TabIndex = 14
        Me.BtnHelp.Text = "Help"
        Me.BtnHelp.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.BtnHelp.UseVisualStyleBackColor = True
        '
        'DBFTGroup
        '
        Me.DBFTGroup.Location = New System.Drawing.Point(-1, 33)
        Me.DBFTGroup.Name = "DBFTGroup"
        Me.DBFTGroup.Size = New System.Drawing.Size(440, 96)
        Me.DBFTGroup.TabIndex = 0
        '
        'InfoTipField4
        '
        Me.InfoTipField4.Location = New System.Drawing.Point(411, 72)
        Me.InfoTipField4.Name = "InfoTipField4"
        Me.InfoTipField4.Size = New System.Drawing.Size(16, 16)
        Me.InfoTipField4.TabIndex = 12
        '
        'InfoTipField3
        '
        Me.InfoTipField3.Location = New System.Drawing.Point(411, 47)
        Me.InfoTipField3.Name = "InfoTipField3"
        Me.InfoTipField3.Size = New System.Drawing.Size(16, 16)
        Me.InfoTipField3.TabIndex = 11
        '
        'InfoTipField2
        '
        Me.InfoTipField2.Location = New System.Drawing.Point(411, 21)
        Me.InfoTipField2.Name = "InfoTipField2"
        Me.InfoTipField2.Size = New System.Drawing.Size(16, 16)
        Me.InfoTipField2.TabIndex = 10
        '
        'CmbCompositeKeyField4
        '
        Me.CmbCompositeKeyField4.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CmbCompositeKeyField4.Enabled = False
        Me.CmbCompositeKeyField4.FormattingEnabled = True
        Me.CmbCompositeKeyField4.Location = New System.Drawing.Point(145, 72)
        Me.CmbCompositeKeyField4.Name = "CmbCompositeKeyField4"
        Me.CmbCompositeKeyField4.Size = New System.Drawing.Size(266, 21)
        Me.CmbCompositeKeyField4.TabIndex = 8
        '
        'CmbCompositeKeyField3
        '
        Me.CmbCompositeKeyField3.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CmbCompositeKeyField3.Enabled = False
        Me.CmbCompositeKeyField3.FormattingEnabled = True
        Me.CmbCompositeKeyField3.Location = New System.Drawing.Point(145, 47)
        Me.CmbCompositeKeyField3.Name = "CmbCompositeKeyField3"
        Me.CmbCompositeKeyField3.Size = New System.Drawing.Size(266, 21)
        Me.CmbCompositeKeyField3.TabIndex = 6
        '
        'CmbCompositeKeyField2
        '
        Me.CmbCompositeKeyField2.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CmbCompositeKeyField2.Enabled = False
        Me.CmbCompositeKeyField2.FormattingEnabled = True
        Me.CmbCompositeKeyField2.Location = New System.Drawing.Point(145, 21)
        Me.CmbCompositeKeyField2.Name = "CmbCompositeKeyField2"
        Me.CmbCompositeKeyField2.Size = New System.Drawing.Size(266, 21)
        Me.CmbCompositeKeyField2.TabIndex = 4
        '
        'VirtualPrimaryKeyDlg
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.BtnCancel
        Me.ClientSize = New System.Drawing.Size(440, 282)
        Me.Controls.Add(Me.BtnHelp)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.BtnCancel)
        Me.Controls.Add(Me.BtnOK)
        Me.Controls.Add(Me.DBFTGroup)
        Me.Controls.Add(Me.Panel1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "VirtualPrimaryKeyDlg"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Create Virtual Primary Key"
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents DBFTGroup As DatabaseTableFieldGroup
    Friend WithEvents BtnOK As System.Windows.Forms.Button
    Friend WithEvents BtnCancel As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents LblField4 As System.Windows.Forms.Label
    Friend WithEvents CmbCompositeKeyField4 As ComboBoxToolTip
    Friend WithEvents LblField3 As System.Windows.Forms.Label
    Friend WithEvents CmbCompositeKeyField3 As ComboBoxToolTip
    Friend WithEvents LblField2 As System.Windows.Forms.Label
    Friend WithEvents CmbCompositeKeyField2 As ComboBoxToolTip
    Friend WithEvents InfoTipField4 As GalvaVik.DesignerUI.InfoTip
    Friend WithEvents InfoTipField3 As GalvaVik.DesignerUI.InfoTip
    Friend WithEvents InfoTipField2 As GalvaVik.DesignerUI.InfoTip
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents BtnHelp As System.Windows.Forms.Button
End Class
End Namespace
