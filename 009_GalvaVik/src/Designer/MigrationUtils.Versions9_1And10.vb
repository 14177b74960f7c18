' Upgrades a web application's design definitions, shared files and settings through the 9.1.0,
' 9.1.1, 10.0.0 and 10.0.1 to 10.2.1 steps of a version-by-version migration. Each Migrate_x step
' returns at once when _appVersion is already at or past its version, and otherwise runs its own
' sub-steps in a fixed order. The definition passes share one pattern. They collect paths with
' GetCbfFileNames, load each existing file as a ComponentDefinition and change it in memory.
' Outside TestMode they write it back with PrintToFile; in TestMode they only record unwritable
' files in ReadOnlyFiles. Obsolete files are deleted from path lists built from the instance
' folder fields, and 10.0.0 also edits Web.config, culture settings and table access classes.
Imports System.IO
Imports Db = GalvaVik.Designer.SchemaManagement.Common
Imports GalvaVik.Designer.SchemaManagement
Imports System.Web.UI
Imports System.Xml
Imports System.Collections.Generic
Imports System.Diagnostics
Imports GalvaVik.Designer.Cdf
Imports GalvaVik.DesignerUI.PageBuilder
Imports GalvaVik.Designer.Log4Net

Imports Designer = GalvaVik.Designer

Imports CSharpUtilities


Namespace Designer
Partial Class MigrationUtils

