' Serves as the base for customization wizard steps. It keeps a reference to the syntax editor
' that a derived step supplies. Its helpers reach the dialog's current wizard to switch on or off
' the breadcrumbs for the parameter substitution and finish steps.
Imports ActiproSoftware.SyntaxEditor
Namespace DesignerUI
Friend Class CustomizationWizardBaseStep

    ''' <summary>
    ''' This stays Nothing until a derived step assigns its editor through CustBaseSyntaxEditor.
    ''' </summary>
    Private _custBaseSyntaxEditor As SyntaxEditor

    Protected Property CustBaseSyntaxEditor() As SyntaxEditor
        Get
            Return _custBaseSyntaxEditor
        End Get
        Set(ByVal value As SyntaxEditor)
            _custBaseSyntaxEditor = value
        End Set
    End Property

    Friend Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

#Region "Helper Functions"

    Protected Sub EnableSubsitutionStep(ByVal enableFlag As Boolean)
        Dim wiz As CustomizationWizard = CustomizationWizardDialog.Instance.CurrentWizard

        ' The breadcrumb is looked up by the step control's Name in the wizard's Crumbs
        ' collection.
        Dim crumb As TSWizards.BreadCrumb = CType(wiz.Crumbs(wiz._parameterSubsitutionStep.Name), TSWizards.BreadCrumb)
        crumb.SetEnabled(enableFlag)
    End Sub

    Protected Sub EnableFinishStep(ByVal enableFlag As Boolean)
        Dim wiz As CustomizationWizard = CustomizationWizardDialog.Instance.CurrentWizard

        ' Setting FinishEnabled and the finish breadcrumb together keeps both in the same state.
        wiz.FinishEnabled = enableFlag

        Dim crumb As TSWizards.BreadCrumb = CType(wiz.Crumbs(wiz._finishStep.Name), TSWizards.BreadCrumb)
        crumb.SetEnabled(enableFlag)
    End Sub

    Protected Sub EnableSyntaxBoxFind()
    End Sub

    Private Sub ShowFind()
    End Sub

#End Region

End Class
End Namespace
