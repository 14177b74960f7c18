' Migrates a generated web application when its framework or solution format changes. It removes
' old solution and project files, copies template files into the application folder, and rebuilds
' Web.Config from the project template while carrying over existing settings. MigrateFramework
' drives the framework path: it calls MigrateApplicationStructureToNewFramework, then
' MigrateWebConfigForFWChange, then refreshes web config and project references.
' MigrateSolutionFile handles the solution path on its own. MigrateWebConfig merges selected
' template elements into an existing Web.Config through the recursive AddMissingChildNodesToRight.
' Every step reads the shared TestMode flag, which suppresses option writes, project rebuilds and
' several saves, and the shared _appPath, which locates the solution, project and Web.Config
' files.
Imports System
Imports System.Collections.Generic
Imports System.IO
Imports Microsoft.VisualBasic
Imports System.Xml
Imports System.Text
Imports System.Configuration
Imports System.Management
Imports GalvaVik.DesignerUI
Imports GalvaVik.DesignerUI.PageBuilder
Imports GalvaVik.Designer
Imports GalvaVik.DesignerUI.PageBuilder.Stylist
Imports GalvaVik.Designer.Cdf
Imports System.ComponentModel
Imports CustomDataGridView
Imports GalvaVik.DesignerUI.PageBuilder.LR
Imports AZROLESLib
Imports ComponentFactory.Krypton.Navigator


Namespace Designer
Partial Class MigrationUtils

#Region "Migration Variables"

#End Region

