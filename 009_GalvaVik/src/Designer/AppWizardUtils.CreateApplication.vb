' Sets up a new designer application or applies changed project properties to an open one, and
' supplies the helpers that step needs. It copies default report templates, writes the
' application's settings, web-config theme and culture, builds the shared button and pagination
' components, and prepares table definitions. CreateApplication is the central path; it is reached
' directly or through the UpdateApplication delegate, whose wrapper signals an AutoResetEvent when
' it finishes. In both modes it ends by storing the framework, culture, compiler and generation
' options and saving the app settings once. The report-copy functions share a test mode that
' copies nothing and returns the target paths that could not be written. ProcessTables gathers
' connections, keyed case-insensitively, and related child tables, then hands them to the schema
' manager.
Imports System.Collections.Generic
Imports System.Data.OleDb
Imports System.IO
Imports System.Reflection
Imports GalvaVik.Designer
Imports GalvaVik.Designer.Globalization
Imports GalvaVik.Designer.SchemaManagement
Imports System.Xml
Imports System.Text
Imports GalvaVik.Designer.ImlParser
Imports GalvaVik.Designer.Cdf.Constants
Imports BaseClasses.Utils
Imports BaseClasses.Data
Imports XmlTableDefinition = GalvaVik.Designer.SchemaManagement.XmlTableDefinition
Imports ForeignKey = GalvaVik.Designer.SchemaManagement.ForeignKey
Imports BaseClasses.Properties
Imports BaseClasses.Data.SqlProvider
Imports System.Management
Imports GalvaVik.Designer.Cdf
Imports System.Configuration
Imports GalvaVik.DesignerUI
Imports GalvaVik.DesignerUI.Main
Imports GalvaVik.DesignerUI.PageBuilder
Imports BaseClasses.Web
Imports BaseClasses
Imports BaseClasses.Configuration
Imports GalvaVik.DesignerUI.PageBuilder.MessageBoxPresetButtons
Imports GalvaVik.DesignerUI.PageBuilder.Defaults
Imports System.Text.RegularExpressions
Imports System.Windows.Forms

Namespace Designer
Partial Friend Class AppWizardUtils

