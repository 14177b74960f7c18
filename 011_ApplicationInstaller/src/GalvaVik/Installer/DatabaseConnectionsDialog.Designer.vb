Namespace GalvaVik.Installer

	Partial Class DatabaseConnectionsDialog
		Inherits System.Windows.Forms.Form

		''' <summary>
		''' Clean up any resources being used.
		''' </summary>
		Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
			If disposing Then
				If Not (components Is Nothing) Then
					components.Dispose()
				End If
			End If
			MyBase.Dispose(disposing)
		End Sub

		' Required by the Windows Form Designer
		Private components As System.ComponentModel.IContainer

#Region " Windows Form Designer generated code "
		''' <summary>
		''' Required method for Designer support - do not modify
		''' the contents of this method with the code editor.
		''' </summary>
		<System.Diagnostics.DebuggerStepThrough()> _
		Private Sub InitializeComponent()
			Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(DatabaseConnectionsDialog))
			Me.btnOK = New System.Windows.Forms.Button()
			Me.lbxConnections = New System.Windows.Forms.ListBox()
			Me.tbxDatabase = New System.Windows.Forms.TextBox()
			Me.tbxServer = New System.Windows.Forms.TextBox()
			Me.tbxUser = New System.Windows.Forms.TextBox()
			Me.tbxPassword = New System.Windows.Forms.TextBox()
			Me.rbtnAuth1 = New System.Windows.Forms.RadioButton()
			Me.rbtnAuth2 = New System.Windows.Forms.RadioButton()
			Me.lblDatabase = New System.Windows.Forms.Label()
			Me.lblServer = New System.Windows.Forms.Label()
			Me.lblUser = New System.Windows.Forms.Label()
			Me.lblPassword = New System.Windows.Forms.Label()
			Me.lblAuthentication = New System.Windows.Forms.Label()
			Me.btnTestConnection = New System.Windows.Forms.Button()
			Me.btnReset = New System.Windows.Forms.Button()
			Me.lblDatabaseConnections = New System.Windows.Forms.Label()
			Me.lblInstructions = New System.Windows.Forms.Label()
			Me.rbtnAuth3 = New System.Windows.Forms.RadioButton()
			Me.lblWorkgroupSecurity = New System.Windows.Forms.Label()
			Me.tbxWorkgroupSecurity = New System.Windows.Forms.TextBox()
			Me.btnBrowseServer = New System.Windows.Forms.Button()
			Me.btnBrowseWorkgroup = New System.Windows.Forms.Button()
			Me.Label1 = New System.Windows.Forms.Label()
			Me.tbxPort = New System.Windows.Forms.TextBox()
			Me.lblPort = New System.Windows.Forms.Label()
			Me.SuspendLayout()
			'
			'btnOK
			'
			Me.btnOK.DialogResult = System.Windows.Forms.DialogResult.OK
			Me.btnOK.FlatStyle = System.Windows.Forms.FlatStyle.System
			Me.btnOK.Location = New System.Drawing.Point(344, 360)
			Me.btnOK.Name = "btnOK"
			Me.btnOK.Size = New System.Drawing.Size(72, 23)
			Me.btnOK.TabIndex = 21
			Me.btnOK.Text = "OK"
			'
			'lbxConnections
			'
			Me.lbxConnections.Location = New System.Drawing.Point(8, 96)
			Me.lbxConnections.Name = "lbxConnections"
			Me.lbxConnections.Size = New System.Drawing.Size(136, 160)
			Me.lbxConnections.TabIndex = 2
			'
			'tbxDatabase
			'
			Me.tbxDatabase.Location = New System.Drawing.Point(272, 80)
			Me.tbxDatabase.Name = "tbxDatabase"
			Me.tbxDatabase.Size = New System.Drawing.Size(144, 20)
			Me.tbxDatabase.TabIndex = 4
			Me.tbxDatabase.Text = ""
			'
			'tbxServer
			'
			Me.tbxServer.Location = New System.Drawing.Point(272, 104)
			Me.tbxServer.Name = "tbxServer"
			Me.tbxServer.Size = New System.Drawing.Size(144, 20)
			Me.tbxServer.TabIndex = 6
			Me.tbxServer.Text = ""
			'
			'tbxUser
			'
			Me.tbxUser.Location = New System.Drawing.Point(272, 240)
			Me.tbxUser.Name = "tbxUser"
			Me.tbxUser.Size = New System.Drawing.Size(144, 20)
			Me.tbxUser.TabIndex = 13
			Me.tbxUser.Text = ""
			'
			'tbxPassword
			'
			Me.tbxPassword.Location = New System.Drawing.Point(272, 264)
			Me.tbxPassword.Name = "tbxPassword"
			Me.tbxPassword.Size = New System.Drawing.Size(144, 20)
			Me.tbxPassword.TabIndex = 15
			Me.tbxPassword.Text = ""
			'
			'rbtnAuth1
			'
			Me.rbtnAuth1.Location = New System.Drawing.Point(272, 160)
			Me.rbtnAuth1.Name = "rbtnAuth1"
			Me.rbtnAuth1.Size = New System.Drawing.Size(152, 24)
			Me.rbtnAuth1.TabIndex = 9
			Me.rbtnAuth1.Text = "Windows authentication"
			'
			'rbtnAuth2
			'
			Me.rbtnAuth2.Location = New System.Drawing.Point(272, 184)
			Me.rbtnAuth2.Name = "rbtnAuth2"
			Me.rbtnAuth2.Size = New System.Drawing.Size(168, 24)
			Me.rbtnAuth2.TabIndex = 10
			Me.rbtnAuth2.Text = "SQL Server name/password"
			'
			'lblDatabase
			'
			Me.lblDatabase.Location = New System.Drawing.Point(160, 80)
			Me.lblDatabase.Name = "lblDatabase"
			Me.lblDatabase.Size = New System.Drawing.Size(88, 16)
			Me.lblDatabase.TabIndex = 3
			Me.lblDatabase.Text = "Database:"
			Me.lblDatabase.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
			'
			'lblServer
			'
			Me.lblServer.Location = New System.Drawing.Point(160, 104)
			Me.lblServer.Name = "lblServer"
			Me.lblServer.Size = New System.Drawing.Size(88, 16)
			Me.lblServer.TabIndex = 5
			Me.lblServer.Text = "Server:"
			Me.lblServer.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
			'
			'lblUser
			'
			Me.lblUser.Location = New System.Drawing.Point(160, 240)
			Me.lblUser.Name = "lblUser"
			Me.lblUser.Size = New System.Drawing.Size(96, 16)
			Me.lblUser.TabIndex = 12
			Me.lblUser.Text = "User name:"
			Me.lblUser.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
			'
			'lblPassword
			'
			Me.lblPassword.Location = New System.Drawing.Point(160, 264)
			Me.lblPassword.Name = "lblPassword"
			Me.lblPassword.Size = New System.Drawing.Size(112, 16)
			Me.lblPassword.TabIndex = 14
			Me.lblPassword.Text = "Password:"
			Me.lblPassword.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
			'
			'lblAuthentication
			'
			Me.lblAuthentication.Location = New System.Drawing.Point(160, 160)
			Me.lblAuthentication.Name = "lblAuthentication"
			Me.lblAuthentication.Size = New System.Drawing.Size(96, 16)
			Me.lblAuthentication.TabIndex = 8
			Me.lblAuthentication.Text = "Authentication:"
			Me.lblAuthentication.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
			'
			'btnTestConnection
			'
			Me.btnTestConnection.FlatStyle = System.Windows.Forms.FlatStyle.System
			Me.btnTestConnection.Location = New System.Drawing.Point(288, 328)
			Me.btnTestConnection.Name = "btnTestConnection"
			Me.btnTestConnection.Size = New System.Drawing.Size(112, 23)
			Me.btnTestConnection.TabIndex = 19
			Me.btnTestConnection.Text = "Test Connection"
			'
			'btnReset
			'
			Me.btnReset.FlatStyle = System.Windows.Forms.FlatStyle.System
			Me.btnReset.Location = New System.Drawing.Point(264, 360)
			Me.btnReset.Name = "btnReset"
			Me.btnReset.Size = New System.Drawing.Size(72, 23)
			Me.btnReset.TabIndex = 20
			Me.btnReset.Text = "Reset"
			'
			'lblDatabaseConnections
			'
			Me.lblDatabaseConnections.Location = New System.Drawing.Point(8, 80)
			Me.lblDatabaseConnections.Name = "lblDatabaseConnections"
			Me.lblDatabaseConnections.Size = New System.Drawing.Size(120, 16)
			Me.lblDatabaseConnections.TabIndex = 1
			Me.lblDatabaseConnections.Text = "Database connections:"
			Me.lblDatabaseConnections.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
			'
			'lblInstructions
			'
			Me.lblInstructions.Location = New System.Drawing.Point(8, 8)
			Me.lblInstructions.Name = "lblInstructions"
			Me.lblInstructions.Size = New System.Drawing.Size(408, 48)
			Me.lblInstructions.TabIndex = 0
			Me.lblInstructions.Text = "In order for your application to work correctly you need to update the database " & _
				"connection information in the Web.config file. Also, if required the stored proc" & _
				"edures will get installed in the database(s)."
			'
			'rbtnAuth3
			'
			Me.rbtnAuth3.Location = New System.Drawing.Point(272, 208)
			Me.rbtnAuth3.Name = "rbtnAuth3"
			Me.rbtnAuth3.Size = New System.Drawing.Size(168, 24)
			Me.rbtnAuth3.TabIndex = 11
			Me.rbtnAuth3.Text = "Workgroup security"
			'
			'lblWorkgroupSecurity
			'
			Me.lblWorkgroupSecurity.Location = New System.Drawing.Point(88, 296)
			Me.lblWorkgroupSecurity.Name = "lblWorkgroupSecurity"
			Me.lblWorkgroupSecurity.Size = New System.Drawing.Size(184, 16)
			Me.lblWorkgroupSecurity.TabIndex = 16
			Me.lblWorkgroupSecurity.Text = "Workgroup information file (.mdw):"
			Me.lblWorkgroupSecurity.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
			'
			'tbxWorkgroupSecurity
			'
			Me.tbxWorkgroupSecurity.Location = New System.Drawing.Point(272, 296)
			Me.tbxWorkgroupSecurity.Name = "tbxWorkgroupSecurity"
			Me.tbxWorkgroupSecurity.Size = New System.Drawing.Size(144, 20)
			Me.tbxWorkgroupSecurity.TabIndex = 17
			Me.tbxWorkgroupSecurity.Text = ""
			'
			'btnBrowseServer
			'
			Me.btnBrowseServer.FlatStyle = System.Windows.Forms.FlatStyle.System
			Me.btnBrowseServer.Location = New System.Drawing.Point(416, 104)
			Me.btnBrowseServer.Name = "btnBrowseServer"
			Me.btnBrowseServer.Size = New System.Drawing.Size(24, 20)
			Me.btnBrowseServer.TabIndex = 7
			Me.btnBrowseServer.Text = "..."
			'
			'btnBrowseWorkgroup
			'
			Me.btnBrowseWorkgroup.FlatStyle = System.Windows.Forms.FlatStyle.System
			Me.btnBrowseWorkgroup.Location = New System.Drawing.Point(416, 296)
			Me.btnBrowseWorkgroup.Name = "btnBrowseWorkgroup"
			Me.btnBrowseWorkgroup.Size = New System.Drawing.Size(24, 20)
			Me.btnBrowseWorkgroup.TabIndex = 18
			Me.btnBrowseWorkgroup.Text = "..."
			'
			'Label1
			'
			Me.Label1.Location = New System.Drawing.Point(8, 56)
			Me.Label1.Name = "Label1"
			Me.Label1.Size = New System.Drawing.Size(344, 16)
			Me.Label1.TabIndex = 22
			Me.Label1.Text = "Installation of stored procedures (if any) may take 1 to 3 minutes."
			'
			'tbxPort
			'
			Me.tbxPort.Location = New System.Drawing.Point(272, 128)
			Me.tbxPort.Name = "tbxPort"
			Me.tbxPort.Size = New System.Drawing.Size(144, 20)
			Me.tbxPort.TabIndex = 24
			Me.tbxPort.Text = ""
			'
			'lblPort
			'
			Me.lblPort.Location = New System.Drawing.Point(160, 128)
			Me.lblPort.Name = "lblPort"
			Me.lblPort.Size = New System.Drawing.Size(88, 16)
			Me.lblPort.TabIndex = 23
			Me.lblPort.Text = "Port:"
			Me.lblPort.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
			'
			'DatabaseConnectionsDialog
			'
			Me.AcceptButton = Me.btnOK
			Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
			Me.ClientSize = New System.Drawing.Size(448, 392)
			Me.ControlBox = False
			Me.Controls.Add(Me.tbxPort)
			Me.Controls.Add(Me.lblPort)
			Me.Controls.Add(Me.Label1)
			Me.Controls.Add(Me.btnBrowseWorkgroup)
			Me.Controls.Add(Me.btnBrowseServer)
			Me.Controls.Add(Me.lblWorkgroupSecurity)
			Me.Controls.Add(Me.tbxWorkgroupSecurity)
			Me.Controls.Add(Me.tbxPassword)
			Me.Controls.Add(Me.tbxUser)
			Me.Controls.Add(Me.tbxServer)
			Me.Controls.Add(Me.tbxDatabase)
			Me.Controls.Add(Me.rbtnAuth3)
			Me.Controls.Add(Me.lblInstructions)
			Me.Controls.Add(Me.lblDatabaseConnections)
			Me.Controls.Add(Me.btnReset)
			Me.Controls.Add(Me.btnTestConnection)
			Me.Controls.Add(Me.lblAuthentication)
			Me.Controls.Add(Me.lblPassword)
			Me.Controls.Add(Me.lblUser)
			Me.Controls.Add(Me.lblServer)
			Me.Controls.Add(Me.lblDatabase)
			Me.Controls.Add(Me.rbtnAuth2)
			Me.Controls.Add(Me.rbtnAuth1)
			Me.Controls.Add(Me.lbxConnections)
			Me.Controls.Add(Me.btnOK)
			Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
			Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
			Me.MaximizeBox = False
			Me.MinimizeBox = False
			Me.Name = "DatabaseConnectionsDialog"
			Me.ShowInTaskbar = False
			Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
			Me.Text = "Verify Database Connections"
			Me.ResumeLayout(False)

		End Sub
#End Region

#Region "Private controls"

		Friend WithEvents btnOK As System.Windows.Forms.Button
		Friend WithEvents lbxConnections As System.Windows.Forms.ListBox
		Friend WithEvents tbxDatabase As System.Windows.Forms.TextBox
		Friend WithEvents tbxServer As System.Windows.Forms.TextBox
		Friend WithEvents tbxUser As System.Windows.Forms.TextBox
		Friend WithEvents tbxPassword As System.Windows.Forms.TextBox
		Friend WithEvents lblDatabase As System.Windows.Forms.Label
		Friend WithEvents lblServer As System.Windows.Forms.Label
		Friend WithEvents lblUser As System.Windows.Forms.Label
		Friend WithEvents lblPassword As System.Windows.Forms.Label
		Friend WithEvents btnTestConnection As System.Windows.Forms.Button
		Friend WithEvents btnReset As System.Windows.Forms.Button
		Friend WithEvents lblDatabaseConnections As System.Windows.Forms.Label
		Friend WithEvents lblInstructions As System.Windows.Forms.Label
		Friend WithEvents rbtnAuth1 As System.Windows.Forms.RadioButton
		Friend WithEvents rbtnAuth2 As System.Windows.Forms.RadioButton
		Friend WithEvents lblAuthentication As System.Windows.Forms.Label
		Friend WithEvents rbtnAuth3 As System.Windows.Forms.RadioButton
		Friend WithEvents lblWorkgroupSecurity As System.Windows.Forms.Label
		Friend WithEvents tbxWorkgroupSecurity As System.Windows.Forms.TextBox
		Friend WithEvents btnBrowseServer As System.Windows.Forms.Button
		Friend WithEvents btnBrowseWorkgroup As System.Windows.Forms.Button
		Friend WithEvents Label1 As System.Windows.Forms.Label
		Friend WithEvents tbxPort As System.Windows.Forms.TextBox
		Friend WithEvents lblPort As System.Windows.Forms.Label

#End Region

	End Class

End Namespace
