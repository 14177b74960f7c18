' Upgrades an application created by an older designer release to the 5.0.0 layout, both its page
' templates and its settings. Migrate_5_0_0 returns at once unless _appVersion is below 5.0.0.
' Otherwise it runs these steps in order: it adds search-filter attributes to component definition
' files, rewrites every updatable HTML page and its paired XML definition, and refreshes theme
' files. It then does framework-specific edits, deletes obsolete files, patches menu panel edge
' cells, writes menu options, copies resources and stamps RegenerateFilesOlderThan. The steps
' share _appPath, _appVersion, TestMode and the ReadOnlyFiles list. In TestMode, several steps
' check whether a file could be saved instead of saving it, and collect the blocked paths in
' ReadOnlyFiles. Most file-level helpers catch every exception, so a file that fails to parse or
' write is skipped without stopping the migration.
Imports System.Text.RegularExpressions
Imports System.Management
Imports GalvaVik.Designer.Cdf

Imports BaseClasses.Data
Imports BaseClasses.Utils
Imports BaseClasses.Utils.StringUtils

Imports ReportTools.ReportCreator.ReportConstants
Imports ReportTools.ReportCreator.ReportConstants.Constants

Namespace Designer

    Partial Class MigrationUtils

#Region " Private Members "
#End Region

#Region " Shared members "

        'Contains the path to the calling application

#End Region


