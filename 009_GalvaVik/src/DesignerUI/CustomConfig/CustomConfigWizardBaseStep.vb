Imports System.ComponentModel
Imports ActiproSoftware.SyntaxEditor
Imports System.Windows
Imports GalvaVik.Designer

Namespace DesignerUI.CustomConfig
''' <summary>
''' Base for the custom configuration wizard steps; derived steps assign the syntax editor property.
''' </summary>
Friend Class CustomConfigWizardBaseStep
    Inherits TSWizards.BaseStep

    ' Used to store the Actipro Syntax Editor 
    ' Derived classes will use this variable for specific usage
    '
    Protected Property CustConfigWizardBaseStepSyntaxEditor() As SyntaxEditor

    ' Call the new constructor for our base step
    '
    Friend Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call.
    End Sub

    ' Helper method for now - Enables the subsitution step in the wizard dialog
    ' Used for Context and Database customization tasks only
    ' 
    Protected Sub EnableSubsitutionStep(ByVal enableFlag As Boolean)
        Dim configWizard As CustomConfigWizard
        ' Both helpers act on the dialog's current wizard, not on this step's Wizard, so
        ' CurrentWizard must be set before they are called.
        configWizard = CustomConfigWizardDialog.Instance.CurrentWizard

        Dim crumb As TSWizards.BreadCrumb
        ' Bread crumbs are looked up by the step's Name, so renaming a step must keep this lookup
        ' valid.
        crumb = configWizard.Crumbs(configWizard._parameterSubstitutionStep.Name)
        crumb.SetEnabled(enableFlag)
    End Sub

    ' Helper method for enabling the finish button on the wizard dialog
    '
    Protected Sub EnableFinishStep(ByVal enableFlag As Boolean)
        Dim configWizard As CustomConfigWizard
        configWizard = CustomConfigWizardDialog.Instance.CurrentWizard
        ' The Finish button and its bread crumb are switched together to stay in sync.
        configWizard.FinishEnabled = enableFlag

        Dim crumb As TSWizards.BreadCrumb
        crumb = configWizard.Crumbs(configWizard._finishStep.Name)
        crumb.SetEnabled(enableFlag)

    End Sub

    ' Hook for enabling find in the syntax box; currently it does nothing
    '
    Protected Sub EnableSyntaxBoxFind()
    End Sub

    Private Sub ShowFind()
        Exit Sub
    End Sub

End Class
End Namespace
