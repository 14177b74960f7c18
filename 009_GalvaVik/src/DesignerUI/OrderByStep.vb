' Drives the wizard step where up to five ORDER BY columns, each ascending or descending, are
' picked from five combo boxes. InitializeUI loads the saved order bys into the dialog's
' SortOrder1–5 properties once, fills every list through RepopulateAll and PopulateSortList, then
' selects the saved values with ParseSortBySpec. FixUpDropdowns runs each time the step is shown
' or validated: it blanks any selection whose column no longer exists (ClearRemovedField), shifts
' the remaining choices up to close gaps and rebuilds the lists. Each list leaves out the columns
' chosen in the other four, and a Geo-Proximity choice in slot 1 disables slots 2–5. The shared
' _supressSelectionChanged flag keeps selection changes made by the code from triggering a full
' rebuild.
Imports System.Web.UI.WebControls
Imports GalvaVik.DesignerUI.PageBuilderWizardDialog
Imports BaseClasses.Utils
Imports GalvaVik.Designer
Imports GalvaVik.Designer.SchemaManagement
Imports GalvaVik.Designer.BinderUtils
Imports GalvaVik.Designer.WizardUtils

Imports GalvaVik.DesignerUI.Main.MainForm

Namespace DesignerUI
Partial Class OrderByStep

    ''' <summary>
    ''' Shared by all instances and cleared at the start of every PopulateSortList call, so it holds
    ''' the {table, column} pairs of the most recently rebuilt list only. After RepopulateAll that
    ''' is slot 5's list: one pair for each column counted in _itemsInList, whether or not that
    ''' column was shown.
    ''' </summary>
    Private Shared _sortValuesTable As New ArrayList
    ''' <summary>
    ''' Set while the code changes combo selections itself, so the SelectedValueChanged handlers
    ''' skip RepopulateAll and do not start a rebuild in the middle of a rebuild.
    ''' </summary>
    Dim _supressSelectionChanged As Boolean
    ''' <summary>
    ''' Number of sortable columns found by the last PopulateSortList call, including columns left
    ''' out because another slot chose them; FixUpDropdowns uses it to decide how many of the five
    ''' rows to show.
    ''' </summary>
    Dim _itemsInList As Integer
    ''' <summary>
    ''' Maps display text to the column definition it came from. It is created on first use and only
    ''' ever added to, and the proximity value is mapped to Nothing.
    ''' </summary>
    Private _sortColumnList As Hashtable
    ''' <summary>
    ''' List value stored for the proximity sort choice; ParseSortBySpec, ClearRemovedField,
    ''' RepopulateAll and DropdownDisabling all test for it.
    ''' </summary>
    Public Const PROXIMITY_SORT_VALUE As String = "LANRODEX_PROXIMITY_SORTING_ENABLED"
    ''' <summary>
    ''' Display text of the proximity entry. Selections are found by display text, so this must
    ''' match the text of the item PopulateSortList inserts.
    ''' </summary>
    Public Const PROXIMITY_SORT_TEXT As String = "Geo-Proximity"

    ''' <summary>
    ''' Builds the designer controls, sets the index tip and runs InitializeUI once; OnShowStep runs
    ''' it again each time the step appears.
    ''' </summary>
    Friend Sub New()

        ' This call is required by the Windows Form Designer.
        Me.InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        InfoTip1.Image = LoadImageResource("PerformanceMeter.png")
        InfoTip1.InfoText = "Your GalvaVik-generated application will be faster if you create indices on the database columns that you order by, sort by, and filter by."

        _itemsInList = 0
        Me.InitializeUI()
    End Sub

    ''' <summary>
    ''' Refreshes the step every time it is shown, so column changes made on earlier steps are
    ''' applied before the user sees the lists.
    ''' </summary>
    Public Overrides Sub OnShowStep(ByVal e As TSWizards.ShowStepEventArgs)
        MyBase.OnShowStep(e)

        InitializeUI()
        EnableOptionalBreadcrumbs(True)

        cmbSort1.Focus()
    End Sub

    ''' <summary>
    ''' Loads the saved sort settings on the first call only (IsInitialized). On every call it then
    ''' cleans out removed columns and applies the proximity disabling. The wait cursor is restored
    ''' in Finally even when an error is shown, and IsInitialized is set after the Try, so a failed
    ''' first load is not retried.
    ''' </summary>
    Friend Sub InitializeUI()
        Try
            If Not IsNothing(CurrentWizard) Then
                CurrentWizard.Cursor = Cursors.WaitCursor
            End If
            Me.SuspendLayout()

            If Not IsInitialized Then
                'Now get list values from XmlDef XSD/XML
                Dim itemCounter As Integer = 1
                If Not IsNothing(CurrentWizard.CurrentControlCBF) AndAlso Not IsNothing(CurrentWizard.CurrentControlCBF.OrderBys) Then
                    ' Copies the first five order bys that have a column name into SortOrder1–5,
                    ' in list order. Entries with no column are skipped without using up a slot,
                    ' and a sixth valid entry matches no Case and is dropped. Example: entries A,
                    ' (empty), B fill slots 1 and 2 with A and B.
                    For Each orderByElement As Cdf.Generated.OrderByType In CurrentWizard.CurrentControlCBF.OrderBys
                        If Not IsNothing(orderByElement) _
                           AndAlso orderByElement.ColumnName <> "" Then

                            Select Case itemCounter
                                Case 1
                                    PageBuilderWizardDialog.Instance.SortOrder1 = orderByElement.ColumnName
                                    PageBuilderWizardDialog.Instance.SortOrder1Dir = orderByElement.Direction
                                Case 2
                                    PageBuilderWizardDialog.Instance.SortOrder2 = orderByElement.ColumnName
                                    PageBuilderWizardDialog.Instance.SortOrder2Dir = orderByElement.Direction
                                Case 3
                                    PageBuilderWizardDialog.Instance.SortOrder3 = orderByElement.ColumnName
                                    PageBuilderWizardDialog.Instance.SortOrder3Dir = orderByElement.Direction
                                Case 4
                                    PageBuilderWizardDialog.Instance.SortOrder4 = orderByElement.ColumnName
                                    PageBuilderWizardDialog.Instance.SortOrder4Dir = orderByElement.Direction
                                Case 5
                                    PageBuilderWizardDialog.Instance.SortOrder5 = orderByElement.ColumnName
                                    PageBuilderWizardDialog.Instance.SortOrder5Dir = orderByElement.Direction
                            End Select

                            itemCounter += 1

                        End If ' if valid orderby
                    Next ' for each od in cdf.ods
                End If 'if cdf.orderbys <> nothing
                ' The lists must be filled before ParseSortBySpec runs, because it selects values
                ' by searching the list items.
                RepopulateAll()
                ' The dialog properties are passed ByRef, so any table-qualified rewrite of the
                ' spec made by ParseSortBySpec is written back into SortOrderN when the call
                ' returns.
                ParseSortBySpec(PageBuilderWizardDialog.Instance.SortOrder1, PageBuilderWizardDialog.Instance.SortOrder1Dir, cmbSort1, rbtnSort1Ascending, rbtnSort1Descending)
                ParseSortBySpec(PageBuilderWizardDialog.Instance.SortOrder2, PageBuilderWizardDialog.Instance.SortOrder2Dir, cmbSort2, rbtnSort2Ascending, rbtnSort2Descending)
                ParseSortBySpec(PageBuilderWizardDialog.Instance.SortOrder3, PageBuilderWizardDialog.Instance.SortOrder3Dir, cmbSort3, rbtnSort3Ascending, rbtnSort3Descending)
                ParseSortBySpec(PageBuilderWizardDialog.Instance.SortOrder4, PageBuilderWizardDialog.Instance.SortOrder4Dir, cmbSort4, rbtnSort4Ascending, rbtnSort4Descending)
                ParseSortBySpec(PageBuilderWizardDialog.Instance.SortOrder5, PageBuilderWizardDialog.Instance.SortOrder5Dir, cmbSort5, rbtnSort5Ascending, rbtnSort5Descending)

            End If
            ' Runs on every show, not only the first, so selections of columns removed on other
            ' steps are blanked and the rest shifted up.
            FixUpDropdowns()

            DropdownDisabling() ' because dfka now loaded from xmlDef

            If Not IsNothing(CurrentWizard) Then
                ' Finish is offered on this step whatever the state of the sort choices.
                CurrentWizard.FinishEnabled = True
            End If

            Me.ResumeLayout(True)
        Catch ex As Exception
            ShowError(Me, CurrentWizardDialog.Text, ex.Message)
        Finally
            If Not IsNothing(CurrentWizard) Then
                CurrentWizard.Cursor = Cursors.Default
            End If
        End Try
        IsInitialized = True
    End Sub

    ''' <summary>
    ''' Blanks a saved sort value and sets needToShift, unless the value still names something that
    ''' exists. It returns on the first match against the merged order-by list (bare, or qualified
    ''' with tablename), then against either the data source's aliases and display names or the
    ''' columns of every table the step would list. An empty value is left alone, and needToShift is
    ''' never reset here, so across the five calls it ends True if any slot was cleared.
    ''' </summary>
    Private Sub ClearRemovedField( _
                ByRef fieldNameOrAlias As String, _
                ByRef needToShift As Boolean, _
                ByVal DFKA() As Cdf.Generated.OrderByType, _
                ByVal tablename As String)

        If fieldNameOrAlias = "" Then Return

        If Not IsNothing(DFKA) Then
            ' With a table name, a value of the form table.column matches an order-by column of
            ' that table; the second loop matches a bare value against the column the same way.
            If tablename <> "" Then
                For Each node As Cdf.Generated.OrderByType In DFKA
                    If fieldNameOrAlias = tablename & "." & node.ColumnName Then
                        Return
                    End If
                Next
                For Each node As Cdf.Generated.OrderByType In DFKA
                    If tablename & "." & fieldNameOrAlias = tablename & "." & node.ColumnName Then
                        Return
                    End If
                Next
            End If

            ' Without qualification, the value may equal the order-by column text, or be a bare
            ' column whose table-qualified form equals it.
            For Each node As Cdf.Generated.OrderByType In DFKA
                If fieldNameOrAlias = node.ColumnName Then
                    Return
                End If
            Next
            For Each node As Cdf.Generated.OrderByType In DFKA
                If tablename & "." & fieldNameOrAlias = node.ColumnName Then
                    Return
                End If
            Next
        End If

        'Only do the alias check for top level order bys
        Dim isLatitudePresent As Boolean = False
        ' Latitude and Longitude types are noted while scanning, so a proximity value is kept at
        ' the end only if both were seen; any earlier match returns before this matters.
        Dim isLongitudePresent As Boolean = False
        ' Data sources sort on their own column list, so here a value survives if it equals any
        ' column's alias or display name.
        If CurrentWizardDialog.IsDataSource Then
            Dim aliasName As AliasColumnDefinition
            For Each aliasName In PageBuilderWizardDialog.Instance.ColumnDefs
                Select Case aliasName.Type
                    Case "Latitude"
                        isLatitudePresent = True
                    Case "Longitude"
                        isLongitudePresent = True
                End Select

                If aliasName.AliasName = fieldNameOrAlias Then
                    Return
                End If

                If aliasName.DisplayName = fieldNameOrAlias Then
                    Return
                End If
            Next ' for each aliasName in columnDefs
        Else
            ' Otherwise rebuild the table set that PopulateSortList draws from, so the value is
            ' checked against the columns the lists can offer.
            Dim tableDefsToPopulate As Hashtable = New Hashtable()
            Dim populateFromTableName As String = ""
            If Not IsNothing(CurrentWizard.CurrentControlCBF) Then
                If Not IsNothing(CurrentWizard.CurrentControlCBF.Type) Then
                    ' For filter controls, a PopulateFrom property narrows the lookup to one
                    ' table.
                    If CurrentWizard.CurrentControlCBF.Type.EndsWith("Filter") Then
                        If CurrentWizard.CurrentControlCBF.IsPropertyExists("InternalUse:PopulateFrom", True) Then
                            populateFromTableName = CurrentWizard.CurrentControlCBF.GetPropertyString("InternalUse:PopulateFrom", False, Nothing)
                        Else
                            ' populateFromTableName is tested below, so this call is relied on for
                            ' its effect on that name.
                            Dim removedOrderBys As Cdf.Generated.OrderByType() _
                                = PageBuilderQueryPanel.BuildOrderBysFromDFKA(CurrentWizard.CurrentControlCBF, populateFromTableName)
                        End If
                    End If
                End If
            End If

            For Each key As String In CurrentWizardDialog.DBTables.Keys
                ' An empty table name means no restriction, and every key is taken.
                If populateFromTableName = "" OrElse key = populateFromTableName Then
                    tableDefsToPopulate.Add(key, CurrentWizardDialog.DBTables(key))
                End If
            Next
            For Each key As String In CurrentWizardDialog.AdditionalDBTables.Keys
                If populateFromTableName = "" OrElse key = populateFromTableName Then
                    ' AdditionalDBTables only fills in keys not already taken from DBTables, which
                    ' also keeps Hashtable.Add from throwing on a duplicate key.
                    If IsNothing(tableDefsToPopulate(key)) Then
                        tableDefsToPopulate.Add(key, CurrentWizardDialog.AdditionalDBTables(key))
                    End If
                End If
            Next
            ' Foreign-key tables of the listed columns are added for compositors other than
            ' DataSource, Record and Table, as placeholder DatabaseTable objects that carry only
            ' the name and the table type.
            If populateFromTableName = "" AndAlso CurrentWizardDialog.CBF.IsCompositorExisting(CurrentWizardDialog.CurrentPanelName) Then
                Dim compositorType As String = CurrentWizardDialog.CBF.GetCompositor(CurrentWizardDialog.CurrentPanelName, False).Type
                If compositorType <> "DataSource" AndAlso compositorType <> "Record" AndAlso compositorType <> "Table" Then
                    For Each fkCol As AliasColumnDefinition In PageBuilderWizardDialog.Instance.ColumnDefs
                        If fkCol.ForeignKeyTable <> "" AndAlso IsNothing(tableDefsToPopulate(fkCol.ForeignKeyTable)) Then
                            tableDefsToPopulate.Add(fkCol.ForeignKeyTable, New DatabaseTable("", "", "", fkCol.ForeignKeyTable, fkCol.ForeignKeyTable, fkCol.TableDef.Type))
                        End If
                    Next
                End If
            End If

            ' When PopulateFrom names a table missing from the set, a generic placeholder is added
            ' so that table's columns are still looked up by name.
            If CurrentWizardDialog.DBTables.Count > 0 Then
                If populateFromTableName <> "" Then
                    If IsNothing(tableDefsToPopulate(populateFromTableName)) Then
                        Dim dbTable As New DatabaseTable("", "", "", populateFromTableName, populateFromTableName, Definition.TABLETYPES.GENERIC)
                        tableDefsToPopulate.Add(populateFromTableName, dbTable)
                    End If
                End If
            End If

            Dim dt As DatabaseTable
            ' First pass: when several tables are in use, match alias.DisplayName; in every case
            ' also match the column's unique name.
            For Each dt In tableDefsToPopulate.Values
                Dim xmlTableDefinition As XmlTableDefinition = GetLinkedOrUnlinkedTableDef(dt.TableName, CurrentWizardDialog.CurrentDBConnection)
                If Not xmlTableDefinition Is Nothing Then
                    Dim column As ColumnDefinition
                    For Each column In xmlTableDefinition.GetColumns
                        Select Case column.Type
                            Case "Latitude"
                                isLatitudePresent = True
                            Case "Longitude"
                                isLongitudePresent = True
                        End Select

                        If CurrentWizardDialog.MultipleTablesUsed() Then
                            Dim displayString As String = dt.TableAlias + "." + column.DisplayName

                            If displayString = fieldNameOrAlias Then
                                Return
                            End If
                        End If

                        If column.UniqueName = fieldNameOrAlias Then
                            Return
                        End If

                    Next ' for each column in tabledefinition.columns
                End If
            Next ' for each table to populate

            Dim dbt As DatabaseTable
            ' Second pass repeats the check with the real table name in place of the alias, so
            ' values saved in either form survive.
            For Each dbt In tableDefsToPopulate.Values
                Dim xmlTableDefinition As XmlTableDefinition = GetLinkedOrUnlinkedTableDef(dbt.TableName, CurrentWizardDialog.CurrentDBConnection)
                If Not xmlTableDefinition Is Nothing Then
                    Dim column As ColumnDefinition
                    For Each column In xmlTableDefinition.GetColumns
                        If CurrentWizardDialog.MultipleTablesUsed() Then
                            Dim displayString As String = dbt.TableName + "." + column.DisplayName

                            If displayString = fieldNameOrAlias Then
                                Return
                            End If
                        End If

                        If column.UniqueName = fieldNameOrAlias Then
                            Return
                        End If

                    Next ' for each column in tabledefinition.columns
                End If
            Next ' for each table to populate
        End If

        ' The proximity value is kept only while both a Latitude and a Longitude column were seen
        ' in the scans above.
        If fieldNameOrAlias = OrderByStep.PROXIMITY_SORT_VALUE Then
            If isLatitudePresent Then
                If isLongitudePresent Then
                    Return
                End If
            End If
        End If

        ' Nothing matched: blank the caller's variable (ByRef) so the shift-up in FixUpDropdowns
        ' closes the gap.
        fieldNameOrAlias = ""
        needToShift = True
    End Sub

    ''' <summary>
    ''' Validates and tidies all five slots. It reads the current values, blanks removed columns,
    ''' shifts the remaining choices up together with their directions, and rebuilds the lists so
    ''' each one leaves out the others' choices. It then shows only as many rows as there are
    ''' sortable columns. It returns False when any slot was blanked, after jumping back to this
    ''' step and telling the user; OnValidateStep uses that result to cancel leaving the step.
    ''' </summary>
    Private Function FixUpDropdowns() As Boolean
        'suppress re-enter
        cmbSort1.SuspendLayout()
        cmbSort2.SuspendLayout()
        cmbSort3.SuspendLayout()
        cmbSort4.SuspendLayout()
        cmbSort5.SuspendLayout()

        Dim wasCleaned As Boolean = False
        ' Keeps the handlers from rebuilding while values are rewritten; each PopulateSortList
        ' call below clears this flag again when it finishes.
        _supressSelectionChanged = True

        '''''''''''''''''''''''
        ' Clean up the removed fields

        Dim s1 As String = GetSelectedItemValue(cmbSort1)
        Dim s2 As String = GetSelectedItemValue(cmbSort2)
        Dim s3 As String = GetSelectedItemValue(cmbSort3)
        Dim s4 As String = GetSelectedItemValue(cmbSort4)
        Dim s5 As String = GetSelectedItemValue(cmbSort5)

        Dim needToShift As Boolean = False

        Dim tableName As String = ""
        ' tableName goes in empty and is later handed to ClearRemovedField, so this call is relied
        ' on to supply the table the order bys belong to.
        Dim DFKA() As Cdf.Generated.OrderByType = PageBuilderQueryPanel.BuildOrderBysFromDFKA(CurrentWizard.CurrentControlCBF, tableName)

        Dim sortOrderList As Cdf.Generated.OrderByType() = DFKA
        ' Values are checked against the DFKA order bys and the control's own order bys together.
        ' If one list is Nothing the other is used alone; otherwise both are joined with the DFKA
        ' entries first.
        If IsNothing(DFKA) Then
            sortOrderList = CurrentWizard.CurrentControlCBF.OrderBys
        ElseIf Not IsNothing(CurrentWizard.CurrentControlCBF.OrderBys) Then
            Dim mergeArray As New System.Collections.ArrayList
            For Each node As Cdf.Generated.OrderByType In DFKA
                Dim copy As New Cdf.Generated.OrderByType
                copy = node
                mergeArray.Add(copy)
            Next
            For Each node As Cdf.Generated.OrderByType In CurrentWizard.CurrentControlCBF.OrderBys
                Dim copy As New Cdf.Generated.OrderByType
                copy = node
                mergeArray.Add(copy)
            Next
            sortOrderList = CType(mergeArray.ToArray(GetType(Cdf.Generated.OrderByType)), Cdf.Generated.OrderByType())
        End If

        ' needToShift is shared by all five calls, so it ends True if any slot lost its column.
        ClearRemovedField(s1, needToShift, sortOrderList, tableName)
        ClearRemovedField(s2, needToShift, sortOrderList, tableName)
        ClearRemovedField(s3, needToShift, sortOrderList, tableName)
        ClearRemovedField(s4, needToShift, sortOrderList, tableName)
        ClearRemovedField(s5, needToShift, sortOrderList, tableName)

        If needToShift Then
            wasCleaned = True
        End If

        ' Clean up the removed fields
        '''''''''''''''''''''''''''''

        Dim isAsc1 As Boolean = rbtnSort1Ascending.Checked
        Dim isAsc2 As Boolean = rbtnSort2Ascending.Checked
        Dim isAsc3 As Boolean = rbtnSort3Ascending.Checked
        Dim isAsc4 As Boolean = rbtnSort4Ascending.Checked
        Dim isAsc5 As Boolean = rbtnSort5Ascending.Checked


        ' Shift up: each pass moves values up one slot into an empty slot above, working from slot
        ' 5 to slot 1, and each value carries the direction read from its radio buttons
        ' beforehand. Five passes are enough, and the loop stops early on a pass that moves
        ' nothing. Example: "", B, "", C becomes B, C, "", "" after two passes, and the third pass
        ' ends the loop.
        For i As Integer = 1 To 5
            ' Shift up
            Dim nothingShifted As Boolean = True
            If s5 <> "" Then
                If s4 = "" Then
                    wasCleaned = True
                    s4 = s5
                    isAsc4 = isAsc5
                    s5 = ""
                    nothingShifted = False
                End If
            End If
            If s4 <> "" Then
                If s3 = "" Then
                    wasCleaned = True
                    s3 = s4
                    isAsc3 = isAsc4
                    s4 = ""
                    nothingShifted = False
                End If
            End If
            If s3 <> "" Then
                If s2 = "" Then
                    wasCleaned = True
                    s2 = s3
                    isAsc2 = isAsc3
                    s3 = ""
                    nothingShifted = False
                End If
            End If
            If s2 <> "" Then
                If s1 = "" Then
                    wasCleaned = True
                    s1 = s2
                    isAsc1 = isAsc2
                    s2 = ""
                    nothingShifted = False
                End If
            End If
            If nothingShifted Then
                Exit For
            End If
        Next

        ' Repopulate the dropdowns.
        ' Do this after the shift up because the shift up does the clean up.
        PopulateSortList(cmbSort1, s1, s2, s3, s4, s5)
        PopulateSortList(cmbSort2, s2, s1, s3, s4, s5)
        PopulateSortList(cmbSort3, s3, s1, s2, s4, s5)
        PopulateSortList(cmbSort4, s4, s1, s2, s3, s5)
        PopulateSortList(cmbSort5, s5, s1, s2, s3, s4)

        ' Directions are applied again after the shift, so a moved column keeps the direction it
        ' had in its old slot.
        If isAsc1 Then
            rbtnSort1Ascending.Checked = True
        Else
            rbtnSort1Descending.Checked = True
        End If

        If isAsc2 Then
            rbtnSort2Ascending.Checked = True
        Else
            rbtnSort2Descending.Checked = True
        End If

        If isAsc3 Then
            rbtnSort3Ascending.Checked = True
        Else
            rbtnSort3Descending.Checked = True
        End If

        If isAsc4 Then
            rbtnSort4Ascending.Checked = True
        Else
            rbtnSort4Descending.Checked = True
        End If

        If isAsc5 Then
            rbtnSort5Ascending.Checked = True
        Else
            rbtnSort5Descending.Checked = True
        End If

        'Hide pulldowns
        Dim hidePulldown5 As Boolean = (_itemsInList >= 5)
        Dim hidePulldown4 As Boolean = (_itemsInList >= 4)
        Dim hidePulldown3 As Boolean = (_itemsInList >= 3)
        Dim hidePulldown2 As Boolean = (_itemsInList >= 2)
        Dim hidePulldown1 As Boolean = (_itemsInList >= 1)

        cmbSort5.Visible = hidePulldown5
        lblSort5.Visible = hidePulldown5
        rbtnSort5Ascending.Visible = hidePulldown5
        rbtnSort5Descending.Visible = hidePulldown5

        cmbSort4.Visible = hidePulldown4
        lblSort4.Visible = hidePulldown4
        rbtnSort4Ascending.Visible = hidePulldown4
        rbtnSort4Descending.Visible = hidePulldown4

        cmbSort3.Visible = hidePulldown3
        lblSort3.Visible = hidePulldown3
        rbtnSort3Ascending.Visible = hidePulldown3
        rbtnSort3Descending.Visible = hidePulldown3

        cmbSort2.Visible = hidePulldown2
        lblSort2.Visible = hidePulldown2
        rbtnSort2Ascending.Visible = hidePulldown2
        rbtnSort2Descending.Visible = hidePulldown2

        cmbSort1.Visible = hidePulldown1
        lblSort1.Visible = hidePulldown1
        rbtnSort1Ascending.Visible = hidePulldown1
        rbtnSort1Descending.Visible = hidePulldown1

        lblAscending.Visible = hidePulldown1
        lblDescending.Visible = hidePulldown1

        _supressSelectionChanged = False

        cmbSort5.ResumeLayout()
        cmbSort4.ResumeLayout()
        cmbSort3.ResumeLayout()
        cmbSort2.ResumeLayout()
        cmbSort1.ResumeLayout()
        ' The cleaned selections are already in place; jumping back here and returning False lets
        ' OnValidateStep keep the user on this step to see the change.
        If needToShift Then
            CurrentWizard.JumpToStep(Me)
            MessageBox.Show(Me, "The ORDER BY sort criteria has been changed because fields and/or tables have been removed.", "Sort Order Changed", MessageBoxButtons.OK)
            Return False
        End If
        Return True
    End Function


    ''' <summary>
    ''' Cancels leaving the step when FixUpDropdowns had to blank a removed column, so the user
    ''' reviews the new order first.
    ''' </summary>
    Public Overrides Sub OnValidateStep(ByVal e As System.ComponentModel.CancelEventArgs)
        MyBase.OnValidateStep(e)

        'check that FromTable in grid against DB before saving values
        If Not FixUpDropdowns() Then
            e.Cancel = True
            Exit Sub
        End If
    End Sub

    ' update for Infield Composite
    Friend Sub PopulateSortList(ByVal sortList As ComboBox, ByVal selectedValue As String, ByVal excludeValue1 As String, ByVal excludeValue2 As String, ByVal excludeValue3 As String, ByVal excludeValue4 As String)
        ' Rebuilds one combo box. It adds a placeholder item with value "", then each sortable
        ' column not chosen in another slot (excludeValue1–4), then an optional proximity entry
        ' for slot 1, and finally reselects selectedValue. Columns come either from the data
        ' source's column list or from the columns of the tables in play. Display text and value
        ' differ, and reselection searches the display text.
        Dim tableName As String = ""
        ' Cleared on every call, so this shared list reflects only the list being built now.
        _sortValuesTable.Clear()

        ' Setting SelectedIndex below raises SelectedValueChanged; the flag keeps that from
        ' starting another RepopulateAll.
        _supressSelectionChanged = True

        'Default for sort options

        If Me._sortColumnList Is Nothing Then
            Me._sortColumnList = New Hashtable
        End If

        ' Reset for each list, so the count reflects only this call's columns.
        _itemsInList = 0 'clear list
        sortList.SuspendLayout()
        sortList.Items.Clear()

        ' Sorted keeps the columns in alphabetical order; it is turned off only before the
        ' proximity entry is inserted at a fixed position.
        sortList.Sorted = True

        sortList.Items.Add(New ListItem("<Please Select>", ""))

        If CurrentWizardDialog.IsDataSource Then
            ' Data source branch: the column value is the display name, or the alias when one is
            ' set.
            For Each columnDef As AliasColumnDefinition In PageBuilderWizardDialog.Instance.ColumnDefs


                Dim displayvalue As String = ""
                ' Columns whose type isSortable rejects are neither listed nor counted.
                If Not AppWizardUtils.isSortable(columnDef.Type) Then
                    Continue For
                End If

                Dim valuestring As String = columnDef.DisplayName
                Dim uniqueName As String = valuestring
                tableName = columnDef.TableDef.TableName

                Dim xmlTableDefinition As XmlTableDefinition =
                    PageBuilderBaseWizardStep.GetLinkedOrUnlinkedTableDef(tableName, CurrentWizardDialog.CurrentDBConnection)
                ' If the column carries an alias other than the table definition's own, that alias
                ' replaces the table name in the display text and in the sort-values entry.
                If Not IsNothing(xmlTableDefinition) Then
                    If Not xmlTableDefinition.TableAliasName = columnDef.TableAliasName Then
                        If Not columnDef.TableAliasName = "" Then
                            tableName = columnDef.TableAliasName
                        End If
                    End If
                End If

                ' Without an alias, the text is table.column; for a CountOf it is just the table
                ' text, and any other calculation is prefixed with its name. With an alias, the
                ' alias serves as both text and value.
                If columnDef.AliasName = "" Then
                    If columnDef.Calculation = Cdf.Generated.SQLOperationType.CountOf Then
                        displayvalue = TableNamingManager.GetSchemaAndTableDisplayText(tableName, True)
                    Else
                        displayvalue = TableNamingManager.GetSchemaAndTableDisplayText(tableName, True) + "." + valuestring
                    End If
                    If columnDef.Calculation <> Cdf.Generated.SQLOperationType.none Then
                        displayvalue = CalculationToString(columnDef.Calculation) + " " + displayvalue
                    End If
                Else
                    displayvalue = columnDef.AliasName
                    uniqueName = columnDef.AliasName
                End If

                ' populate the sort values table for the FieldOverride dialogs
                _sortValuesTable.Add(New [String]() {tableName, valuestring})

                ' keep track of items in pulldowns so can hide as appropriate
                _itemsInList += 1
                ' setting these conditions causes the previous chosen item to go away

                'Use unique name to filter out field if already selected
                If _
                    Not uniqueName.EndsWith("." + excludeValue1) AndAlso Not uniqueName.EndsWith("." + _
                                                                                                 excludeValue2) AndAlso _
                    Not uniqueName.EndsWith("." + excludeValue3) AndAlso Not uniqueName.EndsWith("." + _
                                                                                                 excludeValue4) _
                    AndAlso uniqueName <> excludeValue1 AndAlso uniqueName <> excludeValue2 AndAlso uniqueName <> _
                    excludeValue3 AndAlso uniqueName <> excludeValue4 Then
                    ' Reached only when the value neither equals nor ends with "." plus any other
                    ' slot's value. For example, with Total chosen elsewhere, Orders.Total is left
                    ' out as well.
                    sortList.Items.Add(New ListItem(displayvalue, uniqueName))

                    ' Keyed by display text, so the first column seen with a given text keeps the
                    ' entry.
                    If Not Me._sortColumnList.ContainsKey(displayvalue) Then
                        Me._sortColumnList.Add(displayvalue, columnDef)
                    End If
                End If
            Next

        Else ' PageBuilderWizardDialog.Instance.ColumnDefs
            ' From here down, we know that this is not a datasource, so we need to fetch
            ' columns for the empty slots. 
            '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''

            Dim tableDefsToPopulate As Hashtable = New Hashtable()
            ' Non–data source branch: collect the tables whose columns are offered, the same way
            ' ClearRemovedField does when it checks saved values.
            Dim populateFromTableName As String = ""
            If Not IsNothing(CurrentWizard.CurrentControlCBF) AndAlso
                Not IsNothing(CurrentWizard.CurrentControlCBF.Type) Then
                ' For FieldFilter, FieldValue and Aspx controls, a PopulateFrom property limits
                ' the list to that one table.
                If (CurrentWizard.CurrentControlCBF.Type = "FieldFilter" _
                    OrElse CurrentWizard.CurrentControlCBF.Type = "FieldValue" _
                OrElse CurrentWizard.CurrentControlCBF.Type = "Aspx") Then
                    If CurrentWizard.CurrentControlCBF.IsPropertyExists("InternalUse:PopulateFrom", True) Then
                        populateFromTableName = CurrentWizard.CurrentControlCBF.GetPropertyString("InternalUse:PopulateFrom", False, Nothing)
                    Else
                        ' populateFromTableName is read after this call, so the code relies on the
                        ' call to set the name.
                        Dim removedOrderBys As Cdf.Generated.OrderByType() =
                            PageBuilderQueryPanel.BuildOrderBysFromDFKA(CurrentWizard.CurrentControlCBF, populateFromTableName)
                    End If
                End If
            End If

            For Each key As String In CurrentWizardDialog.DBTables.Keys
                If (populateFromTableName = "" OrElse key = populateFromTableName) Then
                    tableDefsToPopulate.Add(key, CurrentWizardDialog.DBTables(key))
                End If
            Next
            For Each key As String In CurrentWizardDialog.AdditionalDBTables.Keys
                If (populateFromTableName = "" OrElse key = populateFromTableName) Then
                    ' Keys already taken from DBTables are skipped, which keeps Hashtable.Add from
                    ' throwing on a duplicate.
                    If IsNothing(tableDefsToPopulate(key)) Then
                        tableDefsToPopulate.Add(key, CurrentWizardDialog.AdditionalDBTables(key))
                    End If
                End If
            Next
            ' A PopulateFrom table not yet in the set is added as a generic table that uses the
            ' server and database of the first DBTables entry. The loop exits after one entry, and
            ' nothing is added if DBTables is empty.
            If populateFromTableName <> "" Then
                If IsNothing(tableDefsToPopulate(populateFromTableName)) Then
                    Dim dbTable As DatabaseTable
                    For Each key As String In CurrentWizardDialog.DBTables.Keys
                        dbTable = CType(CurrentWizardDialog.DBTables(key), DatabaseTable)
                        Dim newdbTable As New DatabaseTable(dbTable.DatabaseServer, dbTable.DatabaseServerDisplayName, dbTable.DatabaseName, populateFromTableName, populateFromTableName, Definition.TABLETYPES.GENERIC)
                        tableDefsToPopulate.Add(populateFromTableName, newdbTable)
                        Exit For
                    Next
                End If
            End If

            ' For compositors other than DataSource, Record and Table, the foreign-key tables of
            ' the listed columns are added, unless a PopulateFrom table already restricts the
            ' list.
            If CurrentWizardDialog.CBF.IsCompositorExisting(CurrentWizardDialog.CurrentPanelName) Then
                If Not CurrentWizardDialog.CBF.GetCompositor(CurrentWizardDialog.CurrentPanelName, False).Type = "DataSource" _
                   AndAlso Not CurrentWizardDialog.CBF.GetCompositor(CurrentWizardDialog.CurrentPanelName, False).Type = "Record" _
                    AndAlso Not CurrentWizardDialog.CBF.GetCompositor(CurrentWizardDialog.CurrentPanelName, False).Type = "Table" Then
                    For Each fgEventCondFld As AliasColumnDefinition In PageBuilderWizardDialog.Instance.ColumnDefs
                        If fgEventCondFld.ForeignKeyTable <> "" Then
                            If IsNothing(tableDefsToPopulate(fgEventCondFld.ForeignKeyTable)) Then
                                If populateFromTableName = "" Then
                                    Dim dbTable As New DatabaseTable("", "", "", fgEventCondFld.ForeignKeyTable, fgEventCondFld.ForeignKeyTable, fgEventCondFld.TableDef.Type)
                                    tableDefsToPopulate.Add(fgEventCondFld.ForeignKeyTable, dbTable)
                                End If
                            End If
                        End If
                    Next
                End If
            End If

            Dim dfkaTableName As String = ""
            Dim DFKA() As Cdf.Generated.OrderByType = PageBuilderQueryPanel.BuildOrderBysFromDFKA(CurrentWizard.CurrentControlCBF, dfkaTableName)

            ' These track whether any table has Latitude and Longitude columns. They are set
            ' before the sortable test, so geo columns count even when they are not listed.
            Dim isLatitudePresent As Boolean = False
            Dim isLongitudePresent As Boolean = False

            For Each dt As DatabaseTable In tableDefsToPopulate.Values
                Dim xmlTableDefinition As XmlTableDefinition =
                    GetLinkedOrUnlinkedTableDef(dt.TableName, CurrentWizardDialog.CurrentDBConnection)
                If Not xmlTableDefinition Is Nothing Then
                    For Each columnDefTempWhereAll As ColumnDefinition In xmlTableDefinition.GetColumns

                        Dim column As AliasColumnDefinition =
                            New AliasColumnDefinition(columnDefTempWhereAll)

                        ' With several tables, the table's alias is used; with one table, only a
                        ' virtual table's columns get an alias, taken from the column's own table
                        ' alias.
                        If PageBuilderWizardDialog.Instance.MultipleTablesUsed() Then
                            column.AliasName = dt.TableAlias
                        Else
                            If columnDefTempWhereAll.TableDef.Type = Definition.TABLETYPES.VIRTUAL Then
                                column.AliasName = columnDefTempWhereAll.TableAliasName
                            End If
                        End If

                        Dim displayvalue As String = ""

                        Dim valuestring As String = ""

                        Dim uniqueName As String = ""

                        Select Case column.Type
                            Case "Latitude"
                                isLatitudePresent = True
                            Case "Longitude"
                                isLongitudePresent = True
                        End Select

                        If Not AppWizardUtils.isSortable(column.Type) Then
                            Continue For
                        End If

                        valuestring = column.DisplayName
                        tableName = column.TableDef.TableName
                        ' The column's table alias, when present, replaces the table name in the
                        ' display text and in the unique name.
                        If column.TableAliasName <> "" Then
                            tableName = column.TableAliasName
                        End If


                        displayvalue = TableNamingManager.GetSchemaAndTableDisplayText(tableName, True) + "." + valuestring

                        Dim isOnHiddenTable As Boolean = False
                        ' In the query wizard, columns of a virtual table that is the FROM table
                        ' are neither listed nor counted when more than one table is in use.
                        If CurrentWizardDialog.CurrentWizardType = PageBuilderWizardDialog.WizardType.QueryWizard Then
                            Dim query As QueryWizard = CType(CurrentWizard, QueryWizard)
                            If xmlTableDefinition.Type = Definition.TABLETYPES.VIRTUAL _
                                AndAlso xmlTableDefinition.TableName = query.FromTable() _
                                AndAlso CurrentWizardDialog.DBTables.Values.Count > 1 Then
                                isOnHiddenTable = True
                            End If
                        End If

                        If Not isOnHiddenTable Then

                            ' The value is table.column when several tables are used, and the bare
                            ' display name otherwise; for example Orders.Total versus Total.
                            If CurrentWizardDialog.MultipleTablesUsed() Then
                                uniqueName = tableName + "." + valuestring
                            Else
                                uniqueName = valuestring
                            End If

                            ' populate the sort values table for the FieldOverride dialogs
                            _sortValuesTable.Add(New [String]() {tableName, valuestring})

                            ' keep track of items in pulldowns so can hide as appropriate
                            _itemsInList += 1
                            ' setting these conditions causes the previous chosen item to go away

                            'Use displaystring and not unique name to filter out a field if already selected
                            If _
                                Not displayvalue.EndsWith("." + excludeValue1) AndAlso Not displayvalue.EndsWith("." + _
                                                                                                             excludeValue2) _
                                AndAlso Not displayvalue.EndsWith("." + _
                                                                  excludeValue3) AndAlso Not displayvalue.EndsWith("." + _
                                                                                                                   excludeValue4) Then
                                ' Here exclusion only tests whether the display text ends with "."
                                ' plus another slot's value, so both a bare and a qualified value
                                ' chosen elsewhere hide the column.
                                sortList.Items.Add(New ListItem(displayvalue, uniqueName))

                                If Not Me._sortColumnList.ContainsKey(displayvalue) Then
                                    Me._sortColumnList.Add(displayvalue, column)
                                End If
                            End If


                        End If

                    Next ' for each column in tabledefinition.columns
                End If
            Next ' for each table to populate

            ' The proximity entry needs both a Latitude and a Longitude column and a where clause
            ' that holds a Radius entry, and it is offered in slot 1 only.
            If isLatitudePresent Then
                If isLongitudePresent Then
                    Dim isProximitySettable As Boolean = False
                    If Not IsNothing(PageBuilderWizardDialog.Instance.QueryDef) Then
                        For Each whereClause As DictionaryEntry In PageBuilderWizardDialog.Instance.QueryDef.whereClauses
                            ' Each where-clause value is cast to a dictionary; CType throws for
                            ' any other type.
                            Dim nestedClause As IDictionary = CType(whereClause.Value, IDictionary)
                            If nestedClause("Radius") IsNot Nothing Then
                                isProximitySettable = True
                                Exit For
                            End If
                        Next
                    End If

                    If isProximitySettable AndAlso sortList Is Me.cmbSort1 Then
                        If Not _sortColumnList.Contains(PROXIMITY_SORT_VALUE) Then
                            _sortColumnList.Add(PROXIMITY_SORT_VALUE, Nothing)
                        End If
                        If _
                            Not excludeValue1 = PROXIMITY_SORT_VALUE AndAlso Not excludeValue1 = PROXIMITY_SORT_VALUE _
                            AndAlso Not excludeValue3 = PROXIMITY_SORT_VALUE AndAlso Not excludeValue4 = _
                            PROXIMITY_SORT_VALUE AndAlso Not sortList.Items.Contains(PROXIMITY_SORT_VALUE) Then
                            ' Sorting is switched off first so the new entry stays at index 1
                            ' rather than being placed alphabetically.
                            sortList.Sorted = False

                            sortList.Items.Insert(1, (New ListItem(PROXIMITY_SORT_TEXT, PROXIMITY_SORT_VALUE)))
                        End If
                    End If
                End If
            End If
        End If ' CurrentWizardDialog.IsDataSource

        ' Reselection tries each of these in turn: the DFKA table's qualified text, the proximity
        ' text, the qualified text of the last column's table, a prefix match, and the control's
        ' table's qualified text; the first item is the last resort. FindStringExact and
        ' FindString search display text, not values.
        Dim allDfkaTableName As String = ""
        Dim allDFKA() As Cdf.Generated.OrderByType = PageBuilderQueryPanel.BuildOrderBysFromDFKA(CurrentWizard.CurrentControlCBF, allDfkaTableName)
        If allDfkaTableName <> "" Then
            sortList.SelectedIndex = sortList.FindStringExact(TableNamingManager.GetSchemaAndTableDisplayText(allDfkaTableName, True) + "." + selectedValue)
        End If

        If selectedValue = OrderByStep.PROXIMITY_SORT_VALUE Then
            sortList.SelectedIndex = sortList.FindStringExact(OrderByStep.PROXIMITY_SORT_TEXT)
        End If


        ' tableName here holds the table of the last column handled in the loop above.
        If sortList.SelectedIndex < 0 Then
            sortList.SelectedIndex = sortList.FindStringExact(TableNamingManager.GetSchemaAndTableDisplayText(tableName, True) + "." + selectedValue)
        End If

        If sortList.SelectedIndex < 0 Then
            ' FindString matches the first item whose text starts with the value.
            sortList.SelectedIndex = sortList.FindString(selectedValue)
        End If


        If sortList.SelectedIndex < 0 AndAlso Not IsNothing(CurrentWizard.CurrentControlCBF) Then
            sortList.SelectedIndex = sortList.FindStringExact(TableNamingManager.GetSchemaAndTableDisplayText( _
                CurrentWizard.CurrentControlCBF.TableName, True) + "." + selectedValue)
        End If

        ' A value that can no longer be found falls back to the first item in the list.
        If sortList.SelectedIndex < 0 AndAlso sortList.Items.Count > 0 Then
            sortList.SelectedIndex = 0
        End If

        sortList.ResumeLayout()

        ' restore the selection flag
        _supressSelectionChanged = False
    End Sub

    ''' <summary>
    ''' Returns the shared pairs list itself, so callers see whatever the most recent
    ''' PopulateSortList call left in it.
    ''' </summary>
    Friend ReadOnly Property SortValuesTable() As ArrayList
        Get
            Return _sortValuesTable
        End Get
    End Property

    ' update for Infield Composite
    Private Sub ParseSortBySpec(ByRef sortSpec As String, ByVal sortDirection As String, _
                                ByRef fieldList As ComboBox, ByRef ascendingRadioButton As System.Windows.Forms.RadioButton, _
                                ByRef descendingRadioButton As System.Windows.Forms.RadioButton)

        ' Selects sortSpec in fieldList and sets the direction buttons. sortSpec is ByRef: when
        ' only a table-qualified or suffix-matched item is found, the spec is rewritten to that
        ' item's text. An empty spec selects index 0. "Desc" in any letter case checks the
        ' descending button, and anything else checks ascending.
        _supressSelectionChanged = True

        If fieldList.Items.Count = 0 Then
            fieldList.SelectedIndex = -1
        ElseIf sortSpec = "" Then
            fieldList.SelectedIndex = 0
        ElseIf sortSpec = PROXIMITY_SORT_VALUE Then
            ' The proximity value is found by its display text; if that item is absent,
            ' SelectedIndex stays -1 and the user is told.
            fieldList.SelectedIndex = fieldList.FindStringExact(PROXIMITY_SORT_TEXT)
            If fieldList.SelectedIndex < 0 Then 'Lat or long disappeared
                MessageBox.Show(Me, "The ORDER BY sort criteria has been changed because the table no longer has a latitude and/or longitude.", "Sort Order Changed", MessageBoxButtons.OK)
            End If
        Else
            ' Items are matched by display text, so a saved bare column name matches only when it
            ' equals the text shown.
            fieldList.SelectedIndex = fieldList.FindStringExact(sortSpec)
            If fieldList.SelectedIndex < 0 AndAlso sortSpec <> "" AndAlso fieldList.FindStringExact(sortSpec) < 0 Then
                If Not IsNothing(CurrentWizardDialog.TableDefinition) Then

                    ' Query wizard fallback: qualify the spec with the FROM table, or with the
                    ' PopulateFrom table when one is set, and try an exact match; failing that,
                    ' take the first item whose text ends with "." plus the spec. Example: spec
                    ' Total with table Orders tries Orders.Total, then any text ending in .Total.
                    If CurrentWizardDialog.CurrentWizardType = PageBuilderWizardDialog.WizardType.QueryWizard Then
                        Dim query As QueryWizard = CType(CurrentWizard, QueryWizard)
                        Dim tableName As String = query.FromTable()

                        If CurrentWizard.CurrentControlCBF.IsPropertyExists("InternalUse:PopulateFrom", True) Then
                            tableName = CurrentWizard.CurrentControlCBF.GetPropertyString("InternalUse:PopulateFrom", False, Nothing)
                        End If

                        Dim xmlTableDefinition As XmlTableDefinition = PageBuilderBaseWizardStep.GetLinkedOrUnlinkedTableDef(tableName, CurrentWizardDialog.CurrentDBConnection)

                        Dim newSortSpec As String = tableName + "." + sortSpec
                        fieldList.SelectedIndex = fieldList.FindStringExact(newSortSpec)
                        If fieldList.SelectedIndex >= 0 Then
                            sortSpec = newSortSpec
                        Else
                            For Each item As ListItem In fieldList.Items
                                If item.Text.EndsWith("." + sortSpec) Then
                                    sortSpec = item.Text
                                    fieldList.SelectedItem = item
                                    Exit For
                                End If
                            Next
                        End If

                    End If ' table
                End If
            End If
        End If

        descendingRadioButton.Checked = (StringUtils.InvariantLCase(sortDirection) = StringUtils.InvariantLCase("Desc"))
        ascendingRadioButton.Checked = Not descendingRadioButton.Checked

        ' restore the selection flag
        _supressSelectionChanged = False
    End Sub

    ''' <summary>
    ''' Disables the combos and labels of slots 2–5 while slot 1 holds the proximity value; their
    ''' radio buttons are not changed here.
    ''' </summary>
    Private Sub DropdownDisabling()
        'NOTES for sortexpr in version 1:
        '1.	If Geo Proximity field is in pulldown 1 then disable pulldowns 2, 3, 4, and 5 (and the corresponding asc/desc) buttons
        '2.	If pulldowns 1-5 has duplicate selections, set the non-blank, non-latest value (i.e., field proximal to top) to blank (shift up logic)

        'Disable dropdowns
        Dim s1 As String = GetSelectedItemValue(cmbSort1)


        Dim enabled As Boolean = Not (s1 = PROXIMITY_SORT_VALUE)

        cmbSort2.Enabled = enabled
        cmbSort3.Enabled = enabled
        cmbSort4.Enabled = enabled
        cmbSort5.Enabled = enabled

        lblSort2.Enabled = enabled
        lblSort3.Enabled = enabled
        lblSort4.Enabled = enabled
        lblSort5.Enabled = enabled

    End Sub

    ''' <summary>
    ''' Rebuilds all five lists from the current selections so each list leaves out the others'
    ''' choices. With proximity in slot 1, slots 2–5 are passed empty, so their selections are
    ''' dropped and slot 1's list is built without their values as exclusions.
    ''' </summary>
    Private Sub RepopulateAll()
        Dim s1 As String = GetSelectedItemValue(cmbSort1)
        Dim s2 As String = GetSelectedItemValue(cmbSort2)
        Dim s3 As String = GetSelectedItemValue(cmbSort3)
        Dim s4 As String = GetSelectedItemValue(cmbSort4)
        Dim s5 As String = GetSelectedItemValue(cmbSort5)

        If s1 = PROXIMITY_SORT_VALUE Then
            s2 = ""
            s3 = ""
            s4 = ""
            s5 = ""
        End If

        PopulateSortList(cmbSort1, s1, s2, s3, s4, s5)
        PopulateSortList(cmbSort2, s2, s1, s3, s4, s5)
        PopulateSortList(cmbSort3, s3, s1, s2, s4, s5)
        PopulateSortList(cmbSort4, s4, s1, s2, s3, s5)
        PopulateSortList(cmbSort5, s5, s1, s2, s3, s4)

        DropdownDisabling()
    End Sub

    ''' <summary>
    ''' A user change rebuilds all the lists, while changes made under the flag do not. The
    ''' direction buttons are enabled only when a real column is chosen, not the placeholder or
    ''' blank text; the Integer 0 or 1 converts to False or True.
    ''' </summary>
    Private Sub cmbSort1_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbSort1.SelectedValueChanged

        Dim comboBox As ComboBox = CType(sender, ComboBox)
        If Not _supressSelectionChanged Then
            RepopulateAll()
        End If

        Dim enabled As Integer = If((comboBox.Text) = "<Please Select>" OrElse (comboBox.Text) = "", 0, 1)

        Me.rbtnSort1Ascending.Enabled = enabled
        Me.rbtnSort1Descending.Enabled = enabled
    End Sub

    ''' <summary>
    ''' Slot 2 follows the same pattern as slot 1: a user change rebuilds all five lists, and the
    ''' direction buttons follow whether a real column is chosen.
    ''' </summary>
    Private Sub cmbSort2_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbSort2.SelectedValueChanged

        Dim comboBox As ComboBox = CType(sender, ComboBox)
        Dim enabled As Integer = If((comboBox.Text) = "<Please Select>" OrElse (comboBox.Text) = "", 0, 1)

        If Not _supressSelectionChanged Then
            RepopulateAll()
        End If

        Me.rbtnSort2Ascending.Enabled = enabled
        Me.rbtnSort2Descending.Enabled = enabled
    End Sub

    ''' <summary>
    ''' Slot 3 follows the same rebuild and button-enabling pattern.
    ''' </summary>
    Private Sub cmbSort3_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbSort3.SelectedValueChanged

        Dim comboBox As ComboBox = CType(sender, ComboBox)
        Dim enabled As Integer = If((comboBox.Text) = "<Please Select>" OrElse (comboBox.Text) = "", 0, 1)

        If Not _supressSelectionChanged Then
            RepopulateAll()
        End If

        Me.rbtnSort3Ascending.Enabled = enabled
        Me.rbtnSort3Descending.Enabled = enabled
    End Sub

    ''' <summary>
    ''' Slot 4 follows the same rebuild and button-enabling pattern.
    ''' </summary>
    Private Sub cmbSort4_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbSort4.SelectedValueChanged

        Dim comboBox As ComboBox = CType(sender, ComboBox)
        Dim enabled As Integer = If((comboBox.Text) = "<Please Select>" OrElse (comboBox.Text) = "", 0, 1)

        If Not _supressSelectionChanged Then
            RepopulateAll()
        End If

        Me.rbtnSort4Ascending.Enabled = enabled
        Me.rbtnSort4Descending.Enabled = enabled
    End Sub

    ''' <summary>
    ''' Slot 5 follows the same rebuild and button-enabling pattern.
    ''' </summary>
    Private Sub cmbSort5_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbSort5.SelectedValueChanged

        Dim comboBox As ComboBox = CType(sender, ComboBox)
        Dim enabled As Integer = If((comboBox.Text) = "<Please Select>" OrElse (comboBox.Text) = "", 0, 1)

        If Not _supressSelectionChanged Then
            RepopulateAll()
        End If

        Me.rbtnSort5Ascending.Enabled = enabled
        Me.rbtnSort5Descending.Enabled = enabled
    End Sub
End Class
End Namespace
