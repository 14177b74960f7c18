Namespace DesignerUI.TableProperties
Partial Class TablePropertiesDisplayRow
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

    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents pnlDisplayName As System.Windows.Forms.Panel
    Friend WithEvents tbxDisplayName As System.Windows.Forms.TextBox
    Friend WithEvents lblDBDisplayName As System.Windows.Forms.Label
    Friend WithEvents pnlRelink As System.Windows.Forms.Panel
    Friend WithEvents pnlWidth As System.Windows.Forms.Panel
    Friend WithEvents tbxMaximumWidth As System.Windows.Forms.TextBox
    Friend WithEvents lblDBMaximumWidth As System.Windows.Forms.Label
    Friend WithEvents pnlDefaultValue As System.Windows.Forms.Panel
    Friend WithEvents tbxDefaultValue As System.Windows.Forms.TextBox
    Friend WithEvents lblDBDefaultValue As System.Windows.Forms.Label
    Friend WithEvents picRelink As System.Windows.Forms.PictureBox
    Friend WithEvents cmbDisplayName As System.Windows.Forms.ComboBox

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.pnlDisplayName = New System.Windows.Forms.Panel
        Me.cmbDisplayName = New System.Windows.Forms.ComboBox
        Me.tbxDisplayName = New System.Windows.Forms.TextBox
        Me.lblDBDisplayName = New System.Windows.Forms.Label
        Me.pnlRelink = New System.Windows.Forms.Panel
        Me.picRelink = New System.Windows.Forms.PictureBox
        Me.pnlWidth = New System.Windows.Forms.Panel
        Me.tbxMaximumWidth = New System.Windows.Forms.TextBox
        Me.lblDBMaximumWidth = New System.Windows.Forms.Label
        Me.pnlDefaultValue = New System.Windows.Forms.Panel
        Me.tbxDefaultValue = New System.Windows.Forms.TextBox
        Me.lblDBDefaultValue = New System.Windows.Forms.Label
        Me.pnlDisplayName.SuspendLayout()
        Me.pnlRelink.SuspendLayout()
        Me.pnlWidth.SuspendLayout()
        Me.pnlDefaultValue.SuspendLayout()
        Me.SuspendLayout()
        '
        'GroupBox1
        '
        Me.GroupBox1.Location = New System.Drawing.Point(0, 46)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(1280, 3)
        Me.GroupBox1.TabIndex = 0
        Me.GroupBox1.TabStop = False
        '
        'pnlDisplayName
        '
        Me.pnlDisplayName.BackColor = System.Drawing.SystemColors.Control
        Me.pnlDisplayName.Controls.Add(Me.cmbDisplayName)
        Me.pnlDisplayName.Controls.Add(Me.tbxDisplayName)
        Me.pnlDisplayName.Controls.Add(Me.lblDBDisplayName)
        Me.pnlDisplayName.Location = New System.Drawing.Point(24, 1)
        Me.pnlDisplayName.Name = "pnlDisplayName"
        Me.pnlDisplayName.Size = New System.Drawing.Size(208, 45)
        Me.pnlDisplayName.TabIndex = 7
        '
        'cmbDisplayName
        '
        Me.cmbDisplayName.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbDisplayName.Location = New System.Drawing.Point(0, 20)
        Me.cmbDisplayName.Name = "cmbDisplayName"
        Me.cmbDisplayName.Size = New System.Drawing.Size(200, 21)
        Me.cmbDisplayName.TabIndex = 5
        '
        'tbxDisplayName
        '
        Me.tbxDisplayName.Location = New System.Drawing.Point(0, 20)
        Me.tbxDisplayName.MaxLength = 256
        Me.tbxDisplayName.Name = "tbxDisplayName"
        Me.tbxDisplayName.Size = New System.Drawing.Size(200, 20)
        Me.tbxDisplayName.TabIndex = 4
        Me.tbxDisplayName.Text = "Display Name"
        '
        'lblDBDisplayName
        '
        Me.lblDBDisplayName.AccessibleRole = System.Windows.Forms.AccessibleRole.Animation
        Me.lblDBDisplayName.ForeColor = System.Drawing.SystemColors.ControlDarkDark
        Me.lblDBDisplayName.Location = New System.Drawing.Point(0, 2)
        Me.lblDBDisplayName.Name = "lblDBDisplayName"
        Me.lblDBDisplayName.Size = New System.Drawing.Size(200, 16)
        Me.lblDBDisplayName.TabIndex = 3
        Me.lblDBDisplayName.Text = "DB Display Name"
        '
        'pnlRelink
        '
        Me.pnlRelink.Controls.Add(Me.picRelink)
        Me.pnlRelink.Location = New System.Drawing.Point(0, 1)
        Me.pnlRelink.Name = "pnlRelink"
        Me.pnlRelink.Size = New System.Drawing.Size(24, 45)
        Me.pnlRelink.TabIndex = 10
        '
        'picRelink
        '
        Me.picRelink.Location = New System.Drawing.Point(2, 14)
        Me.picRelink.Name = "picRelink"
        Me.picRelink.Size = New System.Drawing.Size(16, 16)
        Me.picRelink.TabIndex = 0
        Me.picRelink.TabStop = False
        '
        'pnlWidth
        '
        Me.pnlWidth.BackColor = System.Drawing.SystemColors.Control
        Me.pnlWidth.Controls.Add(Me.tbxMaximumWidth)
        Me.pnlWidth.Controls.Add(Me.lblDBMaximumWidth)
        Me.pnlWidth.Location = New System.Drawing.Point(232, 1)
        Me.pnlWidth.Name = "pnlWidth"
        Me.pnlWidth.Size = New System.Drawing.Size(96, 45)
        Me.pnlWidth.TabIndex = 11
        '
        'tbxMaximumWidth
        '
        Me.tbxMaximumWidth.Location = New System.Drawing.Point(8, 20)
        Me.tbxMaximumWidth.MaxLength = 15
        Me.tbxMaximumWidth.Name = "tbxMaximumWidth"
        Me.tbxMaximumWidth.Size = New System.Drawing.Size(80, 20)
        Me.tbxMaximumWidth.TabIndex = 10
        Me.tbxMaximumWidth.Text = "Width"
        '
        'lblDBMaximumWidth
        '
        Me.lblDBMaximumWidth.ForeColor = System.Drawing.SystemColors.ControlDarkDark
        Me.lblDBMaximumWidth.Location = New System.Drawing.Point(8, 2)
        Me.lblDBMaximumWidth.Name = "lblDBMaximumWidth"
        Me.lblDBMaximumWidth.Size = New System.Drawing.Size(80, 16)
        Me.lblDBMaximumWidth.TabIndex = 9
        Me.lblDBMaximumWidth.Text = "DB Width"
        '
        'pnlDefaultValue
        '
        Me.pnlDefaultValue.Controls.Add(Me.tbxDefaultValue)
        Me.pnlDefaultValue.Controls.Add(Me.lblDBDefaultValue)
        Me.pnlDefaultValue.Location = New System.Drawing.Point(328, 1)
        Me.pnlDefaultValue.Name = "pnlDefaultValue"
        Me.pnlDefaultValue.Size = New System.Drawing.Size(192, 45)
        Me.pnlDefaultValue.TabIndex = 12
        '
        'tbxDefaultValue
        '
        Me.tbxDefaultValue.Location = New System.Drawing.Point(8, 20)
        Me.tbxDefaultValue.Name = "tbxDefaultValue"
        Me.tbxDefaultValue.Size = New System.Drawing.Size(176, 20)
        Me.tbxDefaultValue.TabIndex = 8
        Me.tbxDefaultValue.Text = "Default Value"
        '
        'lblDBDefaultValue
        '
        Me.lblDBDefaultValue.ForeColor = System.Drawing.SystemColors.ControlDarkDark
        Me.lblDBDefaultValue.Location = New System.Drawing.Point(8, 2)
        Me.lblDBDefaultValue.Name = "lblDBDefaultValue"
        Me.lblDBDefaultValue.Size = New System.Drawing.Size(176, 16)
        Me.lblDBDefaultValue.TabIndex = 7
        Me.lblDBDefaultValue.Text = "DB Default Value"
        '
        'TablePropertiesDisplayRow
        '
        Me.Controls.Add(Me.pnlDefaultValue)
        Me.Controls.Add(Me.pnlWidth)
        Me.Controls.Add(Me.pnlRelink)
        Me.Controls.Add(Me.pnlDisplayName)
        Me.Controls.Add(Me.GroupBox1)
        Me.Name = "TablePropertiesDisplayRow"
        Me.Size = New System.Drawing.Size(600, 48)
        Me.pnlDisplayName.ResumeLayout(False)
        Me.pnlRelink.ResumeLayout(False)
        Me.pnlWidth.ResumeLayout(False)
        Me.pnlDefaultValue.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
End Namespace
