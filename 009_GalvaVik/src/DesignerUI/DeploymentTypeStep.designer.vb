Namespace DesignerUI
Partial Class DeploymentTypeStep
    Inherits TSWizards.BaseStep

    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing Then
                If Not (components Is Nothing) Then
                    components.Dispose()
                End If
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub


    ' Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents lblInfo As System.Windows.Forms.Label
    Friend WithEvents rbtnAndroid As System.Windows.Forms.RadioButton
    Friend WithEvents rbtniOS As System.Windows.Forms.RadioButton
    Friend WithEvents rbtnMSI As System.Windows.Forms.RadioButton
    Friend WithEvents rbtnPublishToLocal As System.Windows.Forms.RadioButton
    Friend WithEvents rbtnSharePoint As System.Windows.Forms.RadioButton
    Friend WithEvents rbtnCloud As System.Windows.Forms.RadioButton
    Friend WithEvents rbtnDeploymentFolder As System.Windows.Forms.RadioButton

    ' NOTE: The following procedure is required by the Windows Form Designer
    ' It can be modified using the Windows Form Designer.  
    ' Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.rbtnMSI = New System.Windows.Forms.RadioButton
        Me.rbtnPublishToLocal = New System.Windows.Forms.RadioButton
        Me.rbtnSharePoint = New System.Windows.Forms.RadioButton
        Me.rbtnCloud = New System.Windows.Forms.RadioButton
        Me.rbtnDeploymentFolder = New System.Windows.Forms.RadioButton
        Me.lblInfo = New System.Windows.Forms.Label
        Me.rbtnAndroid = New System.Windows.Forms.RadioButton
        Me.rbtniOS = New System.Windows.Forms.RadioButton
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
        Me.lblStepDescription.Text = "Select the deployment type"
        '
        'rbtnMSI
        '
        Me.rbtnMSI.AutoSize = True
        Me.rbtnMSI.Location = New System.Drawing.Point(20, 78)
        Me.rbtnMSI.Margin = New System.Windows.Forms.Padding(4)
        Me.rbtnMSI.Name = "rbtnMSI"
        Me.rbtnMSI.Size = New System.Drawing.Size(130, 17)
        Me.rbtnMSI.TabIndex = 2
        Me.rbtnMSI.TabStop = True
        Me.rbtnMSI.Text = "&MSI Installer"
        Me.rbtnMSI.UseVisualStyleBackColor = True
        '
        'rbtnPublishToLocal
        '
        Me.rbtnPublishToLocal.AutoSize = True
        Me.rbtnPublishToLocal.Location = New System.Drawing.Point(20, 124)
        Me.rbtnPublishToLocal.Margin = New System.Windows.Forms.Padding(4)
        Me.rbtnPublishToLocal.Name = "rbtnPublishToLocal"
        Me.rbtnPublishToLocal.Size = New System.Drawing.Size(148, 17)
        Me.rbtnPublishToLocal.TabIndex = 4
        Me.rbtnPublishToLocal.TabStop = True
        Me.rbtnPublishToLocal.Text = "&Publish to Network Server"
        Me.rbtnPublishToLocal.UseVisualStyleBackColor = True
        '
        'rbtnSharePoint
        '
        Me.rbtnSharePoint.AutoSize = True
        Me.rbtnSharePoint.Location = New System.Drawing.Point(20, 101)
        Me.rbtnSharePoint.Margin = New System.Windows.Forms.Padding(4)
        Me.rbtnSharePoint.Name = "rbtnSharePoint"
        Me.rbtnSharePoint.Size = New System.Drawing.Size(248, 17)
        Me.rbtnSharePoint.TabIndex = 3
        Me.rbtnSharePoint.TabStop = True
        Me.rbtnSharePoint.Text = "&SharePoint Solution Package (.WSP)"
        Me.rbtnSharePoint.UseVisualStyleBackColor = True
        '
        'rbtnCloud
        '
        Me.rbtnCloud.AutoSize = True
        Me.rbtnCloud.Location = New System.Drawing.Point(20, 147)
        Me.rbtnCloud.Margin = New System.Windows.Forms.Padding(4)
        Me.rbtnCloud.Name = "rbtnCloud"
        Me.rbtnCloud.Size = New System.Drawing.Size(101, 17)
        Me.rbtnCloud.TabIndex = 5
        Me.rbtnCloud.TabStop = True
        Me.rbtnCloud.Text = "Publish to &Cloud"
        Me.rbtnCloud.UseVisualStyleBackColor = True
        '
        'rbtnDeploymentFolder
        '
        Me.rbtnDeploymentFolder.AutoSize = True
        Me.rbtnDeploymentFolder.Location = New System.Drawing.Point(20, 55)
        Me.rbtnDeploymentFolder.Margin = New System.Windows.Forms.Padding(4)
        Me.rbtnDeploymentFolder.Name = "rbtnDeploymentFolder"
        Me.rbtnDeploymentFolder.Size = New System.Drawing.Size(142, 17)
        Me.rbtnDeploymentFolder.TabIndex = 1
        Me.rbtnDeploymentFolder.TabStop = True
        Me.rbtnDeploymentFolder.Text = "&Deployment folder"
        Me.rbtnDeploymentFolder.UseVisualStyleBackColor = True
        '
        'lblInfo
        '
        Me.lblInfo.Location = New System.Drawing.Point(17, 231)
        Me.lblInfo.Name = "lblInfo"
        Me.lblInfo.Size = New System.Drawing.Size(602, 109)
        Me.lblInfo.TabIndex = 7
        Me.lblInfo.Text = "Set text depending on selected radio button"
        '
        'rbtnAndroid
        '
        Me.rbtnAndroid.AutoSize = True
        Me.rbtnAndroid.Location = New System.Drawing.Point(20, 170)
        Me.rbtnAndroid.Margin = New System.Windows.Forms.Padding(4)
        Me.rbtnAndroid.Name = "rbtnAndroid"
        Me.rbtnAndroid.Size = New System.Drawing.Size(163, 17)
        Me.rbtnAndroid.TabIndex = 6
        Me.rbtnAndroid.TabStop = True
        Me.rbtnAndroid.Text = "&Android Application"
        Me.rbtnAndroid.UseVisualStyleBackColor = True
        '
        'rbtniOS
        '
        Me.rbtniOS.AutoSize = True
        Me.rbtniOS.Location = New System.Drawing.Point(20, 195)
        Me.rbtniOS.Margin = New System.Windows.Forms.Padding(4)
        Me.rbtniOS.Name = "rbtniOS"
        Me.rbtniOS.Size = New System.Drawing.Size(144, 17)
        Me.rbtniOS.TabIndex = 8
        Me.rbtniOS.TabStop = True
        Me.rbtniOS.Text = "Apple &iOS Application"
        Me.rbtniOS.UseVisualStyleBackColor = True
        '
        'DeploymentTypeStep
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.rbtniOS)
        Me.Controls.Add(Me.rbtnAndroid)
        Me.Controls.Add(Me.rbtnDeploymentFolder)
        Me.Controls.Add(Me.lblInfo)
        Me.Controls.Add(Me.rbtnMSI)
        Me.Controls.Add(Me.rbtnSharePoint)
        Me.Controls.Add(Me.rbtnPublishToLocal)
        Me.Controls.Add(Me.rbtnCloud)
        Me.Margin = New System.Windows.Forms.Padding(4)
        Me.Name = "DeploymentTypeStep"
        Me.PreviousStep = "Intro"
        Me.Size = New System.Drawing.Size(972, 488)
        Me.StepDescription = "Select the deployment type"
        Me.Controls.SetChildIndex(Me.rbtnCloud, 0)
        Me.Controls.SetChildIndex(Me.rbtnPublishToLocal, 0)
        Me.Controls.SetChildIndex(Me.rbtnSharePoint, 0)
        Me.Controls.SetChildIndex(Me.rbtnMSI, 0)
        Me.Controls.SetChildIndex(Me.lblInfo, 0)
        Me.Controls.SetChildIndex(Me.rbtnDeploymentFolder, 0)
        Me.Controls.SetChildIndex(Me.pnlStepDescription, 0)
        Me.Controls.SetChildIndex(Me.rbtnAndroid, 0)
        Me.Controls.SetChildIndex(Me.rbtniOS, 0)
        Me.pnlStepDescription.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
End Namespace
