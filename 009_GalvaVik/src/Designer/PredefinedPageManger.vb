' Keeps the designer's catalogue of generated pages for each linked table and drives their whole
' life cycle: creating page property sets from panel templates, naming and placing them, loading
' them back from layout files, renaming, deleting, refreshing after schema or theme changes, and
' finally generating files and menus. All page state lives in one PreDefinedPagePropertiesMap
' keyed by server, database and table. Beside it sits a sorted register of used page names that
' the naming, rename and duplicate checks share. The constructor must run first: it fills the map
' from the project's saved pages, settles theme and source path, and creates large and small menu
' builders with their multi-level menu objects. A typical run calls an Initialize overload (pages,
' then menus), optionally edits pages through GetTablePage, ApplyToAll, RenamePage or
' UpdatePageOneToMany, and ends with Process or ProcessAll, which regenerate only pages flagged
' new or changed and then rebuild the menus.
Imports GalvaVik.DesignerUI
Imports GalvaVik.DesignerUI.Main
Imports GalvaVik.Designer
Imports GalvaVik.Designer.Cdf
Imports GalvaVik.DesignerUI.PageBuilder
Imports GalvaVik.PageBuilder
Imports GalvaVik.Designer.SchemaManagement

Namespace Designer


    Friend Class PredefinedPageManger

        Friend Const ReadOnlyReasonCustomized As String = "Customized"
        Friend Const ReadOnlyReasonOldVersion As String = "OlderVersion"
        Friend Const ReadOnlyReasonInvalidBindings As String = "InvalidBindings"
        Friend Const ReadOnlyReasonMissingBindings As String = "MissingBindings"

        ''' <summary>
        ''' Status callback that ProcessPage invokes with 'Created', 'Rebuilt' or 'Overwrote'
        ''' messages; it may stay Nothing, and every use checks for that before invoking it.
        ''' </summary>
        Friend Property ReportStatusProc() As SchemaManagement.StatusMessage.ReportStatusCallBack
            Get
                Return _ReportStatusProc
            End Get
            Set(ByVal value As SchemaManagement.StatusMessage.ReportStatusCallBack)
                _ReportStatusProc = value
            End Set
        End Property
        Private _ReportStatusProc As SchemaManagement.StatusMessage.ReportStatusCallBack

        'To be removed once "Do you want to replace menus for mobile pages as well" feature is removed
        Friend Property MultiLevelMenuObj(ByVal deviceSize As Constants.DeviceSizeEnum) _
        As MenuElements
            Get
                ' The getter treats every size other than Small as the large menu, but the setter
                ' below stores only Large and Small and ignores any other size, so a value set for
                ' another size is never read back.
                Select Case deviceSize
                    Case Constants.DeviceSizeEnum.Small
                        Return _MobileMultiLevelMenuObj
                    Case Else
                        Return _MultiLevelMenuObj
                End Select
            End Get
            Set(ByVal value As MenuElements)
                Select Case deviceSize
                    Case Constants.DeviceSizeEnum.Large
                        _MultiLevelMenuObj = value
                    Case Constants.DeviceSizeEnum.Small
                        _MobileMultiLevelMenuObj = value
                End Select
            End Set
        End Property
        Private _MultiLevelMenuObj As MenuElements
        Private _MobileMultiLevelMenuObj As MenuElements

        ''' <summary>
        ''' Never returns Nothing: a missing name becomes an empty string, so callers such as the
        ''' constructor and InitializeTablePages can call Trim on the result directly.
        ''' </summary>
        Friend ReadOnly Property ApplicationName() As String
            Get
                'Get the application name before the spaces were removed.
                Dim appName As String
                appName = ApplicationFunctions.GetApplicationName()
                If (appName Is Nothing) Then appName = ""

                Return appName
            End Get
        End Property

        Friend Property ApplicationSourcePath() As String
            Get
                Return _ApplicationSourcePath
            End Get
            Set(ByVal value As String)
                ' Only a change away from an earlier non-blank path is propagated, and the
                ' comparison ignores case, so 'C:\App' to 'c:\app' changes nothing; otherwise
                ' every page already in the map gets the new ApplicationSourceDirectory. The first
                ' assignment, from Nothing, skips the loop entirely.
                If (Not _ApplicationSourcePath Is Nothing) AndAlso _
                (Not _ApplicationSourcePath.Trim() = "") AndAlso Not BaseClasses.Utils.StringUtils.InvariantUCase(_ApplicationSourcePath).Equals(BaseClasses.Utils.StringUtils.InvariantUCase(value)) Then
                    Dim pageList As SortedList
                    Dim pageProps As PreDefinedPageProperties
                    'Application source path changed
                    For Each pageList In _PagesMap.Values()
                        For Each pageProps In pageList.Values
                            pageProps.ApplicationSourceDirectory = value
                        Next
                    Next
                End If
                _ApplicationSourcePath = value
            End Set
        End Property
        Private _ApplicationSourcePath As String

        Private Property PagesMap() As PreDefinedPagePropertiesMap
            Get
                Return _PagesMap
            End Get
            Set(ByVal value As PreDefinedPagePropertiesMap)
                _PagesMap = value
            End Set
        End Property
        ''' <summary>
        ''' Pages filed by server, database and table; each value the loops in this class enumerate
        ''' is a SortedList holding the PreDefinedPageProperties of one table.
        ''' </summary>
        Private _PagesMap As PreDefinedPagePropertiesMap

        'To be removed once "Do you want to replace menus for mobile pages as well" feature is removed
        Friend Property MenuBuilder(ByVal deviceSize As Cdf.Constants.DeviceSizeEnum) As PredefinedMenuBuilder
            Get
                ' Any size other than Small, including unexpected ones, falls back to the large
                ' builder; the setter ignores sizes other than Large and Small, so only those two
                ' builders can ever be replaced.
                Select Case deviceSize
                    Case Constants.DeviceSizeEnum.Large
                        Return _MenuBuilder
                    Case Constants.DeviceSizeEnum.Small
                        Return _MobileMenuBuilder
                    Case Else
                        Return _MenuBuilder
                End Select
            End Get
            Set(ByVal Value As PredefinedMenuBuilder)
                Select Case deviceSize
                    Case Constants.DeviceSizeEnum.Large
                        _MenuBuilder = Value
                    Case Constants.DeviceSizeEnum.Small
                        _MobileMenuBuilder = Value
                    Case Else
                        Return
                End Select
            End Set
        End Property
        Private _MenuBuilder As PredefinedMenuBuilder
        Private _MobileMenuBuilder As PredefinedMenuBuilder

        Friend ReadOnly Property AlreadyUsedPageNames() As SortedList
            Get
                Return _AlreadyUsedPageNames
            End Get
        End Property
        ''' <summary>
        ''' Register of page names, keyed by the page name upper-cased invariantly and holding an
        ''' AlreadyUsedFile with the directory it was used in. SetupDefaultLocation passes it to the
        ''' unique-name helpers and CheckDuplicatePages reads it, so every path that adds, renames
        ''' or removes a page must keep it in step with PagesMap.
        ''' </summary>
        Private _AlreadyUsedPageNames As New SortedList(500)

        Private ReadOnly Property StandardTempatesMap() As Hashtable
            Get
                Return _StandardTempatesMap
            End Get
        End Property
        Private _StandardTempatesMap As New Hashtable(10, 0.75)

        ''' <summary>
        ''' Theme name used to pick panel templates, menu builders and the right-to-left default for
        ''' new table properties; RefreshPagesTheme replaces it.
        ''' </summary>
        Friend Property ApplicationTheme() As String
            Get
                Return _ApplicationTheme
            End Get
            Set(ByVal Value As String)
                _ApplicationTheme = Value
            End Set
        End Property
        Private _ApplicationTheme As String

        Private Property StartPageSet() As Boolean
            Get
                Return _StartPageSet
            End Get
            Set(ByVal Value As Boolean)
                _StartPageSet = Value
            End Set
        End Property
        ''' <summary>
        ''' Becomes True once a start page is known, either because the configured start page names
        ''' a saved page (constructor) or because InitializeTablePages flagged one; it keeps
        ''' InitializeTablePages from flagging a second start page for the lifetime of this manager.
        ''' </summary>
        Private _StartPageSet As Boolean = False

        ''' <summary>
        ''' Initializes the Predefinedpage manager, with predefned page properties list and the project file path which persists
        ''' the pages and page properties for this manager  </summary>
        ''' <param name="appSourcePath">The project file path, that contains all the settings for this designer application.</param>
        ''' <param name="predefinedPages">The predefinedpage's list read from the project file.</param>
        ''' <remarks></remarks>
        Friend Sub New(ByVal appSourcePath As String, ByVal predefinedPages() As PreDefinedPageProperties)
            Dim themeName As String
            Dim startPage As String

            ' The map must exist before ApplicationSourcePath is assigned, because the second
            ' assignment below can enter the setter's loop over every page list.
            PagesMap = New PreDefinedPagePropertiesMap()

            ApplicationSourcePath = appSourcePath

            'In a new web application, the application source path is set to blank,
            'so need to set the source path to the same directory as application project file.
            If ((ApplicationName.Trim() <> "")) Then
                ' When an application name is known, the path passed in is replaced by the
                ' application directory; the map is still empty here, so the setter's propagation
                ' loop has nothing to update.
                ApplicationSourcePath = SharedUtils.GetApplicationDirectory()
            End If

            ' Only the large-device start page is consulted when deciding whether a start page
            ' already exists.
            startPage = ApplicationFunctions.GetStartPage(Constants.DeviceSizeEnum.Large)

            If (Not (predefinedPages Is Nothing)) Then
                For Each pageProps As PreDefinedPageProperties In predefinedPages
                    'checking if startpage is already set or not
                    If (Not IsNothing(startPage)) AndAlso ((BaseClasses.Utils.StringUtils.InvariantUCase(startPage).IndexOf(BaseClasses.Utils.StringUtils.InvariantUCase(pageProps.DestinationLayoutPageName & ".aspx"), StringComparison.InvariantCulture)) > 0) Then
                        StartPageSet = True
                    End If
                    ' Each saved page is filed under its table and its name registered, so names
                    ' generated later cannot collide with pages already in the project.
                    PagesMap.Add(pageProps.DatabaseServerName, pageProps.DatabaseName, pageProps.TableName, pageProps)
                    AddToAlreadUsedPageNames(pageProps.DestinationLayoutPageName, pageProps.DestinationLayoutPageDirectory, ApplicationSourcePath, pageProps.FileType)
                Next
            End If

            ' On a fresh instance ApplicationTheme is still unset at this point, so the
            ' large-device Theme option always supplies it.
            themeName = AppInfoSettings.Current.GetOptionString("Theme", Nothing, "", Constants.DeviceSizeEnum.Large)
            If (Me.ApplicationTheme Is Nothing) OrElse (Me.ApplicationTheme.Trim() = "") Then
                Me.ApplicationTheme = themeName
            End If

            ' Builders are created only after theme and source path are final, since both are
            ' passed in; the menu objects below read MenuDestinationFullPathName from these
            ' builders, so CreateMenuBuilder must return a builder for both sizes here.
            Me.MenuBuilder(Constants.DeviceSizeEnum.Large) _
                            = PredefinedMenuBuilder.CreateMenuBuilder(Me.ApplicationTheme, Me.ApplicationSourcePath, Constants.DeviceSizeEnum.Large)
            Me.MenuBuilder(Constants.DeviceSizeEnum.Small) _
                            = PredefinedMenuBuilder.CreateMenuBuilder(Me.ApplicationTheme, Me.ApplicationSourcePath, Constants.DeviceSizeEnum.Small)

            ' Each device size gets its own menu items file path, derived from that builder's
            ' destination by GenerateUniqueMenuItemsFileFullPath, and its own MenuElements object;
            ' ProcessPage adds entries to these and Process saves them.
            Dim multiLevelMenuPath As String = AppWizardUtils.GenerateUniqueMenuItemsFileFullPath(MenuBuilder(Constants.DeviceSizeEnum.Large).MenuDestinationFullPathName)
            Dim mobileMultiLevelMenuPath As String = AppWizardUtils.GenerateUniqueMenuItemsFileFullPath(MenuBuilder(Constants.DeviceSizeEnum.Small).MenuDestinationFullPathName)
            MultiLevelMenuObj(Constants.DeviceSizeEnum.Large) = New MenuElements(multiLevelMenuPath, False)
            MultiLevelMenuObj(Constants.DeviceSizeEnum.Small) = New MenuElements(mobileMultiLevelMenuPath, False)
        End Sub


        ''' <summary>
        ''' Gets the list of table definitions to be processed to add menus for.
        ''' </summary>
        ''' <param name="selectedTableDefinitions">The list of selected tables.</param>
        ''' <param name="schemaMgr">The schema manager</param>
        ''' <returns>List of table definitions which can be processed to add menus.</returns>
        ''' <remarks></remarks>
        Friend Function GetTablesToAddMenusFor(ByVal selectedTableDefinitions As List(Of XmlTableDefinition), ByVal schemaMgr As SchemaManager) As List(Of XmlTableDefinition)
            ' Get the list of table definitions to be processed while adding menus for.
            Dim tableDefinitionsToAddMenusFor As New List(Of XmlTableDefinition)

            ' Keeps the input order and drops tables for which ShouldAddMenuToTable reports an
            ' existing table page; an empty input gives an empty list.
            For Each eachTableDef As XmlTableDefinition In selectedTableDefinitions
                'If the menu needs to be added for the table, the add it to the list of pages to be added menu pages for.
                If (ShouldAddMenuToTable(eachTableDef, schemaMgr) = True) Then
                    tableDefinitionsToAddMenusFor.Add(eachTableDef)
                End If
            Next
            Return tableDefinitionsToAddMenusFor
        End Function

        ''' <summary>
        ''' Gets the list of table definitions to be processed to add menus for. Returns a list with single entry.
        ''' It is used for scenarios where the menu is to be added to only one table(like add level for one-one-many/table-table index in subview).
        ''' </summary>
        ''' <param name="selectedTableDef">The selected table.</param>
        ''' <param name="schemaMgr">The schema manager</param>
        ''' <returns>List of table definitions with the given table definition, if it can be processed to add menus, empty list otherwise.</returns>
        ''' <remarks></remarks>
        Friend Function GetTablesToAddMenusFor(ByVal selectedTableDef As XmlTableDefinition, ByVal schemaMgr As SchemaManager) As List(Of XmlTableDefinition)
            ' Get the list of table definitions to be processed while adding menus for.
            Dim tableDefinitionsToAddMenuFor As New List(Of XmlTableDefinition)

            'If the menu needs to be added for the table, the add it to the list of pages to be added menu pages for.
            If (ShouldAddMenuToTable(selectedTableDef, schemaMgr) = True) Then
                ' The result has zero or one entry so it can be handed to InitializeMenus exactly
                ' like the list overload's result.
                tableDefinitionsToAddMenuFor.Add(selectedTableDef)
            End If

            Return tableDefinitionsToAddMenuFor
        End Function

        ''' <summary>
        ''' Checks if the table has any table pages created, if yes, won't attempt to add the menus for it.
        ''' If no pages, create menus for it.
        ''' </summary>
        ''' <param name="tableDef">Table definition</param>
        ''' <param name="schemaMgr">Schema manager</param>
        ''' <returns>Returns true if the table needs menu to be added for it.</returns>
        ''' <remarks></remarks>
        Friend Function ShouldAddMenuToTable(ByVal tableDef As XmlTableDefinition, ByVal schemaMgr As SchemaManager) As Boolean
            'Initially setting the flag to false
            Dim shouldAddMenusForTable As Boolean = False
            'Get the current table definition information for the table
            Dim currentTableDef As XmlTableDefinition = schemaMgr.GetCurrentlyLinkedTableDefinition(tableDef.Connection.DatabaseServer, tableDef.Connection.DatabaseName, tableDef.TableName)
            'If the table definitions points to junction table, don't attempt to add menus for it.
            'If(table is not junction and has no table pages) ,then process it to add menus.
            If (currentTableDef Is Nothing) Then
                'Nothing gets populated for Many to Many tables, so add the menus for it.
                shouldAddMenusForTable = True
            Else
                ' A linked table needs a menu unless one of its existing pages uses a table panel.
                ' Example: a table whose only pages are a record view and a record edit page still
                ' gets a menu, while one that already has a multi-record table page does not.
                shouldAddMenusForTable = True

                Dim pageProps As PreDefinedPageProperties
                ' GetTablePages may set SupportsOneToMany on pages that lack table properties, so
                ' this check has that side effect on the map entries.
                For Each pageProps In GetTablePages(tableDef, schemaMgr)
                    If pageProps.PanelProps.PanelTemplateObj.IsTablePanel = True Then
                        shouldAddMenusForTable = False
                    End If
                Next
            End If

            Return shouldAddMenusForTable
        End Function

        ''' <summary>
        ''' Initializes dependent objects for all the table definitions passed.       
        ''' </summary>
        ''' <param name="selectedTableDefinitions">The selected tables.</param>
        ''' <param name="schemaMgr">The schema manager</param>
        ''' <param name="panelTemplatesPerPage">The map of selected table, panels for it.</param>
        ''' <param name="areMobilePagesNeeded">The boolean variable which represents if mobile pages need to be created.</param>
        ''' <returns>Returns the list of first level pages to be opened for selected tables.</returns>
        ''' <remarks></remarks>
        Friend Overloads Function Initialize(ByVal selectedTableDefinitions As List(Of XmlTableDefinition), ByVal schemaMgr As SchemaManager, ByVal panelTemplatesPerPage As Hashtable, ByVal areMobilePagesNeeded As Boolean) As PreDefinedPageProperties()
            ' Only the first table that yields new pages supplies the return value; later tables'
            ' pages are still created and filed in PagesMap but not returned. Nothing is returned
            ' when no table produced pages.
            Dim pagesToLaunch() As PreDefinedPageProperties = Nothing

            ' Get the list of table definitions to be processed to create pages and add menus for.
            Dim tablesToAddMenusFor As List(Of XmlTableDefinition) = GetTablesToAddMenusFor(selectedTableDefinitions, schemaMgr)

            ' Menu candidates were chosen before this loop on purpose: once pages are created a
            ' table owns table-panel pages, and ShouldAddMenuToTable would then exclude it.
            For Each eachTableDef As XmlTableDefinition In selectedTableDefinitions
                'If the table definitions points to junction table, don't attempt to create pages or menus for it.
                Dim tableName As String = eachTableDef.TableName

                ' Templates are looked up by bare table name. A table absent from the map gets no
                ' new pages but can still reach InitializeMenus, where it only gains a menu if it
                ' already has pages of a suitable type.
                Dim pageTemps() As PanelTemplate = CType(panelTemplatesPerPage.Item(tableName), PanelTemplate())
                If Not IsNothing(pageTemps) Then
                    Dim newPagesToLaunch() As PreDefinedPageProperties = Initialize(eachTableDef, pageTemps, schemaMgr)
                    If (Not newPagesToLaunch Is Nothing) AndAlso (newPagesToLaunch.Length <> 0) Then
                        If pagesToLaunch Is Nothing Then pagesToLaunch = newPagesToLaunch
                    End If
                End If
            Next eachTableDef

            ' The large menu is always initialized; the small one only when areMobilePagesNeeded
            ' is True.
            If (tablesToAddMenusFor.Count > 0) Then
                'Add menus to all the tables
                InitializeMenus(tablesToAddMenusFor, Me.ApplicationTheme, schemaMgr, areMobilePagesNeeded)
            End If

            Return pagesToLaunch
        End Function

        ''' <summary>
        ''' Initializes dependent objects for all the table definitions passed.
        ''' </summary>
        ''' <param name="selectedTableDefinitions">The selected tables.</param>
        ''' <param name="schemaMgr">The schema manager</param>
        ''' <param name="panelTemplatesToBuild">The selected table to build pages.</param>
        ''' <param name="areMobilePagesNeeded">The boolean variable which represents if mobile pages need to be created</param>
        ''' <returns>Returns the list of first level pages to be opened for selected tables.</returns>
        ''' <remarks></remarks>
        Friend Overloads Function Initialize(ByVal selectedTableDefinitions As List(Of XmlTableDefinition), ByVal schemaMgr As SchemaManager, ByVal panelTemplatesToBuild() As PanelTemplate, ByVal areMobilePagesNeeded As Boolean) As PreDefinedPageProperties()
            ' Same flow as the hashtable overload, except every selected table is built from the
            ' same template array and the first table yielding pages supplies the result.
            Dim pagesToLaunch() As PreDefinedPageProperties = Nothing

            ' Get the list of table definitions to be processed to create pages and add menus for.
            Dim tablesToAddMenusFor As List(Of XmlTableDefinition) = GetTablesToAddMenusFor(selectedTableDefinitions, schemaMgr)

            For Each selectedTableDef As XmlTableDefinition In selectedTableDefinitions
                'If the table definitions points to junction table, don't attempt to create pages or menus for it.

                Dim newPagesToLaunch() As PreDefinedPageProperties = Initialize(selectedTableDef, panelTemplatesToBuild, schemaMgr)
                If (Not newPagesToLaunch Is Nothing) AndAlso (newPagesToLaunch.Length <> 0) Then
                    If pagesToLaunch Is Nothing Then pagesToLaunch = newPagesToLaunch
                End If
            Next

            If (tablesToAddMenusFor.Count > 0) Then
                'Add menus to all the tables
                InitializeMenus(tablesToAddMenusFor, Me.ApplicationTheme, schemaMgr, areMobilePagesNeeded)
            End If

            Return pagesToLaunch
        End Function

        ''' <summary>
        ''' Initializes dependent objects for selected table definition.                          
        ''' </summary>
        ''' <param name="selectedTableDef">The selected table.</param>
        ''' <param name="schemaMgr">The schema manager</param>
        ''' <param name="panelTemplatesToBuild">The selected table to build pages.</param>
        ''' <returns>Returns the list of first level pages to be opened for selected table.</returns>
        ''' <remarks></remarks>
        Friend Overloads Function Initialize(ByVal selectedTableDef As XmlTableDefinition, ByVal schemaMgr As SchemaManager, ByVal panelTemplatesToBuild() As PanelTemplate) As PreDefinedPageProperties()
            Dim pagesToLaunch() As PreDefinedPageProperties = Nothing
            Dim newPagesToLaunch() As PreDefinedPageProperties

            ' Get the list of table definitions to be processed to create pages and add menus for.
            Dim tablesToAddMenusFor As List(Of XmlTableDefinition) = GetTablesToAddMenusFor(selectedTableDef, schemaMgr)

            newPagesToLaunch = Initialize(selectedTableDef, panelTemplatesToBuild, schemaMgr)

            If (Not newPagesToLaunch Is Nothing) AndAlso (newPagesToLaunch.Length <> 0) Then
                If pagesToLaunch Is Nothing Then pagesToLaunch = newPagesToLaunch
            End If

            ' This single-table path always initializes both large and small menus, since it
            ' passes True for mobile pages regardless of any setting.
            If (tablesToAddMenusFor.Count > 0) Then
                'Add menus to the already created tables
                InitializeMenus(tablesToAddMenusFor, Me.ApplicationTheme, schemaMgr, True)
            End If

            Return pagesToLaunch
        End Function

        ''' <summary>
        ''' Creates the pages for the selected table definition using the standard templates of the current theme.
        ''' </summary>
        ''' <param name="selectedTableDef">The selected table.</param>
        ''' <param name="pTemplateToBuild">The selected templates to build pages.</param>
        ''' <param name="schemaMgr">The schema manager</param>
        ''' <returns>Returns the list of newly created pages.</returns>
        ''' <remarks></remarks>
        Friend Overloads Function Initialize(ByVal selectedTableDef As XmlTableDefinition, ByVal pTemplateToBuild() As PanelTemplate, ByVal schemaMgr As SchemaManager) As PreDefinedPageProperties()
            'Get the table template for the selected table definition
            Dim pageTemps() As PanelTemplate = PanelTemplateManager.GetStandardRecordAndTableTemplates(Me.ApplicationTheme)
            ' filterByDefaultTemplates True lets GetDefaultRecordAndTableTemplates narrow the
            ' theme's standard templates to the defaults for this table and the requested set;
            ' allwaysCreatePages True adds pages even when the table already has some.
            Return InitializeTablePages(selectedTableDef, pTemplateToBuild, pageTemps, True, True, schemaMgr)
        End Function

        ''' <summary>
        ''' Initializes dependent objects for the page with passed page path.                         
        ''' </summary>
        ''' <param name="predefinedPageFullPath">The selected page path to load and initialize pages dependent objects.</param>
        ''' <param name="schemaMgr">The schema manager</param>
        ''' <returns>Returns the newly loaded predfined page.</returns>
        ''' <remarks></remarks>
        Friend Overloads Function Initialize(ByVal predefinedPageFullPath As String, ByVal schemaMgr As SchemaManager) As PreDefinedPageProperties
            Dim databaseName As String
            Dim instantiator As New PredefinedPageInstantiator
            ' A file that cannot be loaded returns Nothing and leaves the map and the used-name
            ' register untouched.
            If Not instantiator.Initialize(predefinedPageFullPath, schemaMgr, False) Then
                Return Nothing
            End If

            ' The table identity used to file the page comes from the loaded page's own table
            ' definition, not from any caller argument.
            Dim loadedPredefinedPage As PreDefinedPageProperties = instantiator.PreDefinedPageProps

            'Add the newly loaded page to the list of pages
            'which will get picked and included in the View>Pages dialog 
            Dim databaseServer As String = loadedPredefinedPage.PanelProps.TablePropsList.TableDef.Connection.DatabaseServer
            databaseName = loadedPredefinedPage.PanelProps.TablePropsList.TableDef.Connection.DatabaseName
            Dim tableName As String = loadedPredefinedPage.PanelProps.TablePropsList.TableDef.TableName
            ' The page is filed and its name registered before GetTablePage runs, because
            ' GetTablePage looks the page up in the map by table and name.
            PagesMap.Add(databaseServer, databaseName, tableName, loadedPredefinedPage)
            AddToAlreadUsedPageNames(loadedPredefinedPage.DestinationLayoutPageName, loadedPredefinedPage.DestinationLayoutPageDirectory, _
                                    ApplicationSourcePath, loadedPredefinedPage.FileType)
            ' Returns the map entry after GetTablePage has filled table properties and child
            ' lists, computed support flags and reset the read-only flag.
            Return GetTablePage(loadedPredefinedPage.PanelProps.TablePropsList.TableDef, loadedPredefinedPage.DestinationLayoutPageName, schemaMgr, True, True)
        End Function

        ''' <summary>
        ''' Initializes dependent objects for selected table definition.                           
        ''' </summary>
        ''' <param name="selectedTableDef">The selected table.</param>
        ''' <param name="pageTemplates">The table templates to process.</param>
        ''' <param name="schemaMgr">The schema manager</param>
        ''' <param name="panelTemplateToBuild">The selected table to build pages.</param>
        ''' <returns>Returns the list of first level pages to be opened for selected table.</returns>
        ''' <remarks></remarks>
        Friend Overloads Function Initialize(ByVal selectedTableDef As XmlTableDefinition, ByVal pageTemplates() As PanelTemplate, _
                   ByVal schemaMgr As SchemaManager, ByVal panelTemplateToBuild() As PanelTemplate) As PreDefinedPageProperties()
            Dim pagesToLaunch() As PreDefinedPageProperties = Nothing
            Dim shouldProcessPageForMenus As Boolean = False

            ' The menu decision is taken before InitializeTablePages runs, for the same reason as
            ' in the list overloads; templates are used unfiltered here, and mobile menus are
            ' always included.
            shouldProcessPageForMenus = ShouldAddMenuToTable(selectedTableDef, schemaMgr)
            pagesToLaunch = InitializeTablePages(selectedTableDef, panelTemplateToBuild, pageTemplates, False, True, schemaMgr)

            If (shouldProcessPageForMenus = True) Then
                'Add menus to all the tables
                Dim tablesToAddMenusFor As New List(Of XmlTableDefinition)
                tablesToAddMenusFor.Add(selectedTableDef)
                InitializeMenus(tablesToAddMenusFor, Me.ApplicationTheme, schemaMgr, True)
            End If

            Return pagesToLaunch
        End Function

        Friend Shared Sub CapitalizeMenuWords(ByRef stringToCapitalize As String, ByVal truncate As Boolean)
            ' Replaces the caller's string in place with the UI form produced by
            ' ConvertDBNameToUIName, passing truncate through.
            stringToCapitalize = CommonUtils.ConvertDBNameToUIName(stringToCapitalize, truncate)
        End Sub

        Friend Sub InitializeOneMenu(ByVal selectedTableDefinitions As List(Of XmlTableDefinition), ByVal themeName As String, ByVal schemaMgr As SchemaManager, ByVal deviceSize As Constants.DeviceSizeEnum)
            ' A missing builder is recreated from the current theme and source path; if none can
            ' be made for this size the method does nothing. The caller's list is then sorted in
            ' place by MenuComparer, so menu items are added in case-insensitive table-name order.
            If Me.MenuBuilder(deviceSize) Is Nothing Then
                Me.MenuBuilder(deviceSize) = PredefinedMenuBuilder.CreateMenuBuilder(Me.ApplicationTheme, Me.ApplicationSourcePath, deviceSize)
                If Me.MenuBuilder(deviceSize) Is Nothing Then Return
            End If

            'Sort the table definitions alphabetically.
            selectedTableDefinitions.Sort(New MenuComparer(schemaMgr))
            Dim menuProps As MenuProperties
            For Each tableDef As XmlTableDefinition In selectedTableDefinitions
                ' The count is checked before each table, so once the builder holds
                ' PredefinedMenuBuilder.MaxMenus items the remaining tables are skipped.
                If (Me.MenuBuilder(deviceSize).MenuPropertiesList.Count = PredefinedMenuBuilder.MaxMenus) Then
                    Return
                End If
                Dim tableMap As Hashtable = GetTableMenuURLMap(tableDef)
                Dim pagesProps() As PreDefinedPageProperties
                pagesProps = PagesMap.GetPageList(tableDef.Connection.DatabaseServer, tableDef.Connection.DatabaseName, tableDef.TableName)

                'If the number of pages for the table being processed is greater than zero, add the menu item with table properties.
                If Not pagesProps Is Nothing Then
                    'The default location should be table page list(in the priority order), if there is no table page, 
                    'the default location should be normal record/details to show.
                    Dim defaultPageForMenuUrl As PreDefinedPageProperties = Nothing

                    ' Picks the menu target among pages of this device size: a record page of one
                    ' of the listed search or select types becomes the candidate, any table page
                    ' replaces it, and a 'Show Table' page ends the search. Example: pages [Search
                    ' and Show Record, Edit Table, Show Table] give Show Table; [Edit Table,
                    ' Select and Edit Record] give the record page, because a later listed record
                    ' page overwrites an earlier table page that is not 'Show Table'.
                    For Each pageProps As PreDefinedPageProperties In pagesProps
                        If (pageProps.DeviceSize <> deviceSize) Then
                            Continue For
                        End If
                        If Not pageProps.PanelProps.PanelTemplateObj.IsTablePanel Then
                            Select Case pageProps.PanelProps.PanelTemplateObj.PageType
                                Case "Search and Show Record", "Select and Show Record", _
                                     "Select and Show Record - detail record on side", "Select and Show Record - editable detail record on side", _
                                     "Search and Edit Record", "Select and Edit Record"
                                    defaultPageForMenuUrl = pageProps
                            End Select
                        Else
                            If pageProps.PanelProps.PanelTemplateObj.PageType = "Show Table" Then
                                defaultPageForMenuUrl = pageProps
                                Exit For
                            End If
                            defaultPageForMenuUrl = pageProps
                        End If
                    Next

                    ' Tables whose pages are all of other record types, or all for another device
                    ' size, get no menu item.
                    If Not defaultPageForMenuUrl Is Nothing Then
                        menuProps = New MenuProperties
                        menuProps.TableName = tableDef.TableName
                        menuProps.ServerName = tableDef.Connection.DatabaseServer
                        menuProps.DatabaseName = tableDef.Connection.DatabaseName
                        ' Menu text is filled from the table's menu name only when it is blank; the naming policy knows
                        ' the table by its unique name on the connection of its server and database (as when it was linked).
                        If (menuProps.MenuText.Trim() = "") Then
                            menuProps.MenuText = TableNamingManager.GetMenuNameFromTableUniqueName(TableNamingManager.GetTableUniqueName(menuProps.ServerName, menuProps.DatabaseName, tableDef.Owner, tableDef.TableName))
                        End If
                        ' The menu item links to the chosen page's directory and layout page name;
                        ' the text comes from the table's naming policy when still blank.
                        menuProps.DestinationDirectory = defaultPageForMenuUrl.DestinationDirectory
                        menuProps.DestinationFileName = defaultPageForMenuUrl.DestinationLayoutPageName

                        Me.MenuBuilder(deviceSize).AddMenu(menuProps)
                    End If
                End If
            Next

        End Sub

        ''' <summary>
        ''' Large menus are always filled; small menus only when areMobilePagesNeeded is True, which
        ''' is also the default.
        ''' </summary>
        Friend Sub InitializeMenus(ByVal selectedTableDefinitions As List(Of XmlTableDefinition), ByVal themeName As String, ByVal schemaMgr As SchemaManager, Optional ByVal areMobilePagesNeeded As Boolean = True)
            InitializeOneMenu(selectedTableDefinitions, themeName, schemaMgr, Constants.DeviceSizeEnum.Large)
            If (areMobilePagesNeeded) Then
                InitializeOneMenu(selectedTableDefinitions, themeName, schemaMgr, Constants.DeviceSizeEnum.Small)
            End If
        End Sub


        Friend Sub UpdateTheme(ByVal themeName As String)
            ' Pages are retargeted to the new theme first, then each builder whose template is not
            ' a multi-level menu panel is updated; multi-level menus and missing builders are left
            ' as they are.
            RefreshPagesTheme(themeName)

            If (Not MenuBuilder(Constants.DeviceSizeEnum.Large) Is Nothing) AndAlso (Not MenuBuilder(Constants.DeviceSizeEnum.Large).MenuTemplate Is Nothing) AndAlso (Not MenuBuilder(Constants.DeviceSizeEnum.Large).MenuTemplate.IsMultiLevelMenuPanel) Then
                MenuBuilder(Constants.DeviceSizeEnum.Large).Update(themeName)
                ' If the new theme leaves the builder without a template, the builder is dropped;
                ' InitializeOneMenu recreates one on its next call.
                If MenuBuilder(Constants.DeviceSizeEnum.Large).MenuTemplate Is Nothing Then
                    MenuBuilder(Constants.DeviceSizeEnum.Large) = Nothing
                End If
            End If
            If (Not MenuBuilder(Constants.DeviceSizeEnum.Small) Is Nothing) AndAlso (Not MenuBuilder(Constants.DeviceSizeEnum.Small).MenuTemplate Is Nothing) AndAlso (Not MenuBuilder(Constants.DeviceSizeEnum.Small).MenuTemplate.IsMultiLevelMenuPanel) Then
                MenuBuilder(Constants.DeviceSizeEnum.Small).Update(themeName)
                If MenuBuilder(Constants.DeviceSizeEnum.Small).MenuTemplate Is Nothing Then
                    MenuBuilder(Constants.DeviceSizeEnum.Small) = Nothing
                End If
            End If
        End Sub


        ''' <summary>
        ''' Refreshes the list of pages in for all selected tables to use the newly read predfined templates
        ''' </summary>
        ''' <param name="themeName">The selected new theme to read the new predfined templates from.</param>
        ''' <remarks></remarks>
        Friend Sub RefreshPagesTheme(ByVal themeName As String)
            ApplicationTheme = themeName

            Dim template As PanelTemplate
            Dim pageList As SortedList
            Dim predefinedPagesTomodify As Hashtable
            Dim pageProps As PreDefinedPageProperties

            'Get the list of templates from the template map
            Dim templates() As PanelTemplate = PanelTemplateManager.GetTemplatesByTheme(themeName)

            'Move the templates to the hashtable to perform lookup
            predefinedPagesTomodify = New Hashtable(20, 0.75)
            ' Lookup keyed by template file name upper-cased invariantly; when the theme has two
            ' templates with the same file name, the first one wins.
            For Each template In templates
                If Not predefinedPagesTomodify.Contains(BaseClasses.Utils.StringUtils.InvariantUCase(template.FileName)) Then
                    predefinedPagesTomodify.Add(BaseClasses.Utils.StringUtils.InvariantUCase(template.FileName), template)
                End If
            Next

            For Each pageList In PagesMap.Values()
                For Each pageProps In pageList.Values
                    ' Pages already on the new theme, or on the custom-theme marker, are left
                    ' alone. Others swap their page-level and panel-level templates separately for
                    ' the same-named templates of the new theme; a template with no counterpart is
                    ' kept, and only a replaced part is flagged Changed, which
                    ' GetPagesToProcessCount counts and ProcessPage regenerates.
                    If Not BaseClasses.Utils.StringUtils.InvariantUCase(pageProps.PanelProps.PanelTemplateObj.Theme).Equals(BaseClasses.Utils.StringUtils.InvariantUCase(themeName)) _
                    AndAlso Not BaseClasses.Utils.StringUtils.InvariantUCase(pageProps.PanelProps.PanelTemplateObj.Theme).Equals(BaseClasses.Utils.StringUtils.InvariantUCase("_GALVAVIK_DESIGNER_CUSTOM_THEME_")) Then
                        'Update the predefined page's associated panel template object with
                        'the page template of the newly selected theme.
                        template = CType(predefinedPagesTomodify.Item(BaseClasses.Utils.StringUtils.InvariantUCase(pageProps.PagePanelProps.PanelTemplateObj.FileName)), PanelTemplate)
                        If (Not template Is Nothing) Then
                            pageProps.PagePanelProps.Changed = True
                            pageProps.PagePanelProps.PanelTemplateObj = template
                        End If
                        'Update the predefined page's associated panel template object with
                        'the panel template of the newly selected theme.
                        template = CType(predefinedPagesTomodify.Item(BaseClasses.Utils.StringUtils.InvariantUCase(pageProps.PanelProps.PanelTemplateObj.FileName)), PanelTemplate)
                        If (Not template Is Nothing) Then
                            pageProps.PanelProps.Changed = True
                            pageProps.PanelProps.PanelTemplateObj = template
                        End If
                    End If
                Next
            Next
        End Sub

        Friend Sub RefreshPages(ByVal pageFullName As String, ByVal schemaMgr As SchemaManager)
            Dim pageList As SortedList
            Dim oldPageProps As PreDefinedPageProperties
            Dim newPageProps As PreDefinedPageProperties = Nothing
            Dim found As Boolean = False
            Dim tableDef As XmlTableDefinition
            For Each pageList In PagesMap.Values()
                For Each oldPageProps In pageList.Values
                    ' Finds the map entry whose layout full path equals pageFullName ignoring
                    ' case, skipping entries tied to the custom server, database or table markers,
                    ' and reloads its properties through GetTablePage; with several matches the
                    ' last result is kept.
                    If BaseClasses.Utils.StringUtils.InvariantUCase(oldPageProps.DestinationLaoutPageFullPath).Equals(BaseClasses.Utils.StringUtils.InvariantUCase(pageFullName)) AndAlso _
                        oldPageProps.DatabaseServerName <> "_GALVAVIK_DESIGNER_CUSTOM_SERVER_NAME_" AndAlso _
                        oldPageProps.DatabaseName <> "_GALVAVIK_DESIGNER_CUSTOM_DATABASE_NAME_" AndAlso _
                        oldPageProps.TableName <> "_GALVAVIK_DESIGNER_CUSTOM_TABLE_NAME_" Then
                        tableDef = schemaMgr.GetCurrentlyLinkedTableDefinition(oldPageProps.DatabaseServerName, oldPageProps.DatabaseName, oldPageProps.TableName)
                        newPageProps = GetTablePage(tableDef, oldPageProps.DestinationLayoutPageName, schemaMgr, True, True)
                        found = False
                    End If
                Next
            Next
            ' The file branch runs whenever pageFullName exists on disk: the page is loaded
            ' afresh, filed in the map and its name registered.
            If (Not found) AndAlso (System.IO.File.Exists(pageFullName)) Then
                Dim instantiator As New PredefinedPageInstantiator
                instantiator.Initialize(pageFullName, schemaMgr, True)
                Dim loadedPredefinedPage As PreDefinedPageProperties = instantiator.PreDefinedPageProps
                PagesMap.Add(loadedPredefinedPage.DatabaseServerName, loadedPredefinedPage.DatabaseName, loadedPredefinedPage.TableName, loadedPredefinedPage)
                AddToAlreadUsedPageNames(loadedPredefinedPage.DestinationLayoutPageName, loadedPredefinedPage.DestinationLayoutPageDirectory, ApplicationSourcePath, loadedPredefinedPage.FileType)
                ' When an entry was found above and its file type differs from the freshly loaded
                ' page, the entry named by newPageProps is deleted from the map.
                If Not newPageProps Is Nothing Then
                    If (newPageProps.FileType <> loadedPredefinedPage.FileType) Then
                        'delete the old page
                        PagesMap.DeletePage(newPageProps.DatabaseServerName, newPageProps.DatabaseName, newPageProps.TableName, newPageProps.DestinationLayoutPageName)
                    End If
                End If
            End If
        End Sub

        Friend Sub RefreshMenuBuilder()
            ' Replaces both builders, and whatever menu items they held, with fresh ones from the
            ' current theme and source path.
            Me.MenuBuilder(Constants.DeviceSizeEnum.Large) = PredefinedMenuBuilder.CreateMenuBuilder(Me.ApplicationTheme, Me.ApplicationSourcePath, Constants.DeviceSizeEnum.Large)
            Me.MenuBuilder(Constants.DeviceSizeEnum.Small) = PredefinedMenuBuilder.CreateMenuBuilder(Me.ApplicationTheme, Me.ApplicationSourcePath, Constants.DeviceSizeEnum.Small)
        End Sub

        Friend Sub UpdatePageOneToMany(ByVal selectedTableDef As XmlTableDefinition, ByVal pageName As String, ByVal oneToManyForeignKeyName As String, _
                                                ByVal tablePropsList() As TableProperties)
            Dim pageProps As PreDefinedPageProperties
            Dim otoList As TablePropertiesList
            ' The page must be in the map; it is dereferenced without a check.
            pageProps = PagesMap.GetPage(selectedTableDef.Connection.DatabaseServer, selectedTableDef.Connection.DatabaseName, _
                                        selectedTableDef.TableName, pageName)

            Dim fkName As String
            For Each otoList In pageProps.PanelProps.OneToManyTablePropertiesLists
                fkName = otoList.OneToManyForeignKey.Name
                ' Foreign keys are matched by name, upper-cased invariantly, and only the first
                ' matching child list is updated.
                If fkName.ToUpper(System.Globalization.CultureInfo.InvariantCulture).Equals(oneToManyForeignKeyName.ToUpper(System.Globalization.CultureInfo.InvariantCulture)) Then
                    otoList.Selected = True
                    Dim i As Integer
                    Dim srcTableProp As TableProperties
                    Dim dstTableProp As TableProperties
                    ' Copies by position: item i of tablePropsList goes onto item i of the
                    ' matching child list, so the caller must supply columns in that list's order
                    ' and no more than it holds. FieldName is copied too, so a different order
                    ' renames target rows rather than matching them.
                    For i = 0 To tablePropsList.Length - 1
                        srcTableProp = tablePropsList(i)
                        dstTableProp = CType(otoList.Item(i), TableProperties)
                        dstTableProp.FieldName = srcTableProp.FieldName
                        dstTableProp.DisplayName = srcTableProp.DisplayName
                        dstTableProp.ShowField = srcTableProp.ShowField
                        dstTableProp.ShowLabel = srcTableProp.ShowLabel
                        dstTableProp.Editable = srcTableProp.Editable
                        dstTableProp.Required = srcTableProp.Required
                        dstTableProp.Sortable = srcTableProp.Sortable
                        dstTableProp.Categorize = srcTableProp.Categorize
                        dstTableProp.Searchable = srcTableProp.Searchable
                        dstTableProp.Filter = srcTableProp.Filter
                        dstTableProp.Justification = srcTableProp.Justification
                        dstTableProp.PageTotal = srcTableProp.PageTotal
                        dstTableProp.GrandTotal = srcTableProp.GrandTotal
                    Next
                    ' Changed makes the page count as pending and be regenerated by ProcessPage;
                    ' IsOneToManyConfigured records that a child grid is now selected.
                    pageProps.PanelProps.Changed = True
                    pageProps.PanelProps.IsOneToManyConfigured = True
                    Exit For
                End If
            Next
        End Sub

        ''' <summary>
        ''' Renames the page name from pageNameOld to pageNameNew.
        ''' </summary>
        ''' <param name="pageNameOld">The current page name.</param>
        ''' <param name="pageNameNew">The new page name to be set.</param>
        ''' <param name="errorMessage">If the renaming was successful, will return an empty string.</param>
        ''' <returns>False  If the page name being renamed is used to built predefined page from another table ex:Grid&Edit.aspx
        ''' True  For other cases</returns>
        ''' <remarks></remarks>
        Friend Function RenamePage(ByVal pageNameOld As String, ByVal pageNameNew As String, ByRef errorMessage As String) As Boolean
            Dim serverName As String = ""
            Dim databaseName As String = ""
            Dim tableName As String = ""

            ' Searches every table for the first page whose name equals pageNameOld ignoring case
            ' and renames it in that table; when nothing matches, no change is made and
            ' errorMessage keeps the caller's value.
            For Each pageList As SortedList In Me.PagesMap.Values()
                For Each pageProps As PreDefinedPageProperties In pageList.Values
                    If BaseClasses.Utils.StringUtils.InvariantUCase(pageProps.DestinationLayoutPageName).Equals(BaseClasses.Utils.StringUtils.InvariantUCase(pageNameOld)) Then
                        serverName = pageProps.DatabaseServerName
                        databaseName = pageProps.DatabaseName
                        tableName = pageProps.TableName
                        Exit For
                    End If
                Next
                If serverName <> "" Then
                    Exit For
                End If
            Next
            If (serverName <> "") Then
                RenamePage(serverName, databaseName, tableName, pageNameOld, pageNameNew, errorMessage)
            End If
        End Function

        Friend Function RenamePage(ByVal selectedTable As XmlTableDefinition, _
                       ByVal pageNameOld As String, ByVal pageNameNew As String, ByRef errorMessage As String) As Boolean
            ' Unpacks the table's server, database and name for the main overload.
            Return RenamePage(selectedTable.Connection.DatabaseServer, selectedTable.Connection.DatabaseName, selectedTable.TableName, pageNameOld, pageNameNew, errorMessage)
        End Function

        ''' <summary>
        ''' Renames the page with the given new page name and returns appropriate error message if any.
        ''' </summary>
        ''' <param name="databaseServer">Database server of the table.</param>
        ''' <param name="databaseName">Database name of the table.</param>
        ''' <param name="tableName">Table for which the page needs to be renamed.</param>
        ''' <param name="pageNameOld">The page to be renamed.</param>
        ''' <param name="pageNameNew">The new name of page.</param>
        ''' <param name="errorMessage">Error message if any.</param>
        ''' <returns>True If the given page is renamed successfully.</returns>
        ''' <remarks></remarks>
        Friend Function RenamePage(ByVal databaseServer As String, ByVal databaseName As String, ByVal tableName As String, _
                                         ByVal pageNameOld As String, ByVal pageNameNew As String, ByRef errorMessage As String) As Boolean
            Dim duplicateCannotGenerate, duplicateOverwrite As Boolean
            Dim duplicateLayoutPath, destinationLayoutPath As String


            'Get the page
            Dim pageProps As PreDefinedPageProperties = PagesMap.GetPage(databaseServer, databaseName, _
                                                                  tableName, pageNameOld)

            'Check if the given page name is a duplicate
            duplicateOverwrite = False
            duplicateCannotGenerate = False
            destinationLayoutPath = ""
            duplicateLayoutPath = ""

            ' The check runs against the used-name register and the page's current directory
            ' before anything changes, so a rejected rename leaves the map and the register
            ' untouched.
            CheckDuplicatePages(AlreadyUsedPageNames, pageNameNew, pageProps.DestinationLayoutPageDirectory, duplicateOverwrite, _
                duplicateCannotGenerate, destinationLayoutPath, duplicateLayoutPath)

            'If the page name given didn't have any conflicts,rename the page and return true,
            'If there are conflicts, do not rename the page, return false and set the error message to the appropriate conflict description.
            If (duplicateCannotGenerate) OrElse (duplicateOverwrite) Then
                ' The message names the computed layout path and the path of the page already
                ' holding the name.
                errorMessage = "The file " & destinationLayoutPath & " cannot be used because of the duplicate file " _
                    & duplicateLayoutPath
                RenamePage = False
            Else
                ' Order matters: the entry is removed under the old name, the old name is released
                ' from the register, the name is changed, and only then is the page re-added and
                ' the new name registered, so the map entry and the register both carry the name
                ' that GetPage lookups and later duplicate checks use.
                PagesMap.DeletePage(databaseServer, databaseName, tableName, pageNameOld)
                DeleteAlreadUsedPageName(pageNameOld)
                pageProps.DestinationLayoutPageName = pageNameNew
                PagesMap.Add(databaseServer, databaseName, tableName, pageProps)
                AddToAlreadUsedPageNames(pageProps.DestinationLayoutPageName, pageProps.DestinationLayoutPageDirectory, ApplicationSourcePath, pageProps.FileType)
                RenamePage = True
            End If

        End Function

        ''' <summary>
        ''' Refreshes the contents of the predefined pages and returns a list of deleted table defintions which needs to 
        ''' be removed from the list of selected tables.
        ''' </summary>
        ''' <param name="schemaMgr">The schema manager</param>
        ''' <returns>Returns the list of Deleted table definitions.</returns>
        ''' <remarks></remarks>
        Friend Function RefreshContent(ByVal schemaMgr As SchemaManager) As List(Of XmlTableDefinition)
            Dim dupePages As New ArrayList(50)
            Dim predefinedPageKey As PreDefinedPageProperties
            Dim pageList As SortedList
            Dim serverDatabaseTableKey As String
            Dim tablesToDelete As ArrayList
            Dim tableNotLinked As XmlTableDefinition
            Dim newMap As Hashtable
            Dim id As Integer

            'Remove duplicate pages from our list, and remove tables
            'that are no longer linked to from our list of selected tables
            For Each pageList In PagesMap.Values()
                ' Runs in two passes because the map cannot change while it is enumerated: this
                ' pass only collects doomed pages in dupePages and edits one-to-many settings in
                ' place; removal happens afterwards.
                For Each predefinedPageKey In pageList.Values
                    Dim deletePage As Boolean = False

                    'First, set the delete flag if the table can no longer be found
                    'in the schema. At the end of the loop, we'll remove from our
                    'map of all predefined pages.
                    If predefinedPageKey.DatabaseServerName <> "_GALVAVIK_DESIGNER_CUSTOM_SERVER_NAME_" AndAlso _
                    predefinedPageKey.DatabaseServerName <> "_GALVAVIK_DESIGNER_CUSTOM_DATABASE_NAME_" AndAlso _
                    predefinedPageKey.DatabaseServerName <> "_GALVAVIK_DESIGNER_CUSTOM_SERVER_NAME_" Then
                        ' A Nothing result means the table is no longer linked in the schema,
                        ' which dooms every page of it.
                        tableNotLinked = schemaMgr.GetCurrentlyLinkedTableDefinition(predefinedPageKey.DatabaseServerName, predefinedPageKey.DatabaseName, predefinedPageKey.TableName)
                        If tableNotLinked Is Nothing Then
                            'If the table is not linked, then mark the page for deletion.
                            dupePages.Add(predefinedPageKey)
                            deletePage = True
                        Else
                            If (predefinedPageKey.SupportsOneToMany) Then
                                'if the table is already configured withhas any incoming foreign key, then add it to the list 
                                Dim foreignKeysReferences() As ForeignKey = schemaMgr.GetTableLinkedForeignKeyReferences(predefinedPageKey.DatabaseServerName, predefinedPageKey.DatabaseName, predefinedPageKey.TableName)
                                ' With no incoming foreign keys left, one-to-many support is
                                ' switched off and every child grid setting is discarded.
                                If (foreignKeysReferences.Length = 0) Then

                                    predefinedPageKey.PanelProps.IsOneToManyConfigured = False
                                    predefinedPageKey.SupportsOneToMany = False
                                    predefinedPageKey.PanelProps.OneToManyTablePropertiesLists.Clear()
                                Else
                                    If (predefinedPageKey.PanelProps.IsOneToManyConfigured = True AndAlso _
                                       Not predefinedPageKey.PanelProps.OneToManyTablePropertiesLists Is Nothing AndAlso _
                                       predefinedPageKey.PanelProps.OneToManyTablePropertiesLists.Count > 0) Then

                                        ' A child list is kept only if some current incoming key
                                        ' comes from the same child server, database and table,
                                        ' compared ignoring case. Unmatched indices are inserted
                                        ' at the front of arrId, so removal runs from the highest
                                        ' down: unmatched indices 1 and 3 give arrId [3, 1], and
                                        ' removing 3 first keeps index 1 pointing at the original
                                        ' item.
                                        Dim currentIndex As Integer = 0
                                        Dim arrId As New ArrayList
                                        Dim item As TablePropertiesList

                                        For Each item In predefinedPageKey.PanelProps.OneToManyTablePropertiesLists
                                            Dim found As Boolean = False
                                            For Each key As ForeignKey In foreignKeysReferences
                                                If (BaseClasses.Utils.StringUtils.InvariantUCase(key.ChildTable.Connection.DatabaseServer).Equals( _
                                                BaseClasses.Utils.StringUtils.InvariantUCase(item.DatabaseServer))) AndAlso _
                                                (BaseClasses.Utils.StringUtils.InvariantUCase(key.ChildTable.Connection.DatabaseName).Equals( _
                                                BaseClasses.Utils.StringUtils.InvariantUCase(item.DatabaseName))) AndAlso _
                                                (BaseClasses.Utils.StringUtils.InvariantUCase(key.ChildTable.TableName).Equals( _
                                                BaseClasses.Utils.StringUtils.InvariantUCase(item.TableName))) Then
                                                    found = True
                                                    Exit For
                                                End If
                                            Next
                                            If (Not found) Then
                                                arrId.Insert(0, currentIndex)
                                            End If
                                            currentIndex += 1
                                        Next
                                        For Each id In arrId
                                            predefinedPageKey.PanelProps.OneToManyTablePropertiesLists.RemoveAt(id)
                                        Next
                                        ' After pruning, the page counts as configured only while
                                        ' a remaining child list is still selected.
                                        predefinedPageKey.PanelProps.IsOneToManyConfigured = False
                                        For Each item In predefinedPageKey.PanelProps.OneToManyTablePropertiesLists
                                            If (item.Selected) Then
                                                predefinedPageKey.PanelProps.IsOneToManyConfigured = True
                                                Exit For
                                            End If
                                        Next
                                    End If
                                End If
                            End If
                        End If
                    End If

                    'Delete the predfined page if
                    '1) The predefined page, points to a database, table which is not found in the schema, or 
                    If (Not deletePage) Then
                        '2) The layout file does not exist or
                        If Not System.IO.File.Exists(predefinedPageKey.DestinationLaoutPageFullPath) OrElse _
                        Not System.IO.File.Exists(predefinedPageKey.DestinationCDFFullPath) Then
                            ' Pages that passed the schema check are still doomed when their
                            ' layout file or their CDF file is missing on disk; the two checks are
                            ' exclusive, so a page enters dupePages at most once.
                            dupePages.Add(predefinedPageKey)
                        End If
                    End If
                Next
            Next

            ' newMap collects, once per table, the table definitions of doomed pages, keyed by the
            ' upper-cased 'server<>database<>table' string.
            newMap = New Hashtable()
            'Delete all pages slated for deletion
            For Each predefinedPageKey In dupePages
                ' Sign-in and sign-out pages are removed like the others but never contribute
                ' their table; a page without a table definition does not either.
                If Not (predefinedPageKey.PagePanelProps.PanelTemplateObj.PanelType = "Sign In" OrElse _
                predefinedPageKey.PagePanelProps.PanelTemplateObj.PanelType = "Sign Out") Then
                    'Store the table with layout as the key.
                    serverDatabaseTableKey = predefinedPageKey.DatabaseServerName & "<>" & _
                                                predefinedPageKey.DatabaseName & "<>" & predefinedPageKey.TableName
                    If Not newMap.ContainsKey(BaseClasses.Utils.StringUtils.InvariantUCase(serverDatabaseTableKey)) AndAlso _
                    (Not predefinedPageKey.PanelProps.TablePropsList Is Nothing) AndAlso _
                    Not predefinedPageKey.PanelProps.TablePropsList.TableDef Is Nothing Then
                        newMap.Add(BaseClasses.Utils.StringUtils.InvariantUCase(serverDatabaseTableKey), _
                            predefinedPageKey.PanelProps.TablePropsList.TableDef)
                    End If
                End If
                PagesMap.DeletePage(predefinedPageKey.DatabaseServerName, predefinedPageKey.DatabaseName, predefinedPageKey.TableName, predefinedPageKey.DestinationLayoutPageName)
                DeleteAlreadUsedPageName(predefinedPageKey.DestinationLayoutPageName)
            Next

            ' Page lists left empty are gathered first and dropped afterwards, since PagesMap.Keys
            ' is being enumerated at the same time.
            tablesToDelete = New ArrayList(50)
            'Delete all tables that have no pages
            For Each serverDatabaseTableKey In PagesMap.Keys()
                pageList = PagesMap.GetPageListUsingKey(serverDatabaseTableKey)
                If pageList.Count = 0 Then
                    tablesToDelete.Add(serverDatabaseTableKey)
                End If
            Next
            For Each serverDatabaseTableKey In tablesToDelete
                PagesMap.DeletePageList(serverDatabaseTableKey)
            Next

            'Add menus to all the tables
            Dim tableDefinitionsToAddMenusFor As New List(Of XmlTableDefinition)

            ' Only tables that lost every page are returned; a table still holding pages after the
            ' cleanup is left out. GetPageList may give Nothing for a list just dropped, which
            ' counts as empty.
            For Each tableDef As XmlTableDefinition In newMap.Values
                If Not tableDef Is Nothing Then
                    Dim pagesForTable As PreDefinedPageProperties() = PagesMap.GetPageList(tableDef.Connection.DatabaseServer, tableDef.Connection.DatabaseName, tableDef.TableName)
                    If (pagesForTable Is Nothing OrElse pagesForTable.Length = 0) Then
                        tableDefinitionsToAddMenusFor.Add(tableDef)
                    End If
                End If
            Next

            Return tableDefinitionsToAddMenusFor
        End Function

        Friend Sub RebuildPages(ByVal tableDefs As List(Of XmlTableDefinition), ByVal schemaMgr As SchemaManager)
            ' Stops at the first table whose rebuild reports the single 'Cancel' entry; any other
            ' error list is ignored here.
            For Each tableDef As XmlTableDefinition In tableDefs
                Dim errorMessages As ArrayList = RebuildPages(tableDef, schemaMgr)

                If (Not errorMessages Is Nothing) AndAlso errorMessages.Count = 1 AndAlso DirectCast(errorMessages.Item(0), String) = "Cancel" Then
                    Return
                End If
            Next
        End Sub

        Friend Function RebuildPages(ByVal tableDef As XmlTableDefinition, ByVal schemaMgr As SchemaManager) As ArrayList
            Dim errorMessages As New ArrayList
            Dim pageList As New ArrayList

            ' Null arguments return an empty list, not Nothing.
            If tableDef Is Nothing Then Return errorMessages
            If schemaMgr Is Nothing Then Return errorMessages

            Dim pageProps() As PreDefinedPageProperties
            pageProps = PagesMap.GetPageList(tableDef.Connection.DatabaseServer, tableDef.Connection.DatabaseName, tableDef.TableName)

            ' A snapshot of the table's pages is passed to ProcessPage as the list of pages taking
            ' part in this run.
            For Each pageProp As PreDefinedPageProperties In pageProps
                pageList.Add(pageProp)
            Next

            For Each pageProp As PreDefinedPageProperties In pageProps
                Try
                    ' Fills the page's map entry with table properties before regeneration; the
                    ' Changed flag below is what makes ProcessPage rebuild it.
                    GetTablePage(tableDef, pageProp.DestinationLayoutPageName, schemaMgr, True, True)
                    'Set the changed flag so that we can create menus for these predfined pages.
                    pageProp.PanelProps.Changed = True
                    ' ProcessPage returns False only when the user cancels the theme-overwrite
                    ' dialog; the list is then reduced to 'Cancel' and the remaining pages are
                    ' skipped.
                    If Not ProcessPage(pageProp, tableDef, schemaMgr, False, False, pageList) Then
                        errorMessages.Clear()
                        errorMessages.Add("Cancel")
                        Return errorMessages
                    End If
                Catch ex As Exception
                    ' Any other failure is recorded by message and the loop moves on to the next
                    ' page.
                    errorMessages.Add(ex.Message)
                End Try
            Next

            ' Finishing the loop returns Nothing, so callers see a list only from the null guards
            ' or the cancel path.
            Return Nothing
        End Function

        Friend Function ApplyToAll(ByVal selectedTableDef As XmlTableDefinition, ByVal predefinedPageToCopy As PreDefinedPageProperties, _
                                    ByVal schemaMgr As SchemaManager, ByRef schemaChanged As Boolean) As PreDefinedPageProperties()

            Dim readOnlyPageList As New ArrayList
            schemaChanged = False
            Dim serverName As String
            Dim databaseName As String
            Dim tableName As String

            'predefinedPageToCopy is the layout of tools/one-many page 
            If Not predefinedPageToCopy Is Nothing Then
                ' Save the column settings of the selected table as they might have displayName changes 
                serverName = selectedTableDef.Connection.DatabaseServer
                databaseName = selectedTableDef.Connection.DatabaseName
                tableName = selectedTableDef.TableName

                ' Writes each field's display name from the page being copied back onto its schema
                ' column, comparing with the column's previous value to set schemaChanged.
                For Each tableProp As TableProperties In predefinedPageToCopy.PanelProps.TablePropsList
                    ' Get the column
                    Dim column As ColumnDefinition = selectedTableDef.GetColumnByAnyName(tableProp.FieldName)

                    Dim defaultName As String = ""

                    ' Virtual tables build the default from the column's table alias plus its
                    ' display name, others from the field name; both go through
                    ' ConvertDBNameToUIName with truncation, and the column must be found by
                    ' GetColumnByAnyName.
                    If selectedTableDef.Type = Definition.TABLETYPES.VIRTUAL Then
                        defaultName = CommonUtils.ConvertDBNameToUIName(column.TableAliasName + " " + column.DisplayName, True)
                    Else
                        defaultName = CommonUtils.ConvertDBNameToUIName(tableProp.FieldName, True)
                    End If

                    'store the old display Name, to check schema changed flag
                    Dim oldDName As String = column.DefaultUiName

                    ' A display name equal to the computed default is stored as the
                    ' "%LANRODEX_DEFAULT%" marker rather than as text.
                    If tableProp.DisplayName = defaultName Then
                        column.DefaultUiName = "%LANRODEX_DEFAULT%"
                    Else
                        column.DefaultUiName = tableProp.DisplayName 'change the column settings to new display name
                    End If

                    If oldDName <> column.DefaultUiName Then
                        schemaChanged = True
                    End If
                Next

                ' Save errors are caught and ignored; schemaChanged still reports the in-memory
                ' change.
                If schemaChanged Then
                    Try
                        ApplicationFunctions.SaveSourceXML(selectedTableDef)  'save the changes(schema)
                    Catch ex As Exception
                    End Try
                End If


                Dim pageProps() As PreDefinedPageProperties
                pageProps = PagesMap.GetPageList(serverName, databaseName, tableName)

                'In the list of pages for the table, modify predefined page and save only the panels which are of template same as the predefined page(page to copy).
                Dim pageProp As PreDefinedPageProperties
                ' Each page of the table is reloaded through GetTablePage before copying; pages
                ' flagged read-only are collected for the caller untouched, the rest receive the
                ' copied settings and are flagged Changed for the next Process run.
                For Each pageProp In pageProps

                    pageProp = GetTablePage(selectedTableDef, pageProp.DestinationLayoutPageName, schemaMgr, True, True)

                    If pageProp.IsReadOnly Then
                        readOnlyPageList.Add(pageProp)
                    Else

                        UpdatePageProperties(selectedTableDef, predefinedPageToCopy, pageProp, schemaMgr)
                        pageProp.PanelProps.Changed = True
                    End If

                Next

            End If

            ' An empty array comes back when predefinedPageToCopy is Nothing.
            Return CType(readOnlyPageList.ToArray(GetType(PreDefinedPageProperties)), PreDefinedPageProperties())
        End Function

        ''' <summary>
        ''' Checks whether the given table has any predefined pages created for it.
        ''' </summary>
        ''' <param name="selectedTableDef">The selected table.</param>
        ''' <returns>True if table has atleast one predefined page create for it.</returns>
        ''' <remarks></remarks>
        Friend Function TableHasPages(ByVal selectedTableDef As XmlTableDefinition) As Boolean
            If selectedTableDef Is Nothing Then Return False

            Dim pageProps() As PreDefinedPageProperties
            pageProps = PagesMap.GetPageList(selectedTableDef.Connection.DatabaseServer, selectedTableDef.Connection.DatabaseName, selectedTableDef.TableName)
            ' GetPageList must return an array, possibly empty, for a table with no pages.
            Return (pageProps.Length > 0)
        End Function

        Friend Function GetTablePages(ByVal selectedTableDef As XmlTableDefinition, ByVal schemaMgr As SchemaManager) As PreDefinedPageProperties()
            Dim pageProps() As PreDefinedPageProperties
            Dim foreignKeysReferences() As ForeignKey
            Dim pageProp As PreDefinedPageProperties
            Dim initialized As Boolean
            Dim canProcessOneToMany As Boolean

            ' A Nothing table yields an empty array rather than Nothing.
            If selectedTableDef Is Nothing Then Return CType(New ArrayList(1).ToArray(GetType(PreDefinedPageProperties)), PreDefinedPageProperties())

            pageProps = PagesMap.GetPageList(selectedTableDef.Connection.DatabaseServer, selectedTableDef.Connection.DatabaseName, selectedTableDef.TableName)

            initialized = False
            canProcessOneToMany = False
            If Not schemaMgr Is Nothing Then
                ' Only pages without table properties get SupportsOneToMany set, and the
                ' foreign-key lookup runs at most once per call, on the first such page; without a
                ' schema manager the pages are returned unchanged.
                For Each pageProp In pageProps
                    If (pageProp.PanelProps.TablePropsList Is Nothing) Then
                        If (Not initialized) Then
                            foreignKeysReferences = schemaMgr.GetTableLinkedForeignKeyReferences(selectedTableDef.Connection.DatabaseServer, selectedTableDef.Connection.DatabaseName, selectedTableDef.TableName)
                            If (foreignKeysReferences.Length > 0) Then
                                canProcessOneToMany = True
                            End If
                            initialized = True
                        End If
                        pageProp.SupportsOneToMany = canProcessOneToMany
                    End If
                Next
            End If

            Return pageProps
        End Function

        Friend Function GetTablePage(ByVal selectedTableDef As XmlTableDefinition, ByVal pageName As String, _
                                            ByVal schemaMgr As SchemaManager, _
                                            ByVal initializeOneToMany As Boolean, _
                                            ByVal initializeManyToMany As Boolean) As PreDefinedPageProperties

            ' Delegates with forceIntialize False, so pages already holding table properties are
            ' reloaded only if their own ForceInitialize flag is set.
            Return GetTablePage(selectedTableDef, pageName, schemaMgr, initializeOneToMany, initializeManyToMany, False)
        End Function

        Friend Function GetTablePage(ByVal selectedTableDef As XmlTableDefinition, ByVal pageName As String, _
                                            ByVal schemaMgr As SchemaManager, _
                                            ByVal initializeOneToMany As Boolean, _
                                            ByVal initializeManyToMany As Boolean, _
                                            ByVal forceIntialize As Boolean) As PreDefinedPageProperties
            Dim pageProp As PreDefinedPageProperties
            Dim foreignKeysReferences() As ForeignKey
            Dim foreignKeyReferences As ArrayList

            ' Returns Nothing when either argument is Nothing.
            If (selectedTableDef Is Nothing) OrElse (schemaMgr Is Nothing) Then Return Nothing

            ' The caller's definition is swapped for the currently linked one, so the page is
            ' looked up and filled against current schema data.
            selectedTableDef = schemaMgr.GetCurrentlyLinkedTableDefinition(selectedTableDef.Connection.DatabaseServer, selectedTableDef.Connection.DatabaseName, _
                selectedTableDef.TableName)

            pageProp = PagesMap.GetPage(selectedTableDef.Connection.DatabaseServer, _
                                        selectedTableDef.Connection.DatabaseName, _
                                        selectedTableDef.TableName, pageName)

            ' Reloading is skipped only when table properties exist and neither forceIntialize nor
            ' the page's ForceInitialize is set; the skip also bypasses the support-flag checks,
            ' while display-foreign-key and child-list set-up after the label still run.
            If Not pageProp.PanelProps.TablePropsList Is Nothing Then
                'Populate the table properties list if it is already not populated.
                If Not forceIntialize AndAlso Not pageProp.ForceInitialize Then
                    GoTo SKIP_TABLE_PROPERTIES
                End If
            End If
            'Setting up the tables properties list
            If pageProp.PagePanelProps.IsNew Then
                'If the page is new and not saved, initialize the data as default
                SetupDefaultTableProperties(selectedTableDef, pageProp, schemaMgr)
            Else
                'Load the page to get the pages props from the directory files.
                Dim instantiator As PredefinedPageInstantiator = New PredefinedPageInstantiator()
                ' If the layout file cannot be loaded, the page is returned as it stands, without
                ' the steps after the label and without resetting its read-only flag.
                If Not instantiator.Initialize(pageProp.DestinationLaoutPageFullPath, schemaMgr, False) Then Return pageProp
                Dim loadedPredefinedPage As PreDefinedPageProperties = instantiator.PreDefinedPageProps

                ' The loaded page's table, child list, control-name and button settings are copied
                ' onto the existing map entry instead of replacing it, so references to that entry
                ' held elsewhere see the new data.
                pageProp.PanelProps.TablePropsList = loadedPredefinedPage.PanelProps.TablePropsList
                pageProp.SupportsOneToMany = loadedPredefinedPage.SupportsOneToMany
                pageProp.SupportsManyToMany = loadedPredefinedPage.SupportsManyToMany
                pageProp.PanelProps.IsOneToManyConfigured = loadedPredefinedPage.PanelProps.IsOneToManyConfigured
                pageProp.PanelProps.OneToManyTablePropertiesLists = loadedPredefinedPage.PanelProps.OneToManyTablePropertiesLists
                pageProp.PanelProps.ManyToManyTablePropertiesLists = loadedPredefinedPage.PanelProps.ManyToManyTablePropertiesLists
                pageProp.PanelProps.ControlNamesMap = loadedPredefinedPage.PanelProps.ControlNamesMap
                pageProp.PanelProps.UsedControlNames = loadedPredefinedPage.PanelProps.UsedControlNames

                pageProp.PanelProps.SaveButtonSelected = loadedPredefinedPage.PanelProps.SaveButtonSelected
                pageProp.PanelProps.OKButtonSelected = loadedPredefinedPage.PanelProps.OKButtonSelected
                pageProp.PanelProps.CancelButtonSelected = loadedPredefinedPage.PanelProps.CancelButtonSelected
            End If

            ' Support flags are only ever raised here, never cleared: in-use incoming keys enable
            ' one-to-many, in-use many-to-many references enable many-to-many.
            foreignKeysReferences = schemaMgr.GetInUseTableLinkedForeignKeyReferences(selectedTableDef.Connection.DatabaseServer, selectedTableDef.Connection.DatabaseName, selectedTableDef.TableName)
            If (foreignKeysReferences.Length > 0) Then
                pageProp.SupportsOneToMany = True
            End If
            foreignKeyReferences = schemaMgr.GetInUseTableLinkedManyToManyKeyReferences(selectedTableDef.Connection.DatabaseServer, _
                    selectedTableDef.Connection.DatabaseName, selectedTableDef.TableName, False)
            If (foreignKeyReferences.Count > 0) Then
                pageProp.SupportsManyToMany = True
            End If

