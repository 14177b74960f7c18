' Drives the wizard step where the user picks the tables, views and custom queries that a query or
' panel will read from. InitializeUI loads the selection control from the wizard's stored state,
' and OnShowStep sets the Next and Finish buttons. OnSelectedTablesChanging checks each add or
' remove the control proposes, cancelling it or updating the wizard dialog's DBTables, connection,
' query name and column definitions to match. OnValidateStep commits the choice when the user
' leaves the step: it checks primary keys, names the query, builds or fetches the table definition
' and repoints the current control's attributes. State is shared through CurrentWizardDialog,
' PageBuilderWizardDialog.Instance and the selected-tables tree, whose root nodes are servers and
' whose child nodes carry a DatabaseTable in their Tag.
Option Explicit On

Imports GalvaVik.Designer.SchemaManagement
Imports GalvaVik.Designer

Namespace DesignerUI

    Partial Friend Class TablesStep

        Private _ignoreTreeServerChange As Boolean = False
        Private _ignoreAvailableTableChange As Boolean = False
        Private _initializing As Boolean = False

        Private _selectedTablesNode, _selectedViewsNode, _selectedQueriesNode As System.Windows.Forms.TreeNode

        ''' <summary>
        ''' Exposes the right-hand tree of chosen items. Its root nodes group by server, and each
        ''' child node's Tag holds the DatabaseTable that GetSelectedTables, GetTableCount and
        ''' GetAliasList read back.
        ''' </summary>
        Friend ReadOnly Property SelectedTableTree() As System.Windows.Forms.TreeView
            Get
                Return Me.DatabaseTableSelection1.tvSelectedTables
            End Get
        End Property

        ''' <summary>
        ''' Passes through whichever connection the embedded selection control currently reports;
        ''' this class adds no logic of its own.
        ''' </summary>
        Private ReadOnly Property SelectedDatabaseConnection() As BaseClasses.Configuration.DatabaseConnection
            Get
                Return Me.DatabaseTableSelection1.SelectedDatabaseConnection
            End Get
        End Property

        ''' <summary>
        ''' Wraps the description label. In data-source mode InitializeUI overwrites this text with
        ''' a join sentence, so a value set here before that call is replaced.
        ''' </summary>
        Friend Property StepDescriptionText() As String
            Get
                Return Me.lblStepDescription.Text
            End Get
            Set(ByVal Value As String)
                Me.lblStepDescription.Text = Value
            End Set
        End Property

        ''' <summary>
        ''' Builds a fresh connection for a server and database pair in two passes. The first pass
        ''' matches both server and database, ignoring case, against a newly built
        ''' DatabaseConnectionList. The second pass matches the server alone against the wizard
        ''' dialog's list. For example, asking for ("SQL1","Sales") when only a saved "sql1/Hr"
        ''' entry exists falls through to the second pass, which returns server sql1 with database
        ''' "Sales" and no connection name. Returns Nothing when neither pass matches.
        ''' </summary>
        Friend Default ReadOnly Property GetConnection(ByVal serverName As String, ByVal databaseName As String) _
            As BaseClasses.Configuration.DatabaseConnection
            Get
                Dim conList As New GalvaVik.Designer.DatabaseConnectionList
                Dim connection As BaseClasses.Configuration.DatabaseConnection
                If conList.GetArrayList.Count > 0 Then
                    For Each conn As BaseClasses.Configuration.DatabaseConnection In conList.GetArrayList
                        If BaseClasses.Utils.StringUtils.InvariantUCase(conn.DatabaseServer).Equals(BaseClasses.Utils.StringUtils.InvariantUCase(serverName)) AndAlso _
                                BaseClasses.Utils.StringUtils.InvariantUCase(conn.DatabaseName).Equals(BaseClasses.Utils.StringUtils.InvariantUCase(databaseName)) Then
                            ' A new connection object is built and filled in field by field, so
                            ' the DatabaseName assigned below never alters the stored list entry
                            ' it was copied from.
                            connection = New BaseClasses.Configuration.DatabaseConnection(GalvaVik.Designer.SharedUtils.GetApplicationDirectory())
                            connection.ConnectionName = conn.ConnectionName
                            connection.DatabaseServer = conn.DatabaseServer
                            connection.IntegratedSecurity = conn.IntegratedSecurity
                            connection.UserName = conn.UserName
                            connection.Password = conn.Password
                            connection.Provider = conn.Provider
                            ' Takes the caller's database name rather than the stored one. The two
                            ' are equal apart from case, so the caller's casing is the one kept.
                            connection.DatabaseName = databaseName
                            Return connection
                        End If
                    Next

                End If

                ' This fallback accepts any connection on the same server and retargets it to the
                ' requested database. ConnectionName is deliberately not copied here, because the
                ' stored name belongs to a different database.
                Dim conAL As ArrayList = CurrentWizardDialog.DBConnectionList.GetArrayList()
                For Each conn As BaseClasses.Configuration.DatabaseConnection In conAL
                    If BaseClasses.Utils.StringUtils.InvariantUCase(conn.DatabaseServer).Equals(BaseClasses.Utils.StringUtils.InvariantUCase(serverName)) Then
                        connection = New BaseClasses.Configuration.DatabaseConnection(GalvaVik.Designer.SharedUtils.GetApplicationDirectory())
                        connection.DatabaseServer = conn.DatabaseServer
                        connection.IntegratedSecurity = conn.IntegratedSecurity
                        connection.UserName = conn.UserName
                        connection.Password = conn.Password
                        connection.Provider = conn.Provider
                        connection.DatabaseName = databaseName
                        Return connection
                    End If
                Next

                Return Nothing

            End Get
        End Property

        ''' <summary>
        ''' InitializeComponent must run before InitializeUI, because InitializeUI reads and
        ''' configures the child controls of DatabaseTableSelection1 that the designer code creates.
        ''' </summary>
        Friend Sub New()
            MyBase.New()

            ' This call is required by the Windows Form Designer.
            InitializeComponent()
            InitializeUI()
            ' Add any initialization after the InitializeComponent() call

        End Sub

        ''' <summary>
        ''' Runs each time the step is displayed. It sets the Next and Finish buttons from the
        ''' stored tables and columns, reloads and empties the tree for a query wizard with nothing
        ''' selected, shows any queued error once, and refreshes the query wizard's dependent
        ''' options.
        ''' </summary>
        Public Overrides Sub OnShowStep(ByVal e As TSWizards.ShowStepEventArgs)
            Try
                MyBase.OnShowStep(e)
                ' The wait cursor set here is put back in the Finally block, so the cursor resets
                ' even when an exception is caught.
                CType(CurrentWizard, Control).Cursor = Cursors.WaitCursor
                SuspendLayout()

                ' Finish is offered only on a revisit or in edit mode, and only when both tables
                ' and column definitions exist. Next is always enabled. For example, in edit mode
                ' with 2 tables and 0 columns, Finish is off and Next is on. On a first visit
                ' Finish is always off.
                If IsEditMode OrElse IsVisibleOnce Then
                    If CurrentWizardDialog.DBTables.Count > 0 Then
                        If CurrentWizardDialog.ColumnDefs.Count > 0 Then
                            CurrentWizard.FinishEnabled = True
                        Else
                            CurrentWizard.FinishEnabled = False
                        End If
                        CurrentWizard.NextEnabled = True
                    Else
                        CurrentWizard.FinishEnabled = False
                        CurrentWizard.NextEnabled = True
                    End If
                Else
                    CurrentWizard.FinishEnabled = False
                    CurrentWizard.NextEnabled = True
                End If

                ' When the tree holds no tables under a query wizard, the tree is rebuilt from
                ' wizard state. Then the first table under each server node is selected and
                ' removed by clicking btnRemove, so the removal goes through the same button
                ' handling a user click would.
                If GetSelectedTableCount() = 0 Then
                    If PageBuilderWizardDialog.Instance.CurrentWizardType = PageBuilderWizardDialog.WizardType.QueryWizard Then
                        Dim wizard As QueryWizard = DirectCast(CurrentWizardDialog.CurrentWizard, QueryWizard)
                        Dim cbf As GalvaVik.Designer.Cdf.ComponentAttributeGroup = DirectCast(CurrentWizardDialog.CurrentWizard, QueryWizard).CurrentControlCBF
                        Dim tableName As String = cbf.TableName

                        Dim qtable As String = ""
                        If Not IsNothing(wizard.ToTable) AndAlso wizard.ToTable.Length > 0 Then
                            qtable = wizard.ToTable(0)
                        End If

                        InitializeUI()

                        Dim nodes As TreeNodeCollection = CType(DatabaseTableSelection1.tvSelectedTables, System.Windows.Forms.TreeView).Nodes
                        For Each selectedNode As TreeNode In nodes
                            If selectedNode.Nodes.Count > 0 Then
                                CType(DatabaseTableSelection1.tvSelectedTables, System.Windows.Forms.TreeView).SelectedNode = selectedNode.Nodes(0)
                                DatabaseTableSelection1.btnRemove.PerformClick()
                            End If
                        Next

                    End If
                End If
                ' Marks the step as seen, so the next OnShowStep takes the revisit branch of the
                ' button logic above.
                IsVisibleOnce = True
                ResumeLayout(True)
                ' Shows a message that other code queued in MessageBoxErrorMsg and
                ' MessageBoxErrorCaption, then clears both so it appears only once.
                If MessageBoxErrorMsg <> "" Then
                    MessageBox.Show(Wizard, MessageBoxErrorMsg, MessageBoxErrorCaption, MessageBoxButtons.OK)
                    MessageBoxErrorCaption = ""
                    MessageBoxErrorMsg = ""
                End If
                ' Table changes affect which join, TOP/WHERE and ORDER BY options the query wizard
                ' can offer, so those options are recomputed each time the step is shown.
                If CurrentWizardDialog.CurrentWizardType = PageBuilderWizardDialog.WizardType.QueryWizard Then
                    Dim wizard As QueryWizard = DirectCast(CurrentWizardDialog.CurrentWizard, QueryWizard)
                    wizard.UpdateJoinEnabling()
                    wizard.UpdateTOPAndWHEREEnabling()
                    wizard.UpdateOrderByEnabling()
                End If

            Catch ex As Exception
                ' Errors are shown to the user and not rethrown, so the wizard stays on this step.
                GalvaVik.Designer.WizardUtils.ShowError(Me, CurrentWizardDialog.Text, ex.Message)
            Finally
                CType(CurrentWizard, Control).Cursor = Cursors.Default
            End Try
        End Sub

        ''' <summary>
        ''' Vetoes or applies each proposed change to the selected tables. Setting args.Cancel
        ''' rejects the change. Otherwise an add registers the tables in the wizard dialog (loading
        ''' a custom query's aliases and columns when the table is virtual), and a remove
        ''' unregisters them and clears the query and foreign-key state that depended on them. Every
        ''' rejection that happens after the connection was retargeted restores the database and
        ''' connection name captured at the start.
        ''' </summary>
        Private Sub OnSelectedTablesChanging(ByVal sender As Object, ByVal args As TablesSelectionEventsArgs) _
            Handles DatabaseTableSelection1.TablesSelectionChanging

            ' These values are captured before the add loop changes the current connection, so
            ' that each rejection below can restore them.
            Dim databaseName As String = PageBuilderWizardDialog.Instance.CurrentDBConnection.DatabaseName
            Dim connName As String = PageBuilderWizardDialog.Instance.CurrentDBConnection.ConnectionName
            Dim panelType As String = CurrentWizardDialog.CurrentWizard.CurrentPanelType

            _ApplyDefaultColumn = True
            ' First veto. In a query wizard that already has a table, adding another would need a
            ' custom query. This is refused when the current control is not a panel
            ' (CurrentControlIsPanel is False).
            If Not CurrentWizardDialog.IsDataSource AndAlso GetSelectedTableCount() > 0 _
                    AndAlso args.Action = TablesSelectionEventsArgs.ChangeAction.Add _
                    AndAlso CurrentWizardDialog.CurrentWizardType = PageBuilderWizardDialog.WizardType.QueryWizard Then
                Dim cbf As GalvaVik.Designer.Cdf.ComponentAttributeGroup = DirectCast(CurrentWizardDialog.CurrentWizard, QueryWizard).CurrentControlCBF
                Dim oldMethod As Boolean = DirectCast(CurrentWizardDialog.CurrentWizard, QueryWizard).CurrentControlIsPanel
                If oldMethod = False Then
                    MessageBox.Show(Wizard, "Adding a table would require creating a Custom Query, but Custom Queries are not allowed on " & cbf.Name & ". If you wish to change the table, delete the current one and select another.", "Custom Queries Not Allowed", MessageBoxButtons.OK)
                    args.Cancel = True
                    Return
                End If
            End If

            ' Second veto. A query wizard add is always cancelled once the tree already holds a
            ' table, so a query wizard can only add into an empty tree. The loop only picks the
            ' message: the control-type wording is used when a proposed table is not in
            ' AdditionalDBTables and the control is missing or is not Aspx, FieldValue or a type
            ' ending in "Filter". For example, a "DateFilter" control keeps the general wording.
            If args.Action = TablesSelectionEventsArgs.ChangeAction.Add AndAlso GetTableCount.Length >= 1 AndAlso CurrentWizardDialog.CurrentWizardType = PageBuilderWizardDialog.WizardType.QueryWizard Then
                Dim text As String = "You cannot add additional tables. If you wish to change the table, delete the current one and select another."
                For Each table As GalvaVik.Designer.DatabaseTable In args.Tables
                    If Not CurrentWizardDialog.AdditionalDBTables.ContainsKey(table.TableAlias) Then
                        If IsNothing(CurrentWizard.CurrentControlCBF) OrElse _
                                (CurrentWizard.CurrentControlCBF.Type <> "Aspx" AndAlso CurrentWizard.CurrentControlCBF.Type <> "FieldValue" AndAlso Not CurrentWizard.CurrentControlCBF.Type.EndsWith("Filter")) Then
                            text = "You cannot add additional tables to this type of control."
                            Exit For
                        End If
                    End If
                Next
                MessageBox.Show(Wizard, text, "Additional Tables Not Allowed", MessageBoxButtons.OK)
                args.Cancel = True
                Return
            End If

            ' Respects a cancel already set on the arguments before any state is changed.
            If args.Cancel Then Return

            ' Add path. Each proposed table is handled in turn. A rejection exits the whole
            ' handler, so tables handled in earlier passes of this loop stay added.
            If args.Action = TablesSelectionEventsArgs.ChangeAction.Add Then
                CurrentWizardDialog.TablesRemovedOrAdded = True
                For Each table As GalvaVik.Designer.DatabaseTable In args.Tables

                    'if another dbconnection was selected in the benchmark step (linked) when splite screen wizard is invoked
                    'reset its value with the current page's connection

                    If PageBuilderWizardDialog.Instance.CurrentDBConnection.DatabaseName = "" OrElse PageBuilderWizardDialog.Instance.CurrentDBConnection.DatabaseName <> table.DatabaseName Then
                        PageBuilderWizardDialog.Instance.CurrentDBConnection.DatabaseName = table.DatabaseName
                        PageBuilderWizardDialog.Instance.CurrentDBConnection.ConnectionName = "<New Connection>"
                    End If

                    'Custom Queries Not Allowed for certain types of panel functions
                    If Not IsNothing(CurrentWizard.CurrentControlCBF) AndAlso CurrentWizard.CurrentControlCBF.Type = "Aspx" AndAlso table.Type = GalvaVik.Designer.Definition.TABLETYPES.VIRTUAL Then
                        args.Cancel = True
                        GalvaVik.Designer.WizardUtils.ShowError(Me.Parent, "Application Wizard", "Custom queries are not allowed for ASP drop down lists, etc.")
                        PageBuilderWizardDialog.Instance.CurrentDBConnection.DatabaseName = databaseName
                        PageBuilderWizardDialog.Instance.CurrentDBConnection.ConnectionName = connName
                        Exit Sub
                    End If

                    ' A non-empty DBTables means this table is joining an existing selection, and
                    ' it is registered as an additional table. An empty DBTables means it is the
                    ' first table and goes to the Else branch below.
                    If PageBuilderWizardDialog.Instance.DBTables.Count > 0 Then
                        ' A custom query cannot be joined with other tables. The message tells the
                        ' user to de-select it when several tables were proposed together, or to
                        ' pick another table when only one was.
                        Dim otherTableDef As XmlTableDefinition = PageBuilderBaseWizardStep.GetLinkedOrUnlinkedTableDef(table.TableName, _
                                                                                                           PageBuilderWizardDialog.Instance.CurrentDBConnection)
                        If Not otherTableDef Is Nothing AndAlso otherTableDef.Type = GalvaVik.Designer.Definition.TABLETYPES.VIRTUAL Then
                            Dim message As String = """" & table.TableName & """ is a custom query and cannot be added to a panel with other tables."
                            If args.Tables.Count > 1 Then
                                message += " Please de-select """ + table.TableName + """ and try again."
                            Else
                                message += " Please select a different table."
                            End If
                            MessageBox.Show(Wizard, message, "Cannot Add a Custom Query to a Panel With Other Tables", MessageBoxButtons.OK)
                            args.Cancel = True
                            PageBuilderWizardDialog.Instance.CurrentDBConnection.DatabaseName = databaseName
                            PageBuilderWizardDialog.Instance.CurrentDBConnection.ConnectionName = connName

                            Exit Sub
                        Else

                            Dim currDBName As String
                            ' Rejects a table whose database differs, ignoring case, from any
                            ' already-selected table. currDBName receives the name of the
                            ' conflicting database for the message.
                            If Not Me.SelectedTablesAreAllFromDB(table.DatabaseName, currDBName) Then
                                Dim message As String = "Tables from database """ & table.DatabaseName & """ " & _
                                    "cannot be selected now because other tables from another " & vbCrLf & _
                                    "database (""" & currDBName & """) have been selected previously.  Please " & _
                                    "select a different table."
                                MessageBox.Show(Wizard, message, "Cannot Mix Databases In A Panel", _
                                    MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                                args.Cancel = True
                                PageBuilderWizardDialog.Instance.CurrentDBConnection.DatabaseName = databaseName
                                PageBuilderWizardDialog.Instance.CurrentDBConnection.ConnectionName = connName

                                Exit Sub
                            ElseIf Me.SelectedTablesContainACustomQuery() Then
                                Dim message As String = "If a custom query is selected for a panel, it must be the only table selected."
                                If args.Tables.Count > 1 Then
                                    message += " Plese de-select """ + table.TableName + """ and try again."
                                Else
                                    message += " Please select a different table."
                                End If
                                MessageBox.Show(Wizard, message, "Cannot Add a Table to a Panel With a Custom Query", MessageBoxButtons.OK)
                                args.Cancel = True
                                PageBuilderWizardDialog.Instance.CurrentDBConnection.DatabaseName = databaseName
                                PageBuilderWizardDialog.Instance.CurrentDBConnection.ConnectionName = connName

                                Exit Sub
                            Else
                                If CurrentWizardDialog.CurrentWizardType <> PageBuilderWizardDialog.WizardType.CustomQueryWizard Then
                                    ' Because AndAlso binds tighter than OrElse, this reads as
                                    ' (one existing table AndAlso "Edit One Record") OrElse "Show
                                    ' One Record". So "Show One Record" always takes the query
                                    ' name, while "Edit One Record" takes it only when this is the
                                    ' second table.
                                    If (PageBuilderWizardDialog.Instance.DBTables.Count = 1 AndAlso panelType = "Edit One Record") OrElse panelType = "Show One Record" Then
                                        PageBuilderWizardDialog.Instance.DataSourceArg = PageBuilderWizardDialog.Instance.QueryName
                                    End If
                                End If

                                Dim foundMatch As Boolean = False

                                ' A stored parent-child foreign key stays only if some
                                ' already-selected table has an explicit foreign key whose name
                                ' equals the key's FinalForeignKeyName. The new table is not in
                                ' DBTables yet, so its own keys are not checked. If no match is
                                ' found, the key is cleared.
                                If Not IsNothing(PageBuilderWizardDialog.Instance.ParentForeignKey) AndAlso _
                                         PageBuilderWizardDialog.Instance.ParentForeignKey.IsParentChildRelationship Then
                                    ' The user has made a selection from an expanded popup list that has been expanded (e.g. by following a foreign key)
                                    ' and then changed their mind and selected a table not from that expanded portion.  In order to get the selected 
                                    ' table connected in the query, it is necessary to reevaluate whether or not the previously selected foreign key 
                                    ' is a connecting link to the newly added table.  If not, we need to lose our foreign key reference.

                                    ' Check all of the tables, make sure we find a matching key relationship.

                                    ' There is, unfortunately, not an a priori way to determine ahead of time along which key path we will find a
                                    ' connection, so we need to loop through the set of second-level keys

                                    For Each objVar As Object In PageBuilderWizardDialog.Instance.DBTables
                                        Dim dict As DictionaryEntry = CType(objVar, DictionaryEntry)
                                        Dim table_ As GalvaVik.Designer.DatabaseTable = CType(dict.Value, GalvaVik.Designer.DatabaseTable)
                                        ' Get the table definition
                                        Dim tableDef_ As XmlTableDefinition = PageBuilderWizardDialog.Instance.SchemaManager.GetCurrentlyLinkedTableDefinition(table_.TableName)
                                        Dim foreignLinks_ As ArrayList = tableDef_.GetForeignKeys(False, ForeignKey.ForeignKeyType.Explicit)
                                        For Each link As ForeignKey In foreignLinks_

                                            If link.Name = PageBuilderWizardDialog.Instance.ParentForeignKey.FinalForeignKeyName Then
                                                foundMatch = True
                                            End If
                                        Next link
                                    Next

                                    If Not foundMatch Then
                                        PageBuilderWizardDialog.Instance.ParentForeignKey = Nothing
                                    End If
                                End If

                                CurrentWizardDialog.TablesRemovedOrAdded = True
                                ' Additional tables are registered under their table name here,
                                ' while the components of a custom query below are registered
                                ' under their alias.
                                CurrentWizardDialog.AddAdditionalTableName(table.TableName, table)
                            End If
                        End If
                    Else
                        ' First table. A virtual table is a saved custom query. Its query
                        ' definition is loaded, each component table it references becomes an
                        ' additional table, its columns are inserted, and the wizard is switched
                        ' into custom-query mode under the query's alias.
                        If table.Type = GalvaVik.Designer.Definition.TABLETYPES.VIRTUAL Then
                            If CurrentWizardDialog.CurrentWizardType <> PageBuilderWizardDialog.WizardType.CustomQueryWizard Then
                                Me.lblEditQry.Text = "Editing " & table.TableName & "..."
                            End If
                            Dim tableDef As XmlTableDefinition = PageBuilderBaseWizardStep.GetLinkedOrUnlinkedTableDef(table.TableName, _
                                                                                                PageBuilderWizardDialog.Instance.CurrentDBConnection)

                            Dim qryDef As GalvaVik.Designer.Cdf.ComponentDefinitionTypes.QueryDefinition = GalvaVik.Designer.Tbf.TableDefinitionRoutines.GetQueryDefinitionFromXmlStr(tableDef.GetQueryDefinition)
                            ' Skips the alias that is the custom query's own name, compared
                            ' ignoring case, so the query is not added as a component of itself.
                            For Each aliasName As String In qryDef.GetAllTableAliases.Keys
                                If BaseClasses.Utils.StringUtils.InvariantLCase(aliasName) <> BaseClasses.Utils.StringUtils.InvariantLCase(tableDef.TableName) Then
                                    Dim tablename As String = CStr(qryDef.GetAllTableAliases.Item(aliasName))
                                    ' Each component alias is registered under the alias itself,
                                    ' with a table definition looked up by its real table name on
                                    ' the query's connection. This lets two aliases of one table
                                    ' stay separate.
                                    Dim TblDef As GalvaVik.Designer.SchemaManagement.XmlTableDefinition = GalvaVik.Designer.ApplicationFunctions.GetTableDefinition(tablename, tableDef.ConnectionName, False)
                                    Dim dbTbl As New GalvaVik.Designer.DatabaseTable(tableDef.Connection.DatabaseServer, tableDef.Connection.DatabaseServerDisplayName, tableDef.Connection.DatabaseName, aliasName, tablename, TblDef.Type)
                                    CurrentWizardDialog.AddAdditionalTableName(dbTbl.TableAlias, dbTbl)
                                End If
                            Next

                            ' Only columns whose alias is already a key in DBTables get a column
                            ' definition. Columns under any other alias are skipped.
                            Dim columns As SchemaManagement.ColumnDefinition() = tableDef.GetColumns
                            For Each columnDef As GalvaVik.Designer.SchemaManagement.ColumnDefinition In columns
                                If CurrentWizardDialog.DBTables.ContainsKey(columnDef.TableAliasName) Then
                                    Dim dbTable As GalvaVik.Designer.DatabaseTable = CType(CurrentWizardDialog.DBTables.Item(columnDef.TableAliasName), GalvaVik.Designer.DatabaseTable)

                                    CurrentWizardDialog.InsertColumnDef(dbTable.TableName, _
                                        columnDef.DisplayName, _
                                        columnDef.TableAliasName, _
                                        -1, _
                                        GalvaVik.Designer.Cdf.Generated.SQLOperationType.None, _
                                        "")


                                End If
                            Next

                            CurrentWizardDialog.QueryName = table.TableAlias
                            CurrentWizardDialog.QueryDef = qryDef
                            CurrentWizardDialog.IsCustomQuery = True
                        Else
                            ' An ordinary first table is registered through AddTableName, keyed by
                            ' table name.
                            CurrentWizardDialog.TablesRemovedOrAdded = True
                            CurrentWizardDialog.AddTableName(table.TableName, table)
                        End If

                        ' Record panels take the table's class name as their data source argument,
                        ' unlike the multi-table cases above, which use the query name.
                        If CurrentWizardDialog.CurrentWizardType <> PageBuilderWizardDialog.WizardType.CustomQueryWizard Then
                            If panelType = "Edit One Record" OrElse panelType = "Show One Record" Then
                                PageBuilderWizardDialog.Instance.DataSourceArg = NamingPolicy.GetClassName(table.TableName)
                            End If
                        End If

                    End If
                Next
                ' A custom query wizard cannot finish until at least one column definition exists.
                If CurrentWizardDialog.CurrentWizardType = PageBuilderWizardDialog.WizardType.CustomQueryWizard AndAlso CurrentWizardDialog.ColumnDefs.Count = 0 Then
                    CurrentWizard.FinishEnabled = False
                End If
                ' With a query definition present, foreign-key join clauses are added through the
                ' query step. This is skipped when exactly two tables are selected, in the custom
                ' query wizard, and for DataSource controls. For example, with 3 tables and a
                ' "Record" control the clauses are added, and with 2 tables they are not.
                If Not (PageBuilderWizardDialog.Instance.QueryDef Is Nothing) Then
                    If CurrentWizardDialog.DBTables.Count <> 2 AndAlso CurrentWizardDialog.CurrentWizardType <> PageBuilderWizardDialog.WizardType.CustomQueryWizard Then
                        Dim wizard As QueryWizard = DirectCast(CurrentWizardDialog.CurrentWizard, QueryWizard)

                        If wizard.CurrentControlCBF.Type <> "DataSource" Then
                            Me.CurrentWizard._queryStep.PageBuilderQueryPanel1.AddFKClauses()
                        End If
                    End If
                End If
            ElseIf args.Action = TablesSelectionEventsArgs.ChangeAction.Remove Then
                If CurrentWizardDialog.CurrentWizardType = PageBuilderWizardDialog.WizardType.QueryWizard Then
                    Dim wizard As QueryWizard = DirectCast(CurrentWizardDialog.CurrentWizard, QueryWizard)
                    For Each table As GalvaVik.Designer.DatabaseTable In args.Tables
                        If Not CurrentWizardDialog.AdditionalDBTables.ContainsKey(table.TableAlias) Then
                            If IsNothing(CurrentWizard.CurrentControlCBF) OrElse _
                                    (CurrentWizard.CurrentControlCBF.Type <> "Aspx" AndAlso CurrentWizard.CurrentControlCBF.Type <> "FieldValue" AndAlso Not CurrentWizard.CurrentControlCBF.Type.EndsWith("Filter")) Then
                                MessageBox.Show("Tables and views in an existing table or record control cannot be unselected.", "Unable to Remove")
                                args.Cancel = True
                                Return
                            End If
                        End If
                    Next
                End If

                ' Each table is removed by alias first. If that finds nothing, and the table's
                ' definition has this same alias name, the removal is retried by table name, which
                ' covers tables that were registered by name.
                For Each table As GalvaVik.Designer.DatabaseTable In args.Tables

                    Dim tableDef As XmlTableDefinition = PageBuilderBaseWizardStep.GetLinkedOrUnlinkedTableDef(table.TableName, _
                                                                                    PageBuilderWizardDialog.Instance.CurrentDBConnection)

                    'Removing a table

                    Dim removedTable As Boolean = CurrentWizardDialog.RemoveTableName(table.TableAlias)
                    If removedTable = False Then
                        If Not IsNothing(tableDef) AndAlso tableDef.TableAliasName = table.TableAlias Then
                            removedTable = CurrentWizardDialog.RemoveTableName(table.TableName)
                        End If
                    End If
                Next

                ' With no tables left, the step returns to its initial state: Next on, Finish off,
                ' optional breadcrumbs off, and the query name cleared unless this is the custom
                ' query wizard.
                If CurrentWizardDialog.DBTables.Count < 1 Then
                    lblEditQry.Text = ""
                    CurrentWizard.NextEnabled = True
                    CurrentWizard.FinishEnabled = False
                    EnableOptionalBreadcrumbs(False)
                    PageBuilderWizardDialog.Instance.RemoveChildTables = False
                    If CurrentWizardDialog.CurrentWizardType <> PageBuilderWizardDialog.WizardType.CustomQueryWizard Then
                        PageBuilderWizardDialog.Instance.QueryName = ""
                    End If
                ElseIf CurrentWizardDialog.DBTables.Count = 1 Then
                    PageBuilderWizardDialog.Instance.RemoveChildTables = False

                    Dim foundMatch As Boolean = False

                    If Not IsNothing(PageBuilderWizardDialog.Instance.ParentForeignKey) Then
                        ' Parent-child keys are searched among the remaining tables' own explicit
                        ' foreign keys. Other keys are searched among the foreign keys the schema
                        ' manager reports as referencing each remaining table. Either way, the
                        ' match is by FinalForeignKeyName.
                        If PageBuilderWizardDialog.Instance.ParentForeignKey.IsParentChildRelationship Then

                            ' There is, unfortunately, not an a priori way to determine ahead of time along which key path we will find a
                            ' connection, so we need to loop through the set of second-level keys

                            For Each objVar As Object In PageBuilderWizardDialog.Instance.DBTables
                                Dim dict As DictionaryEntry = CType(objVar, DictionaryEntry)
                                Dim table As GalvaVik.Designer.DatabaseTable = CType(dict.Value, GalvaVik.Designer.DatabaseTable)
                                ' Get the table definition
                                Dim tableDef As XmlTableDefinition = PageBuilderWizardDialog.Instance.SchemaManager.GetCurrentlyLinkedTableDefinition(table.TableName)
                                Dim foreignLinks As ArrayList = tableDef.GetForeignKeys(False, ForeignKey.ForeignKeyType.Explicit)
                                For Each link As ForeignKey In foreignLinks

                                    If link.Name = PageBuilderWizardDialog.Instance.ParentForeignKey.FinalForeignKeyName Then
                                        foundMatch = True
                                    End If
                                Next link
                            Next
                        Else
                            For Each objVar As Object In PageBuilderWizardDialog.Instance.DBTables
                                Dim dict As DictionaryEntry = CType(objVar, DictionaryEntry)
                                Dim table As GalvaVik.Designer.DatabaseTable = CType(dict.Value, GalvaVik.Designer.DatabaseTable)
                                ' Get the table definition
                                Dim tableDef As XmlTableDefinition = PageBuilderWizardDialog.Instance.SchemaManager.GetCurrentlyLinkedTableDefinition(table.TableName)
                                Dim foreignLinks As ForeignKey() = PageBuilderWizardDialog.Instance.SchemaManager.GetTableLinkedForeignKeyReferences(tableDef.Connection.DatabaseServer, _
                                    tableDef.Connection.DatabaseName, table.TableName)

                                For Each link As ForeignKey In foreignLinks
                                    If link.Name = PageBuilderWizardDialog.Instance.ParentForeignKey.FinalForeignKeyName Then
                                        foundMatch = True
                                    End If
                                Next link

                            Next
                        End If

                        If Not foundMatch Then
                            PageBuilderWizardDialog.Instance.ParentForeignKey = Nothing
                        End If

                        PageBuilderWizardDialog.Instance.QueryName = ""
                    End If

                    ' The Finish state set here can be overridden by the final block below, which
                    ' runs whenever at least one table remains.
                    If IsEditMode Then
                        If CurrentWizardDialog.ColumnDefs.Count < 1 Then
                            CurrentWizard.NextEnabled = True
                            CurrentWizard.FinishEnabled = False
                        End If
                    End If
                End If
            End If

            ' Enable next step but the finish button only if all required columns are present.
            If CurrentWizardDialog.DBTables.Count > 0 Then
                CurrentWizard.NextEnabled = True
                CurrentWizard.FinishEnabled = Not (CurrentWizardDialog.CurrentWizardType = PageBuilderWizardDialog.WizardType.CustomQueryWizard AndAlso CurrentWizardDialog.ColumnDefs.Count = 0)
                EnableOptionalBreadcrumbs(True)
            End If

        End Sub

        ''' <summary>
        ''' Checks, ignoring case, that every table in DBTables belongs to dbName. The first
        ''' mismatching database name is returned through currentDBName. With an empty DBTables the
        ''' function returns True and currentDBName is left unset. For example, tables in "Sales"
        ''' compared with "sales" give True, while one table in "Hr" gives False with currentDBName
        ''' set to "Hr".
        ''' </summary>
        Private Function SelectedTablesAreAllFromDB(ByVal dbName As String, ByRef currentDBName As String) As Boolean
            ' the benchmark step does not allow the user to select tables from two different databases, so
            ' we only need to test the tables in the first DB
            For Each table As GalvaVik.Designer.DatabaseTable In CurrentWizardDialog.DBTables.Values
                If BaseClasses.Utils.StringUtils.InvariantLCase(table.DatabaseName) <> BaseClasses.Utils.StringUtils.InvariantLCase(dbName) Then
                    currentDBName = table.DatabaseName
                    Return False
                End If
            Next

            Return True
        End Function

        ''' <summary>
        ''' Reports whether any selected table resolves to a virtual (custom query) definition. The
        ''' lookup uses the alias, falling back to the table name when the alias is empty. A table
        ''' whose definition cannot be found counts as not virtual.
        ''' </summary>
        Private Function SelectedTablesContainACustomQuery() As Boolean
            For Each table As GalvaVik.Designer.DatabaseTable In PageBuilderWizardDialog.Instance.DBTables.Values
                Dim fromTableAlias As String = table.TableAlias

                If fromTableAlias = "" Then
                    fromTableAlias = table.TableName
                End If
                Dim tableDef As XmlTableDefinition = PageBuilderBaseWizardStep.GetLinkedOrUnlinkedTableDef(fromTableAlias, PageBuilderWizardDialog.Instance.CurrentDBConnection)
                If (Not tableDef Is Nothing AndAlso tableDef.Type = Definition.TABLETYPES.VIRTUAL) Then
                    Return True
                End If
            Next

            Return False
        End Function

        ''' <summary>
        ''' This public form always rebuilds the tree through InitializeUI before reading it. The
        ''' caller therefore also gets InitializeUI's side effects, including pruning DBTables in
        ''' the custom query wizard.
        ''' </summary>
        Friend Function GetSelectedTables() As GalvaVik.Designer.DatabaseTable()
            Return Me.GetSelectedTables(True)
        End Function

        ''' <summary>
        ''' Flattens the selected tree into an array, one entry per child node under each server
        ''' node, in tree order. The init flag decides whether InitializeUI runs first.
        ''' </summary>
        Private Function GetSelectedTables(ByVal init As Boolean) As GalvaVik.Designer.DatabaseTable()

            Dim serverNode As TreeNode

            ' 25 is only the initial capacity. The list grows as needed.
            Dim databaseTableList As New ArrayList(25)

            If init Then
                InitializeUI()
            End If

            ' Loop through all the database servers
            For Each serverNode In CType(Me.DatabaseTableSelection1.tvSelectedTables, System.Windows.Forms.TreeView).Nodes

                ' Now loop thru all the databases
                Dim dbNode As TreeNode
                For Each dbNode In serverNode.Nodes

                    Dim dbTable As GalvaVik.Designer.DatabaseTable = CType(dbNode.Tag, GalvaVik.Designer.DatabaseTable)
                    databaseTableList.Add(dbTable)

                Next
            Next

            Return CType(databaseTableList.ToArray(GetType(GalvaVik.Designer.DatabaseTable)), GalvaVik.Designer.DatabaseTable())
        End Function

        ''' <summary>
        ''' Despite its name, this returns the tables themselves, read from the tree without
        ''' reinitializing. Callers use the array's Length as the count.
        ''' </summary>
        Friend Function GetTableCount() As GalvaVik.Designer.DatabaseTable()

            Dim serverNode As TreeNode

            Dim databaseTableList As New ArrayList(25)

            ' Loop through all the database servers
            For Each serverNode In CType(Me.DatabaseTableSelection1.tvSelectedTables, System.Windows.Forms.TreeView).Nodes

                ' Now loop thru all the databases
                Dim dbNode As TreeNode
                For Each dbNode In serverNode.Nodes

                    Dim dbTable As GalvaVik.Designer.DatabaseTable = CType(dbNode.Tag, GalvaVik.Designer.DatabaseTable)
                    databaseTableList.Add(dbTable)

                Next
            Next

            Return CType(databaseTableList.ToArray(GetType(GalvaVik.Designer.DatabaseTable)), GalvaVik.Designer.DatabaseTable())
        End Function

        ''' <summary>
        ''' Reloads the selection control from wizard state in four stages. First, for the custom
        ''' query wizard, it prunes DBTables to the tables its columns use. Next it decides which
        ''' tables start out selected, then gathers the connections on the current server. Finally
        ''' it initializes the control and sets buttons, alias buttons and the data-source
        ''' description. A failure sends the wizard back to DatabaseServerStep.
        ''' </summary>
        Private Sub InitializeUI()
            If CurrentWizardDialog.CurrentWizardType = PageBuilderWizardDialog.WizardType.CustomQueryWizard OrElse CurrentWizardDialog.IsDataSource Then
                Dim ar As New ArrayList
                ' Collects every alias and table name that an existing column definition refers
                ' to, skipping empty names and duplicates.
                For Each column As AliasColumnDefinition In CurrentWizardDialog.ColumnDefs
                    If column.TableAliasName <> "" AndAlso ar.IndexOf(column.TableAliasName) < 0 Then
                        ar.Add(column.TableAliasName)
                    End If
                    If column.TableDef.TableName <> "" AndAlso ar.IndexOf(column.TableDef.TableName) < 0 Then
                        ar.Add(column.TableDef.TableName)
                    End If
                Next
                ' In the custom query wizard, any DBTables entry whose alias or name no column
                ' refers to is removed. Names are collected first and removed afterwards, so
                ' DBTables is not changed while it is being enumerated. For example, if the
                ' columns use only "o"/"Orders", a stored "c"/"Customers" entry is removed under
                ' both names.
                If CurrentWizardDialog.CurrentWizardType = PageBuilderWizardDialog.WizardType.CustomQueryWizard Then
                    Dim ar2 As New ArrayList
                    For Each objVar As Object In CurrentWizardDialog.DBTables
                        Dim dict As DictionaryEntry = CType(objVar, DictionaryEntry)
                        Dim table As GalvaVik.Designer.DatabaseTable = DirectCast(dict.Value, GalvaVik.Designer.DatabaseTable)
                        If table.TableAlias <> "" AndAlso ar.IndexOf(table.TableAlias) < 0 Then
                            ar2.Add(table.TableAlias)
                        End If
                        If table.TableName <> "" AndAlso ar.IndexOf(table.TableName) < 0 Then
                            ar2.Add(table.TableName)
                        End If
                    Next
                    For Each tablename As String In ar2
                        CurrentWizardDialog.RemoveTableName(tablename)
                    Next
                End If
            End If
            DatabaseTableSelection1.InsidePanelWizard = True
            Me.DatabaseTableSelection1.lblSelectedTables.Text = "&Selected Tables/Views"

            Dim selectedTableList As New ArrayList
            ' For a data source, all three trees are locked. The only selection is the table named
            ' by the current control, typed by its original definition.
            If CurrentWizardDialog.IsDataSource Then
                CType(Me.DatabaseTableSelection1.tvAvailableTables, System.Windows.Forms.TreeView).Enabled = False
                Me.DatabaseTableSelection1.treeServers.Enabled = False
                CType(Me.DatabaseTableSelection1.tvSelectedTables, System.Windows.Forms.TreeView).Enabled = False

                Dim cbf As GalvaVik.Designer.Cdf.ComponentAttributeGroup = DirectCast(CurrentWizardDialog.CurrentWizard, QueryWizard).CurrentControlCBF

                Dim tablename As String = cbf.TableName   'name of the table or control containing this CT

                Dim tableDef As GalvaVik.Designer.SchemaManagement.XmlTableDefinition = PageBuilderBaseWizardStep.GetLinkedOrUnlinkedTableDef(tablename, PageBuilderWizardDialog.Instance.CurrentDBConnection)
                Dim originalTableDef As XmlTableDefinition = ApplicationFunctions.GetTableDefinition(tablename, _
                    PageBuilderWizardDialog.Instance.CurrentDBConnection.ConnectionName, False)
                Dim dbTable As New GalvaVik.Designer.DatabaseTable(tableDef.Connection.DatabaseServer, tableDef.Connection.DatabaseServerDisplayName, tableDef.Connection.DatabaseName, tablename, tablename, originalTableDef.Type)
                selectedTableList.Add(dbTable)

            Else


                ' In a query wizard, the tree starts from the wizard's FromTable when one is set.
                ' A table whose definition cannot be found adds nothing, and the DBTables fallback
                ' below is used instead.
                If PageBuilderWizardDialog.Instance.CurrentWizardType = PageBuilderWizardDialog.WizardType.QueryWizard Then

                    Dim wizard As QueryWizard = DirectCast(CurrentWizardDialog.CurrentWizard, QueryWizard)

                    If wizard.FromTable <> "" Then

                        Dim tableDef As XmlTableDefinition = ApplicationFunctions.GetTableDefinition(wizard.FromTable, _
                            PageBuilderWizardDialog.Instance.CurrentDBConnection, False)

                        If Not IsNothing(tableDef) Then
                            Dim dbTable As New GalvaVik.Designer.DatabaseTable(PageBuilderWizardDialog.Instance.CurrentDBConnection.DatabaseServer, PageBuilderWizardDialog.Instance.CurrentDBConnection.DatabaseServerDisplayName, PageBuilderWizardDialog.Instance.CurrentDBConnection.DatabaseName, tableDef.TableAliasName, tableDef.TableName, tableDef.Type)
                            ' A custom query is shown as its component tables, not as itself. One
                            ' GENERIC entry is added per distinct column alias, named by the
                            ' column's table class name. For example, columns o.Id, o.Date and
                            ' c.Name yield two entries, "o" and "c".
                            If tableDef.Type = GalvaVik.Designer.Definition.TABLETYPES.VIRTUAL Then

                                ' This is a very strange looking way to do things.  Note that if tableDef is a custom query then it refers 
                                ' to all of the fields in the current query.  We get the table definition from the schema manager, because 
                                ' we want a proper column list

                                Dim qtableDef As XmlTableDefinition = GalvaVik.Designer.SchemaManagement.Common.SchemaMgr.GetCurrentlyLinkedTableDefinition(tableDef.TableName)
                                If Not IsNothing(qtableDef) Then
                                    Dim connected As New ArrayList

                                    ' Note: we can't predict the aliases in the linked but unsaved query so we brute force list the columns
                                    ' from the current name, then if the alias names appear in the DBTables, we add them and record them to
                                    ' avoid duplication.

                                    For Each columnDef As GalvaVik.Designer.SchemaManagement.ColumnDefinition In qtableDef.GetColumns
                                        Dim table_ As New GalvaVik.Designer.DatabaseTable(PageBuilderWizardDialog.Instance.CurrentDBConnection.DatabaseServer, PageBuilderWizardDialog.Instance.CurrentDBConnection.DatabaseServerDisplayName, PageBuilderWizardDialog.Instance.CurrentDBConnection.DatabaseName, columnDef.TableAliasName, columnDef.TableClassName, GalvaVik.Designer.Definition.TABLETYPES.GENERIC)

                                        If connected.IndexOf(columnDef.TableAliasName) < 0 Then
                                            selectedTableList.Add(table_)
                                            connected.Add(columnDef.TableAliasName)
                                        End If
                                    Next
                                End If
                            Else
                                selectedTableList.Add(dbTable)
                            End If
                        End If

                    End If

                End If

                ' When nothing was chosen above, the current contents of DBTables become the
                ' initial selection.
                If selectedTableList.Count = 0 Then
                    'get the selected tables
                    For Each table As GalvaVik.Designer.DatabaseTable In CurrentWizardDialog.DBTables.Values
                        selectedTableList.Add(table)
                    Next
                End If

            End If

            ' Get the connections on the current database server
            Dim leftList As Object = New ArrayList

            ' Only connections on the same server as the current connection are offered. With no
            ' current connection the list stays empty.
            If Not PageBuilderWizardDialog.Instance.CurrentDBConnection Is Nothing Then
                For Each conn As BaseClasses.Configuration.DatabaseConnection In PageBuilderWizardDialog.Instance.DBConnectionList.GetArrayList()
                    If conn.DatabaseServer = PageBuilderWizardDialog.Instance.CurrentDBConnection.DatabaseServer Then leftList.Add(conn)
                Next
            End If

            Try

                Dim IsCustomeQryWizard As Boolean = False
                If PageBuilderWizardDialog.Instance.CurrentWizardType = PageBuilderWizardDialog.WizardType.CustomQueryWizard Then
                    IsCustomeQryWizard = True
                End If

                Me.DatabaseTableSelection1.Initialize(CType(leftList.ToArray(GetType(BaseClasses.Configuration.DatabaseConnection)), BaseClasses.Configuration.DatabaseConnection()), PageBuilderWizardDialog.Instance.SchemaManager, CType(selectedTableList.ToArray(GetType(GalvaVik.Designer.DatabaseTable)), GalvaVik.Designer.DatabaseTable()), True, IsCustomeQryWizard)

                ' Whenever tables are stored, both Next and Finish are turned on, whatever the
                ' column count.
                If CurrentWizardDialog.DBTables.Count > 0 Then
                    CurrentWizard.NextEnabled = True
                    CurrentWizard.FinishEnabled = True
                    EnableOptionalBreadcrumbs(True)
                End If

                Dim isDataSource As Boolean = CurrentWizardDialog.IsDataSource
                ' The alias buttons appear only in the custom query wizard, and never for a data
                ' source.
                Me.btnNewAlias.Visible = If((isDataSource OrElse CurrentWizardDialog.CurrentWizardType <> PageBuilderWizardDialog.WizardType.CustomQueryWizard), False, True)
                Me.btnDeleteAlias.Visible = If((isDataSource OrElse CurrentWizardDialog.CurrentWizardType <> PageBuilderWizardDialog.WizardType.CustomQueryWizard), False, True)

                ' For a data source, the add and remove buttons are disabled as well, so nothing
                ' can change the selected tree from this step.
                If isDataSource Then
                    'data source in query cases that the selected table name could dbl-clicked into the panel. So ...
                    'this line prevents tables from updating the tvselectedTables on the tables step
                    Me.DatabaseTableSelection1.btnAdd.Enabled = False
                    Me.DatabaseTableSelection1.btnRemove.Enabled = False

                    Dim cbf As GalvaVik.Designer.Cdf.ComponentAttributeGroup = DirectCast(CurrentWizardDialog.CurrentWizard, QueryWizard).CurrentControlCBF

                    Dim tablename As String = cbf.TableName   'name of the table or control containing this CT

                    Dim qtable As String = ""
                    If CurrentWizardDialog.CurrentWizardType = PageBuilderWizardDialog.WizardType.QueryWizard Then
                        Dim wizard2 As QueryWizard = DirectCast(CurrentWizardDialog.CurrentWizard, QueryWizard)
                        If Not IsNothing(wizard2.ToTable) AndAlso wizard2.ToTable.Length > 0 Then
                            qtable = wizard2.ToTable(0)
                        End If
                    End If

                    'update the step description
                    Me.Controls.Remove(pbxBulb)
                    Me.pnlStepDescription.Location = New Point(0, 0)
                    Me.lblStepDescription.Location = New Point(0, 0)
                    lblStepDescription.Font = New Drawing.Font("Microsoft Sans Serif", 15, FontStyle.Regular, GraphicsUnit.Point, CType(0, Byte))
                    lblStepDescription.Size = New Size(437, 25)
                    ' Unique table names are reduced to plain table names for display. qtable is
                    ' empty when the query wizard has no ToTable, and the sentence then ends with
                    ' an empty name.
                    If GalvaVik.Designer.TableNamingManager.IsTableUniqueName(tablename) Then
                        tablename = GalvaVik.Designer.TableNamingManager.GetTableNameFromTableUniqueName(tablename)
                    End If

                    If GalvaVik.Designer.TableNamingManager.IsTableUniqueName(qtable) Then
                        qtable = GalvaVik.Designer.TableNamingManager.GetTableNameFromTableUniqueName(qtable)
                    End If

                    Me.lblStepDescription.Text = "The " & tablename & " table will be joined with the " & qtable & " table"
                End If

            Catch ex As Exception
                ' A failure while loading the list sends the wizard back to the database server
                ' step, after the error is shown.
                GalvaVik.Designer.WizardUtils.ShowError(Me.Wizard, "Error Initializing Table List", ex.Message)
                CurrentWizard.JumpToStepByName("DatabaseServerStep")
            End Try
        End Sub

        ''' <summary>
        ''' Set to True at the start of every proposed selection change, before any veto is checked.
        ''' </summary>
        Dim _ApplyDefaultColumn As Boolean = False

        ''' <summary>
        ''' Creates another instance of the selected table under a new alias, so a table can be
        ''' joined with itself. The alias dialog receives the current aliases from the tree. On OK,
        ''' the copy keeps the original server, database, table name and type, and is added to the
        ''' tree and registered under its alias.
        ''' </summary>
        Private Sub btnNewAlias_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNewAlias.Click

            Dim table As DatabaseTable = Me.DatabaseTableSelection1.GetSelectedTableInSelectedTree()
            If table Is Nothing Then
                MessageBox.Show(Wizard, "Please select a table or view that you would like to create an alias for.  An alias will allow you to join a table with itself by creating multiple instances of the table, each with a unique alias.", "Table Needed", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Return
            End If

            ' Uses the same non-panel guard as adding a table, because an alias would also require
            ' a custom query.
            If Not CurrentWizardDialog.IsDataSource AndAlso GetSelectedTableCount() > 0 _
                    AndAlso CurrentWizardDialog.CurrentWizardType = PageBuilderWizardDialog.WizardType.QueryWizard Then
                Dim cbf As GalvaVik.Designer.Cdf.ComponentAttributeGroup = DirectCast(CurrentWizardDialog.CurrentWizard, QueryWizard).CurrentControlCBF
                Dim oldMethod As Boolean = DirectCast(CurrentWizardDialog.CurrentWizard, QueryWizard).CurrentControlIsPanel
                If oldMethod = False Then
                    MessageBox.Show(Wizard, "Adding an alias would require creating a Custom Query, but Custom Queries are not allowed on " & cbf.Name & ". If you wish to change the table, delete the current one and select another.", "Custom Queries Not Allowed", MessageBoxButtons.OK)
                    Return
                End If
            End If

            Dim dialogInfo As New GalvaVik.DesignerUI.Dialogs.QueryAliasDialogInfo("TemporaryQueryName", GetSimpleTableNameFromCompoundTableName(table.TableName), GetAliasList)

            Dim dialog As New GalvaVik.DesignerUI.Dialogs.QueryTableAliasDialog(dialogInfo)
            dialog.ShowDialog()
            If dialog.DialogResult = DialogResult.OK Then
                Dim newTable As New GalvaVik.Designer.DatabaseTable(table.DatabaseServer, table.DatabaseServerDisplayName, table.DatabaseName, dialogInfo.AliasName, table.TableName, table.Type)
                Dim newNode As System.Windows.Forms.TreeNode = Me.DatabaseTableSelection1.AddToSelectedTree(newTable, True)
                PageBuilderWizardDialog.Instance.AddTableName(newTable.TableAlias, newTable)
                CurrentWizardDialog.TablesRemovedOrAdded = True
            End If
            ' The dialog is disposed whether or not the user confirmed.
            dialog.Dispose()

        End Sub

        ''' <summary>
        ''' Deletes an alias entry, not a real table. An alias that is empty, that equals the
        ''' definition's own alias name, or that resolves to a table definition of its own is
        ''' refused with a pointer to the &lt;&lt; button. Otherwise, after confirmation, the entry
        ''' is removed from DBTables and from the tree.
        ''' </summary>
        Private Sub btnDeleteAlias_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDeleteAlias.Click
            ' Get the alias name for the currently selected table.
            Dim aliasName As String = GetCurrentAliasName()

            ' get the actual table name and check to see if it matches the currently selected "alias".
            Dim tableInSelectedTree As GalvaVik.Designer.DatabaseTable = Me.DatabaseTableSelection1.GetSelectedTableInSelectedTree

            If Not IsNothing(tableInSelectedTree) Then
                Dim tableDef As XmlTableDefinition = PageBuilderBaseWizardStep.GetLinkedOrUnlinkedTableDef(tableInSelectedTree.TableName, _
                                                                                PageBuilderWizardDialog.Instance.CurrentDBConnection)

                If Not IsNothing(tableDef) Then
                    ' if the current table's alias matches what it really is, then there is no alias at all for that table.
                    If tableDef.TableAliasName = aliasName Then
                        aliasName = ""
                    End If
                End If
            End If

            Dim aliasTableDef As XmlTableDefinition = PageBuilderBaseWizardStep.GetLinkedOrUnlinkedTableDef(aliasName, _
                                                                            PageBuilderWizardDialog.Instance.CurrentDBConnection)

            If Not IsNothing(aliasTableDef) Then
                MessageBox.Show(Wizard, "Your selection does not contain a table alias. To remove " & _
                    "a selected table or view, press the << arrow button.", "Please Select A Table Alias.", MessageBoxButtons.OK)

            ElseIf IsNothing(aliasName) OrElse aliasName = "" Then
                MessageBox.Show(Wizard, "Your selection does not contain a table alias. To remove " & _
                    "a selected table or view, press the << arrow button.", "Please Select A Table Alias.", MessageBoxButtons.OK)

            Else
                If MessageBox.Show(Wizard, "Delete the alias " & aliasName & _
                    " from this query?  Doing so will remove any of that alias' selected fields.", _
                    "Delete Alias Confirmation", MessageBoxButtons.OKCancel, MessageBoxIcon.Exclamation) _
                    <> DialogResult.OK Then
                    Return
                End If
                If Not tableInSelectedTree Is Nothing Then
                    CurrentWizardDialog.RemoveTableName(tableInSelectedTree.TableAlias)
                    Me.DatabaseTableSelection1.DeleteSelectedTableInSelectedTree()
                    Dim tables As GalvaVik.Designer.DatabaseTable() = DatabaseTableSelection1.GetSelectedTables()
                    ' Clears the "Editing ..." label once the tree holds no tables.
                    If tables.Length < 1 Then
                        lblEditQry.Text = ""
                    End If
                End If
            End If
        End Sub

        ''' <summary>
        ''' Returns the selected entry's alias only when it differs from the table name, ignoring
        ''' case. Otherwise, or with nothing selected, it returns an empty string.
        ''' </summary>
        Private Function GetCurrentAliasName() As String
            Dim table As GalvaVik.Designer.DatabaseTable = DatabaseTableSelection1.GetSelectedTableInSelectedTree()
            If Not table Is Nothing Then
                If Not TableIsAlias(table) Then
                    Return ""
                End If
                Return table.TableAlias
            End If
            Return ""
        End Function

        ''' <summary>
        ''' Returns True when the exact text, compared case-sensitively, matches the text of any
        ''' top-level node in the selected tree.
        ''' </summary>
        Private Function IsAliasAView(ByVal aliasName As String) As Boolean
            Dim treeNodeCollection As TreeNodeCollection = CType(Me.DatabaseTableSelection1.tvSelectedTables, System.Windows.Forms.TreeView).Nodes
            For Each node As TreeNode In treeNodeCollection
                If node.Text = aliasName Then
                    Return True
                End If

            Next

            Return False
        End Function

        ''' <summary>
        ''' Tests the node currently selected in the available-tables tree against IsAliasAView, and
        ''' returns False when nothing is selected there.
        ''' </summary>
        Private Function IsCurrentAliasAView() As Boolean
            If Not IsNothing(CType(Me.DatabaseTableSelection1.tvAvailableTables, System.Windows.Forms.TreeView).SelectedNode) AndAlso IsAliasAView(CType(Me.DatabaseTableSelection1.tvAvailableTables, System.Windows.Forms.TreeView).SelectedNode.Text) Then
                Return True
            End If
            Return False
        End Function

        ''' <summary>
        ''' Counts table nodes, not servers: the child counts under every server node are summed.
        ''' For example, two server nodes holding 2 and 1 tables give 3.
        ''' </summary>
        Friend Function GetSelectedTableCount() As Integer
            ' Find the number of selected tables - this is the number of servers in the list
            Dim cnt As Integer = 0
            Dim sNode As TreeNode
            For Each sNode In CType(Me.DatabaseTableSelection1.tvSelectedTables, System.Windows.Forms.TreeView).Nodes
                cnt += sNode.Nodes.Count
            Next
            Return cnt
        End Function

        ''' <summary>
        ''' Builds a sorted dictionary of the aliases in the selected tree, each alias used as both
        ''' key and value. Two nodes with the same alias make SortedList.Add throw.
        ''' </summary>
        Private Function GetAliasList() As IDictionary
            Dim aliases As IDictionary = New SortedList
            Dim treeNodeCollection As TreeNodeCollection = CType(Me.DatabaseTableSelection1.tvSelectedTables, System.Windows.Forms.TreeView).Nodes
            For Each rootNode As TreeNode In treeNodeCollection
                For Each dbTableNode As TreeNode In rootNode.Nodes
                    Dim table As GalvaVik.Designer.DatabaseTable = CType(dbTableNode.Tag, GalvaVik.Designer.DatabaseTable)
                    Dim alias_ As String = table.TableAlias
                    aliases.Add(alias_, alias_)
                Next
            Next
            Return aliases
        End Function

        ''' <summary>
        ''' Commits the step before the wizard moves on. Each failed check jumps back here and sets
        ''' e.Cancel. It then names a multi-table query, records the selected tables and fills empty
        ''' column lists. For non-data-source wizards it also builds or fetches the table definition
        ''' and repoints the current control to it.
        ''' </summary>
        Public Overloads Overrides Sub OnValidateStep(ByVal e As System.ComponentModel.CancelEventArgs)

            If IsNothing(CurrentWizardDialog.DBTables) OrElse CurrentWizardDialog.DBTables.Count < 1 Then
                CurrentWizard.JumpToStep(Me)
                MessageBox.Show(PageBuilderWizardDialog.Instance, "Please select a table.", "No Tables Selected", MessageBoxButtons.OK)
                e.Cancel = True
                DatabaseTableSelection1.Focus()
                Return
            End If
            ' A single table on a record or multi-record edit panel must have primary key columns.
            If CurrentWizardDialog.DBTables.Count = 1 Then
                If PanelTypeAndWizardTypeRequirePrimaryColumns() Then

                    Dim dbtable As GalvaVik.Designer.DatabaseTable = Nothing
                    Dim tableName As String = ""
                    If IsNothing(CurrentWizardDialog.DBTables.Values) Then
                        CurrentWizard.JumpToStep(Me)
                        e.Cancel = True
                        Return
                    End If
                    ' With exactly one entry, this loop leaves dbtable holding that entry.
                    For Each dbtable In CurrentWizardDialog.DBTables.Values
                        tableName = dbtable.TableName

                    Next
                    Dim tableDef As XmlTableDefinition = PageBuilderBaseWizardStep.GetLinkedOrUnlinkedTableDef(dbtable.TableName, _
                                                                                    CurrentWizardDialog.CurrentDBConnection)
                    If IsNothing(tableDef) OrElse IsNothing(dbtable) Then
                        CurrentWizard.JumpToStep(Me)
                        e.Cancel = True
                        Return
                    End If

                    Dim primaryKeys As ArrayList = tableDef.GetPrimaryColumns
                    ' Only an empty key list is rejected. When GetPrimaryColumns returns Nothing,
                    ' the check passes.
                    If Not IsNothing(primaryKeys) AndAlso primaryKeys.Count = 0 Then
                        Dim message As String = """" & dbtable.TableName & """ has no primary key columns, and cannot be used as the only table in a record panel or an edit table panel." & vbCrLf & _
                            "There are several ways to remedy this:"

                        message += vbCrLf & "- If you are certain that " & dbtable.TableName & " supports adding and inserting records, you may " & vbCrLf & _
                            "  click on the " & dbtable.TableName & " node in the Databases section of the Application Explorer and check the " & vbCrLf & _
                            "  ""Allow insert, update, and delete on table/view"" checkbox."


                        message += vbCrLf & "- You may add a ""Virtual Primary Key"" by clicking on the " & dbtable.TableName & " node in the Databases" & vbCrLf & _
                            "  section of the Application Explorer and editing the table properties."


                        Dim caption As String = "Panel Requires a Primary Key"
                        CurrentWizard.JumpToStep(Me)
                        MessageBox.Show(Wizard, message, caption, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                        e.Cancel = True
                        Return

                    End If
                End If
            Else

                ' Several tables need a query name. One is generated only when none exists, and
                ' record panels then use it as their data source argument.
                If PageBuilderWizardDialog.Instance.QueryName = "" Then
                    PageBuilderWizardDialog.Instance.QueryName = CurrentWizard.CreateQueryName
                    If PageBuilderWizardDialog.Instance.CurrentWizard.CurrentPanelType = "Edit One Record" OrElse PageBuilderWizardDialog.Instance.CurrentWizard.CurrentPanelType = "Show One Record" Then
                        PageBuilderWizardDialog.Instance.DataSourceArg = PageBuilderWizardDialog.Instance.QueryName
                    End If
                End If
            End If

            ' Records what the tree actually holds. An empty tree cancels even when DBTables is
            ' non-empty.
            PageBuilderWizardDialog.Instance.DBTablesSelected = DatabaseTableSelection1.GetSelectedTables()
            If PageBuilderWizardDialog.Instance.DBTablesSelected.Length = 0 Then
                MessageBox.Show(Wizard, "Please select a table.", "Missing Table", MessageBoxButtons.OK)

                CurrentWizard.JumpToStep(Me)
                e.Cancel = True
                Return
            Else
                If CurrentWizardDialog.CurrentWizardType = PageBuilderWizardDialog.WizardType.CustomQueryWizard Then
                    ' do nothing here.  The function AddTableName (like in DesignerBaseProperties.vb) will add columns into column definitions.
                    ' as soon as returned tables are selected
                ElseIf Not IsNothing(CurrentWizardDialog.ColumnDefs) Then
                    ' In case there is more than one, get them all and search.
                    ' Column are in the fields step as ColumnDefs in the wizard *and* CurrentWizardDialog.ControlDef
                    If CurrentWizardDialog.ColumnDefs.Count = 0 Then
                        Dim linkedTableDef As XmlTableDefinition = GalvaVik.Designer.SchemaManagement.Common.SchemaMgr.GetCurrentlyLinkedTableDefinition(PageBuilderWizardDialog.Instance.QueryName)
                        CurrentWizardDialog.CurrentWizard.AddAllColumns(linkedTableDef)
                    End If
                End If
            End If

            If Not CurrentWizardDialog.IsDataSource Then
                CurrentWizard.SetTableDefinitionAndSchemaManager()

                ' Several tables are backed by a new virtual definition named after the query. Its
                ' database create, delete, edit and view permissions are copied from the previous
                ' definition when one exists.
                If Not CurrentWizardDialog.IsDataSource AndAlso PageBuilderWizardDialog.Instance.MultipleTablesUsed Then
                    Dim oldType As Definition.TABLETYPES = Definition.TABLETYPES.GENERIC
                    If Not CurrentWizardDialog.TableDefinition Is Nothing Then
                        oldType = CurrentWizardDialog.TableDefinition.Type
                    End If
                    Dim wizard As PageBuilderWizardDialog = CurrentWizardDialog

                    Dim tDef As New XmlTableDefinition
                    tDef.CreateVirtualTable(wizard.QueryName, "1", wizard.CurrentDBConnection.ConnectionName, GalvaVik.Designer.ApplicationFunctions.GetApplicationName())

                    Dim originalTableDef As XmlTableDefinition = CurrentWizardDialog.TableDefinition

                    If Not tDef Is Nothing AndAlso Not originalTableDef Is Nothing Then
                        tDef.CanCreateRecords(GalvaVik.Designer.XmlDefinition.DataSources.Database) = _
                            originalTableDef.CanCreateRecords
                        tDef.CanDeleteRecords(GalvaVik.Designer.XmlDefinition.DataSources.Database) = _
                            originalTableDef.CanDeleteRecords
                        tDef.CanEditRecords(GalvaVik.Designer.XmlDefinition.DataSources.Database) = _
                            originalTableDef.CanEditRecords
                        tDef.CanViewRecords(GalvaVik.Designer.XmlDefinition.DataSources.Database) = _
                            originalTableDef.CanViewRecords
                    End If

                    CurrentWizardDialog.TableDefinition = tDef

                    ' If the previous definition's type differs from the new one's, the previous
                    ' type is written back. With no previous definition, GENERIC is used for the
                    ' comparison.
                    If Not IsNothing(oldType) AndAlso oldType <> tDef.Type Then
                        CurrentWizardDialog.TableDefinition.Type = oldType
                    End If
                Else
                    ' Get the table definition from the schema manager
                    Dim dbtable As GalvaVik.Designer.DatabaseTable = Nothing
                    ' Takes the first entry only. DBTables is known to be non-empty here, because
                    ' the empty case returned at the top.
                    For Each objVar As Object In PageBuilderWizardDialog.Instance.DBTables
                        Dim dict As DictionaryEntry = CType(objVar, DictionaryEntry)
                        dbtable = CType(dict.Value, GalvaVik.Designer.DatabaseTable)
                        Exit For
                    Next

                    If dbtable.TableName <> "" Then
                        CurrentWizardDialog.TableDefinition = GalvaVik.Designer.SchemaManagement.Common.SchemaMgr.GetCurrentlyLinkedTableDefinition(dbtable.TableName)
                    End If

                End If

                ' There is a table explicitly defined in the result step
                ' then go get the tableDef for it. If not then just 
                ' user the tabledef which was computed in this routine.
                Dim tname As String = ""
                ' The table's code name is kept in tname for the DataSourceArg update below.
                If CurrentWizardDialog.TableDefinition IsNot Nothing Then
                    tname = CurrentWizardDialog.TableDefinition.TableCodeName
                End If

                ' Table dependent column info is already set in the CBF.
                ' Dependent properties can no longer be computed here.  For example, Database and Fields
                ' display information can no longer be computed here

                If CurrentWizardDialog.CurrentWizardType = PageBuilderWizardDialog.WizardType.QueryWizard Then
                    Dim cbf As GalvaVik.Designer.Cdf.ComponentAttributeGroup = DirectCast(CurrentWizardDialog.CurrentWizard, QueryWizard).CurrentControlCBF
                    Dim oldMethod As Boolean = DirectCast(CurrentWizardDialog.CurrentWizard, QueryWizard).CurrentControlIsPanel
                    Dim currentTableName As String = DirectCast(CurrentWizardDialog.CurrentWizard, QueryWizard).CurrentTableName

                    Dim oneToOneRelationOldRules As Boolean = False

                    ' A control that already names a table, or has a PopulateFrom value, follows
                    ' the older one-to-one rules.
                    If cbf.TableName <> "" OrElse cbf.GetPropertyString("InternalUse:PopulateFrom", True, "") <> "" Then
                        oneToOneRelationOldRules = True
                    End If

                    ' If there is a different TableName in CBF from TableDefinition then don't remapped the column with the new
                    ' Table else if ControlIsPanelo =True and the table have been changed then don't remap columns

                    If Not (oneToOneRelationOldRules AndAlso currentTableName = CurrentWizardDialog.TableDefinition.TableName) Then
                        ' first repointing controls not dependent on layout table.  If panel then repointing control dependent on layout 
                        ' For all controls change the table name

                        ' for datacontrols and several controls in application dialog that are table dependent

                        If oldMethod Then
                            cbf.CreateOrUpdateAttribute("Table", CurrentWizardDialog.TableDefinition.TableName)

                        Else
                            ' changes a layout control, such as a textbox where only one column can be repointed

                            Dim columns As SchemaManagement.ColumnDefinition() = CurrentWizardDialog.TableDefinition.GetColumns
                            cbf.CreateOrUpdatePassthroughAttribute("InternalUse:PopulateFrom", CurrentWizardDialog.TableDefinition.TableName)

                            ' try to find a identity column
                            Dim found As Boolean = False
                            ' PopulateValue uses the first identity column. If there is none, it
                            ' uses the first column whose Type matches "String". If neither
                            ' exists, PopulateValue is left as it was.
                            For Each columnDef As GalvaVik.Designer.SchemaManagement.ColumnDefinition In columns
                                If columnDef.Identity Then
                                    cbf.CreateOrUpdatePassthroughAttribute("InternalUse:PopulateValue", columnDef.DisplayName)
                                    found = True
                                    Exit For
                                End If
                            Next

                            ' if not found try to find a string type 
                            If Not found Then
                                For Each columnDef As GalvaVik.Designer.SchemaManagement.ColumnDefinition In columns
                                    ' find any string type column
                                    If BaseClasses.Utils.StringUtils.InvariantEquals(columnDef.Type, "String", True) Then
                                        cbf.CreateOrUpdatePassthroughAttribute("InternalUse:PopulateValue", columnDef.DisplayName)
                                        Exit For
                                    End If
                                Next
                            End If
                            ' The display-as setting is dropped because it referred to the
                            ' previous table's columns.
                            cbf.RemoveProperty("InternalUse:PopulateDisplayAs", False)

                        End If

                        ' Record panels use the new table's name as their data source argument.
                        If GalvaVik.Designer.PanelTemplateManager.IsRecordPanel(CurrentWizard.CurrentPanelType) Then
                            PageBuilderWizardDialog.Instance.DataSourceArg = CurrentWizardDialog.TableDefinition.TableName
                        End If

                        ' Any query definition on the control and the wizard is cleared once the
                        ' control points at a table.
                        cbf.QueryDefinition = Nothing
                        CurrentWizardDialog.QueryDef = Nothing

                        ' DataSourceArg is rewritten to the table's code name only when the
                        ' control already has a non-blank value. An absent or blank value stays as
                        ' it is.
                        If cbf.IsPropertyExists("InternalUse:DataSourceArg", True) _
                                AndAlso cbf.GetPropertyString("InternalUse:DataSourceArg", True, Nothing).Trim <> "" Then

                            cbf.AddOrModifyProperty("InternalUse:DataSourceArg", tname, True)
                        End If

                        ' Makes sure the primary and foreign key columns the new table needs are
                        ' among the selected fields.
                        FieldStep.EnsureNecessaryPKsAndFKsAreIncluded()
                    End If

                End If


            End If

            ' The custom query wizard's query step is reloaded so that it reflects the tables just
            ' committed.
            If CurrentWizardDialog.CurrentWizardType = PageBuilderWizardDialog.WizardType.CustomQueryWizard AndAlso Not IsNothing(Me.CurrentWizard._queryStep) Then
                Me.CurrentWizard._queryStep.InitializeUI()
            End If
        End Sub

        ''' <summary>
        ''' Returns True when any button in the list has the same action type as btn, compared by
        ''' the text of the action type.
        ''' </summary>
        Private Function IsPageButtonPresent(ByVal pgBtn As ArrayList, ByVal btn As ButtonControl) As Boolean
            For Each tables As GalvaVik.Designer.ButtonControl In pgBtn
                If tables.ButtonActionType.ToString.Equals(btn.ButtonActionType.ToString) Then
                    Return True
                End If
            Next

            Return False
        End Function

        Private Function IsPageLinkButtonPresent(ByVal pgLnk As ArrayList, ByVal lnk As ButtonControl) As Boolean
            For Each link As ButtonControl In pgLnk
            Next

            Return False
        End Function

        ''' <summary>
        ''' Lists the panel types that need primary key columns when they use a single table. The
        ''' panel type must match one of these strings exactly.
        ''' </summary>
        Private Function PanelTypeAndWizardTypeRequirePrimaryColumns() As Boolean
            Select Case CurrentWizardDialog.CurrentWizard.CurrentPanelType
                Case "Show One Record", "Edit One Record", "Edit Multiple Records"
                    Return True
            End Select
            Return False
        End Function

        ''' <summary>
        ''' An entry counts as an alias when its alias differs from its table name, ignoring case.
        ''' For example, alias "orders" on table "Orders" is not an alias, while "Orders2" on
        ''' "Orders" is.
        ''' </summary>
        Private Function TableIsAlias(ByVal dbtable As GalvaVik.Designer.DatabaseTable) As Boolean
            Return BaseClasses.Utils.StringUtils.InvariantLCase(dbtable.TableAlias) <> BaseClasses.Utils.StringUtils.InvariantLCase(dbtable.TableName)
        End Function

    End Class

End Namespace
