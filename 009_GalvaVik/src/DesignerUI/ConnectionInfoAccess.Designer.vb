Imports GalvaVik.Designer
Imports BaseClasses.Data
Imports BaseClasses.Utils


Namespace DesignerUI
Partial Class ConnectionInfoAccess
    Inherits BaseConnectionInfoControl

	Friend WithEvents userDescriptionTip As InfoTip        ' specifies user name, password and auth type                                               

#Region " Windows Form Designer generated code "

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
    Friend WithEvents gbServerInformation As System.Windows.Forms.GroupBox
	Friend WithEvents lblPassword As System.Windows.Forms.Label
	Friend WithEvents lblUserName As System.Windows.Forms.Label
	Friend WithEvents lblAuthentication As System.Windows.Forms.Label
	Friend WithEvents cbxDbFileList As System.Windows.Forms.ComboBox
	Friend WithEvents lblDbFile As System.Windows.Forms.Label
    Friend WithEvents btnTestConnection As System.Windows.Forms.Button
	Friend WithEvents rbtnWorkgroupSecurity As System.Windows.Forms.RadioButton
	Friend WithEvents btnBrowse As System.Windows.Forms.Button
    Friend WithEvents rbtnNoSecurity As System.Windows.Forms.RadioButton
    Friend WithEvents tbxMdwFile As System.Windows.Forms.TextBox
	Friend WithEvents btnBrowseMdw As System.Windows.Forms.Button
	Friend WithEvents lblMdwFile As System.Windows.Forms.Label
	Friend WithEvents rbtnDatabasePasswordSecurity As System.Windows.Forms.RadioButton
	Friend WithEvents tbxDbPassword As System.Windows.Forms.TextBox
    Friend WithEvents tbxPassword As System.Windows.Forms.TextBox
    Friend WithEvents tbxUserName As System.Windows.Forms.TextBox
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    ' End of Declarations of fields and properties

    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    'Required method for Designer support - do not modify 
    'the contents of this method with the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.gbServerInformation = New System.Windows.Forms.GroupBox()
        Me.tbxDbPassword = New System.Windows.Forms.TextBox()
        Me.rbtnDatabasePasswordSecurity = New System.Windows.Forms.RadioButton()
        Me.lblMdwFile = New System.Windows.Forms.Label()
        Me.btnBrowseMdw = New System.Windows.Forms.Button()
        Me.tbxMdwFile = New System.Windows.Forms.TextBox()
        Me.lblPassword = New System.Windows.Forms.Label()
        Me.tbxPassword = New System.Windows.Forms.TextBox()
        Me.rbtnWorkgroupSecurity = New System.Windows.Forms.RadioButton()
        Me.tbxUserName = New System.Windows.Forms.TextBox()
        Me.lblUserName = New System.Windows.Forms.Label()
        Me.btnBrowse = New System.Windows.Forms.Button()
        Me.rbtnNoSecurity = New System.Windows.Forms.RadioButton()
        Me.lblAuthentication = New System.Windows.Forms.Label()
        Me.cbxDbFileList = New System.Windows.Forms.ComboBox()
        Me.lblDbFile = New System.Windows.Forms.Label()
        Me.btnTestConnection = New System.Windows.Forms.Button()
        Me.gbServerInformation.SuspendLayout()
        Me.SuspendLayout()
        '
        'gbServerInformation
        '
        Me.gbServerInformation.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right
        Me.gbServerInformation.Controls.Add(Me.tbxDbPassword)
        Me.gbServerInformation.Controls.Add(Me.rbtnDatabasePasswordSecurity)
        Me.gbServerInformation.Controls.Add(Me.lblMdwFile)
        Me.gbServerInformation.Controls.Add(Me.btnBrowseMdw)
        Me.gbServerInformation.Controls.Add(Me.tbxMdwFile)
        Me.gbServerInformation.Controls.Add(Me.lblPassword)
        Me.gbServerInformation.Controls.Add(Me.tbxPassword)
        Me.gbServerInformation.Controls.Add(Me.rbtnWorkgroupSecurity)
        Me.gbServerInformation.Controls.Add(Me.tbxUserName)
        Me.gbServerInformation.Controls.Add(Me.lblUserName)
        Me.gbServerInformation.Controls.Add(Me.btnBrowse)
        Me.gbServerInformation.Controls.Add(Me.rbtnNoSecurity)
        Me.gbServerInformation.Controls.Add(Me.lblAuthentication)
        Me.gbServerInformation.Controls.Add(Me.cbxDbFileList)
        Me.gbServerInformation.Controls.Add(Me.lblDbFile)
        Me.gbServerInformation.Controls.Add(Me.btnTestConnection)
        Me.gbServerInformation.Location = New System.Drawing.Point(2, 8)
        Me.gbServerInformation.Margin = New System.Windows.Forms.Padding(0)
        Me.gbServerInformation.Name = "gbServerInformation"
        Me.gbServerInformation.Size = New System.Drawing.Size(595, 288)
        Me.gbServerInformation.TabIndex = 0
        Me.gbServerInformation.TabStop = False
        Me.gbServerInformation.Text = "Database Connection Information"
        '
        'tbxDbPassword
        '
        Me.tbxDbPassword.Enabled = False
        Me.tbxDbPassword.Location = New System.Drawing.Point(283, 79)
        Me.tbxDbPassword.Name = "tbxDbPassword"
        Me.tbxDbPassword.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.tbxDbPassword.Size = New System.Drawing.Size(160, 22)
        Me.tbxDbPassword.TabIndex = 7
        '
        'rbtnDatabasePasswordSecurity
        '
        Me.rbtnDatabasePasswordSecurity.AutoSize = True
        Me.rbtnDatabasePasswordSecurity.Location = New System.Drawing.Point(110, 80)
        Me.rbtnDatabasePasswordSecurity.Name = "rbtnDatabasePasswordSecurity"
        Me.rbtnDatabasePasswordSecurity.Size = New System.Drawing.Size(158, 21)
        Me.rbtnDatabasePasswordSecurity.TabIndex = 6
        Me.rbtnDatabasePasswordSecurity.Text = "Database &password:"
        '
        'lblMdwFile
        '
        Me.lblMdwFile.AutoSize = True
        Me.lblMdwFile.Enabled = False
        Me.lblMdwFile.Location = New System.Drawing.Point(136, 179)
        Me.lblMdwFile.Name = "lblMdwFile"
        Me.lblMdwFile.Size = New System.Drawing.Size(224, 17)
        Me.lblMdwFile.TabIndex = 13
        Me.lblMdwFile.Text = "Workgroup &information file (.mdw):"
        Me.lblMdwFile.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'btnBrowseMdw
        '
        Me.btnBrowseMdw.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnBrowseMdw.AutoSize = True
        Me.btnBrowseMdw.Enabled = False
        Me.btnBrowseMdw.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnBrowseMdw.Location = New System.Drawing.Point(509, 199)
        Me.btnBrowseMdw.Name = "btnBrowseMdw"
        Me.btnBrowseMdw.Size = New System.Drawing.Size(80, 26)
        Me.btnBrowseMdw.TabIndex = 15
        Me.btnBrowseMdw.Text = "Browse..."
        '
        'tbxMdwFile
        '
        Me.tbxMdwFile.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tbxMdwFile.Enabled = False
        Me.tbxMdwFile.Location = New System.Drawing.Point(183, 200)
        Me.tbxMdwFile.Name = "tbxMdwFile"
        Me.tbxMdwFile.Size = New System.Drawing.Size(320, 22)
        Me.tbxMdwFile.TabIndex = 14
        '
        'lblPassword
        '
        Me.lblPassword.AutoSize = True
        Me.lblPassword.Enabled = False
        Me.lblPassword.Location = New System.Drawing.Point(136, 154)
        Me.lblPassword.Name = "lblPassword"
        Me.lblPassword.Size = New System.Drawing.Size(146, 17)
        Me.lblPassword.TabIndex = 11
        Me.lblPassword.Text = "Workgroup pass&word:"
        '
        'tbxPassword
        '
        Me.tbxPassword.Enabled = False
        Me.tbxPassword.Location = New System.Drawing.Point(283, 154)
        Me.tbxPassword.Name = "tbxPassword"
        Me.tbxPassword.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.tbxPassword.Size = New System.Drawing.Size(160, 22)
        Me.tbxPassword.TabIndex = 12
        '
        'rbtnWorkgroupSecurity
        '
        Me.rbtnWorkgroupSecurity.AutoSize = True
        Me.rbtnWorkgroupSecurity.Location = New System.Drawing.Point(109, 107)
        Me.rbtnWorkgroupSecurity.Name = "rbtnWorkgroupSecurity"
        Me.rbtnWorkgroupSecurity.Size = New System.Drawing.Size(152, 21)
        Me.rbtnWorkgroupSecurity.TabIndex = 8
        Me.rbtnWorkgroupSecurity.Text = "Workgroup &security"
        '
        'tbxUserName
        '
        Me.tbxUserName.Enabled = False
        Me.tbxUserName.Location = New System.Drawing.Point(283, 130)
        Me.tbxUserName.Name = "tbxUserName"
        Me.tbxUserName.Size = New System.Drawing.Size(160, 22)
        Me.tbxUserName.TabIndex = 10
        '
        'lblUserName
        '
        Me.lblUserName.AutoSize = True
        Me.lblUserName.Enabled = False
        Me.lblUserName.Location = New System.Drawing.Point(136, 130)
        Me.lblUserName.Name = "lblUserName"
        Me.lblUserName.Size = New System.Drawing.Size(153, 17)
        Me.lblUserName.TabIndex = 9
        Me.lblUserName.Text = "Workgroup &user name:"
        '
        'btnBrowse
        '
        Me.btnBrowse.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnBrowse.AutoSize = True
        Me.btnBrowse.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnBrowse.Location = New System.Drawing.Point(509, 22)
        Me.btnBrowse.Name = "btnBrowse"
        Me.btnBrowse.Size = New System.Drawing.Size(80, 26)
        Me.btnBrowse.TabIndex = 3
        Me.btnBrowse.Text = "B&rowse..."
        '
        'rbtnNoSecurity
        '
        Me.rbtnNoSecurity.AutoSize = True
        Me.rbtnNoSecurity.Checked = True
        Me.rbtnNoSecurity.Location = New System.Drawing.Point(110, 55)
        Me.rbtnNoSecurity.Name = "rbtnNoSecurity"
        Me.rbtnNoSecurity.Size = New System.Drawing.Size(63, 21)
        Me.rbtnNoSecurity.TabIndex = 5
        Me.rbtnNoSecurity.TabStop = True
        Me.rbtnNoSecurity.Text = "Non&e"
        '
        'lblAuthentication
        '
        Me.lblAuthentication.AutoSize = True
        Me.lblAuthentication.Location = New System.Drawing.Point(8, 55)
        Me.lblAuthentication.Name = "lblAuthentication"
        Me.lblAuthentication.Size = New System.Drawing.Size(102, 17)
        Me.lblAuthentication.TabIndex = 4
        Me.lblAuthentication.Text = "Authentication:"
        '
        'cbxDbFileList
        '
        Me.cbxDbFileList.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cbxDbFileList.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbxDbFileList.DropDownWidth = 500
        Me.cbxDbFileList.Location = New System.Drawing.Point(106, 24)
        Me.cbxDbFileList.MaxDropDownItems = 22
        Me.cbxDbFileList.Name = "cbxDbFileList"
        Me.cbxDbFileList.Size = New System.Drawing.Size(397, 24)
        Me.cbxDbFileList.TabIndex = 2
        '
        'lblDbFile
        '
        Me.lblDbFile.AutoSize = True
        Me.lblDbFile.Location = New System.Drawing.Point(8, 27)
        Me.lblDbFile.Name = "lblDbFile"
        Me.lblDbFile.Size = New System.Drawing.Size(95, 17)
        Me.lblDbFile.TabIndex = 1
        Me.lblDbFile.Text = "&Database file:"
        '
        'btnTestConnection
        '
        Me.btnTestConnection.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.btnTestConnection.AutoSize = True
        Me.btnTestConnection.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnTestConnection.Location = New System.Drawing.Point(464, 240)
        Me.btnTestConnection.Name = "btnTestConnection"
        Me.btnTestConnection.Size = New System.Drawing.Size(125, 26)
        Me.btnTestConnection.TabIndex = 16
        Me.btnTestConnection.Text = "&Test Connection"
        '
        'ConnectionInfoAccess
        '
        Me.Controls.Add(Me.gbServerInformation)
        Me.Margin = New System.Windows.Forms.Padding(0)
        Me.Name = "ConnectionInfoAccess"
        Me.Size = New System.Drawing.Size(610, 321)
        Me.gbServerInformation.ResumeLayout(False)
        Me.gbServerInformation.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
#End Region

End Class
End Namespace
