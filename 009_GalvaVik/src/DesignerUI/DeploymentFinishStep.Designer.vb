Namespace DesignerUI
Partial Class DeploymentFinishStep
    Inherits TSWizards.BaseStep

    'UserControl overrides dispose to clean up the component list.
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
        Me.lbFinish = New System.Windows.Forms.Label
        Me.lbHelpLink = New System.Windows.Forms.LinkLabel
        Me.pnlStepDescription.SuspendLayout()
        Me.SuspendLayout()
        '
        'pnlStepDescription
        '
        Me.pnlStepDescription.Margin = New System.Windows.Forms.Padding(4)
        Me.pnlStepDescription.Size = New System.Drawing.Size(800, 38)
        '
        'lblStepDescription
        '
        Me.lblStepDescription.AutoSize = True
        Me.lblStepDescription.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblStepDescription.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblStepDescription.Size = New System.Drawing.Size(0, 29)
        Me.lblStepDescription.Text = ""
        '
        'lbFinish
        '
        Me.lbFinish.AutoSize = True
        Me.lbFinish.Location = New System.Drawing.Point(20, 68)
        Me.lbFinish.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lbFinish.Name = "lbFinish"
        Me.lbFinish.Size = New System.Drawing.Size(255, 17)
        Me.lbFinish.TabIndex = 0
        Me.lbFinish.Text = "Click Finish to create deployment folder"
        '
        'lbHelpLink
        '
        Me.lbHelpLink.Links.Add(7, 19)
        Me.lbHelpLink.Location = New System.Drawing.Point(20, 180)
        Me.lbHelpLink.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lbHelpLink.Name = "lbHelpLink"
        Me.lbHelpLink.Size = New System.Drawing.Size(931, 16)
        Me.lbHelpLink.TabIndex = 0
        Me.lbHelpLink.TabStop = True
        Me.lbHelpLink.Text = "Please follow instructions to complete deployment process."
        Me.lbHelpLink.UseCompatibleTextRendering = True
        '
        'DeploymentFinishStep
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.lbHelpLink)
        Me.Controls.Add(Me.lbFinish)
        Me.Margin = New System.Windows.Forms.Padding(4)
        Me.Name = "DeploymentFinishStep"
        Me.Size = New System.Drawing.Size(531, 465)
        Me.StepDescription = ""
        Me.Controls.SetChildIndex(Me.lbFinish, 0)
        Me.Controls.SetChildIndex(Me.pnlStepDescription, 0)
        Me.Controls.SetChildIndex(Me.lbHelpLink, 0)
        Me.pnlStepDescription.ResumeLayout(False)
        Me.pnlStepDescription.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lbFinish As System.Windows.Forms.Label
    Friend WithEvents lbHelpLink As System.Windows.Forms.LinkLabel

End Class
End Namespace
