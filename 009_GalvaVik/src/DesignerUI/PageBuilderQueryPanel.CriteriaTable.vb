' Builds and maintains the criteria (filter) rows of the query panel and wires the per-row edit
' and delete buttons, with all state read from and written to the shared
' PageBuilderWizardDialog.Instance. PrepareProximityEditor gathers the table names a proximity
' editor may offer on its left side. It draws them from the query wizard's from and to tables,
' joins and column definitions, the dialog's database tables, and table references parsed out of
' existing where clauses. The button handlers recover a clause id from the button's trailing
' digits and then open an editor or remove the clause. They wrap their work in StartEdit and
' EndEdit and finish by rebuilding the display through PopulateCriteriaTable and
' PopulateAddWhereClauseTable. PopulateCriteriaTable redraws rows in a fixed order: the parent
' foreign-key row, then one row per query-definition clause, then a URL primary-key row.
Option Explicit On
Option Compare Binary
Option Infer On

Imports GalvaVik.Designer
Imports GalvaVik.Designer.SchemaManagement
Imports GalvaVik.Designer.Cdf
Imports BaseClasses.Data
Imports BaseClasses

Namespace DesignerUI
Partial Friend Class PageBuilderQueryPanel
    Inherits System.Windows.Forms.UserControl

#Region "Constants"
#End Region

#Region "Variables"

#End Region

