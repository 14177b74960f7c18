Partial Class SourceControl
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

    Friend WithEvents btnHelp As System.Windows.Forms.Button
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(SourceControl))
        Me.rbnAlert = New System.Windows.Forms.RadioButton
        Me.rbnOverwrite = New System.Windows.Forms.RadioButton
        Me.gbxFileHandling = New System.Windows.Forms.GroupBox
        Me.btnOK = New System.Windows.Forms.Button
        Me.bntCancel = New System.Windows.Forms.Button
        Me.btnHelp = New System.Windows.Forms.Button
        Me.gbxFileHandling.SuspendLayout()
        Me.SuspendLayout()
        '
        'rbnAlert
        '
        Me.rbnAlert.AutoSize = True
        Me.rbnAlert.Location = New System.Drawing.Point(6, 19)
        Me.rbnAlert.Name = "rbnAlert"
        Me.rbnAlert.Size = New System.Drawing.Size(233, 17)
        Me.rbnAlert.TabIndex = 1
        Me.rbnAlert.TabStop = True
        Me.rbnAlert.Text = "&Alert you when files need to be checked out"
        Me.rbnAlert.UseVisualStyleBackColor = True
        '
        'rbnOverwrite
        '
        Me.rbnOverwrite.AutoSize = True
        Me.rbnOverwrite.Location = New System.Drawing.Point(6, 42)
        Me.rbnOverwrite.Name = "rbnOverwrite"
        Me.rbnOverwrite.Size = New System.Drawing.Size(208, 17)
        Me.rbnOverwrite.TabIndex = 2
        Me.rbnOverwrite.TabStop = True
        Me.rbnOverwrite.Text = "&Overwrite read-only files without asking"
        Me.rbnOverwrite.UseVisualStyleBackColor = True
        '
        'gbxFileHandling
        '
        Me.gbxFileHandling.Controls.Add(Me.rbnAlert)
        Me.gbxFileHandling.Controls.Add(Me.rbnOverwrite)
        Me.gbxFileHandling.Location = New System.Drawing.Point(12, 12)
        Me.gbxFileHandling.Name = "gbxFileHandling"
        Me.gbxFileHandling.Size = New System.Drawing.Size(259, 72)
        Me.gbxFileHandling.TabIndex = 3
        Me.gbxFileHandling.TabStop = False
        Me.gbxFileHandling.Text = "File Handling"
        '
        'btnOK
        '
        Me.btnOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.btnOK.Location = New System.Drawing.Point(34, 93)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(75, 23)
        Me.btnOK.TabIndex = 4
        Me.btnOK.Text = "OK"
        Me.btnOK.UseVisualStyleBackColor = True
        '
        'bntCancel
        '
        Me.bntCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.bntCancel.Location = New System.Drawing.Point(115, 93)
        Me.bntCancel.Name = "bntCancel"
        Me.bntCancel.Size = New System.Drawing.Size(75, 23)
        Me.bntCancel.TabIndex = 5
        Me.bntCancel.Text = "Cancel"
        Me.bntCancel.UseVisualStyleBackColor = True
        '
        'btnHelp
        '
        Me.btnHelp.Location = New System.Drawing.Point(196, 93)
        Me.btnHelp.Name = "btnHelp"
        Me.btnHelp.Size = New System.Drawing.Size(75, 23)
        Me.btnHelp.TabIndex = 6
        Me.btnHelp.Text = "Help"
        Me.btnHelp.UseVisualStyleBackColor = True
        '
        'SourceControl
        '
        Me.AcceptButton = Me.btnOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.bntCancel
        Me.ClientSize = New System.Drawing.Size(292, 128)
        Me.Controls.Add(Me.btnHelp)
        Me.Controls.Add(Me.bntCancel)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.gbxFileHandling)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "SourceControl"
        Me.ShowInTaskbar = False
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Source Control"
        Me.gbxFileHandling.ResumeLayout(False)
        Me.gbxFileHandling.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents rbnAlert As System.Windows.Forms.RadioButton
    Friend WithEvents rbnOverwrite As System.Windows.Forms.RadioButton
    Friend WithEvents gbxFileHandling As System.Windows.Forms.GroupBox
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents bntCancel As System.Windows.Forms.Button
End Class
