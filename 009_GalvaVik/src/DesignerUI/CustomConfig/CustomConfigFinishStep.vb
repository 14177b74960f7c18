' Builds the last page of the custom configuration wizard, where the generated code is shown
' before finishing. The constructor points the base step's shared editor property at this page's
' syntax editor. Each time the step is shown, OnShowStep loads syntax highlighting, applies the
' bindings from the substitution step, and then fills the editor with the collected code
' fragments. All of this runs between BeginEdit and EndEdit on the wizard, and errors go to a
' message box instead of being thrown.
Imports ActiproSoftware.SyntaxEditor
Imports System.Management
Imports GalvaVik.Designer
Imports System.IO

Namespace DesignerUI.CustomConfig

Friend Class CustomConfigFinishStep
    Inherits CustomConfigWizardBaseStep

    Friend Sub New()
        MyBase.New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        SetUpSyntaxBox()

    End Sub

    ' Sets up the syntax editor for the collection of code fragments
    '
    Private Sub SetUpSyntaxBox()
        ' Assigning the base property lets the base-class helpers act on this page's editor.
        CustConfigWizardBaseStepSyntaxEditor = Me.custConfigFinshStepSyntaxEditor

        EnableSyntaxBoxFind()
    End Sub

    ' Prepares the step when it is shown: loads the syntax file and collects the code fragments
    '
    Public Overrides Sub OnShowStep(ByVal e As TSWizards.ShowStepEventArgs)
        ' With no wizard attached there is nothing to read from, so the step stays uninitialized.
        If IsNothing(Wizard) Then
            Return
        End If

        Dim configWizard As CustomConfigWizard
        configWizard = CType(Wizard, CustomConfigWizard)

        Try
            configWizard.BeginEdit()

            Dim ccWizard As CustomConfigWizard = Me.Wizard
            Dim classPath As String = CustomConfigWizardDialog.Instance.SafeClassPath
            ' An empty class path means the configuration adds no code.
            If classPath = "" Then
                Me.lblFinishDescription.Text = "There is no additional code required for configuration."
            Else
                Me.lblFinishDescription.Text = "The code will be placed in " & classPath
            End If
            Me.lblFileName.Text = "" ' Reset for next time
            Dim localPath As String = SharedUtils.GetCombinedPath("LanguageSyntax", "", "")

            SyntaxEditorUtils.LoadSyntaxFile(Me.custConfigFinshStepSyntaxEditor, _
                AppInfoSettings.Current.GetCodeLanguageFromString(), _
                localPath, _
                CommonUtils.GetCodeCustomizationsPath("", ""), _
                Nothing)

            ' Perfom parameter substitution
            CustomConfigWizard.PerformVariableSubstitutions( _
                configWizard._parameterSubstitutionStep.SubstitutionBindings, _
                CustomConfigWizardDialog.Instance.CustomConfig.Customizations, _
                CustomConfigWizardDialog.Instance.CurrentWizard._parameterSubstitutionStep.GetResourceList(), _
                False)

            ' Fragments are collected only after substitution, so the displayed code carries the
            ' substituted values.
            Me.custConfigFinshStepSyntaxEditor.Document.Text = CustomConfigWizardDialog.CollectCodeFragments(CustomConfigWizardDialog.Instance.CustomConfig, True)
            ' If no fragments are produced, a finish instruction is shown instead of an empty
            ' editor.
            If Me.custConfigFinshStepSyntaxEditor.Document.Text = "" Then
                Me.custConfigFinshStepSyntaxEditor.Document.Text = "Click 'Finish' to complete configuration."
            End If
            ' This is reached only when every step above succeeded, because an exception skips it.
            IsInitialized = True
        Catch ex As Exception
            ' Report errors while preparing the step.
            System.Windows.Forms.MessageBox.Show(ex.Message, "Configuration", _
                System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error)
        Finally
            ' EndEdit sits in Finally so it pairs with BeginEdit even when loading or substitution
            ' fails.
            configWizard.EndEdit()
        End Try

    End Sub

End Class

End Namespace
