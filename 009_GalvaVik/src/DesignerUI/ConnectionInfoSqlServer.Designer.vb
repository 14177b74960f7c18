Imports System
Namespace DesignerUI
Partial Class ConnectionInfoSqlServer
    Inherits GalvaVik.DesignerUI.BaseConnectionInfoControl

    'Form overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'Windows Form Designer generated code.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.gbServerInformation = New System.Windows.Forms.GroupBox
        Me.lnkDBNotShown = New System.Windows.Forms.LinkLabel
        Me.lblPassword = New System.Windows.Forms.Label
        Me.txtPassword = New System.Windows.Forms.TextBox
        Me.btnSpecificUserPassword = New System.Windows.Forms.RadioButton
        Me.tbxUserName = New System.Windows.Forms.TextBox
        Me.lblUserName = New System.Windows.Forms.Label
        Me.btnFind = New System.Windows.Forms.Button
        Me.btnUseWinAuthentication = New System.Windows.Forms.RadioButton
        Me.lblAuthentication = New System.Windows.Forms.Label
        Me.cbxServerList = New System.Windows.Forms.ComboBox
        Me.lblServerList = New System.Windows.Forms.Label
        Me.btnTestConnection = New System.Windows.Forms.Button
        Me.InfoTip1 = New InfoTip
        Me.userDescriptionTip = New InfoTip
        Me.gbServerInformation.SuspendLayout()
        Me.SuspendLayout()
        '
        'gbServerInformation
        '
        Me.gbServerInformation.AutoSize = True
        Me.gbServerInformation.Controls.Add(Me.lnkDBNotShown)
        Me.gbServerInformation.Controls.Add(Me.lblPassword)
        Me.gbServerInformation.Controls.Add(Me.InfoTip1)
        Me.gbServerInformation.Controls.Add(Me.userDescriptionTip)
        Me.gbServerInformation.Controls.Add(Me.txtPassword)
        Me.gbServerInformation.Controls.Add(Me.btnSpecificUserPassword)
        Me.gbServerInformation.Controls.Add(Me.tbxUserName)
        Me.gbServerInformation.Controls.Add(Me.lblUserName)
        Me.gbServerInformation.Controls.Add(Me.btnFind)
        Me.gbServerInformation.Controls.Add(Me.btnUseWinAuthentication)
        Me.gbServerInformation.Controls.Add(Me.lblAuthentication)
        Me.gbServerInformation.Controls.Add(Me.cbxServerList)
        Me.gbServerInformation.Controls.Add(Me.lblServerList)
        Me.gbServerInformation.Controls.Add(Me.btnTestConnection)
        Me.gbServerInformation.Location = New System.Drawing.Point(2, 8)
        Me.gbServerInformation.Name = "gbServerInformation"
        Me.gbServerInformation.Size = New System.Drawing.Size(545, 246)
        Me.gbServerInformation.TabIndex = 22
        Me.gbServerInformation.TabStop = False
        Me.gbServerInformation.Text = "Database Connection Information"
        '
        'lnkDBNotShown
        '
        Me.lnkDBNotShown.LinkBehavior = System.Windows.Forms.LinkBehavior.HoverUnderline
        Me.lnkDBNotShown.LinkColor = System.Drawing.Color.Black
        Me.lnkDBNotShown.Location = New System.Drawing.Point(108, 48)
        Me.lnkDBNotShown.Name = "lnkDBNotShown"
        Me.lnkDBNotShown.Size = New System.Drawing.Size(192, 16)
        Me.lnkDBNotShown.TabIndex = 29
        Me.lnkDBNotShown.TabStop = True
        Me.lnkDBNotShown.Text = "Don't see your database listed?"
        '
        'lblPassword
        '
        Me.lblPassword.AutoSize = True
        Me.lblPassword.Enabled = False
        Me.lblPassword.Location = New System.Drawing.Point(128, 156)
        Me.lblPassword.Name = "lblPassword"
        Me.lblPassword.Size = New System.Drawing.Size(104, 13)
        Me.lblPassword.TabIndex = 11
        Me.lblPassword.Text = "Database pass&word:"
        '
        'InfoTip1
        '
        Me.InfoTip1.Location = New System.Drawing.Point(505, 27)
        Me.InfoTip1.Name = "InfoTip1"
        Me.InfoTip1.Size = New System.Drawing.Size(16, 16)
        Me.InfoTip1.TabIndex = 19
        Me.InfoTip1.TabStop = False
        '
        'userDescriptionTip
        '
        Me.userDescriptionTip.Location = New System.Drawing.Point(497, 100)
        Me.userDescriptionTip.Name = "userDescriptionTip"
        Me.userDescriptionTip.Size = New System.Drawing.Size(16, 16)
        Me.userDescriptionTip.TabIndex = 3
        Me.userDescriptionTip.TabStop = False
        '
        'txtPassword
        '
        Me.txtPassword.Enabled = False
        Me.txtPassword.Location = New System.Drawing.Point(271, 156)
        Me.txtPassword.Name = "txtPassword"
        Me.txtPassword.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.txtPassword.Size = New System.Drawing.Size(253, 20)
        Me.txtPassword.TabIndex = 12
        '
        'btnSpecificUserPassword
        '
        Me.btnSpecificUserPassword.AutoSize = True
        Me.btnSpecificUserPassword.Location = New System.Drawing.Point(108, 98)
        Me.btnSpecificUserPassword.Name = "btnSpecificUserPassword"
        Me.btnSpecificUserPassword.Size = New System.Drawing.Size(317, 17)
        Me.btnSpecificUserPassword.TabIndex = 8
        Me.btnSpecificUserPassword.Text = "&Use a specific Microsoft SQL Server user name and password"
        '
        'tbxUserName
        '
        Me.tbxUserName.Enabled = False
        Me.tbxUserName.Location = New System.Drawing.Point(271, 128)
        Me.tbxUserName.Name = "tbxUserName"
        Me.tbxUserName.Size = New System.Drawing.Size(253, 20)
        Me.tbxUserName.TabIndex = 10
        '
        'lblUserName
        '
        Me.lblUserName.AutoSize = True
        Me.lblUserName.Enabled = False
        Me.lblUserName.Location = New System.Drawing.Point(128, 128)
        Me.lblUserName.Name = "lblUserName"
        Me.lblUserName.Size = New System.Drawing.Size(108, 13)
        Me.lblUserName.TabIndex = 9
        Me.lblUserName.Text = "Database &user name:"
        '
        'btnFind
        '
        Me.btnFind.AutoSize = True
        Me.btnFind.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnFind.Location = New System.Drawing.Point(425, 21)
        Me.btnFind.Name = "btnFind"
        Me.btnFind.Size = New System.Drawing.Size(75, 25)
        Me.btnFind.TabIndex = 5
        Me.btnFind.Text = "F&ind..."
        '
        'btnUseWinAuthentication
        '
        Me.btnUseWinAuthentication.AutoSize = True
        Me.btnUseWinAuthentication.Checked = True
        Me.btnUseWinAuthentication.Location = New System.Drawing.Point(108, 72)
        Me.btnUseWinAuthentication.Name = "btnUseWinAuthentication"
        Me.btnUseWinAuthentication.Size = New System.Drawing.Size(162, 17)
        Me.btnUseWinAuthentication.TabIndex = 7
        Me.btnUseWinAuthentication.TabStop = True
        Me.btnUseWinAuthentication.Text = "Use &Windows Authentication"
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
        'cbxServerList
        '
        Me.cbxServerList.Location = New System.Drawing.Point(108, 24)
        Me.cbxServerList.MaxDropDownItems = 22
        Me.cbxServerList.Name = "cbxServerList"
        Me.cbxServerList.Size = New System.Drawing.Size(312, 21)
        Me.cbxServerList.TabIndex = 4
        '
        'lblServerList
        '
        Me.lblServerList.AutoSize = True
        Me.lblServerList.Location = New System.Drawing.Point(8, 27)
        Me.lblServerList.Name = "lblServerList"
        Me.lblServerList.Size = New System.Drawing.Size(41, 13)
        Me.lblServerList.TabIndex = 3
        Me.lblServerList.Text = "&Server:"
        '
        'btnTestConnection
        '
        Me.btnTestConnection.AutoSize = True
        Me.btnTestConnection.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnTestConnection.Location = New System.Drawing.Point(405, 200)
        Me.btnTestConnection.Name = "btnTestConnection"
        Me.btnTestConnection.Size = New System.Drawing.Size(120, 25)
        Me.btnTestConnection.TabIndex = 17
        Me.btnTestConnection.Text = "&Test Connection"
        '
        'ConnectionInfoSqlServer
        '
        Me.AutoSize = True
        Me.Controls.Add(Me.gbServerInformation)
        Me.Name = "ConnectionInfoSqlServer"
        Me.Size = New System.Drawing.Size(548, 269)
        Me.gbServerInformation.ResumeLayout(False)
        Me.gbServerInformation.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents gbServerInformation As System.Windows.Forms.GroupBox
    Friend WithEvents lnkDBNotShown As System.Windows.Forms.LinkLabel
    Friend WithEvents lblPassword As System.Windows.Forms.Label
    Friend WithEvents InfoTip1 As InfoTip
    Friend WithEvents userDescriptionTip As GalvaVik.DesignerUI.InfoTip
    Friend WithEvents txtPassword As System.Windows.Forms.TextBox
    Friend WithEvents btnSpecificUserPassword As System.Windows.Forms.RadioButton
    Friend WithEvents tbxUserName As System.Windows.Forms.TextBox
    Friend WithEvents lblUserName As System.Windows.Forms.Label
    Friend WithEvents btnFind As System.Windows.Forms.Button
    Friend WithEvents btnUseWinAuthentication As System.Windows.Forms.RadioButton
    Friend WithEvents lblAuthentication As System.Windows.Forms.Label
    Friend WithEvents cbxServerList As System.Windows.Forms.ComboBox
    Friend WithEvents lblServerList As System.Windows.Forms.Label
    Friend WithEvents btnTestConnection As System.Windows.Forms.Button

End Class
End Namespace
