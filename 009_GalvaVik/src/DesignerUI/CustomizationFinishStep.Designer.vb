Namespace DesignerUI
Partial Class CustomizationFinishStep
    Inherits CustomizationWizardBaseStep

    'UserControl overrides dispose to clean up the component list.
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
    Friend WithEvents custFinishStepSyntaxEditor As ActiproSoftware.SyntaxEditor.SyntaxEditor
    Friend WithEvents lblFinishDescription As System.Windows.Forms.Label
    Friend WithEvents lblFileName As System.Windows.Forms.Label
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim Document1 As ActiproSoftware.SyntaxEditor.Document = New ActiproSoftware.SyntaxEditor.Document
        Me.custFinishStepSyntaxEditor = New ActiproSoftware.SyntaxEditor.SyntaxEditor
        Me.lblFinishDescription = New System.Windows.Forms.Label
        Me.lblFileName = New System.Windows.Forms.Label
        Me.pnlStepDescription.SuspendLayout()
        Me.SuspendLayout()
        '
        'lblStepDescription
        '
        Me.lblStepDescription.Text = "Click ""Finish"" to apply the selected customization to your application"
        '
        'custFinishStepSyntaxEditor
        '
        Me.custFinishStepSyntaxEditor.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right
        Document1.ReadOnly = True
        Me.custFinishStepSyntaxEditor.Document = Document1
        Me.custFinishStepSyntaxEditor.Location = New System.Drawing.Point(0, 125)
        Me.custFinishStepSyntaxEditor.Name = "custFinishStepSyntaxEditor"
        Me.custFinishStepSyntaxEditor.Size = New System.Drawing.Size(581, 145)
        Me.custFinishStepSyntaxEditor.TabIndex = 28
        '
        'lblFinishDescription
        '
        Me.lblFinishDescription.Location = New System.Drawing.Point(0, 31)
        Me.lblFinishDescription.Name = "lblFinishDescription"
        Me.lblFinishDescription.Size = New System.Drawing.Size(800, 60)
        Me.lblFinishDescription.TabIndex = 16
        '
        'lblFileName
        '
        Me.lblFileName.AutoSize = True
        Me.lblFileName.Location = New System.Drawing.Point(3, 101)
        Me.lblFileName.Name = "lblFileName"
        Me.lblFileName.Size = New System.Drawing.Size(0, 13)
        Me.lblFileName.TabIndex = 27
        Me.lblFileName.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'CustomizationFinishStep
        '
        Me.Controls.Add(Me.lblFileName)
        Me.Controls.Add(Me.lblFinishDescription)
        Me.Controls.Add(Me.custFinishStepSyntaxEditor)
        Me.IsFinish = True
        Me.Name = "CustomizationFinishStep"
        Me.PreviousStep = "CustomizationParameterSubstitutionStep"
        Me.Size = New System.Drawing.Size(589, 267)
        Me.StepDescription = "Click ""Finish"" to apply the selected customization to your application"
        Me.Controls.SetChildIndex(Me.pnlStepDescription, 0)
        Me.Controls.SetChildIndex(Me.custFinishStepSyntaxEditor, 0)
        Me.Controls.SetChildIndex(Me.lblFinishDescription, 0)
        Me.Controls.SetChildIndex(Me.lblFileName, 0)
        Me.pnlStepDescription.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
End Namespace
