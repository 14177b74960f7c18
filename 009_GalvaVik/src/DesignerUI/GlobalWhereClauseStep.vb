' Wizard step that shows the global WHERE clauses held in
' BatchMeisterWizard.GlobalWhereClauseCache as a checked list, where each item's check box mirrors
' the clause's Apply flag. Add and Edit open a GlobalWhereClauseEditor modally and then rebuild
' the list from the cache. Delete removes the entry whose key equals the selected item's text.
' Checking or unchecking an item writes Apply back into the cache and raises the cache's IsUpdated
' flag only when Apply actually changes.
Imports System.ComponentModel
Imports System.Web.UI.WebControls
Imports GalvaVik.Designer.ASPDbTransitionHelper
Imports TSWizards
Imports GalvaVik.DesignerUI
Imports GalvaVik.Designer.WebConfigDataAccessLayerWhereClauseSection

Namespace DesignerUI
    Partial Friend Class GlobalWhereClauseStep

        Private Const notFound As String = "___!not0123456789Found!___"
        Private _isListUpdating As Boolean = False
        Private _currentPasswordField As String = ""
        Private _showToEditNote As Boolean = False
        ''' <summary>
        ''' Shared, so its value is common to every instance of this step.
        ''' </summary>
        Private Shared _toAsk As Boolean = True

        Friend Sub New()
            MyBase.New()

            'This call is required by the Windows Form Designer.
            InitializeComponent()

        End Sub

        ''' <summary>
        ''' Overriding without calling MyBase skips the base step initialization; the list is filled
        ''' only when initWhereClauses is called.
        ''' </summary>
        Protected Overloads Overrides Sub OnInitializeStep(ByVal e As System.EventArgs)
            'NOT REQUIRED
        End Sub

        Friend Sub initWhereClauses()
            cbxStrings.Items.Clear()

            ' Display text uses the operator returned by ConvertStringToOperator, while the cache
            ' key from GetHashCode uses the raw Operand; each item's value carries Apply as text.
            Dim whereClauseList As New List(Of System.Web.UI.WebControls.ListItem)()
            For Each objs As GalvaVik.Designer.WebConfigDataAccessLayerWhereClauseSection.WhereClause In BatchMeisterWizard.GlobalWhereClauseCache.Values()
                If objs IsNot Nothing Then
                    Dim alias1 As String = objs.LHS + " " + BatchMeisterWizard.ConvertStringToOperator(objs.Operand) + " " + objs.RHS

                    whereClauseList.Add(New System.Web.UI.WebControls.ListItem(alias1, CStr(objs.Apply)))
                End If
            Next

            For Each listItem As System.Web.UI.WebControls.ListItem In whereClauseList
                ' CStr on a Boolean yields "True" or "False", hence the case-insensitive compare
                ' against "true" to restore each check state.
                Me.cbxStrings.Items.Add(listItem.Text, String.Equals(listItem.Value, "true", StringComparison.OrdinalIgnoreCase))
            Next
        End Sub

        ''' <summary>
        ''' Skips occurrences of attrib until the text after one, trimmed, starts with "=", then
        ''' returns what lies between the next pair of double quotes. For attrib name in id="1" name
        ''' = "abc", i reaches 11, the quotes sit at 14 and 18, and abc is returned. Empty inputs or
        ''' no match return notFound, and no opening quote returns an empty string.
        ''' </summary>
        Private Shared Function GetValue(ByVal attrib As String, ByVal sToParse As String) As String
            If sToParse <> "" AndAlso attrib <> "" Then
                Dim i As Integer = 0
                While (sToParse.Substring(i).Trim().StartsWith("=") = False)
                    i = sToParse.IndexOf(attrib, i)
                    If i < 0 Then Return notFound
                    i = i + attrib.Length
                End While
                i = sToParse.IndexOf(""""c, i) + 1
                If i = 0 Then Return ""

                Dim j As Integer = sToParse.IndexOf(""""c, i)
                Return sToParse.Substring(i, j - i)
            Else
                Return notFound
            End If
        End Function

        Private Sub btnAdd_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnAdd.Click
            ' After the modal dialog closes, the list is rebuilt from the cache, so whatever the
            ' cache holds at that point is shown.
            Dim eddy As New GlobalWhereClauseEditor("WHERE", False, Nothing)
            eddy.Text = "Add Global WHERE Clause"
            eddy.ShowDialog()
            initWhereClauses()
        End Sub

        Private Sub btnEdit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnEdit.Click
            If cbxStrings IsNot Nothing Then
                If cbxStrings.SelectedItem IsNot Nothing Then
                    Dim eddy As New GlobalWhereClauseEditor("WHERE", True, cbxStrings.SelectedItem)
                    eddy.Text = "Edit Global WHERE Clause"
                    eddy.ShowDialog()
                    initWhereClauses()
                End If
            End If
        End Sub

        Private Sub btnDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDelete.Click
            If cbxStrings IsNot Nothing Then
                If cbxStrings.SelectedItem IsNot Nothing Then
                    Dim whereClauseStr As String = cbxStrings.SelectedItem.ToString()
                    ' The selected item's text is used directly as the cache key; Remove does
                    ' nothing when no entry has that key.
                    BatchMeisterWizard.GlobalWhereClauseCache.Remove(whereClauseStr)
                    BatchMeisterWizard.GlobalWhereClauseCache.IsUpdated = True

                    ' Bug 29008 fix: Suspend the layout when reloading all the formulas
                    Me.SuspendLayout()
                    initWhereClauses()
                    Me.ResumeLayout(False)
                End If
            End If
        End Sub

        Private Sub cbxStrings_ItemCheck(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemCheckEventArgs) Handles cbxStrings.ItemCheck
            ' ItemCheck fires before the check state changes, so e.NewValue is the state being
            ' applied while t.Apply still holds the old one.
            Dim checkItemText As String = cbxStrings.Items(e.Index).ToString()
            Dim t As GalvaVik.Designer.WebConfigDataAccessLayerWhereClauseSection.WhereClause = BatchMeisterWizard.GlobalWhereClauseCache.GetObject(checkItemText)

            Dim check As Boolean = False
            If e.NewValue = System.Windows.Forms.CheckState.Checked Then
                check = True
            Else
                check = False
            End If

            ' Bug 24239 fix: set IsUpdated property to True if Apply checkstate has changed
            If t.Apply <> check Then
                BatchMeisterWizard.GlobalWhereClauseCache.IsUpdated = True
            End If

            If e.NewValue = System.Windows.Forms.CheckState.Checked Then
                t.Apply = True
            Else
                t.Apply = False
            End If
            ' Re-adding under the same key replaces the stored entry, keeping the cached Apply
            ' value in step with the check box.
            BatchMeisterWizard.GlobalWhereClauseCache.Add(t)
        End Sub

    End Class
End Namespace
