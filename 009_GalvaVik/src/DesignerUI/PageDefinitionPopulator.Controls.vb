Imports GalvaVik.Designer
Imports GalvaVik.Designer.Cdf.Constants
Imports GalvaVik.Designer.SchemaManagement
Imports BaseClasses.Utils

Namespace DesignerUI
Partial Friend Class PageDefinitionPopulator

#Region " Page level "

    ''' <summary>
    ''' The page starts as a copy of the prototype's page-level settings (self, header, footer,
    ''' menus). It takes the name and layout of its destination page, the table's UI name where the
    ''' prototype's texts hold {TABLE_NAME}, and the application's shared header and footer.
    ''' </summary>
    Private Shared Sub PopulateSelfControl()
        PageDef.Initialise(PageDefPrototype)
        Dim tableUIName As String = CommonUtils.ConvertDBNameToUIName(TableDef.TableName, True)
        With PageDef.Self
            .Name = PreDefPageProps.DestinationLayoutPageName
            .GenerateDirectory = PreDefPageProps.DestinationDirectory
            .Layout = PreDefPageProps.DestinationDirectory & "\" & PreDefPageProps.DestinationLayoutPageName & ".html"
            .Title = PageDef.ReplaceTableName(.Title, tableUIName)
            .PageTitle = PageDef.ReplaceTableName(.PageTitle, tableUIName)
            .DisplayName = PageDef.ReplaceTableName(.DisplayName, tableUIName)
            .Description = PageDef.ReplaceTableName(.Description, tableUIName)
            .MasterLayout = AppInfoSettings.Current.GetOptionString("DefaultMasterPage", Nothing, .MasterLayout, DeviceSizeEnum.Large)
        End With
        If PageDef.Header IsNot Nothing Then PageDef.Header.Layout = ComponentHeaderLayout
        If PageDef.Footer IsNot Nothing Then PageDef.Footer.Layout = ComponentFooterLayout
    End Sub

    ''' <summary>
    ''' The page gets one menu built from the prototype's. Mobile pages use the mobile menu layout.
    ''' A new page that names a menu entry highlights the menu item made for its table, as the
    ''' panel builder does.
    ''' </summary>
    Private Shared Sub PopulateMenuControl(ByVal menuPrototype As MenuInfo, ByVal predefinedPage As PreDefinedPageProperties)
        Dim pageMenu As New MenuInfo()
        pageMenu.Initialise(menuPrototype)
        If predefinedPage.DeviceSize = DeviceSizeEnum.Small Then
            pageMenu.Layout = "..\" & FileUtils.GetRelativePathFromFullPath(SharedUtils.GetApplicationDirectory(), AppWizardUtils.GetCurrentMenuLayoutFullPath(DeviceSizeEnum.Small, Nothing))
        End If
        If predefinedPage.PanelProps.IsNew AndAlso Not String.IsNullOrEmpty(predefinedPage.PanelProps.MenuName) AndAlso predefinedPage.PanelProps.MenuName.Trim() <> "" Then
            pageMenu.HiliteSettings = GetMenuHilteName()
        End If
        PageDef.Menus = New MenuInfo() {pageMenu}
    End Sub

    ''' <summary>
    ''' The page's buttons come from the prototype's page buttons, bound to the main panel. Each
    ''' is shown or hidden by the same rules as panel buttons. The list is never Nothing, since the
    ''' page creator walks it for mobile pages.
    ''' </summary>
    Private Shared Sub PopulatePageButtons(ByVal buttonPrototypes() As ButtonControl, ByVal AppInfoOptionGroup As String, ByVal deviceSize As DeviceSizeEnum, ByVal mainPanel As PanelControl)
        Dim buttons As New ArrayList()
        If buttonPrototypes IsNot Nothing Then
            For Each btnPrototype As ButtonControl In buttonPrototypes
                buttons.Add(GetButtonFromPrototype(btnPrototype, mainPanel, AppInfoOptionGroup, deviceSize, SchemaManagement.Common.SchemaMgr))
            Next
        End If
        PageDef.PageButtons = CType(buttons.ToArray(GetType(ButtonControl)), ButtonControl())
    End Sub

#End Region

#Region " Panels "

    ''' <summary>
    ''' The main panel of a page, for the given table. foreignKeyColumn names a column left out of
    ''' the fields. The shared name pool becomes uniqueNameList, and TableDef the given table.
    ''' </summary>
    Friend Shared Function PopulateParentPanelControl(ByVal schemaMgr As SchemaManager, ByVal uniqueNameList As Hashtable, ByVal panelPrototype As PanelControl, _
                                                      ByVal AppInfoOptionGroup As String, ByVal AppInfoPageOptionGroup As String, ByVal panelTableDef As XmlTableDefinition, _
                                                      ByVal foreignKeyColumn As String, ByVal deviceSize As DeviceSizeEnum, ByVal fldDir As FieldDirection) As PanelControl
        Return PopulatePanelControl(schemaMgr, uniqueNameList, panelPrototype, AppInfoOptionGroup, AppInfoPageOptionGroup, panelTableDef, foreignKeyColumn, deviceSize, fldDir, "", False)
    End Function

    ''' <summary>
    ''' A detail panel under the main panel: the child table of a one-to-many key, filtered on the
    ''' parent panel's record, or the other parent of a many-to-many junction, joined through the
    ''' junction's keys (manyToManyParents) and filtered on the junction's key to the main table.
    ''' panelTableDef, when given, replaces the table found from the key. A panel in its own field
    ''' set sits in the parent's item template.
    ''' </summary>
    Private Shared Function PopulateDetailPanelControl(ByVal schemaMgr As SchemaManager, ByVal uniqueNameList As Hashtable, ByVal panelPrototype As PanelControl, _
                                                       ByVal AppInfoOptionGroup As String, ByVal AppInfoPageOptionGroup As String, ByVal parentPanelName As String, _
                                                       ByVal oneToManyFK As SchemaManagement.ForeignKey, ByVal panelTableDef As XmlTableDefinition, ByVal deviceSize As DeviceSizeEnum, _
                                                       ByVal manyToManyTable As XmlTableDefinition, ByVal manyToManyParents As ArrayList, ByVal inItsOwnFieldSet As Boolean) As PanelControl
        Dim fkColumn As String = ""
        If panelTableDef Is Nothing Then
            If oneToManyFK IsNot Nothing Then
                panelTableDef = oneToManyFK.ChildTable
            Else
                panelTableDef = manyToManyTable
            End If
        End If
        If oneToManyFK IsNot Nothing AndAlso oneToManyFK.Columns.Count > 0 Then
            fkColumn = CType(oneToManyFK.Columns(0), ForeignKeyColumn).Name
        End If

        Dim panelCtrl As PanelControl = PopulatePanelControl(schemaMgr, uniqueNameList, panelPrototype, AppInfoOptionGroup, AppInfoPageOptionGroup, panelTableDef, fkColumn, deviceSize, FieldDirection.Down, parentPanelName, inItsOwnFieldSet)
        If oneToManyFK IsNot Nothing Then
            panelCtrl.SetParent(schemaMgr, parentPanelName, oneToManyFK.Name)
        ElseIf manyToManyParents IsNot Nothing Then
            panelCtrl.SetJoins(schemaMgr, panelTableDef.TableName, manyToManyParents)
            For Each junctionFK As SchemaManagement.ForeignKey In manyToManyParents
                If junctionFK.ParentTable = panelTableDef.TableName Then Continue For
                For Each col As ForeignKeyColumn In junctionFK.Columns
                    panelCtrl.SetQuery(QueryContentTypeType.TableField, junctionFK.ChildTableName, col.Name, QueryContentTypeType.Control, parentPanelName, col.ParentName, junctionFK.Name)
                Next
            Next
        End If
        Return panelCtrl
    End Function

    ''' <summary>
    ''' A lookup panel: the parent record a key of the main table points at, shown for each record
    ''' of the parent panel. panelTableDef, when given, replaces the key's parent table.
    ''' </summary>
    Private Shared Function PopulateRelatedPanelControl(ByVal schemaMgr As SchemaManager, ByVal uniqueNameList As Hashtable, ByVal panelPrototype As PanelControl, _
                                                        ByVal parentPanelName As String, ByVal fk As SchemaManagement.ForeignKey, ByVal AppInfoOptionGroup As String, _
                                                        ByVal AppInfoPageOptionGroup As String, ByVal panelTableDef As XmlTableDefinition) As PanelControl
        If panelTableDef Is Nothing Then
            panelTableDef = schemaMgr.GetCurrentlyLinkedTableDefinition(TableDef.Connection.DatabaseServer, TableDef.Connection.DatabaseName, fk.ParentTable)
        End If
        Dim panelCtrl As PanelControl = PopulatePanelControl(schemaMgr, uniqueNameList, panelPrototype, AppInfoOptionGroup, AppInfoPageOptionGroup, panelTableDef, "", panelPrototype.DeviceSizeEnum, FieldDirection.Down, parentPanelName, False)
        For Each col As ForeignKeyColumn In fk.Columns
            panelCtrl.SetQuery(QueryContentTypeType.TableField, panelTableDef.TableName, col.ParentName, QueryContentTypeType.Control, parentPanelName, col.Name, fk.Name)
        Next
        Return panelCtrl
    End Function

    ''' <summary>
    ''' Builds one panel for a table from its prototype and the saved panel options: names, header,
    ''' search, fields and buttons. Nested panels sit in the item template of parentPanelName.
    ''' </summary>
    Private Shared Function PopulatePanelControl(ByVal schemaMgr As SchemaManager, ByVal uniqueNameList As Hashtable, ByVal panelPrototype As PanelControl, _
                                                 ByVal AppInfoOptionGroup As String, ByVal AppInfoPageOptionGroup As String, ByVal panelTableDef As XmlTableDefinition, _
                                                 ByVal foreignKeyColumn As String, ByVal deviceSize As DeviceSizeEnum, ByVal fldDir As FieldDirection, _
                                                 ByVal parentPanelName As String, ByVal insideItemTemplate As Boolean) As PanelControl
        _uniqueNameList = uniqueNameList
        TableDef = panelTableDef
        ForeignKey = foreignKeyColumn

        Dim panelCtrl As PanelControl = GetPanelCntrl(panelTableDef.GetColumns, New PanelControl(), panelPrototype, AppInfoOptionGroup, panelTableDef)
        ' An empty query list, so the detail and lookup panels can add their links to it.
        panelCtrl.Querys = CType(New ArrayList().ToArray(GetType(QueryType)), QueryType())
        ' Record panels are named like the parent controls the redirect URLs look for.
        If PanelTemplateManager.IsTablePanel(panelCtrl.PanelType) Then
            panelCtrl.Name = GetUniqueName(GetTableName(panelTableDef.TableName))
        Else
            panelCtrl.Name = GetUniqueName(GetFinalName(panelTableDef.TableName, "RecordControl"))
        End If
        If insideItemTemplate Then
            panelCtrl.InsideControl = parentPanelName
            panelCtrl.InsideItemTemplate = True
        End If
        panelCtrl.ButtonGroupName = GetUniqueName("Buttons")
        panelCtrl.AboveTableFilterButtonName = GetUniqueName("FilterButton")
        panelCtrl.HeaderRowName = GetUniqueName("HeaderRow")
        panelCtrl.RecordRowName = GetUniqueName("RecordRow")
        panelCtrl.SearchGroupName = GetUniqueName("Filters")
        panelCtrl.SortByLabelName = GetUniqueName("SortByLabel")
        panelCtrl.DataGridGroup = GetUniqueName("Fields")
        panelCtrl.PanelCollapseGroup = GetUniqueName("Panel")
        panelCtrl.PanelHeaderGroup = GetUniqueName("Header")
        If panelCtrl.HasPagination Then panelCtrl.Pagination = GetUniqueName("Pagination")
        If panelCtrl.HasRowSelectionCheckbox Then
            panelCtrl.SelectRowCheckBoxName = GetUniqueName("SelectRow")
            panelCtrl.ToggleAllName = GetUniqueName("ToggleAll")
        End If
        If Not String.IsNullOrEmpty(panelPrototype.TabContainerName) Then panelCtrl.TabContainerName = GetUniqueName(panelPrototype.TabContainerName)
        If Not String.IsNullOrEmpty(panelPrototype.TabPanelName) Then panelCtrl.TabPanelName = GetUniqueName(panelPrototype.TabPanelName)

        GetDialogHeader(panelCtrl, panelPrototype, AppInfoOptionGroup)

        ' The search covers the table's search fields when the prototype has one and the option
        ' leaves it on.
        panelCtrl.HasSearch = False
        If panelPrototype.HasSearch AndAlso GetPanelOption("SearchControl", AppInfoOptionGroup & "/Filters", True) Then
            Dim searchFields As ArrayList = GetSearchFieldArray(panelTableDef, schemaMgr)
            If searchFields.Count > 0 Then
                Dim search As New PageSearchControl()
                search.Name = GetUniqueName("SearchText")
                search.SearchButtonName = GetUniqueName("SearchButton")
                search.ParentName = panelCtrl.Name
                search.TableName = panelTableDef.TableName
                search.Fields = CType(searchFields.ToArray(GetType(String)), String())
                panelCtrl.SearchControls = New PageSearchControl() {search}
                panelCtrl.HasSearch = True
            End If
        End If

        GetFieldControlList(panelCtrl, panelPrototype, AppInfoOptionGroup, AppInfoPageOptionGroup, schemaMgr, deviceSize, fldDir)

        ' Every prototype button is kept with its shown state; the flags count shown ones only.
        Dim buttons As New ArrayList()
        panelCtrl.HasPanelButtons = False
        panelCtrl.HasRowButtons = False
        If panelPrototype.Buttons IsNot Nothing Then
            For Each btnPrototype As ButtonControl In panelPrototype.Buttons
                Dim btn As ButtonControl = GetButtonFromPrototype(btnPrototype, panelCtrl, AppInfoOptionGroup, deviceSize, schemaMgr)
                buttons.Add(btn)
                If btn.IsShown AndAlso IsPanelButton(btn.ButtonActionType.ToString()) Then panelCtrl.HasPanelButtons = True
                If btn.IsShown AndAlso IsRowButton(btn.ButtonActionType.ToString()) Then panelCtrl.HasRowButtons = True
            Next
        End If
        panelCtrl.Buttons = CType(buttons.ToArray(GetType(ButtonControl)), ButtonControl())
        panelCtrl.ColumnSpan = GetColumnSpan(panelCtrl)
        panelCtrl.HasButtonPaginationBar = panelPrototype.HasButtonPaginationBar And (panelCtrl.HasPagination Or panelCtrl.HasPanelButtons)
        Return panelCtrl
    End Function

    ''' <summary>
    ''' Sets up panelCtrl for the table from the prototype's settings, each replaced by its saved
    ''' panel option when one exists. Sorting needs a sortable column, the row checkbox a primary
    ''' key, and a "None" field filter option turns the filters off.
    ''' </summary>
    Friend Shared Function GetPanelCntrl(ByVal columns() As ColumnDefinition, ByVal panelCtrl As PanelControl, ByVal panelPrototype As PanelControl, _
                                         ByVal AppInfoOptionGroup As String, ByVal panelTableDef As XmlTableDefinition) As PanelControl
        panelCtrl.ID = panelPrototype.ID
        panelCtrl.TableName = panelTableDef.TableName
        panelCtrl.PanelType = panelPrototype.PanelType
        panelCtrl.PanelStyle = panelPrototype.PanelStyle
        panelCtrl.StyleName = panelPrototype.StyleName
        panelCtrl.XSLTemplateName = panelPrototype.XSLTemplateName
        panelCtrl.PanelPath = panelPrototype.PanelPath
        panelCtrl.DeviceSize = panelPrototype.DeviceSize
        panelCtrl.FieldsLayout = panelPrototype.FieldsLayout
        panelCtrl.TableFieldsLayout = panelPrototype.TableFieldsLayout
        panelCtrl.ChildDefaultLocation = PanelTemplateManager.GetChildDefaultLocation(panelPrototype)
        panelCtrl.RowDisplayAction = panelPrototype.RowDisplayAction
        panelCtrl.InitialRowDisplayStyle = panelPrototype.InitialRowDisplayStyle
        panelCtrl.PaginationLayout = panelPrototype.PaginationLayout

        panelCtrl.HasPagination = GetPanelOption("PaginationControl", AppInfoOptionGroup, panelPrototype.HasPagination)
        panelCtrl.HasPanelHeader = GetPanelOption("PanelHeading", AppInfoOptionGroup, panelPrototype.HasPanelHeader)
        panelCtrl.HasColumnHeaders = GetPanelOption("ColumnHeadings", AppInfoOptionGroup, panelPrototype.HasColumnHeaders)
        panelCtrl.HideDataUntilSearched = GetPanelOption("HideDataUntilSearched", AppInfoOptionGroup, panelPrototype.HideDataUntilSearched)
        panelCtrl.HasRowSelectionCheckbox = panelTableDef.HasPrimayKey() AndAlso GetPanelOption("RowSelectionCheckbox", AppInfoOptionGroup & "/TableRowButtons", panelPrototype.HasRowSelectionCheckbox)
        panelCtrl.HasSortableColumn = GetPanelOption("ColumnSorting", AppInfoOptionGroup, panelPrototype.HasSortableColumn) AndAlso _
                                      Array.Exists(columns, Function(col As ColumnDefinition) AppWizardUtils.isSortable(col.Type))
        Dim fieldFilters As Object = AppInfoSettings.Current.GetPageOptionValue("FieldFilters", AppInfoOptionGroup & "/Filters", DeviceSizeEnum.Large)
        panelCtrl.HasFilter = panelPrototype.HasFilter AndAlso Not StringUtils.InvariantUCase(CStr(fieldFilters)).Equals("NONE")

        panelCtrl.PageSize = panelPrototype.PageSize
        Dim pageSize As Object = AppInfoSettings.Current.GetPageOptionValue("PageSize", AppInfoOptionGroup, DeviceSizeEnum.Large)
        If Not IsNothing(pageSize) Then panelCtrl.PageSize = CUInt(pageSize)
        panelCtrl.NumberOfColumns = panelPrototype.NumberOfColumns
        Dim columnsOption As String = "NumberOfColumns"
        If panelCtrl.StyleName = StyleNameEnum.ShowGallerywithOverlaidText Then columnsOption = "NumberOfColumnsForGallerywithOverlaidText"
        Dim numberOfColumns As Object = AppInfoSettings.Current.GetPageOptionValue(columnsOption, AppInfoOptionGroup, DeviceSizeEnum.Large)
        If Not IsNothing(numberOfColumns) AndAlso CUInt(numberOfColumns) <> 0 Then panelCtrl.NumberOfColumns = CUInt(numberOfColumns)
        Return panelCtrl
    End Function

    ''' <summary>
    ''' A saved Boolean panel option, or defaultValue when the option is not set.
    ''' </summary>
    Private Shared Function GetPanelOption(ByVal name As String, ByVal optionGroup As String, ByVal defaultValue As Boolean) As Boolean
        Dim value As Object = AppInfoSettings.Current.GetPageOptionValue(name, optionGroup, DeviceSizeEnum.Large)
        If IsNothing(value) Then Return defaultValue
        Return CBool(value)
    End Function

