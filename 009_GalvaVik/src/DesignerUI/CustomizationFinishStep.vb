' Builds the closing page of the customization wizard. It shows the customization's finish
' description, the path of the source file the customization will update, and all collected code
' fragments in a syntax editor. The constructor gives this step's editor to the base class before
' find support is switched on.
Imports ActiproSoftware.SyntaxEditor

Namespace DesignerUI
Friend Class CustomizationFinishStep

    Friend Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

        SetUpSyntaxBox()
    End Sub

    'Advanced Find and Replace stuff
    Private Sub SetUpSyntaxBox()
        ' This must be assigned before EnableSyntaxBoxFind, so that the base helpers act on this
        ' step's editor.
        Me.CustBaseSyntaxEditor = Me.custFinishStepSyntaxEditor
        EnableSyntaxBoxFind()
    End Sub

    Public Overrides Sub OnShowStep(ByVal e As TSWizards.ShowStepEventArgs)
        Dim wiz As CustomizationWizard = CType(Wizard, CustomizationWizard)

        CustomizationWizard.SkipFirstStep = True
        Me.lblFinishDescription.Text = CustomizationWizardDialog.Instance.Customization.FinishDescription

        'sets file path
        Dim strFileName As String = ""
        If Not IsNothing(CustomizationWizardDialog.Instance.Customization.Customizations) Then

            Dim codeFragment As GalvaVik.Designer.CodeFragment
            ' Only the first fragment's ClassParam sets the path. A Nothing or empty collection
            ' leaves the label blank.
            If CustomizationWizardDialog.Instance.Customization.Customizations.Count > 0 Then
                codeFragment = CType(CustomizationWizardDialog.Instance.Customization.Customizations.Item(0), GalvaVik.Designer.CodeFragment)
                strFileName = wiz.GetFilePathToSourceCodeToUpdate(codeFragment.ClassParam, "")
            End If

        End If

        Me.lblFileName.Text = strFileName


        'loads syntax box
        Dim languageSyntaxDir As String = Designer.SharedUtils.GetCombinedPath("LanguageSyntax", "", "")
        ' The language definition for the configured code language is loaded before the document
        ' text is set.
        SyntaxEditorUtils.LoadSyntaxFile(Me.custFinishStepSyntaxEditor, Designer.AppInfoSettings.Current.GetCodeLanguageFromString(), languageSyntaxDir, Designer.CommonUtils.GetCodeCustomizationsPath("", ""), Nothing)
        Me.custFinishStepSyntaxEditor.Document.Text = CustomizationWizardDialog.CollectCodeFragments(CustomizationWizardDialog.Instance.Customization, True)

        ' This is set only after every control on the step has been filled.
        Me.IsInitialized = True

    End Sub
End Class
End Namespace
