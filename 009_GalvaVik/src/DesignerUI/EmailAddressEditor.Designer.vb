Namespace DesignerUI
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class EmailAddressEditor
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

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.OK_Button = New System.Windows.Forms.Button()
        Me.Cancel_Button = New System.Windows.Forms.Button()
        Me.cmbBoxEmailAddressRecordControl = New System.Windows.Forms.ComboBox()
        Me.rbtnEmailAddressDataValue = New System.Windows.Forms.RadioButton()
        Me.lblEmailAddressFieldValue = New System.Windows.Forms.Label()
        Me.cmbEmailAddressFieldValue = New System.Windows.Forms.ComboBox()
        Me.txtEmailAddressConstant = New System.Windows.Forms.TextBox()
        Me.rbtnEmailAddressConstant = New System.Windows.Forms.RadioButton()
        Me.pnlEmailAddressValue = New System.Windows.Forms.Panel()
        Me.pnlEmailDisplayName = New System.Windows.Forms.Panel()
        Me.rbtnDisplayNameDataValue = New System.Windows.Forms.RadioButton()
        Me.cmbDisplayNameFieldValue = New System.Windows.Forms.ComboBox()
        Me.cmbBoxDisplayNameRecordControl = New System.Windows.Forms.ComboBox()
        Me.txtDisplayNameConstant = New System.Windows.Forms.TextBox()
        Me.lblDisplayNameFieldValue = New System.Windows.Forms.Label()
        Me.rbtnDisplayNameConstant = New System.Windows.Forms.RadioButton()
        Me.grpBxEmailAddress = New System.Windows.Forms.GroupBox()
        Me.grpBxDisplayName = New System.Windows.Forms.GroupBox()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.pnlEmailAddressValue.SuspendLayout()
        Me.pnlEmailDisplayName.SuspendLayout()
        Me.grpBxEmailAddress.SuspendLayout()
        Me.grpBxDisplayName.SuspendLayout()
        Me.SuspendLayout()
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TableLayoutPanel1.ColumnCount = 2
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.OK_Button, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.Cancel_Button, 1, 0)
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(242, 281)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 1
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(146, 29)
        Me.TableLayoutPanel1.TabIndex = 3
        '
        'OK_Button
        '
        Me.OK_Button.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.OK_Button.Location = New System.Drawing.Point(3, 3)
        Me.OK_Button.Name = "OK_Button"
        Me.OK_Button.Size = New System.Drawing.Size(67, 23)
        Me.OK_Button.TabIndex = 1
        Me.OK_Button.Text = "OK"
        '
        'Cancel_Button
        '
        Me.Cancel_Button.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.Cancel_Button.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Cancel_Button.Location = New System.Drawing.Point(76, 3)
        Me.Cancel_Button.Name = "Cancel_Button"
        Me.Cancel_Button.Size = New System.Drawing.Size(67, 23)
        Me.Cancel_Button.TabIndex = 2
        Me.Cancel_Button.Text = "Cancel"
        '
        'cmbBoxEmailAddressRecordControl
        '
        Me.cmbBoxEmailAddressRecordControl.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbBoxEmailAddressRecordControl.Location = New System.Drawing.Point(97, 6)
        Me.cmbBoxEmailAddressRecordControl.MaxDropDownItems = 20
        Me.cmbBoxEmailAddressRecordControl.Name = "cmbBoxEmailAddressRecordControl"
        Me.cmbBoxEmailAddressRecordControl.Size = New System.Drawing.Size(264, 21)
        Me.cmbBoxEmailAddressRecordControl.TabIndex = 3
        '
        'rbtnEmailAddressDataValue
        '
        Me.rbtnEmailAddressDataValue.Checked = True
        Me.rbtnEmailAddressDataValue.Location = New System.Drawing.Point(7, 6)
        Me.rbtnEmailAddressDataValue.Name = "rbtnEmailAddressDataValue"
        Me.rbtnEmailAddressDataValue.Size = New System.Drawing.Size(65, 16)
        Me.rbtnEmailAddressDataValue.TabIndex = 1
        Me.rbtnEmailAddressDataValue.TabStop = True
        Me.rbtnEmailAddressDataValue.Text = "Contro&l"
        '
        'lblEmailAddressFieldValue
        '
        Me.lblEmailAddressFieldValue.AutoSize = True
        Me.lblEmailAddressFieldValue.Location = New System.Drawing.Point(22, 42)
        Me.lblEmailAddressFieldValue.Name = "lblEmailAddressFieldValue"
        Me.lblEmailAddressFieldValue.Size = New System.Drawing.Size(59, 13)
        Me.lblEmailAddressFieldValue.TabIndex = 4
        Me.lblEmailAddressFieldValue.Text = "Fi&eld Value"
        '
        'cmbEmailAddressFieldValue
        '
        Me.cmbEmailAddressFieldValue.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbEmailAddressFieldValue.Location = New System.Drawing.Point(97, 42)
        Me.cmbEmailAddressFieldValue.MaxDropDownItems = 20
        Me.cmbEmailAddressFieldValue.Name = "cmbEmailAddressFieldValue"
        Me.cmbEmailAddressFieldValue.Size = New System.Drawing.Size(264, 21)
        Me.cmbEmailAddressFieldValue.TabIndex = 5
        '
        'txtEmailAddressConstant
        '
        Me.txtEmailAddressConstant.Enabled = False
        Me.txtEmailAddressConstant.Location = New System.Drawing.Point(97, 78)
        Me.txtEmailAddressConstant.Name = "txtEmailAddressConstant"
        Me.txtEmailAddressConstant.Size = New System.Drawing.Size(264, 20)
        Me.txtEmailAddressConstant.TabIndex = 6
        '
        'rbtnEmailAddressConstant
        '
        Me.rbtnEmailAddressConstant.Location = New System.Drawing.Point(7, 78)
        Me.rbtnEmailAddressConstant.Name = "rbtnEmailAddressConstant"
        Me.rbtnEmailAddressConstant.Size = New System.Drawing.Size(75, 16)
        Me.rbtnEmailAddressConstant.TabIndex = 2
        Me.rbtnEmailAddressConstant.TabStop = True
        Me.rbtnEmailAddressConstant.Text = "Constan&t"
        '
        'pnlEmailAddressValue
        '
        Me.pnlEmailAddressValue.Controls.Add(Me.rbtnEmailAddressDataValue)
        Me.pnlEmailAddressValue.Controls.Add(Me.cmbEmailAddressFieldValue)
        Me.pnlEmailAddressValue.Controls.Add(Me.cmbBoxEmailAddressRecordControl)
        Me.pnlEmailAddressValue.Controls.Add(Me.txtEmailAddressConstant)
        Me.pnlEmailAddressValue.Controls.Add(Me.lblEmailAddressFieldValue)
        Me.pnlEmailAddressValue.Controls.Add(Me.rbtnEmailAddressConstant)
        Me.pnlEmailAddressValue.Location = New System.Drawing.Point(7, 19)
        Me.pnlEmailAddressValue.Name = "pnlEmailAddressValue"
        Me.pnlEmailAddressValue.Size = New System.Drawing.Size(361, 104)
        Me.pnlEmailAddressValue.TabIndex = 1
        '
        'pnlEmailDisplayName
        '
        Me.pnlEmailDisplayName.Controls.Add(Me.rbtnDisplayNameDataValue)
        Me.pnlEmailDisplayName.Controls.Add(Me.cmbDisplayNameFieldValue)
        Me.pnlEmailDisplayName.Controls.Add(Me.cmbBoxDisplayNameRecordControl)
        Me.pnlEmailDisplayName.Controls.Add(Me.txtDisplayNameConstant)
        Me.pnlEmailDisplayName.Controls.Add(Me.lblDisplayNameFieldValue)
        Me.pnlEmailDisplayName.Controls.Add(Me.rbtnDisplayNameConstant)
        Me.pnlEmailDisplayName.Location = New System.Drawing.Point(7, 19)
        Me.pnlEmailDisplayName.Name = "pnlEmailDisplayName"
        Me.pnlEmailDisplayName.Size = New System.Drawing.Size(361, 106)
        Me.pnlEmailDisplayName.TabIndex = 1
        '
        'rbtnDisplayNameDataValue
        '
        Me.rbtnDisplayNameDataValue.Location = New System.Drawing.Point(7, 43)
        Me.rbtnDisplayNameDataValue.Name = "rbtnDiaplayNameDataValue"
        Me.rbtnDisplayNameDataValue.Size = New System.Drawing.Size(65, 16)
        Me.rbtnDisplayNameDataValue.TabIndex = 2
        Me.rbtnDisplayNameDataValue.Text = "Co&ntrol"
        '
        'cmbDisplayNameFieldValue
        '
        Me.cmbDisplayNameFieldValue.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbDisplayNameFieldValue.Enabled = False
        Me.cmbDisplayNameFieldValue.Location = New System.Drawing.Point(97, 79)
        Me.cmbDisplayNameFieldValue.MaxDropDownItems = 20
        Me.cmbDisplayNameFieldValue.Name = "cmbDisplayNameFieldValue"
        Me.cmbDisplayNameFieldValue.Size = New System.Drawing.Size(264, 21)
        Me.cmbDisplayNameFieldValue.TabIndex = 6
        '
        'cmbBoxDisplayNameRecordControl
        '
        Me.cmbBoxDisplayNameRecordControl.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbBoxDisplayNameRecordControl.Enabled = False
        Me.cmbBoxDisplayNameRecordControl.Location = New System.Drawing.Point(97, 43)
        Me.cmbBoxDisplayNameRecordControl.MaxDropDownItems = 20
        Me.cmbBoxDisplayNameRecordControl.Name = "cmbBoxDisplayNameRecordControl"
        Me.cmbBoxDisplayNameRecordControl.Size = New System.Drawing.Size(264, 21)
        Me.cmbBoxDisplayNameRecordControl.TabIndex = 4
        '
        'txtDisplayNameConstant
        '
        Me.txtDisplayNameConstant.Location = New System.Drawing.Point(97, 8)
        Me.txtDisplayNameConstant.Name = "txtDisplayNameConstant"
        Me.txtDisplayNameConstant.Size = New System.Drawing.Size(264, 20)
        Me.txtDisplayNameConstant.TabIndex = 7
        '
        'lblDisplayNameFieldValue
        '
        Me.lblDisplayNameFieldValue.AutoSize = True
        Me.lblDisplayNameFieldValue.Location = New System.Drawing.Point(22, 79)
        Me.lblDisplayNameFieldValue.Name = "lblDisplayNameFieldValue"
        Me.lblDisplayNameFieldValue.Size = New System.Drawing.Size(59, 13)
        Me.lblDisplayNameFieldValue.TabIndex = 5
        Me.lblDisplayNameFieldValue.Text = "Field &Value"
        '
        'rbtnDisplayNameConstant
        '
        Me.rbtnDisplayNameConstant.Checked = True
        Me.rbtnDisplayNameConstant.Location = New System.Drawing.Point(7, 8)
        Me.rbtnDisplayNameConstant.Name = "rbtnDisplayNameConstant"
        Me.rbtnDisplayNameConstant.Size = New System.Drawing.Size(75, 16)
        Me.rbtnDisplayNameConstant.TabIndex = 3
        Me.rbtnDisplayNameConstant.TabStop = True
        Me.rbtnDisplayNameConstant.Text = "&Constant"
        '
        'grpBxEmailAddress
        '
        Me.grpBxEmailAddress.Controls.Add(Me.pnlEmailAddressValue)
        Me.grpBxEmailAddress.Location = New System.Drawing.Point(12, 10)
        Me.grpBxEmailAddress.Name = "grpBxEmailAddress"
        Me.grpBxEmailAddress.Size = New System.Drawing.Size(374, 125)
        Me.grpBxEmailAddress.TabIndex = 1
        Me.grpBxEmailAddress.TabStop = False
        Me.grpBxEmailAddress.Text = "Get email address from"
        '
        'grpBxDisplayName
        '
        Me.grpBxDisplayName.Controls.Add(Me.pnlEmailDisplayName)
        Me.grpBxDisplayName.Location = New System.Drawing.Point(12, 145)
        Me.grpBxDisplayName.Name = "grpBxDisplayName"
        Me.grpBxDisplayName.Size = New System.Drawing.Size(374, 131)
        Me.grpBxDisplayName.TabIndex = 2
        Me.grpBxDisplayName.TabStop = False
        Me.grpBxDisplayName.Text = "(Optional) Get email display name from"
        '
        'EmailAddressEditor
        '
        Me.AcceptButton = Me.OK_Button
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.Cancel_Button
        Me.ClientSize = New System.Drawing.Size(400, 317)
        Me.Controls.Add(Me.grpBxDisplayName)
        Me.Controls.Add(Me.grpBxEmailAddress)
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "EmailAddressEditor"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Email address"
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.pnlEmailAddressValue.ResumeLayout(False)
        Me.pnlEmailAddressValue.PerformLayout()
        Me.pnlEmailDisplayName.ResumeLayout(False)
        Me.pnlEmailDisplayName.PerformLayout()
        Me.grpBxEmailAddress.ResumeLayout(False)
        Me.grpBxDisplayName.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents OK_Button As System.Windows.Forms.Button
    Friend WithEvents Cancel_Button As System.Windows.Forms.Button
    Friend WithEvents cmbBoxEmailAddressRecordControl As System.Windows.Forms.ComboBox
    Friend WithEvents rbtnEmailAddressDataValue As System.Windows.Forms.RadioButton
    Friend WithEvents cmbEmailAddressFieldValue As System.Windows.Forms.ComboBox
    Friend WithEvents txtEmailAddressConstant As System.Windows.Forms.TextBox
    Friend WithEvents rbtnEmailAddressConstant As System.Windows.Forms.RadioButton
    Friend WithEvents lblEmailAddressFieldValue As System.Windows.Forms.Label
    Friend WithEvents pnlEmailAddressValue As System.Windows.Forms.Panel
    Friend WithEvents pnlEmailDisplayName As System.Windows.Forms.Panel
    Friend WithEvents rbtnDisplayNameDataValue As System.Windows.Forms.RadioButton
    Friend WithEvents cmbDisplayNameFieldValue As System.Windows.Forms.ComboBox
    Friend WithEvents cmbBoxDisplayNameRecordControl As System.Windows.Forms.ComboBox
    Friend WithEvents txtDisplayNameConstant As System.Windows.Forms.TextBox
    Friend WithEvents lblDisplayNameFieldValue As System.Windows.Forms.Label
    Friend WithEvents rbtnDisplayNameConstant As System.Windows.Forms.RadioButton
    Friend WithEvents grpBxEmailAddress As System.Windows.Forms.GroupBox
    Friend WithEvents grpBxDisplayName As System.Windows.Forms.GroupBox

End Class
End Namespace