#End Region

#Region " Fields "

    ''' <summary>
    ''' The table's columns in the order a panel shows them. Editable panels leave out columns
    ''' no one can enter, and panels that need data types leave out columns without one. With the
    ''' best-fit order (the default PanelFieldOrder), address fields are grouped after the others;
    ''' desktop lists put name columns first, so they become the row's labels, and galleries their
    ''' first image. A record panel laid out in several columns running down is filled column by
    ''' column, so the list is transposed into the row-major order the layout reads.
    ''' </summary>
    Friend Shared Function GetDefaultFieldValueColumns(ByVal panelTableDef As XmlTableDefinition, ByVal panelCtrl As PanelControl, ByVal AppInfoOptionGroup As String, _
                                                       ByVal isList As Boolean, ByVal isAdd As Boolean, ByVal isEdit As Boolean, ByVal isGallery As Boolean, _
                                                       ByVal includeOnlyColumnsWithDataTypes As Boolean, ByVal isEditable As Boolean, ByVal schemaMgr As SchemaManager, _
                                                       Optional ByVal fldDir As FieldDirection = FieldDirection.Down) As ArrayList
        Dim columnList As New ArrayList()
        For Each col As ColumnDefinition In panelTableDef.GetColumns()
            If includeOnlyColumnsWithDataTypes AndAlso String.IsNullOrEmpty(col.Type) Then Continue For
            If (isEditable OrElse isAdd OrElse isEdit) AndAlso Not AppWizardUtils.DisplayInUi(col) Then Continue For
            columnList.Add(col)
        Next

        Dim fieldOrder As Object = AppInfoSettings.Current.GetPageOptionValue("PanelFieldOrder", AppInfoOptionGroup, DeviceSizeEnum.Large)
        If IsNothing(fieldOrder) OrElse CStr(fieldOrder) = FieldOrder.BestFit.ToString() Then
            SortAddressList(columnList)
            Dim firstColumns As New ArrayList()
            For Each col As ColumnDefinition In columnList
                If isList AndAlso col.UniqueName.IndexOf("name", StringComparison.InvariantCultureIgnoreCase) >= 0 Then firstColumns.Add(col)
                If isGallery AndAlso firstColumns.Count = 0 AndAlso col.Type = "Image" AndAlso Not ConfigurationOptions.Instance.IsValidFileColElement(col.UniqueName, "File") Then firstColumns.Add(col)
            Next
            For Each col As ColumnDefinition In firstColumns
                columnList.Remove(col)
            Next
            columnList.InsertRange(0, firstColumns)
        End If

        Dim layoutColumns As Integer = 1
        If panelCtrl.FieldsLayout = FieldsLayoutType.TwoColumns Then layoutColumns = 2
        If panelCtrl.FieldsLayout = FieldsLayoutType.ThreeColumns Then layoutColumns = 3
        If fldDir = FieldDirection.Down AndAlso layoutColumns > 1 AndAlso Not PanelTemplateManager.IsTablePanel(panelCtrl.PanelType) Then
            ' Example: A..E in two columns gives rows A D, B E, C.
            Dim rows As Integer = CInt(Math.Ceiling(columnList.Count / layoutColumns))
            Dim acrossList As New ArrayList()
            For row As Integer = 0 To rows - 1
                For column As Integer = 0 To layoutColumns - 1
                    If column * rows + row < columnList.Count Then acrossList.Add(columnList(column * rows + row))
                Next
            Next
            columnList = acrossList
        End If
        Return columnList
    End Function

    ''' <summary>
    ''' Off desktop, the images of a table panel take its dedicated first column, as the field
    ''' step shows them: image values move to the front in their own order, the others keep
    ''' theirs. Record panels keep the order they have.
    ''' </summary>
    Private Shared Sub ReorderModernImages(ByVal fieldValues As ArrayList, ByVal panelType As String, ByVal styleName As String)
        If Not PanelTemplateManager.IsTablePanel(panelType) Then Return
        Dim images As New ArrayList()
        For Each fieldValue As FieldValueControl In fieldValues
            If fieldValue.FieldValueStyle = "Image" Then images.Add(fieldValue)
        Next
        For Each fieldValue As FieldValueControl In images
            fieldValues.Remove(fieldValue)
        Next
        fieldValues.InsertRange(0, images)
    End Sub

    ''' <summary>
    ''' The cells of one row of a modern table panel whose labels sit in the repeater: a label and
    ''' a value cell per column (TwoColumns gives 4), and 8 for the automatic layout.
    ''' </summary>
    Friend Shared Function GetModernCellsPerRow(ByVal layout As TableFieldsLayoutType) As Integer
        If layout = TableFieldsLayoutType.Automatic Then Return 8
        Return (CInt(layout) + 1) * 2
    End Function

    ''' <summary>
    ''' Column lengths are stored as text; anything that is not a whole number counts as 0.
    ''' </summary>
    Friend Shared Function ParseInt(ByVal value As String) As Integer
        Dim result As Integer = 0
        Integer.TryParse(value, result)
        Return result
    End Function

    ''' <summary>
    ''' The label column count SortFieldLabelList takes: desktop headings run in one column,
    ''' mobile ones in two.
    ''' </summary>
    Friend Enum SortOption
        ByLabelOrPrimaryKey = 1
        ByLabelOrDefaultColumn = 2
    End Enum

