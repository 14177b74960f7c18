' Offers the same checked-list editing as the initialization step, but for formulas in
' BatchMeisterWizard.AuditTrailFormulaCache whose event begins with "Validate when".
' initAuditTrailValidationFormulas refills the list from the shared cache, and the Add, Edit and
' Delete handlers call it again after the modal editor closes or an entry is removed. Checking or
' unchecking an item sets that formula's Apply and marks the cache as updated when the value
' differs. Items are matched to cache entries by their display text.
Imports TSWizards
Imports GalvaVik.Designer

Namespace DesignerUI
Friend Class ValidateFormulaStep
    Inherits TSWizards.BaseStep

    ''' <summary>
    ''' GetValue returns this marker when either argument is empty or the attribute is never
    ''' followed by "=". A missing opening quote gives "" instead.
    ''' </summary>
    Private Const notFound As String = "___!not0123456789Found!___"

    Private Shared _toAsk As Boolean = True
    Private _isListUpdating As Boolean = False
    Private _currentPasswordField As String = ""
    Private _showToEditNote As Boolean = False

    Friend Sub New()
        InitializeComponent()
        ' Only Add and checking depend on ADEnabled. Edit and Delete are left as they are.
        If Not SecurityWizard.ADEnabled Then
            btnAdd.Enabled = False
            cbxStrings.Enabled = False
        End If
    End Sub

    Protected Overrides Sub OnInitializeStep(ByVal e As System.EventArgs)
    End Sub


    Friend Sub initAuditTrailValidationFormulas()

        Me.cbxStrings.Items.Clear()

        ' Apply is stored as each ListItem's string value, "True" or "False", and read back when
        ' the checked items are added.
        Dim availableFormulas As List(Of Web.UI.WebControls.ListItem) = New List(Of Web.UI.WebControls.ListItem)

        Dim oFormula As WebConfigDataAccessLayerWhereClauseSection.Formula
        Dim displayString As String

        For Each oFormula In BatchMeisterWizard.AuditTrailFormulaCache.Values()
            ' Nothing entries and formulas of other event kinds are left out. The shown text is
            ' "Event ColumnName = Value".
            If Not (oFormula Is Nothing) AndAlso (oFormula.Event.StartsWith("Validate when")) Then
                displayString = String.Concat(oFormula.Event, " ", oFormula.ColumnName, " = ",
                                              oFormula.Value)
                availableFormulas.Add(New Web.UI.WebControls.ListItem(displayString, oFormula.Apply))
            End If
        Next

        For Each formula As Web.UI.WebControls.ListItem In availableFormulas
            ' For example, Apply = False is stored as "False", which does not equal "true", so the
            ' item is added unchecked.
            cbxStrings.Items.Add(formula.Text, String.Equals(formula.Value, "true", StringComparison.OrdinalIgnoreCase))
        Next

    End Sub


    ''' <param name="attrib">attribute name to look for</param>
    ''' <param name="sToParse">string to parse</param>
    ''' <returns>attribute's value</returns>
    Private Shared Function GetValue(ByVal attrib As String, ByVal sToParse As String) As String
        Dim i As Integer

        If sToParse Is Nothing OrElse sToParse = "" OrElse attrib Is Nothing OrElse attrib = "" Then
            Return notFound
        End If

        'loop through string until attribute = "xxx"
        i = 0
        ' Each pass searches for attrib from i and moves past it. The loop ends once the remaining
        ' text, with spaces trimmed, begins with "=", or it returns the marker when no further
        ' match exists.
        Do Until sToParse.Substring(i).Trim().StartsWith("=")
            i = sToParse.IndexOf(attrib, i)
            If i < 0 Then Return notFound
            'continue from where we found the attribute
            i = i + attrib.Length
        Loop

        ' Adding 1 turns a missing quote (-1) into 0 and a found quote into the index of the
        ' value's first character.
        i = sToParse.IndexOf(""""c, i) + 1
        If i = 0 Then Return ""


        Dim j As Integer = sToParse.IndexOf(""""c, i)
        Return sToParse.Substring(i, j - i)

    End Function

    Private Sub btnAdd_Click(sender As Object, e As System.EventArgs) Handles btnAdd.Click

        ' "Validate" together with False and Nothing opens the editor in add mode.
        Dim edFormula As GlobalWhereClauseEditor = New GlobalWhereClauseEditor("Validate", False, Nothing)
        edFormula.Text = "Add Validation Formula"

        edFormula.ShowDialog()

        initAuditTrailValidationFormulas()

    End Sub

    Private Sub btnEdit_Click(sender As Object, e As System.EventArgs) Handles btnEdit.Click
        If cbxStrings IsNot Nothing Then
            If cbxStrings.SelectedItem IsNot Nothing Then
                ' The selected item's display text is handed to the editor as the formula to edit.
                Dim edFormula As GlobalWhereClauseEditor = New GlobalWhereClauseEditor("Validate", True,
                                                                                       cbxStrings.SelectedItem)
                edFormula.Text = "Edit Validation Formula"

                edFormula.ShowDialog()

                initAuditTrailValidationFormulas()

            End If
        End If
    End Sub

    Private Sub btnDelete_Click(sender As Object, e As System.EventArgs) Handles btnDelete.Click
        If cbxStrings IsNot Nothing Then
            If cbxStrings.SelectedItem IsNot Nothing Then
                ' Removes the entry by the selected item's display text, then flags the cache so
                ' the deletion counts as a change.
                BatchMeisterWizard.AuditTrailFormulaCache.Remove(cbxStrings.SelectedItem.ToString())
                BatchMeisterWizard.AuditTrailFormulaCache.IsUpdated = True
                Me.SuspendLayout()
                initAuditTrailValidationFormulas()
                Me.ResumeLayout(False)
            End If
        End If
    End Sub

    Private Sub cbxStrings_ItemCheck(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemCheckEventArgs) Handles cbxStrings.ItemCheck
        Dim strName As String = cbxStrings.Items(e.Index).ToString

        Dim oFormula As WebConfigDataAccessLayerWhereClauseSection.Formula = BatchMeisterWizard.AuditTrailFormulaCache(strName)

        Dim isChecked As Boolean = False

        ' NewValue is the state the item is about to take, because ItemCheck fires before the
        ' checked state changes.
        If e.NewValue = CheckState.Checked Then isChecked = True Else isChecked = False

        ' Only flag it as a change if there was a change!
        If oFormula.Apply <> isChecked Then BatchMeisterWizard.AuditTrailFormulaCache.IsUpdated = True

        ' Apply is set on every event, even when the value is unchanged. IsUpdated was raised only
        ' for a real change.
        If e.NewValue = CheckState.Checked Then oFormula.Apply = True Else oFormula.Apply = False

        BatchMeisterWizard.AuditTrailFormulaCache.Add(oFormula)
    End Sub
End Class
End Namespace
