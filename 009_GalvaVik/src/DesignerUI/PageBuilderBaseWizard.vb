' Provides the shared base for the page builder wizards. It holds the step instances and their
' names, sends jumps and help requests to a step by name, and on Finish validates the steps. When
' several tables or a virtual table are involved, Finish also builds or updates the saved query
' definition. Nearly all working data lives on the PageBuilderWizardDialog.Instance singleton
' (selected tables, column lists, QueryDef, current connection, schema manager), which every
' method reads and writes, so the order of calls matters. PageCBF must be loaded through
' RefreshCBF before the panel searches or query naming run, and derived wizards must override the
' validation, setup and panel-type members that only show a message or throw here.
Imports TSWizards
Imports GalvaVik.Designer.Tbf.TableDefinitionRoutines
Imports BaseClasses.Utils
Imports GalvaVik.Designer.CodeGenerator.ImlUtils
Imports GalvaVik.Designer
Imports GalvaVik.DesignerUI.PageBuilder
Imports GalvaVik.DesignerUI.TableProperties.TabUtils
Imports BaseClasses.Configuration
Imports GalvaVik.Designer.Definition
Imports GalvaVik.Designer.Cdf
Imports GalvaVik.Designer.SchemaManagement
Imports GalvaVik.Designer.Cdf.ComponentDefinitionTypes
Imports GalvaVik.Designer.ApplicationFunctions
Imports System.ComponentModel
Imports System.IO
Imports GalvaVik.DesignerUI.Main
Imports GalvaVik.DesignerUI.Dialogs
Imports BaseClasses.Threading
Imports GalvaVik.Designer.VisualStudio
Imports GalvaVik.DesignerUI.TableProperties

