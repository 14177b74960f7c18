Imports System.Web.UI.WebControls

Imports GalvaVik.Designer
Imports GalvaVik.Designer.TableNamingManager
Imports GalvaVik.Designer.SchemaManagement
Imports GalvaVik.DesignerUI.TableProperties

Namespace DesignerUI.Dialogs
Partial Friend Class FieldRenameDialog
    Private _tableInfo As TableSchemaManager

    Private _uniqueFieldName As String
    Friend Shared myTableInfo As TableSchemaManager
    Friend Shared myUniqueFieldName As String

    ''' <summary>
    ''' The schema manager comes from the table and connection currently selected on
    ''' TablePropertiesPage.
    ''' </summary>
    Friend Sub New(ByRef tableInfo As TableSchemaManager, ByVal uniqueFieldName As String)

        _tableInfo = TablePropertiesPage.scmgr.GetTableSchemaManager(TablePropertiesPage.selectedTableName, _
                                                           TablePropertiesPage.currentConnectionName)
        ' These shared copies are overwritten by every new dialog, so they reflect the most
        ' recently opened one.
        myTableInfo = _tableInfo
        _uniqueFieldName = uniqueFieldName
        myUniqueFieldName = uniqueFieldName
        InitializeComponent()
        Text = "Map " + uniqueFieldName + " Field"
        MyInitialize()

        ' Add any initialization after the InitializeComponent() call

        KeyPreview = True
    End Sub

    ''' <summary>
    ''' Builds the options. First comes "is a new field", whose value is this field's own name. Then
    ''' comes one entry per column marked Delete that another new field has not already claimed.
    ''' </summary>
    Friend Sub MyInitialize()
        Dim tableDef As XmlTableDefinition = _tableInfo.MyTableDef
        ' Get what the table definition would be if we accepted all the changes into the database.
        Dim oldTableDef As XmlTableDefinition = _tableInfo.TableDefintionAccordingToSchema

        ' Put all the columns into the Columns collection for easier manipulsation below
        Dim columns() As ColumnDefinition = tableDef.GetColumns
        Dim currentColumn As ColumnDefinition = Nothing

        Dim oldcolumns() As ColumnDefinition = Nothing
        If Not IsNothing(oldTableDef) Then
            oldcolumns = oldTableDef.GetColumns
        End If

        If IsNothing(oldTableDef) Then
            ' If there is no table defintion according to the schema yet, then our original table def
            ' is the same as a table def with no changes (i.e. according to the current schema).
            oldTableDef = tableDef
        End If
        ' With no schema-side definition, the current columns also serve as the old columns.
        If IsNothing(oldcolumns) Then
            oldcolumns = columns
        End If

        cmbOptions.SuspendLayout()
        cmbOptions.Items.Clear()
        ' Add the option to say this is a completely new field.
        cmbOptions.Items.Add(New ListItem("is a new field", _uniqueFieldName))
        Dim i As Integer
        For i = 0 To columns.Length - 1
            currentColumn = columns(i)
            If _tableInfo.GetColumnAction(currentColumn) = ColumnSchemaChanges.MigrationAction.Delete Then
                ' If the column said it would be deleted, make sure it wasn't already renamed to something else
                Dim changes As ColumnSchemaChanges = _tableInfo.GetColumnSchemaChanges(currentColumn)
                If IsNothing(changes.DisplayName) OrElse _
                    changes.DisplayName.CurrentValue = changes.DisplayName.NewValue Then
                    ' Found a column marked for deletion (so not linked to an odl column) that hasn't
                    ' been renamed.  See if there's already a column that renames to this column.
                    Dim alreadyRenameTo As Boolean = True
                    Dim n As Integer = 0
                    For n = 0 To oldcolumns.Length - 1
                        Dim oldColumn As ColumnDefinition = oldcolumns(n)
                        If Not IsNothing(oldColumn) Then
                            If _tableInfo.GetColumnAction(oldColumn) = ColumnSchemaChanges.MigrationAction.Rename Then
                                Dim oldChanges As ColumnSchemaChanges
                                ' The change record is looked up through the old definition by
                                ' unique name.
                                oldChanges = _tableInfo.GetColumnSchemaChanges(oldTableDef.GetColumnByAnyName(oldColumn.UniqueName))
                                If Not IsNothing(oldChanges.DisplayName) AndAlso _
                                   oldChanges.DisplayName.CurrentValue <> oldChanges.DisplayName.NewValue AndAlso _
                                   oldChanges.DisplayName.CurrentValue = currentColumn.UniqueName AndAlso _
                                   oldChanges.DisplayName.NewValue <> _uniqueFieldName Then
                                    alreadyRenameTo = False
                                    Exit For
                                End If

                            End If
                        End If
                    Next
                    If alreadyRenameTo Then
                        Dim text As String = "was previously called " + currentColumn.UniqueName
                        Dim item As New ListItem(text, currentColumn.UniqueName)
                        cmbOptions.Items.Add(item)
                    End If

                End If


            End If
        Next i


        Dim newChanges1 As ColumnSchemaChanges
        ' DisplayName.CurrentValue is the column this field is currently mapped from. It stays
        ' empty when there is no record, so "is a new field" remains selected.
        newChanges1 = _tableInfo.GetColumnSchemaChanges(oldTableDef.GetColumnByAnyName(_uniqueFieldName))

        Dim selectedOption As String = ""
        If Not IsNothing(newChanges1.DisplayName) Then
            selectedOption = newChanges1.DisplayName.CurrentValue
        End If

        cmbOptions.SelectedIndex = 0
        ' Select from the options the current value for this column
        Dim anItem As ListItem
        For Each anItem In cmbOptions.Items
            ' Case-insensitive, so a mapping recorded with different casing still selects its
            ' item.
            If anItem.Value.ToLower = selectedOption.ToLower Then
                cmbOptions.SelectedItem = anItem
                Exit For
            End If
        Next
        cmbOptions.ResumeLayout(False)
        cmbOptions.Select()

        lblInstructions.Text = "The " & _uniqueFieldName & " field had been added to your database table." & _
          "  If this is a completely new field, select 'is a new field'.  If this field is replacing a deleted field," & _
          " select that field."
        ' A count of one means only the "is a new field" option exists.
        If (cmbOptions.Items.Count = 1) Then
            MessageBox.Show( _
                "All of the fields marked deleted are already renamed to other fields.  Therefore, any other " & _
                "new fields are new and cannot be renamed.", _
                "No More Fields To Remap", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End If
    End Sub

    ' At this point, the changes are saved here.  
    ' When user navigates away from the TableLayout screen, that's when the Accept Schema Change screen pops up.
    Private Sub btnOk_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnOk.Click
        Dim selectedField As String = _uniqueFieldName
        If Not IsNothing(cmbOptions.SelectedItem) Then
            selectedField = cmbOptions.SelectedItem.Value
        End If

        ' The new-field option, or no selection, undoes any earlier rename of this field. Any
        ' other choice records a rename from the chosen deleted column. The button's DialogResult
        ' closes the form afterwards.
        If selectedField <> _uniqueFieldName Then
            ' If a field other than "is a new field" is chosen...
            _tableInfo.RenameColumn(selectedField, _uniqueFieldName)

        Else
            _tableInfo.UndoColumnRename(selectedField)
        End If

    End Sub

    ' There are two ways user can press help: (1) click on help button. and (2) press F1.
    Private Sub btnHelp_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnHelp.Click
        HelpMenuHandler.ShowHelp(Me, "FieldRenameDialog")
    End Sub

    ' This function detects F1 key.  Pops up the F1-Help screen only if user presses F1 without shift, ctrl, alt.
    Private Sub Dialog_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        ' KeyPreview is set in the constructor, so F1 reaches the form whichever control has
        ' focus.
        If (e.KeyData = Keys.F1 AndAlso e.Shift = False AndAlso e.Control = False AndAlso e.Alt = False) Then
            btnHelp.PerformClick()
        End If
    End Sub
End Class
End Namespace