#End Region

#Region " Buttons "

    ''' <summary>
    ''' The control name a button of this action type starts from before it is made unique; the
    ''' CSV export and the row view buttons keep their older names.
    ''' </summary>
    Friend Shared Function GetButtonName(ByVal btnType As ButtonActionName) As String
        Select Case btnType
            Case ButtonActionName.ExportCSVButton
                Return StyleStep.BUTTON_NAME_EXPORT
            Case ButtonActionName.RowViewButton
                Return StyleStep.BUTTON_NAME_ROW_SHOW
            Case Else
                Return btnType.ToString()
        End Select
    End Function

    ''' <summary>
    ''' A button of panelCtrl made from a prototype button: a unique name, its consumers bound to
    ''' the panel ("Control" gives the panel, "ControlRow" its row), then shown or hidden and
    ''' redirected by PopulateButtonProperties.
    ''' </summary>
    Private Shared Function GetButtonFromPrototype(ByVal btnPrototype As ButtonControl, ByVal panelCtrl As PanelControl, ByVal AppInfoOptionGroup As String, _
                                                   ByVal deviceSize As DeviceSizeEnum, ByVal schemaMgr As SchemaManager) As ButtonControl
        Dim btn As New ButtonControl()
        btn.Initialise(btnPrototype)
        btn.Name = GetUniqueName(GetButtonName(btnPrototype.ButtonActionType))
        btn.ParentName = panelCtrl.Name
        btn.TableName = TableDef.TableName
        Select Case StringUtils.InvariantUCase(btn.Consumers)
            Case "PAGE"
                btn.Consumers = "page"
            Case "CONTROL"
                btn.Consumers = panelCtrl.Name
            Case "CONTROLROW"
                btn.Consumers = panelCtrl.Name & "Row"
        End Select
        PopulateButtonProperties(btn, btnPrototype, panelCtrl, TableDef, AppInfoOptionGroup, deviceSize, schemaMgr, panelCtrl.InsideItemTemplate)
        Return btn
    End Function

#End Region

End Class
End Namespace
