' Holds the shared state of the custom-query, query and configuration wizards, along with the
' helpers their steps call to change that state. Each constructor picks one wizard type, builds
' the matching wizard control, docks it in the dialog, publishes itself through the shared
' Instance field and then has the wizard initialize its structures. Steps then read and write the
' selected tables, column definitions, search, filter, sort, required-column and virtual-key lists
' held here. The table and column helpers keep those lists consistent with each other and with the
' query definition. The linking helpers scan and link tables through the schema manager and
' collect internal errors in LinkErrors for display.
#Region "Imports statements"


Imports GalvaVik.Designer
Imports GalvaVik.Designer.Cdf
Imports GalvaVik.Designer.Cdf.Generated
Imports GalvaVik.Designer.Cdf.ComponentDefinitionTypes

Imports GalvaVik.Designer.SchemaManagement
Imports ComponentDefinition = GalvaVik.Designer.Cdf.ComponentDefinition
Imports OpenFileDialog = GalvaVik.Designer.OpenFileDialog
Imports SaveFileDialog = GalvaVik.Designer.SaveFileDialog
Imports BaseClasses.Utils

Imports GalvaVik.DesignerUI.Main

#End Region

Namespace DesignerUI

	Partial Friend Class PageBuilderWizardDialog

#Region "Public Constants"

		''' <summary>
		''' The second and third constructors clear this when the designer database cannot be
		''' reached. They then return before InitializeComponent, so callers should check it before
		''' showing the dialog.
		''' </summary>
		Friend InitializedSuccessfully As Boolean = True
		''' <summary>
		''' The second and third constructors set this to the current time once the database check
		''' passes.
		''' </summary>
		Friend StartTime As DateTime
		Friend EndTime As DateTime

		''' <summary>
		''' The constructor chooses this value. FindColumnDef2, MultipleTablesUsed and
		''' FinalPanelInfo read it to vary their matching and results per wizard.
		''' </summary>
		Private _currentWizardType As WizardType
		''' <summary>
		''' Holds the clone made by the panel constructor, not the definition the caller passed in.
		''' </summary>
		Private _cbf As ComponentDefinition = Nothing
		Private _currentPanelName As String = ""

		Friend Property CurrentWizardType() As WizardType
			Get
				Return _currentWizardType
			End Get
			Set(ByVal value As WizardType)
				_currentWizardType = value
			End Set
		End Property

		Public Property CBF() As ComponentDefinition
			Get
				Return _cbf
			End Get
			Set(ByVal value As ComponentDefinition)
				_cbf = value
			End Set
		End Property

		Public Property CurrentPanelName() As String
			Get
				Return _currentPanelName
			End Get
			Set(ByVal value As String)
				_currentPanelName = value
			End Set
		End Property

#End Region

#Region "Instance Variables used to keep the state of the dialog that needs to be accessed from other classes"

		''' <summary>
		''' Five sort slots, each a column paired with a direction string in the matching Dir field.
		''' They are only stored here.
		''' </summary>
		Private _SortOrder1 As String
		Private _SortOrder1Dir As String
		Private _SortOrder2 As String
		Private _SortOrder2Dir As String
		Private _SortOrder3 As String
		Private _SortOrder3Dir As String
		Private _SortOrder4 As String
		Private _SortOrder4Dir As String
		Private _SortOrder5 As String
		Private _SortOrder5Dir As String
		''' <summary>
		''' RemoveTableName clears this when the table it refers to is removed from the selection.
		''' </summary>
		Private _parentForeignKey As RecordPanelForeignKey
		Private _IsCustomQuery As Boolean

		''' <summary>
		''' Each constructor that gets far enough reassigns this to the newest dialog.
		''' RemoveAllColumnDefsForTable, RemoveTableName and SaveNewDatabaseConnection reach the
		''' dialog through it, as can code elsewhere.
		''' </summary>
		Friend Shared Instance As PageBuilderWizardDialog

		Friend Property SortOrder1() As String
			Get
				Return _SortOrder1
			End Get
			Set(ByVal value As String)
				_SortOrder1 = value
			End Set
		End Property

		Friend Property SortOrder1Dir() As String
			Get
				Return _SortOrder1Dir
			End Get
			Set(ByVal value As String)
				_SortOrder1Dir = value
			End Set
		End Property

		Friend Property SortOrder2() As String
			Get
				Return _SortOrder2
			End Get
			Set(ByVal value As String)
				_SortOrder2 = value
			End Set
		End Property

		Friend Property SortOrder2Dir() As String
			Get
				Return _SortOrder2Dir
			End Get
			Set(ByVal value As String)
				_SortOrder2Dir = value
			End Set
		End Property

		Friend Property SortOrder3() As String
			Get
				Return _SortOrder3
			End Get
			Set(ByVal value As String)
				_SortOrder3 = value
			End Set
		End Property

		Friend Property SortOrder3Dir() As String
			Get
				Return _SortOrder3Dir
			End Get
			Set(ByVal value As String)
				_SortOrder3Dir = value
			End Set
		End Property

		Friend Property SortOrder4() As String
			Get
				Return _SortOrder4
			End Get
			Set(ByVal value As String)
				_SortOrder4 = value
			End Set
		End Property

		Friend Property SortOrder4Dir() As String
			Get
				Return _SortOrder4Dir
			End Get
			Set(ByVal value As String)
				_SortOrder4Dir = value
			End Set
		End Property

		Friend Property SortOrder5() As String
			Get
				Return _SortOrder5
			End Get
			Set(ByVal value As String)
				_SortOrder5 = value
			End Set
		End Property

		Friend Property SortOrder5Dir() As String
			Get
				Return _SortOrder5Dir
			End Get
			Set(ByVal value As String)
				_SortOrder5Dir = value
			End Set
		End Property

		Friend Property ParentForeignKey() As RecordPanelForeignKey
			Get
				Return _parentForeignKey
			End Get
			Set(ByVal value As RecordPanelForeignKey)
				_parentForeignKey = value
			End Set
		End Property

		Friend Property IsCustomQuery() As Boolean
			Get
				Return _IsCustomQuery
			End Get
			Set(ByVal value As Boolean)
				_IsCustomQuery = value
			End Set
		End Property

#End Region

#Region "Instance Variables for the Table Wizard"

		Private _panelList As ToolBoxStyle() = Nothing
		Private _templateList As PanelTemplate() = Nothing
		Private _dbConnectionList As DatabaseConnectionList
		Private _currentDBConnection As BaseClasses.Configuration.DatabaseConnection
		Private _queryDef As QueryDefinition
		Private _cluster As ClusterType
		''' <summary>
		''' Selected tables keyed by alias or name, with DatabaseTable values. AddTableName and
		''' AddAdditionalTableName never overwrite an existing key.
		''' </summary>
		Private _DBtables As New Hashtable()
		''' <summary>
		''' The subset of DBTables added through AddAdditionalTableName. RemoveTableName drops a
		''' name from both maps.
		''' </summary>
		Private _AdditionalDBTables As New Hashtable()
		Private _DBselecTables As DatabaseTable()
		Private _thumbnailPath As String
		Private _isPanelEdited As Boolean = False
		Private _record As PageBuilder.RecordInfo

		Friend Property PanelList() As ToolBoxStyle()
			Get
				Return _panelList
			End Get
			Set(ByVal value As ToolBoxStyle())
				_panelList = value
			End Set
		End Property

		Friend Property TemplateList() As PanelTemplate()
			Get
				Return _templateList
			End Get
			Set(ByVal value As PanelTemplate())
				_templateList = value
			End Set
		End Property

		Friend Property DBConnectionList() As DatabaseConnectionList
			Get
				Return _dbConnectionList
			End Get
			Set(ByVal value As DatabaseConnectionList)
				_dbConnectionList = value
			End Set
		End Property

		Friend Property CurrentDBConnection() As BaseClasses.Configuration.DatabaseConnection
			Get
				Return _currentDBConnection
			End Get
			Set(ByVal value As BaseClasses.Configuration.DatabaseConnection)
				_currentDBConnection = value
			End Set
		End Property

		Friend Property QueryDef() As QueryDefinition
			Get
				Return _queryDef
			End Get
			Set(ByVal value As QueryDefinition)
				_queryDef = value
			End Set
		End Property

		Friend Property Cluster() As ClusterType
			Get
				Return _cluster
			End Get
			Set(ByVal value As ClusterType)
				_cluster = value
			End Set
		End Property

		Friend ReadOnly Property DBTables() As Hashtable
			Get
				Return _DBtables
			End Get
		End Property

		Friend ReadOnly Property AdditionalDBTables() As Hashtable
			Get
				Return _AdditionalDBTables
			End Get
		End Property

		Friend Property DBTablesSelected() As DatabaseTable()
			Get
				Return _DBselecTables
			End Get
			Set(ByVal value As DatabaseTable())
				_DBselecTables = value
			End Set
		End Property

		Friend Property ThumbnailPath() As String
			Get
				Return _thumbnailPath
			End Get
			Set(ByVal value As String)
				_thumbnailPath = value
			End Set
		End Property

		Friend Property IsPanelEdited() As Boolean
			Get
				Return _isPanelEdited
			End Get
			Set(ByVal value As Boolean)
				_isPanelEdited = value
			End Set
		End Property

		Friend ReadOnly Property record() As PageBuilder.RecordInfo
			Get
				Return _record
			End Get
		End Property

#End Region

