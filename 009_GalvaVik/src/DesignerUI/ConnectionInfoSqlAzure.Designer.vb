Namespace DesignerUI
Partial Friend Class ConnectionInfoSqlAzure

    'Form overrides dispose to clean up the component list.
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

    Friend WithEvents gbServerInformation As System.Windows.Forms.GroupBox
    Friend WithEvents lblPassword As System.Windows.Forms.Label
    Friend WithEvents InfoTip1 As InfoTip
    Friend WithEvents userDescriptionTip As InfoTip
    Friend WithEvents txtPassword As System.Windows.Forms.TextBox
    Friend WithEvents tbxUserName As System.Windows.Forms.TextBox
    Friend WithEvents lblUserName As System.Windows.Forms.Label
    Friend WithEvents lblAuthentication As System.Windows.Forms.Label
    Friend WithEvents tbxServer As System.Windows.Forms.TextBox
    Friend WithEvents lblServer As System.Windows.Forms.Label
    Friend WithEvents btnTestConnection As System.Windows.Forms.Button

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.gbServerInformation = New System.Windows.Forms.GroupBox
        Me.lblPassword = New System.Windows.Forms.Label
        Me.txtPassword = New System.Windows.Forms.TextBox
        Me.tbxUserName = New System.Windows.Forms.TextBox
        Me.lblUserName = New System.Windows.Forms.Label
        Me.lblAuthentication = New System.Windows.Forms.Label
        Me.tbxServer = New System.Windows.Forms.TextBox
        Me.lblServer = New System.Windows.Forms.Label
        Me.btnTestConnection = New System.Windows.Forms.Button
        Me.InfoTip1 = New GalvaVik.DesignerUI.InfoTip
        Me.userDescriptionTip = New GalvaVik.DesignerUI.InfoTip
        Me.gbServerInformation.SuspendLayout()
        Me.SuspendLayout()
        '
        'gbServerInformation
        '
        Me.gbServerInformation.AutoSize = True
        Me.gbServerInformation.Controls.Add(Me.lblPassword)
        Me.gbServerInformation.Controls.Add(Me.InfoTip1)
        Me.gbServerInformation.Controls.Add(Me.userDescriptionTip)
        Me.gbServerInformation.Controls.Add(Me.txtPassword)
        Me.gbServerInformation.Controls.Add(Me.tbxUserName)
        Me.gbServerInformation.Controls.Add(Me.lblUserName)
        Me.gbServerInformation.Controls.Add(Me.lblAuthentication)
        Me.gbServerInformation.Controls.Add(Me.tbxServer)
        Me.gbServerInformation.Controls.Add(Me.lblServer)
        Me.gbServerInformation.Controls.Add(Me.btnTestConnection)
        Me.gbServerInformation.Location = New System.Drawing.Point(2, 8)
        Me.gbServerInformation.Name = "gbServerInformation"
        Me.gbServerInformation.Size = New System.Drawing.Size(450, 180)
        Me.gbServerInformation.TabIndex = 22
        Me.gbServerInformation.TabStop = False
        Me.gbServerInformation.Text = "Database Connection Information"
        '
        'lblPassword
        '
        Me.lblPassword.AutoSize = True
        Me.lblPassword.Enabled = True
        Me.lblPassword.Location = New System.Drawing.Point(39, 125)
        Me.lblPassword.Name = "lblPassword"
        Me.lblPassword.Size = New System.Drawing.Size(104, 13)
        Me.lblPassword.TabIndex = 11
        Me.lblPassword.Text = "Database pass&word:"
        '
        'InfoTip1
        '
        Me.InfoTip1.Location = New System.Drawing.Point(487, 27)
        Me.InfoTip1.Name = "InfoTip1"
        Me.InfoTip1.Size = New System.Drawing.Size(16, 16)
        Me.InfoTip1.TabIndex = 19
        Me.InfoTip1.TabStop = False
        '
        'userDescriptionTip
        '
        Me.userDescriptionTip.Location = New System.Drawing.Point(360, 98)
        Me.userDescriptionTip.Name = "userDescriptionTip"
        Me.userDescriptionTip.Size = New System.Drawing.Size(16, 16)
        Me.userDescriptionTip.TabIndex = 3
        Me.userDescriptionTip.TabStop = False
        '
        'txtPassword
        '
        Me.txtPassword.Enabled = True
        Me.txtPassword.Location = New System.Drawing.Point(170, 123)
        Me.txtPassword.Name = "txtPassword"
        Me.txtPassword.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.txtPassword.Size = New System.Drawing.Size(185, 20)
        Me.txtPassword.TabIndex = 12
        '
        'tbxUserName
        '
        Me.tbxUserName.Enabled = True
        Me.tbxUserName.Location = New System.Drawing.Point(170, 98)
        Me.tbxUserName.Name = "tbxUserName"
        Me.tbxUserName.Size = New System.Drawing.Size(185, 20)
        Me.tbxUserName.TabIndex = 10
        '
        'lblUserName
        '
        Me.lblUserName.AutoSize = True
        Me.lblUserName.Enabled = True
        Me.lblUserName.Location = New System.Drawing.Point(38, 101)
        Me.lblUserName.Name = "lblUserName"
        Me.lblUserName.Size = New System.Drawing.Size(108, 13)
        Me.lblUserName.TabIndex = 9
        Me.lblUserName.Text = "Database &user name:"
        '
        'lblAuthentication
        '
        Me.lblAuthentication.AutoSize = True
        Me.lblAuthentication.Location = New System.Drawing.Point(6, 72)
        Me.lblAuthentication.Name = "lblAuthentication"
        Me.lblAuthentication.Size = New System.Drawing.Size(78, 13)
        Me.lblAuthentication.TabIndex = 6
        Me.lblAuthentication.Text = "Authentication:"
        '
        'tbxServer
        '
        Me.tbxServer.Location = New System.Drawing.Point(170, 24)
        Me.tbxServer.Name = "tbxServer"
        Me.tbxServer.Size = New System.Drawing.Size(312, 21)
        Me.tbxServer.TabIndex = 4
        '
        'lblServer
        '
        Me.lblServer.AutoSize = True
        Me.lblServer.Location = New System.Drawing.Point(8, 27)
        Me.lblServer.Name = "lblServer"
        Me.lblServer.Size = New System.Drawing.Size(41, 13)
        Me.lblServer.TabIndex = 3
        Me.lblServer.Text = "&Server:"
        '
        'btnTestConnection
        '
        Me.btnTestConnection.AutoSize = True
        Me.btnTestConnection.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnTestConnection.Location = New System.Drawing.Point(365, 166)
        Me.btnTestConnection.Name = "btnTestConnection"
        Me.btnTestConnection.Size = New System.Drawing.Size(120, 25)
        Me.btnTestConnection.TabIndex = 17
        Me.btnTestConnection.Text = "&Test Connection"
        '
        'ConnectionInfoSqlAzure
        '
        Me.AutoSize = True
        Me.Controls.Add(Me.gbServerInformation)
        Me.Name = "ConnectionInfoSqlAzure"
        Me.Size = New System.Drawing.Size(488, 248)
        Me.gbServerInformation.ResumeLayout(False)
        Me.gbServerInformation.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub 'InitializeComponent

End Class
End Namespace
