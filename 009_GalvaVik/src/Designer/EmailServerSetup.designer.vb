Namespace Designer
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class EmailServerSetup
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
        Me.OK_Button = New System.Windows.Forms.Button
        Me.txtHost = New System.Windows.Forms.TextBox
        Me.lblHost = New System.Windows.Forms.Label
        Me.lblPortNumber = New System.Windows.Forms.Label
        Me.txtPortNumber = New System.Windows.Forms.TextBox
        Me.chbxSSL = New System.Windows.Forms.CheckBox
        Me.lblUserName = New System.Windows.Forms.Label
        Me.txtUserName = New System.Windows.Forms.TextBox
        Me.lblPassword = New System.Windows.Forms.Label
        Me.txtPassword = New System.Windows.Forms.TextBox
        Me.btnTest = New System.Windows.Forms.Button
        Me.lblEmailAddress = New System.Windows.Forms.Label
        Me.txtEmailAddress = New System.Windows.Forms.TextBox
        Me.dlgFolderBrowser = New System.Windows.Forms.FolderBrowserDialog
        Me.rbtnDefaultCredentials = New System.Windows.Forms.RadioButton
        Me.rbtnBasicAuthentication = New System.Windows.Forms.RadioButton
        Me.grpbxServerInformation = New System.Windows.Forms.GroupBox
        Me.grpbxLoginInformation = New System.Windows.Forms.GroupBox
        Me.Cancel_Button = New System.Windows.Forms.Button
        Me.btnHelp = New System.Windows.Forms.Button
        Me.grpbxServerInformation.SuspendLayout()
        Me.grpbxLoginInformation.SuspendLayout()
        Me.SuspendLayout()
        '
        'OK_Button
        '
        Me.OK_Button.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.OK_Button.Location = New System.Drawing.Point(164, 335)
        Me.OK_Button.Name = "OK_Button"
        Me.OK_Button.Size = New System.Drawing.Size(67, 23)
        Me.OK_Button.TabIndex = 3
        Me.OK_Button.Text = "OK"
        '
        'txtHost
        '
        Me.txtHost.Location = New System.Drawing.Point(183, 23)
        Me.txtHost.Name = "txtHost"
        Me.txtHost.Size = New System.Drawing.Size(168, 20)
        Me.txtHost.TabIndex = 2
        '
        'lblHost
        '
        Me.lblHost.AutoSize = True
        Me.lblHost.Location = New System.Drawing.Point(27, 23)
        Me.lblHost.Name = "lblHost"
        Me.lblHost.Size = New System.Drawing.Size(145, 13)
        Me.lblHost.TabIndex = 1
        Me.lblHost.Text = "&Outgoing mail server (SMTP):"
        '
        'lblPortNumber
        '
        Me.lblPortNumber.AutoSize = True
        Me.lblPortNumber.Location = New System.Drawing.Point(27, 54)
        Me.lblPortNumber.Name = "lblPortNumber"
        Me.lblPortNumber.Size = New System.Drawing.Size(100, 13)
        Me.lblPortNumber.TabIndex = 3
        Me.lblPortNumber.Text = "Server &port number:"
        '
        'txtPortNumber
        '
        Me.txtPortNumber.Location = New System.Drawing.Point(183, 54)
        Me.txtPortNumber.Name = "txtPortNumber"
        Me.txtPortNumber.Size = New System.Drawing.Size(168, 20)
        Me.txtPortNumber.TabIndex = 4
        Me.txtPortNumber.Text = "25"
        '
        'chbxSSL
        '
        Me.chbxSSL.AutoSize = True
        Me.chbxSSL.Location = New System.Drawing.Point(30, 85)
        Me.chbxSSL.Name = "chbxSSL"
        Me.chbxSSL.Size = New System.Drawing.Size(253, 17)
        Me.chbxSSL.TabIndex = 5
        Me.chbxSSL.Text = "This server requires &encrypted connection (SSL)"
        Me.chbxSSL.UseVisualStyleBackColor = True
        '
        'lblUserName
        '
        Me.lblUserName.AutoSize = True
        Me.lblUserName.Enabled = False
        Me.lblUserName.Location = New System.Drawing.Point(46, 116)
        Me.lblUserName.Name = "lblUserName"
        Me.lblUserName.Size = New System.Drawing.Size(63, 13)
        Me.lblUserName.TabIndex = 5
        Me.lblUserName.Text = "User &Name:"
        '
        'txtUserName
        '
        Me.txtUserName.Enabled = False
        Me.txtUserName.Location = New System.Drawing.Point(183, 116)
        Me.txtUserName.Name = "txtUserName"
        Me.txtUserName.Size = New System.Drawing.Size(168, 20)
        Me.txtUserName.TabIndex = 6
        '
        'lblPassword
        '
        Me.lblPassword.AutoSize = True
        Me.lblPassword.Enabled = False
        Me.lblPassword.Location = New System.Drawing.Point(46, 147)
        Me.lblPassword.Name = "lblPassword"
        Me.lblPassword.Size = New System.Drawing.Size(56, 13)
        Me.lblPassword.TabIndex = 7
        Me.lblPassword.Text = "Passwor&d:"
        '
        'txtPassword
        '
        Me.txtPassword.Enabled = False
        Me.txtPassword.Location = New System.Drawing.Point(183, 147)
        Me.txtPassword.Name = "txtPassword"
        Me.txtPassword.Size = New System.Drawing.Size(168, 20)
        Me.txtPassword.TabIndex = 8
        '
        'btnTest
        '
        Me.btnTest.Location = New System.Drawing.Point(12, 335)
        Me.btnTest.Name = "btnTest"
        Me.btnTest.Size = New System.Drawing.Size(97, 23)
        Me.btnTest.TabIndex = 2
        Me.btnTest.Text = "Send &test email"
        Me.btnTest.UseVisualStyleBackColor = True
        '
        'lblEmailAddress
        '
        Me.lblEmailAddress.AutoSize = True
        Me.lblEmailAddress.Location = New System.Drawing.Point(27, 25)
        Me.lblEmailAddress.Name = "lblEmailAddress"
        Me.lblEmailAddress.Size = New System.Drawing.Size(76, 13)
        Me.lblEmailAddress.TabIndex = 1
        Me.lblEmailAddress.Text = "Email &Address:"
        '
        'txtEmailAddress
        '
        Me.txtEmailAddress.Location = New System.Drawing.Point(183, 25)
        Me.txtEmailAddress.Name = "txtEmailAddress"
        Me.txtEmailAddress.Size = New System.Drawing.Size(168, 20)
        Me.txtEmailAddress.TabIndex = 2
        '
        'rbtnDefaultCredentials
        '
        Me.rbtnDefaultCredentials.AutoSize = True
        Me.rbtnDefaultCredentials.Checked = True
        Me.rbtnDefaultCredentials.Location = New System.Drawing.Point(30, 54)
        Me.rbtnDefaultCredentials.Name = "rbtnDefaultCredentials"
        Me.rbtnDefaultCredentials.Size = New System.Drawing.Size(162, 17)
        Me.rbtnDefaultCredentials.TabIndex = 3
        Me.rbtnDefaultCredentials.TabStop = True
        Me.rbtnDefaultCredentials.Text = "Use &Windows Authentication"
        Me.rbtnDefaultCredentials.UseVisualStyleBackColor = True
        '
        'rbtnBasicAuthentication
        '
        Me.rbtnBasicAuthentication.AutoSize = True
        Me.rbtnBasicAuthentication.Location = New System.Drawing.Point(30, 85)
        Me.rbtnBasicAuthentication.Name = "rbtnBasicAuthentication"
        Me.rbtnBasicAuthentication.Size = New System.Drawing.Size(204, 17)
        Me.rbtnBasicAuthentication.TabIndex = 4
        Me.rbtnBasicAuthentication.Text = "Use &specific user name and password"
        Me.rbtnBasicAuthentication.UseVisualStyleBackColor = True
        '
        'grpbxServerInformation
        '
        Me.grpbxServerInformation.Controls.Add(Me.lblHost)
        Me.grpbxServerInformation.Controls.Add(Me.chbxSSL)
        Me.grpbxServerInformation.Controls.Add(Me.txtPortNumber)
        Me.grpbxServerInformation.Controls.Add(Me.lblPortNumber)
        Me.grpbxServerInformation.Controls.Add(Me.txtHost)
        Me.grpbxServerInformation.Location = New System.Drawing.Point(12, 12)
        Me.grpbxServerInformation.Name = "grpbxServerInformation"
        Me.grpbxServerInformation.Size = New System.Drawing.Size(365, 115)
        Me.grpbxServerInformation.TabIndex = 1
        Me.grpbxServerInformation.TabStop = False
        Me.grpbxServerInformation.Text = "Server information"
        '
        'grpbxLoginInformation
        '
        Me.grpbxLoginInformation.Controls.Add(Me.txtEmailAddress)
        Me.grpbxLoginInformation.Controls.Add(Me.txtPassword)
        Me.grpbxLoginInformation.Controls.Add(Me.rbtnBasicAuthentication)
        Me.grpbxLoginInformation.Controls.Add(Me.lblPassword)
        Me.grpbxLoginInformation.Controls.Add(Me.rbtnDefaultCredentials)
        Me.grpbxLoginInformation.Controls.Add(Me.txtUserName)
        Me.grpbxLoginInformation.Controls.Add(Me.lblEmailAddress)
        Me.grpbxLoginInformation.Controls.Add(Me.lblUserName)
        Me.grpbxLoginInformation.Location = New System.Drawing.Point(12, 143)
        Me.grpbxLoginInformation.Name = "grpbxLoginInformation"
        Me.grpbxLoginInformation.Size = New System.Drawing.Size(365, 180)
        Me.grpbxLoginInformation.TabIndex = 1
        Me.grpbxLoginInformation.TabStop = False
        Me.grpbxLoginInformation.Text = "Login information"
        '
        'Cancel_Button
        '
        Me.Cancel_Button.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.Cancel_Button.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Cancel_Button.Location = New System.Drawing.Point(237, 335)
        Me.Cancel_Button.Name = "Cancel_Button"
        Me.Cancel_Button.Size = New System.Drawing.Size(67, 23)
        Me.Cancel_Button.TabIndex = 4
        Me.Cancel_Button.Text = "Cancel"
        '
        'btnHelp
        '
        Me.btnHelp.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnHelp.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnHelp.Location = New System.Drawing.Point(310, 335)
        Me.btnHelp.Name = "btnHelp"
        Me.btnHelp.Size = New System.Drawing.Size(67, 23)
        Me.btnHelp.TabIndex = 5
        Me.btnHelp.Text = "Help"
        '
        'EmailServerSetup
        '
        Me.AcceptButton = Me.OK_Button
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(398, 377)
        Me.Controls.Add(Me.OK_Button)
        Me.Controls.Add(Me.btnHelp)
        Me.Controls.Add(Me.Cancel_Button)
        Me.Controls.Add(Me.grpbxLoginInformation)
        Me.Controls.Add(Me.grpbxServerInformation)
        Me.Controls.Add(Me.btnTest)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "EmailServerSetup"
        Me.ShowInTaskbar = False
        Me.CancelButton = Me.Cancel_Button
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Configure Email Server Connection"
        Me.grpbxServerInformation.ResumeLayout(False)
        Me.grpbxServerInformation.PerformLayout()
        Me.grpbxLoginInformation.ResumeLayout(False)
        Me.grpbxLoginInformation.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents OK_Button As System.Windows.Forms.Button
    Friend WithEvents lblHost As System.Windows.Forms.Label
    Friend WithEvents txtHost As System.Windows.Forms.TextBox
    Friend WithEvents lblPortNumber As System.Windows.Forms.Label
    Friend WithEvents txtPortNumber As System.Windows.Forms.TextBox
    Friend WithEvents chbxSSL As System.Windows.Forms.CheckBox
    Friend WithEvents lblUserName As System.Windows.Forms.Label
    Friend WithEvents txtUserName As System.Windows.Forms.TextBox
    Friend WithEvents lblPassword As System.Windows.Forms.Label
    Friend WithEvents txtPassword As System.Windows.Forms.TextBox
    Friend WithEvents btnTest As System.Windows.Forms.Button
    Friend WithEvents lblEmailAddress As System.Windows.Forms.Label
    Friend WithEvents txtEmailAddress As System.Windows.Forms.TextBox
    Friend WithEvents dlgFolderBrowser As System.Windows.Forms.FolderBrowserDialog
    Friend WithEvents rbtnDefaultCredentials As System.Windows.Forms.RadioButton
    Friend WithEvents rbtnBasicAuthentication As System.Windows.Forms.RadioButton
    Friend WithEvents grpbxServerInformation As System.Windows.Forms.GroupBox
    Friend WithEvents grpbxLoginInformation As System.Windows.Forms.GroupBox
    Friend WithEvents Cancel_Button As System.Windows.Forms.Button
    Friend WithEvents btnHelp As System.Windows.Forms.Button
End Class
End Namespace
