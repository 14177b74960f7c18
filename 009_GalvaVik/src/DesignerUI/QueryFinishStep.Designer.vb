Namespace DesignerUI
Partial Class QueryFinishStep
    Inherits GalvaVik.DesignerUI.PageBuilderBaseWizardStep

    'Required by the Wizard Form Designer
    Private components As System.ComponentModel.IContainer

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub
    Friend WithEvents _mvFinishStepSyntaxEditor As ActiproSoftware.SyntaxEditor.SyntaxEditor

    'NOTE: The following procedure is required by the Wizard Form Designer
    'It can be modified using the Wizard Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim _Document1 As ActiproSoftware.SyntaxEditor.Document = New ActiproSoftware.SyntaxEditor.Document()
        Me._mvFinishStepSyntaxEditor = New ActiproSoftware.SyntaxEditor.SyntaxEditor
        Me.pnlStepDescription.SuspendLayout()
        Me.SuspendLayout()
        '
        'pnlStepDescription
        '
        Me.pnlStepDescription.Location = New System.Drawing.Point(0, 0)
        '
        'pbxBulb
        '
        Me.Controls.Remove(Me.pbxBulb)
        '
        'lblStepDescription
        '
        Me.lblStepDescription.AutoSize = True
        Me.lblStepDescription.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblStepDescription.Size = New System.Drawing.Size(437, 25)
        Me.lblStepDescription.Text = "Your GalvaVik Designer-generated query will contain these clauses"
        '
        '_mvFinishStepSyntaxEditor
        '
        Me._mvFinishStepSyntaxEditor.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me._mvFinishStepSyntaxEditor.Document = _Document1
        Me._mvFinishStepSyntaxEditor.Location = New System.Drawing.Point(0, 38)
        Me._mvFinishStepSyntaxEditor.Name = "_mvFinishStepSyntaxEditor"
        Me._mvFinishStepSyntaxEditor.Size = New System.Drawing.Size(462, 232)
        Me._mvFinishStepSyntaxEditor.TabIndex = 20
        '
        'QueryFinishStep
        '
        Me.Controls.Add(Me._mvFinishStepSyntaxEditor)
        Me.Name = "QueryFinishStep"
        Me.PreviousStep = "OrderBy"
        Me.Size = New System.Drawing.Size(465, 271)
        Me.StepDescription = Me.lblStepDescription.Text
        Me.StepTitle = "Finish"
        Me.Controls.SetChildIndex(Me._mvFinishStepSyntaxEditor, 0)
        Me.Controls.SetChildIndex(Me.pnlStepDescription, 0)
        Me.pnlStepDescription.ResumeLayout(False)
        Me.pnlStepDescription.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
End Class
End Namespace
