' Provides the wizard step where the user names a new function, and keeps a usage label in step
' with the typed name. When the wizard validates the step, the name is first checked against the
' block editor's existing names, and the user may accept a suggested unique name or stay on the
' step. After that the Valid flag decides whether to show ErrorMsg or to save. FieldName
' separately resolves, and caches, the key column of the current wizard's table.
Namespace DesignerUI
Public Class FiltersNameStep
    Inherits TSWizards.BaseStep

#Region "private members"

    ''' <summary>
    ''' Text shown in the warning box when validation finds Valid set to False.
    ''' </summary>
    Private _errorMsg As String = ""
    ''' <summary>
    ''' Cache for FieldName; while it is empty the lookup is repeated on every read.
    ''' </summary>
    Private _fieldName As String = ""

#End Region

    Friend Sub New()
        InitializeComponent()
    End Sub

#Region "public members"

    Public ReadOnly Property ErrorMsg() As String
        Get
            Return _errorMsg
        End Get
    End Property

    ''' <summary>
    ''' When False, the step is cancelled once and the flag is reset to True afterwards, so a
    ''' failure blocks only one attempt.
    ''' </summary>
    Public ReadOnly Property Valid() As Boolean
        Get
            Return _Valid
        End Get
    End Property
    Private _Valid As Boolean = True

#End Region

#Region "private properties"

    ''' <summary>
    ''' Gets the primary key field name of the currently selected table.
    ''' </summary>
    Private ReadOnly Property FieldName() As String
        Get
            ' The lookup runs only while nothing is cached; a name once found is returned from
            ' then on.
            If String.IsNullOrEmpty(_fieldName) Then
                Try
                    Dim wizard As GalvaVik.DesignerUI.FilterWizard = GalvaVik.DesignerUI.FiltersWizardDialog.Instance.CurrentWizard
                    If wizard Is Nothing Then
                        ' "ID" is returned without caching, so a later read can still find a
                        ' wizard.
                        Return "ID"
                    End If

                    'get the primarykey field name
                    Dim tableDef As GalvaVik.Designer.SchemaManagement.XmlTableDefinition = Designer.SchemaManagement.Common.SchemaMgr.GetCurrentlyLinkedTableDefinition(wizard.CurrentTableName)
                    ' Only the first primary column is used, even for a composite key; without a
                    ' key, the first join's FromField is used instead.
                    If tableDef.HasPrimayKey() Then
                        _fieldName = DirectCast(tableDef.GetPrimaryColumns()(0), String)
                    Else
                        'if no primarykey field is present on the table, use the joins information.
                        _fieldName = wizard.Payload.Joins(0)(0).FromField
                    End If
                Catch ex As Exception
                    ' Any failure in the lookup returns "ID" and leaves the cache as it was.
                    Return "ID"
                End Try

                ' A lookup that found an empty name also falls back to "ID" without caching it.
                If String.IsNullOrEmpty(_fieldName) Then
                    Return "ID"
                End If
            End If

            Return _fieldName
        End Get
    End Property

#End Region

#Region "public methods"

    'not used as this step is Show and not used as is a step in a wizard
    Public Sub NameSelectionDialog_Shown(ByVal sender As Object, ByVal e As TSWizards.ShowStepEventArgs)
    End Sub

#End Region

#Region "private methods"

    'if we add more validations on the value, we can add them here.
    Friend Sub SaveSettings()

    End Sub

    ''' <summary>
    ''' For example, the name "MyFilter" shows "Usage: = MyFilter".
    ''' </summary>
    Private Sub UpdateExample()
        lblExamples.Text = "Usage: = " & tbxFuncName.Text

    End Sub

#End Region

    Private Sub DeploymentTypeStep_InitializeStep(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.InitializeStep
        UpdateExample()

    End Sub

    Private Sub DeploymentTypeStep_ValidateStep(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.ValidateStep
        'Validate that the function name isn't already used.
        Dim uniqueName As String = Main.MainForm.Instance.CurrentDesignAndPreviewPage.blockEditor.GetUniqueName(tbxFuncName.Text, False, True)
        ' The comparison ignores case, so a suggestion that differs only in case, such as "total"
        ' versus "Total", counts as the same name.
        If Not String.Equals(uniqueName, tbxFuncName.Text, StringComparison.InvariantCultureIgnoreCase) Then
            ' No keeps the user on the step with the text unchanged; Yes puts in the suggested
            ' name, which also refreshes the example through TextChanged.
            If System.Windows.Forms.MessageBox.Show(tbxFuncName.Text & " is already used. Use " & uniqueName & " instead?", "Select unique name", System.Windows.Forms.MessageBoxButtons.YesNo, System.Windows.Forms.MessageBoxIcon.Question, System.Windows.Forms.MessageBoxDefaultButton.Button1) = Windows.Forms.DialogResult.No Then
                e.Cancel = True
                Exit Sub
            Else
                tbxFuncName.Text = uniqueName
            End If
        End If

        ' Checked only after the name has been settled.
        If Not Valid Then
            e.Cancel = True
            System.Windows.Forms.MessageBox.Show(ErrorMsg, "", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Exclamation)
            _Valid = True
        Else
            SaveSettings()
        End If
    End Sub

    Private Sub tbxFuncName_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles tbxFuncName.TextChanged
        UpdateExample()
    End Sub

    Private Sub SumsCountsNameStep_ShowStep(ByVal sender As Object, ByVal e As TSWizards.ShowStepEventArgs) Handles MyBase.ShowStep

    End Sub
End Class
End Namespace