#Region "Proximity"

    ''' <summary>
    ''' Fills fce with left-table choices, a default table, data-source fields and the alias flag
    ''' before the dialog is shown. Callers set edit mode and clause id afterwards.
    ''' </summary>
    Private Sub PrepareProximityEditor(ByVal fce As ProximityEditor)
        ' Stays False outside the query wizard, so the multiple-table tests further down depend
        ' only on MultipleTablesUsed and the virtual check there.
        Dim bIsDataSrc As Boolean = False
        fce.CurrentDialogType = ProximityEditor.DialogType.PanelWizard
        fce.StartPosition = FormStartPosition.CenterParent

        ' Starts from an empty list on each call. Every later add, except the first add into the
        ' still-empty list, checks IndexOf first, so names stay unique.
        fce.AllowableLeftTables = New ArrayList
        Dim currentTableDef As SchemaManagement.XmlTableDefinition
        If PageBuilderWizardDialog.Instance.CurrentWizardType = PageBuilderWizardDialog.WizardType.QueryWizard Then
            Dim qw As QueryWizard = CType(PageBuilderWizardDialog.Instance.CurrentWizard, QueryWizard)
            currentTableDef = CType(PageBuilderWizardDialog.Instance.SchemaManager.GetCurrentlyLinkedTableDefinition(qw.FromTable()), SchemaManagement.XmlTableDefinition)
            bIsDataSrc = qw.IsDataSource
            fce.DefaultTablename = qw.FromTable

            ' An unknown or virtual from-table gives no usable default. Clearing it here lets the
            ' database-table loop below pick the first qualifying table as the default instead.
            If IsNothing(currentTableDef) OrElse currentTableDef.Type = Definition.TABLETYPES.VIRTUAL Then
                fce.DefaultTablename = ""
            End If
            ' Data-source branch: the editor gets the dialog's column definitions as (type, name)
            ' pairs, and the left tables come from the from-table, the first to-table and the
            ' joined tables.
            If qw.IsDataSource Then
                fce.DataSource = qw.CurrentControlCBF.Name
                fce.DataSourceFields = New ArrayList()
                For Each CD As AliasColumnDefinition In PageBuilderWizardDialog.Instance.ColumnDefs
                    Dim CDAlias As String = CD.AliasName
                    ' A column with no alias falls back to its unique name, so every pair has a
                    ' non-empty display name whenever UniqueName is set.
                    If CDAlias = "" Then
                        CDAlias = CD.UniqueName
                    End If
                    fce.DataSourceFields.Add(New OptionValuePair(CD.Type, CDAlias))
                Next
                fce.AllowableLeftTables.Add(qw.FromTable)
                ' Only the first entry of ToTable is considered; any further to-tables are not
                ' offered here.
                If Not IsNothing(qw.ToTable) AndAlso qw.ToTable.Count > 0 AndAlso fce.AllowableLeftTables.IndexOf(qw.ToTable()(0)) < 0 Then
                    fce.AllowableLeftTables.Add(qw.ToTable()(0))
                End If
                ' Walks every join list and join of the current control. Tables that cannot be
                ' resolved, or that resolve to a virtual table, are left out of the choices.
                If Not IsNothing(qw.CurrentControlCBF.Joins) AndAlso qw.CurrentControlCBF.Joins.Length > 0 Then
                    For Each jList As Cdf.Generated.JoinsListType In qw.CurrentControlCBF.Joins
                        If Not IsNothing(jList.Join) Then
                            For Each jDef As Cdf.Generated.JoinType In jList.Join
                                Dim szSingleTableName As String
                                szSingleTableName = jDef.TableToJoin
                                Dim jDefTableDef As SchemaManagement.XmlTableDefinition = PageBuilderBaseWizardStep.GetLinkedOrUnlinkedTableDef(szSingleTableName, PageBuilderWizardDialog.Instance.CurrentDBConnection)
                                If Not IsNothing(jDefTableDef) AndAlso jDefTableDef.Type <> Definition.TABLETYPES.VIRTUAL Then
                                    Dim fullyQualifiedTableName As String
                                    If Not IsNothing(jDefTableDef) Then
                                        fullyQualifiedTableName = jDefTableDef.Connection.DatabaseName & "." & jDef.TableToJoin
                                        If fce.AllowableLeftTables.IndexOf(jDef.TableToJoin) < 0 Then
                                            fce.AllowableLeftTables.Add(jDef.TableToJoin)
                                        End If
                                    End If
                                End If
                            Next
                        End If
                    Next
                End If
            Else
                ' Non-data-source branch: the from-table is offered only when it survived the
                ' virtual/unknown check above, i.e. the default name is still set.
                If fce.DefaultTablename <> "" Then
                    fce.AllowableLeftTables.Add(qw.FromTable)
                End If
                ' With several tables in play, or a virtual main table, each column's table is
                ' offered, preferring the table alias. For example, a column from Orders aliased o
                ' adds "o" rather than "Orders".
                If (Not bIsDataSrc AndAlso PageBuilderWizardDialog.Instance.MultipleTablesUsed()) OrElse PageBuilderWizardDialog.Instance.TableDefinition.Type = Definition.TABLETYPES.VIRTUAL Then
                    For Each colDef As AliasColumnDefinition In PageBuilderWizardDialog.Instance.ColumnDefs
                        Dim tblName As String = colDef.TableDef.TableName
                        If colDef.TableAliasName <> "" Then
                            tblName = colDef.TableAliasName
                        End If
                        If fce.AllowableLeftTables.IndexOf(tblName) < 0 Then
                            fce.AllowableLeftTables.Add(tblName)
                        End If
                    Next
                End If
            End If
        End If

        Dim tableOptionsNeverUsed As New ArrayList
        If Not IsNothing(PageBuilderWizardDialog.Instance.TableDefinition) Then
            ' Offers the dialog's database tables only in the multiple-table case. The inner test
            ' additionally drops every key when the main table is virtual, so this only adds
            ' entries for a non-virtual main table.
            If (Not bIsDataSrc AndAlso PageBuilderWizardDialog.Instance.MultipleTablesUsed()) OrElse PageBuilderWizardDialog.Instance.TableDefinition.Type = Definition.TABLETYPES.VIRTUAL Then
                Dim szTableName As String
                For Each szTableName In PageBuilderWizardDialog.Instance.DBTables.Keys
                    If PageBuilderWizardDialog.Instance.TableDefinition.Type <> Definition.TABLETYPES.VIRTUAL AndAlso fce.AllowableLeftTables.IndexOf(szTableName) < 0 Then
                        Dim tblDef As SchemaManagement.XmlTableDefinition = PageBuilderBaseWizardStep.GetLinkedOrUnlinkedTableDef(szTableName, PageBuilderWizardDialog.Instance.CurrentDBConnection)
                        ' A key with no resolvable definition is still offered; only keys known to
                        ' be virtual are skipped.
                        If IsNothing(tblDef) OrElse tblDef.Type <> Definition.TABLETYPES.VIRTUAL Then
                            tableOptionsNeverUsed.Add(szTableName)
                            If fce.AllowableLeftTables.IndexOf(szTableName) < 0 Then
                                fce.AllowableLeftTables.Add(szTableName)
                            End If
                            ' The first qualifying key becomes the default when none was set
                            ' earlier.
                            If fce.DefaultTablename = "" Then
                                fce.DefaultTablename = szTableName
                            End If
                        End If
                    End If
                Next
            End If
        End If
        tableOptionsNeverUsed.Clear()

        If Not IsNothing(PageBuilderWizardDialog.Instance.QueryDef) Then
            Dim ControlType As String = ""
            If PageBuilderWizardDialog.Instance.CurrentWizardType = PageBuilderWizardDialog.WizardType.QueryWizard Then
                Dim qw As QueryWizard = CType(PageBuilderWizardDialog.Instance.CurrentWizard, QueryWizard)
                ControlType = qw.CurrentControlCBF.Type
            End If

            ' Where-clause table references are only harvested when the current query-wizard
            ' control is not of type "Aspx". Outside the query wizard ControlType stays empty, so
            ' harvesting runs.
            If ControlType <> "Aspx" Then
                Dim nextInt As Integer
                Dim DuplicateTableChecker As SortedList = New SortedList

                nextInt = 1
                For Each de As DictionaryEntry In PageBuilderWizardDialog.Instance.QueryDef.whereClauses
                    Dim col As System.Collections.IDictionary = CType(de.Value, System.Collections.IDictionary)
                    Dim fieldName, tableOrAliasName As String
                    fieldName = ""
                    tableOrAliasName = ""
                    Dim lastIndex As Integer = 0
                    ' The table is taken from between the first character and the last "].". For
                    ' example, "[Orders].[Id]" gives lastIndex 7 and Substring(1, 6) = "Orders". A
                    ' field without "]." leaves the name empty and the lookup is skipped.
                    fieldName = CStr(col.Item("Field"))
                    If Not IsNothing(fieldName) Then
                        lastIndex = fieldName.LastIndexOf("].")
                        If lastIndex >= 1 Then
                            tableOrAliasName = fieldName.Substring(1, lastIndex - 1)
                        End If
                        If Not IsNothing(tableOrAliasName) AndAlso Not tableOrAliasName = "" Then
                            ' Lookup falls back twice if the name is not found: first with the
                            ' last character dropped, then with underscores turned into spaces.
                            ' The name kept is whichever form was last tried, and it is added only
                            ' if a definition was found.
                            Dim tblDef As SchemaManagement.XmlTableDefinition = ApplicationFunctions.GetTableDefinition(tableOrAliasName, PageBuilderWizardDialog.Instance.CurrentDBConnection, False)
                            If IsNothing(tblDef) Then
                                tableOrAliasName = tableOrAliasName.Substring(0, tableOrAliasName.Length - 1)
                                tblDef = ApplicationFunctions.GetTableDefinition(tableOrAliasName, PageBuilderWizardDialog.Instance.CurrentDBConnection, False)
                                If IsNothing(tblDef) Then
                                    tableOrAliasName = tableOrAliasName.Replace("_", " ")
                                    tblDef = ApplicationFunctions.GetTableDefinition(tableOrAliasName, PageBuilderWizardDialog.Instance.CurrentDBConnection, False)
                                End If
                            End If
                            If Not IsNothing(tblDef) Then
                                If fce.AllowableLeftTables.IndexOf(tableOrAliasName) < 0 Then
                                    If tableOptionsNeverUsed.IndexOf(tableOrAliasName) < 0 Then
                                        fce.AllowableLeftTables.Add(tableOrAliasName)
                                    End If
                                End If
                            End If
                        End If
                    End If

                    ' The operand may carry a schema-qualified reference. "[dbo].[Orders].[Id]"
                    ' first yields "dbo].[Orders"; LastIndexOf("].[") then gives 3, and
                    ' Substring(6) leaves "Orders".
                    fieldName = CStr(col.Item("Operand.Value"))
                    If Not IsNothing(fieldName) Then
                        lastIndex = fieldName.LastIndexOf("].")
                        If lastIndex >= 1 Then
                            tableOrAliasName = fieldName.Substring(1, lastIndex - 1)
                            lastIndex = tableOrAliasName.LastIndexOf("].[")
                            If lastIndex >= 1 Then
                                tableOrAliasName = tableOrAliasName.Substring(lastIndex + 3)
                            End If
                            ' Same three-step lookup as for the field. The operand's table name is
                            ' added only when a definition is found and the name is not already
                            ' listed.
                            If Not IsNothing(tableOrAliasName) AndAlso Not tableOrAliasName = "" Then
                                Dim tblDef As SchemaManagement.XmlTableDefinition = ApplicationFunctions.GetTableDefinition(tableOrAliasName, PageBuilderWizardDialog.Instance.CurrentDBConnection, False)
                                If IsNothing(tblDef) Then
                                    tableOrAliasName = tableOrAliasName.Substring(0, tableOrAliasName.Length - 1)
                                    tblDef = ApplicationFunctions.GetTableDefinition(tableOrAliasName, PageBuilderWizardDialog.Instance.CurrentDBConnection, False)
                                    If IsNothing(tblDef) Then
                                        tableOrAliasName = tableOrAliasName.Replace("_", " ")
                                        tblDef = ApplicationFunctions.GetTableDefinition(tableOrAliasName, PageBuilderWizardDialog.Instance.CurrentDBConnection, False)
                                    End If
                                End If
                                If Not IsNothing(tblDef) Then
                                    If fce.AllowableLeftTables.IndexOf(tableOrAliasName) < 0 Then
                                        If tableOptionsNeverUsed.IndexOf(tableOrAliasName) < 0 Then
                                            fce.AllowableLeftTables.Add(tableOrAliasName)
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                Next
            End If
            ' Sorting happens whenever a query definition exists, including the "Aspx" case, so
            ' the editor always sees the list in sorted order then.
            fce.AllowableLeftTables.Sort()
        End If

        ' A named query asks the editor to add aliases, matching what the button handler sets
        ' again after this call.
        If PageBuilderWizardDialog.Instance.QueryName <> "" Then
            fce.ShouldAddAlias = True
        End If
    End Sub
