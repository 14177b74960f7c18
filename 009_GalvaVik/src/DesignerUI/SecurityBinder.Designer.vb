Namespace DesignerUI
Partial Class SecurityBinder
	Inherits BaseBinderPane

	'UserControl overrides dispose to clean up the component list.
	Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
		If disposing Then
			If Not (components Is Nothing) Then
				components.Dispose()
			End If
		End If
		MyBase.Dispose(disposing)
	End Sub

	'Required by the Windows Form Designer
	Private components As System.ComponentModel.IContainer

	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.  
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> _
	Private Sub InitializeComponent()
		Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(SecurityBinder))
		Me.pnlContent = New System.Windows.Forms.Panel
		Me.usrInfoHeaderInfoTip = New InfoTip
		Me.gbxRoleControls = New System.Windows.Forms.GroupBox
		Me.lblSearchText = New System.Windows.Forms.Label
		Me.tbxPattern = New System.Windows.Forms.TextBox
		Me.tbxQty = New System.Windows.Forms.TextBox
		Me.Label2 = New System.Windows.Forms.Label
		Me.btnOK = New System.Windows.Forms.Button
		Me.chkSelectedOnly = New System.Windows.Forms.CheckBox
		Me.csInfoTipPagesSecurity = New InfoTip
		Me.lblPermissions = New System.Windows.Forms.Label
		Me.usrInactiveInfoTip = New InfoTip
		Me.pnlFooter = New System.Windows.Forms.Panel
		Me.usrInfoFooterInfoTip = New InfoTip
		Me.lblInfoFooter = New System.Windows.Forms.Label
		Me.pnlInactive = New System.Windows.Forms.Panel
		Me.lblTagUnsecurable = New System.Windows.Forms.Label
		Me.lblSecurityNotConfigured = New System.Windows.Forms.Label
		Me.pnlContent.SuspendLayout()
		Me.gbxRoleControls.SuspendLayout()
		Me.pnlFooter.SuspendLayout()
		Me.pnlInactive.SuspendLayout()
		Me.SuspendLayout()
		'
		'pnlContent
		'
		Me.pnlContent.Controls.Add(Me.usrInfoHeaderInfoTip)
		Me.pnlContent.Controls.Add(Me.gbxRoleControls)
		Me.pnlContent.Controls.Add(Me.lblPermissions)
		Me.pnlContent.Dock = System.Windows.Forms.DockStyle.Fill
		Me.pnlContent.Location = New System.Drawing.Point(0, 0)
		Me.pnlContent.Name = "pnlContent"
		Me.pnlContent.Padding = New System.Windows.Forms.Padding(26, 80, 26, 0)
		Me.pnlContent.Size = New System.Drawing.Size(600, 384)
		Me.pnlContent.TabIndex = 1
		'
		'usrInfoHeaderInfoTip
		'
		Me.usrInfoHeaderInfoTip.Location = New System.Drawing.Point(132, 10)
		Me.usrInfoHeaderInfoTip.Name = "usrInfoHeaderInfoTip"
		Me.usrInfoHeaderInfoTip.Size = New System.Drawing.Size(16, 16)
		Me.usrInfoHeaderInfoTip.TabIndex = 100
		'
		'gbxRoleControls
		'
		Me.gbxRoleControls.Controls.Add(Me.lblSearchText)
		Me.gbxRoleControls.Controls.Add(Me.tbxPattern)
		Me.gbxRoleControls.Controls.Add(Me.csInfoTipPagesSecurity)
		Me.gbxRoleControls.Controls.Add(Me.tbxQty)
		Me.gbxRoleControls.Controls.Add(Me.Label2)
		Me.gbxRoleControls.Controls.Add(Me.btnOK)
		Me.gbxRoleControls.Controls.Add(Me.chkSelectedOnly)
		Me.gbxRoleControls.Location = New System.Drawing.Point(19, 36)
		Me.gbxRoleControls.Name = "gbxRoleControls"
		Me.gbxRoleControls.Size = New System.Drawing.Size(454, 38)
		Me.gbxRoleControls.TabIndex = 2
		Me.gbxRoleControls.TabStop = False
		'
		'lblSearchText
		'
		Me.lblSearchText.AutoSize = True
		Me.lblSearchText.Location = New System.Drawing.Point(2, 14)
		Me.lblSearchText.Margin = New System.Windows.Forms.Padding(0)
		Me.lblSearchText.Name = "lblSearchText"
		Me.lblSearchText.Size = New System.Drawing.Size(44, 13)
		Me.lblSearchText.TabIndex = 101
		Me.lblSearchText.Text = "Search:"
		'
		'tbxPattern
		'
		Me.tbxPattern.Location = New System.Drawing.Point(47, 10)
		Me.tbxPattern.Margin = New System.Windows.Forms.Padding(0)
		Me.tbxPattern.Name = "tbxPattern"
		Me.tbxPattern.Size = New System.Drawing.Size(65, 20)
		Me.tbxPattern.TabIndex = 3
		'
		'csInfoTipPagesSecurity
		'
		Me.csInfoTipPagesSecurity.Location = New System.Drawing.Point(432, 10)
		Me.csInfoTipPagesSecurity.Name = "csInfoTipPagesSecurity"
		Me.csInfoTipPagesSecurity.Size = New System.Drawing.Size(16, 16)
		Me.csInfoTipPagesSecurity.TabIndex = 104
		Me.csInfoTipPagesSecurity.TabStop = False
		'
		'tbxQty
		'
		Me.tbxQty.Location = New System.Drawing.Point(147, 10)
		Me.tbxQty.Name = "tbxQty"
		Me.tbxQty.Size = New System.Drawing.Size(38, 20)
		Me.tbxQty.TabIndex = 4
		'
		'Label2
		'
		Me.Label2.AutoSize = True
		Me.Label2.Location = New System.Drawing.Point(117, 14)
		Me.Label2.Name = "Label2"
		Me.Label2.Size = New System.Drawing.Size(30, 13)
		Me.Label2.TabIndex = 103
		Me.Label2.Text = "Max:"
		'
		'btnOK
		'
		Me.btnOK.AutoSize = True
		Me.btnOK.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
		Me.btnOK.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
		Me.btnOK.FlatAppearance.BorderSize = 0
		Me.btnOK.Image = CType(resources.GetObject("btnOK.Image"), System.Drawing.Image)
		Me.btnOK.Location = New System.Drawing.Point(400, 8)
		Me.btnOK.Margin = New System.Windows.Forms.Padding(0)
		Me.btnOK.Name = "btnOK"
		Me.btnOK.Padding = New System.Windows.Forms.Padding(0, 0, 3, 3)
		Me.btnOK.Size = New System.Drawing.Size(25, 25)
		Me.btnOK.TabIndex = 6
		Me.btnOK.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
		'
		'chkSelectedOnly
		'
		Me.chkSelectedOnly.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
		Me.chkSelectedOnly.Location = New System.Drawing.Point(197, 14)
		Me.chkSelectedOnly.Name = "chkSelectedOnly"
		Me.chkSelectedOnly.Size = New System.Drawing.Size(145, 17)
		Me.chkSelectedOnly.TabIndex = 5
		Me.chkSelectedOnly.Text = "&Show only roles in use"
		'
		'lblPermissions
		'
		Me.lblPermissions.AutoSize = True
		Me.lblPermissions.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
		Me.lblPermissions.Location = New System.Drawing.Point(16, 10)
		Me.lblPermissions.Name = "lblPermissions"
		Me.lblPermissions.Size = New System.Drawing.Size(101, 13)
		Me.lblPermissions.TabIndex = 106
		Me.lblPermissions.Text = "Grant access to:"
		'
		'usrInactiveInfoTip
		'
		Me.usrInactiveInfoTip.Location = New System.Drawing.Point(132, 0)
		Me.usrInactiveInfoTip.Name = "usrInactiveInfoTip"
		Me.usrInactiveInfoTip.Size = New System.Drawing.Size(16, 16)
		Me.usrInactiveInfoTip.TabIndex = 107
		'
		'pnlFooter
		'
		Me.pnlFooter.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.pnlFooter.BackColor = System.Drawing.SystemColors.Control
		Me.pnlFooter.Controls.Add(Me.usrInfoFooterInfoTip)
		Me.pnlFooter.Controls.Add(Me.lblInfoFooter)
		Me.pnlFooter.Location = New System.Drawing.Point(0, 352)
		Me.pnlFooter.Name = "pnlFooter"
		Me.pnlFooter.Size = New System.Drawing.Size(600, 32)
		Me.pnlFooter.TabIndex = 10
		Me.pnlFooter.Visible = False
		'
		'usrInfoFooterInfoTip
		'
		Me.usrInfoFooterInfoTip.Location = New System.Drawing.Point(216, 8)
		Me.usrInfoFooterInfoTip.Name = "usrInfoFooterInfoTip"
		Me.usrInfoFooterInfoTip.Size = New System.Drawing.Size(16, 16)
		Me.usrInfoFooterInfoTip.TabIndex = 109
		'
		'lblInfoFooter
		'
		Me.lblInfoFooter.AutoSize = True
		Me.lblInfoFooter.Location = New System.Drawing.Point(16, 8)
		Me.lblInfoFooter.Name = "lblInfoFooter"
		Me.lblInfoFooter.Size = New System.Drawing.Size(57, 13)
		Me.lblInfoFooter.TabIndex = 110
		Me.lblInfoFooter.Text = "Footer text"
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
		Me.pnlInactive.Name = "pnlInactive"
		Me.pnlInactive.Padding = New System.Windows.Forms.Padding(0, 20, 0, 0)
		Me.pnlInactive.Size = New System.Drawing.Size(600, 384)
		Me.pnlInactive.TabIndex = 111
		'
		'lblTagUnsecurable
		'
		Me.lblTagUnsecurable.AutoSize = True
		Me.lblTagUnsecurable.Location = New System.Drawing.Point(16, 16)
		Me.lblTagUnsecurable.Name = "lblTagUnsecurable"
		Me.lblTagUnsecurable.Size = New System.Drawing.Size(140, 13)
		Me.lblTagUnsecurable.TabIndex = 112
		Me.lblTagUnsecurable.Text = "This tag cannot be secured."
		Me.lblTagUnsecurable.Visible = False
		'
		'lblSecurityNotConfigured
		'
		Me.lblSecurityNotConfigured.AutoSize = True
		Me.lblSecurityNotConfigured.Location = New System.Drawing.Point(16, 16)
		Me.lblSecurityNotConfigured.Name = "lblSecurityNotConfigured"
		Me.lblSecurityNotConfigured.Size = New System.Drawing.Size(309, 13)
		Me.lblSecurityNotConfigured.TabIndex = 113
		Me.lblSecurityNotConfigured.Text = "Role-based security has not been configured for this application."
		'
		'SecurityBinder
		'
		Me.Controls.Add(Me.pnlFooter)
		Me.Controls.Add(Me.pnlContent)
		Me.Controls.Add(Me.pnlInactive)
		Me.Name = "SecurityBinder"
		Me.Size = New System.Drawing.Size(600, 384)
		Me.pnlContent.ResumeLayout(False)
		Me.pnlContent.PerformLayout()
		Me.gbxRoleControls.ResumeLayout(False)
		Me.gbxRoleControls.PerformLayout()
		Me.pnlFooter.ResumeLayout(False)
		Me.pnlFooter.PerformLayout()
		Me.pnlInactive.ResumeLayout(False)
		Me.pnlInactive.PerformLayout()
		Me.ResumeLayout(False)

	End Sub

	Friend WithEvents gbxRoleControls As System.Windows.Forms.GroupBox
	Friend WithEvents lblSearchText As System.Windows.Forms.Label
	Friend WithEvents csInfoTipPagesSecurity As InfoTip
	Friend WithEvents tbxPattern As System.Windows.Forms.TextBox
	Friend WithEvents tbxQty As System.Windows.Forms.TextBox
	Friend WithEvents Label2 As System.Windows.Forms.Label
	Friend WithEvents btnOK As System.Windows.Forms.Button
	Friend WithEvents pnlContent As System.Windows.Forms.Panel
	Friend WithEvents usrInfoHeaderInfoTip As InfoTip
	Friend WithEvents usrInactiveInfoTip As InfoTip
	Friend WithEvents pnlFooter As System.Windows.Forms.Panel
	Friend WithEvents usrInfoFooterInfoTip As InfoTip
	Friend WithEvents chkSelectedOnly As System.Windows.Forms.CheckBox
	Friend WithEvents lblInfoFooter As System.Windows.Forms.Label
	Friend WithEvents pnlInactive As System.Windows.Forms.Panel
	Friend WithEvents lblTagUnsecurable As System.Windows.Forms.Label
	Friend WithEvents lblSecurityNotConfigured As System.Windows.Forms.Label
	Friend WithEvents lblPermissions As System.Windows.Forms.Label
End Class
End Namespace
