Namespace DesignerUI
Partial Class ConfigureRoleProvider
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
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents roleInfoTipDomain As InfoTip
    Friend WithEvents roleInfoTipMaxCachedResults As InfoTip
    Friend WithEvents tbxMaxCachedResults As System.Windows.Forms.TextBox
    Friend WithEvents lblMaxCachedResults As System.Windows.Forms.Label
    Friend WithEvents roleInfoTipCookiePath As InfoTip
    Friend WithEvents roleInfoTipRequireSSL As InfoTip
    Friend WithEvents roleInfoTipCookieSlidingExpiration As InfoTip
    Friend WithEvents cbxCookieRequireSSL As System.Windows.Forms.ComboBox
    Friend WithEvents roleInfoTipCookieProtection As InfoTip
    Friend WithEvents lblCookieRequireSSL As System.Windows.Forms.Label
    Friend WithEvents roleInfoTipCreatePersistentCookie As InfoTip
    Friend WithEvents cbxCookieSlidingExpiration As System.Windows.Forms.ComboBox
    Friend WithEvents lblCookieTimeout As System.Windows.Forms.Label
    Friend WithEvents lblCookieSlidingExpiration As System.Windows.Forms.Label
    Friend WithEvents cbxCreatePersistentCookie As System.Windows.Forms.ComboBox
    Friend WithEvents tbxCookieTimeout As System.Windows.Forms.TextBox
    Friend WithEvents lblCreatePersistentCookie As System.Windows.Forms.Label
    Friend WithEvents roleInfoTipCookieTimeout As InfoTip
    Friend WithEvents lblCacheRolesInCookie As System.Windows.Forms.Label
    Friend WithEvents cbxCacheRolesInCookie As System.Windows.Forms.ComboBox
    Friend WithEvents roleInfoTipCacheRolesInCookie As InfoTip
    Friend WithEvents tbxDomain As System.Windows.Forms.TextBox
    Friend WithEvents lblCookieName As System.Windows.Forms.Label
    Friend WithEvents lblDomain As System.Windows.Forms.Label
    Friend WithEvents tbxCookieName As System.Windows.Forms.TextBox
    Friend WithEvents roleInfoTipCookieName As InfoTip
    Friend WithEvents lblCookiePath As System.Windows.Forms.Label
    Friend WithEvents tbxCookiePath As System.Windows.Forms.TextBox
    Friend WithEvents cbxCookieProtection As System.Windows.Forms.ComboBox
    Friend WithEvents lblCookieProtection As System.Windows.Forms.Label
    Private components As System.ComponentModel.IContainer
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ConfigureRoleProvider))
        Me.btnCancel = New System.Windows.Forms.Button
        Me.btnOK = New System.Windows.Forms.Button
        Me.lblCacheRolesInCookie = New System.Windows.Forms.Label
        Me.cbxCacheRolesInCookie = New System.Windows.Forms.ComboBox
        Me.roleInfoTipCacheRolesInCookie = New InfoTip
        Me.roleInfoTipDomain = New InfoTip
        Me.roleInfoTipMaxCachedResults = New InfoTip
        Me.tbxDomain = New System.Windows.Forms.TextBox
        Me.lblCookieName = New System.Windows.Forms.Label
        Me.lblDomain = New System.Windows.Forms.Label
        Me.tbxCookieName = New System.Windows.Forms.TextBox
        Me.tbxMaxCachedResults = New System.Windows.Forms.TextBox
        Me.roleInfoTipCookieName = New InfoTip
        Me.lblMaxCachedResults = New System.Windows.Forms.Label
        Me.lblCookiePath = New System.Windows.Forms.Label
        Me.tbxCookiePath = New System.Windows.Forms.TextBox
        Me.roleInfoTipCookiePath = New InfoTip
        Me.roleInfoTipRequireSSL = New InfoTip
        Me.roleInfoTipCookieSlidingExpiration = New InfoTip
        Me.cbxCookieRequireSSL = New System.Windows.Forms.ComboBox
        Me.roleInfoTipCookieProtection = New InfoTip
        Me.lblCookieRequireSSL = New System.Windows.Forms.Label
        Me.roleInfoTipCreatePersistentCookie = New InfoTip
        Me.cbxCookieSlidingExpiration = New System.Windows.Forms.ComboBox
        Me.lblCookieTimeout = New System.Windows.Forms.Label
        Me.cbxCookieProtection = New System.Windows.Forms.ComboBox
        Me.lblCookieSlidingExpiration = New System.Windows.Forms.Label
        Me.lblCookieProtection = New System.Windows.Forms.Label
        Me.cbxCreatePersistentCookie = New System.Windows.Forms.ComboBox
        Me.tbxCookieTimeout = New System.Windows.Forms.TextBox
        Me.lblCreatePersistentCookie = New System.Windows.Forms.Label
        Me.roleInfoTipCookieTimeout = New InfoTip
        Me.SuspendLayout()
        '
        'btnCancel
        '
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Location = New System.Drawing.Point(428, 155)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(75, 23)
        Me.btnCancel.TabIndex = 12
        Me.btnCancel.Text = "Cancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'btnOK
        '
        Me.btnOK.Location = New System.Drawing.Point(347, 155)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(75, 23)
        Me.btnOK.TabIndex = 11
        Me.btnOK.Text = "OK"
        Me.btnOK.UseVisualStyleBackColor = True
        '
        'lblCacheRolesInCookie
        '
        Me.lblCacheRolesInCookie.AutoSize = True
        Me.lblCacheRolesInCookie.Location = New System.Drawing.Point(12, 9)
        Me.lblCacheRolesInCookie.Name = "lblCacheRolesInCookie"
        Me.lblCacheRolesInCookie.Size = New System.Drawing.Size(109, 13)
        Me.lblCacheRolesInCookie.TabIndex = 31
        Me.lblCacheRolesInCookie.Text = "&cacheRolesInCookie:"
        '
        'cbxCacheRolesInCookie
        '
        Me.cbxCacheRolesInCookie.FormattingEnabled = True
        Me.cbxCacheRolesInCookie.Location = New System.Drawing.Point(127, 6)
        Me.cbxCacheRolesInCookie.Name = "cbxCacheRolesInCookie"
        Me.cbxCacheRolesInCookie.Size = New System.Drawing.Size(65, 21)
        Me.cbxCacheRolesInCookie.TabIndex = 1
        '
        'roleInfoTipCacheRolesInCookie
        '
        Me.roleInfoTipCacheRolesInCookie.AutomaticDelay = 500
        Me.roleInfoTipCacheRolesInCookie.AutoPopDelay = 5000
        Me.roleInfoTipCacheRolesInCookie.InfoText = resources.GetString("roleInfoTipCacheRolesInCookie.InfoText")
        Me.roleInfoTipCacheRolesInCookie.InitialDelay = 500
        Me.roleInfoTipCacheRolesInCookie.Location = New System.Drawing.Point(250, 6)
        Me.roleInfoTipCacheRolesInCookie.Name = "roleInfoTipCacheRolesInCookie"
        Me.roleInfoTipCacheRolesInCookie.Size = New System.Drawing.Size(16, 16)
        Me.roleInfoTipCacheRolesInCookie.TabIndex = 7
        Me.roleInfoTipCacheRolesInCookie.TabStop = False
        '
        'roleInfoTipDomain
        '
        Me.roleInfoTipDomain.AutomaticDelay = 500
        Me.roleInfoTipDomain.AutoPopDelay = 5000
        Me.roleInfoTipDomain.InfoText = "Specifies the Domain value of the cookie.  The default is the HttpCookie property" & _
            " default, which is an empty string."
        Me.roleInfoTipDomain.InitialDelay = 500
        Me.roleInfoTipDomain.Location = New System.Drawing.Point(250, 112)
        Me.roleInfoTipDomain.Name = "roleInfoTipDomain"
        Me.roleInfoTipDomain.Size = New System.Drawing.Size(16, 16)
        Me.roleInfoTipDomain.TabIndex = 59
        Me.roleInfoTipDomain.TabStop = False
        '
        'roleInfoTipMaxCachedResults
        '
        Me.roleInfoTipMaxCachedResults.AutomaticDelay = 500
        Me.roleInfoTipMaxCachedResults.AutoPopDelay = 5000
        Me.roleInfoTipMaxCachedResults.InfoText = "Specifies the maximum number of role names that are cached in the roles cookie. "
        Me.roleInfoTipMaxCachedResults.InitialDelay = 500
        Me.roleInfoTipMaxCachedResults.Location = New System.Drawing.Point(487, 85)
        Me.roleInfoTipMaxCachedResults.Name = "roleInfoTipMaxCachedResults"
        Me.roleInfoTipMaxCachedResults.Size = New System.Drawing.Size(16, 16)
        Me.roleInfoTipMaxCachedResults.TabIndex = 65
        Me.roleInfoTipMaxCachedResults.TabStop = False
        '
        'tbxDomain
        '
        Me.tbxDomain.Location = New System.Drawing.Point(127, 112)
        Me.tbxDomain.Name = "tbxDomain"
        Me.tbxDomain.Size = New System.Drawing.Size(117, 20)
        Me.tbxDomain.TabIndex = 5
        '
        'lblCookieName
        '
        Me.lblCookieName.AutoSize = True
        Me.lblCookieName.Location = New System.Drawing.Point(51, 36)
        Me.lblCookieName.Name = "lblCookieName"
        Me.lblCookieName.Size = New System.Drawing.Size(70, 13)
        Me.lblCookieName.TabIndex = 33
        Me.lblCookieName.Text = "cookie&Name:"
        '
        'lblDomain
        '
        Me.lblDomain.AutoSize = True
        Me.lblDomain.Location = New System.Drawing.Point(77, 115)
        Me.lblDomain.Name = "lblDomain"
        Me.lblDomain.Size = New System.Drawing.Size(44, 13)
        Me.lblDomain.TabIndex = 57
        Me.lblDomain.Text = "&domain:"
        '
        'tbxCookieName
        '
        Me.tbxCookieName.Location = New System.Drawing.Point(127, 33)
        Me.tbxCookieName.Name = "tbxCookieName"
        Me.tbxCookieName.Size = New System.Drawing.Size(117, 20)
        Me.tbxCookieName.TabIndex = 2
        '
        'tbxMaxCachedResults
        '
        Me.tbxMaxCachedResults.Location = New System.Drawing.Point(416, 85)
        Me.tbxMaxCachedResults.Name = "tbxMaxCachedResults"
        Me.tbxMaxCachedResults.Size = New System.Drawing.Size(65, 20)
        Me.tbxMaxCachedResults.TabIndex = 9
        '
        'roleInfoTipCookieName
        '
        Me.roleInfoTipCookieName.AutomaticDelay = 500
        Me.roleInfoTipCookieName.AutoPopDelay = 5000
        Me.roleInfoTipCookieName.InfoText = "Specifies the name of the cookie in which role names are stored on the user's loc" & _
            "al machine."
        Me.roleInfoTipCookieName.InitialDelay = 500
        Me.roleInfoTipCookieName.Location = New System.Drawing.Point(250, 33)
        Me.roleInfoTipCookieName.Name = "roleInfoTipCookieName"
        Me.roleInfoTipCookieName.Size = New System.Drawing.Size(16, 16)
        Me.roleInfoTipCookieName.TabIndex = 35
        Me.roleInfoTipCookieName.TabStop = False
        '
        'lblMaxCachedResults
        '
        Me.lblMaxCachedResults.AutoSize = True
        Me.lblMaxCachedResults.Location = New System.Drawing.Point(309, 88)
        Me.lblMaxCachedResults.Name = "lblMaxCachedResults"
        Me.lblMaxCachedResults.Size = New System.Drawing.Size(101, 13)
        Me.lblMaxCachedResults.TabIndex = 63
        Me.lblMaxCachedResults.Text = "&maxCachedResults:"
        '
        'lblCookiePath
        '
        Me.lblCookiePath.AutoSize = True
        Me.lblCookiePath.Location = New System.Drawing.Point(57, 62)
        Me.lblCookiePath.Name = "lblCookiePath"
        Me.lblCookiePath.Size = New System.Drawing.Size(64, 13)
        Me.lblCookiePath.TabIndex = 36
        Me.lblCookiePath.Text = "cookie&Path:"
        '
        'tbxCookiePath
        '
        Me.tbxCookiePath.Location = New System.Drawing.Point(127, 59)
        Me.tbxCookiePath.Name = "tbxCookiePath"
        Me.tbxCookiePath.Size = New System.Drawing.Size(118, 20)
        Me.tbxCookiePath.TabIndex = 3
        '
        'roleInfoTipCookiePath
        '
        Me.roleInfoTipCookiePath.AutomaticDelay = 500
        Me.roleInfoTipCookiePath.AutoPopDelay = 5000
        Me.roleInfoTipCookiePath.InfoText = resources.GetString("roleInfoTipCookiePath.InfoText")
        Me.roleInfoTipCookiePath.InitialDelay = 500
        Me.roleInfoTipCookiePath.Location = New System.Drawing.Point(250, 59)
        Me.roleInfoTipCookiePath.Name = "roleInfoTipCookiePath"
        Me.roleInfoTipCookiePath.Size = New System.Drawing.Size(16, 16)
        Me.roleInfoTipCookiePath.TabIndex = 39
        Me.roleInfoTipCookiePath.TabStop = False
        '
        'roleInfoTipRequireSSL
        '
        Me.roleInfoTipRequireSSL.AutomaticDelay = 500
        Me.roleInfoTipRequireSSL.AutoPopDelay = 5000
        Me.roleInfoTipRequireSSL.InfoText = "Specifies whether the role names cookie requires SSL when communicating with the " & _
            "application server."
        Me.roleInfoTipRequireSSL.InitialDelay = 500
        Me.roleInfoTipRequireSSL.Location = New System.Drawing.Point(487, 112)
        Me.roleInfoTipRequireSSL.Name = "roleInfoTipRequireSSL"
        Me.roleInfoTipRequireSSL.Size = New System.Drawing.Size(16, 16)
        Me.roleInfoTipRequireSSL.TabIndex = 45
        Me.roleInfoTipRequireSSL.TabStop = False
        '
        'roleInfoTipCookieSlidingExpiration
        '
        Me.roleInfoTipCookieSlidingExpiration.AutomaticDelay = 500
        Me.roleInfoTipCookieSlidingExpiration.AutoPopDelay = 5000
        Me.roleInfoTipCookieSlidingExpiration.InfoText = resources.GetString("roleInfoTipCookieSlidingExpiration.InfoText")
        Me.roleInfoTipCookieSlidingExpiration.InitialDelay = 500
        Me.roleInfoTipCookieSlidingExpiration.Location = New System.Drawing.Point(487, 59)
        Me.roleInfoTipCookieSlidingExpiration.Name = "roleInfoTipCookieSlidingExpiration"
        Me.roleInfoTipCookieSlidingExpiration.Size = New System.Drawing.Size(16, 16)
        Me.roleInfoTipCookieSlidingExpiration.TabIndex = 48
        Me.roleInfoTipCookieSlidingExpiration.TabStop = False
        '
        'cbxCookieRequireSSL
        '
        Me.cbxCookieRequireSSL.FormattingEnabled = True
        Me.cbxCookieRequireSSL.Location = New System.Drawing.Point(416, 112)
        Me.cbxCookieRequireSSL.Name = "cbxCookieRequireSSL"
        Me.cbxCookieRequireSSL.Size = New System.Drawing.Size(65, 21)
        Me.cbxCookieRequireSSL.TabIndex = 10
        '
        'roleInfoTipCookieProtection
        '
        Me.roleInfoTipCookieProtection.AutomaticDelay = 500
        Me.roleInfoTipCookieProtection.AutoPopDelay = 5000
        Me.roleInfoTipCookieProtection.InfoText = resources.GetString("roleInfoTipCookieProtection.InfoText")
        Me.roleInfoTipCookieProtection.InitialDelay = 500
        Me.roleInfoTipCookieProtection.Location = New System.Drawing.Point(250, 85)
        Me.roleInfoTipCookieProtection.Name = "roleInfoTipCookieProtection"
        Me.roleInfoTipCookieProtection.Size = New System.Drawing.Size(16, 16)
        Me.roleInfoTipCookieProtection.TabIndex = 42
        Me.roleInfoTipCookieProtection.TabStop = False
        '
        'lblCookieRequireSSL
        '
        Me.lblCookieRequireSSL.AutoSize = True
        Me.lblCookieRequireSSL.Location = New System.Drawing.Point(311, 115)
        Me.lblCookieRequireSSL.Name = "lblCookieRequireSSL"
        Me.lblCookieRequireSSL.Size = New System.Drawing.Size(99, 13)
        Me.lblCookieRequireSSL.TabIndex = 43
        Me.lblCookieRequireSSL.Text = "cookieRequire&SSL:"
        '
        'roleInfoTipCreatePersistentCookie
        '
        Me.roleInfoTipCreatePersistentCookie.AutomaticDelay = 500
        Me.roleInfoTipCreatePersistentCookie.AutoPopDelay = 5000
        Me.roleInfoTipCreatePersistentCookie.InfoText = resources.GetString("roleInfoTipCreatePersistentCookie.InfoText")
        Me.roleInfoTipCreatePersistentCookie.InitialDelay = 500
        Me.roleInfoTipCreatePersistentCookie.Location = New System.Drawing.Point(487, 33)
        Me.roleInfoTipCreatePersistentCookie.Name = "roleInfoTipCreatePersistentCookie"
        Me.roleInfoTipCreatePersistentCookie.Size = New System.Drawing.Size(16, 16)
        Me.roleInfoTipCreatePersistentCookie.TabIndex = 53
        Me.roleInfoTipCreatePersistentCookie.TabStop = False
        '
        'cbxCookieSlidingExpiration
        '
        Me.cbxCookieSlidingExpiration.FormattingEnabled = True
        Me.cbxCookieSlidingExpiration.Location = New System.Drawing.Point(416, 59)
        Me.cbxCookieSlidingExpiration.Name = "cbxCookieSlidingExpiration"
        Me.cbxCookieSlidingExpiration.Size = New System.Drawing.Size(65, 21)
        Me.cbxCookieSlidingExpiration.TabIndex = 8
        '
        'lblCookieTimeout
        '
        Me.lblCookieTimeout.AutoSize = True
        Me.lblCookieTimeout.Location = New System.Drawing.Point(330, 9)
        Me.lblCookieTimeout.Name = "lblCookieTimeout"
        Me.lblCookieTimeout.Size = New System.Drawing.Size(80, 13)
        Me.lblCookieTimeout.TabIndex = 49
        Me.lblCookieTimeout.Text = "cookie&Timeout:"
        '
        'cbxCookieProtection
        '
        Me.cbxCookieProtection.FormattingEnabled = True
        Me.cbxCookieProtection.Location = New System.Drawing.Point(127, 85)
        Me.cbxCookieProtection.Name = "cbxCookieProtection"
        Me.cbxCookieProtection.Size = New System.Drawing.Size(118, 21)
        Me.cbxCookieProtection.TabIndex = 4
        '
        'lblCookieSlidingExpiration
        '
        Me.lblCookieSlidingExpiration.AutoSize = True
        Me.lblCookieSlidingExpiration.Location = New System.Drawing.Point(291, 62)
        Me.lblCookieSlidingExpiration.Name = "lblCookieSlidingExpiration"
        Me.lblCookieSlidingExpiration.Size = New System.Drawing.Size(119, 13)
        Me.lblCookieSlidingExpiration.TabIndex = 46
        Me.lblCookieSlidingExpiration.Text = "cookieSliding&Expiration:"
        '
        'lblCookieProtection
        '
        Me.lblCookieProtection.AutoSize = True
        Me.lblCookieProtection.Location = New System.Drawing.Point(31, 88)
        Me.lblCookieProtection.Name = "lblCookieProtection"
        Me.lblCookieProtection.Size = New System.Drawing.Size(90, 13)
        Me.lblCookieProtection.TabIndex = 40
        Me.lblCookieProtection.Text = "cookieP&rotection:"
        '
        'cbxCreatePersistentCookie
        '
        Me.cbxCreatePersistentCookie.FormattingEnabled = True
        Me.cbxCreatePersistentCookie.Location = New System.Drawing.Point(416, 33)
        Me.cbxCreatePersistentCookie.Name = "cbxCreatePersistentCookie"
        Me.cbxCreatePersistentCookie.Size = New System.Drawing.Size(65, 21)
        Me.cbxCreatePersistentCookie.TabIndex = 7
        '
        'tbxCookieTimeout
        '
        Me.tbxCookieTimeout.Location = New System.Drawing.Point(416, 6)
        Me.tbxCookieTimeout.Name = "tbxCookieTimeout"
        Me.tbxCookieTimeout.Size = New System.Drawing.Size(65, 20)
        Me.tbxCookieTimeout.TabIndex = 6
        '
        'lblCreatePersistentCookie
        '
        Me.lblCreatePersistentCookie.AutoSize = True
        Me.lblCreatePersistentCookie.Location = New System.Drawing.Point(291, 36)
        Me.lblCreatePersistentCookie.Name = "lblCreatePersistentCookie"
        Me.lblCreatePersistentCookie.Size = New System.Drawing.Size(119, 13)
        Me.lblCreatePersistentCookie.TabIndex = 51
        Me.lblCreatePersistentCookie.Text = "createPers&istentCookie:"
        '
        'roleInfoTipCookieTimeout
        '
        Me.roleInfoTipCookieTimeout.AutomaticDelay = 500
        Me.roleInfoTipCookieTimeout.AutoPopDelay = 5000
        Me.roleInfoTipCookieTimeout.InfoText = "The number of minutes before the role names cookie expires."
        Me.roleInfoTipCookieTimeout.InitialDelay = 500
        Me.roleInfoTipCookieTimeout.Location = New System.Drawing.Point(487, 6)
        Me.roleInfoTipCookieTimeout.Name = "roleInfoTipCookieTimeout"
        Me.roleInfoTipCookieTimeout.Size = New System.Drawing.Size(16, 16)
        Me.roleInfoTipCookieTimeout.TabIndex = 4
        Me.roleInfoTipCookieTimeout.TabStop = False
        '
        'ConfigureRoleProvider
        '
        Me.AcceptButton = Me.btnOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(530, 185)
        Me.Controls.Add(Me.roleInfoTipRequireSSL)
        Me.Controls.Add(Me.roleInfoTipMaxCachedResults)
        Me.Controls.Add(Me.roleInfoTipDomain)
        Me.Controls.Add(Me.tbxMaxCachedResults)
        Me.Controls.Add(Me.roleInfoTipCookieSlidingExpiration)
        Me.Controls.Add(Me.roleInfoTipCacheRolesInCookie)
        Me.Controls.Add(Me.roleInfoTipCreatePersistentCookie)
        Me.Controls.Add(Me.cbxCookieRequireSSL)
        Me.Controls.Add(Me.roleInfoTipCookieTimeout)
        Me.Controls.Add(Me.lblMaxCachedResults)
        Me.Controls.Add(Me.cbxCacheRolesInCookie)
        Me.Controls.Add(Me.lblCacheRolesInCookie)
        Me.Controls.Add(Me.lblCookieRequireSSL)
        Me.Controls.Add(Me.cbxCookieSlidingExpiration)
        Me.Controls.Add(Me.roleInfoTipCookieName)
        Me.Controls.Add(Me.cbxCreatePersistentCookie)
        Me.Controls.Add(Me.roleInfoTipCookiePath)
        Me.Controls.Add(Me.lblDomain)
        Me.Controls.Add(Me.roleInfoTipCookieProtection)
        Me.Controls.Add(Me.lblCookieSlidingExpiration)
        Me.Controls.Add(Me.lblCookieTimeout)
        Me.Controls.Add(Me.tbxDomain)
        Me.Controls.Add(Me.lblCreatePersistentCookie)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.lblCookieName)
        Me.Controls.Add(Me.tbxCookieTimeout)
        Me.Controls.Add(Me.tbxCookieName)
        Me.Controls.Add(Me.lblCookiePath)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.tbxCookiePath)
        Me.Controls.Add(Me.cbxCookieProtection)
        Me.Controls.Add(Me.lblCookieProtection)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "ConfigureRoleProvider"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Role manager performance tuning attributes (optional)"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
End Namespace