#End Region

#Region "Button handlers"
    ''' <summary>
    ''' Opens the proximity editor for clauses that carry an "Origin" entry and the filter clause
    ''' editor for all others. The panel is then rebuilt. Parse errors, a missing clause and editor
    ''' failures end in an "Edit Failed" message.
    ''' </summary>
    Friend Sub btnEditCriteriaFromQdefRow(ByVal sender As Object, ByVal e As EventArgs)
        Try
            ' A button name with no trailing digits yields an empty string, which makes
            ' Integer.Parse throw into the Catch below.
            Dim clauseID As String = Me.GetClauseIDFromButton(CType(sender, Button))
            Dim nClauseID As Integer = Integer.Parse(clauseID)
            Dim clause As IDictionary = PageBuilderWizardDialog.Instance.QueryDef.GetWhereClause(nClauseID)
            If Not IsNothing(clause.Item("Operand.Type")) Then
                Dim strOperandType As String = clause.Item("Operand.Type").ToString
                ' Custom-function clauses are refused before StartEdit. The Finally block still
                ' runs EndEdit on this early return.
                If strOperandType = CUSTOM_FUNCTION_OPERAND Then
                    MessageBox.Show("Custom functions cannot be edited.", "Edit Not Allowed", MessageBoxButtons.OK)
                    Return
                End If
            End If
            StartEdit()

            Dim servernew, databasenew As RichListItem
            ' Server and database items come from the current table's connection. Without a
            ' current table they stay Nothing and the user is asked to pick a server and database.
            Dim cur As RichListItem = GetCurrentTable()
            If Not IsNothing(cur) AndAlso Not IsNothing(cur.Info) Then
                Dim server As String = CType(cur.Info, BaseClasses.Configuration.DatabaseConnection).DatabaseServerDisplayName
                Dim database As String = CType(cur.Info, BaseClasses.Configuration.DatabaseConnection).DatabaseName
                servernew = New RichListItem(server, server, cur.Info)
                databasenew = New RichListItem(database, database, cur.Info)
            End If

            ' Placeholder texts are compared upper-cased, so a placeholder still showing in any
            ' letter case counts as no selection.
            If Not IsNothing(servernew) AndAlso Not Utils.StringUtils.InvariantUCase(servernew.Text).Equals(Utils.StringUtils.InvariantUCase("<Please select a server>")) AndAlso _
                    Not Utils.StringUtils.InvariantUCase(databasenew.Text).Equals(Utils.StringUtils.InvariantUCase("<Please select a database>")) Then
                If Not IsNothing(clause.Item("Origin")) Then
                    ' Load proximity data into the proximity editor form
                    Dim fce As New ProximityEditor(servernew, databasenew, False)

                    PrepareProximityEditor(fce)
                    fce.CurrentDialogType = ProximityEditor.DialogType.PanelWizard

                    fce.Mode = "Edit"
                    fce.ClauseID = CInt(clauseID)
                    fce.StartPosition = FormStartPosition.CenterParent
                    ' The proximity editor also receives the dialog's main table definition, which
                    ' the filter clause branch does not set.
                    fce._currentTableDef = PageBuilderWizardDialog.Instance.TableDefinition

                    If PageBuilderWizardDialog.Instance.QueryName <> "" Then
                        fce.ShouldAddAlias = True
                    End If

                    fce.ShowDialog()
                Else
                    ' Load filter clause data into the filter clause editor form
                    Dim fce As New FilterClauseEditor(servernew, databasenew, False)

                    PrepareFilterClauseEditor(fce)
                    fce.CurrentDialogType = FilterClauseEditor.DialogType.PanelWizard

                    fce.Mode = "Edit"
                    fce.ClauseID = CInt(clauseID)
                    fce.StartPosition = FormStartPosition.CenterParent
                    If PageBuilderWizardDialog.Instance.QueryName <> "" Then
                        fce.ShouldAddAlias = True
                    End If

                    fce.ShowDialog()
                End If

                ' Both tables are rebuilt after the dialog closes, whatever the user did in it, so
                ' they always reflect the current query definition.
                PopulateCriteriaTable()
                PopulateAddWhereClauseTable()
            Else
                MessageBox.Show("Please select a server and database.", "Missing server or database", MessageBoxButtons.OK)
            End If

        Catch ex As Exception
            MessageBox.Show(ex.Message, "Edit Failed", MessageBoxButtons.OK)
        Finally
            EndEdit()
        End Try
    End Sub

    ''' <summary>
    ''' Removes the parent-link or URL criterion rather than a query-definition clause. It resets
    ''' the data source to the default for the panel type and clears the parent link, so
    ''' PopulateCriteriaTable no longer adds the foreign-key row.
    ''' </summary>
    Friend Sub btnDeleteCriteriaRow(ByVal sender As Object, ByVal e As EventArgs)
        PageBuilderWizardDialog.Instance.DataSource = ""
        PageBuilderWizardDialog.Instance.DataSourceArg = ""
        ' "Add One Record" falls back to AddRecord, and the three multi-record or gallery panels
        ' fall back to TableOrQuery. Any other panel type is left with an empty data source.
        Select Case PageBuilderWizardDialog.Instance.CurrentWizard.CurrentPanelType
            Case "Add One Record"
                PageBuilderWizardDialog.Instance.DataSource = "AddRecord"
            Case "Edit Multiple Records", "Show Multiple Records", "Show Gallery"
                PageBuilderWizardDialog.Instance.DataSource = "TableOrQuery"
        End Select
        PageBuilderWizardDialog.Instance.Parent = Nothing
        PageBuilderWizardDialog.Instance.ParentForeignKey = Nothing
        PopulateCriteriaTable()
        PopulateAddWhereClauseTable()
    End Sub

    ''' <summary>
    ''' Removes one query-definition clause by the id in the button name and rebuilds the tables.
    ''' Any exception is swallowed, and EndEdit runs regardless.
    ''' </summary>
    Friend Sub btnDeleteCriteriaFromQdefRow(ByVal sender As Object, ByVal e As EventArgs)
        Try
            StartEdit()
            Dim clauseID As String = Me.GetClauseIDFromButton(CType(sender, Button))
            Dim clauseText As String = Me.GetClauseTextFromLabel(CInt(clauseID))
            Me.DeleteCriteriaClause(CInt(clauseID))
            If Not PageBuilderWizardDialog.Instance.QueryDef Is Nothing Then
                ' Only when the last clause is gone is the data source reset to the panel default,
                ' and only in the configuration or query wizard. Other wizards keep an empty data
                ' source.
                If PageBuilderWizardDialog.Instance.QueryDef.whereClauses.Count = 0 Then
                    PageBuilderWizardDialog.Instance.DataSource = ""
                    PageBuilderWizardDialog.Instance.DataSourceArg = ""
                    If PageBuilderWizardDialog.Instance.CurrentWizardType = PageBuilderWizardDialog.WizardType.ConfigurationWizard OrElse _
                       PageBuilderWizardDialog.Instance.CurrentWizardType = PageBuilderWizardDialog.WizardType.QueryWizard Then
                        Select Case PageBuilderWizardDialog.Instance.CurrentWizard.CurrentPanelType
                            Case "Add One Record"
                                PageBuilderWizardDialog.Instance.DataSource = "AddRecord"
                            Case "Edit Multiple Records", "Show Multiple Records", "Show Gallery"
                                PageBuilderWizardDialog.Instance.DataSource = "TableOrQuery"
                        End Select
                    End If
                End If
            End If
            PopulateCriteriaTable()
            PopulateAddWhereClauseTable()

        Catch ex As Exception
        Finally
            EndEdit()
        End Try
    End Sub

    ''' <summary>
    ''' The lazy prefix with an anchored digit group captures only the trailing digit run. For
    ''' example, "btnEdit12" gives "12", and a name ending in a letter gives "".
    ''' </summary>
    Private Function GetClauseIDFromButton(ByVal btn As Button) As String
        'get the clauseID from the button name. 
        '"Data0" returns "0"
        Dim r As New Text.RegularExpressions.Regex("^.*?(\d+)$")
        Dim s As String = btn.Name
        Dim m As Text.RegularExpressions.Match
        Dim g As Text.RegularExpressions.Group

        m = r.Match(s)
        g = m.Groups(1)
        Return g.ToString
    End Function
    ''' <summary>
    ''' Finds the generated label for a clause by its name suffix among the select-records panel's
    ''' controls. Returns "" when no such label exists.
    ''' </summary>
    Private Function GetClauseTextFromLabel(ByVal clauseID As Integer) As String
        Dim ctrl As Windows.Forms.Control
        For Each ctrl In pnlSelectRecords.Controls
            If ctrl.Name = ("GENNED_lblText" & clauseID) Then
                Return CType(ctrl, Label).Text
            End If
        Next
        Return ""
    End Function

    ''' <summary>
    ''' Removal is delegated to the query definition. An id it does not know is handled, or not, by
    ''' RemoveWhereClause.
    ''' </summary>
    Private Sub DeleteCriteriaClause(ByVal clauseID As Integer)
        Dim qdef As ComponentDefinitionTypes.QueryDefinition
        qdef = PageBuilderWizardDialog.Instance.QueryDef
        qdef.RemoveWhereClause(clauseID)
    End Sub
