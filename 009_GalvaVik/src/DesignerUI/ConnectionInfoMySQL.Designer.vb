Namespace DesignerUI
Partial Class ConnectionInfoMySQL
  Inherits BaseConnectionInfoControl

  'UserControl overrides dispose to clean up the component list.
  Protected Overrides Sub Dispose(ByVal disposing As Boolean)
    If disposing AndAlso Not components Is Nothing Then
      components.Dispose()
    End If
    MyBase.Dispose(disposing)
  End Sub

  'Required by the Windows Form Designer
  Private components As System.ComponentModel.IContainer

  Friend WithEvents gbServerInformation As System.Windows.Forms.GroupBox
  Friend WithEvents lblPassword As System.Windows.Forms.Label
  Friend WithEvents InfoTip1 As GalvaVik.DesignerUI.InfoTip
  Friend WithEvents userDescriptionTip As GalvaVik.DesignerUI.InfoTip
  Friend WithEvents txtPassword As System.Windows.Forms.TextBox
  Friend WithEvents tbxUserName As System.Windows.Forms.TextBox
  Friend WithEvents lblUserName As System.Windows.Forms.Label
  Friend WithEvents lblAuthentication As System.Windows.Forms.Label
  Friend WithEvents tbxServer As System.Windows.Forms.TextBox
  Friend WithEvents lblServerList As System.Windows.Forms.Label
  Friend WithEvents lblPort As System.Windows.Forms.Label
  Friend WithEvents tbxPort As System.Windows.Forms.TextBox
  Friend WithEvents btnTestConnection As System.Windows.Forms.Button

  'NOTE: The following procedure is required by the Windows Form Designer
  'It can be modified using the Windows Form Designer.  
  'Do not modify it using the code editor.
  <System.Diagnostics.DebuggerStepThrough()> _
  Private Sub InitializeComponent()
    Me.gbServerInformation = New System.Windows.Forms.GroupBox()
    Me.lblPort = New System.Windows.Forms.Label()
    Me.tbxPort = New System.Windows.Forms.TextBox()
    Me.lblPassword = New System.Windows.Forms.Label()
    Me.txtPassword = New System.Windows.Forms.TextBox()
    Me.tbxUserName = New System.Windows.Forms.TextBox()
    Me.lblUserName = New System.Windows.Forms.Label()
    Me.lblAuthentication = New System.Windows.Forms.Label()
    Me.tbxServer = New System.Windows.Forms.TextBox()
    Me.lblServerList = New System.Windows.Forms.Label()
    Me.btnTestConnection = New System.Windows.Forms.Button()
    Me.InfoTip1 = New GalvaVik.DesignerUI.InfoTip()
    Me.userDescriptionTip = New GalvaVik.DesignerUI.InfoTip()
    Me.gbServerInformation.SuspendLayout()
    Me.SuspendLayout()
    '
    'gbServerInformation
    '
    Me.gbServerInformation.AutoSize = True
    Me.gbServerInformation.Controls.Add(Me.lblPort)
    Me.gbServerInformation.Controls.Add(Me.tbxPort)
    Me.gbServerInformation.Controls.Add(Me.lblPassword)
    Me.gbServerInformation.Controls.Add(Me.InfoTip1)
    Me.gbServerInformation.Controls.Add(Me.userDescriptionTip)
    Me.gbServerInformation.Controls.Add(Me.txtPassword)
    Me.gbServerInformation.Controls.Add(Me.tbxUserName)
    Me.gbServerInformation.Controls.Add(Me.lblUserName)
    Me.gbServerInformation.Controls.Add(Me.lblAuthentication)
    Me.gbServerInformation.Controls.Add(Me.tbxServer)
    Me.gbServerInformation.Controls.Add(Me.lblServerList)
    Me.gbServerInformation.Controls.Add(Me.btnTestConnection)
    Me.gbServerInformation.Location = New System.Drawing.Point(2, 8)
    Me.gbServerInformation.Name = "gbServerInformation"
    Me.gbServerInformation.Size = New System.Drawing.Size(425, 205)
    Me.gbServerInformation.TabIndex = 0
    Me.gbServerInformation.TabStop = False
    Me.gbServerInformation.Text = "Database Connection Information"
    '
    'lblPort
    '
    Me.lblPort.AutoSize = True
    Me.lblPort.Location = New System.Drawing.Point(8, 54)
    Me.lblPort.Name = "lblPort"
    Me.lblPort.Size = New System.Drawing.Size(86, 16)
    Me.lblPort.TabIndex = 4
    Me.lblPort.Text = "&Port Number:"
    '
    'tbxPort
    '
    Me.tbxPort.Location = New System.Drawing.Point(180, 50)
    Me.tbxPort.Name = "tbxPort"
    Me.tbxPort.Size = New System.Drawing.Size(46, 22)
    Me.tbxPort.TabIndex = 5
    Me.tbxPort.Text = "3306"
    '
    'lblPassword
    '
    Me.lblPassword.AutoSize = True
    Me.lblPassword.Location = New System.Drawing.Point(39, 125)
    Me.lblPassword.Name = "lblPassword"
    Me.lblPassword.Size = New System.Drawing.Size(133, 16)
    Me.lblPassword.TabIndex = 9
    Me.lblPassword.Text = "Database pass&word:"
    '
    'txtPassword
    '
    Me.txtPassword.Location = New System.Drawing.Point(180, 122)
    Me.txtPassword.Name = "txtPassword"
    Me.txtPassword.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
    Me.txtPassword.Size = New System.Drawing.Size(183, 22)
    Me.txtPassword.TabIndex = 10
    '
    'tbxUserName
    '
    Me.tbxUserName.Location = New System.Drawing.Point(180, 98)
    Me.tbxUserName.Name = "tbxUserName"
    Me.tbxUserName.Size = New System.Drawing.Size(183, 22)
    Me.tbxUserName.TabIndex = 8
    '
    'lblUserName
    '
    Me.lblUserName.AutoSize = True
    Me.lblUserName.Location = New System.Drawing.Point(39, 101)
    Me.lblUserName.Name = "lblUserName"
    Me.lblUserName.Size = New System.Drawing.Size(137, 16)
    Me.lblUserName.TabIndex = 7
    Me.lblUserName.Text = "Database &user name:"
    '
    'lblAuthentication
    '
    Me.lblAuthentication.AutoSize = True
    Me.lblAuthentication.Location = New System.Drawing.Point(8, 80)
    Me.lblAuthentication.Name = "lblAuthentication"
    Me.lblAuthentication.Size = New System.Drawing.Size(94, 16)
    Me.lblAuthentication.TabIndex = 6
    Me.lblAuthentication.Text = "Authentication:"
    '
    'tbxServer
    '
    Me.tbxServer.Location = New System.Drawing.Point(180, 24)
    Me.tbxServer.Name = "tbxServer"
    Me.tbxServer.Size = New System.Drawing.Size(279, 22)
    Me.tbxServer.TabIndex = 2
    '
    'lblServerList
    '
    Me.lblServerList.AutoSize = True
    Me.lblServerList.Location = New System.Drawing.Point(8, 28)
    Me.lblServerList.Name = "lblServerList"
    Me.lblServerList.Size = New System.Drawing.Size(51, 16)
    Me.lblServerList.TabIndex = 1
    Me.lblServerList.Text = "&Server:"
    '
    'btnTestConnection
    '
    Me.btnTestConnection.AutoSize = True
    Me.btnTestConnection.FlatStyle = System.Windows.Forms.FlatStyle.System
    Me.btnTestConnection.Location = New System.Drawing.Point(325, 161)
    Me.btnTestConnection.Name = "btnTestConnection"
    Me.btnTestConnection.Size = New System.Drawing.Size(120, 25)
    Me.btnTestConnection.TabIndex = 11
    Me.btnTestConnection.Text = "&Test Connection"
    '
    'InfoTip1
    '
    Me.InfoTip1.Location = New System.Drawing.Point(358, 24)
    Me.InfoTip1.Name = "InfoTip1"
    Me.InfoTip1.Size = New System.Drawing.Size(16, 16)
    Me.InfoTip1.TabIndex = 3
    Me.InfoTip1.TabStop = False
    Me.InfoTip1.Visible = False
    '
    'userDescriptionTip
    '
    Me.userDescriptionTip.Location = New System.Drawing.Point(368, 101)
    Me.userDescriptionTip.Name = "userDescriptionTip"
    Me.userDescriptionTip.Size = New System.Drawing.Size(16, 16)
    Me.userDescriptionTip.TabIndex = 3
    Me.userDescriptionTip.TabStop = False
    '
    'ConnectionInfoMySQL
    '
    Me.AutoSize = True
    Me.Controls.Add(Me.gbServerInformation)
    Me.Name = "ConnectionInfoMySQL"
    Me.Size = New System.Drawing.Size(488, 248)
    Me.gbServerInformation.ResumeLayout(False)
    Me.gbServerInformation.PerformLayout()
    Me.ResumeLayout(False)
    Me.PerformLayout()

  End Sub

End Class
End Namespace
