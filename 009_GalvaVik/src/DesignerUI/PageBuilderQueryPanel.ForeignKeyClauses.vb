' Builds the join and filter part of the page builder's query step from the shared wizard state on
' PageBuilderWizardDialog.Instance. Initialize sets up the query-name panel and takes a
' fingerprint of the current table keys. Only when that fingerprint differs from the previous call
' does it generate foreign-key equality clauses, pick the URL parameter and drop a parent foreign
' key that no longer points at a usable table. The clause generators walk column definitions and
' resolve the first column of each explicit foreign key on the parent table. They skip pairs that
' FKClauseExists finds in either direction, then register table aliases and redraw the criteria
' table. Other helpers format foreign-key descriptions with a row height, record foreign-key
' button rows, and map table names to and from access type names.
#Region "Imports statements"

Imports System
Imports System.ComponentModel
Imports System.Drawing
Imports System.Collections
Imports System.Windows.Forms
Imports System.Drawing.Imaging
Imports BaseClasses.Utils
Imports GalvaVik.DesignerUI.PageBuilderWizardDialog
Imports System.Data.OleDb

#End Region

Namespace DesignerUI
Partial Friend Class PageBuilderQueryPanel
    Inherits System.Windows.Forms.UserControl

#Region " Private Members "

#End Region

