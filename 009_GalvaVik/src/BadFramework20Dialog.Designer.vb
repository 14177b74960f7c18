Partial Class BadFramework20Dialog
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Friend WithEvents lblMsg As System.Windows.Forms.Label
    Friend WithEvents lnkMsg As System.Windows.Forms.LinkLabel
    Friend WithEvents btnOK As System.Windows.Forms.Button
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(BadFramework20Dialog))
        Me.lblMsg = New System.Windows.Forms.Label
        Me.lnkMsg = New System.Windows.Forms.LinkLabel
        Me.btnOK = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'lblMsg
        '
        Me.lblMsg.Location = New System.Drawing.Point(16, 8)
        Me.lblMsg.Name = "lblMsg"
        Me.lblMsg.Size = New System.Drawing.Size(536, 48)
        Me.lblMsg.TabIndex = 0
        Me.lblMsg.Text = "Your system does not appear to have the final released version of the .NET 2.0 fr" & _
            "amework installed.  This is required in order to build applications for the .NET" & _
            " 2.0 framework.  Please download and install the latest .NET 2.0 framework from M" & _
            "icrosoft."
        '
        'lnkMsg
        '
        Me.lnkMsg.Location = New System.Drawing.Point(16, 56)
        Me.lnkMsg.Name = "lnkMsg"
        Me.lnkMsg.Size = New System.Drawing.Size(536, 24)
        Me.lnkMsg.TabIndex = 1
        Me.lnkMsg.TabStop = True
        Me.lnkMsg.Text = "http://msdn.microsoft.com/netframework/downloads/updates/default.aspx"
        '
        'btnOK
        '
        Me.btnOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.btnOK.Location = New System.Drawing.Point(232, 80)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.TabIndex = 2
        Me.btnOK.Text = "OK"
        '
        'BadFramework20Dialog
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(552, 110)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.lnkMsg)
        Me.Controls.Add(Me.lblMsg)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "BadFramework20Dialog"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Incorrect version of NET 2.0 Framework"
        Me.ResumeLayout(False)

    End Sub

End Class