#Region "Instance Variables for the Form Wizard"

		Private _queryName As String
		Private _topRecords As String = Nothing
		''' <summary>
		''' Selected columns as AliasColumnDefinition objects. Order matters because InsertColumnDef
		''' places new entries relative to an index. It must be assigned before InsertColumnDef or
		''' RemoveAllColumnDefsForTable runs, since both use it without a null check.
		''' </summary>
		Private _columnDefs As ArrayList
		Private _htmlEditor As PageBuilder.HTMLUpdator
		Private _schemaManager As SchemaManager
		Private _tableDefinition As XmlTableDefinition
		Private _incomingTableName As String
		Private _incomingTableWasVirtual As Boolean

		'Link errors
		Private _linkErrors As ArrayList

		''' <summary>
		''' Columns the wizard needs but the user did not pick. Lookups match by table name, or by
		''' TableAliasName when IncomingTableWasVirtual is set.
		''' </summary>
		Private _requiredButUnselectedColumns As ArrayList
		Private _dataSource As String
		Private _dataSourceArg As String
		Private _userOkayedPanelRebuild As Boolean = False
		Private _lastWizardStepNameShownToUser As String
		Private _removeChildTables As Boolean
		''' <summary>
		''' Virtual primary key columns, each flagged by AddVPKColumn and keyed by AliasName when
		''' set, otherwise by table name. It must be assigned before AddVPKColumn or VPKColumnExists
		''' is called.
		''' </summary>
		Private _vpkColumns As ArrayList
		Private _vpksSetByUser As Boolean

		Friend Property QueryName() As String
			Get
				Return _queryName
			End Get
			Set(ByVal value As String)
				_queryName = value
			End Set
		End Property

		Friend Property TopRecords() As String
			Get
				Return _topRecords
			End Get
			Set(ByVal value As String)
				_topRecords = value
			End Set
		End Property

		Friend Property ColumnDefs() As ArrayList
			Get
				Return _columnDefs
			End Get
			Set(ByVal value As ArrayList)
				_columnDefs = value
			End Set
		End Property

		Friend ReadOnly Property HTMLEditor() As PageBuilder.HTMLUpdator
			Get
				Return _htmlEditor
			End Get
		End Property

		Friend Property SchemaManager() As SchemaManager
			Get
				Return _schemaManager
			End Get
			Set(ByVal value As SchemaManager)
				_schemaManager = value
			End Set
		End Property

		Friend Property TableDefinition() As XmlTableDefinition
			Get
				Return _tableDefinition
			End Get
			Set(ByVal value As XmlTableDefinition)
				_tableDefinition = value
			End Set
		End Property

		Friend Property IncomingTableName() As String
			Get
				Return _incomingTableName
			End Get
			Set(ByVal value As String)
				_incomingTableName = value
			End Set
		End Property

		Friend Property IncomingTableWasVirtual() As Boolean
			Get
				Return _incomingTableWasVirtual
			End Get
			Set(ByVal value As Boolean)
				_incomingTableWasVirtual = value
			End Set
		End Property

		''' <summary>
		''' Created on first read, so LogLinkErrors, TablesAreLinkable and EnsureAllTablesAreLinked
		''' can add to or clear it without a null check.
		''' </summary>
		Friend Property LinkErrors() As ArrayList
			Get
				If _linkErrors Is Nothing Then _linkErrors = New ArrayList()
				Return _linkErrors
			End Get
			Set(ByVal value As ArrayList)
				_linkErrors = value
			End Set
		End Property

		Friend Property RequiredButUnselectedColumns() As ArrayList
			Get
				Return _requiredButUnselectedColumns
			End Get
			Set(ByVal value As ArrayList)
				_requiredButUnselectedColumns = value
			End Set
		End Property

		Friend Property DataSource() As String
			Get
				Return _dataSource
			End Get
			Set(ByVal value As String)
				_dataSource = value
			End Set
		End Property

		Friend Property DataSourceArg() As String
			Get
				Return _dataSourceArg
			End Get
			Set(ByVal value As String)
				_dataSourceArg = value
			End Set
		End Property

		Friend Property UserOkayedPanelRebuild() As Boolean
			Get
				Return _userOkayedPanelRebuild
			End Get
			Set(ByVal value As Boolean)
				_userOkayedPanelRebuild = value
			End Set
		End Property

		Friend Property LastWizardStepNameShownToUser() As String
			Get
				Return _lastWizardStepNameShownToUser
			End Get
			Set(ByVal value As String)
				_lastWizardStepNameShownToUser = value
			End Set
		End Property

		Friend Property RemoveChildTables() As Boolean
			Get
				Return _removeChildTables
			End Get
			Set(ByVal value As Boolean)
				_removeChildTables = value
			End Set
		End Property

		Friend Property VPKColumns() As ArrayList
			Get
				Return _vpkColumns
			End Get
			Set(ByVal value As ArrayList)
				_vpkColumns = value
			End Set
		End Property

		Friend Property VPKsSetByUser() As Boolean
			Get
				Return _vpksSetByUser
			End Get
			Set(ByVal value As Boolean)
				_vpksSetByUser = value
			End Set
		End Property

#End Region

