<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SharePointDeploy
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
        Me.tbxInstallPath = New System.Windows.Forms.TextBox
        Me.lblInstallPath = New System.Windows.Forms.Label
        Me.lblSharePointPath = New System.Windows.Forms.Label
        Me.tbxSharepointPath = New System.Windows.Forms.TextBox
        Me.btnReset = New System.Windows.Forms.Button
        Me.btnOK = New System.Windows.Forms.Button
        Me.btnBrowseInstall = New System.Windows.Forms.Button
        Me.btnBrowseSP = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'tbxInstallPath
        '
        Me.tbxInstallPath.Location = New System.Drawing.Point(98, 26)
        Me.tbxInstallPath.Name = "tbxInstallPath"
        Me.tbxInstallPath.Size = New System.Drawing.Size(306, 20)
        Me.tbxInstallPath.TabIndex = 0
        '
        'lblInstallPath
        '
        Me.lblInstallPath.AutoSize = True
        Me.lblInstallPath.Location = New System.Drawing.Point(21, 29)
        Me.lblInstallPath.Name = "lblInstallPath"
        Me.lblInstallPath.Size = New System.Drawing.Size(71, 13)
        Me.lblInstallPath.TabIndex = 1
        Me.lblInstallPath.Text = "Installed Path"
        '
        'lblSharePointPath
        '
        Me.lblSharePointPath.AutoSize = True
        Me.lblSharePointPath.Location = New System.Drawing.Point(8, 74)
        Me.lblSharePointPath.Name = "lblSharePointPath"
        Me.lblSharePointPath.Size = New System.Drawing.Size(84, 13)
        Me.lblSharePointPath.TabIndex = 3
        Me.lblSharePointPath.Text = "SharePoint Path"
        '
        'tbxSharepointPath
        '
        Me.tbxSharepointPath.Location = New System.Drawing.Point(98, 71)
        Me.tbxSharepointPath.Name = "tbxSharepointPath"
        Me.tbxSharepointPath.Size = New System.Drawing.Size(306, 20)
        Me.tbxSharepointPath.TabIndex = 2
        '
        'btnReset
        '
        Me.btnReset.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnReset.Location = New System.Drawing.Point(129, 333)
        Me.btnReset.Name = "btnReset"
        Me.btnReset.Size = New System.Drawing.Size(72, 23)
        Me.btnReset.TabIndex = 21
        Me.btnReset.Text = "Reset"
        '
        'btnOK
        '
        Me.btnOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.btnOK.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnOK.Location = New System.Drawing.Point(246, 333)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(72, 23)
        Me.btnOK.TabIndex = 22
        Me.btnOK.Text = "OK"
        '
        'btnBrowseInstall
        '
        Me.btnBrowseInstall.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnBrowseInstall.Location = New System.Drawing.Point(410, 26)
        Me.btnBrowseInstall.Name = "btnBrowseInstall"
        Me.btnBrowseInstall.Size = New System.Drawing.Size(24, 20)
        Me.btnBrowseInstall.TabIndex = 23
        Me.btnBrowseInstall.Text = "..."
        Me.btnBrowseInstall.Visible = False
        '
        'btnBrowseSP
        '
        Me.btnBrowseSP.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnBrowseSP.Location = New System.Drawing.Point(410, 72)
        Me.btnBrowseSP.Name = "btnBrowseSP"
        Me.btnBrowseSP.Size = New System.Drawing.Size(24, 20)
        Me.btnBrowseSP.TabIndex = 24
        Me.btnBrowseSP.Text = "..."
        Me.btnBrowseSP.Visible = False
        '
        'SharePointDeploy
        '
        Me.AcceptButton = Me.btnOK
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
        Me.ClientSize = New System.Drawing.Size(446, 390)
        Me.ControlBox = False
        Me.Controls.Add(Me.btnBrowseSP)
        Me.Controls.Add(Me.btnBrowseInstall)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.btnReset)
        Me.Controls.Add(Me.lblSharePointPath)
        Me.Controls.Add(Me.tbxSharepointPath)
        Me.Controls.Add(Me.lblInstallPath)
        Me.Controls.Add(Me.tbxInstallPath)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "SharePointDeploy"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Deploy to SharePoint"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents tbxInstallPath As System.Windows.Forms.TextBox
    Friend WithEvents lblInstallPath As System.Windows.Forms.Label
    Friend WithEvents lblSharePointPath As System.Windows.Forms.Label
    Friend WithEvents tbxSharepointPath As System.Windows.Forms.TextBox
    Friend WithEvents btnReset As System.Windows.Forms.Button
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents btnBrowseInstall As System.Windows.Forms.Button
    Friend WithEvents btnBrowseSP As System.Windows.Forms.Button
End Class
