Namespace DesignerUI

Partial Friend Class QueryWizardFieldStep
    Inherits GalvaVik.DesignerUI.FieldStep

    Private Sub InitializeComponent()
        Me.pnlStepDescription.SuspendLayout()
        Me.SuspendLayout()
        '
        'QueryWizardFieldStep
        '
        Me.Name = "QueryWizardFieldStep"
        Me.pnlStepDescription.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
End Namespace