#Region "instance variable for the new wizard framework"

		Private _currentWizard As PageBuilderBaseWizard = Nothing
		Private _isDataSource As Boolean = False
		Private _searchList As ArrayList
		Private _searchOperator As String
		Private _searchFilterName As String
		Private _searchTable As String
		Private _searchIsCaseSensitive As Boolean
		Private _filterList As ArrayList
		Private _sortList As ArrayList
		Private _pageTotalsList As ArrayList
		Private _grandTotalsList As ArrayList

		''' <summary>
		''' RemoveTableName sets this whenever a name is removed from either table map.
		''' </summary>
		Friend TablesRemovedOrAdded As Boolean = False

		''' <summary>
		''' Shared by all dialogs, so the size and location saved when one dialog closes are
		''' restored when the next one loads.
		''' </summary>
		Private Shared _sizeLoc As New SizeLocationUtils()

		Friend Property CurrentWizard() As PageBuilderBaseWizard
			Get
				Return _currentWizard
			End Get
			Set(ByVal value As PageBuilderBaseWizard)
				_currentWizard = value
			End Set
		End Property

		Friend Property IsDataSource() As Boolean
			Get
				Return _isDataSource
			End Get
			Set(ByVal value As Boolean)
				_isDataSource = value
			End Set
		End Property

		Friend Property SearchList() As ArrayList
			Get
				Return _searchList
			End Get
			Set(ByVal value As ArrayList)
				_searchList = value
			End Set
		End Property

		Friend Property SearchOperator() As String
			Get
				Return _searchOperator
			End Get
			Set(ByVal value As String)
				_searchOperator = value
			End Set
		End Property

		Friend Property SearchFilterName() As String
			Get
				Return _searchFilterName
			End Get
			Set(ByVal value As String)
				_searchFilterName = value
			End Set
		End Property

		Friend Property SearchTable() As String
			Get
				Return _searchTable
			End Get
			Set(ByVal value As String)
				_searchTable = value
			End Set
		End Property

		Public Property SearchIsCaseSensitive() As Boolean
			Get
				Return _searchIsCaseSensitive
			End Get
			Set(ByVal value As Boolean)
				_searchIsCaseSensitive = value
			End Set
		End Property

		Friend Property FilterList() As ArrayList
			Get
				Return _filterList
			End Get
			Set(ByVal value As ArrayList)
				_filterList = value
			End Set
		End Property

		Friend Property SortList() As ArrayList
			Get
				Return _sortList
			End Get
			Set(ByVal value As ArrayList)
				_sortList = value
			End Set
		End Property

		Friend Property PageTotalsList() As ArrayList
			Get
				Return _pageTotalsList
			End Get
			Set(ByVal value As ArrayList)
				_pageTotalsList = value
			End Set
		End Property

		Friend Property GrandTotalsList() As ArrayList
			Get
				Return _grandTotalsList
			End Get
			Set(ByVal value As ArrayList)
				_grandTotalsList = value
			End Set
		End Property

		''' <summary>
		''' Adds only when the list exists and holds no equal entry. With FilterList unset the call
		''' does nothing. AddSort and AddSearch follow the same rule for their lists.
		''' </summary>
		Friend Sub AddFilter(ByVal fi As FilterObject)
			If Not FilterList Is Nothing AndAlso Not FilterList.Contains(fi) Then
				FilterList.Add(fi)
			End If
		End Sub

		Friend Sub AddSort(ByVal fli As SortObject)
			If Not SortList Is Nothing AndAlso Not SortList.Contains(fli) Then
				SortList.Add(fli)
			End If
		End Sub

		Friend Sub AddSearch(ByVal fieldName As String)
			If Not SearchList Is Nothing AndAlso Not SearchList.Contains(fieldName) Then
				SearchList.Add(fieldName)
			End If
		End Sub

#End Region

#Region "Page builder wizard dialog constructor"

		''' <summary>
		''' Builds the dialog for the custom query wizard. The title gains the query name when one
		''' is given, e.g. "Query Wizard - Q1". InitializeWizardStructures runs last, after
		''' Instance, the wizard type and DBConnectionList are all assigned.
		''' </summary>
		Friend Sub New(ByVal qryName As String, ByVal isEditMode As Boolean, Optional ByVal startingStepName As String = "")
			IsDataSource = False
			InitializeComponent()
			' Set before InitializeWizardStructures runs, so any code that reaches the dialog
			' through Instance during setup finds this one.
			Instance = Me
			CurrentWizardType = WizardType.CustomQueryWizard
			Dim queryWizard As New CustomQueryWizard(isEditMode, startingStepName, qryName)
			_currentWizard = queryWizard
			queryWizard.Dock = DockStyle.Fill
			Me.Controls.Add(queryWizard)
			Text = "Query Wizard"
			If qryName <> "" Then
				Text = Text & " - " & qryName
			End If
			DBConnectionList = New DatabaseConnectionList()
			CurrentWizard.InitializeWizardStructures()
			KeyPreview = True
		End Sub

		''' <summary>
		''' Builds the query wizard for an existing panel. Both the wizard and _cbf work on the
		''' object returned by Clone rather than on the caller's definition. If the designer
		''' database cannot be reached, it returns early with InitializedSuccessfully cleared and no
		''' components built.
		''' </summary>
		Friend Sub New(ByVal startingStepName As String, ByVal currPanelName As String, ByVal cbf As ComponentDefinition, ByVal insideCtrl As String, ByVal insideItemTemplate As Boolean)
			Dim cbfClone As ComponentDefinition = cbf.Clone()
			_cbf = cbfClone
			IsDataSource = False
			SchemaManager = SchemaManagement.Common.SchemaMgr
			If Not MainForm.Instance.CanConnectToDesignerDatabse() Then
				InitializedSuccessfully = False
				Exit Sub
			End If
			StartTime = Now
			_record = Nothing
			_currentPanelName = currPanelName
			_htmlEditor = Nothing
			IsPanelEdited = True
			' A panel counts as a data source when its compositor type is DataSource or when it
			' has at least one join.
			If _cbf.IsCompositorExisting(currPanelName) Then
				If _cbf.GetCompositor(currPanelName, False).Type = "DataSource" Then
					IsDataSource = True
				End If
				If Not IsNothing(_cbf.GetCompositor(currPanelName, False).Joins) AndAlso _cbf.GetCompositor(currPanelName, False).Joins.Length > 0 Then
					IsDataSource = True
				End If
			End If

			Dim panelComp As ComponentAttributeGroup
			Dim panelTag As Parser.Tag
			Dim isTablePanel As Boolean = False
			Dim isWorkflowPanel As Boolean = False
			' Classifies the panel from its markup. A GEN:TABLE tag marks a table panel, and a
			' pagination, search filter or field filter sub tag marks a workflow panel. The first
			' such sub tag ends the scan.
			panelTag = MainForm.Instance.CurrentDesignAndPreviewPage.GetParserTag(currPanelName)
			Dim createDummyComp As Boolean
			Dim wizard As QueryWizard
			If Not IsNothing(panelTag) Then
				If panelTag.Name.ToUpper() = "GEN:TABLE" Then
					isTablePanel = True
				End If
				Dim subTags As Parser.Tag() = MainForm.Instance.CurrentDesignAndPreviewPage.GetSubNodeParserTagByName(panelTag.Identifier, False, False, "")
				For Each subTag As Parser.Tag In subTags
					' Sub tags with an empty name are skipped before the uppercase comparison.
					If subTag.Name <> "" Then
						If subTag.Name.ToUpper() = "GEN:PAGINATION" OrElse subTag.Name.ToUpper() = "GEN:SEARCHFILTER" OrElse subTag.Name.ToUpper() = "GEN:FIELDFILTER" Then
							isWorkflowPanel = True
							Exit For
						End If
					End If
				Next
			End If

			InitializeComponent()
			Instance = Me
			_currentWizardType = WizardType.QueryWizard
			panelComp = Nothing
			createDummyComp = True
			' A compositor that already carries both the PanelStyle and Table attributes is
			' treated as needing no placeholder.
			If cbfClone.IsCompositorExisting(currPanelName) Then
				panelComp = cbfClone.GetCompositor(currPanelName, False)
				If panelComp.IsAttributePresent("PanelStyle") AndAlso panelComp.IsAttributePresent("Table") Then
					createDummyComp = False
				End If
			End If
			createDummyComp = False
			' The placeholder builder is chosen by panel kind: table first, then workflow,
			' otherwise record. The result is stored on the clone together with the inside-control
			' settings.
			If createDummyComp Then
				Dim dummyComp As ComponentAttributeGroup = Nothing
				If isTablePanel Then
					dummyComp = GetDummyTablePanelComp(currPanelName, panelComp)
				ElseIf isWorkflowPanel Then
					dummyComp = GetDummyWorkflowComp(currPanelName, panelComp)
				Else
					dummyComp = GetDummyRecordComp(currPanelName, panelComp)
				End If
				cbfClone.AddOrUpdateCompositor(currPanelName, dummyComp)
				dummyComp.CreateOrUpdateAttribute("InsideControl", insideCtrl)
				dummyComp.CreateOrUpdateAttribute("InsideItemTemplate", insideItemTemplate.ToString())
			End If

			' The wizard is created only after InitializeComponent, so it is added to an already
			' built form.
			wizard = New QueryWizard(startingStepName, currPanelName, cbfClone)
			_currentWizard = wizard
			wizard.Dock = DockStyle.Fill
			Me.Controls.Add(wizard)
			' Restores the saved size only when a width was recorded. Restores the saved position
			' only when its X is positive, switching to manual placement so the form opens there.
			If MainForm.Instance.PageBuilderTableWizardSize.Width > 0 Then
				Me.Size = New Size(MainForm.Instance.PageBuilderTableWizardSize.Width, MainForm.Instance.PageBuilderTableWizardSize.Height)
			End If
			Text = "Query Wizard - " & currPanelName
			If MainForm.Instance.PageBuilderWizardLocation.X > 0 Then
				Me.Location = New Point(MainForm.Instance.PageBuilderWizardLocation.X, MainForm.Instance.PageBuilderWizardLocation.Y)
				StartPosition = FormStartPosition.Manual
			End If
			DBConnectionList = New DatabaseConnectionList()
			CurrentWizard.InitializeWizardStructures()
			KeyPreview = True
		End Sub

		''' <summary>
		''' Builds the configuration wizard for a new panel from the given table, key and grouping.
		''' Any exception goes to HandleException instead of the caller, so the dialog can come back
		''' only partly built.
		''' </summary>
		Friend Sub New(ByVal uniqueNameList As Hashtable, ByVal panelInfo As ReportFormTab.NewPanelInfo, ByVal parentPanelName As String, ByVal fk As ForeignKey, ByVal dbConn As BaseClasses.Configuration.DatabaseConnection, ByVal tabelName As String, ByVal tableCodeName As String, ByVal isrelated As Boolean, ByVal insideControl As String, ByVal insideItemTemplate As Boolean, ByVal panelGroup As ReportFormTab.PanelGroupingType, Optional ByVal listOfFks As ArrayList = Nothing)
			Try
				IsDataSource = False
				If Not MainForm.Instance.CanConnectToDesignerDatabse() Then
					InitializedSuccessfully = False
					Exit Sub
				End If
				StartTime = Now
				_record = Nothing
				_htmlEditor = Nothing
				IsPanelEdited = True
				InitializeComponent()
				Instance = Me
				_currentWizardType = WizardType.ConfigurationWizard
				' Sets the title per grouping. A grouping not listed here leaves Text unchanged.
				Select Case panelGroup
					Case ReportFormTab.PanelGroupingType.DataEntryForms
						Text = "Configuration Wizard - Data Entry Form"
					Case ReportFormTab.PanelGroupingType.Reports
						Text = "Configuration Wizard - Report"
					Case ReportFormTab.PanelGroupingType.Workflow
						Text = "Configuration Wizard - Workflow"
					Case ReportFormTab.PanelGroupingType.ManyToMany
						Text = "Configuration Wizard - Many-to-Many"
				End Select
				Dim wizard As New ConfigureWizard(uniqueNameList, panelInfo, parentPanelName, fk, dbConn, tabelName, tableCodeName, isrelated, insideControl, insideItemTemplate, panelGroup, listOfFks)
				_currentWizard = wizard
				wizard.Dock = DockStyle.Fill
				Me.Controls.Add(wizard)
				If MainForm.Instance.PageBuilderTableWizardSize.Width > 0 Then
					Me.Size = New Size(MainForm.Instance.PageBuilderTableWizardSize.Width, MainForm.Instance.PageBuilderTableWizardSize.Height)
				End If
				If MainForm.Instance.PageBuilderWizardLocation.X > 0 Then
					Me.Location = New Point(MainForm.Instance.PageBuilderWizardLocation.X, MainForm.Instance.PageBuilderWizardLocation.Y)
					StartPosition = FormStartPosition.Manual
				End If
				DBConnectionList = New DatabaseConnectionList()
				CurrentWizard.InitializeWizardStructures()
				KeyPreview = True
			Catch ex As Exception
				PagePropertiesPageUtils.HandleException(ex)
			End Try
		End Sub

		''' <summary>
		''' Fills a table panel compositor, creating one when none is passed. Pagination names drop
		''' "TableControl" from the panel name, so "OrdersTableControl" gives
		''' "OrdersPagination-CurrentPage" and the matching PageSize, TotalItems and TotalPages
		''' names.
		''' </summary>
		Private Function GetDummyTablePanelComp(ByVal panelCtrlName As String, ByVal comp As ComponentAttributeGroup) As ComponentAttributeGroup
			If comp Is Nothing Then
				comp = New ComponentAttributeGroup(panelCtrlName, "Table")
			End If
			comp.CreateOrUpdateAttribute("Type", "Table")
			comp.CreateOrUpdateAttribute("PanelStyle", "ShowTable")
			comp.CreateOrUpdatePassthroughAttribute("InternalUse:DataSource", "TableOrQuery")
			comp.CreateOrUpdatePassthroughAttribute("PaginationCurrentPage", panelCtrlName.Replace("TableControl", "") & "Pagination-CurrentPage")
			comp.CreateOrUpdatePassthroughAttribute("PaginationPageSize", panelCtrlName.Replace("TableControl", "") & "Pagination-PageSize")
			comp.CreateOrUpdatePassthroughAttribute("PaginationTotalItems", panelCtrlName.Replace("TableControl", "") & "Pagination-TotalItems")
			comp.CreateOrUpdatePassthroughAttribute("PaginationTotalPages", panelCtrlName.Replace("TableControl", "") & "Pagination-TotalPages")
			Return comp
		End Function

		''' <summary>
		''' Returns the configuration wizard's panel info after the run. It is Nothing for the other
		''' wizard types or when no wizard exists.
		''' </summary>
		Friend ReadOnly Property FinalPanelInfo() As ReportFormTab.NewPanelInfo
			Get
				If CurrentWizardType = WizardType.ConfigurationWizard AndAlso Not IsNothing(_currentWizard) Then
					Dim configWizard As ConfigureWizard = CType(CurrentWizard, ConfigureWizard)
					Return configWizard._panelInfo
				End If
				Return Nothing
			End Get
		End Property

		''' <summary>
		''' Builds a record compositor for a workflow panel. Pagination names remove "RecordControl"
		''' from the panel name, e.g. "CustRecordControl" gives "CustPagination-PageSize".
		''' </summary>
		Private Function GetDummyWorkflowComp(ByVal panelCtrlName As String, ByVal comp As ComponentAttributeGroup) As ComponentAttributeGroup
			If comp Is Nothing Then
				comp = New ComponentAttributeGroup(panelCtrlName, "Record")
			End If
			comp.CreateOrUpdateAttribute("Type", "Record")
			comp.CreateOrUpdateAttribute("PanelStyle", "SelectShowRec_DTB_Parent")
			comp.CreateOrUpdatePassthroughAttribute("InternalUse:DataSource", "URL")
			comp.CreateOrUpdatePassthroughAttribute("PaginationCurrentPage", panelCtrlName.Replace("RecordControl", "") & "Pagination-CurrentPage")
			comp.CreateOrUpdatePassthroughAttribute("PaginationPageSize", panelCtrlName.Replace("RecordControl", "") & "Pagination-PageSize")
			comp.CreateOrUpdatePassthroughAttribute("PaginationTotalItems", panelCtrlName.Replace("RecordControl", "") & "Pagination-TotalItems")
			comp.CreateOrUpdatePassthroughAttribute("PaginationTotalPages", panelCtrlName.Replace("RecordControl", "") & "Pagination-TotalPages")
			comp.CreateOrUpdatePassthroughAttribute("PanelType", "SelectRecord")
			comp.CreateOrUpdatePassthroughAttribute("VirtualId", "0")
			Return comp
		End Function

		''' <summary>
		''' Builds a record compositor for a plain record panel. It gets the same Type, DataSource
		''' and VirtualId values as the workflow form but no pagination names or PanelType.
		''' </summary>
		Private Function GetDummyRecordComp(ByVal panelCtrlName As String, ByVal comp As ComponentAttributeGroup) As ComponentAttributeGroup
			If comp Is Nothing Then
				comp = New ComponentAttributeGroup(panelCtrlName, "Record")
			End If
			comp.CreateOrUpdateAttribute("Type", "Record")
			comp.CreateOrUpdateAttribute("PanelStyle", "ShowRec_DTB_Parent")
			comp.CreateOrUpdatePassthroughAttribute("InternalUse:DataSource", "URL")
			comp.CreateOrUpdatePassthroughAttribute("VirtualId", "0")
			Return comp
		End Function

#End Region

		''' <summary>
		''' Returns the first column whose table matches and whose calculation equals the one asked
		''' for. A table matches by TableAliasName when that alias equals tableName, otherwise by
		''' TableDef.TableName. The column then has to match UniqueName ignoring case, except that
		''' CountOf accepts any column. Returns Nothing when no entry fits.
		''' </summary>
		Friend Function FindColumnDef(ByVal tableName As String, ByVal columnName As String, ByRef colList As ArrayList, Optional ByVal calculation As SQLOperationType = SQLOperationType.None) As AliasColumnDefinition
			Dim retVal As AliasColumnDefinition
			For Each retVal In colList
				' An alias match falls through to the column test. Otherwise the definition's
				' table name must match, or the entry is skipped.
				If retVal.TableAliasName <> "" AndAlso BaseClasses.Utils.StringUtils.InvariantLCase(retVal.TableAliasName) = BaseClasses.Utils.StringUtils.InvariantLCase(tableName) Then
				ElseIf BaseClasses.Utils.StringUtils.InvariantLCase(retVal.TableDef.TableName) <> BaseClasses.Utils.StringUtils.InvariantLCase(tableName) Then
					GoTo nextcol
				End If
				If retVal.Calculation = calculation Then
					If (retVal.Calculation = SQLOperationType.CountOf _
					OrElse BaseClasses.Utils.StringUtils.InvariantLCase(columnName) = BaseClasses.Utils.StringUtils.InvariantLCase(retVal.UniqueName)) Then
						Return retVal
					End If
				End If
nextcol:
			Next
			Return Nothing
		End Function

		''' <summary>
		''' Tries up to five passes in order and returns the first hit, so earlier passes win. When
		''' tableAlias equals tableName, the alias is treated as empty. Every pass requires an equal
		''' calculation, and CountOf accepts any column of the matched table.
		''' </summary>
		Friend Function FindColumnDef2(ByVal tableName As String, ByVal tableAlias As String, ByVal columnName As String, ByVal columnAliasName As String, ByRef colList As ArrayList, Optional ByVal calculation As SQLOperationType = SQLOperationType.None) As AliasColumnDefinition
			Dim retVal As AliasColumnDefinition
			Dim aliasName As String = tableAlias
			If tableName = tableAlias Then
				aliasName = ""
			End If

			' Pass one requires a matching table name and compares alias-dot-column with
			' UniqueName. With alias "O" and column "Total" the text compared is "O.Total"; with
			' an empty alias it is ".Total".
			For Each retVal In colList
				If BaseClasses.Utils.StringUtils.InvariantLCase(retVal.TableDef.TableName) = BaseClasses.Utils.StringUtils.InvariantLCase(tableName) _
					AndAlso retVal.Calculation = calculation Then
					If (retVal.Calculation = SQLOperationType.CountOf _
					OrElse BaseClasses.Utils.StringUtils.InvariantLCase(aliasName + "." + columnName) = BaseClasses.Utils.StringUtils.InvariantLCase(retVal.UniqueName)) Then
						Return retVal
					End If
				End If
			Next

			' Pass two requires TableAliasName to equal the effective alias and the column to
			' equal DisplayName. Entries without a TableAliasName never match here.
			For Each retVal In colList
				If retVal.TableAliasName <> "" AndAlso BaseClasses.Utils.StringUtils.InvariantLCase(retVal.TableAliasName) = BaseClasses.Utils.StringUtils.InvariantLCase(aliasName) _
					AndAlso retVal.Calculation = calculation Then
					If (retVal.Calculation = SQLOperationType.CountOf _
					OrElse BaseClasses.Utils.StringUtils.InvariantLCase(columnName) = BaseClasses.Utils.StringUtils.InvariantLCase(retVal.DisplayName)) Then
						Return retVal
					End If
				End If
			Next

			' Pass three matches TableAliasName against the alias exactly as passed. It compares
			' the column with alias-dot-DisplayName, which fits names that already carry their
			' alias.
			For Each retVal In colList
				If retVal.TableAliasName <> "" AndAlso BaseClasses.Utils.StringUtils.InvariantLCase(retVal.TableAliasName) = BaseClasses.Utils.StringUtils.InvariantLCase(tableAlias) _
					AndAlso retVal.Calculation = calculation Then
					If (retVal.Calculation = SQLOperationType.CountOf _
					OrElse BaseClasses.Utils.StringUtils.InvariantLCase(columnName) = BaseClasses.Utils.StringUtils.InvariantLCase(retVal.TableAliasName & "." & retVal.DisplayName)) Then
						Return retVal
					End If
				End If
			Next

			' Pass four runs only outside the custom query wizard, and only for a single table or
			' a calculated column. It compares table-dot-column with the entry's table name and
			' DisplayName.
			If (_currentWizardType <> WizardType.CustomQueryWizard) Then
				If (Not MultipleTablesUsed() OrElse calculation <> SQLOperationType.None) Then
					For Each retVal In colList
						If retVal.TableDef.TableName <> "" AndAlso BaseClasses.Utils.StringUtils.InvariantLCase(retVal.TableDef.TableName) = BaseClasses.Utils.StringUtils.InvariantLCase(tableName) _
							AndAlso retVal.Calculation = calculation Then
						   If (retVal.Calculation = SQLOperationType.CountOf _
						   OrElse BaseClasses.Utils.StringUtils.InvariantLCase(tableName & "." & columnName) = BaseClasses.Utils.StringUtils.InvariantLCase(retVal.TableDef.TableName & "." & retVal.DisplayName)) Then
								Return retVal
						   End If
						End If
					Next
				End If
			End If

			' Pass five runs in the configuration wizard only and matches the alias against the
			' definition's real table name.
			If (_currentWizardType = WizardType.ConfigurationWizard) Then
				For Each retVal In colList
					If retVal.TableDef.TableName <> "" AndAlso BaseClasses.Utils.StringUtils.InvariantLCase(retVal.TableDef.TableName) = BaseClasses.Utils.StringUtils.InvariantLCase(tableAlias) _
						AndAlso retVal.Calculation = calculation Then
						If (retVal.Calculation = SQLOperationType.CountOf _
						 OrElse BaseClasses.Utils.StringUtils.InvariantLCase(tableAlias + "." + columnName) = BaseClasses.Utils.StringUtils.InvariantLCase(retVal.TableDef.TableName & "." & retVal.DisplayName)) Then
							Return retVal
						End If
					End If
				Next
			End If

			Return Nothing
		End Function

		''' <summary>
		''' Alias names take priority. A column that matches by display name is returned only when
		''' no entry has that alias and the column itself has no alias. These comparisons are case
		''' sensitive, and an empty input returns Nothing.
		''' </summary>
		Friend Function FindColumnNameOrAlias(ByVal columnNameOrAlias As String, ByRef colList As ArrayList) As AliasColumnDefinition
			Dim retVal As AliasColumnDefinition

			If columnNameOrAlias = "" Then
				Return Nothing
			End If

			'look by aliasname
			For Each retVal In colList
				If retVal.AliasName = columnNameOrAlias Then
					Return retVal
				End If
			Next

			'look by column name
			For Each retVal In colList
				If retVal.AliasName = "" AndAlso retVal.DisplayName = columnNameOrAlias Then
					Return retVal
				End If
			Next

			Return Nothing
		End Function

		''' <summary>
		''' Drops every trace of a table: its search entries, its column definitions with their
		''' search and VPK entries, and its required-but-unselected columns. Lists are rebuilt
		''' instead of being edited while enumerated.
		''' </summary>
		Friend Sub RemoveAllColumnDefsForTable(ByVal tableName As String)
			Dim colDef As AliasColumnDefinition
			Dim SearchColumnName As String = ""
			'Remove Unnecessary Search Criteria
			If (Not Instance.SearchList Is Nothing) Then
				' Collects matches first and removes them afterwards, because removing from an
				' ArrayList inside its own For Each makes the enumerator throw.
				Dim srchCritToDelete As New ArrayList(10)
				Dim o As Object
				For Each o In Instance.SearchList
					SearchColumnName = CType(o, String)
					'Parse table name from search criteria
					If ((PageBuilderBaseWizardStep.GetTableNameFromTableAndFieldName(SearchColumnName)) = tableName) Then
						'Does this search include the definition belonging to the table
						srchCritToDelete.Add(SearchColumnName)
					End If

				Next o

				For Each o In srchCritToDelete
					SearchColumnName = CType(o, String)
					Instance.SearchList.Remove(SearchColumnName)
				Next o
			End If

			Dim newColumnDefs As ArrayList
			newColumnDefs = New ArrayList()

			Dim shouldKeep As Boolean

			For Each colDef In ColumnDefs
				shouldKeep = False
				' An aliased column belongs to the table named by its alias, and other columns
				' belong to their definition's table. So removing "Orders" keeps a column aliased
				' "O2" even when its real table is Orders.
				If colDef.TableAliasName <> "" Then
					If BaseClasses.Utils.StringUtils.InvariantLCase(colDef.TableAliasName) <> BaseClasses.Utils.StringUtils.InvariantLCase(tableName) Then
						shouldKeep = True
					End If
				ElseIf BaseClasses.Utils.StringUtils.InvariantLCase(colDef.TableDef.TableName) <> BaseClasses.Utils.StringUtils.InvariantLCase(tableName) Then
					shouldKeep = True
				End If
				If shouldKeep Then
					newColumnDefs.Add(colDef)
				Else
					'Remove Search List Column
					If (Not SearchList Is Nothing) Then
						SearchList.Remove(PageBuilderBaseWizardStep.CreateTableIdentifier(tableName, colDef.DisplayName))
					End If
					'Remove VPK Column
					If (Not VPKColumns Is Nothing) Then
						RemoveVPKColumn(tableName, colDef.DisplayName)
					End If
				End If
			Next
			ColumnDefs = newColumnDefs

			Dim newRequiredButUnselectedColumns As ArrayList
			newRequiredButUnselectedColumns = New ArrayList()

			' A column whose AliasName is set and differs from tableName is kept. Any other column
			' is dropped when its definition's table is tableName and kept otherwise.
			For Each colDef In RequiredButUnselectedColumns
				If colDef.AliasName <> "" AndAlso BaseClasses.Utils.StringUtils.InvariantLCase(colDef.AliasName) <> BaseClasses.Utils.StringUtils.InvariantLCase(tableName) Then
					'we need to keep this column def
				ElseIf BaseClasses.Utils.StringUtils.InvariantLCase(colDef.TableDef.TableName) = BaseClasses.Utils.StringUtils.InvariantLCase(tableName) Then
					GoTo nextcol
				End If
				'only keep table which is not te parent table
				newRequiredButUnselectedColumns.Add(colDef)
