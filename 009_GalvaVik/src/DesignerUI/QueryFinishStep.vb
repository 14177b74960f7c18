Option Strict On
Option Explicit On 

Imports GalvaVik.Designer.SchemaManagement
Imports GalvaVik.Designer
Imports GalvaVik.Designer.Cdf
Imports GalvaVik.Designer.Definition
Imports GalvaVik.DesignerUI.Dialogs
Imports GalvaVik.DesignerUI.WebControls
Imports TSWizards
Imports System.ComponentModel

Namespace DesignerUI
Friend Class QueryFinishStep

    Inherits GalvaVik.DesignerUI.PageBuilderBaseWizardStep

    ' QueryWizardFinishStep replaces the FinishStep for Query Wizard
    ' It doesn't initialize the PreviewControl (avoids prefilter for DB tables).
    Friend Sub New()
        MyBase.New()

        InitializeComponent()

    End Sub

    ''' <summary>
    ''' Rebuilds the SQL preview each time the step is shown, so changes made on earlier steps
    ''' appear when the user comes back here.
    ''' </summary>
    Public Overrides Sub OnShowStep(ByVal e As TSWizards.ShowStepEventArgs)

        Dim theWizard As PageBuilderWizardDialog = PageBuilderWizardDialog.Instance
        Dim syntaxPath As String = GalvaVik.Designer.SharedUtils.GetCombinedPath("LanguageSyntax", "", "")
        ActiproSoftware.SyntaxEditor.SyntaxEditorUtils.LoadLanguageDefinition(ActiproSoftware.SyntaxEditor.SyntaxEditorUtils.Language.SQL, syntaxPath, _mvFinishStepSyntaxEditor)
        Dim sqlString = ""

        If CurrentWizardDialog.CurrentWizardType = PageBuilderWizardDialog.WizardType.QueryWizard Then
            'Moving Prefilter step after Orderby so I can not call it here
            Dim myQueryWizard As QueryWizard = CType(PageBuilderWizardDialog.Instance.CurrentWizard, QueryWizard)
            ' Runs before the SQL string is built below, and only for the plain query wizard.
            myQueryWizard.PrepareForFinishStep()
        End If

        ' For the custom query wizard, sqlString stays empty in every path, so the preview is
        ' blank.
        If CurrentWizardDialog.CurrentWizardType = PageBuilderWizardDialog.WizardType.CustomQueryWizard Then
            If theWizard.QueryName = "" Then
                'This cannot happen unless the code is wrong
                'You should set the Query Name in the "FindOrCreateQueryStep.ValidateStep" method
            End If
            'Custom Queries and Stored Procedures need not show a SQL string
            If GalvaVik.DesignerUI.Dialogs.NewQueryDialog.IsNameInUse(theWizard.QueryName, False, Nothing, Nothing, theWizard.DBConnectionList, False, Nothing) Then
                Dim tableDef = theWizard.SchemaManager.GetCurrentlyLinkedTableDefinition(theWizard.QueryName)
                sqlString = ""
            End If
        Else
            Dim qwiz As QueryWizard = CType(CurrentWizard, QueryWizard)
            Dim panelCBF As ComponentAttributeGroup
            panelCBF = qwiz.CurrentControlCBF
            Dim fields As New ArrayList
            ' Table panels build the select list from FieldSelectionType, which defaults to "All"
            ' when the property is absent. Other panel types use the wizard's column definitions.
            If panelCBF.Type = "Table" Then
                'Since its a table panel lets create query string from selected fields
                Dim fieldSelectionType As String = panelCBF.GetPropertyString("FieldSelectionType", False, "All")
                Dim queryFields = TableQueryPanel.GetFieldsToSelect(qwiz.PageCBF, qwiz.CurrentControlCBF, theWizard.TableDefinition, fieldSelectionType)
                fields.AddRange(CType(queryFields, ICollection))
                sqlString = PageBuilderQueryPanel.GetSQLString(qwiz.CurrentControlCBF, qwiz.PageCBF, fields)
            Else
                sqlString = PageBuilderQueryPanel.GetSQLString(qwiz.CurrentControlCBF, qwiz.PageCBF, PageBuilderWizardDialog.Instance.ColumnDefs)
            End If

        End If
        ' The editor is prepared for SQL preview before its text is assigned.
        PageBuilderQueryPanel.InitSQLPreview(_mvFinishStepSyntaxEditor)
        _mvFinishStepSyntaxEditor.Document.Text = sqlString
        IsInitialized = True

        ' Finish is enabled on the button and on the wizard, and IsFinish is set, all before
        ' MyBase.OnShowStep runs.
        CType(Wizard, PageBuilderBaseWizard).FinishButton.Enabled = True
        Wizard.FinishEnabled = True
        IsFinish = True
        MyBase.OnShowStep(e)
    End Sub


End Class
End Namespace