#End Region

#Region "Where clause tables"

    ''' <summary>
    ''' Table name to DatabaseConnection map, rebuilt from the query definition each time the
    ''' criteria table is populated.
    ''' </summary>
    Friend Property WhereClauseTables() As Hashtable
        Get
            Return _whereClauseTables
        End Get
        Set(ByVal value As Hashtable)
            _whereClauseTables = value
        End Set
    End Property

    ''' <summary>
    ''' For every clause that has a "TableAlias" entry, records each table it names against the
    ''' connection stored in that clause. Clauses are fetched through GetWhereClause for indexes 1
    ''' through Count.
    ''' </summary>
    Private Function PopulateWhereClauseTables(ByVal queryDef As ComponentDefinitionTypes.QueryDefinition) As Boolean
        Call WhereClauseTables.Clear()
        Dim i As Integer, clause As IDictionary, conn As BaseClasses.Configuration.DatabaseConnection
        For i = 1 To queryDef.whereClauses.Count
            clause = queryDef.GetWhereClause(i)
            If clause.Contains("TableAlias") Then
                Dim colTables As ArrayList = FilterClauseEditor.GetTableNamesFromCurrentWhereClauseForPanelWizard(clause, queryDef)
                conn = FilterClauseEditor.GetConnectionObjFromCurrentWhereClause(clause)
                ' The connection object is read before it is removed from the clause, so the map
                ' keeps it while the clause no longer carries it.
                Call FilterClauseEditor.RemoveConnectionObjFromCurrentWhereClause(clause)
                For j As Integer = 0 To colTables.Count - 1
                    Dim tableName As String = CStr(colTables(j))
                    ' When two clauses name the same table, the first clause's connection is kept.
                    If Not Me.WhereClauseTables.Contains(tableName) Then Me.WhereClauseTables.Add(tableName, conn)
                Next
            End If
        Next
    End Function
#End Region

#Region "Population"
    ''' <summary>
    ''' Copies the cluster's interval, shown periods and first start date into the cluster controls.
    ''' </summary>
    Private Function PopulateClusterPanel(ByVal cluster As Cdf.Generated.ClusterType) As Boolean
        Me.cbInterval.SelectedText = cluster.Interval
        Me.tbPeriodsShows.Text = cluster.PeriodsShown
        Me.tbStartDate.Text = cluster.FirstStartDate
    End Function

    ''' <summary>
    ''' Clears and redraws the select-records area. The proximity button is re-enabled first and
    ''' then disabled again if any clause carries an "Origin" entry.
    ''' </summary>
    Private Sub PopulateCriteriaTable()
        Me.enableProximityButton = True
        Me.SuspendLayout()
        ResetSelectRecordsPanel()
        Height = ORIGINAL_QUERY_PANEL_HEIGHT
        Dim ClauseID As Integer
        Dim cluster As Cdf.Generated.ClusterType, qdef As ComponentDefinitionTypes.QueryDefinition

        'add where clause by parent if linked
        Dim rpfk As RecordPanelForeignKey = PageBuilderWizardDialog.Instance.ParentForeignKey
        ' The parent foreign-key row is added only when a parent control name is set, and it is
        ' always the first row.
        If Not rpfk Is Nothing AndAlso rpfk.ParentControlName <> "" Then
            Dim fkText As String = Me.GetRPFKTranslation(rpfk)
            Me.AddCriteriaTableRow(fkText, False, False)
            _FKClauseAdded = True
        End If

        qdef = PageBuilderWizardDialog.Instance.QueryDef
        If Not IsNothing(qdef) Then
            ' The table map is refreshed before the clause rows are drawn.
            Me.PopulateWhereClauseTables(qdef)
        End If

        cluster = PageBuilderWizardDialog.Instance.Cluster
        If Not IsNothing(cluster) Then
            Me.PopulateClusterPanel(cluster)
        End If

        If Not qdef Is Nothing Then
            ClauseID = 0
            For Each de As DictionaryEntry In qdef.whereClauses
                ' Every clause except the last asks for the "and" joining text. For example, with
                ' three clauses the flags are True, True, False.
                Me.AddCriteriaTableRow(de, (ClauseID < qdef.whereClauses.Count - 1))
                ClauseID += 1

                _QueryDefClauseAdded = True
                If Not (IsNothing(de.Value("Origin"))) Then
                    Me.enableProximityButton = False
                End If

            Next

        End If

        ' For URL data sources, a row filtering the primary key by the query-string argument is
        ' appended when a key column can be found.
        If PageBuilderWizardDialog.Instance.DataSource = "URL" Then
            'need to enumerate all columns that are edit box
            Try
                Dim fld As String = Nothing
                ' With multiple tables, the first VPK column is used when present. Otherwise, and
                ' in the single-table case, each table with a primary key overwrites fld, so the
                ' last such table's first key column wins.
                If PageBuilderWizardDialog.Instance.MultipleTablesUsed() Then
                    If (Not IsNothing(PageBuilderWizardDialog.Instance.VPKColumns)) AndAlso (PageBuilderWizardDialog.Instance.VPKColumns.Count > 0) Then
                        fld = CType(PageBuilderWizardDialog.Instance.VPKColumns(0), ColumnDefinition).UniqueName
                    ElseIf PageBuilderWizardDialog.Instance.DataSource IsNot Nothing AndAlso PageBuilderWizardDialog.Instance.DataSource.Equals("URL") Then
                        For Each structureDBTable As DatabaseTable In PageBuilderWizardDialog.Instance.DBTables.Values
                            Dim tblDef As SchemaManagement.XmlTableDefinition = PageBuilderBaseWizardStep.GetLinkedOrUnlinkedTableDef(structureDBTable.TableName, PageBuilderWizardDialog.Instance.CurrentDBConnection)
                            If tblDef IsNot Nothing AndAlso tblDef.HasPrimayKey Then
                                Dim pkCols As ArrayList = tblDef.GetPrimaryColumns
                                If pkCols IsNot Nothing AndAlso pkCols.Count > 0 Then
                                    fld = CStr(pkCols(0))
                                End If
                            End If
                        Next
                    End If
                Else
                    For Each structureDBTable As DatabaseTable In PageBuilderWizardDialog.Instance.DBTables.Values
                        Dim tblDef As SchemaManagement.XmlTableDefinition = PageBuilderBaseWizardStep.GetLinkedOrUnlinkedTableDef(structureDBTable.TableName, PageBuilderWizardDialog.Instance.CurrentDBConnection)
                        If tblDef IsNot Nothing AndAlso tblDef.HasPrimayKey Then
                            Dim pkCols As ArrayList = tblDef.GetPrimaryColumns
                            If pkCols IsNot Nothing AndAlso pkCols.Count > 0 Then
                                fld = CStr(pkCols(0))
                            End If
                        End If
                    Next
                End If
                Dim bIsDataSrc As Boolean = False
                If PageBuilderWizardDialog.Instance.CurrentWizardType = PageBuilderWizardDialog.WizardType.QueryWizard Then
                    Dim qw As QueryWizard = CType(PageBuilderWizardDialog.Instance.CurrentWizard, QueryWizard)
                    bIsDataSrc = qw.IsDataSource
                End If
                If Not IsNothing(fld) Then
                    ' The row text names the query-string argument; for example, DataSourceArg
                    ' "id" gives Primary_Key = Request.QueryString("id").
                    Dim fldValue As String = "Primary_Key = " & "Request.QueryString(" & ControlChars.Quote & PageBuilderWizardDialog.Instance.DataSourceArg & ControlChars.Quote & ")"
                    Me.AddCriteriaTableRow(fldValue, False, False)
                    _UrlParameterClauseAdded = True
                End If
            Catch ex As Exception
                ' Any failure while finding the key column is swallowed, so the panel still
                ' finishes layout without the URL row.
                Dim temp As String = ex.Message
            End Try
        End If
        Me.ResumeLayout()
    End Sub

    ''' <summary>
    ''' Shows the Where label and adds a row for one query-definition clause, rendering its text
    ''' through TextifyClause with the current query name. The third argument is True here, whereas
    ''' the foreign-key and URL rows pass False.
    ''' </summary>
    Private Sub AddCriteriaTableRow(ByVal clause As DictionaryEntry, ByVal IncludeAndText As Boolean)
        Me.lblWhere.Visible = True
        Me.AddCriteriaTableRow(TextifyClause(clause, PageBuilderWizardDialog.Instance.QueryName), IncludeAndText, True)
    End Sub
#End Region


End Class
End Namespace