nextcol:
			Next
			RequiredButUnselectedColumns = newRequiredButUnselectedColumns
		End Sub

		'Does the table wizard join multiple tables? This is used to determine if
		'aggregation is used for one table. If more than one tables are used, no
		'aggregation for the slected table.
		Friend Function MultipleTablesUsed() As Boolean
			' The custom query wizard always reports multiple tables, which turns aggregation off
			' for it.
			If _currentWizardType = WizardType.CustomQueryWizard Then Return True
			'No aggregation for a VirtualType
			If Not TableDefinition Is Nothing AndAlso TableDefinition.Type.Equals(Designer.Definition.TABLETYPES.VIRTUAL) Then Return True
			' Before the table step exists, this falls back to the count of selected tables, e.g.
			' two entries in DBTables give True.
			If IsNothing(CurrentWizard._tableStep) Then
				'Because user can select a Join from the Smart tables easily, this should return true if
				'multiple tables are selected OR if a join had been selected. The latter is used only
				'when it is user's first time to use the Options tab. After that, TableStep will handle
				'this special case.
				If Not DBTables Is Nothing AndAlso DBTables.Count > 1 Then Return True
				Return False
			Else
				'Note GetSelectedTableCount will count the Join selected by user on Smart tables.
				Return CurrentWizard._tableStep.GetSelectedTableCount() > 1
			End If
		End Function

		'Add the table to the list of selected tables.
		Friend Sub AddTableName(ByVal tableAlias As String, ByVal dbTable As DatabaseTable)
			' The first entry for an alias wins, and a repeat call leaves the existing table in
			' place. Hashtable.Item returns Nothing for a missing key, so the lookup does not
			' throw.
			If DBTables.Item(tableAlias) Is Nothing Then
				DBTables.Add(tableAlias, dbTable)
			End If
		End Sub

		''' <summary>
		''' Registers the table in both maps, each keyed by name and each keeping its first entry.
		''' </summary>
		Friend Sub AddAdditionalTableName(ByVal tableName As String, ByVal dbTable As DatabaseTable)
			If DBTables.Item(tableName) Is Nothing Then
				DBTables.Add(tableName, dbTable)
			End If
			If AdditionalDBTables.Item(tableName) Is Nothing Then
				AdditionalDBTables.Add(tableName, dbTable)
			End If
		End Sub

		'Remove the table from the list if tables
		'Return true if changes are made, or false if
		'the list has not been changed.
		Friend Function RemoveTableName(ByVal tableName As String) As Boolean
			Dim ret As Boolean = False
			' The table is removed from the additional list. If it is also selected, it is removed
			' from DBTables together with its columns, its query clauses and any parent key that
			' points at it.
			If AdditionalDBTables.ContainsKey(tableName) Then
				TablesRemovedOrAdded = True
				ret = True
				AdditionalDBTables.Remove(tableName)
			End If
			If DBTables.ContainsKey(tableName) Then
				TablesRemovedOrAdded = True

				'We must return true to force validateonexit. Without this,
				'we dont remember that we had deleted this table from
				'PageBuilder.DBTables.
				'It should force the user to go through all screens of the current wizard.
				ret = True

				DBTables.Remove(tableName)

				'Remove selected columns for this table
				RemoveAllColumnDefsForTable(tableName)

				' There are query clauses to trim only once a query definition has been built.
				If (Not Me.QueryDef Is Nothing) Then
					RemoveTableFromQueryDef(tableName)
				End If

				' Clears the parent key in three cases: it is aliased as this table, this table is
				' the child of a parent-child key, or this table is the parent of a key that is
				' not parent-child.
				If Not Instance.ParentForeignKey Is Nothing AndAlso _
					Not Instance.ParentForeignKey.TableAliasName Is Nothing Then
					If (BaseClasses.Utils.StringUtils.InvariantUCase(Instance.ParentForeignKey.TableAliasName).Equals(BaseClasses.Utils.StringUtils.InvariantUCase(tableName)) OrElse _
						(BaseClasses.Utils.StringUtils.InvariantUCase(Instance.ParentForeignKey.FK.ChildTableName).Equals(BaseClasses.Utils.StringUtils.InvariantUCase(tableName)) AndAlso _
						Instance.ParentForeignKey.IsParentChildRelationship)) Then
						Instance.ParentForeignKey = Nothing
					ElseIf (BaseClasses.Utils.StringUtils.InvariantUCase(Instance.ParentForeignKey.TableAliasName).Equals(BaseClasses.Utils.StringUtils.InvariantUCase(tableName)) OrElse _
						(BaseClasses.Utils.StringUtils.InvariantUCase(Instance.ParentForeignKey.FK.ParentTable).Equals(BaseClasses.Utils.StringUtils.InvariantUCase(tableName)) AndAlso _
						Not Instance.ParentForeignKey.IsParentChildRelationship)) Then
						Instance.ParentForeignKey = Nothing
					End If
				End If
			End If

			Return ret
		End Function

		''' <summary>
		''' Removes where clauses that mention the table in their alias or field, or in a
		''' FieldReference operand written as "[table]", matched as case-insensitive substrings.
		''' Positions count from 1 and each is inserted at the front of the list, so removal runs
		''' from highest to lowest and earlier removals cannot shift later ones. Matches at 2 and 4
		''' are removed as 4, then 2.
		''' </summary>
		Private Sub RemoveTableFromQueryDef(ByVal tableName As String)
			Dim de As DictionaryEntry
			Dim listToDelete As New ArrayList()

			Dim whereCount As Integer = 1
			Dim i As Integer
			Dim tableAliasName As String = NamingPolicy.GetTableAliasName(tableName)
			For Each de In QueryDef.whereClauses
				' Because matching uses substrings, a table named "Order" also hits clauses that
				' mention "Orders".
				If BaseClasses.Utils.StringUtils.InvariantLCase(CStr(de.Value("TableAlias"))).IndexOf(BaseClasses.Utils.StringUtils.InvariantLCase(tableName)) > -1 _
				OrElse BaseClasses.Utils.StringUtils.InvariantLCase(CStr(de.Value("Field"))).IndexOf(BaseClasses.Utils.StringUtils.InvariantLCase(tableName)) > -1 _
				OrElse (BaseClasses.Utils.StringUtils.InvariantLCase(de.Value("Operand.Type")) = BaseClasses.Utils.StringUtils.InvariantLCase("FieldReference") _
					AndAlso CStr(BaseClasses.Utils.StringUtils.InvariantLCase(de.Value("Operand.Value"))).IndexOf(BaseClasses.Utils.StringUtils.InvariantLCase("[" & tableName & "]")) > -1) Then
					listToDelete.Insert(0, whereCount)
				End If
				whereCount += 1
			Next
			For Each i In listToDelete
				QueryDef.RemoveWhereClause(i)
			Next
			' When no where clauses remain, the query definition is dropped entirely. Otherwise
			' only the table's alias is removed from it.
			If QueryDef.whereClauses.Count = 0 Then
				QueryDef = Nothing
			Else
				If QueryDef.TableAliasExists(tableName) Then
					QueryDef.RemoveTableAlias(tableName)
				End If
			End If
		End Sub

		'Check if the table is is already selected in the list of selected tables.
		Friend Function TableNameExists(ByVal tableName As String) As Boolean
			' A key that maps to Nothing also counts as absent.
			If DBTables.Item(tableName) Is Nothing Then Return False
			Return True
		End Function

		''' <summary>
		''' Adds a column from a given table definition without checking for duplicates, and ignores
		''' an unknown column name. The new entry goes after position index. With three columns,
		''' index 0 inserts at position 1, while -1 or any index of 2 or more appends.
		''' </summary>
		Friend Sub InsertColumnDef(ByVal tableDef As XmlTableDefinition, ByVal columnName As String, Optional ByVal aliasName As String = "", Optional ByVal index As Integer = -1, Optional ByVal calculation As SQLOperationType = SQLOperationType.None)
			Dim columnalias As AliasColumnDefinition
			If Not IsNothing(tableDef) AndAlso Not IsNothing(columnName) AndAlso Not tableDef Is Nothing Then
				Dim columnDef As ColumnDefinition = tableDef.GetColumnByAnyName(columnName)
				If IsNothing(columnDef) Then
					Exit Sub
				End If
				columnalias = New AliasColumnDefinition(columnDef)
				If aliasName <> "" Then
					columnalias.AliasName = aliasName
				End If
				columnalias.Calculation = calculation
				If index = -1 OrElse index + 1 >= ColumnDefs.Count Then
					'append
					ColumnDefs.Add(columnalias)
				Else
					ColumnDefs.Insert(index + 1, columnalias)
				End If
			End If
		End Sub

		''' <summary>
		''' Returns the existing entry when FindColumnDef2 finds one, so repeated calls do not
		''' duplicate columns. Otherwise it builds and places a new entry. Returns Nothing when the
		''' table or column cannot be resolved.
		''' </summary>
		Friend Function InsertColumnDef(ByVal tableName As String, ByVal columnName As String, Optional ByVal aliasName As String = "", Optional ByVal index As Integer = -1, Optional ByVal calculation As SQLOperationType = SQLOperationType.None, Optional ByVal tableAliasName As String = "") As AliasColumnDefinition
			' A count needs no column, so only the other calculations require both names.
			If Not calculation = SQLOperationType.CountOf Then
				If IsNothing(tableName) OrElse IsNothing(columnName) Then
					Return Nothing
				End If
			End If

			Dim columnAlias As AliasColumnDefinition = FindColumnDef2(tableName, tableAliasName, columnName, aliasName, ColumnDefs, calculation)
			If Not (IsNothing(columnAlias)) Then
				Return columnAlias
			End If

			Dim tableDef As XmlTableDefinition = PageBuilderBaseWizardStep.GetLinkedOrUnlinkedTableDef(tableName, CurrentDBConnection)
			If Not tableDef Is Nothing Then

				' A count is bound to the table's first column. For a virtual table the column
				' gets its alias as a prefix unless it already is that alias or starts with it.
				' Alias "V" with "Amount" gives "V.Amount", while "V.Amount" is left as it is.
				If calculation = SQLOperationType.CountOf Then
					columnName = tableDef.GetColumns(0).UniqueName
				ElseIf (tableDef.Type = Designer.Definition.TABLETYPES.VIRTUAL AndAlso Not tableAliasName = "" AndAlso Not tableAliasName = columnName AndAlso Not columnName.StartsWith(tableAliasName + ".")) Then
					columnName = tableAliasName + "." + columnName
				End If
				Dim columnDef As ColumnDefinition = tableDef.GetColumnByAnyName(columnName)
				If IsNothing(columnDef) Then
					Return Nothing
				End If

				columnAlias = New AliasColumnDefinition(columnDef)
				If aliasName <> "" Then
					columnAlias.AliasName = aliasName
				End If
				columnAlias.Calculation = calculation
				If tableAliasName <> "" Then
					columnAlias.TableAliasName = tableAliasName
				End If
				' An alias equal to the real table name is stored as empty. Columns added here
				' without a distinct alias therefore have an empty TableAliasName and are matched
				' by table name instead.
				If columnAlias.TableAliasName = columnAlias.TableDef.TableName Then
					columnAlias.TableAliasName = ""
				End If
				' Uses the same placement rule as the other overload: after index, or appended
				' when index is -1 or at or past the last position.
				If index = -1 OrElse index + 1 >= ColumnDefs.Count Then
					'append
					ColumnDefs.Add(columnAlias)
				Else
					ColumnDefs.Insert(index + 1, columnAlias)
				End If

				Return columnAlias
			End If

			Return Nothing
		End Function


		''' <summary>
		''' Removes the first entry FindColumnDef matches, plus its search entry. Entries for the
		''' same column with other calculations stay.
		''' </summary>
		Friend Sub RemoveColumnDef(ByVal tablename As String, ByVal columnname As String, ByVal calculation As SQLOperationType)
			Dim columnAlias As AliasColumnDefinition = FindColumnDef(tablename, columnname, ColumnDefs, calculation)
			If Not columnAlias Is Nothing Then
				ColumnDefs.Remove(columnAlias)

				'Remove Search List Column
				If (Not SearchList Is Nothing) Then
					SearchList.Remove(PageBuilderBaseWizardStep.CreateTableIdentifier(tablename, columnname))
				End If
			End If
		End Sub

		''' <summary>
		''' Splits a combined field identifier into table, field and calculation, then removes that
		''' column. An identifier missing a table or a field is ignored.
		''' </summary>
		Friend Sub RemoveColumnDef(ByVal tableField As String)
			Dim operation As SQLOperationType
			Dim tableAlias As String = ""
			Dim fieldName, fieldAlias As String
			'Parse table name from search criteria
			Dim tableName As String = ""
			Dim tableFieldAlias As String = ""
			fieldName = ""
			fieldAlias = ""
			operation = SQLOperationType.None
			PageBuilderBaseWizardStep.ParseFieldIdentifier(tableField, tableAlias, tableName, tableFieldAlias, fieldName, fieldAlias, operation)
			If tableName <> "" AndAlso fieldName <> "" Then
				RemoveColumnDef(tableName, fieldName, operation)
			End If
		End Sub

		''' <summary>
		''' Does nothing when the main form is not available.
		''' </summary>
		Private Sub UpdateStatusBar(ByVal message As String)
			Dim main As MainForm = MainForm.Instance
			If Not IsNothing(main) Then
				main.objMainStatusBar.Text = message
			End If
		End Sub

		''' <summary>
		''' Makes sure every selected table and every named child table is linked before the wizard
		''' uses it. Unlinked tables are scanned first and then linked in one PerformChanges call.
		''' If either step reports internal errors, they are shown and the method returns without
		''' marking tables in use. On success, every table definition involved is marked in use.
		''' </summary>
		Friend Sub EnsureAllTablesAreLinked(ByVal selectedChildNamesList As ArrayList)

			Dim tableDefs As New ArrayList()
			Dim allTables As New ArrayList()

			Dim dbtable As DatabaseTable
			Dim de As DictionaryEntry

			Dim dbServer As String = ""
			Dim dbName As String = ""
			Dim tableName As String = ""
			Dim parentTableNames As String = ""
			Dim tableDef As XmlTableDefinition
			' Each selected table is looked up among the linked definitions. Missing ones are
			' queued for automatic migration and named in the status message.
			For Each de In DBTables
				dbtable = CType(de.Value, DatabaseTable)
				dbServer = dbtable.DatabaseServer
				dbName = dbtable.DatabaseName
				tableName = dbtable.TableName

				'If the table is not linked, we need to link it automatically.
				tableDef = SchemaManagement.Common.SchemaMgr.GetCurrentlyLinkedTableDefinition(CurrentDBConnection.DatabaseServer, dbName, tableName)
				If (tableDef Is Nothing) Then
					If (parentTableNames <> "") Then parentTableNames += ", "
					parentTableNames += tableName
					tableDefs.Add(New TableToManage(tableName, CurrentDBConnection, TableSchemaManager.MigrationAction.Automatic, True))
				Else
					allTables.Add(tableDef)
				End If
			Next
			' Child tables are looked up with the current connection's server and database name.
			If Not selectedChildNamesList Is Nothing Then
				Dim childTblName As String
				For Each childTblName In selectedChildNamesList
					'If the table is not linked, we need to link it automatically.
					tableDef = SchemaManagement.Common.SchemaMgr.GetCurrentlyLinkedTableDefinition(CurrentDBConnection.DatabaseServer, CurrentDBConnection.DatabaseName, childTblName)
					If (tableDef Is Nothing) Then
						If (parentTableNames <> "") Then
							parentTableNames += ", "
						End If
						parentTableNames += childTblName
						tableDefs.Add(New TableToManage(childTblName, CurrentDBConnection, TableSchemaManager.MigrationAction.Automatic, True))
					Else
						allTables.Add(tableDef)
					End If
				Next childTblName
			End If
			' Joins the names for the status message with "and" before the last, so "A, B, C"
			' becomes "A, B and C". A single name has no comma and is shown as is. The +2 skips
			' the comma and its space.
			If parentTableNames <> "" Then
				Dim i As Integer = parentTableNames.LastIndexOf(",")
				If i >= 0 Then
					parentTableNames = parentTableNames.Substring(0, i) & " and " & parentTableNames.Substring(i + 2)
				End If
				UpdateStatusBar("Adding " & parentTableNames & " to this application...")
			End If

			If tableDefs.Count > 0 Then
				' TablesAreLinkable clears LinkErrors and passes only when the scan left the list
				' empty, so any errors counted below come from PerformChanges alone.
				If Not (Me.TablesAreLinkable(tableDefs)) Then
					Exit Sub
				End If

				SchemaManager.UpdateConnectionNames(Me.CurrentDBConnection)

				' Routes status messages into LinkErrors during the change, then detaches the
				' callback in both outcomes.
				SchemaManager.ReportStatusProc = AddressOf Me.LogLinkErrors

				SchemaManager.PerformChanges(tableDefs)

				If LinkErrors.Count > 0 Then
					SchemaManager.ReportStatusProc = Nothing

					Designer.WizardUtils.ShowErrors(Me, "Errors Encountered While Linking Tables", LinkErrors)
					Exit Sub 'An error happened when linking the table. That error must be fixed via the Data Tab. 
				Else
					SchemaManager.ReportStatusProc = Nothing

					Dim _tableToManage As Designer.SchemaManagement.TableToManage
					' Reads back the definitions just linked so they are marked in use with the
					' rest.
					For Each _tableToManage In tableDefs
						tableDef = SchemaManagement.Common.SchemaMgr.GetCurrentlyLinkedTableDefinition(_tableToManage.TableName)
						allTables.Add(tableDef)
					Next _tableToManage
				End If
				tableDef = SchemaManager.GetCurrentlyLinkedTableDefinition(tableName)
				' Fills TableDefinition only when none is set yet.
				If (TableDefinition Is Nothing) Then
					TableDefinition = tableDef
				End If
			End If

			Dim _allTables As Designer.SchemaManagement.XmlTableDefinition
			For Each _allTables In allTables
				XmlTableDefinition.SetInUse(_allTables, Nothing, "", True)
			Next _allTables
		End Sub


		''' <summary>
		''' Shortcut for a single table, passed through the child name list.
		''' </summary>
		Friend Sub EnsureTableAreLinked(ByVal tablename As String)
			Dim tables As New ArrayList()
			tables.Add(tablename)
			EnsureAllTablesAreLinked(tables)
		End Sub

		''' <summary>
		''' Scans the tables with status messages routed into LinkErrors. Returns False after
		''' showing the errors, or True when none were logged. An empty list returns True without
		''' scanning or clearing the list.
		''' </summary>
		Friend Function TablesAreLinkable(ByVal tablesToTest As ArrayList) As Boolean
			If (tablesToTest.Count = 0) Then
				Return True
			End If
			LinkErrors.Clear()

			SchemaManager.ReportStatusProc = AddressOf Me.LogLinkErrors

			SchemaManager.ScanTables(tablesToTest)
			SchemaManager.ReportStatusProc = Nothing

			If (LinkErrors.Count > 0) Then
				Designer.WizardUtils.ShowErrors(Me, "Errors Encountered While Scanning Tables", LinkErrors)
				Return False
			Else
				Return True
			End If
		End Function

		''' <summary>
		''' Acts only while the current connection is the placeholder "&lt;New Connection&gt;". If
		''' no stored connection has the same server and database, the current connection is added.
		''' Otherwise the stored connection's name is copied onto conn.
		''' </summary>
		Friend Sub SaveNewDatabaseConnection(ByVal conn As BaseClasses.Configuration.DatabaseConnection)
			If Instance.CurrentDBConnection.ConnectionName = "<New Connection>" Then
				Dim dbConnList As New DatabaseConnectionList()
				Dim storedConn As BaseClasses.Configuration.DatabaseConnection = dbConnList.Item(conn.DatabaseServer, conn.DatabaseName)
				If storedConn Is Nothing Then
					dbConnList.Add(CurrentDBConnection, "")
				Else
					conn.ConnectionName = storedConn.ConnectionName
				End If
			End If
		End Sub

		''' <summary>
		''' Records internal errors only and ignores every other message type.
		''' </summary>
		Private Sub LogLinkErrors(ByVal message As Designer.SchemaManagement.StatusMessage)
			If message.Type = Designer.SchemaManagement.StatusMessage.MessageType.InternalError Then
				LinkErrors.Add(message.Message)
			End If
		End Sub

		''' <summary>
		''' Matches table and field ignoring case. When the incoming table was virtual, the table is
		''' compared with the column's alias instead of its definition's table name.
		''' </summary>
		Friend Function RequiredButUnselectedColumnExists(ByVal tableName As String, ByVal fieldName As String) As Boolean
			Dim colDef As AliasColumnDefinition
			Dim checkTableName As String
			For Each colDef In RequiredButUnselectedColumns
				checkTableName = colDef.TableDef.TableName
				If IncomingTableWasVirtual Then
					checkTableName = colDef.TableAliasName
				End If
				If BaseClasses.Utils.StringUtils.InvariantLCase(checkTableName) = BaseClasses.Utils.StringUtils.InvariantLCase(tableName) _
				AndAlso BaseClasses.Utils.StringUtils.InvariantLCase(colDef.DisplayName) = BaseClasses.Utils.StringUtils.InvariantLCase(fieldName) Then
					Return True
				End If
			Next
			Return False
		End Function

		''' <summary>
		''' Checks twice, first with the names given and then with the resolved definition's table
		''' and display name. A column reached through another name of the same field is therefore
		''' not added again.
		''' </summary>
		Friend Sub AddRequiredButUnselectedColumn(ByVal tablename As String, ByVal fieldname As String, Optional ByVal aliasName As String = "")
			'dont' add it to the list if it exists
			If RequiredButUnselectedColumnExists(tablename, fieldname) = False Then
				Dim childTableDef As XmlTableDefinition
				childTableDef = PageBuilderBaseWizardStep.GetLinkedOrUnlinkedTableDef(tablename, Me.CurrentDBConnection)
				If Not childTableDef Is Nothing Then
					Dim newColDef As New AliasColumnDefinition(childTableDef.GetColumnByAnyName(fieldname))
					If aliasName <> "" Then
						newColDef.AliasName = aliasName
					End If
					If Not RequiredButUnselectedColumnExists(newColDef.TableDef.TableName, newColDef.DisplayName) Then
						RequiredButUnselectedColumns.Add(newColDef)
					End If
				End If
			End If
		End Sub

		''' <summary>
		''' Rebuilds the list without entries whose table key and display name both match. The table
		''' key is AliasName when set, otherwise the table name. Remaining entries keep their order.
		''' </summary>
		Friend Sub RemoveRequiredButUnselectedColumn(ByVal tablename As String, ByVal fieldname As String)
			Dim newColList As New ArrayList()
			Dim colDef As AliasColumnDefinition
			Dim tblname As String

			For Each colDef In RequiredButUnselectedColumns
				If colDef.AliasName <> "" Then
					tblname = colDef.AliasName
				Else
					tblname = colDef.TableDef.TableName
				End If
				If BaseClasses.Utils.StringUtils.InvariantLCase(tblname) = BaseClasses.Utils.StringUtils.InvariantLCase(tablename) _
				AndAlso BaseClasses.Utils.StringUtils.InvariantLCase(colDef.DisplayName) = BaseClasses.Utils.StringUtils.InvariantLCase(fieldname) Then
					'Dont keep this one
				Else
					newColList.Add(colDef)
				End If
			Next

			RequiredButUnselectedColumns = newColList
		End Sub

		''' <summary>
		''' An alias, when given and not blank, becomes the key checked for duplicates, while the
		''' column is still read from the real table. The new entry is marked as both a primary key
		''' and a user-set virtual primary key.
		''' </summary>
		Friend Sub AddVPKColumn(ByVal tablename As String, ByVal fieldname As String, Optional ByVal aliasName As String = "")
			Dim newColDefTblName As String = tablename
			If Not (aliasName Is Nothing) AndAlso aliasName.Trim() <> "" Then
				newColDefTblName = aliasName
			End If
			If VPKColumnExists(newColDefTblName, fieldname) = False Then
				Dim childTableDef As XmlTableDefinition = PageBuilderBaseWizardStep.GetLinkedOrUnlinkedTableDef(tablename, Me.CurrentDBConnection)
				If Not childTableDef Is Nothing Then
					Dim newColDef As New AliasColumnDefinition(childTableDef.GetColumnByAnyName(fieldname))
					If aliasName <> "" Then
						newColDef.AliasName = aliasName
					End If
					newColDef.PrimaryKey = True
					newColDef.VirtualPrimayKey(XmlDefinition.DataSources.User) = True
					VPKColumns.Add(newColDef)
				End If
			End If
		End Sub

		''' <summary>
		''' The key is AliasName when set, otherwise the definition's table name. The comparison
		''' ignores case.
		''' </summary>
		Friend Function VPKColumnExists(ByVal tableName As String, ByVal fieldName As String) As Boolean
			Dim colDef As AliasColumnDefinition
			For Each colDef In VPKColumns
				Dim colTblName As String
				If colDef.AliasName <> "" Then
					colTblName = colDef.AliasName
				Else
					colTblName = colDef.TableDef.TableName
				End If
				If BaseClasses.Utils.StringUtils.InvariantLCase(colTblName) = BaseClasses.Utils.StringUtils.InvariantLCase(tableName) _
				AndAlso BaseClasses.Utils.StringUtils.InvariantLCase(colDef.DisplayName) = BaseClasses.Utils.StringUtils.InvariantLCase(fieldName) Then
					Return True
				End If
			Next
			Return False
		End Function

		''' <summary>
		''' Builds a new list so the old one is never changed while it is being enumerated. Entries
		''' that do not match keep their order.
		''' </summary>
		Friend Sub RemoveVPKColumn(ByVal tablename As String, ByVal fieldname As String)
			Dim newColList As New ArrayList()
			Dim colDef As AliasColumnDefinition
			Dim tblname As String
			For Each colDef In VPKColumns
				If colDef.AliasName <> "" Then
					tblname = colDef.AliasName
				Else
					tblname = colDef.TableDef.TableName
				End If
				If Not (BaseClasses.Utils.StringUtils.InvariantLCase(tblname) = BaseClasses.Utils.StringUtils.InvariantLCase(tablename) _
				AndAlso BaseClasses.Utils.StringUtils.InvariantLCase(colDef.DisplayName) = BaseClasses.Utils.StringUtils.InvariantLCase(fieldname)) Then
					newColList.Add(colDef)
				End If
			Next
			VPKColumns = newColList
		End Sub

#Region "Backup the Dev Db Info in the session state vars. This will help the Table Wizard remember the current DB server and Db name after every postback."

		''' <summary>
		''' Stores nothing when no connection is selected.
		''' </summary>
		Friend Sub SetDBSessionVars()
			If Me.CurrentDBConnection Is Nothing = False Then
				SessionState.Item("APP_WIZARD_SERVER") = Me.CurrentDBConnection.DatabaseServer
				SessionState.Item("APP_WIZARD_DATABASE") = Me.CurrentDBConnection.DatabaseName
			End If
		End Sub

