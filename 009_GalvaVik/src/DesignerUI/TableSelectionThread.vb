' Runs the wizard's table-scanning and page-preparation phase on a worker thread, then hands
' control back to the UI through the supplied finalWork delegate. Start copies the chosen tables
' into a scan list and a key map, then launches CreatePages. CreatePages refreshes schemas,
' filters out unsupported tables, applies any virtual keys, marks related tables as in use within
' the license table limit and passes tables and pages to the shared utilities. Each step records
' failures in the shared errors list instead of stopping, and EndCreatePages always runs last,
' picking success or failure arguments by whether that list is empty. Status text reaches the
' build dialog through ReportStatusCallBack and the schema manager's counter hook.
Namespace DesignerUI
    ''' <summary>
    ''' Holds per-run state that the worker thread fills and EndCreatePages reads. Nothing in the
    ''' class clears tablesToScanList or the maps, so a second Start on the same instance would
    ''' build on the first run's lists.
    ''' </summary>
    Friend Class TableSelectionThread
        ''' <summary>
        ''' Only stores references and wires the counter hook; no scanning happens until Start.
        ''' schemaMgr is passed ByRef, but the constructor only reads it, so the caller's variable
        ''' is not reassigned.
        ''' </summary>
        Friend Sub New(ByVal creatingNewApp As Boolean, ByRef schemaMgr As Designer.SchemaManagement.SchemaManager, ByVal predefinedMgr As Designer.PredefinedPageManger, ByVal tablesToProcessList As ArrayList, _
                   ByVal pTemplatesToBuild() As GalvaVik.Designer.PanelTemplate, _
                   ByVal pTemplatesPerPage As Hashtable, _
                   ByVal finalWork As AppWizard.FinalWorkDelegate, ByVal buildDlg As Designer.BuildStatusDialog, ByVal showErrorMsg As AppWizard.ShowErrorMsgDelegate, ByVal appwiz As AppWizard, ByVal run As Boolean)

            Me.creatingNewApp = creatingNewApp
            Me.tablesToProcessList = tablesToProcessList
            Me.panelTemplatesPerPage = pTemplatesPerPage
            Me.run = run
            Me.schemaMgr = schemaMgr
            Me.predefinedMgr = predefinedMgr
            Me.finalWork = finalWork
            Me.showErrorMsg = showErrorMsg
            Me.buildDlg = buildDlg
            ' The pages made count on the status dialog.
            schemaMgr.IncrementCounter = AddressOf buildDlg.IncrementCounter
            ' Replaces the list made by the field initializer, so each instance starts with an
            ' empty error list. CreatePages, ReportStatusCallBack and EndCreatePages all share
            ' this list.
            errors = New ArrayList
            Me.appwiz = appwiz
        End Sub
        ''' <summary>
        ''' The tables to process are the ones to scan, remembered by hash key as the original scan
        ''' set; CreatePages then runs on a thread of its own.
        ''' </summary>
        Friend Sub Start()
            ' Each table is both queued for scanning and indexed by its definition hash key;
            ' CreatePages later uses the map to tell passed-in tables from other scanned
            ' definitions. Two tables with the same key leave only the later one in the map but
            ' both in the scan list.
            For Each tableToMan As Designer.SchemaManagement.TableToManage In tablesToProcessList
                tablesToScanList.Add(tableToMan)
                originalTablesToScanMap(DatabaseTuningStep.GetTableDefinitionHashkey(tableToMan)) = tableToMan
            Next
            ' The thread is created with default settings, so it is a foreground thread. The
            ' process stays alive until CreatePages and its closing EndCreatePages call finish.
            Dim worker As New System.Threading.Thread(AddressOf CreatePages)
            worker.Name = "TableSelectionThread"
            worker.Start()
        End Sub

        ''' <summary>
        ''' Runs entirely on the worker thread. UI work goes through BeginInvoke or Invoke on the
        ''' main form or through the build dialog's methods. Any exception becomes an entry in
        ''' errors, and the Finally block ensures EndCreatePages runs once whichever path is taken.
        ''' </summary>
        Private Sub CreatePages()
            ' ok is only written inside this method; EndCreatePages picks its arguments from
            ' errors alone.
            Dim ok As Boolean = True
            Try
                ' With an empty scan list the refresh is skipped, but the warning pass and the
                ' page-template pass below still run.
                If tablesToScanList.Count > 0 Then
                    buildDlg.ShowStatusMessage(New Designer.StatusMessageEventArgs("Preparing to create table definitions...", Designer.StatusMessage.MessageLevel.Information, Designer.StatusMessage.MessagePriority.Normal))
                    schemaMgr.RefreshScannedTables(tablesToScanList)
                End If

                ' Each unsupported-table warning is posted to the main form's status list
                ' asynchronously. BeginInvoke returns without waiting, and any exception while
                ' posting is swallowed, so warnings never abort page creation.
                Dim msglist As System.Collections.Generic.List(Of String) = schemaMgr.GetNotSupportWarning()
                For Each msg As String In msglist
                    Dim statusMsg As Designer.StatusMessageEventArgs = New Designer.StatusMessageEventArgs( _
                                     msg & vbCrLf, _
                                     Designer.StatusMessage.MessageLevel.Warning, _
                                     Designer.StatusMessage.MessagePriority.Normal)

                    Try
                        Main.MainForm.Instance.BeginInvoke(Main.MainForm.Instance.AddStatusMessage, New Object() {New Designer.StatusMessageEventArgs() {statusMsg}})
                    Catch ex As Exception
                    End Try
                Next
                ' Splits scanned tables by the cached schema manager's migration action. Tables
                ' with no cached manager are skipped silently, and NotSupported tables lose their
                ' page templates. Every other table's schema-derived definition goes into
                ' scannedTableDefs, used for saving and page processing, and into tables, which is
                ' handed to ProcessTables.
                Dim tables As New List(Of Designer.SchemaManagement.XmlTableDefinition)
                For Each tabletomange As Designer.SchemaManagement.TableToManage In tablesToScanList
                    Dim tsm As Designer.SchemaManagement.TableSchemaManager = schemaMgr.GetCachedTableSchemaManager(tabletomange.Connection.DatabaseServer, tabletomange.Connection.DatabaseName, tabletomange.TableName)
                    If (Not tsm Is Nothing) Then
                        If (tsm.TableMigrationAction = Designer.SchemaManagement.TableSchemaManager.MigrationAction.NotSupported) Then
                            ' panelTemplatesPerPage is keyed by table name here, so the table
                            ' later passed to predefinedMgr.Initialize no longer carries templates
                            ' for the unsupported table.
                            If panelTemplatesPerPage.ContainsKey(tsm.TableName) Then
                                panelTemplatesPerPage.Remove(tsm.TableName)
                            End If
                        Else
                            scannedTableDefs.Add(tsm.TableDefintionAccordingToSchema)
                            tables.Add(tsm.TableDefintionAccordingToSchema)
                        End If
                    End If
                Next

                ' Counts small-device templates across every page, so a separate mobile menu and
                ' mobile page processing can be requested. Keys are read by position through VB's
                ' query indexer on Cast(Of Object), which walks the key sequence each time. A
                ' Hashtable's key order is unspecified, but the count does not depend on it.
                ' Example: pages with templates {Large, Small} and {Small} give mobileCount 2 and
                ' mobilepage True.
                Dim i As Integer
                Dim mobilepage As Boolean = False
                Dim mobileCount As Integer = 0
                For i = 0 To panelTemplatesPerPage.Count - 1
                    Dim tempPanelTemplatesToBuild() As GalvaVik.Designer.PanelTemplate = panelTemplatesPerPage(panelTemplatesPerPage.Keys.Cast(Of Object)()(i).ToString)
                    ' A page key mapped to Nothing contributes no templates.
                    If Not IsNothing(tempPanelTemplatesToBuild) Then
                        For Each pTemplate As GalvaVik.Designer.PanelTemplate In tempPanelTemplatesToBuild
                            If pTemplate.DeviceSize = Designer.Cdf.Constants.DeviceSizeEnum.Small Then
                                mobileCount += 1
                            End If
                        Next
                    End If
                Next
                mobilepage = mobileCount > 0

                ' When errors already holds entries, no pages are processed. Only the menu and
                ' master-page scaffolding is written, and only for a new application.
                If errors.Count > 0 Then
                    ok = False
                    If creatingNewApp Then
                        Dim menuBuilder As Designer.PredefinedMenuBuilder = Designer.PredefinedMenuBuilder.CreateMenuBuilder(predefinedMgr.ApplicationTheme, Designer.SharedUtils.GetApplicationDirectory(), Designer.Cdf.Constants.DeviceSizeEnum.Large)
                        Dim horizontal As Boolean
                        Dim menuStyle As String = CStr(Designer.AppInfoSettings.Current.GetOptionValue("MenuStyle", "NewAppOptions/WebPageControls", Designer.Cdf.Constants.DeviceSizeEnum.Large))

                        horizontal = False
                        ' MenuStyle is compared upper-cased, so any casing matches. DefaultToTheme
                        ' takes the orientation from the theme's menu template, HORIZONTAL and
                        ' VERTICAL force it, and any other value leaves horizontal False. Example:
                        ' "Vertical" becomes "VERTICAL" and selects the vertical branch.
                        If String.Equals(BaseClasses.Utils.StringUtils.InvariantUCase(menuStyle), BaseClasses.Utils.StringUtils.InvariantUCase("DefaultToTheme")) Then
                            horizontal = menuBuilder.MenuTemplate.IsHorizontalMenu
                        ElseIf String.Equals(BaseClasses.Utils.StringUtils.InvariantUCase(menuStyle), "HORIZONTAL") Then
                            horizontal = True
                        ElseIf String.Equals(BaseClasses.Utils.StringUtils.InvariantUCase(menuStyle), "VERTICAL") Then
                            horizontal = False
                        End If


                        Dim multilevelAvailable As Boolean = Designer.LicenseFeatures.IsFeatureEnabled(Designer.LicenseFeatures.Features.MultiLevelMenu)

                        ' VB's And binds tighter than Or, and neither short-circuits, so
                        ' File.Exists always runs. Inside this creatingNewApp branch the first
                        ' group is always True. That leaves: license allows multi-level menus And
                        ' (MenuType is "Multi-level" in any casing Or the theme template is a
                        ' multi-level panel). Example: licensed, MenuType "multi-level",
                        ' single-level template gives True.
                        If multilevelAvailable And (((creatingNewApp Or Not creatingNewApp And Not System.IO.File.Exists(menuBuilder.MenuDestinationFullPathName)) AndAlso BaseClasses.Utils.StringUtils.InvariantUCase(Designer.AppInfoSettings.Current.GetOptionString("MenuType", "NewAppOptions/WebPageControls", "", Designer.Cdf.Constants.DeviceSizeEnum.Large)).Equals(BaseClasses.Utils.StringUtils.InvariantUCase("Multi-level"))) Or menuBuilder.MenuTemplate.IsMultiLevelMenuPanel) Then

                            ' A MenuElements file is created at a path derived from the menu
                            ' destination by GenerateUniqueMenuItemsFileFullPath and saved before
                            ' BuildMenu runs.
                            Dim destNewBaseMenuName As String = Designer.AppWizardUtils.GenerateUniqueMenuItemsFileFullPath(menuBuilder.MenuDestinationFullPathName)
                            Dim removedMultiMenuElements As Designer.MenuElements = New Designer.MenuElements(destNewBaseMenuName, False)
                            removedMultiMenuElements.Save()
                        End If

                        ' Builds the large-device menu with the resolved orientation. The
                        ' multi-level argument comes from CommonUtils again rather than from
                        ' multilevelAvailable.
                        Designer.MenuTransform.BuildMenu(menuBuilder, Nothing, Nothing, horizontal, Nothing, Designer.CommonUtils.IsMultiLevelMenuAvailable(Designer.Cdf.Constants.DeviceSizeEnum.Large), True)

                        ' Repeats the menu build for the small device when any page template
                        ' targets it. MenuStyle is still read with the Large device size from the
                        ' web options section.
                        If mobilepage Then
                            ' menuBuilder is replaced here, so the master-page step below uses the
                            ' small-device builder's DeviceSize whenever mobilepage is True.
                            menuBuilder = Designer.PredefinedMenuBuilder.CreateMenuBuilder(predefinedMgr.ApplicationTheme, Designer.SharedUtils.GetApplicationDirectory(), Designer.Cdf.Constants.DeviceSizeEnum.Small)
                            horizontal = False
                            menuStyle = CStr(Designer.AppInfoSettings.Current.GetOptionValue("MenuStyle", "NewAppOptions/WebPageControls", Designer.Cdf.Constants.DeviceSizeEnum.Large))

                            If String.Equals(BaseClasses.Utils.StringUtils.InvariantUCase(menuStyle), BaseClasses.Utils.StringUtils.InvariantUCase("DefaultToTheme")) Then
                                horizontal = menuBuilder.MenuTemplate.IsHorizontalMenu
                            ElseIf String.Equals(BaseClasses.Utils.StringUtils.InvariantUCase(menuStyle), "HORIZONTAL") Then
                                horizontal = True
                            ElseIf String.Equals(BaseClasses.Utils.StringUtils.InvariantUCase(menuStyle), "VERTICAL") Then
                                horizontal = False
                            End If

                            multilevelAvailable = Designer.LicenseFeatures.IsFeatureEnabled(Designer.LicenseFeatures.Features.MultiLevelMenu)

                            ' Same test as the large-device one, except that MenuType is read from
                            ' the mobile page options section.
                            If multilevelAvailable And (((creatingNewApp Or Not creatingNewApp And Not System.IO.File.Exists(menuBuilder.MenuDestinationFullPathName)) AndAlso BaseClasses.Utils.StringUtils.InvariantUCase(Designer.AppInfoSettings.Current.GetOptionString("MenuType", "NewAppOptions/MobilePageControls", "", Designer.Cdf.Constants.DeviceSizeEnum.Large)).Equals(BaseClasses.Utils.StringUtils.InvariantUCase("Multi-level"))) Or menuBuilder.MenuTemplate.IsMultiLevelMenuPanel) Then
                                Dim destNewBaseMenuName As String = Designer.AppWizardUtils.GenerateUniqueMenuItemsFileFullPath(menuBuilder.MenuDestinationFullPathName)
                                Dim removedMultiMenuElements As Designer.MenuElements = New Designer.MenuElements(destNewBaseMenuName, False)
                                removedMultiMenuElements.Save()
                            End If

                            ' Builds the small-device menu, asking CommonUtils for small-device
                            ' multi-level availability.
                            Designer.MenuTransform.BuildMenu(menuBuilder, Nothing, Nothing, horizontal, Nothing, Designer.CommonUtils.IsMultiLevelMenuAvailable(Designer.Cdf.Constants.DeviceSizeEnum.Small), True)
                        End If

                        ' The default master page is chosen only when the setting is missing or
                        ' empty, so a value already saved is kept. The choice follows GetMenuStyle
                        ' for the last builder's device size. A style that is neither HORIZONTAL
                        ' nor VERTICAL stores an empty string, which leaves the condition true on
                        ' a later pass.
                        If Designer.AppInfoSettings.Current.GetOptionValue("DefaultMasterPage", Nothing, Designer.Cdf.Constants.DeviceSizeEnum.Large) Is Nothing OrElse (CType(Designer.AppInfoSettings.Current.GetOptionValue("DefaultMasterPage", Nothing, Designer.Cdf.Constants.DeviceSizeEnum.Large), String) = "") Then

                            Dim fileName As String = ""

                            Dim menuStyle2 As String = DesignerUI.PageBuilder.PageUtils.GetMenuStyle(menuBuilder.DeviceSize)

                            If BaseClasses.Utils.StringUtils.InvariantUCase(menuStyle2).Equals("HORIZONTAL") Then
                                fileName = Designer.CommonUtils.GetMasterPageFilePath("HorizontalMenu", menuBuilder.DeviceSize, "Master Pages")
                            ElseIf BaseClasses.Utils.StringUtils.InvariantUCase(menuStyle2).Equals("VERTICAL") Then
                                fileName = Designer.CommonUtils.GetMasterPageFilePath("VerticalMenu", menuBuilder.DeviceSize, "Master Pages")
                            End If

                            Designer.AppInfoSettings.Current.SetOptionValue("DefaultMasterPage", fileName, Nothing, Designer.Cdf.Constants.DeviceSizeEnum.Large)
                            Designer.AppInfoSettings.Current.SaveAppSettings()
                        End If

                    End If
                Else
                    'We must update the table schema before we save the definitions because
                    'the definitions are create from the schema information.  A table schema
                    'manager that is associated with a xml table definition is needed to update
                    'the definition.  But a table schema is only set up if a page is selected
                    'for the table.
                    Dim updatedTableDefs As List(Of Designer.SchemaManagement.XmlTableDefinition) = Me.scannedTableDefs

                    ' Virtual keys are applied only when Step4 recorded any virtual foreign or
                    ' primary keys; Or evaluates both counts. updatedTableDefs refers to the same
                    ' list object as scannedTableDefs, so ApplyVirtualKeys edits the definitions
                    ' that are later saved and processed.
                    If appwiz.Step4.SelectedVFKeys.Count > 0 Or appwiz.Step4.SelectedVPKeys.Count > 0 Then
                        ApplyVirtualKeys(updatedTableDefs)
                        ' ScanForSchemaChanges runs after the virtual keys are written into the
                        ' definitions. Only then are the definitions saved, so the XML files hold
                        ' the updated keys.
                        schemaMgr.ScanForSchemaChanges()
                        'We just updated the physical keys so resave the existing definitions
                        '  Test with each of the following four scenarios:
                        '  select 1 with VK        create 1 with PK        select 1 with VK and PK
                        '  select several with VK  create several with PK  select several with VK and PK
                        For Each tableDef As Designer.SchemaManagement.XmlTableDefinition In updatedTableDefs
                            ' Definitions whose ConnectionName is the literal "<New Connection>"
                            ' are not written to disk.
                            If (tableDef.ConnectionName <> "<New Connection>") Then
                                tableDef.SaveXML(tableDef.FilePath)
                            End If

                        Next
                    End If

                    ' Receives the filtered templates and the mobile flag computed above. It runs
                    ' before ProcessTables, which is handed predefinedMgr, and before
                    ' GetPagesToProcessCount is consulted.
                    predefinedMgr.Initialize(updatedTableDefs, schemaMgr, panelTemplatesPerPage, mobilepage)

                    Dim OKtoSelectTables As Boolean = True
                    buildDlg.ShowStatusMessage(New Designer.StatusMessageEventArgs("Preparing to create table definitions...", Designer.StatusMessage.MessageLevel.Information, Designer.StatusMessage.MessagePriority.Normal))

                    ' ProcessTables reports progress through ReportStatusCallBack, which also
                    ' turns InternalError messages into entries in errors. A False result skips
                    ' all page work, and EndCreatePages then decides the outcome from errors.
                    OKtoSelectTables = Designer.AppWizardUtils.ProcessTables(tables, schemaMgr, predefinedMgr, AddressOf ReportStatusCallBack)

                    If OKtoSelectTables = True Then
                        ' Page work runs when there are pages to build, and always for a new
                        ' application.
                        If (predefinedMgr.GetPagesToProcessCount > 0 OrElse creatingNewApp) Then
                            ' additional scanned will lead to limit checking after real page creation
                            Dim _scannedTableDefList As New ArrayList
                            ' A scanned definition whose hash key has no entry in
                            ' originalTablesToScanMap was not among the passed-in tables. Such
                            ' definitions are saved to their files and dropped from
                            ' scannedTableDefs before limits and pages are processed. Example: if
                            ' scannedTableDefs held Orders and Customers but only Orders had a map
                            ' entry, Customers is saved and removed, leaving Orders.
                            For Each d As Designer.SchemaManagement.XmlTableDefinition In scannedTableDefs
                                If originalTablesToScanMap(DatabaseTuningStep.GetTableDefinitionHashkey(d, "")) Is Nothing Then
                                    _scannedTableDefList.Add(d)
                                End If
                            Next

                            ' Removals happen in a second loop over the separate list. Removing
                            ' from scannedTableDefs while enumerating it with For Each would throw
                            ' InvalidOperationException.
                            For Each tdef As Designer.SchemaManagement.XmlTableDefinition In _scannedTableDefList
                                tdef.SaveXML(tdef.FilePath)
                                scannedTableDefs.Remove(tdef)
                            Next


                            ' The flag is cleared before the check, so the check happens once.
                            ' When IsFreeUsingSampleDB returns False, throwing dbCorruptMsg jumps
                            ' to the Catch below, which records it in errors. EndCreatePages then
                            ' recognises that exact string and appends closing instructions.
                            If Designer.SharedUtils.MustVerifyFUSD Then
                                Designer.SharedUtils.MustVerifyFUSD = False
                                If Not Designer.LicenseFeatures.IsFreeUsingSampleDB() Then
                                    Dim msg As String = dbCorruptMsg
                                    Throw New Exception(msg)
                                End If
                            End If

                            ' Table marking and page processing run only while scannedTableDefs
                            ' still has entries after the extra definitions were removed.
                            If scannedTableDefs.Count > 0 Then
                                Dim inUseLimit As Integer = 0
                                ' tables1 is the working set for all marking below: every GetTbf
                                ' lookup and SetInUse call uses it. Each SetInUse return value
                                ' replaces inUseLimit, so the child-table loop's limit checks see
                                ' the growing count.
                                Dim tables1 As List(Of Designer.SchemaManagement.XmlTableDefinition) = schemaMgr.GetCurrentlyLinkedTableDefinitions(False)
                                inUseLimit = Designer.SchemaManagement.XmlTableDefinition.GetInUsedCount(tables1)

                                'The preDef.TableName is the table we currently have
                                'selected. This table is not marked InUse unless we
                                'check the database for in use table if the database has already
                                'been selected at some point, but then   unselected.

                                If Designer.LicenseFeatures.IsWithinLimit(Designer.LicenseFeatures.LimitType.Tables, inUseLimit) Then
                                    ' The limit is checked once before any marking. The passes
                                    ' below then mark page tables, their explicit parents, child
                                    ' tables, grandparents and many-to-many partners, and only the
                                    ' child-table loop re-checks the limit per table. When the
                                    ' check fails, nothing is marked and the limit message goes to
                                    ' errors, but ProcessPages still runs. This first pass marks
                                    ' each page's own table, matched to tables1 by plain string
                                    ' equality of TableName.
                                    For Each preDef As Designer.PreDefinedPageProperties In predefinedMgr.GetAllPages()
                                        For Each t As Designer.SchemaManagement.XmlTableDefinition In tables1
                                            If t.TableName = preDef.TableName Then
                                                inUseLimit = Designer.SchemaManagement.XmlTableDefinition.SetInUse(t, tables1, "", False)
                                            End If
                                        Next
                                    Next

                                    ' Second pass marks the parent table of each explicit foreign
                                    ' key on a page's table.
                                    For Each preDef As Designer.PreDefinedPageProperties In predefinedMgr.GetAllPages()
                                        Dim tbf1 As Designer.SchemaManagement.XmlTableDefinition = Designer.SchemaManagement.XmlTableDefinition.GetTbf(tables1, preDef.TableName)
                                        Dim fklist As ArrayList = tbf1.GetForeignKeys(False, Designer.SchemaManagement.ForeignKey.ForeignKeyType.Explicit)
                                        For Each key As Designer.SchemaManagement.ForeignKey In fklist
                                            Dim ptemp As Designer.SchemaManagement.XmlTableDefinition = Designer.SchemaManagement.XmlTableDefinition.GetTbf(tables1, key.ParentTable)
                                            inUseLimit = Designer.SchemaManagement.XmlTableDefinition.SetInUse(ptemp, tables1, "", False)
                                        Next
                                    Next


                                    ' CONSIDER WITH CHILD TABLE PANEL
                                    ' if there are 'x' child tables for a selected table and those child tables are not selected
                                    ' Test with Table 1  where parent is table 2 and child is table 3 in the database where table 1 has a page
                                    ' currently, "create" 2 [so parent is selected] also works
                                    Dim fkTablesLookUp As System.Collections.Generic.Dictionary(Of String, System.Collections.Generic.List(Of String)) = Designer.SchemaManagement.XmlTableDefinition.GetForeignKeyLookUpTable(New ArrayList(tables1))
                                    ' Collects the child tables chosen for child-table panels,
                                    ' de-duplicated across pages, so their own parents can be
                                    ' marked afterwards.
                                    Dim tbftemplist As New List(Of Designer.SchemaManagement.XmlTableDefinition)
                                    For Each preDef In predefinedMgr.GetAllPages()
                                        If preDef.PagePanelProps.PanelTemplateObj.AreChildTablesSupported Then

                                            Dim templates As String = preDef.PanelProps.PanelTemplateObj.FilePath
                                            Dim dir As String = Designer.PanelTemplateManager.FindTemplatePathByFileName(templates, False)
                                            ' Spaces are removed from the whole directory path
                                            ' before /PageOptions is appended. Example:
                                            ' "Templates/Show Table" becomes
                                            ' "Templates/ShowTable/PageOptions".
                                            Dim templateDir As String = dir.Replace(" ", "") & "/PageOptions"

                                            ' The detail-table count from the page options caps
                                            ' how many child tables this page may use.
                                            Dim currentChildCountToDisplay As Integer = PageDefinitionPopulator.GetDetailTableNum(preDef.PanelProps.PanelTemplateObj.PageType, templateDir, preDef.PanelProps.PanelTemplateObj.PanelDeviceSize)
                                            Dim tbf As Designer.SchemaManagement.XmlTableDefinition = Designer.SchemaManagement.XmlTableDefinition.GetTbf(tables1, preDef.TableName)

                                            ' Children already in use count toward the cap first.
                                            ' Unused ones wait in the queue in lookup order, each
                                            ' only once.
                                            Dim array As String() = GetChildTables(tbf.TableName, fkTablesLookUp)
                                            Dim tableDefList As New List(Of Designer.SchemaManagement.XmlTableDefinition)
                                            Dim tableDefQueue As New Queue(Of Designer.SchemaManagement.XmlTableDefinition)
                                            For Each currenttable As String In array
                                                Dim currentTableDef As Designer.SchemaManagement.XmlTableDefinition = Designer.SchemaManagement.XmlTableDefinition.GetTbf(tables1, currenttable)
                                                If currentTableDef.InUse Then
                                                    If Not tableDefList.Contains(currentTableDef) Then
                                                        tableDefList.Add(currentTableDef)
                                                    End If
                                                Else
                                                    If Not tableDefQueue.Contains(currentTableDef) Then
                                                        tableDefQueue.Enqueue(currentTableDef)
                                                    End If
                                                End If
                                            Next

                                            ' Unused children are marked in queue order until the
                                            ' cap is reached, the queue runs out or the license
                                            ' limit is hit. Example: cap 3, one child already in
                                            ' use, queue [B, C, D]: B and C are marked and D stays
                                            ' unused. With a cap of 0 nothing is marked, but
                                            ' children already in use are still collected.
                                            While tableDefList.Count < currentChildCountToDisplay
                                                If tableDefQueue.Count = 0 Then
                                                    'no more tables
                                                    Exit While
                                                End If

                                                If Not Designer.LicenseFeatures.IsWithinLimit(Designer.LicenseFeatures.LimitType.Tables, inUseLimit) Then
                                                    'no more tables allowed
                                                    Exit While
                                                End If

                                                Dim tobemarkedInUsetableDef As Designer.SchemaManagement.XmlTableDefinition = tableDefQueue.Dequeue()
                                                inUseLimit = Designer.SchemaManagement.XmlTableDefinition.SetInUse(tobemarkedInUsetableDef, tables1, "", False)
                                                tableDefList.Add(tobemarkedInUsetableDef)
                                            End While

                                            For Each tableDef As Designer.SchemaManagement.XmlTableDefinition In tableDefList
                                                If Not tbftemplist.Contains(tableDef) Then
                                                    tbftemplist.Add(tableDef) 'getting list of all tbfs selected in lef panel template
                                                End If
                                            Next
                                        End If
                                    Next

                                    ' Marks the explicit parents of every child table collected
                                    ' above.
                                    For Each tableDef As Designer.SchemaManagement.XmlTableDefinition In tbftemplist
                                        Dim fklist As ArrayList = tableDef.GetForeignKeys(False, Designer.SchemaManagement.ForeignKey.ForeignKeyType.Explicit)
                                        For Each key As Designer.SchemaManagement.ForeignKey In fklist
                                            Dim ptemp As Designer.SchemaManagement.XmlTableDefinition = Designer.SchemaManagement.XmlTableDefinition.GetTbf(tables1, key.ParentTable)
                                            inUseLimit = Designer.SchemaManagement.XmlTableDefinition.SetInUse(ptemp, tables1, "", False)
                                        Next
                                    Next

                                    ' For templates that show parent records, each in-use parent
                                    ' of the page table has its own explicit parents marked,
                                    ' reaching two levels up. Parents not in use are skipped.
                                    For Each preDef In predefinedMgr.GetAllPages()
                                        If preDef.PanelProps.PanelTemplateObj.AreParentRecordsSupported Then
                                            Dim tableDef As Designer.SchemaManagement.XmlTableDefinition = Designer.SchemaManagement.XmlTableDefinition.GetTbf(tables1, preDef.TableName)
                                            Dim fklist As ArrayList = tableDef.GetForeignKeys(False, Designer.SchemaManagement.ForeignKey.ForeignKeyType.Explicit)
                                            For Each key As Designer.SchemaManagement.ForeignKey In fklist
                                                Dim tbf As Designer.SchemaManagement.XmlTableDefinition = Designer.SchemaManagement.XmlTableDefinition.GetTbf(tables1, key.ParentTable)
                                                If tbf.InUse Then
                                                    Dim fkr As ArrayList = tbf.GetForeignKeys(False, Designer.SchemaManagement.ForeignKey.ForeignKeyType.Explicit)
                                                    For Each key1 As Designer.SchemaManagement.ForeignKey In fkr
                                                        Dim ptemp As Designer.SchemaManagement.XmlTableDefinition = Designer.SchemaManagement.XmlTableDefinition.GetTbf(tables1, key1.ParentTable)
                                                        inUseLimit = Designer.SchemaManagement.XmlTableDefinition.SetInUse(ptemp, tables1, "", False)
                                                    Next
                                                End If
                                            Next
                                        End If
                                    Next

                                    ' Gathers the tables reached through many-to-many links, so
                                    ' the final pass can mark their parents.
                                    Dim tbftemplistmany As New List(Of Designer.SchemaManagement.XmlTableDefinition)

                                    'many to many table selection criteria
                                    For Each preDef In predefinedMgr.GetAllPages()
                                        For Each tableDef As Designer.SchemaManagement.XmlTableDefinition In tables1

                                            If tableDef.TableName = preDef.TableName Then
                                                'flag to check if the tables that comes as many to many tables already selected or not
                                                Dim invalidmanytomanytables As ArrayList = schemaMgr.GetInUseTableLinkedManyToManyKeyReferences(tableDef.Connection.DatabaseServer, tableDef.Connection.DatabaseName, tableDef.TableName, False)
                                                ' When the page table has no in-use many-to-many
                                                ' references yet, every child table is marked in use
                                                ' and the query is repeated, so the second result
                                                ' reflects those new marks. When references already
                                                ' exist, the child step is skipped and only the
                                                ' first result is used.
                                                If invalidmanytomanytables.Count = 0 Then
                                                    Dim tlist As String() = GetChildTables(tableDef.TableName, fkTablesLookUp)

                                                    For Each t As String In tlist
                                                        Dim ptemp As Designer.SchemaManagement.XmlTableDefinition = Designer.SchemaManagement.XmlTableDefinition.GetTbf(tables1, t)
                                                        If Not ptemp.InUse Then
                                                            inUseLimit = Designer.SchemaManagement.XmlTableDefinition.SetInUse(ptemp, tables1, "", False)
                                                        End If
                                                        If Not tbftemplistmany.Contains(ptemp) Then
                                                            tbftemplistmany.Add(ptemp)
                                                        End If
                                                    Next 'adding all the selected tables in the manage tables dialog that is a childtable to startveiwtable

                                                    'now the the tbf that are selected do not contain the tables that are many to many starting in the parent table , ignore and check for parent foreignkey relations
                                                    invalidmanytomanytables = schemaMgr.GetInUseTableLinkedManyToManyKeyReferences(tableDef.Connection.DatabaseServer, tableDef.Connection.DatabaseName, tableDef.TableName, False)
                                                End If

                                                ' Each returned key's ParentTable is marked if not
                                                ' already in use and collected once.
                                                For Each key As Designer.SchemaManagement.ForeignKey In invalidmanytomanytables
                                                    Dim ptemp As Designer.SchemaManagement.XmlTableDefinition = Designer.SchemaManagement.XmlTableDefinition.GetTbf(tables1, key.ParentTable)
                                                    If Not ptemp.InUse Then
                                                        inUseLimit = Designer.SchemaManagement.XmlTableDefinition.SetInUse(ptemp, tables1, "", False)
                                                    End If
                                                    If Not tbftemplistmany.Contains(ptemp) Then
                                                        tbftemplistmany.Add(ptemp)
                                                    End If
                                                Next

                                            End If
                                        Next
                                    Next

                                    ' Final pass marks the explicit parents of every many-to-many
                                    ' table collected above.
                                    For Each tableDef As Designer.SchemaManagement.XmlTableDefinition In tbftemplistmany
                                        Dim fklist As ArrayList = tableDef.GetForeignKeys(False, Designer.SchemaManagement.ForeignKey.ForeignKeyType.Explicit)
                                        For Each key As Designer.SchemaManagement.ForeignKey In fklist
                                            Dim ptemp As Designer.SchemaManagement.XmlTableDefinition = Designer.SchemaManagement.XmlTableDefinition.GetTbf(tables1, key.ParentTable)
                                            If Not ptemp.InUse Then
                                                inUseLimit = Designer.SchemaManagement.XmlTableDefinition.SetInUse(ptemp, tables1, "", False)
                                            End If
                                        Next
                                    Next

                                    'mark all parents as in use in the database for these tables

                                    Designer.SchemaManagement.Common.SchemaMgr.IsNeedsRefresh = True
                                Else
                                    ' The message is built from the in-use count that failed the
                                    ' check.
                                    errors.Add(Designer.LicenseFeatures.LimitMessage(Designer.LicenseFeatures.LimitType.Tables, inUseLimit))
                                End If

                                ' Runs whether or not the limit check passed. A limit message
                                ' already in errors makes EndCreatePages take the failure path.
                                Designer.AppWizardUtils.ProcessPages(scannedTableDefs, schemaMgr, predefinedMgr, AddressOf ReportStatusCallBack, creatingNewApp, mobilepage)
                            End If

                            If errors.Count > 0 Then
                                ok = False
                            End If
                        End If 'GetPagesToProcessCount 
                    End If 'OKtoSelectTables 
                End If
            Catch ex As Exception
                ' Only the message text is kept, so an exception from any step above, including
                ' the sample-database check, becomes one entry in errors.
                errors.Add(ex.Message)
            Finally
                ' Runs on the worker thread after success, failure or exception.
                EndCreatePages()
            End Try
        End Sub

        ''' <summary>
        ''' Returns, without duplicates, every key of the lookup whose list contains the given table
        ''' name, in dictionary enumeration order. Example: lookup {Orders: [Customers], Lines:
        ''' [Orders, Products]} with table "Orders" gives ["Lines"]. An empty name returns an empty
        ''' array without scanning, and names are compared with case-sensitive string equality.
        ''' </summary>
        Private Function GetChildTables(ByVal table As String, ByVal fkTablesLookUp As System.Collections.Generic.Dictionary(Of String, System.Collections.Generic.List(Of String))) As String()
            Dim childTables As New List(Of String)
            If table = "" Then Return childTables.ToArray
            ' The dictionary's enumerator is boxed and read through the non-generic
            ' IDictionaryEnumerator, so Key and Value arrive as Object and are cast back.
            Dim x As IDictionaryEnumerator = DirectCast(fkTablesLookUp.GetEnumerator, IDictionaryEnumerator)
            While (x.MoveNext())
                Dim parent As String = x.Key.ToString
                Dim foreignKeyTables As List(Of String) = DirectCast(x.Value, List(Of String))
                For Each ftable As String In foreignKeyTables
                    If (ftable = table AndAlso Not childTables.Contains(parent)) Then
                        childTables.Add(parent)
                    End If
                Next
            End While

            Return childTables.ToArray
        End Function

        ''' <summary>
        ''' Runs on the worker thread before the schema rescan in CreatePages. For each definition
        ''' it clears existing primary keys when Step4 marked the table for replacement, applies
        ''' user-selected virtual primary keys, adds implicit foreign keys for matching virtual
        ''' foreign-key pairs, then refreshes that table's schema manager. One Try wraps the whole
        ''' loop, so an exception stops the remaining definitions and shows a message box from this
        ''' thread, after which CreatePages carries on.
        ''' </summary>
        Private Sub ApplyVirtualKeys(ByVal xmltabledefs As System.Collections.Generic.List(Of Designer.SchemaManagement.XmlTableDefinition))
            Try
                'virtual keys change
                'In the case of a virtual primary key, the xml table definition is 
                'not updated when the primary key is updated. This will update
                'the xml table definition for all virtual primary keys
                For Each xmltabledef As Designer.SchemaManagement.XmlTableDefinition In xmltabledefs
                    ' The table is looked up by its definition hash key. Because clearing runs
                    ' before virtual keys are applied, a column both cleared and re-selected ends
                    ' with PrimaryKey True.
                    If appwiz.Step4.tablesNeedToReplaceVirtualKeys(DatabaseTuningStep.GetTableDefinitionHashkey(xmltabledef, "")) IsNot Nothing Then
                        'The current primary columns should now be unselected as primary columns. This
                        'check is necessary in case the user selects a VK in one table and creates a page
                        'on a table with multiple primary keys. This will result in the xml table definition
                        'being saved twice. The first time virtual keys will be applied and the second time
                        'physical keys will be applied. It is possible that because of timing the primary 
                        'columns have not been saved to the VK xml table definition.

                        For Each key As String In xmltabledef.GetPrimaryColumns
                            ' Both the PrimaryKey flag and the user-sourced virtual-key flag are
                            ' cleared.
                            Dim curcolumn As Designer.SchemaManagement.ColumnDefinition = xmltabledef.GetColumnByAnyName(key)
                            curcolumn.PrimaryKey = False
                            curcolumn.VirtualPrimayKey(Designer.XmlDefinition.DataSources.User) = False
                        Next
                    End If

                    'this method updates the table definitions provided.  The table schema managers are created in this method - they are created and not updated?
                    For Each curcolumn As Designer.SchemaManagement.ColumnDefinition In xmltabledef.GetColumns
                        ' Selected virtual primary keys are keyed by column hash. The match is
                        ' then resolved again inside this definition by display name and alias,
                        ' and nothing changes when that lookup fails.
                        Dim pkColumn As Designer.SchemaManagement.ColumnDefinition = appwiz.Step4.SelectedVPKeys(DatabaseTuningStep.GetColumnDefinitionHashkey(curcolumn))
                        If pkColumn IsNot Nothing Then
                            'column in virtual key selected
                            'what we want to do here is set pk for colum that cms from schema / physical key is found from collection
                            If xmltabledef.GetColumn(pkColumn.DisplayName, pkColumn.TableAliasName) IsNot Nothing Then
                                Dim c As Designer.SchemaManagement.ColumnDefinition = xmltabledef.GetColumn(pkColumn.DisplayName, pkColumn.TableAliasName)
                                c.PrimaryKey = True
                                c.VirtualPrimayKey(Designer.XmlDefinition.DataSources.User) = True
                                ' Required is recomputed from the schema lookup once the column
                                ' becomes a key.
                                c.Required = Designer.SchemaLookup.IsColumnRequired(c)
                            End If
                        End If

                        'setting FK for vk as pk for coulumn if selected for that column from collection
                        'Change to support different FK Column from DK Column

                        For Each entry As DictionaryEntry In appwiz.Step4.SelectedVFKeys
                            ' Every selected virtual foreign-key pair is checked against every
                            ' column, so the work per table is columns times pairs. A pair matches
                            ' only when display name, table name, server, database name and server
                            ' display name all agree; Nothing pairs are skipped.
                            Dim vfkPair As VFKtoPKPair = entry.Value
                            If vfkPair Is Nothing Then Continue For
                            Dim tempFKColumn As Designer.SchemaManagement.ColumnDefinition = vfkPair.ForeignKeyColumn
                            If (tempFKColumn.DisplayName = curcolumn.DisplayName AndAlso _
                               tempFKColumn.TableDef.TableName = curcolumn.TableDef.TableName AndAlso _
                                tempFKColumn.TableDef.Connection.DatabaseServer = curcolumn.TableDef.Connection.DatabaseServer AndAlso _
                                  tempFKColumn.TableDef.Connection.DatabaseName = curcolumn.TableDef.Connection.DatabaseName AndAlso _
                                    tempFKColumn.TableDef.Connection.DatabaseServerDisplayName = curcolumn.TableDef.Connection.DatabaseServerDisplayName) Then

                                'Add fkinfo for the column based on info user selcted the virtual key
                                Dim tableS As Designer.SchemaManagement.TableSchemaManager = schemaMgr.GetCachedTableSchemaManager(vfkPair.ParentFieldColumn.TableDef.Connection.DatabaseServer, vfkPair.ParentFieldColumn.TableDef.Connection.DatabaseName, vfkPair.ParentFieldColumn.TableDef.TableName)
                                ' The parent table's schema manager comes from the cache or is
                                ' created, and the foreign key is set only when that parent is not
                                ' NotSupported.
                                If (tableS Is Nothing) Then
                                    tableS = schemaMgr.GetTableSchemaManager(vfkPair.ParentFieldColumn.TableDef.Connection.DatabaseServer, vfkPair.ParentFieldColumn.TableDef.Connection.DatabaseName, vfkPair.ParentFieldColumn.TableDef.TableName)
                                End If
                                If (tableS.TableMigrationAction <> Designer.SchemaManagement.TableSchemaManager.MigrationAction.NotSupported) Then
                                    ' The key is recorded as Implicit, pointing at the parent
                                    ' column's table, unique name and display name, with the owner
                                    ' taken from the pair's FK info.
                                    curcolumn.SetForeignKey(vfkPair.FKInfo.KeyName, vfkPair.ParentFieldColumn.TableDef.TableName, vfkPair.FKInfo.TargetTableOwner, Designer.SchemaManagement.ForeignKey.ForeignKeyType.Implicit, vfkPair.ParentFieldColumn.UniqueName, vfkPair.ParentFieldColumn.DisplayName)
                                End If
                            End If
                        Next

                    Next

                    ' After the columns change, the table's schema manager, cached or newly
                    ' created, updates its display-foreign-key setting and then rescans, in that
                    ' order.
                    Dim tableSchema As Designer.SchemaManagement.TableSchemaManager = schemaMgr.GetCachedTableSchemaManager(xmltabledef.Connection.DatabaseServer, xmltabledef.Connection.DatabaseName, xmltabledef.TableName)
                    If tableSchema Is Nothing Then
                        tableSchema = schemaMgr.GetTableSchemaManager(xmltabledef.Connection.DatabaseServer, xmltabledef.Connection.DatabaseName, xmltabledef.TableName)
                    End If

                    tableSchema.UpdateTableDisplayForeignKeyAs()
                    tableSchema.ScanForChanges()

                Next
            Catch ex As Exception
                MessageBox.Show("Unable to save table settings due to exception: " & ex.Message, "Unable to Save", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End Try
        End Sub

        ''' <summary>
        ''' Hands the outcome to the UI thread through finalWork with eight positional arguments,
        ''' then blocks the worker on the AutoResetEvent passed as the last argument. The cleanup
        ''' that follows runs only after that wait. Failure is decided solely by errors having
        ''' entries.
        ''' </summary>
        Private Sub EndCreatePages()
            Dim args(7) As Object
            Dim mre As New System.Threading.AutoResetEvent(False)
            If (errors.Count > 0) Then
                ' ArrayList.Contains compares with Equals, so the exact dbCorruptMsg string thrown
                ' in CreatePages is found. The extra lines are appended after it and shown with
                ' the other errors.
                If (errors.Contains(dbCorruptMsg)) Then
                    Dim msg As String = "The current application must be closed."

                    msg &= vbCrLf & "You can then start a new application."
                    msg &= vbCrLf & "Please download the original database from http://www.samples.example/products/Sample-Applications.aspx."

                    errors.Add(msg)
                End If

                ' showErrorMsg is invoked directly on the worker thread with the wizard dialog as
                ' its second argument; unlike finalWork, it is not marshalled through the main
                ' form here.
                showErrorMsg.Invoke(errors, Main.MainForm.Instance.AppWizDialog)
                ' Failure arguments: no further processing, not ended successfully, pages not
                ' processed.
                args(0) = predefinedMgr
                args(1) = 0 'startPage
                args(2) = False 'keepProcessing 
                args(3) = False 'createAppEndSuccessfully 
                args(4) = True 'runApp 
                args(5) = False ' pagesProcessed 
                args(6) = Me.buildDlg
                args(7) = mre
                ' Invoke runs finalWork synchronously on the UI thread; WaitOne then blocks until
                ' the event passed in args(7) is set.
                Main.MainForm.Instance.Invoke(Me.finalWork, args)
                mre.WaitOne()
                mre.Close()

                'Perform cleanup in case of error in new applications
                If (creatingNewApp) Then
                    ' Exceptions from this cleanup are swallowed, so the failure path ends without
                    ' adding messages.
                    Try
                        Designer.ApplicationFunctions.UpdateMenuForSetLanguagePage(Designer.SharedUtils.GetApplicationDirectory)
                        Designer.ApplicationFunctions.UpdateControlIDForMasterPage(Designer.SharedUtils.GetApplicationDirectory, "")
                    Catch ex As Exception
                    End Try
                End If
            Else
                ' Success arguments: keepProcessing True, the constructor's run flag as
                ' createAppEndSuccessfully, and runApp and pagesProcessed True only when at least
                ' one table was passed in.
                args(0) = predefinedMgr
                args(1) = 0 'startPage
                args(2) = True 'keepProcessing 
                args(3) = Me.run ' createAppEndSuccessfully 
                args(4) = (Me.tablesToProcessList.Count > 0) 'runApp 
                args(5) = (Me.tablesToProcessList.Count > 0) ' pagesProcessed 
                args(6) = Me.buildDlg
                args(7) = mre
                Main.MainForm.Instance.Invoke(Me.finalWork, args)
                mre.WaitOne()
                mre.Close()

                ' Same cleanup as the failure path, but not inside a Try, so an exception here
                ' leaves this method.
                If (creatingNewApp) Then
                    Designer.ApplicationFunctions.UpdateMenuForSetLanguagePage(Designer.SharedUtils.GetApplicationDirectory)
                    Designer.ApplicationFunctions.UpdateControlIDForMasterPage(Designer.SharedUtils.GetApplicationDirectory, "")
                End If
            End If
        End Sub

        ''' <summary>
        ''' Passed to ProcessTables and ProcessPages. InternalError messages are recorded in errors,
        ''' which sends EndCreatePages down the failure path, and every message is shown on the
        ''' build dialog at Information level regardless of its type.
        ''' </summary>
        Private Sub ReportStatusCallBack(ByVal message As Designer.SchemaManagement.StatusMessage)

            If (Not message Is Nothing AndAlso message.Type = Designer.SchemaManagement.StatusMessage.MessageType.InternalError) Then
                errors.Add(message.Message)
            End If

            buildDlg.ShowStatusMessage(New Designer.StatusMessageEventArgs(message.Message, _
                                                Designer.StatusMessage.MessageLevel.Information, Designer.StatusMessage.MessagePriority.Normal))
        End Sub
        Public Delegate Sub SubDelegate()
        ''' <summary>
        ''' Holds message strings shared by the worker steps, the status callback and
        ''' EndCreatePages; any entry makes the run a failure.
        ''' </summary>
        Private errors As ArrayList = New ArrayList
        ''' <summary>
        ''' Used both as the thrown exception message and as the marker EndCreatePages searches for,
        ''' so both uses must stay the same string.
        ''' </summary>
        Private Shared dbCorruptMsg As String = "The sample database you are using appears to be corrupted."
        ''' <summary>
        ''' Passed to finalWork as createAppEndSuccessfully on success.
        ''' </summary>
        Private run As Boolean
        Private schemaMgr As Designer.SchemaManagement.SchemaManager
        Private predefinedMgr As Designer.PredefinedPageManger
        ''' <summary>
        ''' Copied into tablesToScanList by Start; its count decides runApp and pagesProcessed on
        ''' success.
        ''' </summary>
        Private tablesToProcessList As ArrayList 'Of Designer.TableFieldsToProcess
        Private panelTemplatesToBuild() As Designer.PanelTemplate
        ''' <summary>
        ''' Maps a table name to that page's template array. CreatePages removes entries for
        ''' NotSupported tables before predefinedMgr.Initialize receives it.
        ''' </summary>
        Private panelTemplatesPerPage As Hashtable
        Private finalWork As AppWizard.FinalWorkDelegate
        Private buildDlg As Designer.BuildStatusDialog
        Private showErrorMsg As AppWizard.ShowErrorMsgDelegate
        Private creatingNewApp As Boolean
        Private selectedTableDefs As List(Of Designer.SchemaManagement.XmlTableDefinition)
        ''' <summary>
        ''' Schema-based definitions of supported scanned tables. Definitions without an entry in
        ''' originalTablesToScanMap are removed before limit checks and ProcessPages.
        ''' </summary>
        Private scannedTableDefs As New List(Of Designer.SchemaManagement.XmlTableDefinition)
        ''' <summary>
        ''' The initial capacity of 50 only presizes the list, which grows past it as needed.
        ''' </summary>
        Private tablesToScanList As New ArrayList(50)
        Private appwiz As AppWizard
        Private newlyAddedKeysmap As New Hashtable(New CaseInsensitiveHashCodeProvider, New CaseInsensitiveComparer)
        ''' <summary>
        ''' Keyed by GetTableDefinitionHashkey of each TableToManage; CreatePages checks scanned
        ''' definitions against it with the two-argument overload.
        ''' </summary>
        Private originalTablesToScanMap As New Hashtable 'Hold all the table list at a specific stepAll
    End Class
End Namespace
