' Introductory step of the customization wizard that, each time it is shown, sets the Back, Next
' and Finish buttons and which later steps stay active, based on the current customization.
Namespace DesignerUI
Friend Class CustomizationIntroductionStep
    Inherits CustomizationWizardBaseStep

    Friend Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)
        MyBase.OnLoad(e)
        ' Drops the inherited description panel so this step shows only its own content.
        Me.Controls.Remove(Me.pnlStepDescription)
    End Sub

    Public Overrides Sub OnShowStep(ByVal e As TSWizards.ShowStepEventArgs)
        MyBase.Wizard.NextEnabled = True
        MyBase.Wizard.BackEnabled = False

        Dim customization As Designer.CodeCustomization = CustomizationWizardDialog.Instance.Customization
        ' With no customization, or an instructions-only one, the substitution and finish steps
        ' are turned off and the Finish flag is left as it was.
        If customization Is Nothing OrElse customization.CustomizationType = "InstructionsOnly" Then
            EnableSubsitutionStep(False)
            EnableFinishStep(False)
            Return
        End If

        Dim wizard As CustomizationWizard = CustomizationWizardDialog.Instance.CurrentWizard

        ' Finish stays off until there are at least as many bindings as substitutions, e.g. 3
        ' substitutions with 2 bindings disables it, while zero substitutions always enables it.
        If customization.Substitutions.Count > 0 AndAlso _
            (wizard._parameterSubsitutionStep.SubstitutionBindings Is Nothing OrElse _
             wizard._parameterSubsitutionStep.SubstitutionBindings.Count < customization.Substitutions.Count) Then
            MyBase.Wizard.FinishEnabled = False
        Else
            MyBase.Wizard.FinishEnabled = True
        End If

    End Sub

    Private Sub lblViewOnline_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lblViewOnline.Click
        HelpMenuHandler.OnlineCodeCustomizationExamples()
    End Sub
End Class
End Namespace