#Region "Migrate file changes"

    ''' <summary>
    ''' Rebuilds the solution for the current application. It closes the open solution and removes
    ''' the .sln, and for web application types also the main, Data Access Layer and Business Layer
    ''' project files. Outside TestMode it then copies missing project files back, refreshes image
    ''' references and the site map, records a new regeneration timestamp and shows a message. In
    ''' TestMode only the close and delete steps run.
    ''' </summary>
    Friend Sub MigrateSolutionFile(ByVal vsForSolutionFile As String)
        If Not TestMode Then
            ' Skipped in TestMode, like every SetOptionValue call in this file, and always stored
            ' under the Large device size.
            AppInfoSettings.Current.SetOptionValue("SolutionFileValue", vsForSolutionFile, Nothing, Cdf.Constants.DeviceSizeEnum.Large)
        End If


        ' The solution is closed before the .sln path is built and deleted; for web application
        ' types it is closed again before the project files are deleted.
        VS2005SolutionFile.CloseSolution(False)

        ' Delete old files.   
        Dim solutionFilePath As String = _appPath & "\" & ApplicationFunctions.GetApplicationName() & ".sln"
        ' The path is _appPath plus the application name, so an application named Shop gives
        ' _appPath\Shop.sln.
        DeleteFile(solutionFilePath, True)

        ' Project file names are built as name + fileEnd + "proj", so a VB project ends in .vbproj
        ' and a C# project in .csproj; any language other than CSharp keeps .vb.
        Dim fileEnd As String = ".vb"
        Dim cd As CodeLanguage = AppInfoSettings.Current.GetCodeLanguageFromString()
        If cd = CodeLanguage.CSharp Then
            fileEnd = ".cs"
        End If

        ' Only WebApplicationForDotNet and WebApplicationForSharePoint have project files removed;
        ' a WebSite or any other type keeps them.
        Dim appTypeExisting As SharedUtils.ApplicationProjectType = AppInfoSettings.Current.GetAppType
        If appTypeExisting = SharedUtils.ApplicationProjectType.WebApplicationForDotNet OrElse _
            appTypeExisting = SharedUtils.ApplicationProjectType.WebApplicationForSharePoint Then
            VS2005SolutionFile.CloseSolution(False)
            ' Delete the project files.
            Dim projectFilePath As String = _appPath & "\" & ApplicationFunctions.GetApplicationName() & fileEnd & "proj"
            DeleteFile(projectFilePath, True)

            ' Delete the Data and Business projects also
            projectFilePath = Path.Combine(_appPath, "Data Access Layer") & _
                "\" & ApplicationFunctions.GetApplicationName() & ".Data" & _
                fileEnd & "proj"

            ' Each layer project is deleted only when present, whereas the main project file above
            ' is passed to DeleteFile without an existence check.
            If File.Exists(projectFilePath) Then
                DeleteFile(projectFilePath, True)
            End If

            projectFilePath = Path.Combine(_appPath, "Business Layer") & _
                "\" & ApplicationFunctions.GetApplicationName() & ".Business" & _
                fileEnd & "proj"
            If File.Exists(projectFilePath) Then
                DeleteFile(projectFilePath, True)
            End If
        End If

        If Not TestMode Then
            ' Large project files are always copied back here; Small ones only when the designer
            ' tree holds a mobile page.
            ProjectUtils.CopyMissingProjectFiles(Cdf.Constants.DeviceSizeEnum.Large)
            ' Migration for mobile if there is any mobile page
            If DesignerTreeView.HasMobile Then
                ProjectUtils.CopyMissingProjectFiles(Cdf.Constants.DeviceSizeEnum.Small)
            End If

            ' Recreate the VS2005SolutionFile from the component definition.
            Dim solutionFile As VS2005SolutionFile = VS2005SolutionFile.Instance("")
            Dim mainProjectFile As VS2005ProjectFile = solutionFile.MainProject

            mainProjectFile.UpdateImageReferences()

            ' Add site map if not located and set it
            If appTypeExisting <> SharedUtils.ApplicationProjectType.WebSite Then
                ConvertApplications.AddSiteMapToProject()
            End If

            ' Reset this registry setting so files changed since the last migration will
            ' get migrated again. 
            AppInfoSettings.Current.SetOptionValue("RegenerateFilesOlderThan", DateTime.Now.ToBinary(), Nothing, Cdf.Constants.DeviceSizeEnum.Large)

            ShowMigrationMessage(solutionFilePath)
        End If
    End Sub

    ''' <summary>
    ''' Moves the application to another framework version, and the order of steps matters. First
    ''' the page structure is migrated and the compiler, framework and installer options are set.
    ''' Next, SaveWebConfig runs before MigrateWebConfigForFWChange rebuilds Web.Config from the
    ''' template. UpdateWebConfig and UpdateDefaultSP run only after that rebuild. In TestMode only
    ''' the structure migration, the web config rebuild and the web server steps at the end run.
    ''' </summary>
    Friend Sub MigrateFramework(ByVal framework As DesignerSettings.WhichFrameworkVersion)

        ' Resave all the pages so the grids have the proper id's added.
        MigrateApplicationStructureToNewFramework(framework)

        If Not TestMode Then
            ' The compiler string always comes from the Framework compiler choice, whatever
            ' version is requested; only the framework string depends on the argument.
            Dim compiler As String = DesignerSettings.GetCompilerString(DesignerSettings.WhichCompilerValue.Framework)
            Dim frameworkValue As String = DesignerSettings.GetFrameworkString(framework)

            AppInfoSettings.Current.SetOptionValue("CompilerValue", compiler, Nothing, Cdf.Constants.DeviceSizeEnum.Large)
            AppInfoSettings.Current.SetOptionValue("FrameworkVersion", frameworkValue, Nothing, Cdf.Constants.DeviceSizeEnum.Large)
            ' The installer option is turned off on every framework change.
            AppInfoSettings.Current.SetOptionValue("GenerateMSIInstaller", False, Nothing, Cdf.Constants.DeviceSizeEnum.Large)
        End If

        If Not TestMode Then
            ' Called before MigrateWebConfigForFWChange overwrites Web.Config with the
            ' template-based contents.
            WebConfigSettings.SaveWebConfig()
        End If

        MigrateWebConfigForFWChange()

        If Not TestMode Then
            ' These run after the rebuild, so they act on the new Web.Config rather than the one
            ' it replaced.
            WebConfigSettings.UpdateWebConfig()
            WebConfigSettings.UpdateDefaultSP()

            Dim appTypeExisting As SharedUtils.ApplicationProjectType = AppInfoSettings.Current.GetAppType
            ' Unlike MigrateSolutionFile, which only skips the site map for WebSite, here both the
            ' image references and the site map are skipped for WebSite applications.
            If appTypeExisting <> SharedUtils.ApplicationProjectType.WebSite Then
                ' Recreate the VS2005SolutionFile from the component definition.
                Dim solutionFile As VS2005SolutionFile = VS2005SolutionFile.Instance("")
                Dim mainProjectFile As VS2005ProjectFile = solutionFile.MainProject

                mainProjectFile.UpdateImageReferences()

                ConvertApplications.AddSiteMapToProject()
            End If
        End If

        If Not TestMode Then
            ' Reset this registry setting so files changed since the last migration will
            ' get migrated again. 
            AppInfoSettings.Current.SetOptionValue("RegenerateFilesOlderThan", DateTime.Now.ToBinary(), Nothing, Cdf.Constants.DeviceSizeEnum.Large)
        End If

        ' For any version other than v2_0 the web server is stopped, and with IIS the virtual
        ' directory is removed; this block is not guarded by TestMode.
        If framework <> DesignerSettings.WhichFrameworkVersion.v2_0 Then
            WebServerUtils.WebServerStop()

            ' Remove VD
            If WebServerUtils.UseIIS Then
                WebServerUtils.RemoveVirtualDirectory()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Refreshes shared template files in the application folder. Each file is copied from the
    ''' project template and, where it is markup or code, passed through ReplaceProjectTemplate.
    ''' Code-behind classes move from the old Shared folder to App_Code\Shared by copying to the new
    ''' place and deleting the old copy. Most copies are unconditional; only DateSelector.xml,
    ''' ShowCrystalReport, FvDsHyperLink and the language file are guarded by existence checks.
    ''' </summary>
    Private Sub MigrateCommonApplicationFiles()

        Dim appTemplatePath As String = ApplicationFunctions.GetApplicationProjectTemplatePath() & "\"

        Dim extension As String
        extension = "vb"
        If AppInfoSettings.Current.GetCodeLanguageFromString = CodeLanguage.CSharp Then
            extension = "cs"
        End If

        ' Web site template files
        Dim fromFilePath_1_0 As String
        Dim fromFilePath_2_0 As String
        Dim toFilePath_1_0 As String
        Dim toFilePath_2_0 As String

        ' The 1_0 paths point at the Shared folder and the 2_0 paths at App_Code\Shared, both in
        ' the template and in the application directory.
        fromFilePath_1_0 = appTemplatePath & "Shared\"     '2005 path
        fromFilePath_2_0 = appTemplatePath & "App_Code\Shared\"   'current path

        toFilePath_1_0 = SharedUtils.GetApplicationDirectory() & "\Shared\"
        toFilePath_2_0 = SharedUtils.GetApplicationDirectory() & "\App_Code\Shared\"

        ' -------DateSelector.xml
        Dim fromFile As String = fromFilePath_1_0 & "DateSelector.xml"
        Dim toFile As String = toFilePath_1_0 & "DateSelector.xml"
        If File.Exists(fromFile) Then
            CopyFileEx(fromFile, toFile)
        End If

        ' -------LargeListSelector.aspx
        fromFile = fromFilePath_1_0 & "LargeListSelector.aspx"
        toFile = toFilePath_1_0 & "LargeListSelector.aspx"
        CopyFileEx(fromFile, toFile)
        ReplaceProjectTemplate(toFile)

        ' Appending the extension gives the code-behind name, so LargeListSelector.aspx becomes
        ' LargeListSelector.aspx.vb for a VB application.
        fromFile = fromFile & "." & extension
        toFile = toFile & "." & extension
        CopyFileEx(fromFile, toFile)
        ReplaceProjectTemplate(toFile)

        ' The Controls class file is copied into App_Code\Shared, and any copy of it left in the
        ' old Shared folder is deleted just after.
        fromFile = fromFilePath_2_0 & "LargeListSelector.Controls." & extension
        toFile = toFilePath_2_0 & "LargeListSelector.Controls." & extension
        CopyFileEx(fromFile, toFile)
        ReplaceProjectTemplate(toFile)

        If File.Exists(toFilePath_1_0 & "LargeListSelector.Controls." & extension) Then
            DeleteFile(toFilePath_1_0 & "LargeListSelector.Controls." & extension, True)
        End If

        ' -------ShowCrystalReport.aspx
        fromFile = fromFilePath_1_0 & "ShowCrystalReport.aspx"
        toFile = toFilePath_1_0 & "ShowCrystalReport.aspx"

        If File.Exists(fromFile) Then
            CopyFileEx(fromFile, toFile)
            ReplaceProjectTemplate(toFile)
        End If

        ' Both ShowCrystalReport copies are guarded by the existence of the template's .aspx file.
        fromFile = fromFilePath_1_0 & "ShowCrystalReport.aspx" & "." & extension
        toFile = toFile & "." & extension
        If File.Exists(fromFilePath_1_0 & "ShowCrystalReport.aspx") Then
            CopyFileEx(fromFile, toFile)
            ReplaceProjectTemplate(toFile)
        End If

        ' -------SignIn_Control.ascx
        fromFile = fromFilePath_1_0 & "SignIn_Control.ascx"
        toFile = toFilePath_1_0 & "SignIn_Control.ascx"
        CopyFileEx(fromFile, toFile)
        ReplaceProjectTemplate(toFile)

        fromFile = fromFilePath_1_0 & "SignIn_Control.ascx" & "." & extension
        toFile = toFile & "." & extension
        CopyFileEx(fromFile, toFile)
        ReplaceProjectTemplate(toFile)

        fromFile = fromFilePath_2_0 & "SignIn_Control.Controls." & extension
        toFile = toFilePath_2_0 & "SignIn_Control.Controls." & extension
        CopyFileEx(fromFile, toFile)
        ReplaceProjectTemplate(toFile)

        If File.Exists(toFilePath_1_0 & "SignIn_Control.Controls." & extension) Then
            DeleteFile(toFilePath_1_0 & "SignIn_Control.Controls." & extension, True)
        End If

        ' -------ExportFieldValue.aspx
        fromFile = fromFilePath_1_0 & "ExportFieldValue.aspx"
        toFile = toFilePath_1_0 & "ExportFieldValue.aspx"
        CopyFileEx(fromFile, toFile)
        ReplaceProjectTemplate(toFile)

        fromFile = fromFile & "." & extension
        toFile = toFile & "." & extension
        CopyFileEx(fromFile, toFile)
        ReplaceProjectTemplate(toFile)

        'Language File - SetLanguagePage.xml
        Dim languageFromPath As String = appTemplatePath & "Language\"
        Dim languageToPath As String = SharedUtils.GetApplicationDirectory() & "\Language\"

        fromFile = languageFromPath & "SetLanguagePage.xml"
        toFile = languageToPath & "SetLanguagePage.xml"
        ' isMvExist records whether the application's current language file already has a MenuV
        ' compositor; it is checked by parsing the file as a component definition before the
        ' template copy overwrites it.
        Dim isMvExist As Boolean = False

        'Hack - Fixed the Menu compositor name, because of bug during migration
        If File.Exists(toFile) Then
            Dim language As New StringBuilder(CommonUtils.ReadTextFile(toFile))
            Dim cd As New GalvaVik.Designer.Cdf.ComponentDefinition()
            cd.FromStrXml(language.ToString())
            If cd.IsCompositorExisting("MenuV") Then
                isMvExist = True
            End If
        End If

        ' The language file is replaced only when the application already has one; otherwise
        ' nothing is copied.
        If File.Exists(toFile) Then
            CopyFileEx(fromFile, toFile)
            If Not TestMode Then
                ' If MenuV existed before the copy, the template's Menu compositor is renamed to
                ' MenuV and the file is printed again; if the copied file has no Menu, it stays as
                ' copied. TestMode skips this step.
                If isMvExist Then
                    Dim language As New StringBuilder(CommonUtils.ReadTextFile(toFile))
                    Dim cd As New GalvaVik.Designer.Cdf.ComponentDefinition()
                    cd.FromStrXml(language.ToString())
                    If cd.IsCompositorExisting("Menu") Then
                        cd.RenameCompositor("Menu", "MenuV")
                        cd.PrintToFile(toFile)
                    End If
                End If
            End If
        End If

        ' -------Forbidden.aspx
        fromFile = fromFilePath_1_0 & "Forbidden.aspx"
        toFile = toFilePath_1_0 & "Forbidden.aspx"
        CopyFileEx(fromFile, toFile)


        ' -------ConfigureAddRecord.aspx
        fromFile = fromFilePath_1_0 & "ConfigureAddRecord.aspx"
        toFile = toFilePath_1_0 & "ConfigureAddRecord.aspx"
        CopyFileEx(fromFile, toFile)

        ' -------ConfigureEditRecord.aspx
        fromFile = fromFilePath_1_0 & "ConfigureEditRecord.aspx"
        toFile = toFilePath_1_0 & "ConfigureEditRecord.aspx"
        CopyFileEx(fromFile, toFile)

        ' --------ConfigureSpecialEditRecord.aspx
        fromFile = fromFilePath_1_0 & "ConfigureSpecialEditRecord.aspx"
        toFile = toFilePath_1_0 & "ConfigureSpecialEditRecord.aspx"
        CopyFileEx(fromFile, toFile)

        ' -------ConfigureSpecialViewRecord.aspx
        fromFile = fromFilePath_1_0 & "ConfigureSpecialViewRecord.aspx"
        toFile = toFilePath_1_0 & "ConfigureSpecialViewRecord.aspx"
        CopyFileEx(fromFile, toFile)

        ' -------ConfigureViewRecord.aspx
        fromFile = fromFilePath_1_0 & "ConfigureViewRecord.aspx"
        toFile = toFilePath_1_0 & "ConfigureViewRecord.aspx"
        CopyFileEx(fromFile, toFile)

        ' ------BaseApplicationPage.vb
        fromFile = fromFilePath_2_0 & "BaseApplicationPage." & extension
        toFile = toFilePath_2_0 & "BaseApplicationPage." & extension
        CopyFileEx(fromFile, toFile)
        ReplaceProjectTemplate(toFile)

        toFile = toFilePath_1_0 & "BaseApplicationPage." & extension
        DeleteFile(toFile, True)
        ' ------BaseApplicatonRecordControl.vb
        fromFile = fromFilePath_2_0 & "BaseApplicationRecordControl." & extension
        toFile = toFilePath_2_0 & "BaseApplicationRecordControl." & extension
        CopyFileEx(fromFile, toFile)
        ReplaceProjectTemplate(toFile)

        toFile = toFilePath_1_0 & "BaseApplicationRecordControl." & extension
        DeleteFile(toFile, True)
        ' -------BaseApplicationTableControl.vb
        fromFile = fromFilePath_2_0 & "BaseApplicationTableControl." & extension
        toFile = toFilePath_2_0 & "BaseApplicationTableControl." & extension
        CopyFileEx(fromFile, toFile)
        ReplaceProjectTemplate(toFile)

        toFile = toFilePath_1_0 & "BaseApplicationTableControl." & extension
        DeleteFile(toFile, True)
        ' -------BaseApplicationUserControl.vb
        fromFile = fromFilePath_2_0 & "BaseApplicationUserControl." & extension
        toFile = toFilePath_2_0 & "BaseApplicationUserControl." & extension
        CopyFileEx(fromFile, toFile)
        ReplaceProjectTemplate(toFile)

        toFile = toFilePath_1_0 & "BaseApplicationUserControl." & extension
        DeleteFile(toFile, True)

        'BaseApplicationMenuControl
        fromFile = fromFilePath_2_0 & "BaseApplicationMenuControl." & extension
        toFile = toFilePath_2_0 & "BaseApplicationMenuControl." & extension
        CopyFileEx(fromFile, toFile)
        ReplaceProjectTemplate(toFile)

        toFile = toFilePath_1_0 & "BaseApplicationMenuControl." & extension
        DeleteFile(toFile, True)
        ' -------FvDsHyperLink.vb
        fromFile = fromFilePath_2_0 & "FvDsHyperLink." & extension
        toFile = toFilePath_2_0 & "FvDsHyperLink." & extension

        ' FvDsHyperLink is copied only if the template has it, but the old Shared copy is deleted
        ' either way.
        If File.Exists(fromFile) Then
            CopyFileEx(fromFile, toFile)
            ReplaceProjectTemplate(toFile)
        End If

        toFile = toFilePath_1_0 & "FvDsHyperLink." & extension
        DeleteFile(toFile, True)
        ' -------FvLlsHyperLink.vb
        fromFile = fromFilePath_2_0 & "FvLlsHyperLink." & extension
        toFile = toFilePath_2_0 & "FvLlsHyperLink." & extension
        CopyFileEx(fromFile, toFile)
        ReplaceProjectTemplate(toFile)

        toFile = toFilePath_1_0 & "FvLlsHyperLink." & extension
        DeleteFile(toFile, True)

        'Data.vb File
        fromFile = fromFilePath_2_0 & "Data." & extension
        toFile = toFilePath_2_0 & "Data." & extension
        CopyFileEx(fromFile, toFile)
        ReplaceProjectTemplate(toFile)

        ' Delete Global.asax
        Dim deleteFileName As String = appTemplatePath & "Global.asax"
        ' Both Global.asax and its code-behind, for example Global.asax.cs in a C# application,
        ' are passed to DeleteFile in the application directory.
        Dim deleteFilePath As String = SharedUtils.GetApplicationDirectory() & "\Global.asax"
        DeleteFile(deleteFilePath, True)

        deleteFilePath = SharedUtils.GetApplicationDirectory() & "\Global.asax." & extension
        DeleteFile(deleteFilePath, True)

    End Sub

    ''' <summary>
    ''' Copies Web.Config to Web.Config.back in _appPath, deleting any earlier backup first so the
    ''' backup always holds the latest copy.
    ''' </summary>
    Private Sub BackupWebConfig()
        Dim webConfigPath As String = _appPath & "\Web.Config"
        Dim webConfigBackupPath As String = webConfigPath & ".back"

        DeleteFile(webConfigBackupPath, True)
        CopyFile(webConfigPath, webConfigBackupPath, True)
    End Sub

    ''' <summary>
    ''' Rebuilds Web.Config from the project template. The namespace placeholder is filled in, the
    ''' existing appSettings block is spliced in whole, a ChartImageHandler key is added if missing,
    ''' and the result overwrites the application's file. The method then builds a new settings
    ''' object, restores the pages theme from the old contents and, outside TestMode, the global
    ''' where clause, and saves.
    ''' </summary>
    Private Sub MigrateWebConfigForFWChange()
        ' web.config file for new application
        Dim newWebApplicationTemplateConfigFile As String = ApplicationFunctions.GetApplicationProjectTemplatePath() + "\Web.Config"
        Dim newWebApplicationConfigFileContents As String = CommonUtils.ReadTextFile(newWebApplicationTemplateConfigFile)

        ' existing web.config file for migrated application
        Dim webFilePath As String = _appPath + "\Web.Config"
        Dim webConfigFileContents As String = CommonUtils.ReadTextFile(webFilePath)
        ' The old contents are parsed before the file is overwritten, so the theme can still be
        ' read from them further down.
        Dim webConfigSettingsExisting As New WebConfigSettings(webConfigFileContents)


        'Read global where clause from web.config file
        Dim globalWhereClause As WebConfigDataAccessLayerWhereClauseSection.DataAccessLayerWhereClause = WebConfigSettings.GetWebConfigGlobalSettingsSection()

        ' After every {ProjectNamespace} is replaced, the template's appSettings block is swapped
        ' for the old file's. The length taken is close index minus open index plus 14, the length
        ' of </appSettings>; an open tag at 100 and a close tag at 400 take 314 characters. Both
        ' texts must contain both tags, because a missing tag makes IndexOf return -1 and
        ' Substring throw.
        Dim newWebConfigFileContents As String = newWebApplicationConfigFileContents.Replace("{ProjectNamespace}", ApplicationFunctions.GetApplicationNamespace())

        ' Copy the appSettings section of the old web.config file into the new web.config file.
        newWebConfigFileContents = _
            newWebConfigFileContents.Substring(0, newWebConfigFileContents.IndexOf("<appSettings>", StringComparison.InvariantCulture)) & _
            webConfigFileContents.Substring(webConfigFileContents.IndexOf("<appSettings>", StringComparison.InvariantCulture), webConfigFileContents.IndexOf("</appSettings>", StringComparison.InvariantCulture) - webConfigFileContents.IndexOf("<appSettings>", StringComparison.InvariantCulture) + ("</appSettings>").Length) & _
            newWebConfigFileContents.Substring(newWebConfigFileContents.IndexOf("</appSettings>", StringComparison.InvariantCulture) + ("</appSettings>").Length)

        ' Add ChartImageHandler parameter to appsettings - was not there prior to feature pack 3
        Dim chartImageParam As String = "<add key=""ChartImageHandler"" value=""Storage=file;Timeout=20;Url=../Temp/;"" />"
        ' The match is on the exact element text; when it is absent, the element is inserted just
        ' before the closing </appSettings> tag, making it the last setting.
        If Not newWebConfigFileContents.Contains(chartImageParam) Then
            newWebConfigFileContents = newWebConfigFileContents.Replace("</appSettings>", chartImageParam & "</appSettings>")
        End If

        ' Write out the new web.config file.
        WriteFile(webFilePath, newWebConfigFileContents, False)

        ' Created after WriteFile, so it works on the rewritten file; the theme and where clause
        ' are applied to this object rather than to the text.
        Dim webConfigSettingsNew As New WebConfigSettings(False)

        ' Copy over the theme value
        Dim theme As String = ""
        ' The theme is copied only when pages exists and its theme attribute has a non-blank
        ' value; a missing or whitespace-only theme sets nothing.
        If webConfigSettingsExisting.GetSystemElement("pages") IsNot Nothing AndAlso _
            webConfigSettingsExisting.GetSystemElement("pages").Attributes("theme") IsNot Nothing AndAlso _
            webConfigSettingsExisting.GetSystemElement("pages").Attributes("theme").Value IsNot Nothing AndAlso _
            (webConfigSettingsExisting.GetSystemElement("pages").Attributes("theme").Value.Trim() <> "") Then
            theme = webConfigSettingsExisting.GetSystemElement("pages").Attributes("theme").Value
            webConfigSettingsNew.SetSystemSetting("pages", "theme", theme)
        End If

        ' WriteFile above has already run in both modes; here TestMode only tests the path for
        ' write access and adds it to ReadOnlyFiles when writing is not allowed.
        If TestMode Then
            ' Don't write the file here for TestMode.  This is done once at the end for the telemetry work.
            If Not PageUtils.IsWriteAllowed(webConfigSettingsNew.FilePath, False, False, "saved", False) Then
                ReadOnlyFiles.Add(webConfigSettingsNew.FilePath)
            End If
        Else
            ' Copy the global where clause settings to the new web.config file.
            webConfigSettingsNew.UpdateGlobalWhereClauseSection(globalWhereClause)
            webConfigSettingsNew.Save(False)
        End If

        ShowMigrationMessage(webFilePath)
    End Sub

    ''' <summary>
    ''' Merges into the existing Web.Config the template elements named by each WebConfigTags set,
    ''' leaving elements already present in place. The result is saved to the same path. Each set
    ''' starts at index 1 beneath the two configuration elements; if either document lacks one, the
    ''' indexer yields Nothing and that set adds nothing.
    ''' </summary>
    Private Sub MigrateWebConfig(ByVal ParamArray tagSets() As WebConfigTags)
        ' Must be an ASP.NET1.0 or ASP.NET1.1 application. Add in the 
        ' new web.config pieces without changing the existing entries.
        Dim newTemplateConfigFile As String = ApplicationFunctions.GetApplicationProjectTemplatePath() + "\Web.Config"
        Dim newTemplateConfigFileContents As String = CommonUtils.ReadTextFile(newTemplateConfigFile)

        Dim webFileProjectPath As String = _appPath + "\Web.Config"
        Dim webFileContents As String
        webFileContents = CommonUtils.ReadTextFile(webFileProjectPath)

        Dim newWebConfig As New XmlDocument()
        Dim existingWebConfig As New XmlDocument()
        ' With no resolver, neither document fetches external resources such as DTDs while
        ' loading.
        newWebConfig.XmlResolver = Nothing
        existingWebConfig.XmlResolver = Nothing

        newWebConfig.LoadXml(newTemplateConfigFileContents)
        webFileContents = CommonUtils.ReadTextFile(webFileProjectPath)
        existingWebConfig.LoadXml(webFileContents)

        ' With no tag sets the loop does nothing, and Save below still runs, as it also does in
        ' TestMode, where AddMissingChildNodesToRight returns at once.
        For newIndex As Integer = 0 To tagSets.Count() - 1
            AddMissingChildNodesToRight(newWebConfig.GetElementsByTagName("configuration")(0), _
                existingWebConfig.GetElementsByTagName("configuration")(0), _
                tagSets(newIndex), 1)
        Next

        existingWebConfig.Save(webFileProjectPath)

        ShowMigrationMessage(webFileProjectPath)
    End Sub

    ''' <summary>
    ''' Walks one level of a tag path per call. Index picks, from configTags, the element name and
    ''' optional name or key value that template children must have. A template child matching an
    ''' existing child on both leads one level deeper. One with no match that still fits the tag at
    ''' this index is imported into the existing document, placed by InsertBeforeTag or
    ''' InsertAfterTag.
    ''' </summary>
    Private Sub AddMissingChildNodesToRight(ByVal leftRootNode As XmlNode, ByVal rightRootNode As XmlNode, ByVal configTags As WebConfigTags, ByVal index As Integer)
        ' Don't do anything if this is testmode or if we have processed all of the tags.
        If TestMode Then
            Return
        End If
        ' Index equal to Count means every tag level has been handled, so deeper children are not
        ' compared.
        If (index >= configTags.Count) Then
            ' This shouldn't happen.
            Return
        End If

        If leftRootNode Is Nothing Then
            ' Nothing to do if there is nothing in the left node.
            Return
        End If
        If rightRootNode Is Nothing Then
            ' Nothing to do if there is no place to put it in the right.
            Return
        End If

        ' Children are copied into lists so the loops iterate a fixed snapshot while rightRootNode
        ' gains imported nodes.
        Dim leftNodeList As New List(Of XmlNode)
        Dim rightNodeList As New List(Of XmlNode)
        Dim leftNode As XmlNode
        Dim rightNode As XmlNode

        For Each leftNode In leftRootNode.ChildNodes
            leftNodeList.Add(leftNode)
        Next
        For Each rightNode In rightRootNode.ChildNodes
            rightNodeList.Add(rightNode)
        Next

        For Each leftNode In leftNodeList
            Dim foundMatch As Boolean = False
            ' A node's identity is its name attribute, or key when there is no name, as in <add
            ' key="ChartImageHandler" .../>; comments and text nodes have no attributes and keep
            ' Nothing.
            Dim leftNodeNameAttribute As XmlNode = Nothing
            If Not leftNode.Attributes Is Nothing Then
                leftNodeNameAttribute = leftNode.Attributes.GetNamedItem("name")
                If leftNodeNameAttribute Is Nothing Then
                    leftNodeNameAttribute = leftNode.Attributes.GetNamedItem("key")
                End If
            End If

            For Each rightNode In rightNodeList
                ' Element names are compared case-insensitively between the two documents, and
                ' only children whose name is the tag at this index take part; others are neither
                ' descended into nor imported.
                If rightNode.Name.ToLower() = leftNode.Name.ToLower() AndAlso _
                    configTags(index) = leftNode.Name Then

                    Dim rightNodeNameAttribute As XmlNode = Nothing
                    If Not rightNode.Attributes Is Nothing Then
                        rightNodeNameAttribute = rightNode.Attributes.GetNamedItem("name")
                        If rightNodeNameAttribute Is Nothing Then
                            rightNodeNameAttribute = rightNode.Attributes.GetNamedItem("key")
                        End If
                    End If

                    ' Nodes match when neither has a name or key, or when both have the same
                    ' value, ignoring case, and that value equals NameAttribute(index). With
                    ' configTags(1) as system.web and an empty NameAttribute, both system.web
                    ' elements lack name and key, so the call recurses at index 2 inside them.
                    If leftNodeNameAttribute Is Nothing AndAlso _
                        rightNodeNameAttribute Is Nothing Then
                        foundMatch = True
                    ElseIf leftNodeNameAttribute IsNot Nothing AndAlso _
                        rightNodeNameAttribute IsNot Nothing AndAlso _
                        leftNodeNameAttribute.Value.ToLower() = rightNodeNameAttribute.Value.ToLower() AndAlso _
                        configTags.NameAttribute(index).ToLower() = leftNodeNameAttribute.Value.ToLower() Then
                        foundMatch = True
                    End If

                    If foundMatch Then
                        AddMissingChildNodesToRight(leftNode, rightNode, configTags, index + 1)
                        Exit For
                    End If
                End If
            Next

            If Not foundMatch Then
                ' Template comments are never copied into the existing file.
                If leftNode.NodeType = XmlNodeType.Comment Then
                    ' leave this node out,   these are only useful to developers so they know how many
                    ' old nodes were overridden.
                Else
                    Dim foundPossibleMatch As Boolean = False
                    ' An unmatched template node is imported only when it is the tag at this index
                    ' and its name or key agrees with NameAttribute(index); a node with neither
                    ' needs an empty NameAttribute.
                    If configTags(index) = leftNode.Name Then
                        If leftNodeNameAttribute Is Nothing Then
                            If configTags.NameAttribute(index) = "" Then
                                foundPossibleMatch = True
                            End If
                        Else
                            If configTags.NameAttribute(index).ToLower() = leftNodeNameAttribute.Value.ToLower() Then
                                foundPossibleMatch = True
                            End If
                        End If
                    End If

                    If foundPossibleMatch Then
                        ' There is an item that could be copied over.
                        Dim importedNode As System.Xml.XmlNode = rightRootNode.OwnerDocument.ImportNode(leftNode, True)
                        If configTags.InsertBeforeTag(index) <> "" Then
                            Dim insertBeforeNode As XmlNode = Nothing
                            For Each rightNode In rightRootNode.ChildNodes
                                If rightNode.Name.ToLower() = configTags.InsertBeforeTag(index).ToLower() Then
                                    insertBeforeNode = rightNode
                                    Exit For
                                End If
                            Next

                            ' If no child has the InsertBeforeTag name, insertBeforeNode stays
                            ' Nothing and InsertBefore appends the node at the end.
                            rightRootNode.InsertBefore(importedNode, insertBeforeNode)
                        ElseIf configTags.InsertAfterTag(index) <> "" Then
                            Dim insertAfterNode As System.Xml.XmlNode = Nothing
                            For Each rightNode In rightRootNode.ChildNodes
                                If rightNode.Name.ToLower() = configTags.InsertAfterTag(index).ToLower() Then
                                    insertAfterNode = rightNode
                                    Exit For
                                End If
                            Next

                            ' If no child has the InsertAfterTag name, insertAfterNode stays
                            ' Nothing and InsertAfter places the node first among the children.
                            rightRootNode.InsertAfter(importedNode, insertAfterNode)
                        Else
                            ' With neither placement tag set, the imported node goes after all
                            ' existing children.
                            rightRootNode.AppendChild(importedNode)
                        End If
                    End If
                End If
            End If
        Next
    End Sub

#End Region

End Class
End Namespace