SKIP_TABLE_PROPERTIES:

            'Populates the tables property list, this process will populate list of 
            'display foreign key as lists.
            If Not pageProp.PanelProps.TablePropsList Is Nothing Then
                ' The main list may change its display-foreign-key choice (True); child lists
                ' below are passed False.
                PopulateDisplayForeignKeyAsInfromation(pageProp.PanelProps.TablePropsList, schemaMgr, True)
            End If

            'Setting up one to many table properties list            
            If initializeOneToMany AndAlso pageProp.PanelProps.OneToManyTablePropertiesLists.Count = 0 Then
                ' Child one-to-many lists are built only when none exist, so saved selections
                ' survive; the initializer works on a one-element list holding this page.
                Dim foreignKeysPointingToTableDef() As ForeignKey
                foreignKeysPointingToTableDef = schemaMgr.GetInUseTableLinkedForeignKeyReferences(selectedTableDef.Connection.DatabaseServer, selectedTableDef.Connection.DatabaseName, selectedTableDef.TableName)
                'Need to consider many-1
                Dim tempPredefPagesObj As New ArrayList(1)
                tempPredefPagesObj.Add(pageProp)
                InitializeOneToManyTablePropertiesLists(selectedTableDef, foreignKeysPointingToTableDef, tempPredefPagesObj, schemaMgr)
            End If

            If pageProp.PanelProps.OneToManyTablePropertiesLists.Count > 0 Then
                Dim tablePropsList As TablePropertiesList
                For Each tablePropsList In pageProp.PanelProps.OneToManyTablePropertiesLists
                    If Not tablePropsList Is Nothing Then
                        PopulateDisplayForeignKeyAsInfromation(tablePropsList, schemaMgr, False)
                    End If
                Next
            End If

            'Setting up many to many table properties list            
            If initializeManyToMany AndAlso pageProp.PanelProps.ManyToManyTablePropertiesLists.Count = 0 Then
                ' Collects the other parent tables of each junction: for every many-to-many key
                ' whose parent is not this table, that parent is resolved on the junction's server
                ' and database, and unlinked parents are skipped.
                Dim otherParent As New ArrayList
                Dim manyToManyKeyReferences As ArrayList
                Dim fk As ForeignKey
                manyToManyKeyReferences = schemaMgr.GetInUseTableLinkedManyToManyKeyReferences(selectedTableDef.Connection.DatabaseServer, selectedTableDef.Connection.DatabaseName, selectedTableDef.TableName, False)
                For Each fk In manyToManyKeyReferences
                    If (Not fk.ParentTable = selectedTableDef.TableName) Then
                        Dim td As XmlTableDefinition = schemaMgr.GetCurrentlyLinkedTableDefinition(fk.ChildTable.Connection.DatabaseServer, fk.ChildTable.Connection.DatabaseName, fk.ParentTable)
                        If Not td Is Nothing Then
                            otherParent.Add(td)
                        End If
                    End If
                Next

                'Need to consider one-many-1
                Dim tempPredefPagesObj As New ArrayList(1)
                tempPredefPagesObj.Add(pageProp)

                InitializeManyToManyTablePropertiesLists(selectedTableDef, otherParent, tempPredefPagesObj, schemaMgr, manyToManyKeyReferences)
            End If

            ' Clearing ForceInitialize lets the next plain call take the fast path past the
            ' reload.
            If (pageProp.ForceInitialize) OrElse (forceIntialize) Then
                pageProp.ForceInitialize = False
            End If

            ' Every full pass resets IsReadOnly and ErrorMessage.
            PopulateReadFlag(pageProp)
            Return pageProp
        End Function

        Friend Function GetTablePage(ByVal serverName As String, ByVal databaseName As String, _
                               ByVal tableName As String, ByVal pageName As String) As PreDefinedPageProperties
            Dim pageProp As PreDefinedPageProperties
            ' Plain lookup with no loading or initialization; the entry may still lack table
            ' properties.
            pageProp = PagesMap.GetPage(serverName, databaseName, tableName, pageName)
            Return pageProp
        End Function

        Private Sub PopulateDisplayForeignKeyAsInfromation(ByVal tablePropsList As TablePropertiesList, ByVal schemaMgr As SchemaManager, ByVal allowChangingList As Boolean)
            If Not tablePropsList Is Nothing Then
                ' Needs both a table definition and a schema manager; otherwise nothing is
                ' touched.
                If tablePropsList.TableDef Is Nothing Then Exit Sub
                If schemaMgr Is Nothing Then Exit Sub

                Dim atLeastOneDisplayFkIsEnabled As Boolean = False

                ' Fields whose column cannot be found keep their settings; fields with explicit
                ' foreign keys get a dropdown list of parent columns, others a blank placeholder.
                For Each tableProps As TableProperties In tablePropsList
                    Dim columnDef As ColumnDefinition = tablePropsList.TableDef.GetColumnByAnyName(tableProps.FieldName)
                    If (Not columnDef Is Nothing) Then
                        Dim foreignKeys As ArrayList = columnDef.GetForeignKeys(False, ForeignKey.ForeignKeyType.Explicit)
                        If (Not foreignKeys Is Nothing) AndAlso (foreignKeys.Count > 0) Then
                            atLeastOneDisplayFkIsEnabled = True
                            'If the list is not populated for this table properties, then populate it.
                            If (tableProps.DisplayForeignKeyAsValueList Is Nothing) Then
                                ' The list is built only once and kept; later calls only recompute
                                ' its enabled state and selection.
                                tableProps.DisplayForeignKeyAsValueList = New ArrayList(25)
                                'Fill the list with all the columns one by one.
                                For Each fk As ForeignKey In foreignKeys
                                    ' The parent table is resolved on the child table's own server
                                    ' and database, and only the first column of each key supplies
                                    ' the parent column name.
                                    Dim parentTableDef As XmlTableDefinition = schemaMgr.GetCurrentlyLinkedTableDefinition( _
                                         tablePropsList.TableDef.Connection.DatabaseServer, _
                                         tablePropsList.TableDef.Connection.DatabaseName, _
                                         fk.ParentTable)
                                    Dim fkColumn As ForeignKeyColumn = CType(fk.Columns.Item(0), ForeignKeyColumn)
                                    If Not parentTableDef Is Nothing Then
                                        'one item for the foreign key and parent key
                                        For Each colDef As ColumnDefinition In parentTableDef.GetColumns()
                                            ' Every parent column whose type isDisplayFKAs accepts
                                            ' becomes one choice, labelled with that column's
                                            ' display name; keys whose parent is not linked add
                                            ' nothing.
                                            If AppWizardUtils.isDisplayFKAs(colDef.Type) Then
                                                Dim item As New DisplayForeignKeyAsItem( _
                                                    True, _
                                                    fk.Name, fk.Type, fk.ParentTable, fkColumn.ParentName, _
                                                    colDef.DisplayName)
                                                tableProps.DisplayForeignKeyAsValueList.Add(item)
                                            End If
                                        Next
                                    Else
                                        'parent table was not found, simply not show the foreign key
                                    End If
                                Next

                                ' With no usable parent columns a single disabled placeholder item
                                ' is stored and the list is hidden.
                                If (tableProps.DisplayForeignKeyAsValueList.Count = 0) Then
                                    Dim item As New DisplayForeignKeyAsItem( _
                                        False, _
                                        "", SchemaManagement.ForeignKey.ForeignKeyType.Explicit, "", "", "")
                                    tableProps.DisplayForeignKeyAsValueList.Add(item)
                                    tableProps.DisplayForeignKeyAsEnabled = False
                                    tableProps.DisplayForeignKeyAsValueListVisible = False
                                Else
                                    ' Choices are sorted by display name and the field's own
                                    ' display name is then inserted at index 0, so index 0 always
                                    ' means showing the field itself. Example: choices 'Name' and
                                    ' 'City' for field 'Customer ID' become [Customer ID, City,
                                    ' Name].
                                    tableProps.DisplayForeignKeyAsValueList.Sort(New DisplayForeignKeyAsItemComparer)

                                    'Add the first item (column name) to the beginning of the list
                                    Dim item As New DisplayForeignKeyAsItem( _
                                        False, _
                                        "", SchemaManagement.ForeignKey.ForeignKeyType.Explicit, "", "", columnDef.DisplayName)
                                    tableProps.DisplayForeignKeyAsValueList.Insert(0, item)
                                End If
                            End If

                            ' The enabled state follows allowChangingList on every call, for every
                            ' field with explicit keys.
                            tableProps.DisplayForeignKeyAsEnabled = allowChangingList

                            tableProps.DisplayForeignKeyAsValue = Nothing
                            'Find the item to select by default in the dropdown.
                            'This should be the first found display foreign key as.
                            For Each fk As ForeignKey In foreignKeys
                                If (Not fk.Columns Is Nothing) AndAlso (fk.Columns.Count = 1) Then
                                    Dim fkColumn As ForeignKeyColumn = CType(fk.Columns.Item(0), ForeignKeyColumn)
                                    If (fkColumn.DisplayAs IsNot Nothing) AndAlso (fkColumn.DisplayAs.Trim() <> "") Then
                                        'found it, select the item
                                        For Each part As String In Split(fkColumn.DisplayAs, " ")
                                            Dim item As New DisplayForeignKeyAsItem( _
                                            True, _
                                            fk.Name, fk.Type, fk.ParentTable, fkColumn.ParentName, fkColumn.DisplayAs)
                                            tableProps.DisplayForeignKeyAsValue = item
                                            Exit For
                                        Next
                                        Exit For
                                    End If
                                End If
                            Next
                            ' Without a DisplayAs the selection is index 0, the field itself.
                            ' Otherwise entries from index 1 are scanned for the first whose
                            ' DisplayAsColumn equals the chosen one ignoring case; with no match
                            ' the index keeps its previous value.
                            If tableProps.DisplayForeignKeyAsValue Is Nothing Then
                                tableProps.DisplayForeignKeySelectedValueIndex = 0
                            Else
                                Dim i As Integer
                                For i = 1 To tableProps.DisplayForeignKeyAsValueList.Count - 1
                                    Dim item As DisplayForeignKeyAsItem = _
                                        CType(tableProps.DisplayForeignKeyAsValueList(i), DisplayForeignKeyAsItem)
                                    If BaseClasses.Utils.StringUtils.InvariantUCase(item.DisplayAsColumn).Equals(BaseClasses.Utils.StringUtils.InvariantUCase(tableProps.DisplayForeignKeyAsValue.DisplayAsColumn)) Then
                                        tableProps.DisplayForeignKeySelectedValueIndex = i
                                        Exit For
                                    End If
                                Next
                            End If
                        Else
                            ' Fields without explicit keys get a fresh list with one blank string
                            ' entry, disabled and hidden, replacing any earlier list.
                            tableProps.DisplayForeignKeyAsValueList = New ArrayList
                            tableProps.DisplayForeignKeyAsValueList.Add("      ")
                            tableProps.DisplayForeignKeyAsEnabled = False
                            tableProps.DisplayForeignKeyAsValueListVisible = False
                        End If
                    End If
                Next

                ' If no field has an explicit key, the display-foreign-key setting is disabled and
                ' hidden for every field.
                If Not atLeastOneDisplayFkIsEnabled Then
                    For Each tableProps As TableProperties In tablePropsList
                        tableProps.DisplayForeignKeyAsEnabled = False
                        tableProps.DisplayForeignKeyAsVisible = False
                    Next
                End If
            End If
        End Sub

        Private Sub PopulateReadFlag(ByVal predefinedPage As PreDefinedPageProperties)
            ' Every page that passes through GetTablePage's full path ends up editable and without
            ' an error message.
            predefinedPage.IsReadOnly = False
            predefinedPage.ErrorMessage = ""
        End Sub

        Friend Shared Function GetCheckSum(ByVal fileContent As String) As String
            ' The signature joins the content's hash code and its length with a hyphen. Example: a
            ' 1234-character text whose hash code is 56789 gives '56789-1234'.
            Return fileContent.GetHashCode().ToString() & "-" & fileContent.Length
        End Function

        Friend Shared Function CanRebuildPage(ByVal cdfFilePath As String) As Boolean
            Dim expectedCheckSum As String
            Dim actualCheckSum As String

            'Check to see if the file exists and is an xml file.
            If cdfFilePath Is Nothing OrElse cdfFilePath.Trim() = "" Then Return False
            ' Returns False for a blank path, a missing file or an extension other than .xml,
            ' compared ignoring case.
            If Not System.IO.File.Exists(cdfFilePath) Then Return False
            If Not BaseClasses.Utils.StringUtils.InvariantUCase(System.IO.Path.GetExtension(cdfFilePath)).Equals(".XML") Then Return False

            'Check to see if the cdf exists
            Dim cdfFileName As String = _
                System.IO.Path.GetDirectoryName(cdfFilePath) + "\" + _
                System.IO.Path.GetFileNameWithoutExtension(cdfFilePath) + ".html"
            ' The companion is the same name with .html in the same folder, e.g.
            ' 'Pages\ShowOrders.xml' pairs with 'Pages\ShowOrders.html'; without it the page
            ' cannot be rebuilt.
            If Not System.IO.File.Exists(cdfFileName) Then Return False

            actualCheckSum = GetCheckSum(CommonUtils.ReadTextFile(cdfFileName))
            expectedCheckSum = ""
            ' A CDF that cannot be parsed, or lacks a CheckSum attribute, leaves the expected
            ' value empty, which never equals a signature because every signature contains a
            ' hyphen.
            Try
                Dim cdf As New GalvaVik.Designer.Cdf.ComponentDefinition(cdfFilePath)
                If cdf.IsSelfAttributeExisting("CheckSum") Then
                    expectedCheckSum = cdf.GetSelfAttribute("CheckSum", Nothing)
                End If
            Catch ex As Exception

            End Try

            ' True only when the stored signature matches the current .html content, meaning that
            ' file is unchanged since SetCheckSum last stamped it.
            If Not actualCheckSum.Equals(expectedCheckSum) Then
                Return False
            End If
            Return True
        End Function

        Friend Shared Sub SetCheckSum(ByVal cdfFilePath As String)
            Dim expectedCheckSum As String
            Dim actualCheckSum As String

            'Check to see if the file exists and is an xml file.
            If cdfFilePath Is Nothing OrElse cdfFilePath.Trim() = "" Then Return
            If Not System.IO.File.Exists(cdfFilePath) Then Return
            If Not BaseClasses.Utils.StringUtils.InvariantUCase(System.IO.Path.GetExtension(cdfFilePath)).Equals(".XML") Then Return

            'Check to see if the cdf exists
            Dim cdfFileName As String = _
                System.IO.Path.GetDirectoryName(cdfFilePath) + "\" + _
                System.IO.Path.GetFileNameWithoutExtension(cdfFilePath) + ".html"
            If Not System.IO.File.Exists(cdfFileName) Then Return

            ' Same file checks as CanRebuildPage; any failing check returns without writing
            ' anything.
            actualCheckSum = GetCheckSum(CommonUtils.ReadTextFile(cdfFileName))
            expectedCheckSum = ""
            Try
                Dim cdf As New GalvaVik.Designer.Cdf.ComponentDefinition(cdfFilePath)
                ' Stamps the signature of the current .html content into the CDF's CheckSum
                ' attribute; parse or write failures are caught and ignored.
                cdf.CreateOrUpdateSelfAttribute("CheckSum", actualCheckSum)

                ' The CDF is rewritten only when its serialized XML differs from the file on disk,
                ' so an unchanged signature leaves the file untouched.
                If Not GalvaVik.DesignerUI.PageBuilder.PageUtils.AreFileAndStringIdentical(cdfFilePath, cdf.ToStrXml()) Then
                    cdf.PrintToFile(cdfFilePath)
                End If
            Catch ex As Exception

            End Try
        End Sub

        'Deletes the pages of the selected table.
        Friend Sub DeleteSelectedTablePages(ByVal selectedTableDef As XmlTableDefinition)
            DeleteSelectedTablePages(selectedTableDef.Connection.DatabaseServer, selectedTableDef.Connection.DatabaseName, selectedTableDef.TableName)
        End Sub

        ''' <summary>
        ''' Deletes all the table pages for the selected table.
        ''' </summary>
        ''' <param name="serverName">The Database Server for the table to delete pages.</param>
        ''' <param name="databaseName">The Database Name for the table to delete pages.</param>
        ''' <param name="tableName">The Database Table name for which the pages needs to be deleted.</param>
        ''' <remarks></remarks>
        Friend Sub DeleteSelectedTablePages(ByVal serverName As String, ByVal databaseName As String, ByVal tableName As String)
            Dim pageProps() As PreDefinedPageProperties
            pageProps = PagesMap.GetPageList(serverName, databaseName, tableName)
            ' Each page leaves both the map and the name register, so its name becomes free for
            ' new pages.
            For Each pageProp As PreDefinedPageProperties In pageProps
                PagesMap.DeletePage(serverName, databaseName, tableName, pageProp.DestinationLayoutPageName)
                DeleteAlreadUsedPageName(pageProp.DestinationLayoutPageName)
            Next
        End Sub

        ''' <summary>
        ''' Deletes the page with the given name.
        ''' </summary>
        ''' <param name="pageName">Name of the page to be deleted.</param>
        ''' <param name="databaseServer">Database server of the table.</param>
        ''' <param name="databaseName">Database name of the table.</param>
        ''' <param name="tableName">Table for which the page needs to be deleted.</param>
        ''' <remarks></remarks>
        Friend Sub DeletePage(ByVal pageName As String, _
            ByVal databaseServer As String, ByVal databaseName As String, _
            ByVal tableName As String)
            Dim pageProp As PreDefinedPageProperties = PagesMap.GetPage(databaseServer, databaseName, _
                                                                  tableName, pageName)
            ' Unknown names are ignored; a found page is removed from the map and its name
            ' released.
            If (Not pageProp Is Nothing) Then
                PagesMap.DeletePage(databaseServer, databaseName, tableName, pageName)
                DeleteAlreadUsedPageName(pageName)
            End If

        End Sub

        Friend Sub DeletePage(ByVal pageName As String, _
                            ByVal tableDef As XmlTableDefinition)
            DeletePage(pageName, tableDef.Connection.DatabaseServer, tableDef.Connection.DatabaseName, tableDef.TableName)
        End Sub
        ''' <summary>
        ''' For the given table, if it was earlier marked for deletion, turn off the flag.
        ''' </summary>
        ''' <param name="serverName">Database server of the table.</param>
        ''' <param name="databaseName">Database name of the table.</param>
        ''' <param name="tableName">Table for which the page needs to be deleted.</param>
        ''' <remarks></remarks>
        Friend Sub UnDeleteSelectedTablePages(ByVal serverName As String, ByVal databaseName As String, ByVal tableName As String)
            Dim pageProps() As PreDefinedPageProperties
            pageProps = PagesMap.GetPageList(serverName, databaseName, tableName)
            ' Clears RemoveTableDelete on every page of the table; nothing is added back to the
            ' map.
            For Each pageProp As PreDefinedPageProperties In pageProps
                pageProp.RemoveTableDelete = False
            Next
        End Sub


        ''' <summary>
        ''' Update the predefined page props for the destinationPredefinedPage  based the sourcePredefinedPage settings.
        ''' </summary>
        ''' <param name="tableDef">Selected table definition.</param>
        ''' <param name="sourcePredefinedPage">Predfined page properties to be copied.</param>
        ''' <param name="destinationPredefinedPage">Destination page properties to be copied to.</param>
        ''' <param name="schemaMgr">The schama manager.</param>
        ''' <remarks></remarks>
        Private Sub UpdatePageProperties(ByVal tableDef As XmlTableDefinition, ByVal sourcePredefinedPage As PreDefinedPageProperties, ByVal destinationPredefinedPage As PreDefinedPageProperties, ByVal schemaMgr As SchemaManager)
            If (Not sourcePredefinedPage Is Nothing) Then
                If (destinationPredefinedPage Is Nothing) Then
                    Return
                End If

                ' Copying a page onto itself, judged by layout page name, does nothing.
                If sourcePredefinedPage.DestinationLayoutPageName = destinationPredefinedPage.DestinationLayoutPageName Then
                    Return
                End If

                Dim templateTypeEditable As Boolean
                Dim sourceTemplateTypeTable As Boolean
                Dim destinationTemplateTypeTable As Boolean
                Dim sourceTablePropsList, destinationTablePropsList As TableProperties
                Dim propertiesList As New ArrayList

                ' IsTemplateTypeEditable and IsTemplateTypeTable throw ArgumentException for panel
                ' types outside their five known values, so the source page must use one of them;
                ' the destination type is checked only once a field matches.
                templateTypeEditable = IsTemplateTypeEditable(sourcePredefinedPage.PanelProps.PanelTemplateObj.PanelType)
                sourceTemplateTypeTable = IsTemplateTypeTable(sourcePredefinedPage.PanelProps.PanelTemplateObj.PanelType)

                'Update the Table properties only for common tableproperties among both the pages
                For Each sourceTablePropsList In sourcePredefinedPage.PanelProps.TablePropsList
                    ' Fields are matched by name ignoring case. Visibility, display name and null
                    ' display always copy; edit flags only between editable types; ShowLabel only
                    ' between single-record types; sorting, filtering, justification and totals
                    ' only between multi-record types.
                    For Each destinationTablePropsList In destinationPredefinedPage.PanelProps.TablePropsList
                        'Find the common table properties
                        If BaseClasses.Utils.StringUtils.InvariantUCase(destinationTablePropsList.FieldName).Equals(BaseClasses.Utils.StringUtils.InvariantUCase(sourceTablePropsList.FieldName)) Then
                            'Update the common elements excluding the panel type specific properties and the schema table properties.
                            destinationTablePropsList.ShowField = sourceTablePropsList.ShowField
                            destinationTablePropsList.DisplayName = sourceTablePropsList.DisplayName
                            destinationTablePropsList.ShowNull = sourceTablePropsList.ShowNull

                            Dim destinationTemplateTypeEditable As Boolean = IsTemplateTypeEditable(destinationPredefinedPage.PanelProps.PanelTemplateObj.PanelType)

                            'Update the page props if source and the destination templates are both edit pages.
                            If templateTypeEditable = True AndAlso destinationTemplateTypeEditable = True Then
                                destinationTablePropsList.Editable = sourceTablePropsList.Editable
                                destinationTablePropsList.Required = sourceTablePropsList.Required
                            End If

                            'Update the page props if source and the destination templates are both view pages.
                            destinationTemplateTypeTable = IsTemplateTypeTable(destinationPredefinedPage.PanelProps.PanelTemplateObj.PanelType)
                            If sourceTemplateTypeTable = False AndAlso destinationTemplateTypeTable = False Then
                                destinationTablePropsList.ShowLabel = sourceTablePropsList.ShowLabel
                            End If

                            If sourceTemplateTypeTable = True AndAlso destinationTemplateTypeTable = True Then
                                destinationTablePropsList.Sortable = sourceTablePropsList.Sortable
                                destinationTablePropsList.Categorize = sourceTablePropsList.Categorize
                                destinationTablePropsList.Searchable = sourceTablePropsList.Searchable
                                destinationTablePropsList.Filter = sourceTablePropsList.Filter
                                destinationTablePropsList.Justification = sourceTablePropsList.Justification
                                destinationTablePropsList.PageTotal = sourceTablePropsList.PageTotal
                                destinationTablePropsList.GrandTotal = sourceTablePropsList.GrandTotal
                            End If

                            propertiesList.Add(destinationTablePropsList)
                            Exit For
                        End If
                    Next
                Next
                ' The destination list is rebuilt from the matched fields in source order, so
                ' fields the source lacks are dropped: source [A, B] and destination [B, C, A]
                ' leave the destination as [A, B].
                destinationPredefinedPage.PanelProps.TablePropsList.Clear()
                For Each sourceTablePropsList In propertiesList
                    destinationPredefinedPage.PanelProps.TablePropsList.Add(sourceTablePropsList)
                Next

            End If
        End Sub

        Private Function IsTemplateTypeEditable(ByVal templateType As String) As Boolean
            ' Add and edit panel types count as editable, the two show types do not, and any other
            ' type throws.
            Select Case templateType
                Case "Add One Record", "Edit One Record", "Edit Multiple Records"
                    Return True
                Case "Show Multiple Records", "Show One Record"
                    Return False
                Case Else
                    Throw New ArgumentException(templateType)
            End Select
        End Function

        Private Function IsTemplateTypeTable(ByVal templateType As String) As String
            ' The multi-record panel types count as table types, the single-record ones do not,
            ' and any other type throws.
            Select Case templateType
                Case "Add One Record", "Edit One Record", "Show One Record"
                    Return False
                Case "Show Multiple Records", "Edit Multiple Records"
                    Return True
                Case Else
                    Throw New ArgumentException(templateType)
            End Select
        End Function


        Private Function InitializeTablePages(ByVal SelectedTableDef As XmlTableDefinition, _
                                        ByVal panelTemplatesToBuild() As PanelTemplate, _
                                        ByVal pageTemplates() As PanelTemplate, _
                                        ByVal filterByDefaultTemplates As Boolean, _
                                        ByVal allwaysCreatePages As Boolean, _
                                        ByVal schemaMgr As SchemaManager) As PreDefinedPageProperties()
            Dim pageProps() As PreDefinedPageProperties
            Dim predefinedPagesMap As SortedList
            Dim templateArray() As PanelTemplate
            Dim templateKey As String = Nothing

            Dim startPage As String
            Dim pageProp As PreDefinedPageProperties

            ' Returns Nothing when the table already has pages and allwaysCreatePages is False;
            ' otherwise the pages created by InitializeTemplateInformation.
            InitializeTablePages = Nothing

            pageProps = PagesMap.GetPageList(SelectedTableDef.Connection.DatabaseServer, _
                                            SelectedTableDef.Connection.DatabaseName, SelectedTableDef.TableName)
            If (((pageProps Is Nothing) OrElse (pageProps.Length = 0)) OrElse allwaysCreatePages) Then

                'If predfined pages are not to be built for the selected table,
                'then build the pages only for the default templates.
                predefinedPagesMap = New SortedList(20)

                ' Without filtering, every template in pageTemplates produces a page.
                templateArray = pageTemplates
                If filterByDefaultTemplates Then
                    templateArray = PanelTemplateManager.GetDefaultRecordAndTableTemplates(SelectedTableDef, pageTemplates, panelTemplatesToBuild)
                End If

                'Generate predefined pages based on the templates selected.
                InitializeTablePages = InitializeTemplateInformation(templateArray, predefinedPagesMap)

                'Provide the predefined page for the templates.
                InitializePageLocation(ApplicationSourcePath, SelectedTableDef, predefinedPagesMap, AlreadyUsedPageNames)

                'Set the Start page for the application if there is no start page already set.
                startPage = Nothing

                templateKey = Nothing
                ' Keys are lower-cased template file names in sorted order; a 'Show Multiple
                ' Records' page wins at once, otherwise the last 'Edit Multiple Records' page in
                ' that order is the start-page candidate.
                For Each templateKey In predefinedPagesMap.Keys
                    pageProp = CType(predefinedPagesMap.Item(templateKey), PreDefinedPageProperties)
                    If (pageProp.PanelProps.PanelTemplateObj.PanelType = "Edit Multiple Records") Then
                        startPage = templateKey
                    End If
                    If (pageProp.PanelProps.PanelTemplateObj.PanelType = "Show Multiple Records") Then
                        startPage = templateKey
                        Exit For
                    End If
                Next

                ' The candidate is only flagged Changed, and only when no application name is
                ' known and no start page has been set by this manager yet.
                If Not startPage Is Nothing Then
                    If Me.ApplicationName Is Nothing OrElse Me.ApplicationName.Trim() = "" Then
                        If (StartPageSet = False) Then
                            pageProp = CType(predefinedPagesMap.Item(startPage), PreDefinedPageProperties)
                            pageProp.PanelProps.Changed = True
                            StartPageSet = True
                        End If
                    End If
                End If

                ' Pages receive the table identity before being filed under the same server,
                ' database and table in PagesMap.
                For Each pageProp In predefinedPagesMap.Values
                    pageProp.TableName = SelectedTableDef.TableName
                    pageProp.DatabaseServerName = SelectedTableDef.Connection.DatabaseServer
                    pageProp.DatabaseName = SelectedTableDef.Connection.DatabaseName
                    PagesMap.Add(SelectedTableDef.Connection.DatabaseServer, SelectedTableDef.Connection.DatabaseName, SelectedTableDef.TableName, pageProp)
                Next

            End If

        End Function

        Friend Sub ProcessAll(ByVal schemaMgr As SchemaManager, ByVal shouldOverwriteThemeFiles As String)
            Dim shouldCopyTheme As Boolean = True
            Dim pageList As SortedList
            Dim pageProps As PreDefinedPageProperties
            Dim selectedTable As XmlTableDefinition
            Dim templateType As String
            Dim pages As ArrayList = New ArrayList()

            'Build the pageList array.
            For Each pageList In PagesMap.Values()
                ' Pages join the shared list one table at a time, just before that table's pages
                ' are processed, so earlier tables see a list without later tables' pages.
                For Each pageProps In pageList.Values
                    pages.Add(pageProps)
                Next


                For Each pageProps In pageList.Values
                    templateType = pageProps.PanelProps.PanelTemplateObj.PanelType
                    ' Pages on the custom template type are skipped; pages on the custom table
                    ' marker are processed with no table, which ProcessPage acts on only for
                    ' sign-in and sign-out panels.
                    If templateType <> "_GALVAVIK_DESIGNER_CUSTOM_TEMPLATE_TYPE_" Then
                        If pageProps.TableName = "_GALVAVIK_DESIGNER_CUSTOM_TABLE_NAME_" Then
                            selectedTable = Nothing
                        Else
                            ' The page's own table definition is preferred; the schema is asked
                            ' only when the page has none.
                            If pageProps.PanelProps.TablePropsList Is Nothing OrElse pageProps.PanelProps.TablePropsList.TableDef Is Nothing Then
                                selectedTable = schemaMgr.GetCurrentlyLinkedTableDefinition(pageProps.DatabaseServerName, pageProps.DatabaseName, pageProps.TableName)
                            Else
                                selectedTable = pageProps.PanelProps.TablePropsList.TableDef
                            End If
                        End If

                        ' shouldOverwriteThemeFiles is a string converted by CBool, so it must
                        ' read 'True', 'False' or a number; theme files are copied with the first
                        ' processed page only, and a cancel there ends the whole run.
                        If Not ProcessPage(pageProps, selectedTable, schemaMgr, shouldCopyTheme, CBool(shouldOverwriteThemeFiles), pages) Then Exit Sub
                        shouldCopyTheme = False
                    End If
                Next
            Next
        End Sub

        Friend Function GetAllPages() As PreDefinedPageProperties()
            Dim pagesAssembly As New ArrayList(50)
            Dim pageList As SortedList
            Dim pageProp As PreDefinedPageProperties

            For Each pageList In PagesMap.Values()
                For Each pageProp In pageList.Values
                    ' Pages on the custom template type are left out of the result.
                    If (pageProp.PanelProps.PanelTemplateObj.PanelType <> "_GALVAVIK_DESIGNER_CUSTOM_TEMPLATE_TYPE_") Then
                        pagesAssembly.Add(pageProp)
                    End If
                Next
            Next
            Return CType(pagesAssembly.ToArray(GetType(PreDefinedPageProperties)), PreDefinedPageProperties())
        End Function

        Friend Function GetPages(ByVal pageType As String) As PreDefinedPageProperties()
            Dim pagesAssembly As New ArrayList(50)
            Dim pageList As SortedList
            Dim pageProp As PreDefinedPageProperties

            For Each pageList In PagesMap.Values()
                For Each pageProp In pageList.Values
                    ' Same collection rule as GetAllPages: every page except those on the custom
                    ' template type.
                    If (pageProp.PanelProps.PanelTemplateObj.PanelType <> "_GALVAVIK_DESIGNER_CUSTOM_TEMPLATE_TYPE_") Then
                        pagesAssembly.Add(pageProp)
                    End If
                Next
            Next
            Return CType(pagesAssembly.ToArray(GetType(PreDefinedPageProperties)), PreDefinedPageProperties())
        End Function

        Friend Function GetPagesToProcessCount() As Integer
            Dim pageList As SortedList
            Dim predefinedPage As PreDefinedPageProperties
            Dim pagesToProcess As Integer
            pagesToProcess = 0
            For Each pageList In PagesMap.Values()
                For Each predefinedPage In pageList.Values
                    ' Mirrors the new-or-changed test ProcessPage uses before regenerating a page.
                    If (predefinedPage.PanelProps.Changed = True) OrElse (predefinedPage.PanelProps.IsNew = True) Then
                        pagesToProcess += 1
                    End If
                Next
            Next
            Return pagesToProcess
        End Function

        Friend Function Process(ByVal createNewApp As Boolean, _
                                ByVal selectedTables As List(Of XmlTableDefinition), _
                                ByVal schemaMgr As SchemaManager, _
                       Optional addMobileToApp As Boolean = True) As Boolean
            ' Passes True for theme copying, duplicate validation and menu rebuilding.
            Return Process(createNewApp, True, True, True, selectedTables, schemaMgr, addMobileToApp)
        End Function


        Friend Function Process(ByVal creatingNewApp As Boolean, _
                                ByVal shouldCopyTheme As Boolean, _
                                ByVal shouldValidateDuplicateFileNames As Boolean, _
                                ByVal shouldRebuildMenu As Boolean, _
                                ByVal selectedTables As List(Of XmlTableDefinition), _
                                ByVal schemaMgr As SchemaManager, _
                       Optional addMobileToApp As Boolean = True) As Boolean
            Dim appPath As String = SharedUtils.GetApplicationDirectory()
            ' The large menu's location, relative to the application directory, is stored only
            ' when no DefaultMenuLocation exists yet, and the settings are saved at once.
            If AppInfoSettings.Current.GetOptionValue("DefaultMenuLocation", Nothing, Constants.DeviceSizeEnum.Large) Is Nothing OrElse CStr(AppInfoSettings.Current.GetOptionValue("DefaultMenuLocation", Nothing, Constants.DeviceSizeEnum.Large)) = "" Then
                If Not MenuBuilder(Constants.DeviceSizeEnum.Large) Is Nothing Then
                    Dim path As String = MenuBuilder(Constants.DeviceSizeEnum.Large).MenuDestinationFullPathName
                    Dim relativePath As String = BaseClasses.Utils.FileUtils.GetRelativePathFromFullPath(appPath, path)
                    AppInfoSettings.Current.SetOptionValue("DefaultMenuLocation", relativePath, Nothing, Constants.DeviceSizeEnum.Large)
                    AppInfoSettings.Current.SaveAppSettings()
                End If
            End If

            If addMobileToApp Then
                ' The mobile menu location uses its own key but is stored under the large-device
                ' settings scope.
                If AppInfoSettings.Current.GetOptionValue("DefaultMobileMenuLocation", Nothing, Constants.DeviceSizeEnum.Large) Is Nothing OrElse CStr(AppInfoSettings.Current.GetOptionValue("DefaultMobileMenuLocation", Nothing, Constants.DeviceSizeEnum.Large)) = "" Then
                    If Not MenuBuilder(Constants.DeviceSizeEnum.Small) Is Nothing Then
                        Dim path As String = MenuBuilder(Constants.DeviceSizeEnum.Small).MenuDestinationFullPathName
                        Dim relativePath As String = BaseClasses.Utils.FileUtils.GetRelativePathFromFullPath(appPath, path)
                        AppInfoSettings.Current.SetOptionValue("DefaultMobileMenuLocation", relativePath, Nothing, Constants.DeviceSizeEnum.Large)
                        AppInfoSettings.Current.SaveAppSettings()
                    End If
                End If
            End If

            ' With no default master page yet, one is chosen from the menu style: the horizontal
            ' or vertical menu master page; any other style stores an empty string.
            If (AppInfoSettings.Current.GetOptionValue("DefaultMasterPage", Nothing, Constants.DeviceSizeEnum.Large) Is Nothing OrElse CStr(AppInfoSettings.Current.GetOptionValue("DefaultMasterPage", Nothing, Constants.DeviceSizeEnum.Large)) = "") Then
                Dim maserPageName As String = ""
                Dim menuStyle As String = GalvaVik.DesignerUI.PageBuilder.PageUtils.GetMenuStyle(Cdf.Constants.DeviceSizeEnum.Large)

                If BaseClasses.Utils.StringUtils.InvariantUCase(menuStyle).Equals("HORIZONTAL") Then
                    maserPageName = CommonUtils.GetMasterPageFilePath("HorizontalMenu", Constants.DeviceSizeEnum.Large, "Master Pages")
                ElseIf BaseClasses.Utils.StringUtils.InvariantUCase(menuStyle).Equals("VERTICAL") Then
                    maserPageName = CommonUtils.GetMasterPageFilePath("VerticalMenu", Constants.DeviceSizeEnum.Large, "Master Pages")
                End If
                AppInfoSettings.Current.SetOptionValue("DefaultMasterPage", maserPageName, Nothing, Constants.DeviceSizeEnum.Large)
                AppInfoSettings.Current.SaveAppSettings()
            End If

            If addMobileToApp Then
                If (AppInfoSettings.Current.GetOptionValue("DefaultMobileMasterPage", Nothing, Constants.DeviceSizeEnum.Large) Is Nothing OrElse CStr(AppInfoSettings.Current.GetOptionValue("DefaultMobileMasterPage", Nothing, Constants.DeviceSizeEnum.Large)) = "") Then
                    Dim maserPageName As String = ""
                    Dim menuStyle As String = GalvaVik.DesignerUI.PageBuilder.PageUtils.GetMenuStyle(Cdf.Constants.DeviceSizeEnum.Small)

                    If BaseClasses.Utils.StringUtils.InvariantUCase(menuStyle).Equals("HORIZONTAL") Then
                        maserPageName = CommonUtils.GetMasterPageFilePath("HorizontalMenu", Constants.DeviceSizeEnum.Small, "Master Pages")
                    ElseIf BaseClasses.Utils.StringUtils.InvariantUCase(menuStyle).Equals("VERTICAL") Then
                        maserPageName = CommonUtils.GetMasterPageFilePath("VerticalMenu", Constants.DeviceSizeEnum.Small, "Master Pages")
                    End If
                    AppInfoSettings.Current.SetOptionValue("DefaultMobileMasterPage", maserPageName, Nothing, Constants.DeviceSizeEnum.Large)
                    AppInfoSettings.Current.SaveAppSettings()
                End If
            End If

            Dim pageList As New ArrayList 'Sends the list of pages, currently processing to the issubview function

            Dim tableDef As XmlTableDefinition
            Dim pageProps(), predefinedPageProp, predefiniedPageProp123 As PreDefinedPageProperties

            ' The context list holds every page of every selected table, without duplicates,
            ' before any page is processed.
            For Each tableDef In selectedTables
                pageProps = PagesMap.GetPageList(tableDef.Connection.DatabaseServer, tableDef.Connection.DatabaseName, tableDef.TableName)
                For Each predefinedPageProp In pageProps
                    If Not pageList.Contains(predefinedPageProp) Then
                        pageList.Add(predefinedPageProp)
                    End If
                Next
            Next
            Dim hyp As String

            ' Projects first created before version 10.0.0 build names without a separator, later
            ' ones with '-', so 'Show' & hyp matches 'ShowOrders' or 'Show-Orders' respectively.
            If AppInfoSettings.Current.GetOriginalVersionAsVersion() < New Version(10, 0, 0) Then
                hyp = ""
            Else
                hyp = "-"
            End If

            For Each tableDef In selectedTables
                pageProps = PagesMap.GetPageList(tableDef.Connection.DatabaseServer, tableDef.Connection.DatabaseName, tableDef.TableName)
                Dim locationPath As String = ""
                Dim strippedString1, strippedString2, strippedFirstString, username, subViewName As String

                ' For each page a link target locationPath is searched over all pages of its table
                ' and handed to ProcessPage, which uses it as the show-table URL of multi-level
                ' menu entries.
                For Each predefiniedPageProp123 In pageProps
                    locationPath = ""
                    Dim page1 As PreDefinedPageProperties
                    For Each page1 In pageProps
                        subViewName = ""
                        ' Trailing digits are trimmed from the page and table names, and the
                        ' table's digits are appended to the sub-view name. Example: table
                        ' 'OrderTableTable2' gives 'OrderTableTable', digits '2' and sub-view
                        ' 'TABLETABLE2'; a table name not ending in 'table' gives an empty
                        ' sub-view.
                        strippedString2 = page1.DestinationLayoutPageName.TrimEnd("1234567890".ToCharArray)
                        strippedString1 = predefiniedPageProp123.TableName.TrimEnd("1234567890".ToCharArray)
                        username = predefiniedPageProp123.TableName.Substring(strippedString1.Length)
                        If strippedString1.ToUpperInvariant().EndsWith("TABLETABLETABLE") Then
                            subViewName = "TABLETABLETABLE" & username
                        ElseIf strippedString1.ToUpperInvariant().EndsWith("TABLETABLE") Then
                            subViewName = "TABLETABLE" & username
                        ElseIf strippedString1.ToUpperInvariant().EndsWith("TABLE") Then
                            subViewName = "TABLE" & username
                        End If
                        If (page1.DeviceSize = predefiniedPageProp123.DeviceSize) Then
                            ' Only pages of the same device size qualify. A Show page ends the
                            ' search when its name ends with the sub-view plus 'TABLEPAGE' or
                            ' '-TABLE', or for small pages '-TABLE-MOBILE'. Example for table
                            ' 'Orders' in a current project: 'Show-Orders-Table' ends with
                            ' '-TABLE', giving '~/dir/Show-Orders-Table.aspx?'.
                            If (strippedString2.StartsWith("Show" & hyp)) Then
                                If (Not strippedString2.ToUpperInvariant().EndsWith(subViewName & "TABLEPAGE")) AndAlso Not ((predefiniedPageProp123.DeviceSize = Constants.DeviceSizeEnum.Small) AndAlso strippedString2.ToUpperInvariant.EndsWith(subViewName & hyp & "TABLE" & hyp & "MOBILE")) AndAlso Not (strippedString2.ToUpperInvariant().EndsWith(subViewName & hyp & "TABLE")) Then
                                    Continue For
                                End If
                                locationPath = "~/" & page1.DestinationDirectory & "/" & page1.DestinationLayoutPageName & ".aspx?"
                                Exit For
                            ElseIf (strippedString2.StartsWith("Add" & hyp)) Then
                                If (Not strippedString2.ToUpperInvariant.EndsWith(hyp & "POP" & hyp & "UP")) Then
                                    locationPath = "~/" & page1.DestinationDirectory & "/" & page1.DestinationLayoutPageName & ".aspx?"
                                End If
                            ElseIf (strippedString2.StartsWith("Edit" & hyp)) Then
                                If (strippedString2.ToUpperInvariant.EndsWith((subViewName & hyp & "Table").ToUpperInvariant())) Then
                                    locationPath = "~/" & page1.DestinationDirectory & "/" & page1.DestinationLayoutPageName & ".aspx?"
                                End If
                            ElseIf (strippedString2.StartsWith("Group-By" & hyp)) Then
                                If (strippedString2.ToUpperInvariant.EndsWith((subViewName & hyp & "Table").ToUpperInvariant())) Then
                                    locationPath = "~/" & page1.DestinationDirectory & "/" & page1.DestinationLayoutPageName & ".aspx?"
                                End If
                            End If
                        End If
                    Next
                    ' First fallback, large pages only: the first Select or Search page of the
                    ' same size.
                    If (locationPath = "") Then
                        Dim page2 As PreDefinedPageProperties
                        For Each page2 In pageProps
                            strippedFirstString = ""
                            strippedString1 = page2.DestinationLayoutPageName.TrimEnd("1234567890".ToCharArray)
                            If ((page2.DeviceSize = predefiniedPageProp123.DeviceSize) AndAlso (predefiniedPageProp123.DeviceSize = Constants.DeviceSizeEnum.Large)) Then
                                If ((strippedString1.StartsWith("Select" & hyp)) OrElse (strippedString1.StartsWith("Search" & hyp))) Then
                                    locationPath = "~/" & page2.DestinationDirectory & "/" & page2.DestinationLayoutPageName & ".aspx?"
                                    Exit For
                                End If
                            End If
                        Next
                    End If
                    ' Last fallback: the first Show page of the same size whose trimmed name
                    ' contains 'Gallery' in any case.
                    If (locationPath = "") Then
                        Dim page3 As PreDefinedPageProperties
                        For Each page3 In pageProps
                            strippedFirstString = ""
                            If (predefiniedPageProp123.TableName.ToUpperInvariant.EndsWith("TABLETABLETABLE")) Then
                                strippedFirstString = "TableTableTable"
                            ElseIf (predefiniedPageProp123.TableName.ToUpperInvariant.EndsWith("TABLETABLE")) Then
                                strippedFirstString = "TableTable"
                            ElseIf (predefiniedPageProp123.TableName.ToUpperInvariant.EndsWith("TABLE")) Then
                                strippedFirstString = "Table"
                            End If
                            strippedString1 = page3.DestinationLayoutPageName.TrimEnd("1234567890".ToCharArray)
                            If ((page3.DeviceSize = predefiniedPageProp123.DeviceSize)) Then
                                If (strippedString1.StartsWith("Show" & hyp)) Then
                                    If ((strippedString1.ToUpperInvariant.EndsWith("Gallery".ToUpperInvariant())) OrElse (strippedString1.ToUpperInvariant.Contains("Gallery".ToUpperInvariant()))) Then
                                        locationPath = "~/" & page3.DestinationDirectory & "/" & page3.DestinationLayoutPageName & ".aspx?"
                                        Exit For
                                    End If
                                End If
                            End If
                        Next
                    End If

                    ' A page not yet in the context list is added before processing; ProcessPage
                    ' gets creatingNewApp True and the found URL, and a False result, a cancelled
                    ' theme overwrite, ends Process with False.
                    If Not pageList.Contains(predefiniedPageProp123) Then
                        pageList.Add(predefiniedPageProp123)
                    End If
                    If Not ProcessPage(predefiniedPageProp123, tableDef, schemaMgr, shouldCopyTheme, False, pageList, True, locationPath, addMobileToApp) Then
                        Return False
                    End If
                    ' Theme files are copied only with the first processed page.
                    shouldCopyTheme = False

                Next
            Next

            ' Saves the multi-level menu when the feature is licensed and either a new app, or one
            ' missing its menu file, chose 'Multi-level' as MenuType, or the current menu template
            ' already is multi-level. And and Or evaluate every operand, so the builder and its
            ' MenuTemplate must exist here.
            If LicenseFeatures.IsFeatureEnabled(LicenseFeatures.Features.MultiLevelMenu) And _
                (((creatingNewApp Or (Not creatingNewApp And Not System.IO.File.Exists(MenuBuilder(Constants.DeviceSizeEnum.Large).MenuDestinationFullPathName))) AndAlso _
                BaseClasses.Utils.StringUtils.InvariantUCase(AppInfoSettings.Current.GetOptionString("MenuType", "NewAppOptions/WebPageControls", "", Constants.DeviceSizeEnum.Large)).Equals(BaseClasses.Utils.StringUtils.InvariantUCase("Multi-level"))) _
                Or MenuBuilder(Constants.DeviceSizeEnum.Large).MenuTemplate.IsMultiLevelMenuPanel) Then
                MultiLevelMenuObj(Constants.DeviceSizeEnum.Large).Save()
            End If


            If addMobileToApp Then
                ' Same rule for the mobile menu file, reading the same large-device MenuType
                ' setting.
                If LicenseFeatures.IsFeatureEnabled(LicenseFeatures.Features.MultiLevelMenu) And _
                    (((creatingNewApp Or (Not creatingNewApp And Not System.IO.File.Exists(MenuBuilder(Constants.DeviceSizeEnum.Small).MenuDestinationFullPathName))) AndAlso _
                    BaseClasses.Utils.StringUtils.InvariantUCase(AppInfoSettings.Current.GetOptionString("MenuType", "NewAppOptions/WebPageControls", "", Constants.DeviceSizeEnum.Large)).Equals(BaseClasses.Utils.StringUtils.InvariantUCase("Multi-level"))) _
                    Or MenuBuilder(Constants.DeviceSizeEnum.Small).MenuTemplate.IsMultiLevelMenuPanel) Then
                    MultiLevelMenuObj(Constants.DeviceSizeEnum.Small).Save()
                End If
            End If


            If (shouldRebuildMenu) Then
                ' Menus are rebuilt only when both builders exist, even when mobile pages are not
                ' being added.
                If Not IsNothing(MenuBuilder(Constants.DeviceSizeEnum.Large)) AndAlso Not IsNothing(MenuBuilder(Constants.DeviceSizeEnum.Small)) Then

                    ' The menu's folder, taken relative to the application directory, is created
                    ' if missing.
                    Dim menuDestinationDir As String = BaseClasses.Utils.FileUtils.GetSubDirectory(BaseClasses.Utils.FileUtils.GetRelativePathFromFullPath(SharedUtils.GetApplicationDirectory(), MenuBuilder(Constants.DeviceSizeEnum.Large).MenuDestinationFullPathName))
                    Dim completeMenuDestinationDir As String = SharedUtils.GetApplicationDirectory() & "\" & menuDestinationDir
                    If Not System.IO.Directory.Exists(completeMenuDestinationDir) Then
                        System.IO.Directory.CreateDirectory(completeMenuDestinationDir)
                    End If

                    If addMobileToApp Then
                        Dim menuDestinationDirectory As String = BaseClasses.Utils.FileUtils.GetSubDirectory(BaseClasses.Utils.FileUtils.GetRelativePathFromFullPath(SharedUtils.GetApplicationDirectory(), MenuBuilder(Constants.DeviceSizeEnum.Small).MenuDestinationFullPathName))
                        Dim completeMenuDestinationDirectory As String = SharedUtils.GetApplicationDirectory() & "\" & menuDestinationDirectory
                        If Not System.IO.Directory.Exists(completeMenuDestinationDirectory) Then
                            System.IO.Directory.CreateDirectory(completeMenuDestinationDirectory)
                        End If
                    End If

                    Dim menuBuilderToBuild As PredefinedMenuBuilder
                    Dim needHorizontalAccessibleMenu As Boolean
                    ' New apps, or apps missing the menu file, take the orientation from
                    ' MenuStyle: 'DefaultToTheme' follows the template, 'HORIZONTAL' or 'VERTICAL'
                    ' force it, anything else keeps horizontal. An existing non-multi-level menu
                    ' is rebuilt with its template's orientation; an existing multi-level menu is
                    ' not rebuilt here.
                    If creatingNewApp Or ((Not creatingNewApp And Not System.IO.File.Exists(MenuBuilder(Constants.DeviceSizeEnum.Large).MenuDestinationFullPathName))) Then
                        needHorizontalAccessibleMenu = True
                        Dim menuStyle As String = CStr(AppInfoSettings.Current.GetOptionValue("MenuStyle", "NewAppOptions/WebPageControls", Constants.DeviceSizeEnum.Large))
                        If String.Equals(BaseClasses.Utils.StringUtils.InvariantUCase(menuStyle), BaseClasses.Utils.StringUtils.InvariantUCase("DefaultToTheme")) Then
                            needHorizontalAccessibleMenu = MenuBuilder(Constants.DeviceSizeEnum.Large).MenuTemplate.IsHorizontalMenu
                        ElseIf String.Equals(BaseClasses.Utils.StringUtils.InvariantUCase(menuStyle), "HORIZONTAL") Then
                            needHorizontalAccessibleMenu = True
                        ElseIf String.Equals(BaseClasses.Utils.StringUtils.InvariantUCase(menuStyle), "VERTICAL") Then
                            needHorizontalAccessibleMenu = False
                        End If
                        menuBuilderToBuild = MenuBuilder(Constants.DeviceSizeEnum.Large)
                        MenuTransform.BuildMenu(menuBuilderToBuild, Nothing, Nothing, needHorizontalAccessibleMenu, PagesMap.GetPageList(), CommonUtils.IsMultiLevelMenuAvailable(Constants.DeviceSizeEnum.Large), True)
                    ElseIf Not MenuBuilder(Constants.DeviceSizeEnum.Large).MenuTemplate.IsMultiLevelMenuPanel Then
                        menuBuilderToBuild = MenuBuilder(Constants.DeviceSizeEnum.Large)
                        MenuTransform.BuildMenu(menuBuilderToBuild, Nothing, Nothing, MenuBuilder(Constants.DeviceSizeEnum.Large).MenuTemplate.IsHorizontalMenu, PagesMap.GetPageList(), MenuBuilder(Constants.DeviceSizeEnum.Large).MenuTemplate.IsMultiLevelMenuPanel, True)
                    End If

                    If addMobileToApp Then
                        Dim needHorizontalMobileMenu As Boolean
                        ' The mobile menu follows the same rules with its own option path, except
                        ' that its fallback orientation is vertical.
                        If creatingNewApp Or ((Not creatingNewApp And Not System.IO.File.Exists(MenuBuilder(Constants.DeviceSizeEnum.Small).MenuDestinationFullPathName))) Then
                            needHorizontalMobileMenu = False
                            Dim menuStyle As String = CStr(AppInfoSettings.Current.GetOptionValue("MenuStyle", "NewAppOptions/MobilePageControls", Constants.DeviceSizeEnum.Large))
                            If String.Equals(BaseClasses.Utils.StringUtils.InvariantUCase(menuStyle), BaseClasses.Utils.StringUtils.InvariantUCase("DefaultToTheme")) Then
                                needHorizontalMobileMenu = MenuBuilder(Constants.DeviceSizeEnum.Small).MenuTemplate.IsHorizontalMenu
                            ElseIf String.Equals(BaseClasses.Utils.StringUtils.InvariantUCase(menuStyle), "HORIZONTAL") Then
                                needHorizontalMobileMenu = True
                            ElseIf String.Equals(BaseClasses.Utils.StringUtils.InvariantUCase(menuStyle), "VERTICAL") Then
                                needHorizontalMobileMenu = False
                            End If
                            menuBuilderToBuild = MenuBuilder(Constants.DeviceSizeEnum.Small)
                            MenuTransform.BuildMenu(menuBuilderToBuild, Nothing, Nothing, needHorizontalMobileMenu, PagesMap.GetPageList(), CommonUtils.IsMultiLevelMenuAvailable(Constants.DeviceSizeEnum.Small), True)
                        ElseIf Not MenuBuilder(Constants.DeviceSizeEnum.Small).MenuTemplate.IsMultiLevelMenuPanel Then
                            menuBuilderToBuild = MenuBuilder(Constants.DeviceSizeEnum.Small)
                            MenuTransform.BuildMenu(menuBuilderToBuild, Nothing, Nothing, MenuBuilder(Constants.DeviceSizeEnum.Small).MenuTemplate.IsHorizontalMenu, PagesMap.GetPageList(), MenuBuilder(Constants.DeviceSizeEnum.Small).MenuTemplate.IsMultiLevelMenuPanel, True)
                        End If

                        ' Copies any project files missing for small devices once the mobile menu
                        ' has been built.
                        ProjectUtils.CopyMissingProjectFiles(Constants.DeviceSizeEnum.Small)
                    End If
                End If
            End If

            ' Reaching the end means no step was cancelled.
            Return True
        End Function

        Private Function ProcessPage(ByVal predefinedPage As PreDefinedPageProperties, _
                                    ByVal selectedTable As XmlTableDefinition, _
                                    ByVal schemaMgr As SchemaManager, _
                                    ByVal shouldCopyTheme As Boolean, _
                                    ByVal shouldOverwriteThemeFiles As Boolean, _
                                    ByVal PageList As ArrayList, Optional ByVal creatingNewApp As Boolean = True, _
                           Optional ByVal showTablePageUrl As String = "", _
                           Optional ByVal addMobileToApp As Boolean = True) As Boolean
            ' Returns True, meaning not cancelled, without doing anything for a missing or
            ' read-only page, a missing schema manager or template, or a page without a table
            ' unless it is a sign-in or sign-out page.
            If (predefinedPage Is Nothing) OrElse (predefinedPage.IsReadOnly = True) OrElse (schemaMgr Is Nothing) OrElse (predefinedPage.PagePanelProps Is Nothing) OrElse _
                (predefinedPage.PagePanelProps.PanelTemplateObj Is Nothing) OrElse ((predefinedPage.PagePanelProps.PanelTemplateObj.PanelType <> "Sign In" AndAlso _
                    predefinedPage.PagePanelProps.PanelTemplateObj.PanelType <> "Sign Out") AndAlso selectedTable Is Nothing) Then
                Return True
            End If

            ' Only new or changed pages are regenerated; otherwise only a page the user deleted is
            ' acted on, by removing its files below.
            If predefinedPage.PanelProps.IsNew OrElse predefinedPage.PanelProps.Changed Then
                If Not IsNothing(selectedTable) Then
                    ' Replaces the argument with the freshly prepared map entry, with table
                    ' properties, child lists and button URLs filled in.
                    predefinedPage = PreparePageToProcess(predefinedPage.DestinationLayoutPageName, selectedTable, schemaMgr)
                End If
                Dim reportName, newPageCdf As String
                Dim isNewPage, isDuplicateCanNotGenerate, isDuplicateOverwrite As Boolean
                Dim layoutPath, cdfFilePath As String
                Dim currentTheme As String
                ' The page definition is built with PageList so it can see the other pages taking
                ' part in this run.
                Dim pageDef As PageDefinition

                'Get the page definition
                pageDef = PageDefinitionPopulator.GetPageDefinition(schemaMgr, predefinedPage, PageList)

                reportName = Nothing
                ' IsNew is read after preparation and later picks between 'Created' and 'Rebuilt'
                ' in the status message.
                isNewPage = predefinedPage.PanelProps.IsNew
                If (isDuplicateCanNotGenerate) Then
                    If Not (ReportStatusProc Is Nothing) Then
                        ReportStatusProc.Invoke(New SchemaManagement.StatusMessage("Cannot create layout file " & reportName & " because a duplicate file " & newPageCdf & " exists.", SchemaManagement.StatusMessage.MessageType.InternalError))
                    End If
                Else

                    'New Page to generate
                    layoutPath = predefinedPage.DestinationLayoutPageDirectory
                    ' Both the layout directory and the CDF directory under the application
                    ' directory are created if missing.
                    cdfFilePath = IO.Path.Combine(SharedUtils.GetApplicationDirectory(), predefinedPage.DestinationDirectory)

                    If (IO.Directory.Exists(layoutPath) = False) Then IO.Directory.CreateDirectory(layoutPath)
                    If (IO.Directory.Exists(cdfFilePath) = False) Then IO.Directory.CreateDirectory(cdfFilePath)

                    ' BuildPage writes the page to its CDF path; when no definition could be made
                    ' nothing is written and no menu entries are added.
                    If Not (pageDef Is Nothing) Then
                        'Header layout and CDF are always the same name
                        PageCreator.BuildPage(pageDef, predefinedPage.DestinationCDFFullPath, schemaMgr)

                        ' Small pages get multi-level menu entries only when mobile is being
                        ' added; the licence, MenuType and template test is the same one Process
                        ' uses to save the menu file.
                        If addMobileToApp OrElse predefinedPage.DeviceSize <> Constants.DeviceSizeEnum.Small Then
                            If LicenseFeatures.IsFeatureEnabled(LicenseFeatures.Features.MultiLevelMenu) And _
                                (((creatingNewApp Or (Not creatingNewApp And Not System.IO.File.Exists(MenuBuilder(predefinedPage.DeviceSize).MenuDestinationFullPathName))) AndAlso _
                                BaseClasses.Utils.StringUtils.InvariantUCase(AppInfoSettings.Current.GetOptionString("MenuType", "NewAppOptions/WebPageControls", "", Constants.DeviceSizeEnum.Large)).Equals(BaseClasses.Utils.StringUtils.InvariantUCase("Multi-level"))) _
                                Or MenuBuilder(predefinedPage.DeviceSize).MenuTemplate.IsMultiLevelMenuPanel) Then
                                Dim menuItems As MenuElements = Me.MultiLevelMenuObj(predefinedPage.DeviceSize)
                                Dim redirectPath As String = predefinedPage.RedirectURL
                                ' Adds this page's entries, with its redirect URL and the
                                ' show-table URL found by Process, to the multi-level menu object
                                ' of the page's size.
                                PredefinedMenuBuilder.AddMenuElements(pageDef, menuItems, redirectPath, predefinedPage.TableName, showTablePageUrl)
                            End If
                        End If
                    Else
                        'The required components for this page might already exists, there is probably junk in the GeneratedCode folder
                    End If

                    currentTheme = predefinedPage.PanelProps.PanelTemplateObj.Theme

                    ' The first copy respects read-only files and returns the ones it could not
                    ' overwrite; when there are any, an Overwrite/No/Cancel dialog lists them,
                    ' sorted without duplicates.
                    If (shouldCopyTheme) Then
                        Dim isReadOnly As Boolean = Not MainForm.Instance.CanOverwriteReadOnlyFiles
                        Dim itemsList As List(Of String) = AppWizardUtils.CopyThemeFiles( _
                            ApplicationSourcePath, currentTheme, shouldOverwriteThemeFiles, isReadOnly)

                        Dim result As DialogResult = DialogResult.Yes
                        If (Not itemsList Is Nothing) AndAlso itemsList.Count > 0 Then
                            Dim userMessage() As String = GalvaVik.DesignerUI.PageBuilder.PageUtils.GetTextForReadOnlyWarningMultipleFilesOverwriteOption("modify")
                            GalvaVik.DesignerUI.PageBuilder.PageUtils.EliminateDuplicatesAndSort(itemsList)

                            Dim buttonNames() As String = {"Overwrite", "No", "Cancel"}
                            Dim buttonMessageBox As New ButtonsForOverwriteMessageBox(buttonNames)

                            ' An overwrite warning message showing all pages and theme files that will be overwritten if you save the open pages. Click Overwrite to save or click Cancel to not save these pages.
                            Dim titleBar As String = "Save Changes?"
                            Dim overwriteBox As New OverwriteMessageBox(userMessage(0), userMessage(1),
                                      itemsList, titleBar, buttonMessageBox)
                            result = overwriteBox.ShowDialog()
                        End If

                        ' The answer matters only in read-only mode: Cancel stops the whole run by
                        ' returning False, Yes copies again with read-only files overwritten. With
                        ' no listed files the answer stays Yes, so the second copy still runs.
                        If isReadOnly Then
                            Select Case result
                                Case DialogResult.Cancel
                                    Return False
                                Case DialogResult.Yes
                                    AppWizardUtils.CopyThemeFiles(ApplicationSourcePath, currentTheme, shouldOverwriteThemeFiles, False)
                            End Select
                        End If
                    End If
                    ' Status needs the callback; in the non-overwrite case the message and counter
                    ' increment happen only if the page's .xml file exists in its layout
                    ' directory.
                    If Not (ReportStatusProc Is Nothing) Then
                        If (isDuplicateOverwrite) Then
                            If (isNewPage) Then
                                If (IO.File.Exists(reportName)) Then
                                    _ReportStatusProc.Invoke(New SchemaManagement.StatusMessage("Overwrote " & reportName, SchemaManagement.StatusMessage.MessageType.Warning))
                                    schemaMgr.IncrementCounter.Invoke(BuildStatusDialog.Increment.HTMLLayout)
                                End If
                                'Else label as skipped
                            End If
                        Else
                            Dim pageAction As String = "Created"
                            If Not (isNewPage) Then
                                pageAction = "Rebuilt"
                            End If
                            Dim xmlFullPath As String = predefinedPage.DestinationLayoutPageDirectory & "\" & predefinedPage.DestinationLayoutPageName & ".xml"
                            If (IO.File.Exists(xmlFullPath)) Then
                                _ReportStatusProc.Invoke(New SchemaManagement.StatusMessage(pageAction & " " & xmlFullPath, SchemaManagement.StatusMessage.MessageType.Information))
                                schemaMgr.IncrementCounter.Invoke(BuildStatusDialog.Increment.HTMLLayout)
                            End If
                        End If
                    End If
                End If
            ElseIf predefinedPage.UserDelete Then
                ' Each of the layout and CDF files is dropped from the cache only when
                ' DeleteFileConditionally reports it as deleted.
                If GalvaVik.DesignerUI.PageBuilder.PageUtils.DeleteFileConditionally(predefinedPage.DestinationLaoutPageFullPath, False, True) Then
                    CacheUtils.RemoveFile(predefinedPage.DestinationLaoutPageFullPath)
                End If
                If GalvaVik.DesignerUI.PageBuilder.PageUtils.DeleteFileConditionally(predefinedPage.DestinationCDFFullPath, False, True) Then
                    CacheUtils.RemoveFile(predefinedPage.DestinationCDFFullPath)
                End If
            End If

            Return True
        End Function

        ''' <summary>
        ''' Gets the pages for the given table name, and initializes the table properties and button urls.
        ''' </summary>
        ''' <param name="pageName">The page to be prepared to be processed.</param>
        ''' <param name="tableDef">The table definition</param>
        ''' <param name="schemaMgr">The schema manager to use.</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Private Function PreparePageToProcess(ByVal pageName As String, ByVal tableDef As XmlTableDefinition, ByVal schemaMgr As SchemaManager) As PreDefinedPageProperties
            ' GetTablePage loads table properties and child lists first, since
            ' InitializeButtonUrls reads the selected child lists to link their buttons.
            Dim predefinedPage As PreDefinedPageProperties

            'Get the table page.
            predefinedPage = GetTablePage(tableDef, pageName, schemaMgr, True, True)

            'Setup the play, edit, new, save, cancel button's urls.
            InitializeButtonUrls(predefinedPage)

            Return predefinedPage
        End Function

        ''' <summary>
        ''' Gets the one to many table properties list which are selected for the page, and modify the obj to contain only those
        ''' which are of interest for us to process.
        ''' </summary>
        ''' <param name="pageProps">Predefiend page props</param>
        ''' <remarks></remarks>
        Private Shadows Sub PrepareOneToManyToProcess(ByVal pageProps As PreDefinedPageProperties)
            Dim tablePropsListToProcess As New ArrayList(5)
            ' Replaces the panel's child lists with only the selected ones, keeping their order;
            ' unselected lists are discarded.
            If Not pageProps.PanelProps.OneToManyTablePropertiesLists Is Nothing Then
                Dim tablePropsList As TablePropertiesList
                For Each tablePropsList In pageProps.PanelProps.OneToManyTablePropertiesLists
                    If tablePropsList.Selected Then
                        tablePropsListToProcess.Add(tablePropsList)
                    End If
                Next
                pageProps.PanelProps.OneToManyTablePropertiesLists = tablePropsListToProcess
            End If
        End Sub

        Private Function GetTableMenuURLMap(ByVal selectedTableDefinitions As XmlTableDefinition) As Hashtable
            Return Nothing
        End Function

        Friend Sub CheckDuplicatePages(ByVal usedPageNames As SortedList, _
                    ByVal pageName As String, _
                    ByVal pageDirectory As String, _
                    ByRef duplicateOverwrite As Boolean, _
                    ByRef duplicateCannotGenerate As Boolean, _
                    ByRef destinationLayoutPath As String, _
                    ByRef duplicateLayoutPath As String)
            ' Outputs are reset first, so a name missing from the register leaves both flags False
            ' and only destinationLayoutPath set.
            duplicateOverwrite = False
            duplicateCannotGenerate = False
            destinationLayoutPath = ""
            duplicateLayoutPath = ""

            'Compute the table layout path.
            destinationLayoutPath = pageDirectory + "\" + pageName & ".html"
            'If the table layout path have already generated(by any other table), then it is a conflict.
            duplicateLayoutPath = GetToAlreadUsedPageNamesDirectory(pageName)

            ' Paths are compared ignoring case: a registered directory plus page name that differs
            ' from the computed path sets duplicateCannotGenerate, an equal one sets
            ' duplicateOverwrite.
            If Not (duplicateLayoutPath Is Nothing) AndAlso Not (duplicateLayoutPath = "") Then
                duplicateLayoutPath = duplicateLayoutPath + "\" & pageName
                'if (the path which has been already generated is not same as new path for this table.)
                If (Not BaseClasses.Utils.StringUtils.InvariantUCase(duplicateLayoutPath).Equals(BaseClasses.Utils.StringUtils.InvariantUCase(destinationLayoutPath))) Then
                    'Page can not be generated.
                    duplicateCannotGenerate = True
                ElseIf (BaseClasses.Utils.StringUtils.InvariantUCase(duplicateLayoutPath).Equals(BaseClasses.Utils.StringUtils.InvariantUCase(destinationLayoutPath))) Then
                    'If already generate path is same as new path then set the duplicateOverwrite as true to warn the user that this will over write an already generated page.
                    duplicateOverwrite = True
                End If
            End If

        End Sub

        Friend Function InitializeTemplateInformation(ByVal selectedTemplates() As PanelTemplate, ByVal predefinedPagesMap As SortedList) As PreDefinedPageProperties()
            Dim newPagesMapobj As New ArrayList(10)
            Dim predefinedPagePropsobj As PreDefinedPageProperties
            Dim pageTemp As PanelTemplate

            If Not selectedTemplates Is Nothing Then
                For Each pageTemp In selectedTemplates
                    ' Pages are keyed by the lower-cased template file name, so a template already
                    ' in predefinedPagesMap, or a second template with the same file name, adds
                    ' nothing; only pages created here are returned, as an empty array when none.
                    predefinedPagePropsobj = CType(predefinedPagesMap.Item(pageTemp.FileName.ToLower), PreDefinedPageProperties)

                    'If (the template for which the pageprop is not found on the pagesMap.)
                    If predefinedPagePropsobj Is Nothing Then
                        predefinedPagePropsobj = New PreDefinedPageProperties()
                        ' New pages are typed as pages and take the template's device size.
                        predefinedPagePropsobj.FileType = AlreadyUsedFile.FileType.Page
                        SetTemplateInformation(pageTemp, predefinedPagePropsobj)
                        predefinedPagePropsobj.DeviceSize = pageTemp.DeviceSize
                        predefinedPagesMap.Add(pageTemp.FileName.ToLower, predefinedPagePropsobj)
                        newPagesMapobj.Add(predefinedPagePropsobj)
                    End If
                Next
            End If

            'Return the list of newly added pageprops.
            Return CType(newPagesMapobj.ToArray(GetType(PreDefinedPageProperties)), PreDefinedPageProperties())
        End Function

        Friend Sub InitializePageLocation(ByVal sourcePath As String, _
                                        ByVal selectedTableDef As XmlTableDefinition, _
                                        ByVal predefinedPagesMap As SortedList, _
                                        ByVal usedPageNames As SortedList)
            Dim tableName As String
            Dim directoryName As String
            Dim predefinedPageProp As PreDefinedPageProperties
            Dim predefinedPage() As PreDefinedPageProperties
            ' The array's upper bound is the hierarchy count, giving one spare slot; positions are
            ' 1-based, so every template file name must have a position of 1 or more in
            ' menuHierarchyTable, since a missing entry converts to 0 and index -1 throws.
            Dim position As Integer

            'Initialize with the dtable name
            tableName = selectedTableDef.TableName
            ' Each table has its own separate directory, so no need  of unique directory
            directoryName = GetFinalDirectoryName(selectedTableDef)

            'Add the tables to the page based on their order.
            ReDim predefinedPage(PreDefinedPagePropertiesMap.menuHierarchyTable.Count)
            'Move the pages to the order specified in menuHierarchyTable
            For Each predefinedPageProp In predefinedPagesMap.Values
                ' A later page with the same position takes the earlier page's slot and gets no
                ' location.
                position = CInt(PreDefinedPagePropertiesMap.menuHierarchyTable.Item(predefinedPageProp.PanelProps.PanelTemplateObj.FileName))
                predefinedPage(position - 1) = predefinedPageProp
            Next

            ' Names are assigned in hierarchy order because each call registers its name and the
            ' unique-name helpers read the register, so this order decides which page gets which
            ' number suffix.
            For Each predefinedPageProp In predefinedPage
                If Not predefinedPageProp Is Nothing Then
                    SetupDefaultLocation(sourcePath, tableName, directoryName, predefinedPageProp, usedPageNames)
                    predefinedPageProp.TableType = selectedTableDef.Type
                End If
            Next
        End Sub

        Friend Shared Function GetFinalDirectoryName(ByVal selectedTableDef As XmlTableDefinition) As String
            Dim directoryName As String
            Dim tableName As String = selectedTableDef.TableName

            directoryName = selectedTableDef.FolderName
            ' A folder name that IsValidPageDirectory rejects gets '1' appended, e.g. 'X' becomes
            ' 'X1'.
            If Not CommonUtils.IsValidPageDirectory(directoryName) Then
                directoryName &= 1
            End If

            Dim path As String = CStr(AppInfoSettings.Current.GetOptionValue("LayoutFileLocation", Nothing, Constants.DeviceSizeEnum.Large))

            ' A non-blank LayoutFileLocation option overrides the table folder for every table.
            If path IsNot Nothing AndAlso (Not path.Trim.Equals("")) Then
                directoryName = path
            End If

            ' A blank result throws instead of returning an empty directory.
            If directoryName Is Nothing OrElse directoryName.Trim() = "" Then
                Throw New ArgumentNullException("finalDirectoryName")
            End If
            Return directoryName
        End Function


        ''' <summary>
        ''' Initializes table properties for the table and table's parent tables
        ''' </summary>
        ''' <param name="selectedTableDef">The selected table definition.</param>
        ''' <param name="pagePropsList">The Array of predfined pages.</param>
        ''' <param name="schemaMgr">The scheam manager.</param>
        ''' <remarks></remarks>
        Private Shadows Sub InitializeTableProperties(ByVal selectedTableDef As XmlTableDefinition, ByVal pagePropsList As ArrayList, ByVal schemaMgr As SchemaManager)
            Dim pageProp As PreDefinedPageProperties

            'Setting up the parent table for many to many
            For Each pageProp In pagePropsList
                ' SetupDefaultTableProperties leaves pages that already have table properties
                ' unchanged.
                SetupDefaultTableProperties(selectedTableDef, pageProp, schemaMgr)
            Next
        End Sub

        Friend Shared Sub InitializeOneToManyTablePropertiesLists(ByVal selectedTableDef As XmlTableDefinition, _
                ByVal foreignKeysPointingToSelectedTableDef() As ForeignKey, ByVal predefinedPages As ArrayList, _
                ByVal schemaMgr As SchemaManager)
            Dim canProcessOneToMany As Boolean = True 'Set the flag
            Dim pageProp As PreDefinedPageProperties

            Dim selectedForeignKey As Boolean = True
            Dim recordType As String
            Dim templatesArray() As PanelTemplate
            Dim templateExists As Boolean
            Dim template As PanelTemplate = Nothing
            Dim fk As ForeignKey
            Dim tablePropsList As TablePropertiesList


            'Setting up the parent table for many to many
            For Each pageProp In predefinedPages
                ' Pages that already have child lists are skipped.
                If ((pageProp.PanelProps.OneToManyTablePropertiesLists Is Nothing) OrElse (pageProp.PanelProps.OneToManyTablePropertiesLists.Count = 0)) Then
                    ' Grid type: editable multi-record for large pages, read-only for small pages
                    ' and for pages that show one record or a detail-detail view.
                    recordType = "Edit Multiple Records"
                    Select Case pageProp.DeviceSize
                        Case Cdf.Constants.DeviceSizeEnum.Small
                            'Checking if the new device type mobile
                            recordType = "Show Multiple Records"
                    End Select

                    If pageProp.PanelProps.PanelTemplateObj.PanelType = "Show One Record" OrElse pageProp.PanelProps.PanelTemplateObj.PanelType = "Show Detail Detail" Then
                        recordType = "Show Multiple Records"
                    End If
                    'Check whether the template for (one to many)selected grid template's type(recordtype) is supported by table array.  
                    templatesArray = PanelTemplateManager.GetStandardRecordAndTableTemplates()
                    ' A grid is built only if the standard templates include that panel type for
                    ' the page's device size; otherwise the page gets no child lists, and template
                    ' keeps the match for use below.
                    templateExists = False
                    For Each template In templatesArray
                        If template.PanelType = recordType AndAlso template.DeviceSize = pageProp.DeviceSize Then
                            templateExists = True
                            Exit For
                        End If
                    Next

                    If templateExists Then
                        ' One child list per incoming foreign key, built from the child table with
                        ' that grid template and the key.
                        For Each fk In foreignKeysPointingToSelectedTableDef
                            tablePropsList = AppWizardUtils.GetDefaultTableProps(fk.ChildTable, template, fk, True, _
                                    AppWizardUtils.IsRightToLeftTheme(pageProp.PanelProps.PanelTemplateObj.Theme), schemaMgr, Nothing)
                            'If('sign in' is 'Add one' )then based on schema selected foreing key status will set.
                            If (pageProp.PanelProps.PanelTemplateObj.PanelType = "Add One Record") Then
                                ' On add-record pages the schema decides whether this key may be
                                ' pre-selected.
                                selectedForeignKey = schemaMgr.CanBeUsedInOneToManyWithoutProblems(fk)
                            End If

                            'Setting selected flag by default for only the first if canprocess ona to many is true.
                            If (selectedForeignKey) Then
                                ' Only the first eligible list across the whole call is
                                ' pre-selected, and only on new panels, because
                                ' canProcessOneToMany is shared by all pages passed in; the
                                ' callers in this class pass one page.
                                If canProcessOneToMany Then
                                    If pageProp.PanelProps.IsNew Then
                                        tablePropsList.Selected = True
                                        pageProp.PanelProps.IsOneToManyConfigured = True
                                        canProcessOneToMany = False
                                    End If
                                End If
                            End If

                            pageProp.PanelProps.OneToManyTablePropertiesLists.Add(tablePropsList)
                        Next
                    End If
                End If
            Next
        End Sub

        Friend Shared Sub InitializeManyToManyTablePropertiesLists(ByVal selectedTableDef As XmlTableDefinition, ByVal otherParentTable As ArrayList, ByVal predefinedPages As ArrayList, ByVal schemaMgr As SchemaManager, ByVal listOfParentsOfManyToManyTable As ArrayList)
            Dim selectedForeignKey As Boolean = True
            Dim pageProp As PreDefinedPageProperties
            Dim canProcessManyToMany As Boolean = True 'Set the flag

            'Setting up the parent table for many to many
            For Each pageProp In predefinedPages
                If ((pageProp.PanelProps.ManyToManyTablePropertiesLists Is Nothing) OrElse (pageProp.PanelProps.ManyToManyTablePropertiesLists.Count = 0)) Then
                    ' Grid defaults: an editable multi-record view for large pages, read-only for
                    ' small pages and for single-record or detail-detail pages.
                    Dim recordType As String = "View And Edit Multiple Records"

                    Select Case pageProp.DeviceSize
                        Case Cdf.Constants.DeviceSizeEnum.Small
                            'Checking if the new device type mobile
                            recordType = "Show Multiple Records"
                    End Select

                    If pageProp.PanelProps.PanelTemplateObj.PanelType = "Show One Record" OrElse pageProp.PanelProps.PanelTemplateObj.PanelType = "Show Detail Detail" Then
                        recordType = "Show Multiple Records"
                    End If
                    'Check whether the template for selected grid template's type(recordtype) is supported by table array.  
                    Dim templatesArray() As PanelTemplate = PanelTemplateManager.GetStandardRecordAndTableTemplates()
                    Dim templateExists As Boolean = False
                    Dim template As PanelTemplate
                    For Each template In templatesArray
                        If template.PanelType = recordType AndAlso template.DeviceSize = pageProp.DeviceSize Then
                            templateExists = True
                            Exit For
                        End If
                    Next

                    If templateExists Then
                        Dim otherParentTableKey As New ArrayList
                        Dim tmpList As TablePropertiesList
                        Dim otherParentTabledef As XmlTableDefinition
                        For Each otherParentTabledef In otherParentTable
                            ' One list per other parent table, built with no foreign key.
                            tmpList = AppWizardUtils.GetDefaultTableProps(otherParentTabledef, template, Nothing, True, _
                                    AppWizardUtils.IsRightToLeftTheme(pageProp.PanelProps.PanelTemplateObj.Theme), schemaMgr, Nothing)

                            'If('sign in' is 'Add one' )then based on schema selected foreing key status will set.
                            If (pageProp.PanelProps.PanelTemplateObj.PanelType = "Add One Record") Then
                                selectedForeignKey = schemaMgr.CanBeUsedInManyToManyWithoutProblems(otherParentTabledef)
                            End If

                            'Setting selected flag by default for only the first if canProcessmany to many is true.
                            If (selectedForeignKey) Then
                                ' As with one-to-many, only the first eligible list of the call is
                                ' pre-selected, on new panels only.
                                If canProcessManyToMany Then
                                    If pageProp.PanelProps.IsNew Then
                                        tmpList.Selected = True
                                        pageProp.PanelProps.IsManyToManyConfigured = True
                                        canProcessManyToMany = False
                                    End If
                                End If
                            End If

                            pageProp.PanelProps.ManyToManyTablePropertiesLists.Add(tmpList)
                            ' ManyToManyTableParentsLists stays parallel to the table lists, one
                            ' entry per other parent. With more than two junction keys it holds
                            ' all keys of the first junction linking to this parent not yet used
                            ' for this page, else the whole list. Example: [OrderItem→Order,
                            ' OrderItem→Product, Supply→Order, Supply→Supplier] with parent
                            ' Product give [OrderItem→Order, OrderItem→Product].
                            If ((listOfParentsOfManyToManyTable.Count > 2)) Then
                                Dim secondChild As String = ""
                                Dim dupChildParentList As New ArrayList
                                Dim fk, otherFk As ForeignKey
                                For Each fk In listOfParentsOfManyToManyTable
                                    If (fk.ParentTable = otherParentTabledef.TableName) Then
                                        If otherParentTableKey.Contains(fk.ChildTableName) Then
                                            Continue For
                                        Else
                                            otherParentTableKey.Add(fk.ChildTableName)
                                            secondChild = fk.ChildTableName
                                            Exit For
                                        End If
                                    End If
                                Next
                                For Each otherFk In listOfParentsOfManyToManyTable
                                    If (secondChild = otherFk.ChildTableName) Then
                                        dupChildParentList.Add(otherFk)
                                    End If
                                Next
                                pageProp.PanelProps.ManyToManyTableParentsLists.Add(dupChildParentList)
                            Else
                                pageProp.PanelProps.ManyToManyTableParentsLists.Add(listOfParentsOfManyToManyTable)
                            End If
                        Next
                    End If
                End If
            Next
        End Sub

        Private Sub SetTemplateInformation(ByVal pageTemp As PanelTemplate, ByVal preDefinedPageProps As PreDefinedPageProperties)
            ' The page-level template is fetched by the panel template's file path, while the
            ' panel itself keeps the given template object.
            preDefinedPageProps.Selected = True
            preDefinedPageProps.PagePanelProps.PanelTemplateObj = PanelTemplateManager.GetTemplateByFullPath(pageTemp.FilePath)
            preDefinedPageProps.PanelProps.PanelTemplateObj = pageTemp
        End Sub

        Friend Shared Sub SetTemplateButtons(ByVal panelProps As PanelProperties, ByVal parentPanel As PanelProperties)
            ' Every button is cleared first, so panel types not listed below end with no buttons
            ' selected.
            panelProps.CancelButtonSelected = False
            panelProps.SaveButtonSelected = False
            panelProps.OKButtonSelected = False

            panelProps.NewButtonSelected = False
            panelProps.EditButtonSelected = False
            panelProps.AddButtonSelected = False
            panelProps.SaveButtonSelected = False
            panelProps.ExportButtonSelected = False
            panelProps.DeleteButtonSelected = False
            panelProps.EditImageButtonSelected = False
            panelProps.ViewImageButtonSelected = False
            panelProps.SelectionButtonSelected = False

            Select Case panelProps.PanelTemplateObj.PanelType
                ' A single-record view gets only OK; single-record edit and add get Save and
                ' Cancel.
                Case "Show One Record"
                    panelProps.CancelButtonSelected = False
                    panelProps.SaveButtonSelected = False
                    panelProps.OKButtonSelected = True

                Case "Edit One Record", "Add One Record"
                    panelProps.CancelButtonSelected = True
                    panelProps.SaveButtonSelected = True
                    panelProps.OKButtonSelected = False

                Case "Edit Multiple Records"
                    panelProps.NewButtonSelected = False


                    ' Edit buttons follow the table's edit permission unless the parent panel adds
                    ' a record; create permission adds Add, Delete and selection, plus Save when a
                    ' parent panel exists that is not an add page; export is always on.
                    If (panelProps.TablePropsList.TableDef.CanEditRecords) Then

                        'Dont allow edit and save images if the sign in is ADDONE
                        If (parentPanel Is Nothing) OrElse ((Not parentPanel Is Nothing) AndAlso (parentPanel.PanelTemplateObj.PanelType <> "Add One Record")) Then
                            panelProps.EditButtonSelected = True
                            panelProps.SaveButtonSelected = True
                            panelProps.EditImageButtonSelected = True
                            panelProps.SelectionButtonSelected = True
                            panelProps.SaveButtonSelected = True
                        End If
                    End If

                    If (panelProps.TablePropsList.TableDef.CanCreateRecords) Then
                        panelProps.AddButtonSelected = True
                        panelProps.DeleteButtonSelected = True
                        panelProps.SelectionButtonSelected = True
                        'Save button must be selected if a table page has a parent table page and is having an option to create records
                        If (Not parentPanel Is Nothing) AndAlso (parentPanel.PanelTemplateObj.PanelType <> "Add One Record") Then
                            panelProps.SaveButtonSelected = True
                        End If
                    End If

                    If (panelProps.TablePropsList.TableDef.CanDeleteRecords) Then
                        panelProps.DeleteButtonSelected = True
                        panelProps.SelectionButtonSelected = True
                    End If

                    If (panelProps.TablePropsList.TableDef.CanViewRecords) Then
                        'Dont allow view image button if the sign in is ADDONE.
                        If (parentPanel Is Nothing) OrElse ((Not parentPanel Is Nothing) AndAlso (parentPanel.PanelTemplateObj.PanelType <> "Add One Record")) Then
                            panelProps.ViewImageButtonSelected = True
                            panelProps.SelectionButtonSelected = True
                        End If
                    End If
                    panelProps.ExportButtonSelected = True

                ' Read-only grids: New, edit and delete links follow table permissions, Add and
                ' Save stay off, and export is always on.
                Case "Show Multiple Records", "Show Gallery"
                    panelProps.AddButtonSelected = False
                    panelProps.SaveButtonSelected = False

                    If (panelProps.TablePropsList.TableDef.CanEditRecords) Then
                        panelProps.EditButtonSelected = True
                        panelProps.EditImageButtonSelected = True
                        panelProps.SelectionButtonSelected = True
                    End If

                    If (panelProps.TablePropsList.TableDef.CanDeleteRecords) Then
                        panelProps.DeleteButtonSelected = True
                        panelProps.SelectionButtonSelected = True
                    End If

                    If (panelProps.TablePropsList.TableDef.CanCreateRecords) Then
                        panelProps.NewButtonSelected = True
                    End If

                    If (panelProps.TablePropsList.TableDef.CanViewRecords) Then
                        panelProps.ViewImageButtonSelected = True
                    End If
                    panelProps.ExportButtonSelected = True
            End Select
        End Sub

        Friend Sub InitializeButtonUrls(ByVal predefinedPageToSetup As PreDefinedPageProperties)
            ' Record pages link the buttons of each selected child grid to the child table's
            ' record pages; table pages link their own grid to their own table's record pages;
            ' other panels are left untouched.
            If (predefinedPageToSetup.PanelProps.PanelTemplateObj.IsRecordPanel) Then
                If predefinedPageToSetup.PanelProps.OneToManyTablePropertiesLists.Count > 0 Then
                    Dim oneToManyList As TablePropertiesList
                    Dim recordTemplatesMap As Hashtable
                    For Each oneToManyList In predefinedPageToSetup.PanelProps.OneToManyTablePropertiesLists
                        If oneToManyList.Selected Then
                            recordTemplatesMap = New Hashtable(3)
                            recordTemplatesMap = GetRecordTemplates(oneToManyList.TableDef.Connection.DatabaseServer, _
                                oneToManyList.TableDef.Connection.DatabaseName, oneToManyList.TableDef.TableName)
                            HookUpButtonUrls(oneToManyList, recordTemplatesMap)
                        End If
                    Next
                End If
            ElseIf (predefinedPageToSetup.PanelProps.PanelTemplateObj.IsTablePanel) Then
                Dim recordTemplatesMap As New Hashtable(3)
                recordTemplatesMap = GetRecordTemplates(predefinedPageToSetup.PanelProps.TablePropsList.TableDef.Connection.DatabaseServer, _
                    predefinedPageToSetup.PanelProps.TablePropsList.TableDef.Connection.DatabaseName, predefinedPageToSetup.PanelProps.TablePropsList.TableDef.TableName)

                HookUpButtonUrls(predefinedPageToSetup.PanelProps.TablePropsList, recordTemplatesMap)
            End If
        End Sub


        Private Function GetRecordTemplates(ByVal serverName As String, ByVal databaseName As String, ByVal tableName As String) As Hashtable
            Dim pageProps() As PreDefinedPageProperties
            Dim predefinedPage As PreDefinedPageProperties
            Dim recordTemplatesMap As New Hashtable
            pageProps = PagesMap.GetPageList(serverName, databaseName, tableName)
            For Each predefinedPage In pageProps
                ' One record page per panel type; when a table has several of one type, the first
                ' in its page list is used.
                If (predefinedPage.PanelProps.PanelTemplateObj.IsRecordPanel) Then
                    If Not (recordTemplatesMap.ContainsKey(predefinedPage.PanelProps.PanelTemplateObj.PanelType)) Then
                        recordTemplatesMap.Add(predefinedPage.PanelProps.PanelTemplateObj.PanelType, predefinedPage)
                    End If
                End If
            Next
            Return recordTemplatesMap
        End Function

        Private Sub HookUpButtonUrls(ByVal tablePropsList As TablePropertiesList, ByVal recordTemplatesMap As Hashtable)
            If Not (tablePropsList Is Nothing) Then
                If (recordTemplatesMap Is Nothing) Then
                    Return
                End If
                Dim predefinedPageView As PreDefinedPageProperties
                Dim predefinedPageEdit As PreDefinedPageProperties
                Dim predefinedPageNew As PreDefinedPageProperties

                'Every time this call comes the button urls should be relinked.
                'If url is already configured dont link it again.
                If tablePropsList.ViewPageURL Is Nothing OrElse tablePropsList.ViewPageURL.Trim() = "" Then
                    ' A non-blank URL is kept; a blank one is rebuilt and stays empty if the table
                    ' has no page of the needed type. Example: a 'Show One Record' page
                    ' 'Show-Order' in folder 'Orders' gives '../Orders/Show-Order.aspx'.
                    tablePropsList.ViewPageURL = ""
                    If recordTemplatesMap.Contains("Show One Record") Then
                        predefinedPageView = CType(recordTemplatesMap.Item("Show One Record"), PreDefinedPageProperties)
                        tablePropsList.ViewPageURL = "../" & predefinedPageView.DestinationDirectory & "/" & predefinedPageView.DestinationLayoutPageName & ".aspx"
                    End If
                End If

                If tablePropsList.EditPageURL Is Nothing OrElse tablePropsList.EditPageURL.Trim() = "" Then
                    tablePropsList.EditPageURL = ""
                    If recordTemplatesMap.Contains("Edit One Record") Then
                        predefinedPageEdit = CType(recordTemplatesMap.Item("Edit One Record"), PreDefinedPageProperties)
                        tablePropsList.EditPageURL = "../" & predefinedPageEdit.DestinationDirectory & "/" & predefinedPageEdit.DestinationLayoutPageName & ".aspx"
                    End If
                End If

                If tablePropsList.NewPageURL Is Nothing OrElse tablePropsList.NewPageURL.Trim() = "" Then
                    tablePropsList.NewPageURL = ""
                    If recordTemplatesMap.Contains("Add One Record") Then
                        predefinedPageNew = CType(recordTemplatesMap.Item("Add One Record"), PreDefinedPageProperties)
                        tablePropsList.NewPageURL = "../" & predefinedPageNew.DestinationDirectory & "/" & predefinedPageNew.DestinationLayoutPageName & ".aspx"
                    End If
                End If
            End If

        End Sub

        Private Sub SetupDefaultLocation(ByVal sourcePath As String, _
                                        ByVal tableName As String, _
                                        ByVal directoryName As String, _
                                        ByVal pageProps As PreDefinedPageProperties, _
                                        ByVal usedPageNames As SortedList)
            Dim pageTemp As String
            Dim pageTempWithoutSeparator As String

            ' Directory and source path are assigned only while the page has no layout directory
            ' yet.
            If (pageProps.DestinationLayoutPageDirectory Is Nothing) OrElse (pageProps.DestinationLayoutPageDirectory.Trim() = "") Then
                pageProps.DestinationDirectory = directoryName
                pageProps.ApplicationSourceDirectory = sourcePath
            End If

            ' A page that already has a name keeps it.
            If (pageProps.DestinationLayoutPageName Is Nothing) OrElse (pageProps.DestinationLayoutPageName.Trim() = "") Then
                pageTemp = pageProps.PanelProps.PanelTemplateObj.ParentPageLayoutName

                ' The template's layout name carries '{SEP}' markers: projects first created
                ' before 10.0.0 drop them, others use '-', so 'Show{SEP}Table' becomes 'ShowTable'
                ' or 'Show-Table'.
                If AppInfoSettings.Current.GetOriginalVersionAsVersion() < New Version(10, 0, 0) Then

                    pageTempWithoutSeparator = pageTemp.Replace("{SEP}", "")
                Else
                    pageTempWithoutSeparator = pageTemp.Replace("{SEP}", "-")
                End If

                Dim suffix As Integer
                ' The number suffix and the final name are both worked out against the register
                ' for the page's directory and device size, and the name is registered at once so
                ' the next page in InitializePageLocation sees it.
                suffix = AppWizardUtils.GetAppendedUniqueNumber(pageProps.PanelProps.PanelTemplateObj.PanelType, pageTempWithoutSeparator, tableName, pageProps.DestinationLayoutPageDirectory, _
                    usedPageNames, pageProps.DeviceSize)
                pageProps.DestinationLayoutPageNumberAtTheEnd = suffix

                Dim templatePageName As String
                templatePageName = AppWizardUtils.GetTemplatePageName(pageProps.PanelProps.PanelTemplateObj.PanelType, pageTempWithoutSeparator, TableNamingManager.GetTableNameFromTableUniqueName(tableName), pageProps.DestinationLayoutPageDirectory, _
                                        usedPageNames, pageProps.DeviceSize)
                pageProps.DestinationLayoutPageName = templatePageName
                AddToAlreadUsedPageNames(pageProps.DestinationLayoutPageName, pageProps.DestinationLayoutPageDirectory, ApplicationSourcePath, pageProps.FileType)
            End If
        End Sub

        Private Sub SetupDefaultTableProperties(ByVal tableDef As XmlTableDefinition, ByVal pageProps As PreDefinedPageProperties, ByVal schemaMgr As SchemaManager)
            ' Builds defaults only when missing, right-to-left according to the application theme,
            ' then sets the default buttons for the panel type with no parent panel.
            If (pageProps.PanelProps.TablePropsList Is Nothing) Then
                Dim tablePropsObj As TablePropertiesList
                tablePropsObj = AppWizardUtils.GetDefaultTableProps(tableDef, pageProps.PanelProps.PanelTemplateObj, Nothing, True, _
                            AppWizardUtils.IsRightToLeftTheme(Me.ApplicationTheme), schemaMgr, Nothing)
                pageProps.PanelProps.TablePropsList = tablePropsObj
                SetTemplateButtons(pageProps.PanelProps, Nothing)
            End If
        End Sub

        '----------------------Friend Sub to break frontend dependency-------------------------------------------
        Friend Function GetSelectedTables(ByVal serverName As String) As DatabaseTable()
            Dim selectedTables As ArrayList
            Dim dupTale As Hashtable
            selectedTables = New ArrayList(100)

            Dim pageProps() As PreDefinedPageProperties
            ' One DatabaseTable per distinct database and table on the given server; the key is
            ' the two names joined and upper-cased.
            pageProps = PagesMap.GetPageList(serverName)
            dupTale = New Hashtable(100, 0.75)
            Dim Key As String
            Dim pageProp As PreDefinedPageProperties
            For Each pageProp In pageProps
                Key = (pageProp.DatabaseName & pageProp.TableName).ToUpper()
                If Not dupTale.Contains(Key) Then
                    selectedTables.Add(New DatabaseTable(pageProp.DatabaseServerName, pageProp.DatabaseServerDisplayName, pageProp.DatabaseName, pageProp.TableName, pageProp.TableName, pageProp.TableType))
                    dupTale.Add(Key, "")
                End If
            Next

            Return CType(selectedTables.ToArray(GetType(DatabaseTable)), DatabaseTable())

        End Function

        Friend Function GetSelectedTableDefinitions(ByVal schemaMgr As SchemaManager) As List(Of XmlTableDefinition)
            Dim selectedTables As New List(Of XmlTableDefinition)
            Dim dupTable As New Hashtable(50)

            Dim pageList As SortedList
            Dim pageProp As PreDefinedPageProperties
            Dim databaseName As String
            Dim tableDef As XmlTableDefinition
            For Each pageList In PagesMap.Values()
                For Each pageProp In pageList.Values
                    ' Skips pages on the custom server, database or table markers and takes each
                    ' table once, keyed by upper-cased 'server<>database<>table'; the schema's
                    ' current definition is added as returned, which is Nothing for a table no
                    ' longer linked.
                    If pageProp.DatabaseServerName <> "_GALVAVIK_DESIGNER_CUSTOM_SERVER_NAME_" AndAlso pageProp.DatabaseName <> "_GALVAVIK_DESIGNER_CUSTOM_DATABASE_NAME_" AndAlso pageProp.TableName <> "_GALVAVIK_DESIGNER_CUSTOM_TABLE_NAME_" Then
                        databaseName = pageProp.DatabaseServerName & "<>" & pageProp.DatabaseName & "<>" & pageProp.TableName
                        If Not dupTable.ContainsKey(BaseClasses.Utils.StringUtils.InvariantUCase(databaseName)) Then
                            tableDef = schemaMgr.GetCurrentlyLinkedTableDefinition(pageProp.DatabaseServerName, pageProp.DatabaseName, pageProp.TableName)
                            selectedTables.Add(tableDef)
                            dupTable.Add(BaseClasses.Utils.StringUtils.InvariantUCase(databaseName), "")
                        End If
                    End If
                Next
            Next
            Return selectedTables
        End Function

        Friend Function GetSelectedDatabaseTables(ByVal schemaMgr As SchemaManager) As DatabaseTable()
            Dim selectedTables As ArrayList
            Dim dupTale As Hashtable
            selectedTables = New ArrayList(100)
            dupTale = New Hashtable(50)

            Dim pageList As SortedList
            Dim pageProp As PreDefinedPageProperties
            Dim databaseName As String
            Dim dbTable As DatabaseTable
            For Each pageList In PagesMap.Values()
                For Each pageProp In pageList.Values
                    ' Same de-duplication as GetSelectedTableDefinitions, but entries are built
                    ' from the stored page data without asking the schema.
                    If pageProp.DatabaseServerName <> "_GALVAVIK_DESIGNER_CUSTOM_SERVER_NAME_" AndAlso pageProp.DatabaseName <> "_GALVAVIK_DESIGNER_CUSTOM_DATABASE_NAME_" AndAlso pageProp.TableName <> "_GALVAVIK_DESIGNER_CUSTOM_TABLE_NAME_" Then
                        databaseName = pageProp.DatabaseServerName & "<>" & pageProp.DatabaseName & "<>" & pageProp.TableName
                        If Not dupTale.ContainsKey(BaseClasses.Utils.StringUtils.InvariantUCase(databaseName)) Then
                            dbTable = New DatabaseTable(pageProp.DatabaseServerName, pageProp.DatabaseServerDisplayName, pageProp.DatabaseName, pageProp.TableName, pageProp.TableName, pageProp.TableType)
                            selectedTables.Add(dbTable)
                            dupTale.Add(BaseClasses.Utils.StringUtils.InvariantUCase(databaseName), "")
                        End If
                    End If
                Next
            Next
            Return CType(selectedTables.ToArray(GetType(DatabaseTable)), DatabaseTable())
        End Function


        Private Sub AddToAlreadUsedPageNames(ByVal pageName As String, ByVal directoryName As String, ByVal sourcePath As String, ByVal type As AlreadyUsedFile.FileType)
            Dim usedFile As AlreadyUsedFile
            Dim pageKey As String
            pageKey = BaseClasses.Utils.StringUtils.InvariantUCase(pageName)
            ' The first registration of a name wins; a later one with another directory is
            ' ignored, so a name stays tied to the directory it was first used in.
            If Not AlreadyUsedPageNames.Contains(pageKey) Then
                usedFile = New AlreadyUsedFile
                usedFile.FileName = pageName
                usedFile.DirectoryName = directoryName
                usedFile.ApplicationSourcePath = sourcePath
                usedFile.Type = type
                AlreadyUsedPageNames.Add(pageKey, usedFile)
            End If
        End Sub

        Private Function GetToAlreadUsedPageNamesDirectory(ByVal pageName As String) As String
            Dim pageKey As String
            pageKey = BaseClasses.Utils.StringUtils.InvariantUCase(pageName)
            ' Returns the directory the name was registered with, or an empty string when the name
            ' is free.
            If AlreadyUsedPageNames.Contains(pageKey) Then
                Dim usedFile As AlreadyUsedFile
                usedFile = CType(AlreadyUsedPageNames(pageKey), AlreadyUsedFile)
                Return usedFile.DirectoryName
            End If
            Return ""
        End Function

        Private Sub DeleteAlreadUsedPageName(ByVal pageName As String)
            Dim pageKey As String
            pageKey = BaseClasses.Utils.StringUtils.InvariantUCase(pageName)
            ' Releases the name, ignoring case, so later duplicate checks and unique-name
            ' generation treat it as free.
            If AlreadyUsedPageNames.Contains(pageKey) Then
                AlreadyUsedPageNames.Remove(pageKey)
            End If
        End Sub

        Public Class MenuComparer
            Implements IComparer(Of XmlTableDefinition)

            Private schemaMgr As SchemaManager

            Friend Sub New(ByVal schemaMgr As SchemaManager)
                Me.schemaMgr = schemaMgr
            End Sub

            Public Function Compare(ByVal x As XmlTableDefinition, ByVal y As XmlTableDefinition) As Integer Implements System.Collections.Generic.IComparer(Of XmlTableDefinition).Compare
                Dim valToReturnFirstGreater As Integer = 1
                Dim valToReturnSecondGreater As Integer = -1

                Dim t1 As XmlTableDefinition = x
                Dim t2 As XmlTableDefinition = y
                ' Orders tables by name, upper-cased invariantly; equal names compare as 0, so
                ' List.Sort leaves their relative order unspecified.
                If BaseClasses.Utils.StringUtils.InvariantUCase(t1.TableName).CompareTo(BaseClasses.Utils.StringUtils.InvariantUCase(t2.TableName)) = 1 Then
                    Return valToReturnFirstGreater
                ElseIf BaseClasses.Utils.StringUtils.InvariantUCase(t1.TableName).CompareTo(BaseClasses.Utils.StringUtils.InvariantUCase(t2.TableName)) = -1 Then
                    Return valToReturnSecondGreater
                Else
                    Return 0
                End If
            End Function
        End Class

        Public Class DisplayForeignKeyAsItemComparer
            Implements IComparer

            Friend Shadows Function Compare(ByVal x As Object, ByVal y As Object) As Integer
                ' A Nothing on either side compares as equal; otherwise items order by DisplayName
                ' using the string's CompareTo.
                If x Is Nothing OrElse y Is Nothing Then
                    Return 0
                End If
                Dim dispKeyX As DisplayForeignKeyAsItem
                Dim dispKeyY As DisplayForeignKeyAsItem
                dispKeyX = CType(x, DisplayForeignKeyAsItem)
                dispKeyY = CType(y, DisplayForeignKeyAsItem)

                Return dispKeyX.DisplayName.CompareTo(dispKeyY.DisplayName)
            End Function

            Private Function IComparer_Compare(ByVal x As Object, ByVal y As Object) As Integer Implements System.Collections.IComparer.Compare
                ' The IComparer method forwards to Compare, which is what ArrayList.Sort calls
                ' when sorting the dropdown choices.
                Return Compare(x, y)
            End Function
        End Class
    End Class
End Namespace
