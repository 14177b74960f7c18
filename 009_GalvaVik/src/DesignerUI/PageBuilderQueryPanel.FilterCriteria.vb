' Handles the query panel's filter buttons: choosing a parent foreign key, adding a filter clause,
' and adding or editing a geo-proximity clause. Each handler writes its result into the shared
' PageBuilderWizardDialog.Instance and then rebuilds the panel through PopulateCriteriaTable and
' PopulateAddWhereClauseTable. The add-filter and proximity handlers build server and database
' list items from the current table's DatabaseConnection, and they refuse to open an editor while
' either item still shows its placeholder text. PrepareFilterClauseEditor fills the filter
' editor's list of allowed left-hand tables before the dialog is shown. StartEdit and EndEdit
' bracket the dialog work with a wait cursor, and EndEdit sits in a Finally so the cursor is reset
' even after an error.
Imports BaseClasses.Configuration
Imports BaseClasses.Utils
Imports GalvaVik.Designer
Imports GalvaVik.Designer.Definition
Imports GalvaVik.Designer.SchemaManagement

Namespace DesignerUI
Partial Friend Class PageBuilderQueryPanel
    Inherits System.Windows.Forms.UserControl

    ' Method to start/end edits
    Private Sub StartEdit()
        Me.Cursor = Cursors.WaitCursor
    End Sub

    Private Sub EndEdit()
        Me.Cursor = Cursors.Default
    End Sub

    ''' <summary>
    ''' Uses the clause ID string taken from the clicked button as the key into _KeyNames, and makes
    ''' that foreign key the wizard's parent key. When a URL parameter text box exists, its text is
    ''' saved into _urlParam before both tables are rebuilt.
    ''' </summary>
    Friend Sub btnKeyRow_Click(ByVal sender As Object, ByVal e As EventArgs)
        Dim tempCount As String = Me.GetClauseIDFromButton(CType(sender, Button))
        Dim displayedKey As RecordPanelForeignKey = _KeyNames.Item(tempCount)
        PageBuilderWizardDialog.Instance.ParentForeignKey = displayedKey
        If (_urlParamTextbox IsNot Nothing) Then
            _urlParam = _urlParamTextbox.Text
        End If

        Me.PopulateCriteriaTable()
        Me.PopulateAddWhereClauseTable()
    End Sub

    ''' <summary>
    ''' Opens a FilterClauseEditor in add mode for the current table's server and database. Both
    ''' criteria tables are rebuilt whatever the dialog returns, but only OK marks the data source
    ''' as TableOrQuery. Any exception is shown in an error message box instead of being propagated.
    ''' </summary>
    Friend Sub btnAddFilterCriteria_Click(ByVal sender As System.Object, ByVal e As EventArgs)
        Try
            StartEdit()
            Dim tblEntry As RichListItem = GetCurrentTable()

            ' These locals start as Nothing and stay Nothing when there is no current table or it
            ' has no Info, so the check below fails and the missing server message is shown.
            Dim currentDBServer As RichListItem
            Dim currentDB As RichListItem
            If Not IsNothing(tblEntry) AndAlso Not IsNothing(tblEntry.Info) Then
                Dim serverValue, dbValue As String
                ' Info is cast with DirectCast, so any object that is not a DatabaseConnection
                ' throws InvalidCastException, and the Catch below reports it.
                serverValue = DirectCast(tblEntry.Info, DatabaseConnection).DatabaseServerDisplayName
                dbValue = DirectCast(tblEntry.Info, DatabaseConnection).DatabaseName
                currentDBServer = New RichListItem(serverValue, serverValue, tblEntry.Info)
                currentDB = New RichListItem(dbValue, dbValue, tblEntry.Info)
            End If

            ' Placeholder texts are compared after invariant upper-casing, so a server or database
            ' whose name matches a placeholder in any letter case is treated as not selected.
            If Not IsNothing(currentDBServer) AndAlso Not IsNothing(currentDB) AndAlso
            Not StringUtils.InvariantUCase(currentDBServer.Text).Equals(
StringUtils.InvariantUCase("<Please select a server>")) AndAlso
            Not StringUtils.InvariantUCase(currentDB.Text).Equals(
StringUtils.InvariantUCase("<Please select a database>")) Then

                Dim fce As FilterClauseEditor = New FilterClauseEditor(currentDBServer, currentDB, False)
                fce.Mode = ADD_BUTTON_TEXT
                ' Editor setup is done before ShowDialog so the modal dialog opens with its dialog
                ' type, placement, allowed left tables and alias flag already set.
                Me.PrepareFilterClauseEditor(fce)
                Dim dr As DialogResult = fce.ShowDialog()

                If (dr = DialogResult.OK) Then
                    PageBuilderWizardDialog.Instance.DataSource = "TableOrQuery"
                End If
                ' The refresh runs for every dialog result, not only for OK.
                Me.PopulateCriteriaTable()
                Me.PopulateAddWhereClauseTable()
            Else
                MessageBox.Show("Please select a server and database.", "Missing server or database", MessageBoxButtons.OK)
            End If

        Catch ex As Exception
            MessageBox.Show(ex.Message, "Add Filter", MessageBoxButtons.OK, MessageBoxIcon.Error)

        Finally
            EndEdit()
        End Try
    End Sub

    ''' <summary>
    ''' Adds or edits the geo-proximity clause, only for table and record controls. Both guard
    ''' checks return inside the Try before StartEdit runs, yet the Finally still calls EndEdit, so
    ''' the cursor ends at its default either way.
    ''' </summary>
    Friend Sub btnAddProximity_Click(ByVal sender As Object, ByVal e As EventArgs)
        Try
            ' MLHIDE
            If PageBuilderWizardDialog.Instance.CurrentWizard.CurrentControlCBF.Type.ToUpperInvariant <> "TABLE" AndAlso _
                PageBuilderWizardDialog.Instance.CurrentWizard.CurrentControlCBF.Type.ToUpperInvariant <> "RECORD" Then
                MessageBox.Show("Geo-Proximity Sorting can be configured on table and record controls. Filters and other controls not supported.", "Geo-Proximity on Tables/Records", MessageBoxButtons.OK)
                Return
            End If
            If Not Me.IsProximityEnabled() Then
                MessageBox.Show("Geo-Proximity Sorting can be configured only if the underlying table has columns with Validation Types of Latitude and Longitude. To enable Geo-Proximity Sorting, go into the Databases tab and set one column of this table to Latitude and another to Longitude.", _
                            "Geo-Proximity Sorting Disabled", MessageBoxButtons.OK)
                Return
            End If
            StartEdit()

            ' Get the current table definition
            Dim tblEntry As RichListItem = GetCurrentTable()

            Dim currentDBServer As RichListItem
            Dim currentDB As RichListItem
            If Not IsNothing(tblEntry) AndAlso Not IsNothing(tblEntry.Info) Then
                Dim serverValue, dbValue As String
                serverValue = DirectCast(tblEntry.Info, DatabaseConnection).DatabaseServerDisplayName
                dbValue = DirectCast(tblEntry.Info, DatabaseConnection).DatabaseName
                currentDBServer = New RichListItem(serverValue, serverValue, tblEntry.Info)
                currentDB = New RichListItem(dbValue, dbValue, tblEntry.Info)
            End If

            If Not IsNothing(currentDBServer) AndAlso Not IsNothing(currentDB) AndAlso _
            Not StringUtils.InvariantUCase(currentDBServer.Text).Equals( _
StringUtils.InvariantUCase("<Please select a server>")) AndAlso _
            Not StringUtils.InvariantUCase(currentDB.Text).Equals( _
StringUtils.InvariantUCase("<Please select a database>")) Then

                ' The editor starts in add mode with clause ID 1. The scan below switches it to
                ' edit mode when an existing proximity clause is found.
                Dim pe As ProximityEditor = New ProximityEditor(currentDBServer, currentDB, False)
                Dim isCurrentClauseIdFound As Boolean = False
                Dim currentClauseID As Integer = 1
                pe.Mode = Me.ADD_BUTTON_TEXT

                ' The editor is handed the wizard's current table definition through its field
                ' before it is shown.
                pe._currentTableDef = PageBuilderWizardDialog.Instance.TableDefinition
                If Not IsNothing(PageBuilderWizardDialog.Instance.QueryDef) Then
                    Dim de As DictionaryEntry
                    Dim whereClauseSet As IDictionary
                    ' Walks the query's where clauses in enumeration order, counting from 1, and
                    ' stops at the first clause whose set has an Origin entry, treating that
                    ' clause as the existing proximity clause. For example, if the third clause
                    ' carries Origin, ClauseID becomes 3. ShouldAddAlias is set only when the
                    ' query also has a non-empty name.
                    For Each dictObject As Object In PageBuilderWizardDialog.Instance.QueryDef.whereClauses
                        de = CType(dictObject, DictionaryEntry)
                        whereClauseSet = CType(de.Value, IDictionary)
                        If (whereClauseSet.Item("Origin") IsNot Nothing) Then
                            pe.CurrentDialogType = ProximityEditor.DialogType.PanelWizard
                            pe.Mode = "Edit"
                            pe.ClauseID = currentClauseID
                            pe.StartPosition = FormStartPosition.CenterParent
                            If (PageBuilderWizardDialog.Instance.QueryName = "") Then
                                Exit For
                            End If
                            pe.ShouldAddAlias = True
                            Exit For
                        End If
                        ' The counter advances only past clauses without Origin, so when the loop
                        ' exits early it holds the 1-based position of the match.
                        currentClauseID += 1
                    Next
                End If
                Me.PrepareProximityEditor(pe)
                Dim dr As DialogResult = pe.ShowDialog()

                'Now make sure the table is sorted by the right order
                If (dr = DialogResult.OK) Then
                    PageBuilderWizardDialog.Instance.DataSource = "TableOrQuery"
                    Me.PopulateCriteriaTable()
                    Me.PopulateAddWhereClauseTable()
                    ' The sort order is rewritten only for a newly added clause. Editing an
                    ' existing proximity clause leaves the ORDER BY as it is.
                    If (pe.Mode = ADD_BUTTON_TEXT) Then

                        ' True when any of the five sort combos has an entry other than index 0
                        ' selected. The confirmation prompt below appears only in that case; when
                        ' none is selected, the sort is replaced without asking.
                        Dim isOrderByFieldEmpty As Boolean = PageBuilderWizardDialog.Instance.CurrentWizard._orderByStep.cmbSort1.SelectedIndex <> 0 OrElse _
                                                         PageBuilderWizardDialog.Instance.CurrentWizard._orderByStep.cmbSort2.SelectedIndex <> 0 OrElse _
                                                         PageBuilderWizardDialog.Instance.CurrentWizard._orderByStep.cmbSort3.SelectedIndex <> 0 OrElse _
                                                         PageBuilderWizardDialog.Instance.CurrentWizard._orderByStep.cmbSort4.SelectedIndex <> 0 OrElse _
                                                         PageBuilderWizardDialog.Instance.CurrentWizard._orderByStep.cmbSort5.SelectedIndex <> 0
                        If Not isOrderByFieldEmpty OrElse MessageBox.Show("The ORDER BY of this Data Source is already set. OK to remove that ORDER BY and sort by Geo-Proximity?", "Sort by Geo-Proximity", MessageBoxButtons.OKCancel) = DialogResult.OK Then
                            ' The proximity column becomes the only sort key, ascending. The other
                            ' four slots are blanked, so the wizard's five-level sort holds just
                            ' this one entry.
                            PageBuilderWizardDialog.Instance.SortOrder1 = "LANRODEX_PROXIMITY_SORTING_ENABLED"
                            PageBuilderWizardDialog.Instance.SortOrder1Dir = "Asc"
                            PageBuilderWizardDialog.Instance.SortOrder2 = ""
                            PageBuilderWizardDialog.Instance.SortOrder2Dir = "Asc"
                            PageBuilderWizardDialog.Instance.SortOrder3 = ""
                            PageBuilderWizardDialog.Instance.SortOrder3Dir = "Asc"
                            PageBuilderWizardDialog.Instance.SortOrder4 = ""
                            PageBuilderWizardDialog.Instance.SortOrder4Dir = "Asc"
                            PageBuilderWizardDialog.Instance.SortOrder5 = ""
                            PageBuilderWizardDialog.Instance.SortOrder5Dir = "Asc"

                            ' The control's OrderBys array is replaced by a one-element array at
                            ' position "0" only when it already exists. When it is Nothing, the
                            ' control keeps no OrderBys and only the wizard's sort fields change.
                            Dim orderBys As GalvaVik.Designer.Cdf.Generated.OrderByType() = PageBuilderWizardDialog.Instance.CurrentWizard.CurrentControlCBF.OrderBys

                            If Not IsNothing(orderBys) Then
                                Dim orderBy As GalvaVik.Designer.Cdf.Generated.OrderByType = New GalvaVik.Designer.Cdf.Generated.OrderByType()
                                Dim orderByArray As ArrayList = New ArrayList()
                                orderBy.ColumnName = "LANRODEX_PROXIMITY_SORTING_ENABLED"
                                orderBy.Direction = "Asc"
                                orderBy.Position = "0"
                                orderByArray.Add(orderBy)

                                orderBys = CType(orderByArray.ToArray(GetType(GalvaVik.Designer.Cdf.Generated.OrderByType)), GalvaVik.Designer.Cdf.Generated.OrderByType())
                                PageBuilderWizardDialog.Instance.CurrentWizard.CurrentControlCBF.OrderBys = orderBys
                            End If
                            ' IsInitialized is cleared before InitializeUI is called, so the
                            ' order-by step is set up again after the sort values have changed.
                            PageBuilderWizardDialog.Instance.CurrentWizard._orderByStep.IsInitialized = False
                            PageBuilderWizardDialog.Instance.CurrentWizard._orderByStep.InitializeUI()

                        End If
                    End If
                End If
            Else
                MessageBox.Show("Please select a server and database.", "Missing server or database", MessageBoxButtons.OK)
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Geo-Proximity Sorting", MessageBoxButtons.OK, MessageBoxIcon.Error)

        Finally
            EndEdit()
        End Try

    End Sub

    ''' <summary>
    ''' Configures the filter editor before it is shown: dialog type, placement, default table,
    ''' data-source fields and AllowableLeftTables, the list of tables offered for a clause's left
    ''' side. Tables are added in stages. First come the query wizard's FROM and TO tables and
    ''' joins, or its selected columns. Next come DB tables for multi-table or virtual sources, and
    ''' last the tables named in existing where clauses. Each addition after the first checks
    ''' IndexOf, so no exact name is added twice.
    ''' </summary>
    Private Sub PrepareFilterClauseEditor(ByVal fce As FilterClauseEditor)

        Dim isDataSource As Boolean = False
        fce.CurrentDialogType = FilterClauseEditor.DialogType.PanelWizard
        fce.StartPosition = FormStartPosition.CenterParent

        fce.AllowableLeftTables = New ArrayList()
        Dim tdefTable As XmlTableDefinition
        ' Only the query wizard path sets isDataSource and the default table name. For other
        ' wizard types, isDataSource stays False and the left-table list starts empty.
        If (PageBuilderWizardDialog.Instance.CurrentWizardType = GalvaVik.DesignerUI.PageBuilderWizardDialog.WizardType.QueryWizard) Then
            Dim qw As QueryWizard = CType(PageBuilderWizardDialog.Instance.CurrentWizard, QueryWizard)
            ' Get the current table regardless of whether this is a query or a table
            ' filter step
            tdefTable = PageBuilderWizardDialog.Instance.SchemaManager.GetCurrentlyLinkedTableDefinition(qw.FromTable())
            isDataSource = qw.IsDataSource()
            fce.DefaultTablename = qw.FromTable()

            ' if the table is virtual, we can't configure any filter for it. so we don't allow configure filter there.
            If IsNothing(tdefTable) OrElse tdefTable.Type = TABLETYPES.VIRTUAL Then
                fce.DefaultTablename = ""
            End If

            ' For a data-source control, each column is offered by its alias, or by its unique
            ' name when the alias is empty. The left tables are the FROM table, the first TO table
            ' when it is not already listed, and each joined table whose definition is found and
            ' is not virtual.
            If (qw.IsDataSource()) Then
                fce.DataSource = qw.CurrentControlCBF.Name
                fce.DataSourceFields = New ArrayList()
                For Each columnDef As AliasColumnDefinition In PageBuilderWizardDialog.Instance.ColumnDefs
                    Dim aliasedColumnName As String = columnDef.AliasName
                    If (aliasedColumnName = "") Then
                        aliasedColumnName = columnDef.UniqueName
                    End If
                    fce.DataSourceFields.Add(New OptionValuePair(columnDef.Type, aliasedColumnName))
                Next
                fce.AllowableLeftTables.Add(qw.FromTable())
                If (Not IsNothing(qw.ToTable()) AndAlso _
                    qw.ToTable().Count > 0 AndAlso _
                    fce.AllowableLeftTables.IndexOf(qw.ToTable()(0)) < 0) Then
                    fce.AllowableLeftTables.Add(qw.ToTable()(0))
                End If
                ' the join tables is not list in the filter(left) tables list.
                If (Not IsNothing(qw.CurrentControlCBF.Joins) AndAlso
                        qw.CurrentControlCBF.Joins.Count > 0) Then
                    For Each joinElem As GalvaVik.Designer.Cdf.Generated.JoinsListType In qw.CurrentControlCBF.Joins
                        If (Not IsNothing(joinElem.Join)) Then
                            For Each join As GalvaVik.Designer.Cdf.Generated.JoinType In joinElem.Join
                                Dim joinTableDef As XmlTableDefinition =
                                     PageBuilderBaseWizardStep.GetLinkedOrUnlinkedTableDef(join.TableToJoin,
                                        PageBuilderWizardDialog.Instance.CurrentDBConnection)
                                If (Not IsNothing(joinTableDef) AndAlso _
                                    Not joinTableDef.Type = TABLETYPES.VIRTUAL AndAlso _
                                    Not IsNothing(joinTableDef)) Then
                                    Dim tableDbname As String = joinTableDef.Connection.DatabaseName & "." & join.TableToJoin
                                    If (fce.AllowableLeftTables.IndexOf(join.TableToJoin) < 0) Then
                                        fce.AllowableLeftTables.Add(join.TableToJoin)
                                    End If
                                End If
                            Next
                        End If
                    Next
                End If

            Else
                ' adding defaultTablename as a left table
                If (Not (fce.DefaultTablename = "")) Then
                    ' The list is still empty here, so the FROM table becomes its first entry
                    ' whenever a default table name survived the virtual check above.
                    fce.AllowableLeftTables.Add(qw.FromTable())
                End If
                ' all the left-entry list are all the table user selected from the column selection step
                If ((isDataSource = False) AndAlso PageBuilderWizardDialog.Instance.MultipleTablesUsed()) OrElse
                    (PageBuilderWizardDialog.Instance.TableDefinition.Type = TABLETYPES.VIRTUAL) Then
                    ' Runs only when multiple tables are used or the wizard's main table is
                    ' virtual. Each selected column contributes its table name, or its table alias
                    ' when one is set.
                    For Each columnDef As AliasColumnDefinition In PageBuilderWizardDialog.Instance.ColumnDefs
                        Dim leftTableName As String = columnDef.TableDef.TableName
                        ' in the case of self-join,eg. the same table in the from list and join by some columns, self-join table is added as itself and its alias name
                        ' so it is possible that more than one name occurs in the left-entry list.
                        If (Not (columnDef.TableAliasName = "")) Then
                            leftTableName = columnDef.TableAliasName
                        End If
                        If (fce.AllowableLeftTables.IndexOf(leftTableName) < 0) Then
                            fce.AllowableLeftTables.Add(leftTableName)
                        End If
                    Next
                End If
            End If
        End If
        ' Now put in tables that are currently in the join step
        Dim nonDefaultLeftTables As New ArrayList
        ' Adds each DB table not yet listed whose definition is missing or not virtual, and the
        ' first one added becomes the default table when none was set. The inner type check means
        ' a virtual main table contributes nothing here, even though the outer condition admits
        ' it.
        If (Not IsNothing(PageBuilderWizardDialog.Instance.TableDefinition)) Then
            If ((isDataSource = False) AndAlso PageBuilderWizardDialog.Instance.MultipleTablesUsed()) OrElse
               (PageBuilderWizardDialog.Instance.TableDefinition.Type = TABLETYPES.VIRTUAL) Then
                For Each tableName As String In PageBuilderWizardDialog.Instance.DBTables.Keys
                    Dim tempTableDef As XmlTableDefinition
                    If (PageBuilderWizardDialog.Instance.TableDefinition.Type <> TABLETYPES.VIRTUAL AndAlso fce.AllowableLeftTables.IndexOf(tableName) < 0) Then
                        tempTableDef = PageBuilderBaseWizardStep.GetLinkedOrUnlinkedTableDef(tableName, PageBuilderWizardDialog.Instance.CurrentDBConnection)
                        If (IsNothing(tempTableDef) OrElse tempTableDef.Type <> TABLETYPES.VIRTUAL) Then
                            nonDefaultLeftTables.Add(tableName)
                            If (fce.AllowableLeftTables.IndexOf(tableName) < 0) Then
                                fce.AllowableLeftTables.Add(tableName)
                            End If
                            If (fce.DefaultTablename = "") Then
                                fce.DefaultTablename = tableName
                            End If
                        End If
                    End If
                Next
            End If
        End If

        ' Add in left hand side as tables for all query level filters
        nonDefaultLeftTables.Clear()
        If Not IsNothing(PageBuilderWizardDialog.Instance.QueryDef) Then
            Dim tableName As String = ""
            If PageBuilderWizardDialog.Instance.CurrentWizardType = PageBuilderWizardDialog.WizardType.QueryWizard Then
                Dim wizard As QueryWizard = CType(PageBuilderWizardDialog.Instance.CurrentWizard, QueryWizard)
                tableName = wizard.CurrentControlCBF.Type
            End If

            ' For an Aspx control no where-clause tables are added, but the list is still sorted
            ' afterwards.
            If tableName = "Aspx" Then
                'Do not add the tablename to left table list for json report
            Else
                Dim deleteTableInt As Integer = 1
                Dim sortedListOfLeftHandSideForWhereClauses As New SortedList
                Dim de As DictionaryEntry
                Dim whereClauseSet As IDictionary
                Dim filterField As String
                Dim lhsTableOrFieldName As String
                Dim lastIndexOfBrackets As Integer
                Dim lhsTableTblDef As XmlTableDefinition
                ' Each where clause may name a table in its Field and in its Operand.Value. The
                ' bracketed text before the last "]." is taken as the table name. For example, in
                ' Field "[Orders].[Id]" the "]." sits at index 7, so Substring(1, 6) gives
                ' "Orders".
                For Each dictObject As Object In PageBuilderWizardDialog.Instance.QueryDef.whereClauses
                    de = CType(dictObject, DictionaryEntry)
                    whereClauseSet = CType(de.Value, IDictionary)
                    filterField = ""
                    lhsTableOrFieldName = ""
                    lastIndexOfBrackets = 0

                    filterField = CStr(whereClauseSet.Item("Field"))
                    If Not IsNothing(filterField) Then
                        lastIndexOfBrackets = filterField.LastIndexOf("].")
                        ' When "]." is not found (-1) or sits at index 0, the name stays empty and
                        ' no lookup is made for this Field.
                        If lastIndexOfBrackets >= 1 Then
                            lhsTableOrFieldName = filterField.Substring(1, lastIndexOfBrackets - 1)
                        End If

                        If Not IsNothing(lhsTableOrFieldName) AndAlso Not lhsTableOrFieldName = "" Then
                            ' When the name is not a known table, two fallbacks are tried in turn:
                            ' drop the last character, then also replace underscores with spaces.
                            ' For example, "Order_Details" becomes "Order_Detail" and then "Order
                            ' Detail". The name is added only if one of these lookups finds a
                            ' definition, and it is added in the form that matched.
                            lhsTableTblDef = ApplicationFunctions.GetTableDefinition(lhsTableOrFieldName, PageBuilderWizardDialog.Instance.CurrentDBConnection, False)
                            If IsNothing(lhsTableTblDef) Then
                                lhsTableOrFieldName = lhsTableOrFieldName.Substring(0, lhsTableOrFieldName.Length - 1)
                                lhsTableTblDef = ApplicationFunctions.GetTableDefinition(lhsTableOrFieldName, PageBuilderWizardDialog.Instance.CurrentDBConnection, False)
                                If IsNothing(lhsTableTblDef) Then
                                    lhsTableOrFieldName = lhsTableOrFieldName.Replace("_", " ")
                                    lhsTableTblDef = ApplicationFunctions.GetTableDefinition(lhsTableOrFieldName, PageBuilderWizardDialog.Instance.CurrentDBConnection, False)
                                End If
                            End If
                            If Not IsNothing(lhsTableTblDef) Then
                                If fce.AllowableLeftTables.IndexOf(lhsTableOrFieldName) < 0 Then
                                    If nonDefaultLeftTables.IndexOf(lhsTableOrFieldName) < 0 Then
                                        fce.AllowableLeftTables.Add(lhsTableOrFieldName)
                                    End If
                                End If
                            End If
                        End If
                    End If
                    ' An operand value may carry a qualified name. After the outer cut, only the
                    ' text after the last "].[" is kept. For example, "[dbo].[Orders].[Id]" first
                    ' gives "dbo].[Orders" and then "Orders", which goes through the same lookup
                    ' and fallbacks as the Field.
                    filterField = CStr(whereClauseSet.Item("Operand.Value"))
                    If Not IsNothing(filterField) Then
                        lastIndexOfBrackets = filterField.LastIndexOf("].")
                        If lastIndexOfBrackets >= 1 Then
                            lhsTableOrFieldName = filterField.Substring(1, lastIndexOfBrackets - 1)
                            lastIndexOfBrackets = lhsTableOrFieldName.LastIndexOf("].[")
                            If lastIndexOfBrackets >= 1 Then
                                lhsTableOrFieldName = lhsTableOrFieldName.Substring(lastIndexOfBrackets + 3)
                            End If
                            If Not IsNothing(lhsTableOrFieldName) AndAlso Not lhsTableOrFieldName = "" Then
                                lhsTableTblDef = ApplicationFunctions.GetTableDefinition(lhsTableOrFieldName, PageBuilderWizardDialog.Instance.CurrentDBConnection, False)
                                If IsNothing(lhsTableTblDef) Then
                                    lhsTableOrFieldName = lhsTableOrFieldName.Substring(0, lhsTableOrFieldName.Length - 1)
                                    lhsTableTblDef = ApplicationFunctions.GetTableDefinition(lhsTableOrFieldName, PageBuilderWizardDialog.Instance.CurrentDBConnection, False)
                                    If IsNothing(lhsTableTblDef) Then
                                        lhsTableOrFieldName = lhsTableOrFieldName.Replace("_", " ")
                                        lhsTableTblDef = ApplicationFunctions.GetTableDefinition(lhsTableOrFieldName, PageBuilderWizardDialog.Instance.CurrentDBConnection, False)
                                    End If
                                End If
                                If Not IsNothing(lhsTableTblDef) Then
                                    If fce.AllowableLeftTables.IndexOf(lhsTableOrFieldName) < 0 Then
                                        If nonDefaultLeftTables.IndexOf(lhsTableOrFieldName) < 0 Then
                                            fce.AllowableLeftTables.Add(lhsTableOrFieldName)
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                Next
            End If

            ' ArrayList.Sort uses the default comparer and runs whenever a query definition
            ' exists, including the Aspx case. Without a query definition the list keeps its
            ' insertion order.
            fce.AllowableLeftTables.Sort()
        End If

        ' Alias addition is switched on only when the wizard's query has a non-empty name.
        If (Not PageBuilderWizardDialog.Instance.QueryName = "") Then
            fce.ShouldAddAlias = True
        End If
    End Sub

End Class
End Namespace
