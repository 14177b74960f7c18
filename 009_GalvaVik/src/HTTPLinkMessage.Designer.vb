Partial Class HttpLinkMessage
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

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Friend WithEvents lblMessage As System.Windows.Forms.Label
    Friend WithEvents lnkInstall As System.Windows.Forms.LinkLabel
    Friend WithEvents btn2 As System.Windows.Forms.Button
    Friend WithEvents lnkInstall2 As System.Windows.Forms.LinkLabel
    Friend WithEvents btn1 As System.Windows.Forms.Button
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(HttpLinkMessage))
        Me.lblMessage = New System.Windows.Forms.Label
        Me.lnkInstall = New System.Windows.Forms.LinkLabel
        Me.btn1 = New System.Windows.Forms.Button
        Me.btn2 = New System.Windows.Forms.Button
        Me.lnkInstall2 = New System.Windows.Forms.LinkLabel
        Me.SuspendLayout()
        '
        'lblMessage
        '
        Me.lblMessage.Location = New System.Drawing.Point(8, 8)
        Me.lblMessage.Name = "lblMessage"
        Me.lblMessage.Size = New System.Drawing.Size(495, 64)
        Me.lblMessage.TabIndex = 0
        Me.lblMessage.Text = "To generate a deployment project, you must install the ""Web Deployment Projects"" " & _
            "add-in for Visual Studio .NET 2005. This add-in may be downloaded at:"
        '
        'lnkInstall
        '
        Me.lnkInstall.AutoSize = True
        Me.lnkInstall.Location = New System.Drawing.Point(20, 89)
        Me.lnkInstall.Name = "lnkInstall"
        Me.lnkInstall.Size = New System.Drawing.Size(272, 13)
        Me.lnkInstall.TabIndex = 1
        Me.lnkInstall.TabStop = True
        Me.lnkInstall.Text = "http://msdn.microsoft.com/en-us/library/aa479568.aspx"
        '
        'btn1
        '
        Me.btn1.AutoSize = True
        Me.btn1.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.btn1.Location = New System.Drawing.Point(210, 127)
        Me.btn1.Name = "btn1"
        Me.btn1.Size = New System.Drawing.Size(75, 23)
        Me.btn1.TabIndex = 2
        Me.btn1.Text = "OK"
        '
        'btn2
        '
        Me.btn2.AutoSize = True
        Me.btn2.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btn2.Location = New System.Drawing.Point(291, 127)
        Me.btn2.Name = "btn2"
        Me.btn2.Size = New System.Drawing.Size(75, 23)
        Me.btn2.TabIndex = 3
        Me.btn2.Text = "&Cancel"
        Me.btn2.UseVisualStyleBackColor = True
        '
        'lnkInstall2
        '
        Me.lnkInstall2.AutoSize = True
        Me.lnkInstall2.Location = New System.Drawing.Point(20, 107)
        Me.lnkInstall2.Name = "lnkInstall2"
        Me.lnkInstall2.Size = New System.Drawing.Size(272, 13)
        Me.lnkInstall2.TabIndex = 1
        Me.lnkInstall2.TabStop = True
        Me.lnkInstall2.Text = "http://msdn.microsoft.com/en-us/library/aa479568.aspx"
        '
        'HttpLinkMessage
        '
        Me.AcceptButton = Me.btn1
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.AutoSize = True
        Me.ClientSize = New System.Drawing.Size(607, 162)
        Me.Controls.Add(Me.btn2)
        Me.Controls.Add(Me.btn1)
        Me.Controls.Add(Me.lnkInstall2)
        Me.Controls.Add(Me.lnkInstall)
        Me.Controls.Add(Me.lblMessage)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "HttpLinkMessage"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Install Web Deployment Project"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
