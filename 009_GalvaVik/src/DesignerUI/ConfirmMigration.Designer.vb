Namespace DesignerUI
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ConfirmMigration
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents lblMsg1 As System.Windows.Forms.Label
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents bntCancel As System.Windows.Forms.Button
    Friend WithEvents btnHelp As System.Windows.Forms.Button
    Friend WithEvents lblMsg2 As System.Windows.Forms.Label
    Friend WithEvents lblBackup As System.Windows.Forms.Label
    Friend WithEvents cbxCreateBackup As System.Windows.Forms.CheckBox
    Friend WithEvents tbxBackupDirectory As System.Windows.Forms.TextBox
    Friend WithEvents btnBrowse As System.Windows.Forms.Button
    Friend WithEvents lblClickHelp As System.Windows.Forms.Label
    Friend WithEvents imgWarning1 As System.Windows.Forms.PictureBox
    Friend WithEvents imgWarning2 As System.Windows.Forms.PictureBox
    Friend WithEvents lblWarnNoOpenFiles As System.Windows.Forms.Label
    Friend WithEvents pnlBackup As System.Windows.Forms.Panel
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(ConfirmMigration))
        Me.lblMsg1 = New System.Windows.Forms.Label
        Me.btnOK = New System.Windows.Forms.Button
        Me.bntCancel = New System.Windows.Forms.Button
        Me.btnHelp = New System.Windows.Forms.Button
        Me.lblMsg2 = New System.Windows.Forms.Label
        Me.lblBackup = New System.Windows.Forms.Label
        Me.cbxCreateBackup = New System.Windows.Forms.CheckBox
        Me.tbxBackupDirectory = New System.Windows.Forms.TextBox
        Me.btnBrowse = New System.Windows.Forms.Button
        Me.lblClickHelp = New System.Windows.Forms.Label
        Me.imgWarning1 = New System.Windows.Forms.PictureBox
        Me.imgWarning2 = New System.Windows.Forms.PictureBox
        Me.lblWarnNoOpenFiles = New System.Windows.Forms.Label
        Me.pnlBackup = New System.Windows.Forms.Panel
        Me.pnlBackup.SuspendLayout()
        Me.SuspendLayout()
        '
        'lblMsg1
        '
        Me.lblMsg1.Location = New System.Drawing.Point(8, 16)
        Me.lblMsg1.Name = "lblMsg1"
        Me.lblMsg1.Size = New System.Drawing.Size(520, 56)
        Me.lblMsg1.TabIndex = 0
        '
        'btnOK
        '
        Me.btnOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.btnOK.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnOK.Location = New System.Drawing.Point(280, 152)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.TabIndex = 7
        Me.btnOK.Text = "Migrate"
        '
        'bntCancel
        '
        Me.bntCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.bntCancel.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.bntCancel.Location = New System.Drawing.Point(360, 152)
        Me.bntCancel.Name = "bntCancel"
        Me.bntCancel.TabIndex = 8
        Me.bntCancel.Text = "Cancel"
        '
        'btnHelp
        '
        Me.btnHelp.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnHelp.Location = New System.Drawing.Point(440, 152)
        Me.btnHelp.Name = "btnHelp"
        Me.btnHelp.TabIndex = 9
        Me.btnHelp.Text = "Help"
        '
        'lblMsg2
        '
        Me.lblMsg2.Location = New System.Drawing.Point(8, 80)
        Me.lblMsg2.Name = "lblMsg2"
        Me.lblMsg2.Size = New System.Drawing.Size(520, 88)
        Me.lblMsg2.TabIndex = 1
        '
        'lblBackup
        '
        Me.lblBackup.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblBackup.Location = New System.Drawing.Point(24, 0)
        Me.lblBackup.Name = "lblBackup"
        Me.lblBackup.Size = New System.Drawing.Size(480, 23)
        Me.lblBackup.TabIndex = 2
        Me.lblBackup.Text = "You may wish to create a backup copy of your application before migrating."
        '
        'cbxCreateBackup
        '
        Me.cbxCreateBackup.Checked = True
        Me.cbxCreateBackup.CheckState = System.Windows.Forms.CheckState.Checked
        Me.cbxCreateBackup.Location = New System.Drawing.Point(24, 24)
        Me.cbxCreateBackup.Name = "cbxCreateBackup"
        Me.cbxCreateBackup.Size = New System.Drawing.Size(496, 24)
        Me.cbxCreateBackup.TabIndex = 3
        Me.cbxCreateBackup.Text = "Yes, create a backup copy of my application in the following folder"
        '
        'tbxBackupDirectory
        '
        Me.tbxBackupDirectory.Location = New System.Drawing.Point(24, 56)
        Me.tbxBackupDirectory.Name = "tbxBackupDirectory"
        Me.tbxBackupDirectory.Size = New System.Drawing.Size(408, 20)
        Me.tbxBackupDirectory.TabIndex = 4
        Me.tbxBackupDirectory.Text = ""
        '
        'btnBrowse
        '
        Me.btnBrowse.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnBrowse.Location = New System.Drawing.Point(440, 56)
        Me.btnBrowse.Name = "btnBrowse"
        Me.btnBrowse.TabIndex = 5
        Me.btnBrowse.Text = "B&rowse..."
        '
        'lblClickHelp
        '
        Me.lblClickHelp.Location = New System.Drawing.Point(24, 128)
        Me.lblClickHelp.Name = "lblClickHelp"
        Me.lblClickHelp.Size = New System.Drawing.Size(472, 23)
        Me.lblClickHelp.TabIndex = 6
        Me.lblClickHelp.Text = "Click Help for more information on migrating your application."
        '
        'imgWarning1
        '
        Me.imgWarning1.Image = CType(resources.GetObject("imgWarning1.Image"), System.Drawing.Image)
        Me.imgWarning1.Location = New System.Drawing.Point(0, 0)
        Me.imgWarning1.Name = "imgWarning1"
        Me.imgWarning1.Size = New System.Drawing.Size(16, 16)
        Me.imgWarning1.TabIndex = 10
        Me.imgWarning1.TabStop = False
        '
        'imgWarning2
        '
        Me.imgWarning2.Image = CType(resources.GetObject("imgWarning2.Image"), System.Drawing.Image)
        Me.imgWarning2.Location = New System.Drawing.Point(0, 88)
        Me.imgWarning2.Name = "imgWarning2"
        Me.imgWarning2.Size = New System.Drawing.Size(16, 16)
        Me.imgWarning2.TabIndex = 12
        Me.imgWarning2.TabStop = False
        '
        'lblWarnNoOpenFiles
        '
        Me.lblWarnNoOpenFiles.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblWarnNoOpenFiles.Location = New System.Drawing.Point(24, 88)
        Me.lblWarnNoOpenFiles.Name = "lblWarnNoOpenFiles"
        Me.lblWarnNoOpenFiles.Size = New System.Drawing.Size(480, 32)
        Me.lblWarnNoOpenFiles.TabIndex = 11
        Me.lblWarnNoOpenFiles.Text = "Please make sure no other applications are accessing any of the application's fil" & _
            "es or directories."
        '
        'pnlBackup
        '
        Me.pnlBackup.Controls.Add(Me.cbxCreateBackup)
        Me.pnlBackup.Controls.Add(Me.btnHelp)
        Me.pnlBackup.Controls.Add(Me.lblBackup)
        Me.pnlBackup.Controls.Add(Me.lblClickHelp)
        Me.pnlBackup.Controls.Add(Me.bntCancel)
        Me.pnlBackup.Controls.Add(Me.btnOK)
        Me.pnlBackup.Controls.Add(Me.tbxBackupDirectory)
        Me.pnlBackup.Controls.Add(Me.btnBrowse)
        Me.pnlBackup.Controls.Add(Me.imgWarning1)
        Me.pnlBackup.Controls.Add(Me.imgWarning2)
        Me.pnlBackup.Controls.Add(Me.lblWarnNoOpenFiles)
        Me.pnlBackup.Location = New System.Drawing.Point(8, 170)
        Me.pnlBackup.Name = "pnlBackup"
        Me.pnlBackup.Size = New System.Drawing.Size(520, 182)
        Me.pnlBackup.TabIndex = 13
        '
        'ConfirmMigration
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(530, 356)
        Me.ControlBox = False
        Me.Controls.Add(Me.pnlBackup)
        Me.Controls.Add(Me.lblMsg2)
        Me.Controls.Add(Me.lblMsg1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.HelpButton = True
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "ConfirmMigration"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Confirm Application Migration"
        Me.pnlBackup.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
End Namespace