#Region " 5.0.0 "
        ''' <summary>
        ''' Entry point for the 5.0.0 step. The definition-file pass runs before the HTML page pass,
        ''' and settings are written only after all file rewriting has finished.
        ''' </summary>
        Private Sub Migrate_5_0_0()
            Dim newVersion As New Version(5, 0, 0)
            ' Version's < operator compares major, minor, build and revision in turn. For example,
            ' 4.1.0 < 5.0.0 is True, so the migration runs, while 5.0.0 or 5.1.0 exits here.
            If Not (_appVersion < newVersion) Then Exit Sub

            ProcessCbfFiles_5_0_0()

            ' Walks every HTML file under the application and rewrites its button groups and
            ' pagination cells, together with the XML definition that sits beside it.
            MigrateControls()

            'Updating the copied theme files if any
            Dim currentTheme As String = AppInfoSettings.Current.GetOptionValue("Theme", Nothing, Cdf.Constants.DeviceSizeEnum.Large)
            'Copy 5.0 themes from the designer installation location into the target application.
            'We simply overwrite existing theme files here because the older versions of theme files
            'have problems and are not compatible with the 5.0 start page. 
            Dim localReadOnlyFiles As List(Of String) = AppWizardUtils.CopyThemeFiles(_appPath, currentTheme, True, True, True, False, _appVersion, False, TestMode, "", True)
            ' CopyThemeFiles hands back the files it could not overwrite. A Nothing or empty
            ' result means there is nothing to report, and the Count check is only reached when
            ' the list exists.
            If Not localReadOnlyFiles Is Nothing AndAlso localReadOnlyFiles.Count > 0 Then
                ReadOnlyFiles.AddRange(localReadOnlyFiles)
            End If

            'cbf processing
            Dim codeExtension As String = "vb"
            ' The extension follows the stored code language. Every language other than CSharp
            ' falls back to "vb", and the extension is reused for all code-file deletions below.
            Dim currentLanguage As CodeLanguage = AppInfoSettings.Current.GetCodeLanguageFromString()
            If currentLanguage = CodeLanguage.CSharp Then
                codeExtension = "cs"
            End If

            ' Two mutually exclusive paths. Framework 2.0/3.5 applications get imports added to
            ' their .controls files, lose the App_Code\Shared base classes and receive cultural
            ' report defaults. Any other framework deletes the \Shared hyperlink and selector
            ' files and registers the Excel writer assembly in the rsp and project files.
            If (ApplicationFunctions.IsFrameWork20() OrElse ApplicationFunctions.IsFrameWork35()) Then

                ' Must run while the .controls files still exist and before any regeneration,
                ' because it edits them in place by inserting import lines.
                MigrateControlsFiles_5_0_0()

                'shared file we are deleting since new content is generated only for other .NET version
                'ideally here we just have to delete the .cs/.vb files but we are deleting all the files to be thorough.
                DeleteFile(_appPath & "\App_Code\Shared\BaseApplicationPage." & codeExtension, True)
                ' Each DeleteFile call receives the same True flag as every other deletion in this
                ' method; the file list mirrors the shared classes for which new content is
                ' generated elsewhere.
                DeleteFile(_appPath & "\App_Code\Shared\FVDsHyperlink." & codeExtension, True)
                DeleteFile(_appPath & "\App_Code\Shared\FVLlsHyperlink." & codeExtension, True)
                DeleteFile(_appPath & "\App_Code\Shared\LargeListSelector.Controls." & codeExtension, True)
                DeleteFile(_appPath & "\App_Code\Shared\BaseApplicationMenuControl." & codeExtension, True)
                DeleteFile(_appPath & "\App_Code\Shared\BaseApplicationRecordControl." & codeExtension, True)
                DeleteFile(_appPath & "\App_Code\Shared\BaseApplicationTableControl." & codeExtension, True)
                DeleteFile(_appPath & "\App_Code\Shared\BaseApplicationUserControl." & codeExtension, True)

                'Copy the cultural CR defaults
                'Copying all the necessary CR Cultural Defaults files
                Dim resObject As Globalization.ResourceObj
                Dim filePaths As List(Of String)
                ' One copy per language selected in the resource manager. The culture name, such
                ' as a neutral or specific culture code, picks which defaults are copied, and any
                ' returned paths are files that could not be written.
                For Each resObject In Globalization.ResxManager.Instance.SelectedLanguages
                    filePaths = AppWizardUtils.CopyCulturalReportDefaultsFiles(resObject.Culture.Name, TestMode, False)
                    If Not filePaths Is Nothing AndAlso filePaths.Count > 0 Then
                        ReadOnlyFiles.AddRange(filePaths)
                    End If
                Next

            Else
                DeleteFile(_appPath & "\Shared\FvDsHyperlink." & codeExtension, True)
                DeleteFile(_appPath & "\Shared\LargeListSelector.Controls." & codeExtension, True)

                'editing the CompileApplication.rsp from 1.1 framework to 2.0 framework

                If TestMode Then
                    ' In TestMode the rsp file is left untouched; the path is only checked for
                    ' writability and recorded in ReadOnlyFiles when saving would fail. Outside
                    ' TestMode, UpdateRspFile adds the assembly reference.
                    If Not DesignerUI.PageBuilder.PageUtils.IsWriteAllowed(SharedUtils.GetApplicationDirectory() & "\CompileApplication.rsp", False, False, "saved", False) Then
                        ReadOnlyFiles.Add(SharedUtils.GetApplicationDirectory() & "\CompileApplication.rsp")
                    End If
                Else
                    ProjectUtils.UpdateRspFile("CarlosAg.ExcelXmlWriter.dll")
                End If


                ' The project file is edited only when GetVSProjectFileName points to a file that
                ' exists, so web-site style applications without a project file skip this block.
                Dim theFullProjFileName As String = GetVSProjectFileName()

                'Updating the .csproj file with references to the CarlosAg.ExcelXmlWriter.dll
                If System.IO.File.Exists(theFullProjFileName) Then
                    ' The reference is added with its assembly name and a bin-relative hint path,
                    ' so the project resolves the DLL from the application's own bin folder.
                    Dim theProjectFile As New VSProjectFile
                    theProjectFile.AddBuildReference("CarlosAg.ExcelXmlWriter.dll", "CarlosAg.ExcelXmlWriter", ".\bin\CarlosAg.ExcelXmlWriter.dll", False)

                    'True because we always want to force the save. otherwise Save evaluates whether it needs to save or not based on content change.
                    'here we have changed only the timestamp, so it will evaluate & say that no change in content and the file will not get saved.
                    theProjectFile.Save(True, False)
                End If

            End If

            'Shared file no longer needed for new apps
            DeleteFile(_appPath & "\Shared\LargeListSelector.aspx." & codeExtension, True)
            ' Removes the standalone selector page, the web-form script and the language page,
            ' none of which the 5.0 pages reference any more.
            DeleteFile(_appPath & "\Shared\LargeListSelector.aspx", True)
            ' Unlike the pagination files below, these deletions are not guarded by an existence
            ' check.
            DeleteFile(_appPath & "\ApplicationWebForm.js", True)
            ' The language page is removed as both its .html template and its generated
            ' code-behind on the next line.
            DeleteFile(_appPath & "\Language\SetLanguagePage.html", True)
            ' The code-behind extension matches the application's language, so a C# app loses
            ' SetLanguagePage.aspx.cs and a VB app loses SetLanguagePage.aspx.vb.
            DeleteFile(_appPath & "\Language\SetLanguagePage.aspx." & codeExtension, True)

            ' The pagination template is dropped together with its XML definition, user control
            ' and code-behind on the following lines.
            DeleteFile(_appPath & "\Shared\pagination.html", True)

            ' The pagination definition file goes in the same pass as its template so no orphaned
            ' definition remains.
            DeleteFile(_appPath & "\Shared\pagination.xml", True)
            ' The user control markup for pagination.
            DeleteFile(_appPath & "\Shared\pagination.ascx", True)
            ' The pagination code-behind, named with the language extension computed above.
            DeleteFile(_appPath & "\Shared\pagination.ascx." & codeExtension, True)
            ' From here on, each deletion is wrapped in File.Exists, so DeleteFile is only called
            ' for files that are actually present.
            If IO.File.Exists(_appPath & "\Shared\BasePagination." & codeExtension) Then
                ' Removes the base pagination class in the application's language.
                DeleteFile(_appPath & "\Shared\BasePagination." & codeExtension, True)
            End If
            ' The date selector template is removed only if a previous version generated it.
            If IO.File.Exists(_appPath & "\Shared\DateSelector.html") Then
                ' Deletes the old date selector page template.
                DeleteFile(_appPath & "\Shared\DateSelector.html", True)
            End If
            ' The view and edit icons are removed only when present.
            If IO.File.Exists(_appPath & "\Images\icon_view.gif") Then
                ' Deletes the old view icon.
                DeleteFile(_appPath & "\Images\icon_view.gif", True)
            End If
            ' Same guard for the edit icon.
            If IO.File.Exists(_appPath & "\Images\icon_edit.gif") Then
                ' Deletes the old edit icon.
                DeleteFile(_appPath & "\Images\icon_edit.gif", True)
            End If

            'Saving the MenuPanels as the menuEdge images were updated
            MigrateMenuPanelFiles()

            'Moving settings from MyAppConfig to AppInfo.Xml
            MigrateAppInfoXML()

            'copying image and script files: 
            'This will take care of any necessary files during 3.2 migration.
            CopyResourceFiles()

            'Set "RegenerateFilesOlderThan" to DateTime.Now
            'We do this so that files won't be regenerated next time when user does a Save All after having migrated from earlier app.

            AppInfoSettings.Current.SetOptionValue("RegenerateFilesOlderThan", DateTime.Now.ToBinary, Nothing, Cdf.Constants.DeviceSizeEnum.Large)
        End Sub
        ''' <summary>
        ''' Writes two new-application options under NewAppOptions/WebPageControls: MenuItemNumber
        ''' fixed at "50", and MenuStyle set to either "Horizontal" or "Vertical" or taken from
        ''' designer and theme settings.
        ''' </summary>
        Private Sub MigrateAppInfoXML()
            'because of FeatureBank work
            AppInfoSettings.Current.SetOptionValue("MenuItemNumber", "50", "NewAppOptions/WebPageControls", Cdf.Constants.DeviceSizeEnum.Large)


            ' Starts from "Horizontal", which is kept whenever the menu template reports a
            ' horizontal layout.
            Dim theCustomHtmlFileMenuLayout As String = "Horizontal"
            ' Builds a menu from the current large-device menu layout file so that its template
            ' can be asked for its orientation.
            Dim theMenuCustomHtmlFileMenuLayout As PredefinedMenuBuilder = New PredefinedMenuBuilder(AppWizardUtils.GetCurrentMenuLayoutFullPath(Cdf.Constants.DeviceSizeEnum.Large, Nothing), "", "", Cdf.Constants.DeviceSizeEnum.Large)
            If (Not theMenuCustomHtmlFileMenuLayout Is Nothing) Then
                theCustomHtmlFileMenuLayout = "Horizontal"
                ' A layout whose template is not horizontal yields "Vertical". For example, a side
                ' menu template stores MenuStyle = Vertical.
                If Not theMenuCustomHtmlFileMenuLayout.MenuTemplate.IsHorizontalMenu Then
                    theCustomHtmlFileMenuLayout = "Vertical"
                End If
            Else
                ' The fallback reads the designer-wide MenuStyle setting.
                theCustomHtmlFileMenuLayout = DesignerSettings.Current.MenuStyle
                ' Both sides are upper-cased with the invariant culture, so "defaulttotheme" and
                ' "DefaultToTheme" both defer to the theme's MenuOrientation.
                If InvariantUCase(theCustomHtmlFileMenuLayout).Equals(InvariantUCase("DefaultToTheme")) Then
                    theCustomHtmlFileMenuLayout = ThemeSettings.Current.MenuOrientation
                End If
            End If
            ' Saved for the Large device size only, like every other option this file writes.
            AppInfoSettings.Current.SetOptionValue("MenuStyle", theCustomHtmlFileMenuLayout, "NewAppOptions/WebPageControls", Cdf.Constants.DeviceSizeEnum.Large)
        End Sub
        ''' <summary>
        ''' Copies each setting of the old designer application settings into AppInfoSettings.
        ''' String settings are copied only when they have a value, so empty old values never
        ''' overwrite what AppInfo already holds, while flags and other values are copied as they
        ''' are. An exception at any point ends the copy silently, and the settings written before
        ''' it stay written.
        ''' </summary>
        Private Function MoveMyAppConfigToAppInfoXML() As Boolean
            Dim s As String = ""
            Try

                'if it throws next error then just reinitialize.
                OldDesignerApplicationSettings.ReInitialize()

                ' CodeLanguage is copied unconditionally, even when empty.
                AppInfoSettings.Current.SetOptionValue("CodeLanguage", OldDesignerApplicationSettings.Current.CodeLanguage, Nothing, Cdf.Constants.DeviceSizeEnum.Large)

                ' In VB the = operator treats Nothing as an empty string, so a missing theme also
                ' takes the empty branch. Or evaluates both operands, unlike OrElse.
                If (OldDesignerApplicationSettings.Current.Theme = "" Or OldDesignerApplicationSettings.Current.Theme Is Nothing) Then
                    ' Do Nothing
                Else
                    AppInfoSettings.Current.SetOptionValue("Theme", OldDesignerApplicationSettings.Current.Theme, Nothing, Cdf.Constants.DeviceSizeEnum.Large)
                End If

                ' FrameworkVersion and CompilerValue are copied only when the application is at
                ' least 3.2.0. For example, 3.1.0 skips them, while 4.0.0 copies them, with the
                ' framework value first converted by GetFrameworkString.
                Dim newVersion As New Version(3, 2, 0)
                If Not (_appVersion < newVersion) Then
                    AppInfoSettings.Current.SetOptionValue("FrameworkVersion", DesignerSettings.GetFrameworkString(OldDesignerApplicationSettings.Current.FrameworkVersion), Nothing, Cdf.Constants.DeviceSizeEnum.Large)
                    AppInfoSettings.Current.SetOptionValue("CompilerValue", OldDesignerApplicationSettings.Current.CompilerValue, Nothing, Cdf.Constants.DeviceSizeEnum.Large)
                End If

                ' StdPages is written only when the old value is non-empty.
                If (OldDesignerApplicationSettings.Current.StdPages = "" Or OldDesignerApplicationSettings.Current.StdPages Is Nothing) Then
                    'Do Nothing
                Else
                    AppInfoSettings.Current.SetOptionValue("StdPages", OldDesignerApplicationSettings.Current.StdPages, Nothing, Cdf.Constants.DeviceSizeEnum.Large)
                End If

                ' A flag is copied as-is, including False.
                AppInfoSettings.Current.SetOptionValue("CreateStdPagesOnLink", OldDesignerApplicationSettings.Current.CreateStdPagesOnLink, Nothing, Cdf.Constants.DeviceSizeEnum.Large)

                ' The database type is always copied.
                AppInfoSettings.Current.SetOptionValue("DatabaseType", OldDesignerApplicationSettings.Current.DatabaseType, Nothing, Cdf.Constants.DeviceSizeEnum.Large)

                ' A deployment folder is written only when one was set.
                If (OldDesignerApplicationSettings.Current.DefaultDeploymentFolder = "" Or OldDesignerApplicationSettings.Current.DefaultDeploymentFolder Is Nothing) Then
                    'Do Nothing
                Else
                    AppInfoSettings.Current.SetOptionValue("DefaultDeploymentFolder", OldDesignerApplicationSettings.Current.DefaultDeploymentFolder, Nothing, Cdf.Constants.DeviceSizeEnum.Large)
                End If

                ' A menu location is written only when one was set.
                If (OldDesignerApplicationSettings.Current.DefaultMenuLocation = "" Or OldDesignerApplicationSettings.Current.DefaultMenuLocation Is Nothing) Then
                    'Do Nothing
                Else
                    AppInfoSettings.Current.SetOptionValue("DefaultMenuLocation", OldDesignerApplicationSettings.Current.DefaultMenuLocation, Nothing, Cdf.Constants.DeviceSizeEnum.Large)
                End If

                ' Either old flag turns field filters on. For example, DefaultSearchAndOneToMany
                ' False with Filterable True still gives "Above Table" for both edit and show
                ' tables, and only both False gives "None".
                If OldDesignerApplicationSettings.Current.DefaultSearchAndOneToMany Or OldDesignerApplicationSettings.Current.Filterable Then
                    AppInfoSettings.Current.SetOptionValue("FieldFilters", "Above Table", "NewPageOptions/Table/EditTable/Parent/Filters", Cdf.Constants.DeviceSizeEnum.Large)
                    AppInfoSettings.Current.SetOptionValue("FieldFilters", "Above Table", "NewPageOptions/Table/ShowTable/Parent/Filters", Cdf.Constants.DeviceSizeEnum.Large)
                Else
                    AppInfoSettings.Current.SetOptionValue("FieldFilters", "None", "NewPageOptions/Table/EditTable/Parent/Filters", Cdf.Constants.DeviceSizeEnum.Large)
                    AppInfoSettings.Current.SetOptionValue("FieldFilters", "None", "NewPageOptions/Table/ShowTable/Parent/Filters", Cdf.Constants.DeviceSizeEnum.Large)
                End If

                ' s is reused as the calendar option value: "None" unless the old date selector
                ' was generated, in which case it becomes "Automatic Pop-up".
                s = "None"
                If OldDesignerApplicationSettings.Current.GenerateDateSelector Then
                    s = "Automatic Pop-up"
                End If
                AppInfoSettings.Current.SetOptionValue("CalendarControl", s, "GeneralAppOptions/WebPageOptions/PageControls", Cdf.Constants.DeviceSizeEnum.Large)

                ' The increment/decrement button flag moves to the page-controls section.
                AppInfoSettings.Current.SetOptionValue("IncrementDecrementButton", OldDesignerApplicationSettings.Current.GenerateIncrementDecrementButtons, "GeneralAppOptions/WebPageOptions/PageControls", Cdf.Constants.DeviceSizeEnum.Large)

                'Booting the Global LargeListSelector
                AppInfoSettings.Current.SetOptionValue("DisplayLargeListSelector", OldDesignerApplicationSettings.Current.GenerateLargeListSelector, "GeneralAppOptions/WebPageOptions/LargeListSelectorControls", Cdf.Constants.DeviceSizeEnum.Large)

                ' Installer and stored-procedure generation flags are copied unconditionally.
                AppInfoSettings.Current.SetOptionValue("GenerateMSIInstaller", OldDesignerApplicationSettings.Current.GenerateMSIInstaller, Nothing, Cdf.Constants.DeviceSizeEnum.Large)
                AppInfoSettings.Current.SetOptionValue("GenerateStoredProcedures", OldDesignerApplicationSettings.Current.GenerateStoredProcedures, Nothing, Cdf.Constants.DeviceSizeEnum.Large)

                ' A layout file location is written only when one was set.
                If (OldDesignerApplicationSettings.Current.LayoutFileLocation = "" Or OldDesignerApplicationSettings.Current.LayoutFileLocation Is Nothing) Then
                    'Do Nothing
                Else
                    AppInfoSettings.Current.SetOptionValue("LayoutFileLocation", OldDesignerApplicationSettings.Current.LayoutFileLocation, Nothing, Cdf.Constants.DeviceSizeEnum.Large)
                End If

                ' ToBinary stores the DateTime as a 64-bit value that keeps its Kind. This is the
                ' same encoding Migrate_5_0_0 uses when it stamps the current time.
                AppInfoSettings.Current.SetOptionValue("RegenerateFilesOlderThan", OldDesignerApplicationSettings.Current.RegenerateFilesOlderThan.ToBinary(), Nothing, Cdf.Constants.DeviceSizeEnum.Large)

                ' A roles table is written only when one was named.
                If (OldDesignerApplicationSettings.Current.RolesTable = "" Or OldDesignerApplicationSettings.Current.RolesTable Is Nothing) Then
                    'Do Nothing
                Else
                    AppInfoSettings.Current.SetOptionValue("RolesTable", OldDesignerApplicationSettings.Current.RolesTable, Nothing, Cdf.Constants.DeviceSizeEnum.Large)
                End If

                ' DefaultSearchAndOneToMany wins when set, writing True for both tables. Otherwise
                ' Searchable decides. For example, False and True stores True, and False and False
                ' stores False.
                If OldDesignerApplicationSettings.Current.DefaultSearchAndOneToMany Then
                    AppInfoSettings.Current.SetOptionValue("SearchControl", OldDesignerApplicationSettings.Current.DefaultSearchAndOneToMany, "NewPageOptions/Table/ShowTable/Parent/Filters", Cdf.Constants.DeviceSizeEnum.Large)
                    AppInfoSettings.Current.SetOptionValue("SearchControl", OldDesignerApplicationSettings.Current.DefaultSearchAndOneToMany, "NewPageOptions/Table/EditTable/Parent/Filters", Cdf.Constants.DeviceSizeEnum.Large)
                Else
                    AppInfoSettings.Current.SetOptionValue("SearchControl", OldDesignerApplicationSettings.Current.Searchable, "NewPageOptions/Table/ShowTable/Parent/Filters", Cdf.Constants.DeviceSizeEnum.Large)
                    AppInfoSettings.Current.SetOptionValue("SearchControl", OldDesignerApplicationSettings.Current.Searchable, "NewPageOptions/Table/EditTable/Parent/Filters", Cdf.Constants.DeviceSizeEnum.Large)
                End If

                ' Sortable becomes ColumnSorting on the Parent node of both the show and edit
                ' table paths.
                AppInfoSettings.Current.SetOptionValue("ColumnSorting", OldDesignerApplicationSettings.Current.Sortable, "NewPageOptions/Table/ShowTable/Parent", Cdf.Constants.DeviceSizeEnum.Large)
                AppInfoSettings.Current.SetOptionValue("ColumnSorting", OldDesignerApplicationSettings.Current.Sortable, "NewPageOptions/Table/EditTable/Parent", Cdf.Constants.DeviceSizeEnum.Large)

                ' The compatibility setting is written only when non-empty.
                If (OldDesignerApplicationSettings.Current.SQLServerSPCompatibility = "" Or OldDesignerApplicationSettings.Current.SQLServerSPCompatibility Is Nothing) Then
                    'Do Nothing
                Else
                    AppInfoSettings.Current.SetOptionValue("SQLServerSPCompatibility", OldDesignerApplicationSettings.Current.SQLServerSPCompatibility, Nothing, Cdf.Constants.DeviceSizeEnum.Large)
                End If

            Catch ex As System.Exception
                'Do Nothing
            End Try
        End Function

        ''' <summary>
        ''' Collects the component definition file paths, then loads each existing one and passes it
        ''' to AddPTAttributes with a Type = SearchFilter pair and eight attribute defaults. A
        ''' definition is saved, or only checked for writability in TestMode, only when
        ''' AddPTAttributes reports a change. Exceptions are caught per file, so one unreadable
        ''' definition does not stop the rest.
        ''' </summary>
        Private Sub ProcessCbfFiles_5_0_0()
            Dim newAttributosForSearchFilter As ArrayList
            ' 100 is only the starting capacity; GetCbfFileNames fills the list with as many paths
            ' as it finds.
            Dim cbfFilePaths As New ArrayList(100)
            GetCbfFileNames(cbfFilePaths)

            Dim newPTForSearchFilter As New ArrayList(2)
            ' The single name/value pair passed to AddPTAttributes as its second argument,
            ' alongside the attribute list below.
            newPTForSearchFilter.Add(New ComponentDefinitionTypes.NameValuePair("Type", "SearchFilter"))

            newAttributosForSearchFilter = New ArrayList(8)
            ' AutoTypeAhead is the only attribute switched on explicitly; the six tuning
            ' attributes that follow are set to "Default".
            newAttributosForSearchFilter.Add(New ComponentDefinitionTypes.NameValuePair("AutoTypeAhead", "True"))
            newAttributosForSearchFilter.Add(New ComponentDefinitionTypes.NameValuePair("AutoTypeAheadDelay", "Default"))
            newAttributosForSearchFilter.Add(New ComponentDefinitionTypes.NameValuePair("AutoTypeAheadDisplayFoundText", "Default"))
            newAttributosForSearchFilter.Add(New ComponentDefinitionTypes.NameValuePair("AutoTypeAheadListSize", "Default"))
            newAttributosForSearchFilter.Add(New ComponentDefinitionTypes.NameValuePair("AutoTypeAheadMinChars", "Default"))
            newAttributosForSearchFilter.Add(New ComponentDefinitionTypes.NameValuePair("AutoTypeAheadSearch", "Default"))
            newAttributosForSearchFilter.Add(New ComponentDefinitionTypes.NameValuePair("AutoTypeAheadWordSeparators", "Default"))
            ' Columns gets a concrete width of 50, giving eight attributes in all.
            newAttributosForSearchFilter.Add(New ComponentDefinitionTypes.NameValuePair("Columns", "50"))

            For Each cbfFilePath As String In cbfFilePaths
                If System.IO.File.Exists(cbfFilePath) Then
                    Dim dirty As Boolean = False
                    Try
                        Dim thecbf As New ComponentDefinition(cbfFilePath)

                        ' The definition is marked dirty only when AddPTAttributes returns True,
                        ' which leaves unaffected files untouched on disk.
                        If AddPTAttributes(thecbf, newPTForSearchFilter, newAttributosForSearchFilter, False) Then
                            dirty = True
                        End If


                        ' Files that did not change are neither written nor checked.
                        If dirty Then
                            If TestMode Then
                                If Not DesignerUI.PageBuilder.PageUtils.IsWriteAllowed(cbfFilePath, False, False, "saved", False) Then
                                    ReadOnlyFiles.Add(cbfFilePath)
                                End If
                            Else
                                ' PrintToFile writes the updated definition back over the same
                                ' path it was loaded from.
                                thecbf.PrintToFile(cbfFilePath)
                            End If
                        End If

                    Catch ex As System.Exception
                        ' do nothing
                    End Try
                End If

            Next

        End Sub

        'This function will migrate all the .Controls. files by inserting the reference to the Codebehind class
        'To be used while migrating from 4.1 to 5.0 for C#/VB and .NET2.0 application only
        Private Sub MigrateControlsFiles_5_0_0()
            ' Finds every *.controls.vb or *.controls.cs file anywhere under _appPath and inserts
            ' two ReportTools import lines into each. VB files are handled with regex searches
            ' around the Imports region and Option Strict; C# files are handled with the parsed
            ' code's first include. Each file is then written back and reported through
            ' ShowMigrationMessage.
            Dim codeExtension As String = "vb"
            Dim currentLanguage As CodeLanguage = AppInfoSettings.Current.GetCodeLanguageFromString()
            If currentLanguage = CodeLanguage.CSharp Then
                codeExtension = "cs"
            End If

            'This will give all .controls.cs or .controls.vb files
            Dim files As IO.FileInfo() = BaseClasses.Utils.FileUtils.FindFiles(New IO.DirectoryInfo(_appPath), "*.controls." & codeExtension, True)

            Dim thefilePath As IO.FileInfo
            Dim strFileContents As String
            Dim theFileAbsPath As String = ""
            Dim buttonsIndex As Integer = -1
            strFileContents = ""
            Dim importsStartTag As Integer = -1
            Dim importsTagLength As Integer = 0

            ' These variables are declared once and reassigned for every file.
            For Each thefilePath In files
                theFileAbsPath = thefilePath.FullName
                If IO.File.Exists(theFileAbsPath) Then
                    ' The whole file is read into memory so that the insertions below work on
                    ' string indexes.
                    strFileContents = GalvaVik.Designer.CommonUtils.ReadTextFile(theFileAbsPath)

                    If codeExtension = "vb" Then

                        'Get the <GEN:STANDALONEREGION NAME = "Imports statements"/> thing
                        importsStartTag = GetIndex(strFileContents, "\s*region\s*""\s*Imports\s*statements\s*""", 0, False)
                        ' When the Imports region header is found, the search for the first
                        ' Imports line starts right after it. For example, a header matched at 12
                        ' with length 30 makes the search start at 42.
                        If importsStartTag = -1 Then
                            'no imports standalone-region in the file
                            importsStartTag = 0
                        Else
                            'Now importsStartTag holds the start index of the begin Tag for theImports Standalone region
                            importsTagLength = GetLength(strFileContents, "\s*region\s*""\s*Imports\s*statements\s*""", 0, False)
                            importsStartTag += importsTagLength
                        End If


                        'Get the First <Imports statement.
                        buttonsIndex = GetIndex(strFileContents, "\s*imports\s*", importsStartTag, False)

                        'import namespace required lengths
                        Dim impOptionStrictOnLength As Integer = 0
                        ' impGetPosition is the final insertion index, and impOptionStrictOnLength
                        ' stays 0 unless Option Strict On supplies the anchor.
                        Dim impGetPosition As Integer = 0

                        'Now it points to the start of the first "Import" statement or to the start of the drawing tag
                        If buttonsIndex = -1 Then
                            'no Import Statements in the file
                            buttonsIndex = GetIndex(strFileContents, "\s*Option\s*Strict\s*On\s*", 0, False)
                            ' With no Imports line, the insertion goes after Option Strict On when
                            ' present, otherwise at the region end or at 0.
                            If (buttonsIndex <> -1) Then
                                impOptionStrictOnLength = GetLength(strFileContents, "\s*Option\s*Strict\s*On\s*", 0, False)
                            Else
                                'there is no Option Strict On tag
                                buttonsIndex = importsStartTag
                            End If
                            ' For example, Option Strict On matched at 0 with a match length of 18
                            ' puts the new imports at index 18, just after that statement.
                            impGetPosition = buttonsIndex + impOptionStrictOnLength
                        Else
                            impGetPosition = buttonsIndex
                        End If

                        ' Both inserts use the same index, so the second one lands in front of the
                        ' first. The file ends up with Imports ReportTools.ReportCreator followed
                        ' by Imports ReportTools.Shared, each wrapped in line breaks.
                        strFileContents = strFileContents.Insert(impGetPosition, vbCrLf & "Imports ReportTools.Shared" & vbCrLf)
                        strFileContents = strFileContents.Insert(impGetPosition, vbCrLf & "Imports ReportTools.ReportCreator" & vbCrLf)
                    Else 'Csharp' code

                        'Get "#region "Using statements statement...
                        importsStartTag = GetIndex(strFileContents, "\s*#region\s+""\s*[uU]sing[^""]*"".*", 0, False)
                        ' Same region handling as the VB branch, but matching a #region whose
                        ' quoted title starts with "using" or "Using".
                        If importsStartTag = -1 Then
                            'no imports standalone-region in the file
                            importsStartTag = 0
                        Else
                            'Now importsStartTag holds the start index of the begin Tag for theImports Standalone region
                            importsTagLength = GetLength(strFileContents, "\s*#region\s+""\s*[uU]sing[^""]*"".*", 0, False)
                            importsStartTag += importsTagLength
                        End If

                        'Get the First Using statement.
                        buttonsIndex = GetIndex(strFileContents, "\s*using\s+", importsStartTag, False)
                        ' A missing using statement falls back to index 0.
                        If (buttonsIndex = -1) Then
                            buttonsIndex = 0
                        End If

                        ' The insertion index actually used comes from the parsed code: the
                        ' StartPosition of the include found by FindInclude("FIRST"), or 0 when
                        ' none is found, which puts the usings at the very top of the file.
                        Dim parsedStr As GalvaVik.DesignerUI.CodeParser = GalvaVik.DesignerUI.CodeManager.GetParsedString(strFileContents)

                        Dim includeInfo As DesignerUI.CodeParser.IncludeInfo = parsedStr.FindInclude("FIRST")
                        Dim firstNSPos As Integer = 0
                        If Not IsNothing(includeInfo) Then
                            firstNSPos = includeInfo.StartPosition
                        End If
                        'Now It points to the start of the first 'Using' statement
                        buttonsIndex = firstNSPos
                        ' The same reversed-insert effect as in the VB branch gives "using
                        ' ReportTools.ReportCreator;" followed by "using ReportTools.Shared;".
                        strFileContents = strFileContents.Insert(buttonsIndex, "using ReportTools.Shared;" & vbCrLf)
                        strFileContents = strFileContents.Insert(buttonsIndex, "using ReportTools.ReportCreator;" & vbCrLf)
                    End If

                    'writing back to file
                    WriteFile(theFileAbsPath, strFileContents, False)
                    ' The file is written and reported for every .controls file found, whatever
                    ' its language branch.
                    ShowMigrationMessage(theFileAbsPath)

                End If
            Next
        End Sub

        ''' <summary>
        ''' Searches _appPath recursively for .html files and hands each one that
        ''' isUpdatableHtmlFile accepts to AddModifyControls. That method catches its own
        ''' exceptions, so one bad page does not stop the scan.
        ''' </summary>
        Private Function MigrateControls() As Boolean

            Dim allHtmlFiles As IO.FileInfo() = BaseClasses.Utils.FileUtils.FindFiles(New IO.DirectoryInfo(_appPath), "*.html", True)
            Dim thefilePath As IO.FileInfo
            For Each thefilePath In allHtmlFiles
                If isUpdatableHtmlFile(thefilePath.FullName, False) Then
                    'this function migrates the html files to use the new controls (new in 5.0.0)
                    AddModifyControls(thefilePath.FullName)
                End If
            Next

        End Function

        ''' <summary>
        ''' Rewrites the left and right menu-edge cells in every HTML file under the Menu Panels
        ''' folder. A file is written and its checksum refreshed only when either replacement
        ''' reports a change. The whole loop sits in one Try, so an exception ends processing of the
        ''' remaining panels.
        ''' </summary>
        Private Function MigrateMenuPanelFiles() As Boolean
            Dim theFullFilename As String = ""
            Dim fileChanged As Boolean = False

            ' Only the Menu Panels subfolder of the application is searched, recursively.
            Dim allHtmlFiles As IO.FileInfo() = BaseClasses.Utils.FileUtils.FindFiles(New IO.DirectoryInfo(_appPath & "\Menu Panels"), "*.html", True)
            Dim thefilePath As IO.FileInfo
            Try
                For Each thefilePath In allHtmlFiles
                    ' Despite its name, theFullFilename holds the file's text. That string is
                    ' passed to MigrateTDTags and is what gets written back.
                    theFullFilename = CommonUtils.ReadTextFile(thefilePath.FullName)
                    ' Each call pairs two cell patterns, the short class name "mel" and the long
                    ' form "menuEdgeL", with the image-cell markup that goes in their place; the
                    ' right edge follows the same pattern.
                    If MigrateTDTags(theFullFilename, "<\s*td\s*class\s*=\s*""mel""\s*>", "<\s*td\s*class\s*=\s*""menuEdgeL""\s*>", "<td><img src=""../Images/menuEdgeL.gif"" alt=""""/></td>") Then
                        fileChanged = True
                    End If
                    If MigrateTDTags(theFullFilename, "<\s*td\s*class\s*=\s*""mer""\s*>", "<\s*td\s*class\s*=\s*""menuEdgeR""\s*>", "<td><img src=""../Images/menuEdgeR.gif"" alt=""""/></td>") Then
                        fileChanged = True
                    End If

                    ' The write and checksum update both use the same new content, so the stored
                    ' checksum matches what is now on disk.
                    If fileChanged Then
                        WriteFile(thefilePath.FullName, theFullFilename, False)
                        ' fileChanged is shared across iterations. Resetting it here keeps an
                        ' unchanged panel that follows a changed one from being rewritten.
                        fileChanged = False
                        UpdateCheckSum(thefilePath.FullName, theFullFilename)
                    End If
                Next
            Catch ex As System.Exception

            End Try
        End Function


        ''' <summary>
        ''' Migrates one HTML page and the XML definition beside it. Each GEN:TABLE block is cut
        ''' out, its button groups are turned into a navigation bar and record-row buttons with
        ''' matching XML entries, and the block is pasted back. Record controls, pagination edge
        ''' cells and the page-title header cells are then migrated. Both files are saved together
        ''' only when something changed, and any exception abandons the page silently.
        ''' </summary>
        Private Sub AddModifyControls(ByVal filePath As String)
            Try
                Dim XMLCBFDef As ComponentDefinition
                Dim XMLCBFAbsPath As String
                Dim strContents As String = CommonUtils.ReadTextFile(filePath)

                ' Position of the first GEN:TABLE tag; -1 means the page has no tables, and the
                ' table loop is skipped.
                Dim tableIndex As Integer = GetIndex(strContents, "\s*<\s*GEN:TABLE\s+", 0, False)
                Dim beginTableLength As Integer = GetLength(strContents, "\s*<\s*GEN:TABLE\s+", 0, False)
                Dim entireMenuText, arrQueryVariable As ArrayList
                Dim nbIndex As Integer
                entireMenuText = New ArrayList
                arrQueryVariable = New ArrayList
                nbIndex = -1
                Dim xmlRBDirtyFlag As Boolean = False

                ' The definition is the same file name with an .xml extension in the same folder.
                ' For example, Pages\Orders.html pairs with Pages\Orders.xml.
                XMLCBFAbsPath = System.IO.Path.GetDirectoryName(filePath) & "\" & System.IO.Path.GetFileNameWithoutExtension(filePath) & ".xml"
                XMLCBFDef = New ComponentDefinition(XMLCBFAbsPath)

                Dim recordControlList As New ArrayList
                Dim hasMoreGenTableTags As Boolean = False
                Dim showTableNavBar As Boolean = False
                Dim addSpacer As Boolean = True
                If tableIndex >= 0 Then
                    hasMoreGenTableTags = True
                End If

                Dim endIndex As Integer = -1
                Dim genTableText As String
                Dim nextTableIndex As Integer
                Dim newBeginIndexPointer As Integer = tableIndex
                ' One pass per GEN:TABLE. The next table is searched for in the already modified
                ' text, starting from nextTableIndex.
                While hasMoreGenTableTags
                    ' A count of 1 means exactly one template block is taken from each table.
                    Dim blockCounter As Integer = 1
                    'Why we are doing this, is because to handle CSV file templates once the CVS renderer is back.
                    'So here through block counter we can support multiple templates for each gen table.
                    'Right now it is only one, the main templates, which is 'Html *' or 'CSV *'
                    endIndex = tableIndex
                    While blockCounter > 0
                        'Note that this function both removes the contents and returns the removed contents.
                        genTableText = GetGenTableContents_5_0_0(strContents, endIndex, nextTableIndex, newBeginIndexPointer, blockCounter, addSpacer)
                        ' An empty result resets endIndex to tableIndex and leaves blockCounter
                        ' unchanged.
                        If genTableText <> "" Then
                            'Remove the TableText from the files 
                            'We first read the secondary braces for the control.
                            'then breacket name and copy the contents
                            'so we can add this items in the XML file.
                            Dim btnIndex As Integer = GetIndex(genTableText, "\s*NAME\s*=\s*""", 0, False)
                            ' Extracts the table's NAME value. For example, in <GEN:TABLE
                            ' NAME="OrdersTable" ...>, the start lands just after the opening
                            ' quote, the closing quote is found from there, and the substring
                            ' between them is "OrdersTable".
                            Dim btnNameLength As Integer = GetLength(genTableText, "\s*Name\s*=\s*""", 0, False)
                            Dim secondBracketIndex As Integer = GetIndex(genTableText, """", btnIndex + btnNameLength, False)
                            Dim primaryAppName As String = genTableText.Substring(btnIndex + btnNameLength, secondBracketIndex - (btnIndex + btnNameLength))

                            ' A TYPE="PlaceHolder" counts only when it appears before the first
                            ' ">" after the name, that is, inside the opening tag itself rather
                            ' than in nested content.
                            Dim firstCloseBracketIndex As Integer = GetIndex(genTableText, ">", secondBracketIndex, False)
                            Dim tempIndex As Integer = GetIndex(genTableText, "\s*TYPE\s*=\s*""PlaceHolder""", secondBracketIndex, False)
                            If (tempIndex > 0) AndAlso (tempIndex < firstCloseBracketIndex) Then
                                ' it is a place-holder for custom contents. Skip this table.
                            Else
                                'this is a regular body table

                                strContents = strContents.Remove(endIndex, genTableText.Length)

                                ' Reads the TYPE value of the first GEN:TEMPLATE. For example,
                                ' <GEN:TEMPLATE TYPE="Html"> gives "Html", and a table without a
                                ' template leaves templateType as Nothing.
                                Dim genTempIndex As Integer = GetIndex(genTableText, "\s*<\s*GEN:TEMPLATE\s*", 0, False)
                                Dim templateType As String = Nothing
                                If genTempIndex > -1 Then
                                    Dim tempTypeIndex As Integer = GetIndex(genTableText, "\s*TYPE\s*=\s*""", genTempIndex, False)
                                    Dim tempTypeLength As Integer = GetLength(genTableText, "\s*TYPE\s*=\s*""", genTempIndex, False)
                                    Dim tempTypeCountIndex As Integer = GetIndex(genTableText, "\s*""", tempTypeIndex + tempTypeLength, False)
                                    templateType = genTableText.Substring(tempTypeIndex + tempTypeLength, tempTypeCountIndex - (tempTypeIndex + tempTypeLength))
                                End If

                                ' Finds button groups whose NAME ends in "Buttons" after any
                                ' prefix without spaces, such as "TopButtons".
                                nbIndex = GetIndex(genTableText, "\s*<\s*GEN:GROUP\s*NAME\s*=\s*""\s*\S*Buttons", 0, False)
                                While nbIndex > -1
                                    ' The group's closing tag is searched from the group start.
                                    ' The next group search begins at this closing tag, so each
                                    ' group is visited once.
                                    Dim closingGroupTagIndex As Integer = GetIndex(genTableText, "\s*</\s*GEN:GROUP\s*>", nbIndex, False)
                                    ' RemoveButtonTags takes the group's buttons out of
                                    ' genTableText, adds them to entireMenuText and
                                    ' arrQueryVariable, and returns where the navigation bar
                                    ' should go, or -1.
                                    Dim NewBeginIndex As Integer = RemoveButtonTags(genTableText, nbIndex, closingGroupTagIndex, entireMenuText, arrQueryVariable)
                                    If NewBeginIndex > -1 Then
                                        ' The collected buttons are written into the XML
                                        ' definition, and the page marked dirty, only when the
                                        ' navigation bar was actually inserted.
                                        If InsertNavigationBar(genTableText, NewBeginIndex, 0, primaryAppName, templateType, entireMenuText, arrQueryVariable, XMLCBFDef) Then
                                            MigrateButttonsInXMLFile(entireMenuText, primaryAppName, templateType, XMLCBFDef)

                                            xmlRBDirtyFlag = True
                                        End If
                                    End If

                                    nbIndex = GetIndex(genTableText, "\s*<\s*GEN:GROUP\s*NAME\s*=\s*""\s*\S*Buttons", closingGroupTagIndex, False)
                                End While

                                ' The button lists are cleared once per table, after all its
                                ' groups, so buttons from one table never reach the next.
                                entireMenuText.Clear()
                                arrQueryVariable.Clear()

                                'Now taking of Record Add, Dalete Controls.

                                If MigrateRecordRowButtons(genTableText, primaryAppName, templateType, recordControlList, XMLCBFDef) Then
                                    ' Record-row buttons found in the table are added to the XML
                                    ' under the same table name and template type.
                                    MigrateButttonsInXMLFile(recordControlList, primaryAppName, templateType, XMLCBFDef)
                                    xmlRBDirtyFlag = True
                                End If

                                ' Cleared per table for the same reason as the button lists above.
                                recordControlList.Clear()
                                ''end of Record Add, Delete, and Duplicate buttons

                                'We add with new contents.
                                strContents = strContents.Insert(endIndex, genTableText)

                                ' Moves endIndex past the reinserted, possibly longer, table text.
                                endIndex += genTableText.Length
                            End If

                            ' One template block of this table has been handled.
                            blockCounter -= 1
                        Else
                            endIndex = tableIndex
                        End If
                    End While

                    ' nextTableIndex is assigned only through GetGenTableContents_5_0_0. The
                    ' search runs on strContents after the edits, so earlier insertions are
                    ' already accounted for.
                    tableIndex = GetIndex(strContents, "\s*<\s*GEN:TABLE\s+", nextTableIndex, False)
                    If tableIndex >= 0 Then
                        hasMoreGenTableTags = True
                    Else
                        hasMoreGenTableTags = False
                    End If
                End While

                ' This routine is for now called MigrateRecordControls..
                ' This will migrate Any Record Control to the new Record Row Controls
                If MigrateRecordControlsInXMLFile(XMLCBFDef) Then
                    ' XML-only changes also set the flag, which causes the HTML file to be
                    ' rewritten along with the definition.
                    xmlRBDirtyFlag = True
                End If

                ' Replaces the pagination row edge cells with image cells, using the same pattern
                ' triple as the menu panels: short class, long class and replacement markup.
                If MigrateTDTags(strContents, "<\s*td\s*class\s*=\s*""prel""\s*>", "<\s*td\s*class\s*=\s*""paginationRowEdgeL""\s*>", "<td><img src=""../Images/paginationRowEdgeL.gif"" alt=""""/></td>") Then
                    xmlRBDirtyFlag = True
                End If
                If MigrateTDTags(strContents, "<\s*td\s*class\s*=\s*""prer""\s*>", "<\s*td\s*class\s*=\s*""paginationRowEdgeR""\s*>", "<td><img src=""../Images/paginationRowEdgeR.gif"" alt=""""/></td>") Then
                    ' The right edge follows the same rule.
                    xmlRBDirtyFlag = True
                End If

                '' Below we are replacing extra td in case pageTitle (superHeader)
                If MigrateTDTags(strContents, "<\s*td\s*class\s*=\s*""pcTL""\s*>\s*<\s*/\s*td\s*>\s*<\s*td\s*class\s*=\s*""pcT""\s*>", "", "<td class=""pcT"" colspan=""2"">") Then
                    ' Merges an empty pcTL cell followed by a pcT cell into a single pcT cell
                    ' spanning two columns, with an empty long-form pattern.
                    xmlRBDirtyFlag = True
                End If

                ' One flag covers both files. The HTML is written whenever it is set, even in
                ' TestMode, while the XML is only checked for writability in TestMode and printed
                ' otherwise.
                If xmlRBDirtyFlag Then
                    WriteFile(filePath, strContents, False)

                    If TestMode Then
                        If Not DesignerUI.PageBuilder.PageUtils.IsWriteAllowed(XMLCBFAbsPath, False, False, "saved", False) Then
                            ReadOnlyFiles.Add(XMLCBFAbsPath)
                        End If
                    Else
                        XMLCBFDef.PrintToFile(XMLCBFAbsPath)
                    End If

                    ' The shared AlreadyUsedControlNames list is cleared only after a changed
                    ' page, so an unchanged page leaves it as it was.
                    AlreadyUsedControlNames.Clear()
                End If

            Catch ex As System.Exception

            End Try
        End Sub

#End Region

    End Class

End Namespace
