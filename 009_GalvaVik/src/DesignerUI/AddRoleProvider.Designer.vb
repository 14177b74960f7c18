Namespace DesignerUI
Partial Class AddRoleProvider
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
    Friend WithEvents tbxName As System.Windows.Forms.TextBox
    Friend WithEvents lblConnectionStringName As System.Windows.Forms.Label
    Friend WithEvents cbxApplicationName As System.Windows.Forms.ComboBox
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents cbxConnectionStringName As System.Windows.Forms.ComboBox
    Friend WithEvents lblApplicationName As System.Windows.Forms.Label
    Friend WithEvents roleInfoTipApplicationName As GalvaVik.DesignerUI.InfoTip
    Friend WithEvents roleInfoTipConnectionStringName As GalvaVik.DesignerUI.InfoTip
    Friend WithEvents lblRoleProvider As System.Windows.Forms.Label
    Friend WithEvents tbxRoleProvider As System.Windows.Forms.TextBox

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(AddRoleProvider))
        Me.lblAddName = New System.Windows.Forms.Label
        Me.tbxName = New System.Windows.Forms.TextBox
        Me.lblConnectionStringName = New System.Windows.Forms.Label
        Me.cbxApplicationName = New System.Windows.Forms.ComboBox
        Me.btnCancel = New System.Windows.Forms.Button
        Me.btnOK = New System.Windows.Forms.Button
        Me.cbxConnectionStringName = New System.Windows.Forms.ComboBox
        Me.lblApplicationName = New System.Windows.Forms.Label
        Me.lblRoleProvider = New System.Windows.Forms.Label
        Me.tbxRoleProvider = New System.Windows.Forms.TextBox
        Me.roleInfoTipConnectionStringName = New GalvaVik.DesignerUI.InfoTip
        Me.roleInfoTipApplicationName = New GalvaVik.DesignerUI.InfoTip
        Me.SuspendLayout()
        '
        'lblAddName
        '
        Me.lblAddName.AutoSize = True
        Me.lblAddName.Location = New System.Drawing.Point(27, 9)
        Me.lblAddName.Name = "lblAddName"
        Me.lblAddName.Size = New System.Drawing.Size(102, 13)
        Me.lblAddName.TabIndex = 2
        Me.lblAddName.Text = "&Role provider name:"
        '
        'tbxName
        '
        Me.tbxName.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tbxName.Location = New System.Drawing.Point(136, 6)
        Me.tbxName.Name = "tbxName"
        Me.tbxName.Size = New System.Drawing.Size(351, 20)
        Me.tbxName.TabIndex = 3
        '
        'lblConnectionStringName
        '
        Me.lblConnectionStringName.AutoSize = True
        Me.lblConnectionStringName.Location = New System.Drawing.Point(8, 35)
        Me.lblConnectionStringName.Name = "lblConnectionStringName"
        Me.lblConnectionStringName.Size = New System.Drawing.Size(121, 13)
        Me.lblConnectionStringName.TabIndex = 4
        Me.lblConnectionStringName.Text = "&Connection string name:"
        '
        'cbxApplicationName
        '
        Me.cbxApplicationName.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cbxApplicationName.FormattingEnabled = True
        Me.cbxApplicationName.Location = New System.Drawing.Point(136, 59)
        Me.cbxApplicationName.Name = "cbxApplicationName"
        Me.cbxApplicationName.Size = New System.Drawing.Size(351, 21)
        Me.cbxApplicationName.TabIndex = 5
        '
        'btnCancel
        '
        Me.btnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Location = New System.Drawing.Point(434, 183)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(75, 23)
        Me.btnCancel.TabIndex = 8
        Me.btnCancel.Text = "Cancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'btnOK
        '
        Me.btnOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnOK.Location = New System.Drawing.Point(353, 183)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(75, 23)
        Me.btnOK.TabIndex = 7
        Me.btnOK.Text = "OK"
        Me.btnOK.UseVisualStyleBackColor = True
        '
        'cbxConnectionStringName
        '
        Me.cbxConnectionStringName.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cbxConnectionStringName.FormattingEnabled = True
        Me.cbxConnectionStringName.Location = New System.Drawing.Point(136, 32)
        Me.cbxConnectionStringName.Name = "cbxConnectionStringName"
        Me.cbxConnectionStringName.Size = New System.Drawing.Size(351, 21)
        Me.cbxConnectionStringName.TabIndex = 4
        '
        'lblApplicationName
        '
        Me.lblApplicationName.AutoSize = True
        Me.lblApplicationName.Location = New System.Drawing.Point(38, 62)
        Me.lblApplicationName.Name = "lblApplicationName"
        Me.lblApplicationName.Size = New System.Drawing.Size(91, 13)
        Me.lblApplicationName.TabIndex = 23
        Me.lblApplicationName.Text = "&Application name:"
        '
        'lblRoleProvider
        '
        Me.lblRoleProvider.AutoSize = True
        Me.lblRoleProvider.Location = New System.Drawing.Point(7, 95)
        Me.lblRoleProvider.Name = "lblRoleProvider"
        Me.lblRoleProvider.Size = New System.Drawing.Size(122, 13)
        Me.lblRoleProvider.TabIndex = 64
        Me.lblRoleProvider.Text = "Configured role &provider:"
        '
        'tbxRoleProvider
        '
        Me.tbxRoleProvider.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tbxRoleProvider.Location = New System.Drawing.Point(136, 92)
        Me.tbxRoleProvider.Multiline = True
        Me.tbxRoleProvider.Name = "tbxRoleProvider"
        Me.tbxRoleProvider.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.tbxRoleProvider.Size = New System.Drawing.Size(373, 72)
        Me.tbxRoleProvider.TabIndex = 6
        '
        'roleInfoTipConnectionStringName
        '
        Me.roleInfoTipConnectionStringName.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.roleInfoTipConnectionStringName.AutomaticDelay = 500
        Me.roleInfoTipConnectionStringName.AutoPopDelay = 5000
        Me.roleInfoTipConnectionStringName.InfoText = "Choose a connection string to the AzMan policy store."
        Me.roleInfoTipConnectionStringName.InitialDelay = 500
        Me.roleInfoTipConnectionStringName.Location = New System.Drawing.Point(493, 32)
        Me.roleInfoTipConnectionStringName.Name = "roleInfoTipConnectionStringName"
        Me.roleInfoTipConnectionStringName.Size = New System.Drawing.Size(16, 16)
        Me.roleInfoTipConnectionStringName.TabIndex = 63
        Me.roleInfoTipConnectionStringName.TabStop = False
        '
        'roleInfoTipApplicationName
        '
        Me.roleInfoTipApplicationName.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.roleInfoTipApplicationName.AutomaticDelay = 500
        Me.roleInfoTipApplicationName.AutoPopDelay = 5000
        Me.roleInfoTipApplicationName.InfoText = "The name of your AzMan policy store."
        Me.roleInfoTipApplicationName.InitialDelay = 500
        Me.roleInfoTipApplicationName.Location = New System.Drawing.Point(493, 59)
        Me.roleInfoTipApplicationName.Name = "roleInfoTipApplicationName"
        Me.roleInfoTipApplicationName.Size = New System.Drawing.Size(16, 16)
        Me.roleInfoTipApplicationName.TabIndex = 62
        Me.roleInfoTipApplicationName.TabStop = False
        '
        'AddRoleProvider
        '
        Me.AcceptButton = Me.btnOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(528, 230)
        Me.Controls.Add(Me.tbxRoleProvider)
        Me.Controls.Add(Me.lblRoleProvider)
        Me.Controls.Add(Me.roleInfoTipConnectionStringName)
        Me.Controls.Add(Me.roleInfoTipApplicationName)
        Me.Controls.Add(Me.lblApplicationName)
        Me.Controls.Add(Me.cbxConnectionStringName)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.cbxApplicationName)
        Me.Controls.Add(Me.lblConnectionStringName)
        Me.Controls.Add(Me.tbxName)
        Me.Controls.Add(Me.lblAddName)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(364, 213)
        Me.Name = "AddRoleProvider"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Role Provider"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lblAddName As System.Windows.Forms.Label
End Class
End Namespace
