' Shows the "Initialize when" formulas from BatchMeisterWizard.AuditTrailFormulaCache in a checked
' list box and lets the user switch them on or off, add, edit and delete them.
' initAuditTrailInitFormulas rebuilds the list from the cache each time, and every button handler
' calls it after changing anything. The check handler writes the new state into the cached
' formula's Apply and sets the cache's IsUpdated flag only when that state really changes. A list
' item's display text is what the handlers use to find a formula in the cache.
Imports TSWizards
Imports GalvaVik.Designer

Namespace DesignerUI
Friend Class InitializationFormulaStep
    Inherits TSWizards.BaseStep

    ''' <summary>
    ''' Sentinel that GetValue returns for empty input or a missing attribute, kept apart from "",
    ''' which means the attribute was found but has no quoted value.
    ''' </summary>
    Private Const notFound As String = "___!not0123456789Found!___"

    Private Shared _toAsk As Boolean = True
    Private _isListUpdating As Boolean = False
    Private _currentPasswordField As String = ""
    Private _showToEditNote As Boolean = False

    Friend Sub New()
        InitializeComponent()
        ' Without AD, adding and checking are switched off, but Edit and Delete stay enabled.
        If Not SecurityWizard.ADEnabled Then
            btnAdd.Enabled = False
            cbxStrings.Enabled = False
        End If
    End Sub

    Protected Overrides Sub OnInitializeStep(ByVal e As System.EventArgs)
    End Sub

    Private Sub initWhereClauses()
    End Sub

    Private Sub ListBox_ItemCheck(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemCheckEventArgs) Handles cbxStrings.ItemCheck
        Dim strName As String = cbxStrings.Items(e.Index).ToString

        ' The item's display text is the key used to look up the formula in the cache.
        Dim oFormula As WebConfigDataAccessLayerWhereClauseSection.Formula = BatchMeisterWizard.AuditTrailFormulaCache(strName)

        Dim isChecked As Boolean = False

        ' ItemCheck is raised before the box changes, so NewValue is the state being applied and
        ' Apply still holds the old one.
        If e.NewValue = CheckState.Checked Then isChecked = True Else isChecked = False

        ' Only flag it as a change if there was a change!
        If oFormula.Apply <> isChecked Then BatchMeisterWizard.AuditTrailFormulaCache.IsUpdated = True

        If e.NewValue = CheckState.Checked Then oFormula.Apply = True Else oFormula.Apply = False

        BatchMeisterWizard.AuditTrailFormulaCache.Add(oFormula)

    End Sub


    Friend Sub initAuditTrailInitFormulas()

        Me.cbxStrings.Items.Clear()

        ' ListItem pairs the display text with Apply, which becomes the string "True" or "False"
        ' as the item's value.
        Dim availableFormulas As List(Of Web.UI.WebControls.ListItem) = New List(Of Web.UI.WebControls.ListItem)

        Dim oFormula As WebConfigDataAccessLayerWhereClauseSection.Formula
        Dim displayString As String

        For Each oFormula In BatchMeisterWizard.AuditTrailFormulaCache.Values()
            ' Null entries are skipped, and only events starting with "Initialize when" are
            ' listed, for example "Initialize when Status = Open".
            If Not (oFormula Is Nothing) AndAlso (oFormula.Event.StartsWith("Initialize when")) Then
                displayString = String.Concat(oFormula.Event, " ", oFormula.ColumnName, " = ",
                                              oFormula.Value)
                availableFormulas.Add(New Web.UI.WebControls.ListItem(displayString, oFormula.Apply))
            End If
        Next

        For Each formula As Web.UI.WebControls.ListItem In availableFormulas
            ' A case-insensitive match on "true" turns the stored Apply string back into the check
            ' state, so "True" gives a checked item.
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
        ' Moves i past each match of attrib until the rest of the text, trimmed, starts with "=".
        ' For example, with attrib "name" and text name = "abc", i becomes 4 and the loop stops.
        Do Until sToParse.Substring(i).Trim().StartsWith("=")
            i = sToParse.IndexOf(attrib, i)
            If i < 0 Then Return notFound
            'continue from where we found the attribute
            i = i + attrib.Length
        Loop

        ' Finds the first quote after the attribute. In the example it is at 7, so i becomes 8,
        ' and with the closing quote at 11 the result is Substring(8, 3) = "abc".
        i = sToParse.IndexOf(""""c, i) + 1
        ' IndexOf gave -1, so there is no opening quote.
        If i = 0 Then Return ""


        Dim j As Integer = sToParse.IndexOf(""""c, i)
        Return sToParse.Substring(i, j - i)

    End Function

    Private Sub btnAdd_Click(sender As Object, e As System.EventArgs) Handles btnAdd.Click

        ' The editor opens in add mode with no item. ShowDialog is modal, so the list is rebuilt
        ' only after the editor closes.
        Dim edFormula As GlobalWhereClauseEditor = New GlobalWhereClauseEditor("Initialize", False, Nothing)
        edFormula.Text = "Add Initialization Formula"

        edFormula.ShowDialog()

        initAuditTrailInitFormulas()

    End Sub

    Private Sub btnEdit_Click(sender As Object, e As System.EventArgs) Handles btnEdit.Click
        If cbxStrings IsNot Nothing Then
            If cbxStrings.SelectedItem IsNot Nothing Then
                Dim edFormula As GlobalWhereClauseEditor = New GlobalWhereClauseEditor("Initialize", True,
                                                                                       cbxStrings.SelectedItem)
                edFormula.Text = "Edit Initialization Formula"

                edFormula.ShowDialog()

                initAuditTrailInitFormulas()

            End If
        End If
    End Sub

    Private Sub btnDelete_Click(sender As Object, e As System.EventArgs) Handles btnDelete.Click
        If cbxStrings IsNot Nothing Then
            If cbxStrings.SelectedItem IsNot Nothing Then
                BatchMeisterWizard.AuditTrailFormulaCache.Remove(cbxStrings.SelectedItem.ToString())
                BatchMeisterWizard.AuditTrailFormulaCache.IsUpdated = True
                ' The layout is suspended while the list is cleared and refilled, so it is laid
                ' out once instead of after every item.
                Me.SuspendLayout()
                initAuditTrailInitFormulas()
                Me.ResumeLayout(False)
            End If
        End If
    End Sub
End Class
End Namespace
