Namespace DesignerUI
Partial Friend Class ConnectionInfoSqlServerCE
    Inherits GalvaVik.DesignerUI.BaseConnectionInfoControl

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
   Friend WithEvents gbServerInformation As System.Windows.Forms.GroupBox
   Friend WithEvents lblAuthentication As System.Windows.Forms.Label
   Friend WithEvents cbxDbFileList As System.Windows.Forms.ComboBox
   Friend WithEvents lblDbFile As System.Windows.Forms.Label
   Friend WithEvents btnTestConnection As System.Windows.Forms.Button
    Friend WithEvents btnBrowse As System.Windows.Forms.Button
    Friend WithEvents rbtnNoSecurity As System.Windows.Forms.RadioButton
    Friend WithEvents rbtnDatabasePasswordSecurity As System.Windows.Forms.RadioButton
    Friend WithEvents tbxDbPassword As System.Windows.Forms.TextBox
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.gbServerInformation = New System.Windows.Forms.GroupBox
        Me.tbxDbPassword = New System.Windows.Forms.TextBox
        Me.rbtnDatabasePasswordSecurity = New System.Windows.Forms.RadioButton
        Me.btnBrowse = New System.Windows.Forms.Button
        Me.rbtnNoSecurity = New System.Windows.Forms.RadioButton
        Me.lblAuthentication = New System.Windows.Forms.Label
        Me.cbxDbFileList = New System.Windows.Forms.ComboBox
        Me.lblDbFile = New System.Windows.Forms.Label
        Me.btnTestConnection = New System.Windows.Forms.Button
        Me.gbServerInformation.SuspendLayout()
        Me.SuspendLayout()
        '
        'gbServerInformation
        '
        Me.gbServerInformation.AutoSize = True
        Me.gbServerInformation.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gbServerInformation.Controls.Add(Me.tbxDbPassword)
        Me.gbServerInformation.Controls.Add(Me.rbtnDatabasePasswordSecurity)
        Me.gbServerInformation.Controls.Add(Me.btnBrowse)
        Me.gbServerInformation.Controls.Add(Me.rbtnNoSecurity)
        Me.gbServerInformation.Controls.Add(Me.lblAuthentication)
        Me.gbServerInformation.Controls.Add(Me.cbxDbFileList)
        Me.gbServerInformation.Controls.Add(Me.lblDbFile)
        Me.gbServerInformation.Controls.Add(Me.btnTestConnection)
        Me.gbServerInformation.Location = New System.Drawing.Point(2, 8)
        Me.gbServerInformation.Margin = New System.Windows.Forms.Padding(0)
        Me.gbServerInformation.Name = "gbServerInformation"
        Me.gbServerInformation.Size = New System.Drawing.Size(595, 160)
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
        Me.btnTestConnection.Location = New System.Drawing.Point(464, 115)
        Me.btnTestConnection.Name = "btnTestConnection"
        Me.btnTestConnection.Size = New System.Drawing.Size(125, 26)
        Me.btnTestConnection.TabIndex = 16
        Me.btnTestConnection.Text = "&Test Connection"
        '
        'ConnectionInfoSqlServerCE
        '
        Me.Controls.Add(Me.gbServerInformation)
        Me.Margin = New System.Windows.Forms.Padding(0)
        Me.Name = "ConnectionInfoSqlServerCE"
        Me.Size = New System.Drawing.Size(610, 321)
        Me.gbServerInformation.ResumeLayout(False)
        Me.gbServerInformation.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

End Class

End Namespace
