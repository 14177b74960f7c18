Namespace DesignerUI

    Partial Class DebugDialog

        ' Form overrides dispose to clean up the component list.
        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
            MyBase.Dispose(disposing)
        End Sub

        ' Required by the Windows Form Designer
        Private components As System.ComponentModel.IContainer

        ' NOTE: The following procedure is required by the Windows Form Designer
        ' It can be modified using the Windows Form Designer.  
        ' Do not modify it using the code editor.
        Friend WithEvents lblLog As System.Windows.Forms.Label
        Friend WithEvents lblTrace As System.Windows.Forms.Label
        Friend WithEvents btnAllUsers As System.Windows.Forms.RadioButton
        Friend WithEvents btnLocalUsers As System.Windows.Forms.RadioButton
        Friend WithEvents chkLog As System.Windows.Forms.CheckBox
        Friend WithEvents chkTrace As System.Windows.Forms.CheckBox
        Friend WithEvents btnOK As System.Windows.Forms.Button
        Friend WithEvents btnCancel As System.Windows.Forms.Button
        Friend WithEvents btnHelp As System.Windows.Forms.Button
        Friend WithEvents pnlDebug As System.Windows.Forms.Panel

        <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
            Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(DebugDialog))
            Me.pnlDebug = New System.Windows.Forms.Panel
            Me.btnOK = New System.Windows.Forms.Button
            Me.btnCancel = New System.Windows.Forms.Button
            Me.btnHelp = New System.Windows.Forms.Button
            Me.lblLog = New System.Windows.Forms.Label
            Me.lblTrace = New System.Windows.Forms.Label
            Me.btnAllUsers = New System.Windows.Forms.RadioButton
            Me.btnLocalUsers = New System.Windows.Forms.RadioButton
            Me.chkLog = New System.Windows.Forms.CheckBox
            Me.chkTrace = New System.Windows.Forms.CheckBox
            Me.pnlDebug.SuspendLayout()
            Me.SuspendLayout()
            '
            'pnlDebug
            '
            Me.pnlDebug.Controls.Add(Me.btnOK)
            Me.pnlDebug.Controls.Add(Me.btnCancel)
            Me.pnlDebug.Controls.Add(Me.btnHelp)
            Me.pnlDebug.Controls.Add(Me.lblLog)
            Me.pnlDebug.Controls.Add(Me.lblTrace)
            Me.pnlDebug.Controls.Add(Me.btnAllUsers)
            Me.pnlDebug.Controls.Add(Me.btnLocalUsers)
            Me.pnlDebug.Controls.Add(Me.chkLog)
            Me.pnlDebug.Controls.Add(Me.chkTrace)
            Me.pnlDebug.Location = New System.Drawing.Point(0, 0)
            Me.pnlDebug.Name = "pnlDebug"
            Me.pnlDebug.Size = New System.Drawing.Size(416, 192)
            Me.pnlDebug.TabIndex = 30
            '
            'btnOK
            '
            Me.btnOK.FlatStyle = System.Windows.Forms.FlatStyle.System
            Me.btnOK.Location = New System.Drawing.Point(168, 156)
            Me.btnOK.Name = "btnOK"
            Me.btnOK.TabIndex = 30
            Me.btnOK.Text = "OK"
            '
            'btnCancel
            '
            Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
            Me.btnCancel.FlatStyle = System.Windows.Forms.FlatStyle.System
            Me.btnCancel.Location = New System.Drawing.Point(248, 156)
            Me.btnCancel.Name = "btnCancel"
            Me.btnCancel.TabIndex = 31
            Me.btnCancel.Text = "Cancel"
            '
            'btnHelp
            '
            Me.btnHelp.FlatStyle = System.Windows.Forms.FlatStyle.System
            Me.btnHelp.Location = New System.Drawing.Point(328, 156)
            Me.btnHelp.Name = "btnHelp"
            Me.btnHelp.TabIndex = 32
            Me.btnHelp.Text = "Help"
            '
            'lblLog
            '
            Me.lblLog.Location = New System.Drawing.Point(24, 132)
            Me.lblLog.Name = "lblLog"
            Me.lblLog.Size = New System.Drawing.Size(388, 16)
            Me.lblLog.TabIndex = 17
            Me.lblLog.Text = "Log database commands and exceptions to the Windows Event Viewer log."
            '
            'lblTrace
            '
            Me.lblTrace.Location = New System.Drawing.Point(24, 28)
            Me.lblTrace.Name = "lblTrace"
            Me.lblTrace.Size = New System.Drawing.Size(392, 32)
            Me.lblTrace.TabIndex = 16
            Me.lblTrace.Text = "Displays diagnostic information at the bottom of the web page including database " & _
            "queries, .NET events, session variables and performance statistics."
            '
            'btnAllUsers
            '
            Me.btnAllUsers.Location = New System.Drawing.Point(32, 84)
            Me.btnAllUsers.Name = "btnAllUsers"
            Me.btnAllUsers.Size = New System.Drawing.Size(144, 16)
            Me.btnAllUsers.TabIndex = 15
            Me.btnAllUsers.Text = "Local and &remote users"
            '
            'btnLocalUsers
            '
            Me.btnLocalUsers.Location = New System.Drawing.Point(32, 64)
            Me.btnLocalUsers.Name = "btnLocalUsers"
            Me.btnLocalUsers.Size = New System.Drawing.Size(144, 16)
            Me.btnLocalUsers.TabIndex = 14
            Me.btnLocalUsers.Text = "&Local users only"
            '
            'chkLog
            '
            Me.chkLog.CheckAlign = System.Drawing.ContentAlignment.TopLeft
            Me.chkLog.Location = New System.Drawing.Point(8, 108)
            Me.chkLog.Name = "chkLog"
            Me.chkLog.Size = New System.Drawing.Size(160, 24)
            Me.chkLog.TabIndex = 13
            Me.chkLog.Text = "&Event logging"
            Me.chkLog.TextAlign = System.Drawing.ContentAlignment.TopLeft
            '
            'chkTrace
            '
            Me.chkTrace.CheckAlign = System.Drawing.ContentAlignment.TopLeft
            Me.chkTrace.ImageAlign = System.Drawing.ContentAlignment.TopLeft
            Me.chkTrace.Location = New System.Drawing.Point(8, 8)
            Me.chkTrace.Name = "chkTrace"
            Me.chkTrace.Size = New System.Drawing.Size(160, 24)
            Me.chkTrace.TabIndex = 12
            Me.chkTrace.Text = "&Application-level tracing"
            Me.chkTrace.TextAlign = System.Drawing.ContentAlignment.TopLeft
            '
            'DebugDialog
            '
            Me.AcceptButton = Me.btnOK
            Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
            Me.CancelButton = Me.btnCancel
            Me.ClientSize = New System.Drawing.Size(418, 192)
            Me.Controls.Add(Me.pnlDebug)
            Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
            Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
            Me.MaximizeBox = False
            Me.MinimizeBox = False
            Me.Name = "DebugDialog"
            Me.ShowInTaskbar = False
            Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
            Me.Text = "Tracing and Event Logging"
            Me.pnlDebug.ResumeLayout(False)
            Me.ResumeLayout(False)

        End Sub

    End Class

End Namespace