#End Region

		''' <summary>
		''' Returns True without asking once the session holds YES from an earlier "always
		''' overwrite" choice. Otherwise it shows the confirmation dialog, narrowed by 80 pixels
		''' with both buttons moved 40 pixels left. It returns True only on OK, and a ticked box
		''' then stores YES for later calls.
		''' </summary>
		Friend Function ConfirmRebuildingPanel() As Boolean
			Dim currVal As String = CType(SessionState.Item("APP_WIZARD_ASK_OVERWRITE_PANELS"), String)
			If StringUtils.InvariantUCase(currVal).Equals(StringUtils.InvariantUCase("YES")) Then
				'yes to all is selected
				Return True
			End If
			Dim msg As String
			msg = ""
			msg = "The panel layout will be rebuilt, replacing any layout customizations " + vbNewLine + "that were made on the Design tab.  Proceed?"
			Dim dlg As OverwriteLayoutDlg = New OverwriteLayoutDlg()
			dlg.Text = "Confirm Panel Overwrite"
			dlg.lblErrorMessage.Text = msg
			dlg.lblErrorMessage.Location = New System.Drawing.Point(dlg.lblErrorMessage.Location.X, dlg.lblErrorMessage.Location.Y - 0)

			dlg.lblErrorMessage.Size = New System.Drawing.Size(dlg.lblErrorMessage.Size.Width, dlg.lblErrorMessage.Size.Height + 0)

			dlg.cbxAlwaysOverwrite.Location = New System.Drawing.Point(dlg.cbxAlwaysOverwrite.Location.X, dlg.cbxAlwaysOverwrite.Location.Y + 0)

			dlg.btnNo.Location = New System.Drawing.Point(dlg.btnNo.Location.X - 40, dlg.btnNo.Location.Y + 0)

			dlg.btnYes.Location = New System.Drawing.Point(dlg.btnYes.Location.X - 40, dlg.btnYes.Location.Y + 0)

			dlg.Size = New System.Drawing.Size(dlg.Size.Width - 80, dlg.Size.Height + 0)

			' Passing this form as owner keeps the prompt modal over the wizard.
			Dim res As DialogResult = dlg.ShowDialog(Me)
			If res = DialogResult.OK Then
				If dlg.cbxAlwaysOverwrite.Checked Then
					SessionState.Item("APP_WIZARD_ASK_OVERWRITE_PANELS") = "YES"
				End If
				Return True
			Else
				Return False
			End If
		End Function

