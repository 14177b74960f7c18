Namespace DesignerUI
Partial Friend Class AspNetRegDialog
    Inherits System.Windows.Forms.Form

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
    Friend WithEvents lblInstructions As System.Windows.Forms.Label
    Friend WithEvents lblInstructions2 As System.Windows.Forms.Label
    Friend WithEvents cbxUninstall As System.Windows.Forms.CheckBox
    Friend WithEvents cbxInstall As System.Windows.Forms.CheckBox
    Friend WithEvents cbxScripts As System.Windows.Forms.CheckBox
	Friend WithEvents btnOk As System.Windows.Forms.Button
	Friend WithEvents btnCancel As System.Windows.Forms.Button
	Friend WithEvents btnHelp As System.Windows.Forms.Button
	Friend WithEvents Label2 As System.Windows.Forms.Label
    <System.Diagnostics.DebuggerStepThrough()> _
        Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(AspNetRegDialog))
        Me.lblInstructions = New System.Windows.Forms.Label
        Me.lblInstructions2 = New System.Windows.Forms.Label
        Me.cbxUninstall = New System.Windows.Forms.CheckBox
        Me.cbxInstall = New System.Windows.Forms.CheckBox
        Me.cbxScripts = New System.Windows.Forms.CheckBox
        Me.btnOk = New System.Windows.Forms.Button
        Me.btnCancel = New System.Windows.Forms.Button
        Me.btnHelp = New System.Windows.Forms.Button
        Me.Label2 = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'lblInstructions
        '
        Me.lblInstructions.Location = New System.Drawing.Point(16, 16)
        Me.lblInstructions.Name = "lblInstructions"
        Me.lblInstructions.Size = New System.Drawing.Size(496, 48)
        Me.lblInstructions.TabIndex = 0
        Me.lblInstructions.Text = resources.GetString("lblInstructions.Text")
        '
        'lblInstructions2
        '
        Me.lblInstructions2.Location = New System.Drawing.Point(16, 72)
        Me.lblInstructions2.Name = "lblInstructions2"
        Me.lblInstructions2.Size = New System.Drawing.Size(496, 56)
        Me.lblInstructions2.TabIndex = 1
        Me.lblInstructions2.Text = resources.GetString("lblInstructions2.Text")
        '
        'cbxUninstall
        '
        Me.cbxUninstall.Checked = True
        Me.cbxUninstall.CheckState = System.Windows.Forms.CheckState.Checked
        Me.cbxUninstall.Location = New System.Drawing.Point(40, 25)
        Me.cbxUninstall.Name = "cbxUninstall"
        Me.cbxUninstall.Size = New System.Drawing.Size(432, 32)
        Me.cbxUninstall.TabIndex = 2
        Me.cbxUninstall.Text = "&Unregister ASP.NET 2.0"
        '
        'cbxInstall
        '
        Me.cbxInstall.Checked = True
        Me.cbxInstall.CheckState = System.Windows.Forms.CheckState.Checked
        Me.cbxInstall.Location = New System.Drawing.Point(40, 57)
        Me.cbxInstall.Name = "cbxInstall"
        Me.cbxInstall.Size = New System.Drawing.Size(432, 32)
        Me.cbxInstall.TabIndex = 3
        Me.cbxInstall.Text = "&Register ASP.NET 2.0"
        '
        'cbxScripts
        '
        Me.cbxScripts.Checked = True
        Me.cbxScripts.CheckState = System.Windows.Forms.CheckState.Checked
        Me.cbxScripts.Location = New System.Drawing.Point(40, 89)
        Me.cbxScripts.Name = "cbxScripts"
        Me.cbxScripts.Size = New System.Drawing.Size(432, 32)
        Me.cbxScripts.TabIndex = 4
        Me.cbxScripts.Text = "Install the &client side scripts for ASP.NET 2.0"
        '
        'btnOk
        '
        Me.btnOk.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.btnOk.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnOk.Location = New System.Drawing.Point(264, 135)
        Me.btnOk.Name = "btnOk"
        Me.btnOk.Size = New System.Drawing.Size(75, 23)
        Me.btnOk.TabIndex = 5
        Me.btnOk.Text = "OK"
        '
        'btnCancel
        '
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnCancel.Location = New System.Drawing.Point(344, 135)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(75, 23)
        Me.btnCancel.TabIndex = 6
        Me.btnCancel.Text = "Cancel"
        '
        'btnHelp
        '
        Me.btnHelp.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnHelp.Location = New System.Drawing.Point(424, 135)
        Me.btnHelp.Name = "btnHelp"
        Me.btnHelp.Size = New System.Drawing.Size(75, 23)
        Me.btnHelp.TabIndex = 7
        Me.btnHelp.Text = "Help"
        '
        'Label2
        '
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(16, 10)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(488, 23)
        Me.Label2.TabIndex = 11
        Me.Label2.Text = "Registration Options:"
        '
        'AspNetRegDialog
        '
        Me.AcceptButton = Me.btnOk
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(514, 165)
        Me.Controls.Add(Me.cbxScripts)
        Me.Controls.Add(Me.cbxInstall)
        Me.Controls.Add(Me.cbxUninstall)
        Me.Controls.Add(Me.btnHelp)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnOk)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "AspNetRegDialog"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Register ASP.NET with Microsoft IIS"
        Me.ResumeLayout(False)

    End Sub

End Class
End Namespace