#Region "Default Reports"
    ''' <summary>
    ''' Copies the theme's WordReport.word into the application's Reports folder, or in test mode
    ''' only checks that the target could be written. Work is done only when the theme file exists
    ''' and either the target is absent or overwriteFiles is True. The returned list holds only
    ''' targets that failed the write check, so it is always empty outside test mode.
    ''' </summary>
    Friend Shared Function CopyThemeWordReportDefaultsFile(ByVal applicationSourcePath As String, ByVal themeName As String, _
        ByVal overwriteFiles As Boolean, Optional ByVal testMode As Boolean = False) As List(Of String)

        Dim problemFilesList As New List(Of String)
        Dim framework As DesignerSettings.WhichFrameworkVersion = AppInfoSettings.Current.GetFrameworkFromString()
        Dim themeReportLocationPath As String = SharedUtils.GetDesignThemesPath(themeName, "WordReport.word")
        ' Paths are joined by plain concatenation, for example "C:\App" gives
        ' "C:\App\Reports\WordReport.word".
        Dim applicationReportDirectoryPath As String = applicationSourcePath + "\Reports"
        Dim applicationReportFilePath As String = applicationReportDirectoryPath & "\WordReport.word"

        ' The Reports folder is created even in test mode, so the write check and the copy both
        ' have a directory to target.
        If Not Directory.Exists(applicationReportDirectoryPath) Then Directory.CreateDirectory(applicationReportDirectoryPath)

        If File.Exists(themeReportLocationPath) Then
            If (Not File.Exists(applicationReportFilePath) OrElse overwriteFiles) Then
                ' In test mode nothing is copied. IsWriteAllowed is called with its warning flag
                ' False, and a refused target is recorded for the caller.
                If testMode Then
                    If Not PageUtils.IsWriteAllowed(applicationReportFilePath, False, False, "saved", False) Then
                        problemFilesList.Add(applicationReportFilePath)
                    End If
                Else
                    PageUtils.CopyFileConditionally(themeReportLocationPath, applicationReportFilePath, True, False)
                    ' The read-only flag on the copy is cleared so the application's report is
                    ' left writable.
                    FileUtils.SetFileReadOnly(applicationReportFilePath, False)
                End If
            End If
        End If

        Return problemFilesList

    End Function

    ''' <summary>
    ''' Copies the PDF report templates for a culture and for its bare language from
    ''' ProjectTemplates\Reports into the application's Reports folder. It never replaces an
    ''' application file that already exists. In test mode nothing is copied, and the targets that
    ''' would be refused are returned. showWarnings goes to the write check and the copy, and its
    ''' negation is passed as the copy's third argument.
    ''' </summary>
    Friend Shared Function CopyCulturalReportDefaultsFiles(ByVal cultureAbb As String, Optional ByVal testMode As Boolean = False, Optional ByVal showWarnings As Boolean = False) As List(Of String)

        Dim problemFileList As New List(Of String)
        Dim isAnyCopied As Boolean = False
        ' Removes every hyphen and the word characters after it, so "en-US" becomes "en" and
        ' "zh-Hans-CN" becomes "zh". A culture with no hyphen, such as "en", stays as it is, and
        ' both file names then become PDF.en.report.
        Dim language As String = System.Text.RegularExpressions.Regex.Replace(cultureAbb, "-\w*", "")
        Dim reportsDirectoryPath As String = SharedUtils.GetApplicationPath("Reports", "", "")
        Dim applicationReportFilePath As String = SharedUtils.GetApplicationPath("Reports", "PDF." & cultureAbb & ".report", "")
        Dim applicationLanguageReportFilePath As String = SharedUtils.GetApplicationPath("Reports", "PDF." & language & ".report", "")
        Dim cultureAppReportFilePath As String = SharedUtils.GetCombinedPath("ProjectTemplates", "Reports", "PDF." & cultureAbb & ".report")
        Dim languageAppReportFilePath As String = SharedUtils.GetCombinedPath("ProjectTemplates", "Reports", "PDF." & language & ".report")

        ' Create the reports directory if it doesn't exist
        If Not Directory.Exists(reportsDirectoryPath) Then Directory.CreateDirectory(reportsDirectoryPath)

        ' Copy the culture-specific pdf report template
        If Not (File.Exists(cultureAppReportFilePath) And Not File.Exists(applicationReportFilePath)) = False Then
            ' Not binds more loosely than =, so the condition above reads Not ((a And Not b) =
            ' False). That is simply: the culture template exists and the application copy does
            ' not.
            If testMode Then
                If Not PageUtils.IsWriteAllowed(applicationReportFilePath, False, showWarnings, "saved", False) Then
                    problemFileList.Add(applicationReportFilePath)
                End If
            Else
                ' The read-only flag is cleared only when CopyFileConditionally reports a copy, so
                ' a declined or failed copy leaves the target untouched.
                If PageUtils.CopyFileConditionally(cultureAppReportFilePath, applicationReportFilePath, Not showWarnings, showWarnings) Then
                    FileUtils.SetFileReadOnly(applicationReportFilePath, False)
                    isAnyCopied = True
                End If
            End If
        End If

        ' Copy the language-specific pdf report template
        If Not (File.Exists(languageAppReportFilePath) And Not File.Exists(applicationLanguageReportFilePath)) = False Then
            ' The language-only template follows the same rule. For a culture like "en", the first
            ' block has already copied PDF.en.report outside test mode, so this check finds it
            ' present and skips it.
            If testMode Then
                If Not PageUtils.IsWriteAllowed(applicationLanguageReportFilePath, False, showWarnings, "saved", False) Then
                    problemFileList.Add(applicationLanguageReportFilePath)
                End If
            Else
                If PageUtils.CopyFileConditionally(languageAppReportFilePath, applicationLanguageReportFilePath, Not showWarnings, showWarnings) Then
                    FileUtils.SetFileReadOnly(applicationLanguageReportFilePath, False)
                    isAnyCopied = True
                End If
            End If
        End If

        ' Only write-check failures are returned; a copy that fails outside test mode is not
        ' listed.
        Return problemFileList
    End Function

    ''' <summary>
    ''' Word-report counterpart of CopyCulturalReportDefaultsFiles. It copies
    ''' WordReport.&lt;culture&gt;.word and WordReport.&lt;language&gt;.word from
    ''' ProjectTemplates\Reports into the application's Reports folder, only when the template
    ''' exists and the target does not. Test mode and warning flags behave the same way.
    ''' </summary>
    Friend Shared Function CopyCulturalWordReportDefaultsFiles(ByVal cultureAbb As String, Optional ByVal testMode As Boolean = False, Optional ByVal showWarnings As Boolean = False) As List(Of String)

        Dim problemFileList As New List(Of String)
        Dim isAnyCopied As Boolean = False
        Dim language As String = System.Text.RegularExpressions.Regex.Replace(cultureAbb, "-\w*", "")
        ' For "fr-CA" these names are WordReport.fr-CA.word and WordReport.fr.word.
        Dim cultureDefaultReportFileName As String = "WordReport." & cultureAbb & ".word"
        Dim languageDefaultReportFileName As String = "WordReport." & language & ".word"
        Dim cultureDefaultReportFilePath As String = SharedUtils.GetCombinedPath("ProjectTemplates", "Reports", cultureDefaultReportFileName)
        Dim languageDefaultReportFilePath As String = SharedUtils.GetCombinedPath("ProjectTemplates", "Reports", languageDefaultReportFileName)
        Dim reportsDirectoryPath As String = SharedUtils.GetApplicationPath("Reports", "", "")
        Dim applicationReportFilePath As String = SharedUtils.GetApplicationPath("Reports", cultureDefaultReportFileName, "")
        Dim applicationLanguageReportFilePath As String = SharedUtils.GetApplicationPath("Reports", languageDefaultReportFileName, "")

        ' Create the reports directory if it doesn't exist
        If Not Directory.Exists(reportsDirectoryPath) Then Directory.CreateDirectory(reportsDirectoryPath)

        ' Copy the culture-specific word report template
        If (File.Exists(cultureDefaultReportFilePath) And Not File.Exists(applicationReportFilePath)) = True Then
            ' The condition above compares the And result to True, which gives the same rule as
            ' the PDF version: copy only an existing template to an absent target.
            If testMode = True Then
                If Not PageUtils.IsWriteAllowed(applicationReportFilePath, False, showWarnings, "saved", False) Then
                    problemFileList.Add(applicationReportFilePath)
                End If
            ElseIf PageUtils.CopyFileConditionally(cultureDefaultReportFilePath, applicationReportFilePath, Not showWarnings, showWarnings) Then
                FileUtils.SetFileReadOnly(applicationReportFilePath, False)
                isAnyCopied = True
            End If
        End If

        ' Copy the language-specific word report template
        If (File.Exists(languageDefaultReportFilePath) And Not File.Exists(applicationLanguageReportFilePath)) = True Then
            ' ElseIf folds the copy into the test-mode chain, so the read-only flag is cleared
            ' only after a copy that reported success.
            If testMode Then
                If Not PageUtils.IsWriteAllowed(applicationLanguageReportFilePath, False, showWarnings, "saved", False) Then
                    problemFileList.Add(applicationLanguageReportFilePath)
                End If
            ElseIf PageUtils.CopyFileConditionally(languageDefaultReportFilePath, applicationLanguageReportFilePath, Not showWarnings, showWarnings) Then
                FileUtils.SetFileReadOnly(applicationLanguageReportFilePath, False)
                isAnyCopied = True
            End If
        End If

        ' As in the PDF version, the list holds only paths refused during test mode.
        Return problemFileList
    End Function
#End Region 'Default Reports

    ''' <summary>
    ''' Exposes UpdateApplicationSub as an UpdateApplicationDelegate so it can be invoked through
    ''' the delegate. The AutoResetEvent it takes lets the caller wait for completion.
    ''' </summary>
    Friend Shared ReadOnly Property UpdateApplication() As UpdateApplicationDelegate
        Get
            Return AddressOf UpdateApplicationSub
        End Get
    End Property

    ''' <summary>
    ''' Forwards every argument to CreateApplication, moving vsForSolutionFile, aiSettings and
    ''' spType into that method's parameter order. The Finally signals done whether creation
    ''' succeeds or throws, so a thread blocked on the event is always released while the exception
    ''' still reaches this sub's caller.
    ''' </summary>
    Friend Shared Sub UpdateApplicationSub(ByVal isEditMode As Boolean, ByVal appShortName As String, ByVal appNameSpace As String, _
                            ByVal appDir As String, ByVal applicationType As String, ByVal appVirtualDir As String, ByVal appCodeLang As CodeLanguage, _
                            ByVal appTheme As String, _
                            ByVal formatting As String, ByVal messages As String, ByVal isRightToLeftLanguage As Boolean, _
                            ByVal frameworkVersion As DesignerSettings.WhichFrameworkVersion, _
                            ByVal compiler As DesignerSettings.WhichCompilerValue, _
                            ByVal generateStoredProcedures As Boolean, _
                            ByVal generateEntityFramework As Boolean, _
                            ByVal multiLingual As Boolean, _
                            ByVal selectedLanguages As ArrayList, _
                            ByRef done As System.Threading.AutoResetEvent, _
                            ByVal aiSettings As AppInfoSettings, ByVal spType As String, ByVal vsForSolutionFile As String)

        Try
            CreateApplication(isEditMode, appShortName, appNameSpace, _
                            appDir, applicationType, appVirtualDir, appCodeLang, appTheme, _
                            formatting, messages, isRightToLeftLanguage, frameworkVersion, _
                            compiler, generateStoredProcedures, generateEntityFramework, multiLingual, selectedLanguages, vsForSolutionFile, aiSettings, spType)

        Catch ex As Exception
            Throw ex
        Finally
            done.Set()
        End Try
    End Sub

    ''' <summary>
    ''' Creates a new application when isEditMode is False, or applies changed project properties to
    ''' the open application when it is True. Creating makes the folder, app-info file and project
    ''' files, opens the application, writes the theme and URL-encryption settings to the web config
    ''' and builds the shared components. Editing renames the virtual directory, rewrites the theme
    ''' direction when it changed and copies REST files when that setting changed. Both paths then
    ''' store and save the remaining options.
    ''' </summary>
    Friend Shared Sub CreateApplication(ByVal isEditMode As Boolean, ByVal appShortName As String, ByVal appNameSpace As String, _
                            ByVal appDir As String, ByVal applicationType As String, ByVal appVirtualDir As String, ByVal appCodeLang As CodeLanguage, _
                            ByVal appTheme As String, _
                            ByVal formatting As String, ByVal messages As String, ByVal isRightToLeftLanguage As Boolean, _
                            ByVal frameworkVersion As DesignerSettings.WhichFrameworkVersion, _
                            ByVal compiler As DesignerSettings.WhichCompilerValue, _
                            ByVal generateStoredProcedures As Boolean, _
                            ByVal generateEntityFramework As Boolean, _
                            ByVal multiLingual As Boolean, _
                            ByVal selectedLanguages As ArrayList, _
                            ByVal vsForSolutionFile As String, _
                            Optional ByVal aiSettings As AppInfoSettings = Nothing, _
                            Optional ByVal spType As String = "")

        ' Stays True unless the Catch runs. The Finally then blanks the four session entries so a
        ' failed run leaves no half-set application identity, in edit mode as well as create mode.
        Dim keepAppInfo As Boolean = True

        Try
            ' These settings are written before either branch, so both creating and editing run
            ' with the new code language and application type.
            DesignerSettings.Current.CodeLanguage = appCodeLang
            DesignerSettings.Current.ApplicationType = SharedUtils.GetAppTypeNum(applicationType)
            If Not String.IsNullOrEmpty(spType) Then
                'Setting this info here because we are opening the application by directory which requires this info
                DesignerSettings.Current.SharePointType = SharedUtils.GetSPTypeNum(spType)
                AppInfoSettings.Current.SetOptionValue(DesignerSettings.OptionSharePointType, spType)
            End If

            AppInfoSettings.Current.SetOptionValue(DesignerSettings.OptionCodeLanguage, appCodeLang)
            AppInfoSettings.Current.SetOptionValue(DesignerSettings.OptionApplicationType, applicationType)
            ' appDir goes into session right after the folder is created, and the name, virtual
            ' directory and namespace right after the app-info file. The Finally clears all four
            ' if a later step fails.
            If Not isEditMode Then
                CreateAppDirectory(appDir, appShortName)
                SessionState.Item("AppDirectory") = appDir

                CreateOrUpdateAppInfoFile(isEditMode, appShortName, appNameSpace, _
                                                        applicationType, appDir, appVirtualDir, appTheme, spType, aiSettings)

                SessionState.Item("AppShortName") = appShortName
                SessionState.Item("AppVirtualDirectory") = appVirtualDir
                SessionState.Item("AppNamespace") = appNameSpace
                Dim applicationProjType As SharedUtils.ApplicationProjectType = SharedUtils.GetAppTypeNum(applicationType)
                ' The SharePoint type defaults to SP2007 when spType is empty; the value is only
                ' passed on to the template copy.
                Dim appSharePointType As SharedUtils.SharePointType = SharedUtils.SharePointType.SP2007
                If Not String.IsNullOrEmpty(spType) Then
                    appSharePointType = SharedUtils.GetSPTypeNum(spType)
                End If

                ' The framework version is stored here in enum form before the templates are
                ' copied. After the branch it is overwritten with its string form.
                AppInfoSettings.Current.SetOptionValue(DesignerSettings.OptionFrameworkVersion, frameworkVersion)
                AppInfoSettings.Current.SetOptionValue(DesignerSettings.OptionSolutionFileValue, vsForSolutionFile)
                ' The Visual Studio version used for the templates is derived from the framework
                ' version.
                CopyProjectTemplateFiles(appShortName, appNameSpace, appDir, appCodeLang, applicationProjType, appSharePointType, ProjectUtils.GetVisualStudioVersion(frameworkVersion), generateEntityFramework, vsForSolutionFile)

                ' Update the BaseClasses information
                ApplicationFunctions.OpenApplicationByDirectory(appDir, True)
                Dim config As New WebConfigSettings(False)
                ' A multi-color theme needs at least one color subtheme; a missing or empty color
                ' list aborts creation.
                If SharedUtils.IsCameleonTheme(appTheme) Then
                    Dim colorList As List(Of String) = SharedUtils.GetCameleonThemeColors(appTheme)
                    If colorList Is Nothing OrElse colorList.Count = 0 Then
                        Throw New Exception("Multi-color theme does not have color subthemes.")
                    End If
                    ' A config theme that is already one of the colors is kept, and the GoTo skips
                    ' both writes but not the steps after the label. Otherwise the designer's
                    ' selected color is used when it is listed, else the first color. Example with
                    ' colors Blue and Green: config Green keeps Green; config Red with selection
                    ' Green writes Green; config Red with no valid selection writes Blue.
                    Dim configTheme As String = config.GetSystemSetting("pages", "theme")
                    If Not String.IsNullOrEmpty(configTheme) AndAlso colorList.Contains(configTheme) Then
                        GoTo afterSettingTheme
                    End If
                    Dim selectedColor As String = DesignerSettings.Current.CameleonSelectedColor
                    If Not String.IsNullOrEmpty(selectedColor) AndAlso colorList.Contains(selectedColor) Then
                        config.SetSystemSetting("pages", "theme", selectedColor)
                    Else
                        config.SetSystemSetting("pages", "theme", colorList(0))
                    End If
                Else
                    ' A single-color theme name is written directly as the pages theme.
                    config.SetSystemSetting("pages", "theme", appTheme)
                End If
afterSettingTheme:


                ' aiSettings is read here without a Nothing check, so the create path needs it
                ' supplied even though it is optional. The encryption option comes from the
                ' Security subsection of the general options, and Save persists it together with
                ' the theme.
                config.SetAppSetting(ApplicationSettings.ConfigurationKey.URLParametersEncrypted, CStr(aiSettings.GetOptionString(DesignerSettings.OptionEncryptURL, DesignerSettings.SectionGeneralAppOptions + "/Security")))
                config.Save(False)
                ' Copy the reusable components
                CopyAndBindCommonComponents()
            Else ' Editing Properties from the Project Properties dialog
                ' Must change in all base info files
                ProjectUtils.UpdateVirtualDirectoryNameInDeploymentInstaller(CStr(SessionState.Item("AppVirtualDirectory")), appVirtualDir)
                ' The call above reads the old virtual directory from session before it is
                ' replaced here, so the installer can swap the old name for the new one.
                SessionState.Item("AppVirtualDirectory") = appVirtualDir

                ' The app-info file is rewritten with the edited values before any theme work
                ' begins.
                CreateOrUpdateAppInfoFile( _
                    isEditMode, appShortName, appNameSpace, _
                    applicationType, appDir, appVirtualDir, appTheme, spType, aiSettings)

                ' A multi-color theme is checked color by color; a single theme becomes a one-item
                ' list.
                Dim appThemeList As New List(Of String)
                Dim isApplicationCameleonTheme As Boolean = SharedUtils.IsCameleonTheme(appTheme)
                If isApplicationCameleonTheme Then
                    appThemeList = SharedUtils.GetCameleonThemeColors(appTheme)
                Else
                    appThemeList.Add(appTheme)
                End If
                ' If any theme or color lacks BaseStyles.css in the application's style folder,
                ' the direction is not touched at all. The loop stops at the first missing file.
                Dim appStylesExist As Boolean = True
                For Each themeOrColor As String In appThemeList
                    Dim baseStylesFilePath As String = Path.Combine(SharedUtils.GetApplicationCurrentStyleDirectory(themeOrColor, False), "BaseStyles.css")
                    If Not File.Exists(baseStylesFilePath) Then
                        appStylesExist = False
                        Exit For
                    End If
                Next

                If appStylesExist Then
                    ' Determine if the app theme's language direction has changed.
                    If SharedUtils.IsAppThemeRightToLeft(appDir, Nothing) <> isRightToLeftLanguage Then

                        ' This block runs only when the stored theme direction differs from the
                        ' requested one. Third-party styles are recorded under the current
                        ' direction before SetupAppThemeDirection rewrites the style files, and
                        ' they are added back for the new direction afterwards.
                        Dim currentThirdPartyStyles As New ArrayList
                        ApplicationFunctions.RememberThirdPartyControls(currentThirdPartyStyles, _
                                appTheme, SharedUtils.IsAppThemeRightToLeft(appDir))

                        Dim readOnlyFiles As List(Of String)
                        ' The first pass follows the user's read-only preference: when overwriting
                        ' is not allowed, read-only files are kept and returned instead of being
                        ' replaced.
                        Dim keepReadOnlyFiles As Boolean = Not MainForm.Instance.CanOverwriteReadOnlyFiles
                        readOnlyFiles = SetupAppThemeDirection(appDir, appTheme, isRightToLeftLanguage, keepReadOnlyFiles, False)
                        ' The default is Yes. When no read-only file blocks the change the dialog
                        ' is skipped, and with keepReadOnlyFiles set the second pass below still
                        ' runs.
                        Dim filesOverwrite As DialogResult = DialogResult.Yes
                        If Not readOnlyFiles Is Nothing AndAlso readOnlyFiles.Count > 0 Then
                            Dim warningString() As String = PageUtils.GetTextForThemeChangeWarning(appTheme)
                            Dim buttons() As String = {STR_Overwrite, STR_Default, STR_Cancel}
                            ' Duplicates are removed and the list is sorted before it is shown in
                            ' the overwrite dialog, which offers Overwrite, Default and Cancel.
                            PageUtils.EliminateDuplicatesAndSort(readOnlyFiles)

                            Dim overwriteButtons As New ButtonsForOverwriteMessageBox(buttons)
                            Dim styleOverwriteBox As New OverwriteMessageBox(warningString(0), warningString(1), readOnlyFiles, "Unable to Change Page Style", overwriteButtons)
                            filesOverwrite = styleOverwriteBox.ShowDialog()
                        End If

                        ' The answer matters only when the first pass kept read-only files. Cancel
                        ' throws a message that the Catch recognises and rethrows unwrapped. Yes
                        ' runs a second pass with keepReadOnlyFiles False to overwrite the files.
                        ' Any other result leaves them as they are.
                        If keepReadOnlyFiles Then
                            Select Case filesOverwrite
                                Case System.Windows.Forms.DialogResult.Cancel
                                    Throw New Exception("Unable to change application code language.")
                                Case System.Windows.Forms.DialogResult.Yes
                                    ' If we successfully overwrote all files and changed the direction,
                                    ' we don't need to add the third party styles.
                                    SetupAppThemeDirection(appDir, appTheme, isRightToLeftLanguage, False, False)
                            End Select
                        End If

                        ' The remembered third-party styles are applied for the new direction
                        ' after every outcome above except Cancel.
                        ApplicationFunctions.AddNewThirdPartyStyles(currentThirdPartyStyles, _
                            appTheme, isRightToLeftLanguage)

                        ' If we changed the language direction of the App, its pages' style attributes will be different.  Therefore the pages need to be
                        ' saved by kicking the Live Preview to a different port and refreshing the page.
                        If (Not WebServerUtils.UseIIS() AndAlso WebServerUtils.IsWebserverRunning()) Then
                            'This will force the system to start a new web server using newly built pages.
                            MainForm.Instance.PortNumber = "-1"
                            ' A known development-server process is stopped, and any error from
                            ' doing so is ignored. The stored id is reset to -1 whether or not the
                            ' stop worked.
                            If (MainForm.Instance.WebServerProcessId <> -1) Then
                                Try
                                    REM https://support.microsoft.com/kb/2494100
                                    Dim srvprocess As Process = Process.GetProcessById(MainForm.Instance.WebServerProcessId)
                                    WebServerUtils.FrameworkWebserverStop(MainForm.Instance.WebServerProcessId)
                                Catch ex As Exception
                                End Try
                                'If the process is already closed from end task and you also close the studio subsequently
                                'it overwrites the portnumber with Webserver process id and when webserver processid is used
                                'while stopping the process,none of the Iis process will be stopped because it uses Port 0 to stop
                                MainForm.Instance.WebServerProcessId = -1
                            End If
                        ElseIf WebServerUtils.UseIIS() Then
                            ' With IIS the server is not restarted here; a message tells the user
                            ' how to see the changed direction instead.
                            MessageBox.Show("Your application's language direction has been changed.  Please perform one of these actions to reflect this change in the Live Preview window." & ControlChars.NewLine & ControlChars.NewLine & "1.  Run your application in a separate browser (Build, Run Application...) and press Ctrl-F5 to refresh the Microsoft IIS cache." & ControlChars.NewLine & "2.  Switch to the Development Server (Build, Run using Development Server).", "Change Language Direction", MessageBoxButtons.OK, MessageBoxIcon.Information)
                        End If
                    End If
                End If
                ' REST files are copied only when the application's REST setting differs from the
                ' one in the current ApplicationSettings.
                Dim restfulValue As Boolean = ApplicationFunctions.GetRestfulEnabled()
                If ApplicationSettings.Current.RestfulEnabled <> restfulValue Then
                    ProjectUtils.CopyFilesForRestful(DesignerSettings.Current.ApplicationType, appCodeLang)
                End If
            End If

            ' Set frameworkVersion option
            AppInfoSettings.Current.SetOptionValue(DesignerSettings.OptionFrameworkVersion, DesignerSettings.GetFrameworkString(frameworkVersion))
            ' Both modes reach this point. The framework option is stored in string form,
            ' replacing the enum value written on the create path, and is mirrored into the
            ' designer settings.
            DesignerSettings.Current.FrameworkVersion = frameworkVersion

            AppInfoSettings.Current.SetOptionValue(DesignerSettings.OptionSolutionFileValue, vsForSolutionFile)
            ' Culture and language choices are applied through the ResxManager, and its
            ' SelectedLanguages is cleared afterwards. Header XML languages are updated only after
            ' that.
            UpdateCulture(formatting, messages, multiLingual, selectedLanguages, ResxManager.Instance)
            ResxManager.Instance.SelectedLanguages = Nothing

            UpdateHeaderXMLLanguages()

            ' Each option is written both to the app-info options and to the live designer
            ' settings. SaveAppSettings then persists all of them in one write.
            AppInfoSettings.Current.SetOptionValue(DesignerSettings.OptionCompilerValue, DesignerSettings.GetCompilerString(compiler))
            DesignerSettings.Current.CompilerValue = compiler
            AppInfoSettings.Current.SetOptionValue(DesignerSettings.OptionGenerateStoredProcedures, generateStoredProcedures)
            DesignerSettings.Current.GenerateStoredProcedures = generateStoredProcedures
            AppInfoSettings.Current.SetOptionValue(DesignerSettings.OptionGenerateEntityFramework, generateEntityFramework)
            DesignerSettings.Current.GenerateEntityFramework = generateEntityFramework
            AppInfoSettings.Current.SaveAppSettings()

            ' When the design tab is showing, its tree is refreshed at once; otherwise the page is
            ' marked dirty so it is rebuilt when next opened.
            If Not MainForm.Instance.objMainTabControl Is Nothing Then
                If MainForm.Instance.objMainTabControl.GetSelectedTab Is MainForm.Instance.objMainTabControl.tabPageDesignAndPreview Then
                    MainForm.Instance.CurrentDesignAndPreviewPage.RefreshTree(False, True)
                Else
                    ' Put the settings page into a dirty state.  We'll want to regenerate images when the Live Preview Page is accessed.
                    DesignAndPreviewPage.IsDirty = True
                End If
            End If

        Catch ex As Exception
            ' A cancelled style overwrite is rethrown unchanged. Because that check comes before
            ' keepAppInfo = False, a cancel leaves the session entries intact. Any other error is
            ' wrapped with a create- or update-specific message and triggers the session reset in
            ' the Finally.
            Dim readableError As String
            If ex.Message = "Unable to change application code language." Then
                Throw ex
            End If
            If isEditMode Then
                readableError = "Failed to update the application. The error was " & ex.Message
            Else
                readableError = "Failed to create the application. " & ex.Message
            End If


            keepAppInfo = False
            Throw New ApplicationException(readableError)
        Finally
            If Not keepAppInfo Then
                SessionState.Item("AppShortName") = ""
                SessionState.Item("AppDirectory") = ""
                SessionState.Item("AppVirtualDirectory") = ""
                SessionState.Item("AppNamespace") = ""
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Builds the button and pagination components for large devices first, then for small ones.
    ''' </summary>
    Private Shared Sub CopyAndBindCommonComponents()
        CopyAndBindCommonComponentsForSize(DeviceSizeEnum.Large)
        CopyAndBindCommonComponentsForSize(DeviceSizeEnum.Small)
    End Sub

    ''' <summary>
    ''' Builds the application's shared button component from the theme's button template, then its
    ''' pagination component, for one device size. Small devices use the "Mobile" file-name suffix
    ''' (ThemeButtonMobile.html), and every other size uses none (ThemeButton.html). The theme name
    ''' is always read with the Large option, even for small devices. Without a button template only
    ''' pagination is built.
    ''' </summary>
    Private Shared Sub CopyAndBindCommonComponentsForSize(ByVal deviceSize As DeviceSizeEnum)
        'This builds a button component and saves it
        Dim deviceConst As String = ""
        Select Case deviceSize
            Case DeviceSizeEnum.Small
                deviceConst = "Mobile"
        End Select
        Dim destinationFullPath As String, buttonTemplateFile As String
        buttonTemplateFile = SharedUtils.GetDesignThemesPath(CStr(AppInfoSettings.Current.GetOptionValue("Theme", Nothing, DeviceSizeEnum.Large)) & "\" & "Shared", "ThemeButton" & deviceConst & ".html")
        Dim componentContainerLocation As String
        Dim componentName As String
        Dim componentFolderName As String
        Dim [nameSpace] As String
        Dim description As String
        Dim buttonComponentFileName As String
        Dim buttonComponent As GalvaVik.Designer.Cdf.ComponentDefinition
        Dim destinationDirName As String

        If File.Exists(buttonTemplateFile) Then
            ' The template is copied into the application's Shared folder, and the copy, not the
            ' template, is what gets parsed below.
            destinationFullPath = SharedUtils.GetApplicationPath("Shared", "ThemeButton" & deviceConst & ".html", "")
            ' Copy the button to the Shared folder
            PageUtils.CopyFileConditionally(buttonTemplateFile, destinationFullPath, False, True)
            ' Names come from the file: ThemeButton.html gives the component ThemeButton.
            ' destinationDirName holds the path relative to the application folder, such as
            ' Shared\ThemeButton.html, so the last part of its directory, Shared, becomes the
            ' component folder, and the definition is saved there as ThemeButton.xml.
            componentName = System.IO.Path.GetFileNameWithoutExtension(buttonTemplateFile)
            componentContainerLocation = componentName
            destinationDirName = AppWizardUtils.ExtractDirectoryName(destinationFullPath)
            componentFolderName = System.IO.Path.GetFileName(System.IO.Path.GetDirectoryName(destinationDirName))
            [nameSpace] = "Button"
            description = "(Description)"
            'Component xml file name
            buttonComponentFileName = SharedUtils.GetApplicationPath(componentFolderName, componentName & ".xml", "")
            ' A compositor is created on the new component using the same LinkButton and Button
            ' names that FindElement searches for below.
            buttonComponent = PanelBuilder.CreateComponent(componentName, componentContainerLocation, destinationDirName, componentFolderName, [nameSpace], description)
            PanelBinder.CreateCompositor("Button", "LinkButton", buttonComponent)

            'Now extract out what we want from the button
            Dim parser As New FastImlParser()
            ' The copied HTML is parsed into an element tree and serialized to XML so that XPath
            ' can search it.
            Dim root As LanrodexRootElement = parser.ParseFile(destinationFullPath)
            Dim lanrodex As New LanrodexXmlSerializer
            Dim buttonContainer As XmlNode = lanrodex.Visit(root)


            ' Registers the GEN prefix for the serializer's namespace URI. FindElement's query
            ' uses that prefix and cannot resolve without it.
            Dim ns As New XmlNamespaceManager(buttonContainer.OwnerDocument.NameTable)
            ns.AddNamespace("GEN", GalvaVik.Designer.ImlParser.LanrodexXmlSerializer.NameSpaceUri)

            ' Finds the first LinkButton element named Button anywhere under the container. If
            ' there is none, no CssClass passthrough is added.
            Dim Link As XmlElement = FindElement(buttonContainer, "LinkButton", "Button", ns)

            If Link IsNot Nothing Then
                Dim cachedStore As String = "button_link"
                ' Read from Link. The attribute name takes the GEN prefix
                ' and upper case, as the serializer writes them. "button_link" is used when it is
                ' absent.
                Dim cssClass As XmlAttribute = Link.Attributes("GEN:" + StringUtils.InvariantUCase("CssClass"))
                If cssClass IsNot Nothing Then
                    cachedStore = cssClass.InnerText
                End If
                PanelBinder.CreateOrUpdateCompositorPassthroughAttribute("Button", "CssClass", cachedStore, buttonComponent)
            End If

            'Save out the binder
            If Not PageUtils.AreFileAndStringIdentical(buttonComponentFileName, buttonComponent.ToStrXml()) Then
                ' The definition is written only when its XML differs from the file on disk and
                ' the file may be written, so an unchanged component is not rewritten.
                If PageUtils.IsWriteAllowed(buttonComponentFileName, False, True, "saved", False) Then
                    buttonComponent.PrintToFile(buttonComponentFileName)
                End If
            End If

        End If

        'Add pagination here
        Dim paginationTemplateFile As String = SharedUtils.GetDesignThemesPath(CStr(AppInfoSettings.Current.GetOptionValue("Theme", Nothing, DeviceSizeEnum.Large)) & "\" & "Shared", "Pagination" & deviceConst & ".html")
        ' Pagination is built whether or not a button template was found. Its template path is not
        ' checked for existence here.
        Dim paginationFilePath As String = SharedUtils.GetApplicationPath("Shared", "Pagination" & deviceConst & ".html", "")

        PanelBuilder.CreatePaginationComponent(paginationTemplateFile, paginationFilePath, deviceSize)
    End Sub

    ''' <summary>
    ''' Returns the part of destinationFullPath after the application folder and its separator. With
    ''' an application path C:\App (length 6) the cut starts at 7, so C:\App\Shared\X.html gives
    ''' Shared\X.html. With C:\App\ (length 7) it also starts at 7. destinationFullPath must begin
    ''' with the application path, or the result is not a relative path.
    ''' </summary>
    Friend Shared Function ExtractDirectoryName(ByVal destinationFullPath As String) As String
        Dim appDirectory As String = SharedUtils.GetApplicationPath("", "", "")
        Dim substringIndex As Integer = appDirectory.Length + 1
        If appDirectory.EndsWith("/") OrElse appDirectory.EndsWith("\") Then
            substringIndex = appDirectory.Length
        End If
        Return destinationFullPath.Substring(substringIndex)
    End Function

    Friend Shared Function FindElement(ByVal parent As XmlNode, _
                                          ByVal type As String, _
                                          ByVal name As String, _
                                          ByVal nameSpaceMgr As XmlNamespaceManager) As XmlElement

        Dim query As String = ".//GEN:" & StringUtils.InvariantUCase(type)
        If Not name Is Nothing AndAlso name.Trim() <> "" Then
            query = query & "[@GEN:NAME='" & name & "']"
        End If
        Return DirectCast(parent.SelectSingleNode(query, nameSpaceMgr), XmlElement)
    End Function

    ''' <summary>
    ''' Runs page generation for the selected tables and reports progress through ReportStatus. Any
    ''' exception is shown as an internal error, logged, and turned into a False result instead of
    ''' being rethrown.
    ''' </summary>
    Private Shared Function CreateAppPages(ByVal selectedTables As List(Of XmlTableDefinition), ByVal schemaMgr As SchemaManager, ByVal predefinedMgr As PredefinedPageManger) As Boolean
        Dim success As Boolean = True
        Try
            ProcessPages(selectedTables, schemaMgr, predefinedMgr, AddressOf ReportStatus, False, False)

        Catch ex As Exception
            StatusMessage.Show(StatusMessage.MessageLevel.InternalError, ex.Message, StatusMessage.MessagePriority.High, True)
            CommonUtils.LogEvent("New Page Wizard", ex.Message, "ProcessWizard.Process", ex, System.Diagnostics.EventLogEntryType.Error)
            success = False
        End Try
        Return success
    End Function

    ''' <summary>
    ''' Prepares table definitions in four steps. Each selected table's connection is added to the
    ''' connection list, each connection's names are refreshed in the schema manager, and the
    ''' selected tables plus their foreign-key child tables are passed to PerformChanges with UI
    ''' generation off. Returns PerformChanges' result, or False on any exception, in which case no
    ''' completion message is sent.
    ''' </summary>
    Friend Shared Function ProcessTables(ByVal selectedTables As List(Of XmlTableDefinition), ByVal schemaMgr As SchemaManager, _
                                    ByVal predefinedPageMgr As PredefinedPageManger, ByVal reportStatusProc As SchemaManagement.StatusMessage.ReportStatusCallBack) As Boolean
        Dim success As Boolean
        Try
            Dim connections As New DatabaseConnectionList()
            ' Existing connections are keyed by upper-cased server and database, so a selected
            ' table's connection is added only when no equal one is already listed, whatever its
            ' letter case.
            Dim connectionTable As New Hashtable(25, 0.75F)
            Dim connection As DatabaseConnection

            For Each connection In connections.GetArrayList()
                If Not connectionTable.ContainsKey(GetConnectionKey(connection)) Then
                    connectionTable.Add(GetConnectionKey(connection), connection)
                End If
            Next

            ' A new connection is added to both the list and the key table, so two selected tables
            ' on the same new database add it only once.
            For Each table As XmlTableDefinition In selectedTables
                If Not connectionTable.ContainsKey(GetConnectionKey(table.Connection)) Then
                    connections.Add(table.Connection, "")
                    connectionTable.Add(GetConnectionKey(table.Connection), table.Connection)
                End If
            Next

            ' Both existing and newly added connections are covered.
            For Each connection In connections.GetArrayList()
                schemaMgr.UpdateConnectionNames(connection)
            Next

            Dim tablesToMan As New Hashtable(MAX_VIRTUAL_DIRECTORY_LENGTH)
            For Each table As XmlTableDefinition In selectedTables
                ' Selected tables are entered as in use (True). The child tables of their foreign
                ' keys are entered as not in use, with the parent table's connection.
                Dim fks() As ForeignKey = schemaMgr.GetTableAllForeignKeyReferences(table.TableName, table.Connection)
                Dim ttm As New TableToManage(table.TableName, table.Connection, True)
                ' Keyed by table name only, so a same-named table on a second connection is not
                ' added; the first selected entry wins over a related child entry.
                If Not tablesToMan.ContainsKey(table.TableName) OrElse Not CType(tablesToMan(table.TableName), TableToManage).InUse Then
                    ' A selected table replaces an earlier child entry of the same name. For
                    ' example, selecting Customers adds its child Orders as not in use, and then
                    ' selecting Orders makes that entry in use. An in-use entry is never replaced.
                    tablesToMan(table.TableName) = ttm
                End If
                ' A child table is added only when its name is absent, so it never overrides a
                ' selected table or an earlier child.
                For Each fk As ForeignKey In fks
                    If Not tablesToMan.ContainsKey(fk.ChildTableName) Then
                        ttm = New TableToManage(fk.ChildTableName, table.Connection, False)
                        If Not tablesToMan.ContainsKey(fk.ChildTableName) Then
                            tablesToMan.Add(fk.ChildTableName, ttm)
                        End If
                    End If
                Next
            Next

            ' The schema manager's state is set right before PerformChanges, which receives every
            ' collected entry in Hashtable order.
            schemaMgr.ApplicationName = ApplicationFunctions.GetApplicationName()
            schemaMgr.ReportStatusProc = reportStatusProc
            schemaMgr.GenerateUI = False
            Dim result As Boolean = schemaMgr.PerformChanges(New ArrayList(tablesToMan.Values))
            ' The completion message is sent whatever PerformChanges returned.
            reportStatusProc.Invoke(New SchemaManagement.StatusMessage("Table definition creation is complete.", SchemaManagement.StatusMessage.MessageType.Information))
            success = result
        Catch ex As Exception
            success = False
        End Try
        Return success
    End Function

    ''' <summary>
    ''' Adds each foreign key's child table as a not-in-use entry on the given table's connection,
    ''' skipping names already present. This is the same rule as the inner loop of ProcessTables.
    ''' </summary>
    Private Shared Sub UpdateLinkTableList(ByVal table As XmlTableDefinition, ByVal fks() As ForeignKey, _
                                    ByVal tablesToMan As Hashtable)
        For Each fk As ForeignKey In fks
            If Not tablesToMan.ContainsKey(fk.ChildTableName) Then
                Dim ttm As New TableToManage(fk.ChildTableName, table.Connection, False)
                tablesToMan.Add(fk.ChildTableName, ttm)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Builds a case-insensitive identity for a connection: server SQL1 with database Sales gives
    ''' SQL1&lt;&gt;SALES, the same key as sql1 with sales. Other connection properties are ignored,
    ''' so two connections to one database share a key.
    ''' </summary>
    Friend Shared Function GetConnectionKey(ByVal connection As DatabaseConnection) As String
        Dim serverName As String = connection.DatabaseServer
        Dim dbName As String = connection.DatabaseName

        Return StringUtils.InvariantUCase(serverName) & "<>" & StringUtils.InvariantUCase(dbName)
    End Function

End Class
End Namespace