#Region " Methods "

    ''' <summary>
    ''' Runs each time the panel is prepared and reads DBTables, QueryName, TableDefinition and
    ''' ParentForeignKey from the shared wizard. It may create QueryDef, add clauses to it and clear
    ''' ParentForeignKey.
    ''' </summary>
    Friend Sub Initialize()

        Dim refreshFkList As Boolean = False
        Dim tempTracker As String = ""
        Dim tableKey As String
        ' Becomes True only when the current wizard is a QueryWizard whose IsDataSource returns
        ' True; other wizard types leave it False.
        Dim isVirtualDB As Boolean = False

        Me.InitializePrivateMembers()

        lblSelectRecordsText.Text = "SELECT"
        lblSelectRecordsFromText.Text = "FROM"

        If PageBuilderWizardDialog.Instance.CurrentWizardType = PageBuilderWizardDialog.WizardType.QueryWizard Then
            Dim currentQueryWizard As QueryWizard = PageBuilderWizardDialog.Instance.CurrentWizard
            isVirtualDB = currentQueryWizard.IsDataSource()
        End If

        ' A non-empty QueryName shows the query information panel; an empty one hides it.
        If PageBuilderWizardDialog.Instance.QueryName <> "" Then
            Me.pnlQueryInfo.Visible = True
            Me.lblQueryName.Text = PageBuilderWizardDialog.Instance.QueryName
            ' Renaming is disabled for virtual table definitions; the button may still be hidden
            ' by the test below.
            If Not PageBuilderWizardDialog.Instance.TableDefinition Is Nothing AndAlso PageBuilderWizardDialog.Instance.TableDefinition.Type = GalvaVik.Designer.Definition.TABLETYPES.VIRTUAL Then
                Me.btnRenameQuery.Enabled = False
            End If
            Me.btnVPKPrompt.Visible = True

            ' where starts from isVirtualDB and also becomes True when a single non-virtual table
            ' definition is used. Either case hides the rename, prompt and help controls while the
            ' panel itself stays visible.
            Dim where As Boolean = isVirtualDB
            If Not PageBuilderWizardDialog.Instance.TableDefinition Is Nothing AndAlso _
               Not PageBuilderWizardDialog.Instance.TableDefinition.Type = GalvaVik.Designer.Definition.TABLETYPES.VIRTUAL AndAlso _
               Not PageBuilderWizardDialog.Instance.MultipleTablesUsed() Then
                where = True
            End If
            If where Then
                Me.btnVPKPrompt.Visible = False
                Me.btnRenameQuery.Visible = False
                Me.lblQueryName.Visible = False
                Me.pbxVPKHelp.Visible = False
            End If
        Else
            Me.pnlQueryInfo.Visible = False
        End If

        refreshFkList = False
        tempTracker = ""
        tableKey = ""

        'Check to see if these two sets of tables are different
        For Each tableKey In PageBuilderWizardDialog.Instance.DBTables.Keys
            ' Each key is followed by a fixed separator, so the string records both the keys and
            ' their order; keys "A","BC" and "AB","C" give different strings.
            tempTracker &= tableKey & "&^%#$&$GALVAVIKUNIQUE%#%@#$!%^"
        Next

        ' Equal fingerprints mean the table set is unchanged since the previous call.
        ' refreshFkList then becomes True, and the whole block below, including automatic clause
        ' generation, is skipped.
        If tempTracker = _mostRecentTablesForRefresh Then
            refreshFkList = True
        End If

        ' Stored on every call, so a second Initialize with the same tables does not add the
        ' clauses again.
        _mostRecentTablesForRefresh = tempTracker

        If Not refreshFkList Then
            ' Clauses are generated only when no query definition exists yet, several tables are
            ' used and the source is not a data-source query wizard.
            If PageBuilderWizardDialog.Instance.QueryDef Is Nothing AndAlso _
               PageBuilderWizardDialog.Instance.MultipleTablesUsed() AndAlso _
               Not isVirtualDB Then
                AddFKClauses()
            End If

            ' Now Populate the URL parameter
            If Not PageBuilderWizardDialog.Instance.DataSourceArg Is Nothing AndAlso PageBuilderWizardDialog.Instance.DataSourceArg.Trim() <> "" Then
                ' Get the data from the DataSourceArg variable, which stores values from the URL
                _urlParam = PageBuilderWizardDialog.Instance.DataSourceArg
            ElseIf Not PageBuilderWizardDialog.Instance.TableDefinition Is Nothing Then
                ' Without a non-blank DataSourceArg, the URL parameter falls back to the table
                ' definition's name. If both are absent, _urlParam keeps its earlier value.
                _urlParam = PageBuilderWizardDialog.Instance.TableDefinition.TableName
            End If

            'if parent FK defined, make sure it's still usable (i.e. not based on virtual table)
            If Not PageBuilderWizardDialog.Instance.ParentForeignKey Is Nothing AndAlso PageBuilderWizardDialog.Instance.QueryName <> "" Then 'empty QueryName indicates a child page
                Dim fkDef As GalvaVik.Designer.SchemaManagement.ForeignKey = PageBuilderWizardDialog.Instance.ParentForeignKey.FK
                ' For a parent-child relationship the parent table is checked; otherwise the child
                ' table is. If that table is not currently linked or is virtual, ParentForeignKey
                ' is cleared.
                If PageBuilderWizardDialog.Instance.ParentForeignKey.IsParentChildRelationship Then
                    Dim tDef As GalvaVik.Designer.SchemaManagement.XmlTableDefinition = PageBuilderWizardDialog.Instance.SchemaManager.GetCurrentlyLinkedTableDefinition(fkDef.ParentTable)
                    If tDef Is Nothing Then
                        PageBuilderWizardDialog.Instance.ParentForeignKey = Nothing
                    ElseIf tDef.Type = GalvaVik.Designer.Definition.TABLETYPES.VIRTUAL AndAlso PageBuilderWizardDialog.Instance.QueryName <> "" Then
                        PageBuilderWizardDialog.Instance.ParentForeignKey = Nothing
                    End If
                Else
                    Dim tDef As GalvaVik.Designer.SchemaManagement.XmlTableDefinition = PageBuilderWizardDialog.Instance.SchemaManager.GetCurrentlyLinkedTableDefinition(fkDef.ChildTableName)
                    If tDef Is Nothing Then
                        PageBuilderWizardDialog.Instance.ParentForeignKey = Nothing
                    ElseIf tDef.Type = GalvaVik.Designer.Definition.TABLETYPES.VIRTUAL AndAlso PageBuilderWizardDialog.Instance.QueryName <> "" Then
                        PageBuilderWizardDialog.Instance.ParentForeignKey = Nothing
                    End If
                End If
            End If
        End If  '   If Not refreshFkList Then


        ' These two run on every call, whether or not the clause block above ran.
        Me.PopulateCriteriaTable()

        Me.PopulateAddWhereClauseTable()

    End Sub


#Region " Add FK Cause Methods "

    ''' <summary>
    ''' With two or more entries in DBTables, required but unselected columns are processed first
    ''' and then ColumnDefs; with one or none, only ColumnDefs is processed. Aliases are registered
    ''' and the criteria table redrawn afterwards.
    ''' </summary>
    Friend Sub AddFKClauses()

        Dim addForeignKeys As Boolean = False
        If PageBuilderWizardDialog.Instance.DBTables.Count <= 1 Then
            addForeignKeys = True
        End If

        If Not addForeignKeys Then
            AddFKClausesFromColumnList(PageBuilderWizardDialog.Instance.RequiredButUnselectedColumns)
        End If

        AddFKClausesFromColumnList(PageBuilderWizardDialog.Instance.ColumnDefs)

        Me.AddTableAliasList()
        Me.PopulateCriteriaTable()
    End Sub

    ''' <summary>
    ''' Same sequence as AddFKClauses, but limited to columns of tableName, and both column lists
    ''' are always processed.
    ''' </summary>
    Friend Sub AddFKClausesForChildTable(ByVal tableName As String)
        Me.AddFKClausesFromChildTableColumnList(tableName, PageBuilderWizardDialog.Instance.RequiredButUnselectedColumns)
        Me.AddFKClausesFromChildTableColumnList(tableName, PageBuilderWizardDialog.Instance.ColumnDefs)
        AddTableAliasList()
        PopulateCriteriaTable()
    End Sub

    ''' <summary>
    ''' For each non-null column, adds one equality clause per explicit foreign key between the
    ''' column and the matching parent column. Only the key's first ForeignKeyColumn is used, so a
    ''' multi-column key yields a single clause.
    ''' </summary>
    Private Sub AddFKClausesFromColumnList(ByVal columnList As ArrayList)

        Dim columnDef As GalvaVik.Designer.AliasColumnDefinition
        Dim fks As ArrayList

        For Each columnDef In columnList
            If Not columnDef Is Nothing Then
                fks = columnDef.GetForeignKeys(False, GalvaVik.Designer.SchemaManagement.ForeignKey.ForeignKeyType.Explicit)
                For Each fkDef As GalvaVik.Designer.SchemaManagement.ForeignKey In fks
                    ' Make sure the FK isn't a circular reference
                    If fkDef.ParentTable <> fkDef.ChildTable.TableName AndAlso PageBuilderWizardDialog.Instance.DBTables.Item(fkDef.ParentTable) IsNot Nothing Then
                        ' Get the table name or alias name to use for the query
                        Dim parentTableNameOrAlias As String
                        ' With several tables the raw parent table name is used, matching the
                        ' DBTables keys; with one table the name comes from
                        ' NamingPolicy.GetTableAliasName.
                        If PageBuilderWizardDialog.Instance.MultipleTablesUsed() Then
                            parentTableNameOrAlias = fkDef.ParentTable
                        Else
                            parentTableNameOrAlias = GalvaVik.Designer.NamingPolicy.GetTableAliasName(fkDef.ParentTable)
                        End If
                        If parentTableNameOrAlias IsNot Nothing AndAlso parentTableNameOrAlias.Trim() <> "" Then
                            ' QueryDef is created here so that FKClauseExists and
                            ' AddFKClauseToQueryDef always find one.
                            If PageBuilderWizardDialog.Instance.QueryDef Is Nothing Then
                                PageBuilderWizardDialog.Instance.QueryDef = New GalvaVik.Designer.Cdf.ComponentDefinitionTypes.QueryDefinition
                            End If
                            Dim parentTableDef As GalvaVik.Designer.SchemaManagement.XmlTableDefinition = PageBuilderBaseWizardStep.GetLinkedOrUnlinkedTableDef(fkDef.ParentTable, PageBuilderWizardDialog.Instance.CurrentDBConnection)
                            Dim col As GalvaVik.Designer.SchemaManagement.ForeignKeyColumn = CType(fkDef.Columns(0), GalvaVik.Designer.SchemaManagement.ForeignKeyColumn)
                            Dim parentColumn As GalvaVik.Designer.SchemaManagement.ColumnDefinition = parentTableDef.GetColumnByAnyName(col.ParentName)
                            ' Parent names may be qualified with the table name: "Orders.ID" on
                            ' table Orders is retried as "ID" when the full name is not found.
                            If IsNothing(parentColumn) Then
                                If col.ParentName.StartsWith(parentTableDef.TableName & ".") Then
                                    parentColumn = parentTableDef.GetColumnByAnyName(col.ParentName.Substring((parentTableDef.TableName & ".").Length))
                                End If
                            End If

                            Dim childTable As String
                            If PageBuilderWizardDialog.Instance.MultipleTablesUsed() Then
                                childTable = columnDef.TableDef.TableName
                                ' A non-blank column alias replaces the table name, so one table
                                ' joined twice under two aliases gets separate clauses.
                                If columnDef.AliasName IsNot Nothing AndAlso columnDef.AliasName.Trim() <> "" Then
                                    childTable = columnDef.AliasName
                                End If
                            Else
                                childTable = GalvaVik.Designer.NamingPolicy.GetTableAliasName(fkDef.ChildTable.TableName)
                            End If

                            ' Aliased tables exclusion is not acceptable, one FK column may be pulled from one aliased table and the other FK column from another
                            ' We don't want to exclude any FK column just because of alias
                            Dim childTableDef As GalvaVik.Designer.SchemaManagement.XmlTableDefinition = PageBuilderBaseWizardStep.GetLinkedOrUnlinkedTableDef(fkDef.ChildTable.TableName, PageBuilderWizardDialog.Instance.CurrentDBConnection)
                            ' A clause is added only when all of these hold: the parent column
                            ' resolved, the pair is not present in either orientation, the two
                            ' sides differ, and the child table definition exists and is not
                            ' virtual.
                            If Not IsNothing(parentColumn) AndAlso Not FKClauseExists(childTable, columnDef.DisplayName, parentTableNameOrAlias, parentColumn.DisplayName) AndAlso _
                               childTable <> parentTableNameOrAlias AndAlso Not IsNothing(childTableDef) AndAlso childTableDef.Type <> GalvaVik.Designer.Definition.TABLETYPES.VIRTUAL Then
                                AddFKClauseToQueryDef(childTable, fkDef.ChildTable.TableName, columnDef.DisplayName, parentTableNameOrAlias, parentColumn.DisplayName)
                            End If
                        End If
                    End If
                Next
            End If
        Next
    End Sub

    ''' <summary>
    ''' Walks only the columns whose table name matches childTable, compared case-insensitively.
    ''' Compared with AddFKClausesFromColumnList, it has no retry on a table-qualified parent name
    ''' and does not test alias equality or a virtual child before adding.
    ''' </summary>
    Private Sub AddFKClausesFromChildTableColumnList(ByVal childTable As String, ByVal columnList As ArrayList)
        Dim columnDef As GalvaVik.Designer.AliasColumnDefinition
        Dim fks As ArrayList
        Dim childTableNameOrAlias As String
        For Each columnDef In columnList
            If BaseClasses.Utils.StringUtils.InvariantLCase(columnDef.TableDef.TableName) = BaseClasses.Utils.StringUtils.InvariantLCase(childTable) Then
                fks = columnDef.GetForeignKeys(False, GalvaVik.Designer.SchemaManagement.ForeignKey.ForeignKeyType.Explicit)
                For Each fkDef As GalvaVik.Designer.SchemaManagement.ForeignKey In fks
                    ' Make sure the FK isn't a circular reference
                    If fkDef.ParentTable <> fkDef.ChildTable.TableName AndAlso PageBuilderWizardDialog.Instance.DBTables.Item(fkDef.ParentTable) IsNot Nothing Then
                        ' Get the table name or alias name to use for the query
                        Dim parentTableNameOrAlias As String
                        If PageBuilderWizardDialog.Instance.MultipleTablesUsed() Then
                            parentTableNameOrAlias = fkDef.ParentTable
                        Else
                            parentTableNameOrAlias = GalvaVik.Designer.NamingPolicy.GetTableAliasName(fkDef.ParentTable)
                        End If
                        If parentTableNameOrAlias IsNot Nothing AndAlso parentTableNameOrAlias.Trim() <> "" Then
                            If PageBuilderWizardDialog.Instance.QueryDef Is Nothing Then
                                PageBuilderWizardDialog.Instance.QueryDef = New GalvaVik.Designer.Cdf.ComponentDefinitionTypes.QueryDefinition
                            End If
                            Dim parentTableDef As GalvaVik.Designer.SchemaManagement.XmlTableDefinition = PageBuilderBaseWizardStep.GetLinkedOrUnlinkedTableDef(fkDef.ParentTable, PageBuilderWizardDialog.Instance.CurrentDBConnection)
                            ' As in the other walker, only the first foreign-key column of each
                            ' key is used.
                            Dim col As GalvaVik.Designer.SchemaManagement.ForeignKeyColumn = fkDef.Columns(0)
                            Dim parentColumn As GalvaVik.Designer.SchemaManagement.ColumnDefinition = parentTableDef.GetColumnByAnyName(col.ParentName)
                            If PageBuilderWizardDialog.Instance.MultipleTablesUsed() Then
                                childTableNameOrAlias = columnDef.TableDef.TableName
                                If columnDef.AliasName IsNot Nothing AndAlso columnDef.AliasName.Trim() <> "" Then
                                    childTableNameOrAlias = columnDef.AliasName
                                End If
                            Else
                                childTableNameOrAlias = GalvaVik.Designer.NamingPolicy.GetTableAliasName(fkDef.ChildTable.TableName)
                            End If
                            If Not IsNothing(parentColumn) AndAlso Not FKClauseExists(childTableNameOrAlias, columnDef.DisplayName, parentTableNameOrAlias, parentColumn.DisplayName) Then
                                AddFKClauseToQueryDef(childTableNameOrAlias, fkDef.ChildTable.TableName, columnDef.DisplayName, parentTableNameOrAlias, parentColumn.DisplayName)
                            End If
                        End If
                    End If
                Next
            End If
        Next
    End Sub

    ''' <summary>
    ''' Registers every DBTables key as an alias of that entry's table name. Nothing happens until
    ''' QueryDef exists.
    ''' </summary>
    Private Sub AddTableAliasList()
        If Not PageBuilderWizardDialog.Instance.QueryDef Is Nothing Then
            For Each key As String In PageBuilderWizardDialog.Instance.DBTables.Keys
                Dim dbtable As GalvaVik.Designer.DatabaseTable = CType(PageBuilderWizardDialog.Instance.DBTables.Item(key), GalvaVik.Designer.DatabaseTable)
                PageBuilderWizardDialog.Instance.QueryDef.AddTableAlias(key, dbtable.TableName)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Returns True when QueryDef already holds a hashtable where clause that equates the two
    ''' columns through a field-selector operand, in either orientation. All string comparisons are
    ''' case-insensitive. QueryDef must be non-null; both callers create it first.
    ''' </summary>
    Private Function FKClauseExists(ByVal childColumnTableAlias As String, ByVal childColumnName As String, ByVal parentColumnTableAlias As String, ByVal parentColumnName As String) As Boolean
        FKClauseExists = False

        Dim whereClauseTable As IDictionary = PageBuilderWizardDialog.Instance.QueryDef.whereClauses
        Dim fkData As Hashtable
        For Each de As DictionaryEntry In whereClauseTable
            If de.Value IsNot Nothing Then
                If TypeOf (de.Value) Is Hashtable Then
                    fkData = CType(de.Value, Hashtable)
                    ' Only "=" clauses whose operand type matches FIELD_SELECTOR_OPERAND can
                    ' represent a join; all other entries are passed over.
                    If StringUtils.InvariantLCase(fkData("Operator")) = StringUtils.InvariantLCase("=") Then
                        If StringUtils.InvariantLCase(fkData("Operand.Type")) = StringUtils.InvariantLCase(FIELD_SELECTOR_OPERAND) Then
                            Dim childTableAndColumn As String = ""
                            Dim parentTableAndColumn As String = ""
                            Dim passblyValue As String = ""
                            Dim qname As String = PageBuilderWizardDialog.Instance.QueryName

                            ' First orientation: the parent column is the Field and the child
                            ' column is the operand. Example with parent alias Customers, column
                            ' ID, child alias Orders, column CustomerID and query Q: Field
                            ' "[Customers].[ID]", Operand.Value "[Q].[Orders].[CustomerID]".
                            parentTableAndColumn = "[" & parentColumnTableAlias & "].[" & parentColumnName & "]"
                            passblyValue = "[" & qname & "].[" & childColumnTableAlias & "].[" & childColumnName & "]"
                            ' In both orientations the clause's TableAlias must equal the current
                            ' query name.
                            If StringUtils.InvariantLCase(fkData("TableAlias")) = StringUtils.InvariantLCase(qname) Then
                                If StringUtils.InvariantLCase(fkData("Field")) = StringUtils.InvariantLCase(parentTableAndColumn) Then
                                    If StringUtils.InvariantLCase(fkData("Operand.Value")) = StringUtils.InvariantLCase(passblyValue) Then
                                        Return True
                                    End If
                                End If
                            End If

                            qname = PageBuilderWizardDialog.Instance.QueryName
                            ' Second orientation swaps the sides; in the same example, Field
                            ' "[Orders].[CustomerID]" and operand "[Q].[Customers].[ID]".
                            childTableAndColumn = "[" & childColumnTableAlias & "].[" & childColumnName & "]"
                            passblyValue = "[" & qname & "].[" & parentColumnTableAlias & "].[" & parentColumnName & "]"
                            If StringUtils.InvariantLCase(fkData("TableAlias")) = StringUtils.InvariantLCase(qname) Then
                                If StringUtils.InvariantLCase(fkData("Field")) = StringUtils.InvariantLCase(childTableAndColumn) Then
                                    If StringUtils.InvariantLCase(fkData("Operand.Value")) = StringUtils.InvariantLCase(passblyValue) Then
                                        Return True
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        Next
        ' Reached only when no entry matched, so the result is False; an empty whereClauses also
        ' returns False.
        Return FKClauseExists
    End Function

#End Region

    Private Sub rbtnSelectRecords_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        SetSelectRecordEnabled()
    End Sub

    ''' <summary>
    ''' Enables the select-records labels and panel with a white background, then enables the where
    ''' clauses panel with them.
    ''' </summary>
    Private Sub SetSelectRecordEnabled()
        pnlSelectRecords.BackColor = Color.White
        lblSelectRecordsText.Enabled = True
        lblSelectRecordsFromText.Enabled = True
        lblRecordOrRecords.Enabled = True
        lblSelectRecordsTableName.Enabled = True
        pnlSelectRecords.Enabled = True

        EnableWhereClausesPanel()
    End Sub

    ''' <summary>
    ''' Returns True only when ColumnDefs holds at least one "Latitude" column and at least one
    ''' "Longitude" column; an empty list gives False.
    ''' </summary>
    Private Function IsProximityEnabled() As Boolean
        'Proximity searching needs both a latitude and a longitude column.
        Dim latitude As Boolean = False
        Dim longitude As Boolean = False

        For Each columnDef As GalvaVik.Designer.AliasColumnDefinition In PageBuilderWizardDialog.Instance.ColumnDefs
            Select Case columnDef.Type
                Case "Latitude"
                    latitude = True
                Case "Longitude"
                    longitude = True
            End Select
        Next

        If latitude AndAlso longitude Then
            Return True
        End If

        Return False
    End Function

#Region " Add FK Button Methods "

    ''' <summary>
    ''' Adds a button row using the parent-child wording and records a matching
    ''' RecordPanelForeignKey in _KeyNames. The alias is kept only when several tables are used;
    ''' otherwise Nothing is stored. height receives the row height from GetDescriptiveFKtext. A
    ''' Nothing key adds nothing and leaves height unchanged.
    ''' </summary>
    Private Sub AddParentFKButton(ByVal tableAliasName As String, ByVal fkdef As GalvaVik.Designer.SchemaManagement.ForeignKey, ByVal parentPnl As String, ByRef height As Integer)

        If fkdef IsNot Nothing Then
            AddButtonRow(PageBuilderQueryPanel.GetDescriptiveFKtext(fkdef, True, parentPnl, height), PageBuilderQueryPanel.AddButtonTypes.AddFK)

            If PageBuilderWizardDialog.Instance.MultipleTablesUsed() Then
                _KeyNames.Add(New RecordPanelForeignKey(tableAliasName, fkdef, True, parentPnl))
            Else
                _KeyNames.Add(New RecordPanelForeignKey(Nothing, fkdef, True, parentPnl))
            End If
        End If
    End Sub

    ''' <summary>
    ''' Mirror of AddParentFKButton, using the reverse wording and passing False as the relationship
    ''' flag.
    ''' </summary>
    Private Sub AddChildFKButton(ByVal tableAliasName As String, ByVal fkdef As GalvaVik.Designer.SchemaManagement.ForeignKey, ByVal parentPnl As String, ByRef height As Integer)

        If fkdef IsNot Nothing Then
            AddButtonRow(PageBuilderQueryPanel.GetDescriptiveFKtext(fkdef, False, parentPnl, height), PageBuilderQueryPanel.AddButtonTypes.AddFK)

            If PageBuilderWizardDialog.Instance.MultipleTablesUsed() Then
                _KeyNames.Add(New RecordPanelForeignKey(tableAliasName, fkdef, False, parentPnl))
            Else
                _KeyNames.Add(New RecordPanelForeignKey(Nothing, fkdef, False, parentPnl))
            End If
        End If
    End Sub

    'Turn a foreign key into a description including both tables and their columns
    Friend Shared Function GetDescriptiveFKtext(ByVal fk As GalvaVik.Designer.SchemaManagement.ForeignKey, ByVal isParentChildRelationship As Boolean, ByVal pnlCtrl As String, ByRef height As Integer) As String
        Dim displayText As String
        Dim columnNames As ArrayList = fk.Columns

        Dim parentColumnName As String
        Dim childColumnName As String
        Dim childColumnDef As GalvaVik.Designer.SchemaManagement.ColumnDefinition
        Dim fkCol As GalvaVik.Designer.SchemaManagement.ForeignKeyColumn

        ' height is reset to 0 here, so the caller's value is overwritten. It then grows by 14 per
        ' key column plus 14 for the closing note; a two-column key gives 42.
        displayText = ""
        height = 0
        For Each fkCol In fk.Columns
            ' The child column is looked up by internal name and shown by its unique name; the
            ' parent side uses the key's stored parent name unchanged.
            childColumnDef = fk.ChildTable.GetColumns(fkCol.InternalName)
            childColumnName = childColumnDef.UniqueName
            parentColumnName = fkCol.ParentName

            ' Parent-child text puts the child table first, "Child.col = Parent.col"; the other
            ' wording puts the parent first. Each line ends with vbCrLf.
            If isParentChildRelationship Then
                ' Get descriptive FK text for the pulldown menus
                displayText &= GalvaVik.Designer.TableNamingManager.GetSchemaAndTableDisplayText(fk.ChildTable.TableName, True) & "." & childColumnName & " = " & GalvaVik.Designer.TableNamingManager.GetSchemaAndTableDisplayText(fk.ParentTable, True) & "." & parentColumnName & vbCrLf
            Else
                ' Get descriptive FK text for the pulldown menus
                displayText &= GalvaVik.Designer.TableNamingManager.GetSchemaAndTableDisplayText(fk.ParentTable, True) & "." & parentColumnName & " = " & GalvaVik.Designer.TableNamingManager.GetSchemaAndTableDisplayText(fk.ChildTableName, True) & "." & childColumnName & vbCrLf
            End If
            height = height + 14
        Next

        height = height + 14
        ' pnlCtrl names the panel in the note; "Orders" gives " (shows records related to the
        ' Orders panel)".
        displayText &= " (shows records related to the " & pnlCtrl & " panel)"

        Return displayText
    End Function

    Private Function GetFKs(ByVal tableName As String) As ArrayList
        ' The table definition must resolve, because its result is dereferenced directly to read
        ' the explicit foreign keys.
        Return PageBuilderBaseWizardStep.GetLinkedOrUnlinkedTableDef(tableName, PageBuilderWizardDialog.Instance.CurrentDBConnection).GetForeignKeys(False, GalvaVik.Designer.SchemaManagement.ForeignKey.ForeignKeyType.Explicit)
    End Function

#End Region

    Friend Shared Function EncodeTableName(ByVal tableName As String) As String
        ' DecodeTableName extracts the table name back out of a string of this form.
        Return GalvaVik.Designer.NamingPolicy.GetTableAccessTypeName(tableName)
    End Function

    Friend Shared Function DecodeTableName(ByVal encodedTableName As String) As String
        Dim startPos As Integer
        Dim endPos As Integer

        ' Returns the text between the first "." and the first "Access,". For "Ns.CustomersAccess,
        ' Asm", startPos is 2 and endPos is 12, so Substring(3, 9) gives "Customers". With no
        ' "Access," the length is negative and Substring throws ArgumentOutOfRangeException.
        startPos = encodedTableName.IndexOf(".")
        endPos = encodedTableName.IndexOf("Access,")

        Return encodedTableName.Substring(startPos + 1, endPos - startPos - 1)
    End Function

    Friend Sub txtURLTextBox_Leave(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Only _urlParam is updated on leaving the box; the wizard's DataSource is not changed
        ' until btnURLRow_Click.
        _urlParam = CType(sender, TextBox).Text
    End Sub

    Friend Sub btnURLRow_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Does nothing before _urlParamTextbox exists. Empty text shows a prompt and changes
        ' nothing. Otherwise the text becomes the URL data source argument, and both tables are
        ' rebuilt to show it.
        If Not _urlParamTextbox Is Nothing Then
            If _urlParamTextbox.Text = "" Then
                MessageBox.Show(Me, "Please specify a URL parameter.", "Missing URL Parameter", MessageBoxButtons.OK)
            Else
                _urlParam = _urlParamTextbox.Text
                PageBuilderWizardDialog.Instance.DataSource = "URL"
                PageBuilderWizardDialog.Instance.DataSourceArg = _urlParam
                PopulateCriteriaTable()
                PopulateAddWhereClauseTable()
            End If
        End If
    End Sub

#End Region

End Class
End Namespace
