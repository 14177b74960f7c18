' Renames the custom query being edited in the page builder wizard, checking the new name and then
' carrying it into every place the wizard's shared state holds the old one. The caller creates it
' with the old name, and OK either closes at once (when DoNotValidate is set) or runs the checks
' in turn. After the checks pass, the dialog updates where-clause table aliases, bracketed operand
' references, the query definition's table alias and the DBTables entry, all on the
' PageBuilderWizardDialog.Instance singleton, then closes with OK. Cancel closes with Cancel and
' changes nothing.
Imports System.Windows.Forms
Imports GalvaVik.DesignerUI.Dialogs
Imports GalvaVik.Designer
Imports BaseClasses.Utils

Namespace DesignerUI
    Friend Class RenameQueryDialog

        Friend Sub New()
            MyBase.New()
            Me.InitializeComponent()
        End Sub

        ''' <summary>
        ''' The old name is shown in the caption and the prompt and preselected in the text box. The
        ''' form widens to fit a long prompt: with the label at Left 12 and Width 400, a form
        ''' narrower than 412 becomes 422 wide.
        ''' </summary>
        Friend Sub New(ByVal oldName As String)
            Me.New()
            Me.Text = "Rename """ & oldName & """"
            Me.lblPrompt.Text = "Please enter a new name for """ & oldName & """"
            txtNewQueryName.Text = oldName
            txtNewQueryName.SelectAll()
            txtNewQueryName.Focus()

            If Me.Width < lblPrompt.Left + lblPrompt.Width Then
                Me.Width = lblPrompt.Left + lblPrompt.Width + 10
            End If
        End Sub  'New

        Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
            Me.DialogResult = Windows.Forms.DialogResult.Cancel
            Me.Close()
        End Sub

        ''' <summary>
        ''' When DoNotValidate is set, the dialog returns OK without checking the name and without
        ''' touching the wizard state, so the caller must apply the rename itself.
        ''' </summary>
        Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
            If _DoNotValidate Then
                Me.DialogResult = Windows.Forms.DialogResult.OK
                Me.Close()
                Return
            End If

            Dim reason As String = Nothing
            Dim tabledef As DatabaseTable = Nothing
            Dim oldKey As String = Nothing
            ' The checks run in order: empty, then invalid as a table name, then already in use.
            ' The first failure shows a message and leaves the dialog open with no state changed.
            If txtNewQueryName.Text = "" Then
                MessageBox.Show(Me, "Please enter a name for this custom query.", "Query Name Missing", MessageBoxButtons.OK)
            ElseIf Not Designer.SchemaManagement.TableSchemaManager.IsValidTableName(txtNewQueryName.Text, reason) Then
                MessageBox.Show(Me, """" & txtNewQueryName.Text & """ is invalid " & reason & " Please select another name for this custom query.", "Query Name Invalid", MessageBoxButtons.OK)
            ElseIf Dialogs.NewQueryDialog.IsNameInUse(txtNewQueryName.Text, False, Nothing, Nothing, PageBuilderWizardDialog.Instance.DBConnectionList, False, Nothing) Then
                MessageBox.Show(Me, """" & txtNewQueryName.Text & """ is already used.  Please select another name for this custom query.", "Query Name In Use", MessageBoxButtons.OK)
            Else
                ' The old name is kept before QueryName is overwritten because every match below
                ' is made against it.
                Dim oldQueryName As String = PageBuilderWizardDialog.Instance.QueryName
                PageBuilderWizardDialog.Instance.QueryName = txtNewQueryName.Text
                If Not PageBuilderWizardDialog.Instance.QueryDef Is Nothing Then
                    If Not PageBuilderWizardDialog.Instance.QueryDef.whereClauses Is Nothing Then
                        Dim aliasToWhereclauseHash As Hashtable
                        For Each aliasToWhereclauseHash In PageBuilderWizardDialog.Instance.QueryDef.whereClauses.Values
                            'Update regular Simple Where clause
                            If StringUtils.InvariantLCase(aliasToWhereclauseHash("TableAlias")) = StringUtils.InvariantLCase(oldQueryName) Then
                                aliasToWhereclauseHash("TableAlias") = txtNewQueryName.Text
                            End If
                            ' update the "Where" clause operand if it references the results in this custom query.
                            Dim oldBracketName As String = "[" & oldQueryName & "]"
                            ' Only operands that begin with the bracketed old name are rewritten,
                            ' and Replace then swaps every occurrence. Renaming Q1 to Q2 turns
                            ' "[Q1].Total" into "[Q2].Total".
                            If Not IsNothing(aliasToWhereclauseHash("Operand.Value")) AndAlso DirectCast(aliasToWhereclauseHash("Operand.Value"), String).StartsWith(oldBracketName) Then
                                Dim newBracketName As String = "[" & txtNewQueryName.Text & "]"
                                Dim newOperand As String = DirectCast(aliasToWhereclauseHash("Operand.Value"), String).Replace(oldBracketName, newBracketName)
                                aliasToWhereclauseHash("Operand.Value") = newOperand
                            End If
                        Next
                        ' The alias is moved by removing it and adding it again, with the new name
                        ' passed as both arguments.
                        If PageBuilderWizardDialog.Instance.QueryDef.TableAliasExists(oldQueryName) Then
                            ' If this query is already used by another query as a table dependency, update
                            ' the dependency hash.
                            PageBuilderWizardDialog.Instance.QueryDef.RemoveTableAlias(oldQueryName)
                            PageBuilderWizardDialog.Instance.QueryDef.AddTableAlias(txtNewQueryName.Text, txtNewQueryName.Text)
                        End If
                    End If
                End If

                ' The key is found case-insensitively, and Exit For keeps oldKey as the key
                ' actually stored. The removal waits until after the loop, so the collection is
                ' not changed while it is being enumerated.
                For Each oldKey In PageBuilderWizardDialog.Instance.DBTables.Keys
                    If StringUtils.InvariantLCase(oldKey).Equals(StringUtils.InvariantLCase(oldQueryName)) Then
                        tabledef = CType(PageBuilderWizardDialog.Instance.DBTables(oldKey), DatabaseTable)
                        Exit For
                    End If
                Next
                If Not tabledef Is Nothing Then
                    ' The table keeps its object but gets the new alias and is filed under the new
                    ' name as its key.
                    tabledef.TableAlias = txtNewQueryName.Text
                    PageBuilderWizardDialog.Instance.DBTables.Remove(oldKey)
                    PageBuilderWizardDialog.Instance.DBTables.Add(txtNewQueryName.Text, tabledef)
                End If

                Me.DialogResult = Windows.Forms.DialogResult.OK
                Me.Close()
            End If
        End Sub

        ''' <summary>
        ''' Set by the caller before showing the dialog to skip validation and the state updates in
        ''' OK.
        ''' </summary>
        Friend Property DoNotValidate() As Boolean
            Get
                Return _DoNotValidate
            End Get
            Set(ByVal Value As Boolean)
                _DoNotValidate = Value
            End Set
        End Property
        Private _DoNotValidate As Boolean = False

    End Class

End Namespace
