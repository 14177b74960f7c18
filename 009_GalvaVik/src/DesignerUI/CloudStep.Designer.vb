Namespace DesignerUI
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class CloudStep
    Inherits TSWizards.BaseStep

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
        Me.lbServerPath = New System.Windows.Forms.Label
        Me.txtServerPath = New System.Windows.Forms.TextBox
        Me.txtUserName = New System.Windows.Forms.TextBox
        Me.lbUserName = New System.Windows.Forms.Label
        Me.lbPassword = New System.Windows.Forms.Label
        Me.lbSample = New System.Windows.Forms.Label
        Me.txtPassword = New System.Windows.Forms.MaskedTextBox
        Me.pnlStepDescription.SuspendLayout()
        Me.SuspendLayout()
        '
        'pnlStepDescription
        '
        Me.pnlStepDescription.Margin = New System.Windows.Forms.Padding(4)
        Me.pnlStepDescription.Size = New System.Drawing.Size(619, 31)
        '
        'lblStepDescription
        '
        Me.lblStepDescription.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblStepDescription.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblStepDescription.Size = New System.Drawing.Size(565, 31)
        Me.lblStepDescription.Text = "Enter your FTP server’s login credentials"
        '
        'lbServerPath
        '
        Me.lbServerPath.AutoSize = True
        Me.lbServerPath.Location = New System.Drawing.Point(20, 55)
        Me.lbServerPath.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lbServerPath.Name = "lbServerPath"
        Me.lbServerPath.Size = New System.Drawing.Size(106, 16)
        Me.lbServerPath.TabIndex = 0
        Me.lbServerPath.Text = "&Server and path:"
        '
        'txtServerPath
        '
        Me.txtServerPath.Location = New System.Drawing.Point(123, 55)
        Me.txtServerPath.Margin = New System.Windows.Forms.Padding(4)
        Me.txtServerPath.Name = "txtServerPath"
        Me.txtServerPath.Size = New System.Drawing.Size(469, 22)
        Me.txtServerPath.TabIndex = 1
        '
        'txtUserName
        '
        Me.txtUserName.Location = New System.Drawing.Point(123, 104)
        Me.txtUserName.Margin = New System.Windows.Forms.Padding(4)
        Me.txtUserName.Name = "txtUserName"
        Me.txtUserName.Size = New System.Drawing.Size(469, 22)
        Me.txtUserName.TabIndex = 3
        '
        'lbUserName
        '
        Me.lbUserName.AutoSize = True
        Me.lbUserName.Location = New System.Drawing.Point(20, 104)
        Me.lbUserName.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lbUserName.Name = "lbUserName"
        Me.lbUserName.Size = New System.Drawing.Size(77, 16)
        Me.lbUserName.TabIndex = 2
        Me.lbUserName.Text = "&User name:"
        '
        'lbPassword
        '
        Me.lbPassword.AutoSize = True
        Me.lbPassword.Location = New System.Drawing.Point(20, 127)
        Me.lbPassword.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lbPassword.Name = "lbPassword"
        Me.lbPassword.Size = New System.Drawing.Size(71, 16)
        Me.lbPassword.TabIndex = 4
        Me.lbPassword.Text = "&Password:"
        '
        'lbSample
        '
        Me.lbSample.AutoSize = True
        Me.lbSample.Location = New System.Drawing.Point(148, 78)
        Me.lbSample.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lbSample.Name = "lbSample"
        Me.lbSample.Size = New System.Drawing.Size(365, 16)
        Me.lbSample.TabIndex = 6
        Me.lbSample.Text = "Example:  ftp://ftp.mycompany.example/inetpub/wwwroot/MyApp37"
        '
        'txtPassword
        '
        Me.txtPassword.Location = New System.Drawing.Point(123, 127)
        Me.txtPassword.Margin = New System.Windows.Forms.Padding(4)
        Me.txtPassword.Name = "txtPassword"
        Me.txtPassword.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.txtPassword.Size = New System.Drawing.Size(469, 22)
        Me.txtPassword.TabIndex = 5
        '
        'CloudStep
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.lbSample)
        Me.Controls.Add(Me.txtPassword)
        Me.Controls.Add(Me.lbPassword)
        Me.Controls.Add(Me.lbServerPath)
        Me.Controls.Add(Me.txtServerPath)
        Me.Controls.Add(Me.txtUserName)
        Me.Controls.Add(Me.lbUserName)
        Me.Margin = New System.Windows.Forms.Padding(4)
        Me.Name = "CloudStep"
        Me.Size = New System.Drawing.Size(1101, 460)
        Me.StepDescription = "Enter your FTP server’s login credentials"
        Me.Controls.SetChildIndex(Me.lbUserName, 0)
        Me.Controls.SetChildIndex(Me.txtUserName, 0)
        Me.Controls.SetChildIndex(Me.txtServerPath, 0)
        Me.Controls.SetChildIndex(Me.lbServerPath, 0)
        Me.Controls.SetChildIndex(Me.lbPassword, 0)
        Me.Controls.SetChildIndex(Me.txtPassword, 0)
        Me.Controls.SetChildIndex(Me.lbSample, 0)
        Me.Controls.SetChildIndex(Me.pnlStepDescription, 0)
        Me.pnlStepDescription.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lbServerPath As System.Windows.Forms.Label
    Friend WithEvents txtServerPath As System.Windows.Forms.TextBox
    Friend WithEvents txtUserName As System.Windows.Forms.TextBox
    Friend WithEvents lbUserName As System.Windows.Forms.Label
    Friend WithEvents lbPassword As System.Windows.Forms.Label
    Friend WithEvents lbSample As System.Windows.Forms.Label
    Friend WithEvents txtPassword As System.Windows.Forms.MaskedTextBox

End Class
End Namespace
