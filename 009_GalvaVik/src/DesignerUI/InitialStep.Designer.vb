Imports GalvaVik.Designer
Namespace DesignerUI
Partial Class InitialStep
        Inherits PageBuilderBaseWizardStep

    Private Sub InitializeComponent()
      Me.pnlStepDescription.SuspendLayout()
      Me.SuspendLayout()
      '
      'lblStepDescription
      '
      Me.lblStepDescription.Visible = False
      '
      'MyBase
      '
      Me.Name = "InitialStep"
      Me.pnlStepDescription.ResumeLayout(False)
      Me.pnlStepDescription.PerformLayout()
      Me.ResumeLayout(False)
      Me.PerformLayout()

    End Sub
  End Class
End Namespace
