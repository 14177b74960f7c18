Namespace DesignerUI
Partial Class ApplicationType
    Inherits BaseAppWizardStep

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
        Me.ApplicationTypeList = New System.Windows.Forms.TreeView()
        Me.pbxApplicationType = New System.Windows.Forms.PictureBox()
        Me.pnlStepDescription.SuspendLayout()
        CType(Me.pbxApplicationType, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'pnlStepDescription
        '
        Me.pnlStepDescription.AutoSize = True
        Me.pnlStepDescription.Size = New System.Drawing.Size(464, 25)
        '
        'lblStepDescription
        '
        Me.lblStepDescription.AutoSize = True
        Me.lblStepDescription.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblStepDescription.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.lblStepDescription.Size = New System.Drawing.Size(239, 25)
        Me.lblStepDescription.Text = "Select the application type"
        '
        'ApplicationTypeList
        '
        Me.ApplicationTypeList.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.ApplicationTypeList.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.ApplicationTypeList.CheckBoxes = True
        Me.ApplicationTypeList.Location = New System.Drawing.Point(5, 35)
        Me.ApplicationTypeList.Name = "ApplicationTypeList"
        Me.ApplicationTypeList.ShowPlusMinus = False
        Me.ApplicationTypeList.ShowRootLines = False
        Me.ApplicationTypeList.Size = New System.Drawing.Size(174, 370)
        Me.ApplicationTypeList.TabIndex = 18
        '
        'pbxApplicationType
        '
        Me.pbxApplicationType.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pbxApplicationType.Location = New System.Drawing.Point(185, 35)
        Me.pbxApplicationType.Name = "pbxApplicationType"
        Me.pbxApplicationType.Size = New System.Drawing.Size(406, 370)
        Me.pbxApplicationType.TabIndex = 19
        Me.pbxApplicationType.TabStop = False
        '
        'ApplicationType
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.pbxApplicationType)
        Me.Controls.Add(Me.ApplicationTypeList)
        Me.Margin = New System.Windows.Forms.Padding(2)
        Me.MinimumSize = New System.Drawing.Size(540, 137)
        Me.Name = "ApplicationType"
        Me.PreviousStep = "Intro"
        Me.Size = New System.Drawing.Size(594, 410)
        Me.StepDescription = "Select the application type"
        Me.Controls.SetChildIndex(Me.pnlStepDescription, 0)
        Me.Controls.SetChildIndex(Me.ApplicationTypeList, 0)
        Me.Controls.SetChildIndex(Me.pbxApplicationType, 0)
        Me.pnlStepDescription.ResumeLayout(False)
        Me.pnlStepDescription.PerformLayout()
        CType(Me.pbxApplicationType, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents ApplicationTypeList As System.Windows.Forms.TreeView
    Friend WithEvents pbxApplicationType As System.Windows.Forms.PictureBox

End Class
End Namespace