#Region "Migration 9.1.0"
    ''' <summary>
    ''' Gate on the application's recorded version. An app at 9.0.3 compares below 9.1.0 and runs
    ''' all three sub-steps, while an app at 9.1.0 or later returns before anything is touched.
    ''' </summary>
    Private Sub Migrate_9_1_0()
        Dim currentVersion As System.Version = New Version(9, 1, 0)

        If _appVersion >= currentVersion Then
            Return
        End If

        MigrateCBF_9_1_0()

        MigrateFiles_9_1_0()

        ReplaceThemeFile()
    End Sub

    ''' <summary>
    ''' Walks the definition paths GetCbfFileNames collects, converts print panel styles to their
    ''' email equivalents in each qualifying definition, and stamps the result 9.1.0.
    ''' </summary>
    Private Sub MigrateCBF_9_1_0()
        ' Replace old email styles with new ones
        Dim allCbfFiles As System.Collections.ArrayList = New System.Collections.ArrayList()
        GetCbfFileNames(allCbfFiles)

        Dim cbfLoc As String
        For Each cbfLoc In allCbfFiles
            ' Paths that no longer exist on disk are skipped rather than treated as errors.
            If File.Exists(cbfLoc) Then
                Dim shouldMigrate As Boolean = False
                ' Any failure while loading, converting or saving one definition is swallowed, so
                ' one bad file does not stop the rest of the loop.
                Try
                    Dim cbf As ComponentDefinition = New ComponentDefinition(cbfLoc)
                    If cbf IsNot Nothing Then
                        Dim cbfVersion As System.Version = cbf.GetVersion()
                        ' Only definitions stamped above 6.1.1 are migrated. One stamped exactly
                        ' 6.1.1 compares equal and is left alone, while 7.0 or 9.0.2 qualifies.
                        If cbfVersion > New System.Version(6, 1, 1) Then
                            shouldMigrate = True
                        End If

                        If shouldMigrate Then
                            ' In TestMode nothing is written: the pass only checks whether the
                            ' file could be saved and lists it in ReadOnlyFiles if not, leaving
                            ' that list as the only result of the pass.
                            If TestMode Then
                                If Not PageUtils.IsWriteAllowed(cbfLoc, False, False, "saved", False) Then
                                    ReadOnlyFiles.Add(cbfLoc)
                                End If
                            Else
                                Dim actualLayout As String = cbf.GetLayoutDefinition()
                                Dim layoutDefObj As LayoutDefinition = LayoutDefinition.GetLayoutFromString(actualLayout)
                                ' Styles are converted on the loaded object first and the version
                                ' is stamped after, so the single PrintToFile call writes both
                                ' changes together.
                                MigrateCBFOrProforma_9_1_0(cbf)
                                cbf.SetVersion(New Version(9, 1, 0))
                                cbf.PrintToFile(cbfLoc)
                            End If
                        End If
                    End If
                Catch ex As Exception
                    'do nothing
                End Try
            End If
        Next

    End Sub

    ''' <summary>
    ''' Rewrites the PanelStyle attribute of each panel in the given definition, in memory only; the
    ''' caller decides whether and where to save. Being Friend Shared, it needs no migration
    ''' instance and works on any ComponentDefinition passed in.
    ''' </summary>
    Friend Shared Sub MigrateCBFOrProforma_9_1_0(ByVal cbf As ComponentDefinition)

        Dim panels As ComponentAttributeGroup() = cbf.GetPanels()
        Dim panel As ComponentAttributeGroup
        For Each panel In panels
            Dim style As String = panel.GetAttribute("PanelStyle", "")

            ' Matching compares enum member names as strings. A panel whose PanelStyle is the name
            ' of PrintRec_Parent becomes EmailRec_Parent, and the literal ShowTable_plain becomes
            ' ShowTable. Any other value, including the empty default for a missing attribute, is
            ' left unchanged.
            Select Case style
                Case StyleNameEnum.PrintRec_Parent.ToString()
                    panel.CreateOrUpdateAttribute("PanelStyle", StyleNameEnum.EmailRec_Parent.ToString())

                Case StyleNameEnum.PrintRec_Child.ToString()
                    panel.CreateOrUpdateAttribute("PanelStyle", StyleNameEnum.EmailRec_Child.ToString())

                Case StyleNameEnum.PrintTable.ToString()
                    panel.CreateOrUpdateAttribute("PanelStyle", StyleNameEnum.EmailTable.ToString())

                Case "ShowTable_plain"
                    panel.CreateOrUpdateAttribute("PanelStyle", StyleNameEnum.ShowTable.ToString())

            End Select
        Next
    End Sub

    ''' <summary>
    ''' Deletes shared files retired in 9.1.0. Paths under _appPath get a leading backslash while
    ''' the folder fields are joined directly, so those fields are expected to end with a separator.
    ''' codeLang is appended as a suffix so that the code file for the app's language is the one
    ''' targeted.
    ''' </summary>
    Private Sub MigrateFiles_9_1_0()
        Dim appType As SharedUtils.ApplicationProjectType = AppInfoSettings.Current.GetAppType()

        Dim filesToDelete As New ArrayList()

        filesToDelete.Add(Me.sharedFolder + "LargeListSelector.aspx")
        filesToDelete.Add(Me.sharedFolder + "SelectFileToImport.aspx" + Me.codeLang)
        filesToDelete.Add(_appPath + "\ApplicationWebForm.js")
        filesToDelete.Add(_appPath + "\Bin\MySql.Data.dll")
        filesToDelete.Add(_appPath + "\Bin\NPOI.dll")

        filesToDelete.Add(Me.dataSharedFolder + "BaseFormulaUtils" + Me.codeLang)
        filesToDelete.Add(Me.appCodeSharedFolder + "ExportData" + Me.codeLang)
        filesToDelete.Add(Me.appCodeSharedFolder + "FormulaEvaluator" + Me.codeLang)
        filesToDelete.Add(Me.appCodeSharedFolder + "LargeListSelector.Controls" + Me.codeLang)
        filesToDelete.Add(Me.appCodeSharedFolder + "BaseApplicationPage" + Me.codeLang)

        ' Missing files are skipped, so running this again after a partial run only deletes what
        ' is still there.
        For Each fileName As String In filesToDelete
            If File.Exists(fileName) Then
                DeleteFile(fileName, True)
            End If
        Next
    End Sub

#End Region

#Region "Migrate 9.1.1"
    ''' <summary>
    ''' Same gate as Migrate_9_1_0 but at 9.1.1: an app at 9.1.0 runs this step, and one at 9.1.1
    ''' skips it.
    ''' </summary>
    Private Sub Migrate_9_1_1()
        Dim currentVersion As System.Version = New Version(9, 1, 1)

        If _appVersion >= currentVersion Then
            Return
        End If

        MigrateCBF_9_1_1()

        MigrateFiles_9_1_1()

        ReplaceThemeFile()
    End Sub

    ''' <summary>
    ''' Uses the same scan and the same above-6.1.1 filter as MigrateCBF_9_1_0. The only change made
    ''' is the version stamp, so each qualifying definition is rewritten as loaded, with 9.1.1
    ''' recorded.
    ''' </summary>
    Private Sub MigrateCBF_9_1_1()
        Dim allCbfFiles As System.Collections.ArrayList = New System.Collections.ArrayList()
        GetCbfFileNames(allCbfFiles)

        Dim cbfLoc As String
        For Each cbfLoc In allCbfFiles
            If File.Exists(cbfLoc) Then
                Dim shouldMigrate As Boolean = False
                ' Exceptions for a single file are swallowed and the loop continues with the next
                ' path.
                Try
                    Dim cbf As ComponentDefinition = New ComponentDefinition(cbfLoc)
                    If cbf IsNot Nothing Then
                        Dim cbfVersion As System.Version = cbf.GetVersion()
                        If cbfVersion > New System.Version(6, 1, 1) Then
                            shouldMigrate = True
                        End If

                        If shouldMigrate Then
                            If TestMode Then
                                If Not PageUtils.IsWriteAllowed(cbfLoc, False, False, "saved", False) Then
                                    ReadOnlyFiles.Add(cbfLoc)
                                End If
                            Else
                                cbf.SetVersion(New Version(9, 1, 1))
                                cbf.PrintToFile(cbfLoc)
                            End If
                        End If
                    End If
                Catch ex As Exception
                    'do nothing
                End Try
            End If
        Next

    End Sub

    ' A dangerous function - please don't copy/paste this to a later migration
    Private Sub MigrateFiles_9_1_1()
        Dim appType As SharedUtils.ApplicationProjectType = AppInfoSettings.Current.GetAppType()

        ' Several of these paths are also in the 9.1.0 list. The File.Exists check turns a second
        ' attempt on an already removed file into a no-op.
        Dim filesToDelete As New ArrayList()

        filesToDelete.Add(Me.sharedFolder + "ThemeButtonMobile.xml")
        filesToDelete.Add(_appPath + "\ApplicationWebForm.js")
        filesToDelete.Add(Me.appCodeSharedFolder + "LargeListSelector.Controls" + Me.codeLang)
        filesToDelete.Add(Me.appCodeSharedFolder + "ExportData" + Me.codeLang)
        For Each fileName As String In filesToDelete
            If File.Exists(fileName) Then
                DeleteFile(fileName, True)
            End If
        Next
    End Sub

