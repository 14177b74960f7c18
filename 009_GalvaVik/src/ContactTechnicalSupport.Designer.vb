Partial Class ContactTechnicalSupport
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents lblMessage As System.Windows.Forms.Label
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents lnkSupport As System.Windows.Forms.LinkLabel
    Friend WithEvents lblEngineeringMsg As System.Windows.Forms.Label

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(ContactTechnicalSupport))
        Me.lblMessage = New System.Windows.Forms.Label
        Me.lnkSupport = New System.Windows.Forms.LinkLabel
        Me.btnOK = New System.Windows.Forms.Button
        Me.lblEngineeringMsg = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'lblMessage
        '
        Me.lblMessage.Location = New System.Drawing.Point(16, 40)
        Me.lblMessage.Name = "lblMessage"
        Me.lblMessage.Size = New System.Drawing.Size(480, 24)
        Me.lblMessage.TabIndex = 0
        Me.lblMessage.Text = "If you need immediate assistance, please contact "
        '
        'lnkSupport
        '
        Me.lnkSupport.Location = New System.Drawing.Point(262, 40)
        Me.lnkSupport.Name = "lnkSupport"
        Me.lnkSupport.Size = New System.Drawing.Size(192, 23)
        Me.lnkSupport.TabIndex = 1
        Me.lnkSupport.TabStop = True
        Me.lnkSupport.Text = "Northwind Technical Support."
        '
        'btnOK
        '
        Me.btnOK.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnOK.Location = New System.Drawing.Point(219, 64)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.TabIndex = 2
        Me.btnOK.Text = "OK"
        '
        'lblEngineeringMsg
        '
        Me.lblEngineeringMsg.Location = New System.Drawing.Point(16, 8)
        Me.lblEngineeringMsg.Name = "lblEngineeringMsg"
        Me.lblEngineeringMsg.Size = New System.Drawing.Size(480, 32)
        Me.lblEngineeringMsg.TabIndex = 3
        Me.lblEngineeringMsg.Text = "Thank you for reporting this error.  Northwind Technical Support does NOT monitor" & _
            " these messages. The engineering team reviews these messages in aggregate at var" & _
            "ying intervals."
        '
        'ContactTechnicalSupport
        '
        Me.AcceptButton = Me.btnOK
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.CancelButton = Me.btnOK
        Me.ClientSize = New System.Drawing.Size(512, 88)
        Me.Controls.Add(Me.lblEngineeringMsg)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.lnkSupport)
        Me.Controls.Add(Me.lblMessage)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "ContactTechnicalSupport"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Contact Technical Support"
        Me.ResumeLayout(False)

    End Sub

End Class