#Region "Page builder wizard dialog events"

		''' <summary>
		''' Clears the main form's open-dialog flag and records this dialog's size and location for
		''' the next one.
		''' </summary>
		Private Sub PageBuilderWizardDialog_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
			MainForm.DialogIsOpen = False
			_sizeLoc.SetValues(Me)
		End Sub

		''' <summary>
		''' Applies the saved size, lets the shared helper set up the form's layout, and flags the
		''' dialog as open.
		''' </summary>
		Private Sub PageBuilderWizardDialog_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
			If MainForm.Instance.PageBuilderTableWizardSize.Width > 0 Then
				Me.Size = New Size(MainForm.Instance.PageBuilderTableWizardSize.Width, MainForm.Instance.PageBuilderTableWizardSize.Height)
			End If
			_sizeLoc.InitializeForm(Me)
			MainForm.DialogIsOpen = True
		End Sub

		''' <summary>
		''' Hiding the dialog turns bold display of non-default property values back on. Showing it
		''' moves the wizard to its selected step. Errors go to HandleException.
		''' </summary>
		Private Sub PageBuilderWizardDialog_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.VisibleChanged
			Try
				If Me.Visible = False Then
					Designer.PropertyBag.DisplayBoldForNonDefaultValue = True
					Exit Sub
				End If
				If Not IsNothing(_currentWizard) Then
					_currentWizard.JumpToSelectedStep()
				End If
			Catch ex As Exception
				PagePropertiesPageUtils.HandleException(ex)
			End Try
		End Sub

#End Region

#Region "Disable F1 Key"

		''' <summary>
		''' A bare F1, without Shift, Control or Alt, presses the current wizard's help button.
		''' KeyPreview, set by the constructors, lets the form see the key before the focused
		''' control does.
		''' </summary>
		Private Sub Dialog_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
			If e.KeyData = Keys.F1 AndAlso Not e.Shift AndAlso Not e.Control AndAlso Not e.Alt Then
				_currentWizard.helpButton.PerformClick()
			End If
		End Sub

#End Region

		<System.Reflection.Obfuscation(Exclude:=True, ApplyToMembers:=True)> _
		Friend Enum WizardType As Integer
			''' <summary>
			''' Each value has a fixed integer; CurrentWizardType holds one of them.
			''' </summary>
			CustomQueryWizard = 0
			QueryWizard = 1
			ConfigurationWizard = 2
		End Enum

	End Class

End Namespace
