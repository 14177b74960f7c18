' A wizard step that lets the user view, check, add, edit and delete the "Initialize when"
' formulas held in the global web config section. The constructor copies the matching formulas
' into a per-step cache, and initAuditTrailInitFormulas rebuilds the checked list box from that
' cache after each change. The handlers work only on the cache, and the add and edit dialogs
' receive the cache itself. SaveData writes the cache back only when its IsUpdated flag is set,
' keeping every other formula in the section.
Imports System.Windows.Forms
Imports System.Web.UI.WebControls

Namespace DesignerUI.IXVIVAN
<System.Reflection.Obfuscation(Exclude:=True, ApplyToMembers:=True)> Partial Public Class InitializationFormulaStep
    Inherits IXVIVANBaseSelectStep
    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Dim aryFormulas As Designer.WebConfigDataAccessLayerWhereClauseSection.Formula() = Designer.WebConfigSettings.GetWebConfigGlobalSettingsSection().Formulas
        Dim formula As Designer.WebConfigDataAccessLayerWhereClauseSection.Formula
        ' The section may have no formulas, and entries or their Event may be Nothing, so each is
        ' checked before the prefix test.
        If (aryFormulas IsNot Nothing) Then
            For Each formula In aryFormulas
                If (formula IsNot Nothing) Then
                    If ((formula.Event IsNot Nothing) AndAlso (formula.Event.StartsWith("Initialize when"))) Then
                        InitializeFormulaCache.Add(formula)
                    End If
                End If
            Next
        End If
        ' Must run after the cache is filled, since the list box is built only from the cache.
        initAuditTrailInitFormulas()
    End Sub

    ''' <summary>
    ''' OnInitializeStep -- executed every time the step is gui'ed
    ''' </summary>
    ''' <param name="e">EventArgs</param>
    Protected Overrides Sub OnInitializeStep(ByVal e As System.EventArgs)
    End Sub

    Private Sub initWhereClauses()
    End Sub

    Private Sub ListBox_ItemCheck(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemCheckEventArgs) Handles cbxStrings.ItemCheck
        Dim strSelectedItem As String = cbxStrings.Items(e.Index).ToString()
        ' The cache is looked up by the list item's display text, the same text
        ' initAuditTrailInitFormulas builds for each formula.
        Dim entry As Designer.WebConfigDataAccessLayerWhereClauseSection.Formula = InitializeFormulaCache(strSelectedItem)
        Dim newCheckChecked As Boolean = False
        If (e.NewValue = CheckState.Checked) Then newCheckChecked = True Else newCheckChecked = False
        ' Only a real change of the Apply flag marks the cache as updated, so re-checking an item
        ' to its current state causes no save.
        If (Not (entry.Apply = newCheckChecked)) Then
            InitializeFormulaCache.IsUpdated = True
        End If
        If (e.NewValue = CheckState.Checked) Then entry.Apply = True Else entry.Apply = False
        InitializeFormulaCache.Add(entry)
    End Sub

    Friend Sub initAuditTrailInitFormulas()
        cbxStrings.Items.Clear()
        ' ListItem is used as a text/value pair: the value is the Apply flag as a string, e.g.
        ' CStr(True) gives "True", which matches "true" below because the comparison ignores case.
        Dim listOfItems As New List(Of ListItem)
        Dim formula As Designer.WebConfigDataAccessLayerWhereClauseSection.Formula
        Dim description As String
        For Each formula In InitializeFormulaCache.Values()
            If ((formula IsNot Nothing) AndAlso (formula.Event.StartsWith("Initialize when"))) Then
                ' For example, Event "Initialize when inserting", ColumnName "Status" and Value
                ' "New" give "Initialize when inserting Status = New".
                description = formula.Event + " " + formula.ColumnName + " = " + formula.Value
                listOfItems.Add(New ListItem(description, CStr(formula.Apply)))
            End If
        Next
        Dim newListItem As ListItem
        For Each newListItem In listOfItems
            cbxStrings.Items.Add(newListItem.Text, String.Equals(newListItem.Value, "true", StringComparison.OrdinalIgnoreCase))
        Next
    End Sub


    Private Sub btnAdd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAdd.Click
        ' The third argument is False here, while the edit handler passes True together with the
        ' selected item; the list is rebuilt after the modal dialog closes.
        Dim selectFormulaEditor As New GlobalWhereClauseEditor("Initialize", InitializeFormulaCache, False, Nothing)
        selectFormulaEditor.Text = "Add Initialization Formula"
        selectFormulaEditor.ShowDialog()
        selectFormulaEditor.Dispose()
        initAuditTrailInitFormulas()
    End Sub

    Private Sub btnEdit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnEdit.Click
        If Not (cbxStrings Is Nothing) Then
            ' The double negation means the editor opens only when an item is selected; otherwise
            ' nothing happens.
            If Not (Not (cbxStrings.SelectedItem Is Nothing)) Then
            Else
                Dim selectFormulaEditor As New GlobalWhereClauseEditor("Initialize", InitializeFormulaCache, True, cbxStrings.SelectedItem)
                selectFormulaEditor.Text = "Edit Initialization Formula"
                selectFormulaEditor.ShowDialog()
                selectFormulaEditor.Dispose()
                initAuditTrailInitFormulas()
            End If
        End If
    End Sub

    Private Sub btnDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDelete.Click
        If ((cbxStrings IsNot Nothing) AndAlso (cbxStrings.SelectedItem IsNot Nothing)) Then
            ' Removal is keyed by the selected item's display text, and the flag is set here so
            ' that SaveData writes the deletion.
            InitializeFormulaCache.Remove(cbxStrings.SelectedItem.ToString())
            InitializeFormulaCache.IsUpdated = True
            Me.SuspendLayout()
            initAuditTrailInitFormulas()
            Me.ResumeLayout(False)
        End If
    End Sub

    Friend Overrides Sub SaveData()
        If (InitializeFormulaCache.IsUpdated) Then
            Dim globalSection As Designer.WebConfigDataAccessLayerWhereClauseSection.DataAccessLayerWhereClause = Designer.WebConfigSettings.GetWebConfigGlobalSettingsSection()
            Dim aryFormulas As New List(Of Designer.WebConfigDataAccessLayerWhereClauseSection.Formula)
            Dim formulaItem As Designer.WebConfigDataAccessLayerWhereClauseSection.Formula
            ' Formulas that are not initialization formulas, including those whose Event is
            ' Nothing, are kept in their order, and Nothing entries are dropped.
            If (globalSection.Formulas IsNot Nothing) Then
            For Each formulaItem In globalSection.Formulas
                If (formulaItem Is Nothing) Then Continue For
                If ((formulaItem.Event IsNot Nothing) AndAlso formulaItem.Event.StartsWith("Initialize when")) Then Continue For
                aryFormulas.Add(formulaItem)
            Next
            End If
            ' Cache entries are appended after the kept formulas; with three section formulas, two
            ' of them initialization ones, and one cached formula, the result holds two.
            For Each formulaItem In InitializeFormulaCache.Values()
                aryFormulas.Add(formulaItem)
            Next
            globalSection.Formulas = aryFormulas.ToArray()
            Dim myWebConfigAttr As Designer.WebConfigSettings = New Designer.WebConfigSettings(False)
            myWebConfigAttr.UpdateGlobalWhereClauseSection(globalSection)
            ' Tells the base step that a rebuild is needed after the config was written.
            MyBase._ShouldRebuildNow = True
        End If
    End Sub

    ''' <summary>
    ''' Each step instance owns its own cache, created with the form.
    ''' </summary>
    Private _InitializeFormulaCache As New AuditTrailFormulaCache
    Friend ReadOnly Property InitializeFormulaCache() As AuditTrailFormulaCache
        Get
            Return _InitializeFormulaCache
        End Get
    End Property

End Class
End Namespace