Namespace DesignerUI

    Partial Friend Class PageBuilderBaseWizard
        ''' <summary>
        ''' Sentinel meaning "not set"; names and types are compared against it, and the base
        ''' GetPanelTableName and CurrentPanelType return it.
        ''' </summary>
        Protected Const OPTIONAL_STRING As String = ""

        ''' <summary>
        ''' These names are the keys into Steps and BreadCrumbs, the values held in
        ''' _startingStepName, and the targets of the NextStep and PreviousStep links, so renaming
        ''' one breaks all three uses.
        ''' </summary>
        Friend Const TypeStepName As String = "TypeStep"
        Friend Const DatabaseServerStepName As String = "DatabaseServerStep"
        Friend Const TablesStepName As String = "TablesStep"
        Friend Const JoinStepName As String = "JoinsStep1"
        Friend Const JoinStepName2 As String = "JoinsStep2"
        Friend Const FieldStepName As String = "FieldStep"
        Friend Const QueryStepName As String = "QueryStep"
        Friend Const StyleStepName As String = "StyleStep"
        Friend Const SearchStepName As String = "SearchStep"
        Friend Const FilterStepName As String = "FilterStep"
        Friend Const FinishStepName As String = "QueryFinishStep"
        Friend Const ShowStepName As String = "ShowStep"
        Friend Const OrderByStepName As String = "OrderByStep"
        Friend Const TotalsStepName As String = "TotalsStep"

        ''' <summary>
        ''' Any of these step fields may be Nothing in a given wizard; StepObject and
        ''' JumpToSelectedStep hand them out as they are.
        ''' </summary>
        Friend _typeStep As TypeStep
        Friend _databaseServerStep As PageBuilderDatabaseServerStep
        Friend _tableStep As TablesStep
        Friend _joinStep As JoinsSelectionStep
        Friend _joinStep2 As JoinsSelectionStep
        Friend _fieldsStep As FieldStep
        Friend _queryStep As QueryStep
        Friend _totalsStep As TotalsStep
        Friend _styleStep As StyleStep
        Friend _searchStep As SearchStep
        Friend _filterStep As FilterStep
        Friend _finishStep As QueryFinishStep
        Friend _showStep As ShowStep
        Friend _orderByStep As OrderByStep
        ''' <summary>
        ''' Declared WithEvents so help_Click can handle its Click; the constructor points it at the
        ''' designer's help button, without which the handler never fires.
        ''' </summary>
        Friend WithEvents helpButton As Button
        ''' <summary>
        ''' Name of the step to open, consumed by JumpToSelectedStep and overwritten by
        ''' JumpToStepByName.
        ''' </summary>
        Protected _startingStepName As String

        ''' <summary>
        ''' Page component definition the wizard works on; RefreshCBF replaces it, and panel
        ''' searches, CurrentControlCBF and CreateQueryName read it.
        ''' </summary>
        Protected _pageCBF As ComponentDefinition

        ''' <summary>
        ''' Starts as Nothing, so HasStep throws until a derived wizard assigns this list.
        ''' </summary>
        Protected stepNamesList As ArrayList = Nothing
        Protected masterStepList As ArrayList = Nothing

        Friend ReadOnly Property DefaultConnections() As DatabaseConnection()
            Get
                ' The step is looked up by name in Steps and cast, so the registered step must be
                ' a PageBuilderDatabaseServerStep or the cast throws.
                Dim dbServerStep As PageBuilderDatabaseServerStep = CType(Steps(DatabaseServerStepName), PageBuilderDatabaseServerStep)
                Dim defaultConns As DatabaseConnection() = dbServerStep.DefaultConnections(True)
                Return defaultConns
            End Get
        End Property

        Friend ReadOnly Property CurrentControlCBF() As ComponentAttributeGroup
            Get
                ' Returns the compositor only when PageCBF is loaded, a current control name is
                ' set and PageCBF reports that compositor as existing; every other case yields
                ' Nothing, which CreateOrUpdateQuery and OnFinishClicked test for.
                If Not PageCBF Is Nothing Then
                    If CurrentControlName <> OPTIONAL_STRING AndAlso _
                        PageCBF.IsCompositorExisting(CurrentControlName) Then
                        Return PageCBF.GetCompositor(CurrentControlName, False)
                    End If
                End If

                Return Nothing
            End Get
        End Property

        Friend Sub RefreshCBF()
            ' The wizard keeps the object returned by Clone rather than the main state manager's
            ' CDF itself; later PageCBF reads see this object until RefreshCBF runs again.
            Me._pageCBF = MainForm.Instance.CurrentStateManager.CDF.Clone()
        End Sub

        Friend ReadOnly Property IsEditMode() As Boolean
            Get
                Return _isEditMode
            End Get
        End Property

        Friend ReadOnly Property FinishButton() As Button
            Get
                Return Me.finish
            End Get
        End Property

        Private _isEditMode As Boolean
        Protected _CurrentControlName As String

        Friend ReadOnly Property CurrentControlName() As String
            Get
                Return _CurrentControlName
            End Get
        End Property

        ''' <summary>
        ''' Base returns OPTIONAL_STRING; derived wizards override it to give a panel's table.
        ''' </summary>
        Friend Overridable Function GetPanelTableName(ByVal panelName As String) As String
            Return OPTIONAL_STRING
        End Function

        ''' <summary>
        ''' Exact match through ArrayList.Contains against the names registered in stepNamesList.
        ''' </summary>
        Friend Function HasStep(ByVal stepName As String) As Boolean
            If Me.stepNamesList.Contains(stepName) Then
                Return True
            End If

            Return False
        End Function

        ''' <summary>
        ''' Base reports no panel type; FindPanelWithPassthroughAttributeOKtoJoin flags every panel
        ''' while this equals OPTIONAL_STRING, so it returns no candidates until an override
        ''' supplies a real type.
        ''' </summary>
        Friend Overridable ReadOnly Property CurrentPanelType() As String
            Get
                Return OPTIONAL_STRING
            End Get
        End Property

        ''' <summary>
        ''' Base default reports no style change; derived wizards override it.
        ''' </summary>
        Friend Overridable Function HasStyleChanged() As Boolean
            Return False
        End Function


        ''' <summary>
        ''' Has no usable base value; FindPanelWithPassthroughAttributeOKtoJoin reads it for every
        ''' panel, so any wizard that runs that search must override this property or the search
        ''' throws.
        ''' </summary>
        Friend Overridable ReadOnly Property CurrentInsideControl() As String
            Get
                Throw New Exception("CurrentInsideControl is not overrided on wizard class!")
            End Get
        End Property


        ''' <summary>
        ''' Used by the Windows Forms designer and chained from the main constructor; it does not
        ''' call InitializeComponent itself.
        ''' </summary>
        Friend Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' Builds the UI, records edit mode, wires help, and gives the shared dialog a new
        ''' SchemaManager for the current application, replacing any left on the singleton by an
        ''' earlier wizard.
        ''' </summary>
        Friend Sub New(ByVal editMode As Boolean, Optional ByVal jumpToStep As String = Nothing)
            Me.New()
            ' This call is required by the Windows Form Designer.
            InitializeComponent()

            _isEditMode = editMode
            helpButton = help

            PageBuilderWizardDialog.Instance.SchemaManager = New GalvaVik.Designer.SchemaManagement.SchemaManager(GetApplicationName())

            ' Makes Finish close the hosting dialog with OK; OnFinishClicked resets the dialog's
            ' DialogResult to None when validation cancels.
            finish.DialogResult = System.Windows.Forms.DialogResult.OK

        End Sub

        ''' <summary>
        ''' Stores the dialog's current size and location on MainForm; both OnFinishClicked and
        ''' OnCancelClicked call it, so either exit records them.
        ''' </summary>
        Protected Overridable Sub SaveSizeAndLocation()
            MainForm.Instance.PageBuilderTableWizardSize = PageBuilderWizardDialog.Instance.Size
            MainForm.Instance.PageBuilderWizardLocation = PageBuilderWizardDialog.Instance.Location
        End Sub

        ''' <summary>
        ''' Enables or disables every breadcrumb at once; unlike EnableBreadCrumb it expects
        ''' BreadCrumbs to be assigned.
        ''' </summary>
        Protected Sub EnableAllSteps(ByVal flg As Boolean)
            Dim bc As BreadCrumb
            For Each bc In BreadCrumbs.Values
                bc.SetEnabled(flg)
            Next
        End Sub


        ''' <summary>
        ''' Checks for Nothing and ignores names without a breadcrumb, so callers can pass steps a
        ''' given wizard lacks.
        ''' </summary>
        Friend Sub EnableBreadCrumb(ByVal stepname As String, ByVal enabled As Boolean)
            If BreadCrumbs IsNot Nothing Then
                If BreadCrumbs.ContainsKey(stepname) Then
                    Dim bc As BreadCrumb = BreadCrumbs(stepname)
                    bc.SetEnabled(enabled)
                End If
            End If
        End Sub

        Friend Sub JumpToSelectedStep()
            ' OPTIONAL_STRING or an unknown name leaves the current step unchanged. The case list
            ' mirrors StepObject, so a new step must be added to both.
            If _startingStepName <> OPTIONAL_STRING Then
                Select Case _startingStepName
                    Case TypeStepName
                        JumpToStep(_typeStep)
                    Case DatabaseServerStepName
                        JumpToStep(_databaseServerStep)
                    Case StyleStepName
                        JumpToStep(_styleStep)
                    Case TablesStepName
                        JumpToStep(_tableStep)
                    Case JoinStepName
                        JumpToStep(_joinStep)
                    Case JoinStepName2
                        JumpToStep(_joinStep2)
                    Case QueryStepName
                        JumpToStep(_queryStep)
                    Case OrderByStepName
                        JumpToStep(_orderByStep)
                    Case FieldStepName
                        JumpToStep(_fieldsStep)
                    Case TotalsStepName
                        JumpToStep(_totalsStep)
                    Case SearchStepName
                        JumpToStep(_searchStep)
                    Case FilterStepName
                        JumpToStep(_filterStep)
                    Case FinishStepName
                        JumpToStep(_finishStep)
                    Case ShowStepName
                        JumpToStep(_showStep)
                End Select
            End If
        End Sub

        ''' <summary>
        ''' Default indexer from step name to step field; it gives Nothing for unknown names and for
        ''' steps this wizard did not create.
        ''' </summary>
        Default Protected ReadOnly Property StepObject(ByVal stepName As String) As PageBuilderBaseWizardStep
            Get
                Select Case stepName
                    Case TypeStepName
                        Return _typeStep
                    Case DatabaseServerStepName
                        Return _databaseServerStep
                    Case StyleStepName
                        Return _styleStep
                    Case TablesStepName
                        Return _tableStep
                    Case JoinStepName
                        Return _joinStep
                    Case JoinStepName2
                        Return _joinStep2
                    Case QueryStepName
                        Return _queryStep
                    Case OrderByStepName
                        Return _orderByStep
                    Case FieldStepName
                        Return _fieldsStep
                    Case TotalsStepName
                        Return _totalsStep
                    Case SearchStepName
                        Return _searchStep
                    Case FilterStepName
                        Return _filterStep
                    Case FinishStepName
                        Return _finishStep
                    Case ShowStepName
                        Return _showStep
                End Select
                Return Nothing
            End Get
        End Property

        Friend Sub JumpToStepByName(ByVal stepName As String)
            ' Overwrites _startingStepName, so a later bare JumpToSelectedStep call returns to
            ' this same step.
            _startingStepName = stepName
            JumpToSelectedStep()
        End Sub

        ''' <summary>
        ''' Empty hook. CreateOrUpdateQuery calls it after deleting columns of unselected aliases
        ''' and before adding new ones, so derived wizards can drop further columns from nq based on
        ''' the alias column list.
        ''' </summary>
        Protected Overridable Sub RemoveColumnsFromQuery(ByVal aliasColumnList As ArrayList, ByVal nq As XmlTableDefinition)

        End Sub

        ''' <summary>
        ''' Copies each table alias already recorded in QueryDef back into the dialog's selected
        ''' tables. It skips the alias equal to the query's own name, compared case-insensitively,
        ''' and aliases whose table cannot be found on the current connection. CreateOrUpdateQuery
        ''' runs this before deleting columns whose alias is missing from DBTables, so columns from
        ''' tables joined in an earlier run survive.
        ''' </summary>
        Protected Sub UpdateSelectedTables()
            Dim dm As PageBuilderWizardDialog = PageBuilderWizardDialog.Instance
            If Not dm.QueryDef Is Nothing AndAlso Not dm.QueryDef.GetAllTableAliases() Is Nothing Then
                For Each alias_name As String In dm.QueryDef.GetAllTableAliases().Keys
                    If StringUtils.InvariantLCase(alias_name) <> StringUtils.InvariantLCase(dm.QueryName) Then
                        Dim actualTableName As String = CStr(dm.QueryDef.GetAllTableAliases()(alias_name))
                        ' The lookup uses the real table name, while the DatabaseTable below is
                        ' keyed by the alias, so two aliases of one table become two entries.
                        Dim ismoduleTable As XmlTableDefinition = GetTableDefinition(actualTableName, dm.CurrentDBConnection.ConnectionName, False)
                        If Not IsNothing(ismoduleTable) Then

                            Dim dbTable As New DatabaseTable(ismoduleTable.Connection.DatabaseServer, _
                                                             ismoduleTable.Connection.DatabaseServerDisplayName, _
                                                             ismoduleTable.Connection.DatabaseName, _
                                                             alias_name, _
                                                             actualTableName, _
                                                             ismoduleTable.Type)
                            dm.AddTableName(dbTable.TableAlias, dbTable)
                        End If
                    End If
                Next
            End If
        End Sub

        ''' <summary>
        ''' Walks DBTables and, for each column of each table's resolved definition, adds an
        ''' AliasColumnDefinition to ColumnDefs and a SortObject to the dialog's sort list.
        ''' </summary>
        Friend Sub AddAllColumns(ByVal query As XmlTableDefinition)
            Dim dm As PageBuilderWizardDialog = PageBuilderWizardDialog.Instance
            Dim dbTable As DatabaseTable
            Dim tableDef As XmlTableDefinition
            Dim entry As DictionaryEntry

            Dim isModernFamily As Boolean = SharedUtils.IsModernFamily()

            Dim col As ColumnDefinition
            For Each entry In dm.DBTables
                dbTable = CType(entry.Value, DatabaseTable)
                tableDef = PageBuilderBaseWizardStep.GetLinkedOrUnlinkedTableDef(dbTable.TableName, dm.CurrentDBConnection)

                For Each col In tableDef.GetColumns
                    Dim acd As New AliasColumnDefinition(col)
                    Dim pwd As PageBuilderWizardDialog = PageBuilderWizardDialog.Instance
                    ' Only the custom query wizard tags the column with its table alias here;
                    ' AddColumnsToQueryDef later reads TableAliasName for that wizard type.
                    If pwd.CurrentWizardType = PageBuilderWizardDialog.WizardType.CustomQueryWizard Then
                        acd.TableAliasName = dbTable.TableAlias
                    End If

                    dm.ColumnDefs.Add(acd)

                    ' The two boolean flags of SortObject are swapped between these branches; the
                    ' second pair is used unless the order-sort setting is on and SharedUtils
                    ' reports the modern family.
                    If AppWizardUtils.ShouldGenerateOrderSort() AndAlso isModernFamily Then
                        dm.AddSort(New SortObject(tableDef.TableName, acd.DisplayName, False, True))
                    Else
                        dm.AddSort(New SortObject(tableDef.TableName, acd.DisplayName, True, False))
                    End If
                Next
            Next
        End Sub

        ''' <summary>
        ''' Prefers the definition already linked in the shared schema manager and falls back to
        ''' reading the schema through the given connection, whose ConnectionName is then read, so
        ''' connection must not be Nothing on that path.
        ''' </summary>
        Friend Shared Function GetLinkedOrUnlinkedTableDef(ByVal tableName As String, ByVal connection As DatabaseConnection) As XmlTableDefinition
            Dim tableDef As XmlTableDefinition = GalvaVik.Designer.SchemaManagement.Common.SchemaMgr.GetCurrentlyLinkedTableDefinition(tableName)
            If Not tableDef Is Nothing Then
                Return tableDef
            End If
            tableDef = GalvaVik.Designer.SchemaManagement.SchemaManager.GetTableSchema(tableName, connection.ConnectionName, connection, False)
            Return tableDef
        End Function


        Private Function GetTablePropsForFirstTable() As TablePropertiesList
            Dim dm As PageBuilderWizardDialog = PageBuilderWizardDialog.Instance

            Dim dbTable As DatabaseTable
            Dim entry As DictionaryEntry
            For Each entry In dm.DBTables
                dbTable = CType(entry.Value, DatabaseTable)
                Exit For
            Next

            Return GetTableProps(dbTable.TableName)
        End Function

        Protected Overridable Function GetTableProps(ByVal tableName As String) As TablePropertiesList
            MessageBox.Show(Me, "The PageBuilderBaseWizard.PopulateFieldPanel method must be defined by the derived class.", "Method Definition Missing")
        End Function

        '--------------------------------------------------------------------------------

        'This method assumes that all the values in the PageWizardDialog already exist
        'and either creates a new query XmlTableDefinition or modifies the existing one
        ' tbd = Query Table Definition that is modified and handed back to the dialog

        '---------------------------------------------------------------------------------
        Friend Sub CreateOrUpdateQuery()

            ' Runs first, so for filter-type components no query name is generated and nothing is
            ' saved; the test needs both the compositor and its Type to be non-Nothing.
            If Not IsNothing(Me.CurrentControlCBF) AndAlso _
               Not IsNothing(CurrentControlCBF.Type) AndAlso CurrentControlCBF.Type.EndsWith("Filter") Then
                'Custom Filter Component we do not change the original query when using this component
                Return
            End If

            Dim dm As PageBuilderWizardDialog = PageBuilderWizardDialog.Instance
            Dim reason As EntityChangeEventArgs.EntityAction = EntityChangeEventArgs.EntityAction.Added

            ' A missing query name is derived from the page's layout file by CreateQueryName,
            ' which also skips names already in use.
            If dm.QueryName = OPTIONAL_STRING Then
                dm.QueryName = CreateQueryName()
            End If

            Dim newQuery As Boolean
            Dim tbd As XmlTableDefinition

            ' A name not yet in use creates a new virtual table, reported as Added. Otherwise the
            ' linked definition is loaded and edited in place, reported as Changed. The same
            ' reason is passed to RaiseEntityChangeEvent at the end.
            If Not NewQueryDialog.IsNameInUse(dm.QueryName, False, Nothing, Nothing, dm.DBConnectionList, False, Nothing) Then
                tbd = New XmlTableDefinition
                tbd.CreateVirtualTable(dm.QueryName, "1", dm.CurrentDBConnection.ConnectionName, GetApplicationName())
                newQuery = True
                reason = EntityChangeEventArgs.EntityAction.Added
            Else    'Existing query
                tbd = dm.SchemaManager.GetCurrentlyLinkedTableDefinition(dm.QueryName)
                newQuery = False
                reason = EntityChangeEventArgs.EntityAction.Changed
            End If

            ' Both the connection object and its name are set, so an existing query takes on
            ' whatever connection is current in the dialog.
            tbd.Connection = dm.CurrentDBConnection
            tbd.ConnectionName = dm.CurrentDBConnection.ConnectionName

            ' Must precede the deletion loop below, because it restores aliases from the existing
            ' QueryDef into DBTables.
            UpdateSelectedTables()

            'Removal of columns based on amalgamation of new columns and dialog info
            Dim colArr As Array
            colArr = tbd.GetColumns

            Dim col As ColumnDefinition
            ' A column whose table alias is no longer among the selected tables is removed by its
            ' internal name, for example after the user drops a joined table from the selection.
            For Each col In colArr
                If Not dm.DBTables.Contains(col.TableAliasName) Then
                    tbd.DeleteColumn(col.InternalName)
                End If
            Next col

            RemoveColumnsFromQuery(dm.ColumnDefs, tbd)

            ' The query step first gets to initialise its UI; the second test then makes sure
            ' QueryDef exists whatever InitializeUI did.
            If dm.QueryDef Is Nothing Then
                _queryStep.InitializeUI()
            End If

            If dm.QueryDef Is Nothing Then
                dm.QueryDef = New QueryDefinition
            End If

            ' Collects the primary-key columns that AddColumnsToQueryDef newly adds in both the
            ' selected-column and required-column passes, for the automatic key setup further
            ' down.
            Dim newlyAddedPKs As New ArrayList(5)

            Dim selectedTableNames As String

            ' The first pass adds the user's selected columns. Where-clause columns are added in
            ' the second pass, after the alias table has been rebuilt.
            AddColumnsToQueryDef(dm.ColumnDefs, tbd, newlyAddedPKs)

            ' The alias table is rebuilt from scratch on each run: the query maps to itself and
            ' each selected alias maps to its real table, so aliases of removed tables disappear.
            ' For example, alias o for Orders on query qryOrders gives qryOrders to qryOrders and
            ' o to Orders.
            dm.QueryDef.tableAliases = New SortedList
            dm.QueryDef.AddTableAlias(dm.QueryName, dm.QueryName)

            For Each selectedTableNames In dm.DBTables.Keys
                Dim dbtable As DatabaseTable = dm.DBTables(selectedTableNames)
                dm.QueryDef.AddTableAlias(selectedTableNames, dbtable.TableName)
            Next

            ' Links every selected table in the schema manager before the where clauses are
            ' examined.
            dm.EnsureAllTablesAreLinked(Nothing)

            'Add tables in Where Clauses to the newly added columns list
            'This portion of code add all where clause columns to the required tables list
            Dim wc_item As Collections.Hashtable

            Dim AliasColumnName As String
            Dim ColumnName As String
            Dim FieldName As String
            Dim OperandType As String

            ' Each where clause is a Hashtable read through the keys TableAlias, Field,
            ' Operand.Type and Operand.Value. Its alias is registered if missing, and the named
            ' column is passed through the two Extract helpers and recorded as required, so the
            ' query still contains it even though the user did not select it.
            For Each wc_item In dm.QueryDef.whereClauses.Values
                Dim tableAlias As String = wc_item("TableAlias")
                If Not dm.QueryDef.TableAliasExists(tableAlias) Then
                    'If accessing via *.*, the alias is the table name
                    Dim actualTableName As String = FilterClauseEditor.FindActualTableName(tableAlias)
                    ' Unknown aliases are resolved by FilterClauseEditor and registered, so the
                    ' alias table covers every table the where clauses reference.
                    dm.QueryDef.AddTableAlias(tableAlias, actualTableName)
                End If

                FieldName = wc_item("Field")
                AliasColumnName = ExtractUniqueFieldValueAliasFromOperandValue(FieldName)
                ColumnName = ExtractFieldValueFromOperandValue(FieldName)
                dm.AddRequiredButUnselectedColumn(AliasColumnName, ColumnName, "")

                OperandType = wc_item("Operand.Type")
                ' When the right-hand side refers to another field rather than a literal value,
                ' that field's alias and column are registered the same way as the left side.
                If OperandType = "FieldReference" Then
                    Dim value As String = wc_item("Operand.Value")
                    Dim AliasColumnName2 As String = ExtractUniqueFieldValueAliasFromOperandValue(value)
                    Dim ColumnName2 As String = ExtractFieldValueFromOperandValue(value)
                    If Not dm.QueryDef.TableAliasExists(AliasColumnName2) Then
                        'If accessing via *.*, the alias is the table name
                        Dim actualTableName As String = FilterClauseEditor.GetTableNameFromAlias(dm.QueryDef, AliasColumnName2)
                        dm.QueryDef.AddTableAlias(AliasColumnName2, actualTableName)
                    End If
                    dm.AddRequiredButUnselectedColumn(AliasColumnName2, ColumnName2, "")
                End If

            Next

            ' The second pass adds the required columns; newlyAddedPKs keeps accumulating across
            ' both passes.
            AddColumnsToQueryDef(dm.RequiredButUnselectedColumns, tbd, newlyAddedPKs)

            ' When the user chose the keys, every column's key flags are set to match that choice,
            ' which clears keys on columns not chosen. Otherwise only primary-key columns newly
            ' added in this call are marked, and flags already on other columns stay as they are.
            If dm.VPKsSetByUser Then
                For Each col In tbd.GetColumns
                    If dm.VPKColumnExists(col.TableAliasName, col.DisplayName) Then
                        col.VirtualPrimayKey(XmlDefinition.DataSources.User) = True
                        col.PrimaryKey = True

                    Else
                        col.VirtualPrimayKey(XmlDefinition.DataSources.User) = False
                        col.PrimaryKey = False
                    End If
                Next
            Else    'Virtual Primary Key was not set by the user. We need to set it ourselves.
                For Each col In newlyAddedPKs
                    col.PrimaryKey = True
                    col.VirtualPrimayKey(XmlDefinition.DataSources.User) = True
                Next col
            End If
            ' A query without any primary key is marked read-only.
            tbd.SetReadOnlyInformation(Not tbd.HasPrimayKey())
            ' The rebuilt QueryDef is serialised into the table definition before the definition
            ' is handed to the dialog and saved.
            tbd.SetQueryDefinition(GetXmlStrFromQueryDefinition(dm.QueryDef))
            dm.TableDefinition = tbd
            SaveTableDefinition(tbd)

            'Update the QueryName Node in Project Explorer
            RaiseEntityChangeEvent(EntityChangeEventArgs.EntityType.Table, _
                                   reason, _
                                   AppWizardUtils.JoinConnectionTable(PageBuilderWizardDialog.Instance.CurrentDBConnection.ConnectionName, PageBuilderWizardDialog.Instance.QueryName), _
                                   False)

            ' Flags the dialog's schema manager for refresh after the save.
            dm.SchemaManager.IsNeedsRefresh = True
        End Sub

        Friend ReadOnly Property PageCBF() As ComponentDefinition
            Get
                Return _pageCBF
            End Get
        End Property

        ''' <summary>
        ''' Lists candidate panels whose Table attribute equals parentTableName. If the parent
        ''' lookup throws, the exception is swallowed and the result is an empty array. A virtual
        ''' parent table yields nothing while the dialog has a query name.
        ''' </summary>
        Friend Function FindQualifiedDetailPanel(ByVal parentTableName As String) As String()
            Dim dm As PageBuilderWizardDialog = PageBuilderWizardDialog.Instance
            Dim candidatesList As ComponentAttributeGroup() = FindPanelWithPassthroughAttributeOKtoJoin()

            Dim qualifiedList As New ArrayList()
            Dim parentTable As XmlTableDefinition

            Try
                parentTable = dm.SchemaManager.GetCurrentlyLinkedTableDefinition(parentTableName)
                dm.EnsureAllTablesAreLinked(New ArrayList(New String() {parentTableName}))
            Catch
            End Try

            If Not IsNothing(parentTable) Then
                If parentTable.Type <> TABLETYPES.VIRTUAL OrElse dm.QueryName = OPTIONAL_STRING Then
                    For Each panel As ComponentAttributeGroup In candidatesList
                        If panel.GetAttribute("Table", Nothing) = parentTableName Then
                            qualifiedList.Add(panel.Name)
                        End If
                    Next panel
                End If
            End If

            Return DirectCast(qualifiedList.ToArray(GetType(String)), String())
        End Function

        ''' <summary>
        ''' Lists candidate panels whose table has an explicit foreign key with parentTableName as
        ''' its parent, i.e. panels able to show child rows of that table. Panels without a Table
        ''' attribute or whose table is not linked are skipped, and so is a virtual table while the
        ''' dialog has a query name.
        ''' </summary>
        Friend Function FindQualifiedRelatedPanel(ByVal parentTableName As String) As String()
            Dim dm As PageBuilderWizardDialog = PageBuilderWizardDialog.Instance

            Dim qualifiedList As New ArrayList()

            Dim candidatesList As ComponentAttributeGroup() = FindPanelWithPassthroughAttributeOKtoJoin()

            For Each panel As ComponentAttributeGroup In candidatesList
                If panel.IsAttributePresent("Table") Then
                    Dim tableName As String = panel.GetAttribute("Table", Nothing)
                    Dim childTable As XmlTableDefinition = dm.SchemaManager.GetCurrentlyLinkedTableDefinition(tableName)

                    If Not childTable Is Nothing Then

                        If childTable.Type = TABLETYPES.VIRTUAL AndAlso dm.QueryName <> OPTIONAL_STRING Then
                            'Query panel cannot be a related panel
                            Continue For
                        End If

                        ' The foreign keys come from the linked definition when one exists,
                        ' otherwise from the schema read on the current connection.
                        Dim childTableDef As XmlTableDefinition = PageBuilderBaseWizardStep.GetLinkedOrUnlinkedTableDef(tableName, PageBuilderWizardDialog.Instance.CurrentDBConnection)
                        Dim fks As ArrayList = childTableDef.GetForeignKeys(False, ForeignKey.ForeignKeyType.Explicit)

                        For Each fk As ForeignKey In fks
                            If fk.ParentTable = parentTableName Then
                                'We found ourself a qualified panel
                                qualifiedList.Add(panel.Name)
                                ' Leaving the loop on the first match adds each panel at most
                                ' once, even if it has several keys to the same parent.
                                Exit For
                            End If
                        Next
                    End If
                End If
            Next

            Return DirectCast(qualifiedList.ToArray(GetType(String)), String())
        End Function

        ''' <summary>
        ''' Returns the PageCBF panels the current control may join to, in PageCBF order. A panel is
        ''' dropped when any test flags it: no current panel type (which flags every panel), being
        ''' the current control, it and the current panel both being Edit Multiple Records, sitting
        ''' in a different container from the current control, or having a query control equal to
        ''' the current control.
        ''' </summary>
        Friend Function FindPanelWithPassthroughAttributeOKtoJoin() As ComponentAttributeGroup()
            Dim handledCandidateList As New ArrayList()

            For Each panel As ComponentAttributeGroup In Me.PageCBF.GetPanels()
                Dim foundFlg As Boolean = False

                'The way that we determined this is as follow:
                'If we are adding a new panel, the castype is not yet set so it's empty.
                'This block determines if we are adding a new panel and sets the flag
                'to let the component pass to the next level that can handle this condition
                If Me.CurrentPanelType = OPTIONAL_STRING Then
                    foundFlg = True
                End If

                'This block determines if we are doing the payon-payoff table
                'In this scenario, we are editing a previously created panel and 
                'castype has a value...we want to exclude this one because we are editing the panel itself 
                If Me.CurrentControlName = panel.Name Then
                    foundFlg = True
                End If

                'panel style determines if the panel is grid or not, if panel is grid type we cannot use it as it is reserved for 
                'showing one table not as a related table
                Dim panelStyle As PanelControl = PageUtils.GetPanelProtoTypeForStyle(panel.GetAttribute("PanelStyle", Nothing))

                ' panelStyle is read without a check, so GetPanelProtoTypeForStyle must return a
                ' prototype for every panel's PanelStyle.
                Dim pt As String = panelStyle.PanelType

                If pt = "Edit Multiple Records" AndAlso Me.CurrentPanelType = "Edit Multiple Records" Then
                    foundFlg = True
                End If

                'This block determines if we are doing *.* for qry.*
                Dim inside As String = OPTIONAL_STRING
                If panel.IsAttributePresent("InsideControl") Then
                    inside = panel.GetAttribute("InsideControl", Nothing)
                End If

                ' Keeps only panels in the same container as the current control, plus the
                ' container panel itself. For example, with CurrentInsideControl Panel1, a panel
                ' inside Panel1 and Panel1 itself pass, while a panel inside Panel2 is flagged.
                If Me.CurrentInsideControl <> inside AndAlso Me.CurrentInsideControl <> panel.Name Then
                    foundFlg = True
                End If

                If panel.HasQuerys() Then
                    If panel.GetQueryControlName() = Me.CurrentControlName Then
                        foundFlg = True
                    End If
                End If

                If Me.CurrentControlName = panel.Name Then
                    foundFlg = True
                End If


                ' Test to make sure the panel is not a grid style or is the current panel
                ' as if it is reflexive we would have a loop
                If Not foundFlg Then
                    handledCandidateList.Add(panel)
                End If
            Next

            Return CType(handledCandidateList.ToArray(GetType(ComponentAttributeGroup)), ComponentAttributeGroup())

        End Function

        ''' <summary>
        ''' Adds each alias column to nq unless nq already has a column with that display name under
        ''' the lookup alias. Each newly added primary-key column gets an implicit foreign key back
        ''' to its source table. addedPKCols may be Nothing; when it is given, each new key column
        ''' is appended to it.
        ''' </summary>
        Friend Shared Sub AddColumnsToQueryDef(ByVal aliasColumnList As ArrayList, ByVal nq As XmlTableDefinition, ByVal addedPKCols As ArrayList)
            ' Maps each upper-cased table alias to the first implicit foreign key name found on
            ' nq's existing columns, so new key columns of that alias reuse the name. Upper-casing
            ' makes alias matching case-insensitive.
            Dim implicitList As New Hashtable(5)
            Dim col As ColumnDefinition
            For Each col In nq.GetColumns
                Dim fks As ArrayList = col.GetForeignKeys(True, ForeignKey.ForeignKeyType.Implicit)
                Dim fk As ForeignKey
                For Each fk In fks
                    'Check to see if the implicit fk hashtable already
                    'contains a foreign key name for this table.
                    If Not implicitList.Contains(StringUtils.InvariantUCase(col.TableAliasName)) Then
                        implicitList.Add(StringUtils.InvariantUCase(col.TableAliasName), fk.Name)
                        Exit For
                    End If
                Next
            Next

            'Adds items returned native to the table's existing Primary Key's status quo
            Dim aliasColumn As AliasColumnDefinition
            For Each aliasColumn In aliasColumnList

                Dim pwiz As PageBuilderWizardDialog = PageBuilderWizardDialog.Instance
                Dim ColLookupTaName As String
                Dim ColLookupTaClass As String

                'Yes, I want to compare the enums here, so this code is left intact.

                'Set the ColumnLookupTableAliasName on col dialog and column lookup TableClassName
                If aliasColumn.TableDef.Type <> TABLETYPES.VIRTUAL _
                    AndAlso pwiz.CurrentWizardType <> PageBuilderWizardDialog.WizardType.CustomQueryWizard Then
                    ' For a non-virtual source outside the custom query wizard, the lookup alias
                    ' is the column's AliasName, or its table name when AliasName is unset.
                    If Not aliasColumn.AliasName = "" Then
                        ColLookupTaName = aliasColumn.AliasName
                        ColLookupTaClass = aliasColumn.TableDef.TableName
                    Else
                        ColLookupTaName = aliasColumn.TableDef.TableName
                        ColLookupTaClass = aliasColumn.TableDef.TableName
                    End If
                Else
                    'Handle Imported/Hand-Coded Query
                    ColLookupTaName = aliasColumn.TableAliasName
                    ColLookupTaClass = aliasColumn.TableClassName
                    ' For virtual sources or the custom query wizard, the lookup alias is
                    ' TableAliasName. It falls back to AliasName when TableAliasName and
                    ' TableClassName both equal OPTIONAL_STRING, or when TableAliasName alone
                    ' does.
                    If aliasColumn.TableAliasName = OPTIONAL_STRING AndAlso aliasColumn.TableClassName = OPTIONAL_STRING Then
                        ColLookupTaName = aliasColumn.AliasName
                        ColLookupTaClass = OPTIONAL_STRING
                    End If
                    If ColLookupTaName = OPTIONAL_STRING AndAlso Not IsNothing(aliasColumn.AliasName) Then
                        ColLookupTaName = aliasColumn.AliasName
                    End If
                End If


                'Lookup column just in case it already exists
                Dim wCol As ColumnDefinition = Nothing
                If Not IsNothing(ColLookupTaName) Then
                    ' An existing column is matched by display name within the lookup alias, so
                    ' the same column under two aliases is added twice, once per alias.
                    wCol = nq.GetColumn(aliasColumn.DisplayName, ColLookupTaName)
                End If

                If wCol Is Nothing Then
                    ' New columns are stored under TableAliasName when it is set, otherwise under
                    ' the source table name.
                    Dim colAliasName As String = aliasColumn.TableDef.TableName
                    If Not aliasColumn.TableAliasName Is Nothing AndAlso aliasColumn.TableAliasName <> OPTIONAL_STRING Then
                        colAliasName = aliasColumn.TableAliasName
                    End If

                    Dim addedCol As ColumnDefinition = nq.AddColumnAsVirtual(colAliasName, aliasColumn.TableDef.TableName, aliasColumn)

                    If aliasColumn.PrimaryKey Then
                        ' The key name is chosen in this order: the implicit key already recorded
                        ' for this alias, VFK_ plus the column's own ForeignKeyName, or VFK_ plus
                        ' alias or table name, an underscore and the display name. For example,
                        ' key column OrderID of table Orders, with no alias and nothing recorded,
                        ' gets VFK_Orders_OrderID.
                        Dim fkName As String = OPTIONAL_STRING
                        If implicitList.Contains(StringUtils.InvariantUCase(colAliasName)) Then
                            fkName = CStr(implicitList(StringUtils.InvariantUCase(colAliasName)))
                        ElseIf aliasColumn.ForeignKeyName <> OPTIONAL_STRING Then
                            fkName = "VFK_" & aliasColumn.ForeignKeyName
                        Else
                            ' Handles the case where one or more the primary key colulmns
                            '  are not included in the select list
                            Dim propName As String
                            If aliasColumn.AliasName <> OPTIONAL_STRING Then
                                propName = aliasColumn.AliasName & "_" & aliasColumn.DisplayName
                            Else
                                propName = aliasColumn.TableDef.TableName & "_" & aliasColumn.DisplayName
                            End If

                            fkName = "VFK_" & propName
                        End If

                        ' The implicit key points from the query column to the column of the same
                        ' name in the source table, including the table owner.
                        addedCol.SetForeignKey(fkName, _
                                                aliasColumn.TableDef.TableName, _
                                                aliasColumn.TableDef.Owner, _
                                                ForeignKey.ForeignKeyType.Implicit, _
                                                aliasColumn.DisplayName, _
                                                aliasColumn.DisplayName)

                        ' Recording the name makes the next key column of this alias, such as the
                        ' second part of a composite key, reuse it.
                        If Not implicitList.Contains(StringUtils.InvariantUCase(colAliasName)) Then
                            implicitList.Add(StringUtils.InvariantUCase(colAliasName), fkName)
                        End If
                        If aliasColumn.PrimaryKey AndAlso Not addedPKCols Is Nothing Then
                            addedPKCols.Add(addedCol)
                        End If
                    End If
                End If
            Next aliasColumn
        End Sub

        ''' <summary>
        ''' Shows the wait cursor while the base load runs, and restores the previous cursor even if
        ''' loading throws.
        ''' </summary>
        Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)
            Dim prevCursor As Cursor = Cursor.Current
            Try
                Cursor.Current = Cursors.WaitCursor
                MyBase.OnLoad(e)
            Finally
                Cursor.Current = prevCursor
            End Try
        End Sub


        Friend Sub SetTableDefinitionAndSchemaManager()
            ' Applies only when exactly one table is selected and no query name is set. That
            ' table's definition becomes the dialog's TableDefinition, and the shared SchemaMgr
            ' replaces the dialog's own schema manager. With one entry, the loop leaves dbTable at
            ' that entry.
            If PageBuilderWizardDialog.Instance.DBTables.Count = 1 AndAlso PageBuilderWizardDialog.Instance.QueryName = OPTIONAL_STRING Then
                Dim dbTable As DatabaseTable
                Dim entry As DictionaryEntry
                For Each entry In PageBuilderWizardDialog.Instance.DBTables
                    dbTable = CType(entry.Value, DatabaseTable)
                Next
                Dim tDef As XmlTableDefinition = PageBuilderBaseWizardStep.GetLinkedOrUnlinkedTableDef(dbTable.TableName, PageBuilderWizardDialog.Instance.CurrentDBConnection)
                If Not tDef Is Nothing Then
                    PageBuilderWizardDialog.Instance.TableDefinition = tDef
                    PageBuilderWizardDialog.Instance.SchemaManager = GalvaVik.Designer.SchemaManagement.Common.SchemaMgr
                End If
            End If
        End Sub


        ''' <summary>
        ''' Derived wizards override this to validate their steps and set e.Cancel, and
        ''' OnFinishClicked stops when it is set. The base only shows a message box and leaves e
        ''' unchanged.
        ''' </summary>
        Protected Overridable Sub ValidateWizardSteps(ByRef e As CancelEventArgs)
            MessageBox.Show(Me, "The PageBuilderBaseWizard.ValidateWizardSteps method must be defined by the derived class.", "Method Definition Missing")
        End Sub

        ''' <summary>
        ''' Overridden to build the wizard's step structures; the base only shows a message box.
        ''' </summary>
        Friend Overridable Sub InitializeWizardStructures()
            MessageBox.Show(Me, "The PageBuilderBaseWizard.InitializeWizardStructures method must be defined by the derived class.", "Method Definition Missing")
        End Sub

        Friend Sub InitializeDBConnections(ByVal tabName As String)
            'This code looks up the connection of the given table in the list of
            'database connections.  If that connection name is found, it is set as
            'the current connection; otherwise, the default connection is set as it.
            Dim defEntry As DatabaseConnection

            'This handles when it's being called from the editing of a page.
            'For non-editing, tabName is always Nothing
            Dim dbConnectionName As String
            ' The linked definition is read only when tabName is given. The connection name it
            ' carries is matched against the full connection list, and the first match becomes
            ' current.
            Dim pbWizard As PageBuilderWizardDialog = PageBuilderWizardDialog.Instance
            Dim tableDef As XmlTableDefinition

            If Not tabName Is Nothing Then
                tableDef = pbWizard.SchemaManager.GetCurrentlyLinkedTableDefinition(tabName)
            End If

            If Not tableDef Is Nothing Then
                dbConnectionName = tableDef.ConnectionName
            End If

            'Get all the database connections.
            Dim dbConnList As New DatabaseConnectionList()
            'Cycle thru all the connections to look for the given connection name...
            For Each defEntry In dbConnList.GetArrayList()
                If defEntry.ConnectionName = dbConnectionName Then
                    'Found it... set it and return
                    pbWizard.CurrentDBConnection = defEntry
                    Return
                End If
            Next

            'We haven't returned at this point so the connection doesn't exist.
            pbWizard.CurrentDBConnection = dbConnList.GetDefault
        End Sub

        ''' <summary>
        ''' Names the query after the page's Layout file without its extension, then appends the
        ''' smallest integer from 1 upward that makes the name unused. For example, Orders.aspx
        ''' gives Orders; if Orders and Orders1 are both taken, it gives Orders2. PageCBF must be
        ''' loaded.
        ''' </summary>
        Friend Function CreateQueryName() As String
            Dim queryPrefix As String = "qry"

            Dim qryNameAttempt As String = queryPrefix
            Dim file As System.IO.FileInfo
            Dim fileName As String

            file = New FileInfo(PageCBF.GetSelfAttribute("Layout", Nothing))
            fileName = file.Name
            fileName = fileName.Substring(0, fileName.IndexOf(file.Extension))

            qryNameAttempt = fileName

            If NewQueryDialog.IsNameInUse(qryNameAttempt, False, Nothing, Nothing, PageBuilderWizardDialog.Instance.DBConnectionList, False, Nothing) Then
                Dim intPostFix As Integer
                intPostFix = 1
                While NewQueryDialog.IsNameInUse(qryNameAttempt & intPostFix.ToString(), False, Nothing, Nothing, PageBuilderWizardDialog.Instance.DBConnectionList, False, Nothing)
                    intPostFix += 1
                End While

                Return qryNameAttempt & intPostFix.ToString()
            End If

            Return qryNameAttempt
        End Function

        ''' <summary>
        ''' Does nothing when there is no MainForm instance.
        ''' </summary>
        Private Sub UpdateStatusBar(ByVal message As String)
            Dim currentMainForm As MainForm = MainForm.Instance
            If Not IsNothing(currentMainForm) Then
                currentMainForm.objMainStatusBar.Text = message
            End If
        End Sub

        ''' <summary>
        ''' Records the visible step, then validates, counting an exception as a cancel. It then
        ''' settles the table definition, saves the connection, links tables and, for multi-table or
        ''' virtual sources outside data-source mode, rebuilds the query. The Finally block restores
        ''' the cursor and clears the status bar on every path, including the early return.
        ''' </summary>
        Protected Overrides Sub OnFinishClicked(ByVal e As System.EventArgs)
            Try
                Me.Cursor = Cursors.WaitCursor
                UpdateStatusBar("Validating panel information...")
                Dim dm As PageBuilderWizardDialog = PageBuilderWizardDialog.Instance

                'Keep track of the current page
                dm.LastWizardStepNameShownToUser = CType(GetCurrentStep(), Control).Name

                Dim theArgs As New CancelEventArgs
                Try
                    ValidateWizardSteps(theArgs)
                Catch ex As Exception
                    PagePropertiesPageUtils.HandleException(ex)
                    theArgs.Cancel = True
                End Try

                If theArgs.Cancel Then
                    UpdateStatusBar(OPTIONAL_STRING)
                    ' Resetting the dialog's DialogResult undoes the OK set on the Finish button,
                    ' so the dialog stays open for corrections.
                    dm.DialogResult = System.Windows.Forms.DialogResult.None
                    Return
                End If

                ' Runs before the branch below because it can replace TableDefinition, whose Type
                ' the branch reads.
                SetTableDefinitionAndSchemaManager()

                dm.SaveNewDatabaseConnection(dm.CurrentDBConnection)

                dm.EnsureAllTablesAreLinked(Nothing)

                ' The query path runs only for dialogs that are not in data-source mode and use
                ' several tables or a virtual table.
                If Not dm.IsDataSource AndAlso (dm.MultipleTablesUsed() OrElse dm.TableDefinition.Type = TABLETYPES.VIRTUAL) Then
                    UpdateStatusBar("Updating custom query...")
                    CreateOrUpdateQuery()
                    'Handle Virtual Table Editing (EMR)
                    If Not IsNothing(CurrentControlCBF) AndAlso Not IsNothing(CurrentControlCBF.Type) AndAlso Not CurrentControlCBF.Type.EndsWith("Filter") Then
                        ' QueryDef is cleared only when the current control exists and its Type
                        ' does not end with Filter; filter components, whose query
                        ' CreateOrUpdateQuery left alone, keep theirs.
                        dm.QueryDef = Nothing
                    End If
                ElseIf dm.IncomingTableWasVirtual AndAlso dm.DBTables.Count = 1 Then

                    Dim entry As DictionaryEntry
                    Dim dbtable As DatabaseTable

                    For Each entry In dm.DBTables
                        dbtable = CType(entry.Value, DatabaseTable)
                    Next entry

                End If

                SaveSizeAndLocation()


            Finally
                Me.Cursor = Cursors.Default
                UpdateStatusBar(OPTIONAL_STRING)
            End Try
        End Sub

        ''' <summary>
        ''' Returns the first key whose ChildTableName equals tableName, or Nothing when none
        ''' matches.
        ''' </summary>
        Private Function GetForeignKey(ByVal tableName As String, ByVal fks As ForeignKey()) As ForeignKey
            Dim fk As ForeignKey
            For Each fk In fks
                If fk.ChildTableName = tableName Then
                    Return fk
                End If
            Next fk
            Return Nothing
        End Function

        Protected Overrides Sub OnCancelClicked(ByVal e As System.EventArgs)
            ' Records the visible step and window placement as Finish does, but runs no validation
            ' or saving.
            Dim dm As PageBuilderWizardDialog = PageBuilderWizardDialog.Instance

            'Keep track of the current page
            dm.LastWizardStepNameShownToUser = CType(GetCurrentStep(), Control).Name
            SaveSizeAndLocation()
        End Sub

        ''' <summary>
        ''' Base has no optional breadcrumbs and returns Nothing, so callers must allow for that.
        ''' </summary>
        Friend Overridable Function GetOptionalStepBreadcrumbs() As ArrayList
            Return Nothing
        End Function

        ''' <summary>
        ''' Adds the breadcrumb only when this wizard has one by that name, so derived wizards can
        ''' list optional steps without checking first.
        ''' </summary>
        Protected Sub AddBreadCrumbIfExisting(ByVal breadcrumbName As String, ByRef aList As ArrayList)
            If Me.BreadCrumbs.ContainsKey(breadcrumbName) Then
                aList.Add(Me.BreadCrumbs(breadcrumbName))
            End If
        End Sub

        Private Sub help_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles helpButton.Click
            ' The help key is a wizard prefix plus the current step's control name in upper case.
            ' For example, a ConfigureWizard on a step control named FieldStep opens
            ' CONFIGWIZFIELDSTEP. Wizards that are neither ConfigureWizard nor CustomQueryWizard
            ' use QUERYWIZ.
            Dim preFix As String = "QUERYWIZ"

            If TypeOf Me Is ConfigureWizard Then
                preFix = "CONFIGWIZ"
            ElseIf TypeOf Me Is CustomQueryWizard Then
                preFix = "CUSTOMQUERYWIZ"
            End If

            HelpMenuHandler.ShowHelp(CurrentStep, preFix & StringUtils.InvariantUCase(CType(CurrentStep, Control).Name))
        End Sub

        ''' <summary>
        ''' For a ConfigureWizard only, enables the search, filter and totals steps according to the
        ''' chosen template and the selected fields, then rewires the Next and Previous chain to
        ''' skip disabled steps.
        ''' </summary>
        Friend Sub EnableTableConfigurationSteps()
            ' Determine if we this wizard has the table configure steps.
            If Not TypeOf Me Is ConfigureWizard Then
                Return
            End If

            Dim template As PanelTemplate = Nothing
            Dim enableSearchFilterSteps As Boolean = True
            Dim enableTotalsSteps As Boolean = True

            If Not IsNothing(_typeStep) Then
                template = DirectCast(_typeStep, ConfigureWizardTypeStep).GetTemplate()
            End If

            ' Without a template all three steps are disabled. Otherwise search and filter follow
            ' the template's search support, and totals follows whether the template is a table
            ' panel.
            If IsNothing(template) Then
                enableSearchFilterSteps = False
                enableTotalsSteps = False
            Else
                enableSearchFilterSteps = template.IsSearchSupported
                enableTotalsSteps = template.IsTablePanel
            End If

            ' Check if there are now any table columns. If not disable the filter, search and totals steps.
            If Not IsNothing(_fieldsStep) AndAlso _fieldsStep.lbRight.Items.Count = 0 Then
                ' An empty right-hand field list overrides the template and disables all three
                ' steps.
                enableSearchFilterSteps = False
                enableTotalsSteps = False
            End If

            ' Disable the filter, search and totals steps if needed.
            Dim bc As TSWizards.BreadCrumb
            ' Both the breadcrumb and the step control are toggled, so BreadCrumbs must hold an
            ' entry for each of these steps that exists.
            If Not IsNothing(_filterStep) Then
                bc = DirectCast(Me.BreadCrumbs(FilterStepName), TSWizards.BreadCrumb)
                bc.SetEnabled(enableSearchFilterSteps)
                _filterStep.Enabled = enableSearchFilterSteps
            End If

            If Not IsNothing(_searchStep) Then
                bc = DirectCast(Me.BreadCrumbs(SearchStepName), TSWizards.BreadCrumb)
                bc.SetEnabled(enableSearchFilterSteps)
                _searchStep.Enabled = enableSearchFilterSteps
            End If

            If Not IsNothing(_totalsStep) Then
                bc = DirectCast(Me.BreadCrumbs(TotalsStepName), TSWizards.BreadCrumb)
                bc.SetEnabled(enableTotalsSteps)
                _totalsStep.Enabled = enableTotalsSteps
            End If

            'Ensure default breadcrumb logic...if filter crumb gets added in, make sure it's after the Search crumb.  If search gets added in, make sure it's after Fields crumb.

            If Not IsNothing(_fieldsStep) Then
                ' The default chain is Fields, Search, Filter, Totals. This block reads the
                ' search, filter and totals steps whenever the fields step exists, so a wizard
                ' with a fields step must create all three.
                _fieldsStep.NextStep = SearchStepName
                _searchStep.PreviousStep = FieldStepName
                _searchStep.NextStep = FilterStepName
                _filterStep.PreviousStep = SearchStepName
                _filterStep.NextStep = TotalsStepName
                _totalsStep.PreviousStep = FilterStepName

                ' Without search and filter, Fields links straight to Totals. Without totals, the
                ' chain ends at Filter, or at Fields when search and filter are off too. For
                ' example, a template with search support but no table panel gives Fields, Search,
                ' Filter, with Filter.NextStep cleared.
                If Not enableSearchFilterSteps Then
                    _fieldsStep.NextStep = TotalsStepName
                    _searchStep.PreviousStep = ""
                    _totalsStep.PreviousStep = FieldStepName
                End If

                If Not enableTotalsSteps Then
                    _totalsStep.PreviousStep = ""
                    If enableSearchFilterSteps Then
                        _filterStep.NextStep = ""
                    Else
                        _fieldsStep.NextStep = ""
                    End If
                End If

                'See if our step is at Fields
                If CurrentStep Is _fieldsStep Then
                    ' On the Fields step, Next is enabled only when some later step is still
                    ' enabled.
                    Me.NextEnabled = enableSearchFilterSteps OrElse enableTotalsSteps
                End If
            End If
        End Sub


    End Class
End Namespace
