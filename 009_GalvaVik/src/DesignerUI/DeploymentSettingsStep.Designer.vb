Namespace DesignerUI
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DeploymentSettingsStep
    Inherits TSWizards.BaseStep

    'Control overrides dispose to clean up the component list.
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

    'Required by the windows form designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.folderBrowserDialog = New System.Windows.Forms.FolderBrowserDialog
        Me.btnEditSettings = New System.Windows.Forms.Button
        Me.lblApplicationURL = New System.Windows.Forms.Label
        Me.tbxApplicationURL = New System.Windows.Forms.TextBox
        Me.lblServerURL = New System.Windows.Forms.Label
        Me.tbxServerURL = New System.Windows.Forms.TextBox
        Me.lbDescription = New System.Windows.Forms.Label
        Me.pnlStepDescription.SuspendLayout()
        Me.SuspendLayout()
        '
        'pnlStepDescription
        '
        Me.pnlStepDescription.Size = New System.Drawing.Size(619, 31)
        '
        'lblStepDescription
        '
        Me.lblStepDescription.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblStepDescription.Location = New System.Drawing.Point(3, 0)
        Me.lblStepDescription.Size = New System.Drawing.Size(565, 30)
        Me.lblStepDescription.Text = "Configure your application"
        '
        'btnEditSettings
        '
        Me.btnEditSettings.Location = New System.Drawing.Point(51, 191)
        Me.btnEditSettings.Name = "btnEditSettings"
        Me.btnEditSettings.Size = New System.Drawing.Size(205, 23)
        Me.btnEditSettings.TabIndex = 6
        Me.btnEditSettings.Text = "&Configure Other Application Settings..."
        Me.btnEditSettings.UseVisualStyleBackColor = True
        '
        'lblApplicationURL
        '
        Me.lblApplicationURL.AutoSize = True
        Me.lblApplicationURL.Location = New System.Drawing.Point(52, 101)
        Me.lblApplicationURL.Name = "lblApplicationURL"
        Me.lblApplicationURL.Size = New System.Drawing.Size(87, 13)
        Me.lblApplicationURL.TabIndex = 4
        Me.lblApplicationURL.Text = "Application URL:"
        '
        'tbxApplicationURL
        '
        Me.tbxApplicationURL.Location = New System.Drawing.Point(145, 101)
        Me.tbxApplicationURL.Name = "tbxApplicationURL"
        Me.tbxApplicationURL.Size = New System.Drawing.Size(529, 20)
        Me.tbxApplicationURL.TabIndex = 5
        '
        'lblServerURL
        '
        Me.lblServerURL.AutoSize = True
        Me.lblServerURL.Location = New System.Drawing.Point(52, 154)
        Me.lblServerURL.Name = "lblServerURL"
        Me.lblServerURL.Size = New System.Drawing.Size(66, 13)
        Me.lblServerURL.TabIndex = 9
        Me.lblServerURL.Text = "Server URL:"
        '
        'tbxServerURL
        '
        Me.tbxServerURL.Location = New System.Drawing.Point(145, 151)
        Me.tbxServerURL.Name = "tbxServerURL"
        Me.tbxServerURL.Size = New System.Drawing.Size(529, 20)
        Me.tbxServerURL.TabIndex = 10
        '
        'lbDescription
        '
        Me.lbDescription.Location = New System.Drawing.Point(52, 69)
        Me.lbDescription.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lbDescription.Name = "lbDescription"
        Me.lbDescription.Size = New System.Drawing.Size(698, 27)
        Me.lbDescription.TabIndex = 11
        Me.lbDescription.Text = "Please specify the absolute URL of your mobile application’s Home page, e.g.: htt" & _
            "p://www.yourdomain.com/Acme"
        '
        'DeploymentSettingsStep
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.lbDescription)
        Me.Controls.Add(Me.tbxServerURL)
        Me.Controls.Add(Me.lblServerURL)
        Me.Controls.Add(Me.tbxApplicationURL)
        Me.Controls.Add(Me.lblApplicationURL)
        Me.Controls.Add(Me.btnEditSettings)
        Me.Margin = New System.Windows.Forms.Padding(4)
        Me.Name = "DeploymentSettingsStep"
        Me.Size = New System.Drawing.Size(896, 512)
        Me.StepDescription = "Configure your application"
        Me.Controls.SetChildIndex(Me.btnEditSettings, 0)
        Me.Controls.SetChildIndex(Me.lblApplicationURL, 0)
        Me.Controls.SetChildIndex(Me.tbxApplicationURL, 0)
        Me.Controls.SetChildIndex(Me.pnlStepDescription, 0)
        Me.Controls.SetChildIndex(Me.lblServerURL, 0)
        Me.Controls.SetChildIndex(Me.tbxServerURL, 0)
        Me.Controls.SetChildIndex(Me.lbDescription, 0)
        Me.pnlStepDescription.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents btnEditSettings As System.Windows.Forms.Button
    Friend WithEvents folderBrowserDialog As System.Windows.Forms.FolderBrowserDialog
    Friend WithEvents lblApplicationURL As System.Windows.Forms.Label
    Friend WithEvents tbxApplicationURL As System.Windows.Forms.TextBox
    Friend WithEvents lblServerURL As System.Windows.Forms.Label
    Friend WithEvents tbxServerURL As System.Windows.Forms.TextBox
    Private WithEvents lbDescription As System.Windows.Forms.Label
End Class
End Namespace
