Namespace DesignerUI
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class RolesDialog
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(RolesDialog))
        Me.TableLayoutPanel1 = New System.Windows.Forms.Panel
        Me.OK_Button = New System.Windows.Forms.Button
        Me.Cancel_Button = New System.Windows.Forms.Button
        Me.Help_Button = New System.Windows.Forms.Button
        Me.pnlContent = New System.Windows.Forms.Panel
        Me.pnlFooter = New System.Windows.Forms.Panel
        Me.lblInfoFooter = New System.Windows.Forms.Label
        Me.gbxRoleControls = New System.Windows.Forms.GroupBox
        Me.lblSearchText = New System.Windows.Forms.Label
        Me.tbxPattern = New System.Windows.Forms.TextBox
        Me.tbxQty = New System.Windows.Forms.TextBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.btnOK1 = New System.Windows.Forms.Button
        Me.chkSelectedOnly = New System.Windows.Forms.CheckBox
        Me.lblPermissions = New System.Windows.Forms.Label
        Me.pnlInactive = New System.Windows.Forms.Panel
        Me.lblTagUnsecurable = New System.Windows.Forms.Label
        Me.lblSecurityNotConfigured = New System.Windows.Forms.Label
        Me.usrInfoHeaderInfoTip = New GalvaVik.DesignerUI.InfoTip
        Me.csInfoTipPagesSecurity = New GalvaVik.DesignerUI.InfoTip
        Me.usrInactiveInfoTip = New GalvaVik.DesignerUI.InfoTip
        Me.usrInfoFooterInfoTip = New GalvaVik.DesignerUI.InfoTip
        Me.pnlContent.SuspendLayout()
        Me.pnlFooter.SuspendLayout()
        Me.gbxRoleControls.SuspendLayout()
        Me.pnlInactive.SuspendLayout()
        Me.SuspendLayout()
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(277, 274)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(146, 29)
        Me.TableLayoutPanel1.TabIndex = 0
        '
        'OK_Button
        '
        Me.OK_Button.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.OK_Button.Location = New System.Drawing.Point(367, 484)
        Me.OK_Button.Margin = New System.Windows.Forms.Padding(4)
        Me.OK_Button.Name = "OK_Button"
        Me.OK_Button.Size = New System.Drawing.Size(80, 30)
        Me.OK_Button.TabIndex = 0
        Me.OK_Button.Text = "OK"
        '
        'Cancel_Button
        '
        Me.Cancel_Button.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Cancel_Button.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Cancel_Button.Location = New System.Drawing.Point(460, 484)
        Me.Cancel_Button.Margin = New System.Windows.Forms.Padding(4)
        Me.Cancel_Button.Name = "Cancel_Button"
        Me.Cancel_Button.Size = New System.Drawing.Size(80, 30)
        Me.Cancel_Button.TabIndex = 1
        Me.Cancel_Button.Text = "Cancel"
        '
        'Help_Button
        '
        Me.Help_Button.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Help_Button.Location = New System.Drawing.Point(554, 484)
        Me.Help_Button.Margin = New System.Windows.Forms.Padding(4)
        Me.Help_Button.Name = "Help_Button"
        Me.Help_Button.Size = New System.Drawing.Size(80, 30)
        Me.Help_Button.TabIndex = 0
        Me.Help_Button.Text = "Help"
        '
        'pnlContent
        '
        Me.pnlContent.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pnlContent.Controls.Add(Me.pnlFooter)
        Me.pnlContent.Controls.Add(Me.usrInfoHeaderInfoTip)
        Me.pnlContent.Controls.Add(Me.gbxRoleControls)
        Me.pnlContent.Controls.Add(Me.OK_Button)
        Me.pnlContent.Controls.Add(Me.Cancel_Button)
        Me.pnlContent.Controls.Add(Me.Help_Button)
        Me.pnlContent.Controls.Add(Me.lblPermissions)
        Me.pnlContent.Location = New System.Drawing.Point(0, 0)
        Me.pnlContent.Margin = New System.Windows.Forms.Padding(4)
        Me.pnlContent.Name = "pnlContent"
        Me.pnlContent.Padding = New System.Windows.Forms.Padding(35, 98, 35, 0)
        Me.pnlContent.Size = New System.Drawing.Size(643, 523)
        Me.pnlContent.TabIndex = 1
        '
        'pnlFooter
        '
        Me.pnlFooter.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pnlFooter.BackColor = System.Drawing.SystemColors.Control
        Me.pnlFooter.Controls.Add(Me.usrInfoFooterInfoTip)
        Me.pnlFooter.Controls.Add(Me.lblInfoFooter)
        Me.pnlFooter.Location = New System.Drawing.Point(0, 417)
        Me.pnlFooter.Margin = New System.Windows.Forms.Padding(4)
        Me.pnlFooter.Name = "pnlFooter"
        Me.pnlFooter.Size = New System.Drawing.Size(643, 39)
        Me.pnlFooter.TabIndex = 10
        Me.pnlFooter.Visible = False
        '
        'usrInfoFooterInfoTip
        '
        Me.usrInfoFooterInfoTip.Location = New System.Drawing.Point(288, 10)
        Me.usrInfoFooterInfoTip.Margin = New System.Windows.Forms.Padding(4)
        Me.usrInfoFooterInfoTip.Name = "usrInfoFooterInfoTip"
        Me.usrInfoFooterInfoTip.Size = New System.Drawing.Size(21, 20)
        Me.usrInfoFooterInfoTip.TabIndex = 109
        '
        'lblInfoFooter
        '
        Me.lblInfoFooter.AutoSize = True
        Me.lblInfoFooter.Location = New System.Drawing.Point(21, 10)
        Me.lblInfoFooter.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblInfoFooter.Name = "lblInfoFooter"
        Me.lblInfoFooter.Size = New System.Drawing.Size(70, 16)
        Me.lblInfoFooter.TabIndex = 110
        Me.lblInfoFooter.Text = "Footer text"
        '
        'gbxRoleControls
        '
        Me.gbxRoleControls.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gbxRoleControls.Controls.Add(Me.lblSearchText)
        Me.gbxRoleControls.Controls.Add(Me.tbxPattern)
        Me.gbxRoleControls.Controls.Add(Me.csInfoTipPagesSecurity)
        Me.gbxRoleControls.Controls.Add(Me.tbxQty)
        Me.gbxRoleControls.Controls.Add(Me.Label2)
        Me.gbxRoleControls.Controls.Add(Me.btnOK1)
        Me.gbxRoleControls.Controls.Add(Me.chkSelectedOnly)
        Me.gbxRoleControls.Location = New System.Drawing.Point(11, 28)
        Me.gbxRoleControls.Margin = New System.Windows.Forms.Padding(4)
        Me.gbxRoleControls.Name = "gbxRoleControls"
        Me.gbxRoleControls.Padding = New System.Windows.Forms.Padding(4)
        Me.gbxRoleControls.Size = New System.Drawing.Size(623, 44)
        Me.gbxRoleControls.TabIndex = 2
        Me.gbxRoleControls.TabStop = False
        '
        'lblSearchText
        '
        Me.lblSearchText.Location = New System.Drawing.Point(3, 17)
        Me.lblSearchText.Margin = New System.Windows.Forms.Padding(0)
        Me.lblSearchText.Name = "lblSearchText"
        Me.lblSearchText.Size = New System.Drawing.Size(60, 25)
        Me.lblSearchText.TabIndex = 101
        Me.lblSearchText.Text = "Search:"
        '
        'tbxPattern
        '
        Me.tbxPattern.Location = New System.Drawing.Point(63, 12)
        Me.tbxPattern.Margin = New System.Windows.Forms.Padding(0)
        Me.tbxPattern.Name = "tbxPattern"
        Me.tbxPattern.Size = New System.Drawing.Size(85, 22)
        Me.tbxPattern.TabIndex = 3
        '
        'csInfoTipPagesSecurity
        '
        Me.csInfoTipPagesSecurity.Location = New System.Drawing.Point(576, 12)
        Me.csInfoTipPagesSecurity.Margin = New System.Windows.Forms.Padding(4)
        Me.csInfoTipPagesSecurity.Name = "csInfoTipPagesSecurity"
        Me.csInfoTipPagesSecurity.Size = New System.Drawing.Size(21, 20)
        Me.csInfoTipPagesSecurity.TabIndex = 104
        Me.csInfoTipPagesSecurity.TabStop = False
        '
        'tbxQty
        '
        Me.tbxQty.Location = New System.Drawing.Point(192, 12)
        Me.tbxQty.Margin = New System.Windows.Forms.Padding(4)
        Me.tbxQty.Name = "tbxQty"
        Me.tbxQty.Size = New System.Drawing.Size(49, 22)
        Me.tbxQty.TabIndex = 4
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(156, 17)
        Me.Label2.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(40, 25)
        Me.Label2.TabIndex = 103
        Me.Label2.Text = "Max:"
        '
        'btnOK1
        '
        Me.btnOK1.AutoSize = True
        Me.btnOK1.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.btnOK1.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.btnOK1.FlatAppearance.BorderSize = 0
        Me.btnOK1.Image = CType(resources.GetObject("btnOK1.Image"), System.Drawing.Image)
        Me.btnOK1.Location = New System.Drawing.Point(533, 12)
        Me.btnOK1.Margin = New System.Windows.Forms.Padding(0)
        Me.btnOK1.Name = "btnOK1"
        Me.btnOK1.Padding = New System.Windows.Forms.Padding(0, 0, 4, 4)
        Me.btnOK1.Size = New System.Drawing.Size(26, 26)
        Me.btnOK1.TabIndex = 6
        Me.btnOK1.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Me.btnOK1.Image = CType(resources.GetObject("btnOK.Image"), System.Drawing.Image)
        '
        'chkSelectedOnly
        '
        Me.chkSelectedOnly.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.chkSelectedOnly.Location = New System.Drawing.Point(260, 15)
        Me.chkSelectedOnly.Margin = New System.Windows.Forms.Padding(4)
        Me.chkSelectedOnly.Name = "chkSelectedOnly"
        Me.chkSelectedOnly.Size = New System.Drawing.Size(193, 21)
        Me.chkSelectedOnly.TabIndex = 5
        Me.chkSelectedOnly.Text = "&Show only roles in use"
        '
        'lblPermissions
        '
        Me.lblPermissions.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.lblPermissions.Location = New System.Drawing.Point(9, 9)
        Me.lblPermissions.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblPermissions.Name = "lblPermissions"
        Me.lblPermissions.Size = New System.Drawing.Size(135, 16)
        Me.lblPermissions.TabIndex = 106
        Me.lblPermissions.Text = "Grant access to:"
        '
        'pnlInactive
        '
        Me.pnlInactive.AutoScroll = True
        Me.pnlInactive.AutoScrollMinSize = New System.Drawing.Size(450, 50)
        Me.pnlInactive.Controls.Add(Me.lblTagUnsecurable)
        Me.pnlInactive.Controls.Add(Me.lblSecurityNotConfigured)
        Me.pnlInactive.Controls.Add(Me.usrInactiveInfoTip)
        Me.pnlInactive.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlInactive.Location = New System.Drawing.Point(0, 0)
        Me.pnlInactive.Margin = New System.Windows.Forms.Padding(4)
        Me.pnlInactive.Name = "pnlInactive"
        Me.pnlInactive.Padding = New System.Windows.Forms.Padding(0, 25, 0, 0)
        Me.pnlInactive.Size = New System.Drawing.Size(647, 527)
        Me.pnlInactive.TabIndex = 111
        Me.pnlInactive.Visible = False
        '
        'lblTagUnsecurable
        '
        Me.lblTagUnsecurable.AutoSize = True
        Me.lblTagUnsecurable.Location = New System.Drawing.Point(21, 44)
        Me.lblTagUnsecurable.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblTagUnsecurable.Name = "lblTagUnsecurable"
        Me.lblTagUnsecurable.Size = New System.Drawing.Size(173, 16)
        Me.lblTagUnsecurable.TabIndex = 112
        Me.lblTagUnsecurable.Text = "This tag cannot be secured."
        Me.lblTagUnsecurable.Visible = False
        '
        'lblSecurityNotConfigured
        '
        Me.lblSecurityNotConfigured.AutoSize = True
        Me.lblSecurityNotConfigured.Location = New System.Drawing.Point(21, 44)
        Me.lblSecurityNotConfigured.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblSecurityNotConfigured.Name = "lblSecurityNotConfigured"
        Me.lblSecurityNotConfigured.Size = New System.Drawing.Size(388, 16)
        Me.lblSecurityNotConfigured.TabIndex = 113
        Me.lblSecurityNotConfigured.Text = "Role-based security has not been configured for this application."
        '
        'usrInfoHeaderInfoTip
        '
        Me.usrInfoHeaderInfoTip.Location = New System.Drawing.Point(164, 9)
        Me.usrInfoHeaderInfoTip.Margin = New System.Windows.Forms.Padding(4)
        Me.usrInfoHeaderInfoTip.Name = "usrInfoHeaderInfoTip"
        Me.usrInfoHeaderInfoTip.Size = New System.Drawing.Size(21, 20)
        Me.usrInfoHeaderInfoTip.TabIndex = 100
        '
        'usrInactiveInfoTip
        '
        Me.usrInactiveInfoTip.Location = New System.Drawing.Point(176, 0)
        Me.usrInactiveInfoTip.Margin = New System.Windows.Forms.Padding(4)
        Me.usrInactiveInfoTip.Name = "usrInactiveInfoTip"
        Me.usrInactiveInfoTip.Size = New System.Drawing.Size(21, 20)
        Me.usrInactiveInfoTip.TabIndex = 107
        '
        'RolesDialog
        '
        Me.AcceptButton = Me.OK_Button
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.Cancel_Button
        Me.ClientSize = New System.Drawing.Size(647, 527)
        Me.Controls.Add(Me.pnlContent)
        Me.Controls.Add(Me.pnlInactive)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Margin = New System.Windows.Forms.Padding(4)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(661, 248)
        Me.Name = "RolesDialog"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Roles"
        Me.pnlContent.ResumeLayout(False)
        Me.pnlFooter.ResumeLayout(False)
        Me.pnlFooter.PerformLayout()
        Me.gbxRoleControls.ResumeLayout(False)
        Me.gbxRoleControls.PerformLayout()
        Me.pnlInactive.ResumeLayout(False)
        Me.pnlInactive.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.Panel
    Friend WithEvents OK_Button As System.Windows.Forms.Button
    Friend WithEvents Cancel_Button As System.Windows.Forms.Button
    Friend WithEvents Help_Button As System.Windows.Forms.Button
    Friend WithEvents gbxRoleControls As System.Windows.Forms.GroupBox
    Friend WithEvents lblSearchText As System.Windows.Forms.Label
    Friend WithEvents csInfoTipPagesSecurity As GalvaVik.DesignerUI.InfoTip
    Friend WithEvents tbxPattern As System.Windows.Forms.TextBox
    Friend WithEvents tbxQty As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents btnOK1 As System.Windows.Forms.Button
    Friend WithEvents SecuritySettings1 As GalvaVik.DesignerUI.AbstractSecuritySettings
    Friend WithEvents pnlContent As System.Windows.Forms.Panel
    Friend WithEvents usrInfoHeaderInfoTip As GalvaVik.DesignerUI.InfoTip
    Friend WithEvents usrInactiveInfoTip As GalvaVik.DesignerUI.InfoTip
    Friend WithEvents pnlFooter As System.Windows.Forms.Panel
    Friend WithEvents usrInfoFooterInfoTip As GalvaVik.DesignerUI.InfoTip
    Friend WithEvents chkSelectedOnly As System.Windows.Forms.CheckBox
    Friend WithEvents lblInfoFooter As System.Windows.Forms.Label
    Friend WithEvents pnlInactive As System.Windows.Forms.Panel
    Friend WithEvents lblTagUnsecurable As System.Windows.Forms.Label
    Friend WithEvents lblSecurityNotConfigured As System.Windows.Forms.Label
    Friend WithEvents lblPermissions As System.Windows.Forms.Label

End Class
End Namespace
