Imports System.ComponentModel
Imports GalvaVik.Designer
Imports GalvaVik.Designer.SchemaManagement
Imports GalvaVik.DesignerUI.Main
Imports XmlTableDefinition = GalvaVik.Designer.SchemaManagement.XmlTableDefinition
Imports ForeignKey = GalvaVik.Designer.SchemaManagement.ForeignKey

Namespace DesignerUI

    ''' <summary>
    ''' The Configuration Wizard of a panel dropped on a page: the user picks the panel type, its
    ''' style, the fields, search, filters and totals of the one table, and the wizard keeps the
    ''' page definition holding that panel. The caller reads PageDef and _panelInfo when the dialog
    ''' closes with OK.
    ''' </summary>
    Partial Friend Class ConfigureWizard
        Inherits PageBuilderBaseWizard

        Friend _panelInfo As ReportFormTab.NewPanelInfo
        Friend _tableName As String
        Friend _tableCodeName As String
        Friend _parentPanelName As String
        Friend _foreignKey As ForeignKey
        Friend _isRelated As Boolean
        Friend _listOfFks As ArrayList
        Private _uniqueNameList As Hashtable
        Private _dbConn As BaseClasses.Configuration.DatabaseConnection
        Private _insideControl As String
        Private _insideItemTemplate As Boolean
        Private _panelGroup As ReportFormTab.PanelGroupingType
        Private _pageDef As PageDefinition

        ''' <summary>
        ''' The names already used on the page are shared with the page definition, so every name
        ''' the steps ask for is unique on the page and reserved in the caller's list.
        ''' </summary>
        Friend Sub New(ByVal uniqueNameList As Hashtable, ByVal panelInfo As ReportFormTab.NewPanelInfo, ByVal parentPanelName As String, ByVal fk As ForeignKey, ByVal dbConn As BaseClasses.Configuration.DatabaseConnection, ByVal tableName As String, ByVal tableCodeName As String, ByVal isRelated As Boolean, ByVal insideControl As String, ByVal insideItemTemplate As Boolean, ByVal panelGroup As ReportFormTab.PanelGroupingType, Optional ByVal listOfFks As ArrayList = Nothing)
            MyBase.New(False)
            _uniqueNameList = uniqueNameList
            _panelInfo = panelInfo
            _parentPanelName = parentPanelName
            _foreignKey = fk
            _dbConn = dbConn
            _tableName = tableName
            _tableCodeName = tableCodeName
            _isRelated = isRelated
            _insideControl = insideControl
            _insideItemTemplate = insideItemTemplate
            _panelGroup = panelGroup
            _listOfFks = listOfFks
            CurrentPanelName = panelInfo.name

            _pageDef = New PageDefinition()
            _pageDef.SetUniqueNameList(_uniqueNameList)

            FirstStepName = TypeStepName
            _startingStepName = TypeStepName
            AddHandler LoadSteps, AddressOf OnLoadSteps
            If finish.Text = "Finish" Then
                finish.Text = "&Finish"
            End If
        End Sub

        Friend ReadOnly Property PanelGroup() As ReportFormTab.PanelGroupingType
            Get
                Return _panelGroup
            End Get
        End Property

        ''' <summary>
        ''' The page definition holding the configured panel.
        ''' </summary>
        Friend ReadOnly Property PageDef() As PageDefinition
            Get
                Return _pageDef
            End Get
        End Property

        ''' <summary>
        ''' The panel style picked in the type step; the style step reads its options from it.
        ''' </summary>
        Friend Property CurrentPanelStyle() As String

        Friend Property CurrentPanelName() As String

        ''' <summary>
        ''' The panel being configured, made by InitializePageDef. Nothing until a style is picked.
        ''' </summary>
        Friend Property CurrentPanelControl() As PanelControl

        Friend Property CurrentFieldDirection() As PageDefinitionPopulator.FieldDirection

        Friend Overrides ReadOnly Property CurrentPanelType() As String
            Get
                If CurrentPanelControl Is Nothing Then Return ""
                Return CurrentPanelControl.PanelType
            End Get
        End Property

        Friend Overrides ReadOnly Property CurrentInsideControl() As String
            Get
                Return _insideControl
            End Get
        End Property

        ''' <summary>
        ''' A name not yet used on the page, made from the given one. With updateMD the name is
        ''' reserved, so the next call gets another.
        ''' </summary>
        Friend Function GetUniqueName(ByVal name As String, ByVal updateMD As Boolean) As String
            Return _pageDef.GetUniqueName(name, updateMD)
        End Function

        Friend Function GetCurrentPanelPrototype() As PanelControl
            Return PageBuilder.PageUtils.GetPanelProtoTypeForStyle(CurrentPanelStyle)
        End Function

        ''' <summary>
        ''' Starts a new page definition with one panel made from the prototype of the current
        ''' style, named as the dropped panel and placed where it was dropped. The steps fill in its
        ''' fields, buttons, search, filters and totals.
        ''' </summary>
        Friend Sub InitializePageDef()
            _pageDef = New PageDefinition()
            _pageDef.SetUniqueNameList(_uniqueNameList)
            Dim prototype As PanelControl = GetCurrentPanelPrototype()
            Dim panel As New PanelControl()
            If prototype IsNot Nothing Then
                panel.PanelType = prototype.PanelType
                panel.StyleName = prototype.StyleName
                panel.XSLTemplateName = prototype.XSLTemplateName
                panel.DeviceSize = prototype.DeviceSize
                panel.PanelStyle = prototype.PanelStyle
                panel.HasColumnHeaders = prototype.HasColumnHeaders
            End If
            panel.Name = _panelInfo.name
            panel.TableName = _tableName
            panel.InsideControl = _insideControl
            panel.InsideItemTemplate = _insideItemTemplate
            ' A related (parent) or child table's panel keeps its key to the panel it is dropped on, as the page builder's related panels do.
            If _foreignKey IsNot Nothing Then
                panel.RemoveParent()
                For Each col As ForeignKeyColumn In _foreignKey.Columns
                    panel.SetQuery(QueryContentTypeType.TableField, _tableName, If(_isRelated, col.ParentName, col.Name), QueryContentTypeType.Control, _parentPanelName, If(_isRelated, col.Name, col.ParentName), _foreignKey.Name)
                Next
            End If
            _pageDef.Panels = New PanelControl() {panel}
            CurrentPanelControl = panel
            InitializePageSort()
        End Sub

        ''' <summary>
        ''' Columns of a panel with column headers can be sorted by their headers, under a sort
        ''' label unique on the page; without headers the panel has no sortable columns.
        ''' </summary>
        Friend Sub InitializePageSort()
            If CurrentPanelControl Is Nothing Then Return
            CurrentPanelControl.HasSortableColumn = CurrentPanelControl.HasColumnHeaders
            If CurrentPanelControl.HasSortableColumn AndAlso String.IsNullOrEmpty(CurrentPanelControl.SortByLabelName) Then
                CurrentPanelControl.SortByLabelName = GetUniqueName("SortByLabel", True)
            End If
        End Sub

        ''' <summary>
        ''' The wizard works on the dropped panel's table alone, on the connection it was dropped
        ''' from (or the table's own connection when none was given).
        ''' </summary>
        Friend Overrides Sub InitializeWizardStructures()
            Dim dlg As PageBuilderWizardDialog = PageBuilderWizardDialog.Instance
            If _dbConn IsNot Nothing Then
                dlg.CurrentDBConnection = _dbConn
            Else
                InitializeDBConnections(_tableName)
            End If
            dlg.DBTables.Clear()
            dlg.AdditionalDBTables.Clear()
            ' The steps' choices start empty for the table (each style chosen starts them again).
            dlg.ColumnDefs = New ArrayList()
            dlg.VPKColumns = New ArrayList()
            dlg.RequiredButUnselectedColumns = New ArrayList()
            dlg.SearchList = New ArrayList()
            dlg.FilterList = New ArrayList()
            dlg.SortList = New ArrayList()
            dlg.PageTotalsList = New ArrayList()
            dlg.GrandTotalsList = New ArrayList()
            dlg.IncomingTableName = _tableName
            Dim tableDef As XmlTableDefinition = GetLinkedOrUnlinkedTableDef(_tableName, dlg.CurrentDBConnection)
            If tableDef Is Nothing Then Return
            dlg.TableDefinition = tableDef
            Dim dbTable As New DatabaseTable(tableDef.Connection.DatabaseServer, tableDef.Connection.DatabaseServerDisplayName, tableDef.Connection.DatabaseName, tableDef.TableName, tableDef.TableName, tableDef.Type)
            dlg.AddTableName(dbTable.TableAlias, dbTable)
        End Sub

        ''' <summary>
        ''' Steps run type, style, fields, search, filters, totals, finish; each is created once.
        ''' </summary>
        Friend Sub OnLoadSteps(ByVal sender As Object, ByVal e As EventArgs)
            PageBuilderWizardDialog.Instance.AcceptButton = [next]
            PageBuilderWizardDialog.Instance.CancelButton = cancel

            Dim prevStep As PageBuilderBaseWizardStep = Nothing
            If _typeStep Is Nothing Then
                _typeStep = New ConfigureWizardTypeStep()
                prevStep = LinkStep(TypeStepName, _typeStep, "TableSelection.gif", "TableSelectionDisabled.gif", "Panel Type", prevStep)
            End If
            If _styleStep Is Nothing Then
                _styleStep = New ConfigureWizardStyleStep()
                prevStep = LinkStep(StyleStepName, _styleStep, "ThemeSelection.gif", "ThemeSelectionDisabled.gif", "Panel Style", prevStep)
            End If
            If _fieldsStep Is Nothing Then
                _fieldsStep = New ConfigureWizardFieldStep()
                prevStep = LinkStep(FieldStepName, _fieldsStep, "fields.gif", "fieldsDisabled.gif", "Fields", prevStep)
            End If
            If _searchStep Is Nothing Then
                _searchStep = New ConfigureWizardSearchStep()
                prevStep = LinkStep(SearchStepName, _searchStep, "find.png", "findDisabled.jpg", "Search", prevStep)
            End If
            If _filterStep Is Nothing Then
                _filterStep = New ConfigureWizardFilterStep()
                prevStep = LinkStep(FilterStepName, _filterStep, "funnel.png", "funnelDisabled.jpg", "Filters", prevStep)
            End If
            If _totalsStep Is Nothing Then
                _totalsStep = New ConfigureWizardTotalsStep()
                prevStep = LinkStep(TotalsStepName, _totalsStep, "tablewizard_totals.png", "tablewizard_totalsDisabled.jpg", "Totals", prevStep)
            End If
            If _finishStep Is Nothing Then
                _finishStep = New QueryFinishStep()
                prevStep = LinkStep(FinishStepName, _finishStep, "FinishStep.gif", "FinishStepDisabled.gif", "Finish", prevStep)
            End If
            If prevStep IsNot Nothing Then
                prevStep.NextStep = ""
                prevStep.IsFinish = True
            End If
        End Sub

        ''' <summary>
        ''' Adds a step behind the previous one, with the images the other page builder wizards use.
        ''' </summary>
        Private Function LinkStep(ByVal stepName As String, ByVal wizardStep As PageBuilderBaseWizardStep, ByVal imageFile As String, ByVal disabledImageFile As String, ByVal crumbText As String, ByVal prevStep As PageBuilderBaseWizardStep) As PageBuilderBaseWizardStep
            wizardStep.Name = stepName
            AddStep(stepName, wizardStep, MainForm.LoadImageResource(imageFile), MainForm.LoadImageResource(disabledImageFile), crumbText, False)
            If prevStep IsNot Nothing Then
                prevStep.NextStep = stepName
                wizardStep.PreviousStep = prevStep.Name
            Else
                wizardStep.PreviousStep = ""
            End If
            Return wizardStep
        End Function

        ''' <summary>
        ''' The first step that fails stops the check and is shown.
        ''' </summary>
        Protected Overrides Sub ValidateWizardSteps(ByRef e As CancelEventArgs)
            Dim wizardSteps() As PageBuilderBaseWizardStep = New PageBuilderBaseWizardStep() {_typeStep, _styleStep, _fieldsStep, _searchStep, _filterStep, _totalsStep}
            For Each wizardStep As PageBuilderBaseWizardStep In wizardSteps
                If wizardStep Is Nothing Then Continue For
                wizardStep.OnValidateStep(e)
                If e.Cancel Then
                    JumpToStep(wizardStep)
                    Exit For
                End If
            Next
        End Sub

    End Class

End Namespace
