Namespace DesignerUI
Partial Public Class DeploymentPrerequisiteStep
    Inherits TSWizards.BaseStep

    Friend WithEvents lbHelpLink As System.Windows.Forms.LinkLabel
    Private Sub InitializeComponent()
        Me.pnlStepDescription.SuspendLayout()
        Me.SuspendLayout()
        '
        'lbHelpLink
        '
        Me.lbHelpLink = New System.Windows.Forms.LinkLabel
        '
        'pnlStepDescription
        '
        Me.pnlStepDescription.Size = New System.Drawing.Size(619, 31)
        '
        'lblStepDescription
        '
        Me.lblStepDescription.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblStepDescription.Size = New System.Drawing.Size(565, 31)
        '
        'lbHelpLink
        '
        Me.lbHelpLink.Links.Add(7, 19)
        Me.lbHelpLink.Location = New System.Drawing.Point(20, 150)
        Me.lbHelpLink.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lbHelpLink.Name = "lbHelpLink"
        Me.lbHelpLink.Size = New System.Drawing.Size(931, 16)
        Me.lbHelpLink.TabIndex = 0
        Me.lbHelpLink.TabStop = True
        Me.lbHelpLink.Text = "Please follow instructions to complete deployment process."
        Me.lbHelpLink.UseCompatibleTextRendering = True
        '
        'DeploymentPrerequisiteStep
        '
        Me.Name = "DeploymentPrerequisiteStep"
        Me.pnlStepDescription.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
End Namespace