#End Region

#Region "Migrate 10.0.0"
    ''' <summary>
    ''' Besides the definition and file passes, 10.0.0 also edits the table access classes before
    ''' the theme file is replaced. An app below 10.0.0, such as 9.1.1, runs all four sub-steps.
    ''' </summary>
    Private Sub Migrate_10_0_0()
        Dim currentVersion As System.Version = New Version(10, 0, 0)

        If _appVersion >= currentVersion Then
            Return
        End If

        MigrateCBF_10_0_0()

        MigrateFiles_10_0_0()

        MigrateBusinessLayer_10_0_0()

        ReplaceThemeFile()
    End Sub

    ''' <summary>
    ''' Turns the GenerateQuickSelector new-page option off for the Large device size, behind the
    ''' same 10.0.0 gate as the other steps.
    ''' </summary>
    Private Sub MigrateOptions_10_0_0()
        Dim currentVersion As System.Version = New Version(10, 0, 0)
        If _appVersion >= currentVersion Then
            Return
        End If

        AppInfoSettings.Current.SetOptionValue("GenerateQuickSelector", "No", "NewPageOptions/PageCommonOptions", Cdf.Constants.DeviceSizeEnum.Large)
    End Sub

    ''' <summary>
    ''' Removes shared files retired in 10.0.0 from the shared, data-shared and app-code folders,
    ''' then updates Web.config settings.
    ''' </summary>
    Private Sub MigrateFiles_10_0_0()
        Dim appType As SharedUtils.ApplicationProjectType = AppInfoSettings.Current.GetAppType()

        Dim filesToDelete As New ArrayList()

        filesToDelete.Add(Me.sharedFolder + "Default.aspx")
        filesToDelete.Add(Me.sharedFolder + "ConfigureAddRecord.aspx")
        filesToDelete.Add(Me.sharedFolder + "ConfigureCollapseExpandRowBtn.aspx")
        filesToDelete.Add(Me.sharedFolder + "ConfigureEditRecord.aspx")
        filesToDelete.Add(Me.sharedFolder + "ConfigureSpecialEditRecord.aspx")
        filesToDelete.Add(Me.sharedFolder + "ConfigureSpecialViewRecord.aspx")
        filesToDelete.Add(Me.sharedFolder + "ConfigureViewRecord.aspx")
        filesToDelete.Add(Me.sharedFolder + "Show_Error.aspx")
        filesToDelete.Add(Me.sharedFolder + "Forbidden.aspx")
        filesToDelete.Add(Me.sharedFolder + "Forbidden.aspx" + Me.codeLang)
        filesToDelete.Add(Me.sharedFolder + "SharePointUtils" + Me.codeLang)
        filesToDelete.Add(Me.sharedFolder + "BaseApplicationPage" + Me.codeLang)
        filesToDelete.Add(Me.sharedFolder + "ExportData" + Me.codeLang)
        filesToDelete.Add(Me.sharedFolder + "FormulaUtils" + Me.codeLang)
        filesToDelete.Add(Me.sharedFolder + "SharePointUtils" + Me.codeLang)
        filesToDelete.Add(Me.sharedFolder + "BaseApplicationTableControl" + Me.codeLang)
        filesToDelete.Add(Me.sharedFolder + "ThemeButton.xml")
        filesToDelete.Add(Me.sharedFolder + "ThemeButtonWithArrow.xml")
        filesToDelete.Add(Me.sharedFolder + "ThemeButtonMobile.xml")

        filesToDelete.Add(Me.dataSharedFolder + "BaseFormulaUtils" + Me.codeLang)
        filesToDelete.Add(Me.dataSharedFolder + "Crypto" + Me.codeLang)

        filesToDelete.Add(Me.appCodeSharedFolder + "SharePointUtils" + Me.codeLang)
        filesToDelete.Add(Me.appCodeSharedFolder + "BaseApplicationPage" + Me.codeLang)
        filesToDelete.Add(Me.appCodeSharedFolder + "ExportData" + Me.codeLang)
        filesToDelete.Add(Me.appCodeSharedFolder + "FormulaUtils" + Me.codeLang)
        filesToDelete.Add(Me.appCodeSharedFolder + "SharePointUtils" + Me.codeLang)
        filesToDelete.Add(Me.appCodeSharedFolder + "BaseApplicationTableControl" + Me.codeLang)

        filesToDelete.Add(_appPath + "\ApplicationWebForm.js")

        For Each fileName As String In filesToDelete
            If File.Exists(fileName) Then
                DeleteFile(fileName, True)
            End If
        Next

        Dim templateWebConfig As String = ApplicationFunctions.GetApplicationProjectTemplatePath() & "\" & "Web.Config"
        Dim webConfigContent As String = CommonUtils.ReadTextFile(templateWebConfig)
        Dim templateWebConfigObj As WebConfigSettings = New WebConfigSettings(webConfigContent)
        Dim DataAccessLayerWhereClause As XmlNode = templateWebConfigObj.GetConfigurationElement("DataAccessLayerWhereClause")

        ' In TestMode the Web.config edits and the culture step are both skipped; only the
        ' writability of webConfigObj.FilePath is recorded.
        Dim webConfigObj As WebConfigSettings = New WebConfigSettings(False)
        If TestMode Then
            If Not PageUtils.IsWriteAllowed(webConfigObj.FilePath, False, False, "saved", False) Then
                ReadOnlyFiles.Add(webConfigObj.FilePath)
            End If
        Else
            'Migrate Web.Config settings
            webConfigObj.SetAppSetting("MultiTenantTableAccessClass", "")
            ' The multi-tenant settings are cleared to empty strings and MobileUserAgents is set
            ' to a pipe-separated list of user-agent fragments, all before the single Save call.
            webConfigObj.SetAppSetting("MultiTenantTableGetMethodName", "")
            webConfigObj.SetAppSetting(BaseClasses.Configuration.ApplicationSettings.ConfigurationKey.MobileUserAgents, "android|iphone|ipod|ipad|iemobile|windows ce|windows mobile|windows phone os|blackberry|palm|skyfire|symbian|symbos")
            webConfigObj.Save(False)

            ' The culture step runs only after the settings above are saved, and never in
            ' TestMode.
            MigrateGeoCoding10_0_0()
        End If
    End Sub

    ''' <summary>
    ''' Chooses one culture name for the default geo setting. Web.config globalization values come
    ''' first, the current thread cultures fill whichever is empty, and the UI culture wins when the
    ''' main culture has no region part.
    ''' </summary>
    Private Sub MigrateGeoCoding10_0_0()
        Dim cultureString As String
        Dim webConfigObj As WebConfigSettings = New WebConfigSettings(False)
        cultureString = ""
        Dim uiculture As String = ""
        ' If either read throws, the value not yet read stays empty and is filled from the current
        ' cultures below.
        Try
            cultureString = webConfigObj.GetSystemSetting("globalization", "culture")
            uiculture = webConfigObj.GetSystemSetting("globalization", "uiCulture")
        Catch ex As Exception

        End Try

        If cultureString = "" Or uiculture = "" Then
            If cultureString = "" Then
                cultureString = System.Globalization.CultureInfo.CurrentCulture.Name
            End If

            If uiculture = "" Then
                uiculture = System.Globalization.CultureInfo.CurrentUICulture.Name
            End If
        End If

        Dim defaultCulture As String = cultureString
        ' A name without a hyphen, such as a neutral fr, carries no region, so the UI culture is
        ' used instead. Culture fr with uiCulture fr-CA gives fr-CA, while en-US is kept as it is.
        If Not defaultCulture.Contains("-") Then
            defaultCulture = uiculture
        End If
        AppWizardUtils.UpdateWebConfigDefaultGeoSetting(defaultCulture)
    End Sub

    ''' <summary>
    ''' Stamps each qualifying definition 10.0.0 and, depending on its Type, edits its master-page
    ''' layout HTML or its image buttons before writing it back. Definitions of any other type are
    ''' saved with only the new stamp.
    ''' </summary>
    Private Sub MigrateCBF_10_0_0()
        Dim allCbfFiles As System.Collections.ArrayList = New System.Collections.ArrayList()
        GetCbfFileNames(allCbfFiles)

        Dim cbfLoc As String
        For Each cbfLoc In allCbfFiles
            If File.Exists(cbfLoc) Then
                Dim shouldMigrate As Boolean = False
                Try
                    Dim cbf As ComponentDefinition = New ComponentDefinition(cbfLoc)
                    If cbf IsNot Nothing Then
                        Dim cbfVersion As System.Version = cbf.GetVersion()
                        If cbfVersion > New System.Version(6, 1, 1) Then
                            shouldMigrate = True
                        End If
                        If shouldMigrate Then
                            If TestMode Then
                                If Not PageUtils.IsWriteAllowed(cbfLoc, False, False, "saved", False) Then
                                    ReadOnlyFiles.Add(cbfLoc)
                                End If
                            Else
                                ' The stamp is set on the loaded object before the layout edits,
                                ' but nothing reaches disk until PrintToFile, so a failure before
                                ' that call leaves the file unchanged.
                                cbf.SetVersion(New System.Version(10, 0, 0))
                                Dim actualLayout As String = cbf.GetLayoutDefinition()
                                Dim layoutDefObj As LayoutDefinition = LayoutDefinition.GetLayoutFromString(actualLayout)
                                Dim cbfType As String = cbf.GetSelfAttribute("Type", Nothing)

                                ' Only large-device master pages get the head and geo-location
                                ' changes, and a master page with an empty prolog is left
                                ' untouched.
                                If cbfType = "Master" AndAlso cbf.GetDeviceSize = "Large" Then
                                    Dim bodyPrologHtml As String = layoutDefObj.GetLayoutByType(LayoutType.MasterPageLayout).Prolog.Value
                                    If bodyPrologHtml <> "" Then
                                        ' The compatibility meta value IE=edge becomes IE=7,8,9.
                                        ' If the prolog had no such value, a new X-UA-Compatible
                                        ' meta tag is inserted just before </head>; with no
                                        ' </head>, nothing is added.
                                        bodyPrologHtml = bodyPrologHtml.Replace("IE=edge", "IE=7,8,9")
                                        If Not bodyPrologHtml.Contains("IE=7,8,9") Then
                                            bodyPrologHtml = bodyPrologHtml.Replace("</head>", "<meta http-equiv=""X-UA-Compatible"" content=""IE=7,8,9""/></head>")
                                        End If

                                        ' The hidden geo-location field and its init script go
                                        ' right after each closing ScriptManager tag, and a prolog
                                        ' without that tag gets none. Nothing here checks for an
                                        ' existing copy, so the version gate in Migrate_10_0_0 is
                                        ' what keeps this to a single pass.
                                        Dim geoLocation As String = "<input type=""hidden"" name=""lanrodex_geo_location"" id=""lanrodex_geo_location"" value=""<%= BaseFormulaUtils.GetBrowserLocationForHiddenField() %>"" />" + vbCrLf + "<script type=""text/javascript"">" + vbCrLf + "<!--" + vbCrLf + "LANRODEX_GeolocationInit();" + vbCrLf + "//-->" + vbCrLf + "</script>"
                                        bodyPrologHtml = bodyPrologHtml.Replace("</asp:ScriptManager>", "</asp:ScriptManager>" + vbCrLf + geoLocation)

                                        ' The edited prolog goes into the parsed layout, whose XML
                                        ' is then stored back on the definition.
                                        layoutDefObj.GetLayoutByType(LayoutType.MasterPageLayout).Prolog.Value = bodyPrologHtml
                                        cbf.SetLayoutDefinition(layoutDefObj.GetXMLstring(), False)
                                    End If
                                ElseIf cbfType = "UserControl" OrElse cbfType = "Page" Then
                                    ' For user controls and pages, the dialog container with its
                                    ' popup iframe is placed before every <asp:ValidationSummary
                                    ' in the epilog. An epilog without that tag is stored
                                    ' unchanged.
                                    Dim postHtml As String = layoutDefObj.GetLayoutByType(LayoutType.MasterPageLayout).Epilog.Value
                                    If postHtml <> "" Then
                                        cbf.SetLayoutDefinition(layoutDefObj.GetXMLstring(), False)
                                        postHtml = postHtml.Replace("<asp:ValidationSummary", "<div class=""QDialog"" id=""dialog"" style=""display:none;""><iframe  id=""QuickPopupIframe"" style=""width:100%;height:100%;border:none""></iframe></div>  <asp:ValidationSummary")
                                        layoutDefObj.GetLayoutByType(LayoutType.MasterPageLayout).Epilog.Value = postHtml
                                        cbf.SetLayoutDefinition(layoutDefObj.GetXMLstring(), False)
                                    End If

                                    'process all ImageButtons with ControlToUpdate and RedirectURL
                                    Dim compositors As ComponentAttributeGroup() = cbf.GetCompositors("")
                                    ' This runs whether or not the epilog was empty. Every
                                    ' ImageButton with both ControlToUpdate and RedirectURL set
                                    ' gets the ModernPopup pass-through set to False, while
                                    ' buttons missing either property keep their settings.
                                    For Each compositor As ComponentAttributeGroup In compositors
                                        If compositor.Type = "ImageButton" AndAlso compositor.GetPropertyString("ControlToUpdate", True, "") <> "" AndAlso compositor.GetPropertyString("RedirectURL", True, "") <> "" Then
                                            compositor.CreateOrUpdatePassthroughAttribute("ModernPopup", "False")
                                        End If
                                    Next
                                End If
                                cbf.PrintToFile(cbfLoc)
                            End If
                        End If
                    End If
                Catch ex As Exception
                    ' Unlike the 9.x passes, a failure here is reported through Trace with the
                    ' file path, and then the loop moves on.
                    Trace.TraceError("Migration 10.0.0 failed for " & cbfLoc & ": " & ex.ToString())
                End Try
            End If
        Next
    End Sub

    ''' <summary>
    ''' Before 10.0.0 a compositor's Table attribute and InternalUse:Table pass-through held the plain
    ''' table name. Each one becomes the
    ''' unique name that the naming policy, restarted just before this step, holds for that table.
    ''' Names it does not know are left as they are.
    ''' </summary>
    Private Sub MigrateTableNameToTableUniqueName_10_0_0()
        ' Uses the same 10.0.0 gate as Migrate_10_0_0, so this runs only for apps below that
        ' version.
        If _appVersion >= New Version(10, 0, 0) Then
            Return
        End If

        ' One map is shared across every definition, so each distinct table name is looked up in
        ' the naming policy at most once per run. A name that yields no unique name is retried
        ' when it is seen again.
        Dim namingHT As New Dictionary(Of String, String)
        Dim allCbfFiles As New System.Collections.ArrayList()
        GetCbfFileNames(allCbfFiles)
        For Each cbfLoc As String In allCbfFiles
            If Not File.Exists(cbfLoc) Then
                Continue For
            End If
            Try
                Dim cbf As New ComponentDefinition(cbfLoc)
                ' isChanged keeps definitions whose names all stay the same from being rewritten
                ' or checked.
                Dim isChanged As Boolean = False
                For Each compositor As ComponentAttributeGroup In cbf.GetCompositors("")
                    Dim oldName As String = compositor.GetAttribute("Table", "")
                    ' If the policy returns Orders1 for Orders, a compositor with Table Orders is
                    ' updated to Orders1 and the file is marked changed. An empty Table value maps
                    ' to itself.
                    Dim newName As String = GetTableUniqueName_10_0_0(namingHT, oldName)
                    If newName <> oldName Then
                        compositor.CreateOrUpdateAttribute("Table", newName)
                        isChanged = True
                    End If
                    oldName = compositor.GetPropertyString("InternalUse:Table", True, "")
                    newName = GetTableUniqueName_10_0_0(namingHT, oldName)
                    If newName <> oldName Then
                        compositor.CreateOrUpdatePassthroughAttribute("InternalUse:Table", newName)
                        isChanged = True
                    End If
                Next
                ' The TestMode check and the write happen only for changed files, so an unchanged
                ' definition never shows up in ReadOnlyFiles.
                If isChanged Then
                    If TestMode Then
                        If Not PageUtils.IsWriteAllowed(cbfLoc, False, False, "saved", False) Then
                            ReadOnlyFiles.Add(cbfLoc)
                        End If
                    Else
                        cbf.PrintToFile(cbfLoc)
                    End If
                End If
            Catch ex As Exception
                'do nothing
            End Try
        Next
    End Sub

    ''' <summary>
    ''' Looks a table name up in the naming policy the first time it is seen, then maps it with
    ''' GetNewTableName.
    ''' </summary>
    Private Function GetTableUniqueName_10_0_0(ByVal namingHT As Dictionary(Of String, String), ByVal oldname As String) As String
        ' Empty names are never looked up. A name the policy returns nothing for is not stored, so
        ' it is asked again next time and passes through GetNewTableName unchanged.
        If oldname <> "" AndAlso Not namingHT.ContainsKey(oldname) Then
            Dim uniqueName As String = TableNamingManager.GetTableUniqueNameForMigration_10_0_0(oldname)
            If uniqueName <> "" Then
                namingHT.Add(oldname, uniqueName)
            End If
        End If
        Return GetNewTableName(namingHT, oldname)
    End Function

    ''' <summary>
    ''' Returns the mapped unique name when the map has one, and otherwise the name passed in.
    ''' </summary>
    Private Function GetNewTableName(ByVal namingHT As Dictionary(Of String, String), ByVal oldname As String) As String
        If namingHT.ContainsKey(oldname) Then
            Return namingHT.Item(oldname)
        Else
            Return oldname
        End If
    End Function

    ''' <summary>
    ''' For each currently linked table, rewrites its table access class file so that its
    ''' parameterless constructor is public. Tables whose file does not exist are skipped.
    ''' </summary>
    Friend Sub MigrateBusinessLayer_10_0_0()
        Dim tables As List(Of GalvaVik.Designer.SchemaManagement.XmlTableDefinition) = GalvaVik.Designer.SchemaManagement.Common.SchemaMgr.GetCurrentlyLinkedTableDefinitions(False)
        Dim codeLang As System.Management.CodeLanguage = AppInfoSettings.Current.GetCodeLanguageFromString()
        Dim tname As String

        For Each t As GalvaVik.Designer.SchemaManagement.XmlTableDefinition In tables
            tname = GalvaVik.Designer.DataAccessGenerator.GetBusinessLayerDir() & NamingPolicy.GetTableAccessClassFileName(t.TableName, codeLang)
            If File.Exists(tname) Then
                If TestMode Then
                    If Not PageUtils.IsWriteAllowed(tname, False, False, "saved", False) Then
                        ReadOnlyFiles.Add(tname)
                    End If
                Else
                    ' The whole file is read as text and written back as UTF-8, even when no
                    ' replacement matched.
                    Dim tcode As String = CommonUtils.ReadTextFile(tname)
                    ' In C# the match includes the class name, so for a class named X, private X()
                    ' becomes public X(). In Visual Basic, every Private Sub New() in the file
                    ' becomes Public Sub New().
                    If codeLang = System.Management.CodeLanguage.CSharp Then
                        tcode = tcode.Replace("private " + NamingPolicy.GetTableAccessClassName(t.TableName) + "()",
                                              "public " + NamingPolicy.GetTableAccessClassName(t.TableName) + "()")
                    Else
                        tcode = tcode.Replace("Private Sub New()", "Public Sub New()")
                    End If
                    'not the best way to read or write this file, but it's a very small one.
                    SharedUtils.WriteTextFile(tname, tcode, False, True, "UTF8")
                End If
            End If
        Next
    End Sub

#End Region

#Region "Migrate 10.0.1 - 10.2.1"
    ' Each of these steps moves the definitions that the step before it left at its version on to
    ' its own, so a definition stamped 10.0.0 ends at 10.2.1, the version MigrateCBF_11_0_1 looks for.
    Private Sub Migrate_10_0_1()
        ' An app at 10.0.2 returns here and in Migrate_10_0_2, while Migrate_10_0_3,
        ' Migrate_10_1_0, Migrate_10_2_0 and Migrate_10_2_1 still run.
        If _appVersion >= New Version(10, 0, 1) Then
            Return
        End If
        MigrateCBFVersion(New Version(10, 0, 0), New Version(10, 0, 1))
    End Sub

    Private Sub Migrate_10_0_2()
        If _appVersion >= New Version(10, 0, 2) Then
            Return
        End If
        MigrateCBFVersion(New Version(10, 0, 1), New Version(10, 0, 2))
    End Sub

    Private Sub Migrate_10_0_3()
        If _appVersion >= New Version(10, 0, 3) Then
            Return
        End If
        MigrateCBFVersion(New Version(10, 0, 2), New Version(10, 0, 3))
    End Sub

    Private Sub Migrate_10_1_0()
        If _appVersion >= New Version(10, 1, 0) Then
            Return
        End If
        MigrateCBFVersion(New Version(10, 0, 3), New Version(10, 1, 0))
    End Sub

    Private Sub Migrate_10_2_0()
        If _appVersion >= New Version(10, 2, 0) Then
            Return
        End If
        MigrateCBFVersion(New Version(10, 1, 0), New Version(10, 2, 0))
    End Sub

    ''' <summary>
    ''' Last step of the chain: its from version, 10.2.0, is the target of Migrate_10_2_0.
    ''' </summary>
    Private Sub Migrate_10_2_1()
        If _appVersion >= New Version(10, 2, 1) Then
            Return
        End If
        MigrateCBFVersion(New Version(10, 2, 0), New Version(10, 2, 1))
    End Sub
#End Region

End Class
End Namespace
