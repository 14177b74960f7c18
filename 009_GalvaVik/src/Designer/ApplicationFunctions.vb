' Opens, sets up and closes a designer application held on disk, and answers questions about the
' open one from session state and the loaded application settings. Opening runs in a fixed order:
' settings are reset and reloaded for the folder, OpenApplicationSetup clears the session and
' stores the folder, name, virtual directory and namespace, then the caller reads cultures,
' migrates page paths, saves the version and checks the license limits. CloseCurrentApplication
' undoes the shared state that opening sets up and stops the running web server. The remaining
' helpers resolve folders, code extensions and style-sheet entries, and decide which files count
' as pages, interface files or reserved files.
Option Strict Off
Option Explicit On

Imports System.IO
Imports System.Globalization
Imports BaseClasses
Imports BaseClasses.Configuration
Imports BaseClasses.Utils
Imports GalvaVik.Designer
Imports GalvaVik.DesignerUI.Main
Imports GalvaVik.Tools
Namespace Designer

Partial Class ApplicationFunctions

    ''' <summary>
    ''' Holds the theme name that SameString compares against; it must be assigned before
    ''' Array.Exists calls SameString.
    ''' </summary>
    Private Shared _findString As String
    Private Shared _buildRequiredForFile As String
    Private Shared _fileRequiredForBuildUpdated As DateTime
    Private Shared _AppCodeLanguage As System.Management.CodeLanguage

    Private Shared _generatePath As String

    Private Shared _getPanelName As String
    Private Shared _generateDirectory As String

    Private Shared _frontExtension As NamingPolicy.GeneratedFileType
    Private Shared _safeExtension As NamingPolicy.GeneratedFileType
    Private Shared _genExtension As NamingPolicy.GeneratedFileType

    Private Shared _ShouldGenerateStoredProceduresMethod As DatabaseConnection.ShouldGenerateStoreProceduresDelegate

    ''' <summary>
    ''' Resets every designer key in session state so that nothing from a previous application
    ''' survives into the next one.
    ''' </summary>
    Friend Shared Sub ClearApplicationSessionState()

        SessionState.Item("COMPONENT_TABLE") = Nothing
        SessionState.Item("DesignerTreeNode") = Nothing
        SessionState.Item("DesignerComponentRefreshNeeded") = Nothing
        SessionState.Item("DesignerPropertiesURL") = Nothing
        SessionState.Item("DesignerWhichRightTab") = Nothing
        SessionState.Item("DesignerLastGenerationTab") = ""
        SessionState.Item("DesignerTableCheckMode") = Nothing
        ' Set to True rather than cleared, so the tabs are rebuilt for whichever application is
        ' opened next.
        SessionState.Item("DesignerTabsNeedReloading") = True
        SessionState.Item("DesignerLastUserInterfacePage") = Nothing
        SessionState.Item("DesignerLastUserInterfaceTreeNode") = Nothing
        SessionState.Item("DesignerCurrentDatabase") = Nothing
        SessionState.Item("DesignerCurrentTab") = Nothing
        SessionState.Item("DesignerCurrentDBTab") = Nothing
        SessionState.Item("DesignerLastDirectory") = Nothing
        SessionState.Item("DesignerLastDatabaseLinkPage") = Nothing
        SessionState.Item("DesignerLastDatabaseUnlinkPage") = Nothing
        SessionState.Item("DesignerLastDatabase") = Nothing
        SessionState.Item("DesignerLastApplicationPage") = Nothing
        SessionState.Item("DesignerLastApplicationTreeNode") = Nothing
        SessionState.Item("DesignerShowedDBDialog") = Nothing
        SessionState.Item("DesignerLastDBTreeNode") = Nothing
        SessionState.Item("DesignerTargetCount") = Nothing
        SessionState.Item("WhichServer") = Nothing
        SessionState.Item("DesignerCheckedLicense") = Nothing

        ' The four application keys become empty strings rather than Nothing; IsApplicationOpen
        ' tests the length of AppShortName, so an empty value reads as "no application open".
        SessionState.Item("AppShortName") = ""
        SessionState.Item("AppDirectory") = ""
        SessionState.Item("AppVirtualDirectory") = ""
        SessionState.Item("AppNamespace") = ""
    End Sub

    ''' <summary>
    ''' Opens without a backup directory by passing Nothing for backupDir.
    ''' </summary>
    Friend Shared Function OpenApplicationByDirectory(ByVal appPath As String, ByVal newApp As Boolean) As Boolean

        Return OpenApplicationByDirectory(appPath, Nothing, newApp)

    End Function

    ''' <summary>
    ''' Loads the application in appPath and returns False only when OpenApplicationSetup fails.
    ''' Later failures throw: an unreadable Web.config (after the application is closed), an invalid
    ''' culture, security in a trial edition, or a license limit being exceeded. On success it
    ''' stores the cultures in session state and sets MainForm.IsOpenSuccessful.
    ''' </summary>
    Friend Shared Function OpenApplicationByDirectory(ByVal appPath As String, ByVal backupDir As String, ByVal newApp As Boolean) As Boolean
        Dim sCulture As String
        Dim sUICulture As String
        Dim currentCulture As WebConfigSettings
        Dim appName As String
        Dim bManipulatedWebConfig As Boolean = False

        ' The settings must be reset and reloaded for appPath before OpenApplicationSetup runs,
        ' because setup reads Name, VirtualDirectory, Namespace and Theme from
        ' AppInfoSettings.Current.
        AppInfoSettings.Reset()

        AppInfoSettings.GetApplicationSettings(appPath, MainForm.Instance.CanOverwriteReadOnlyFiles)
        AppInfoSettings.Current.CanOverwriteReadOnlyFiles = MainForm.Instance.CanOverwriteReadOnlyFiles

        Dim appInfoVersion As Version = AppInfoSettings.Current.GetVersionAsVersion
        Dim versionWithNamespace As Version = New Version(2, 1, 3)
        ' An application saved by a version below 2.1.3 (for example 2.1.2) has its page URLs
        ' migrated further down. Version 2.1.3 and later skip that migration.
        If appInfoVersion < versionWithNamespace Then
            bManipulatedWebConfig = True
        End If

        Dim designerVersion As String = SharedUtils.GetVersionMajorMinorBuild()

        ' A False result here means the folder is missing or its theme is unavailable; in the
        ' theme case the setup has already closed the application.
        If OpenApplicationSetup(appPath, backupDir) = False Then
            Return False
        End If

        sCulture = ""
        sUICulture = ""
        ' Reads the globalization culture and uiCulture from Web.config. If that fails, the
        ' application is closed and the error is rethrown with the file path in the message.
        currentCulture = New WebConfigSettings(False)
        Try
            sCulture = currentCulture.GetSystemSetting("globalization", "culture")
            sUICulture = currentCulture.GetSystemSetting("globalization", "uiCulture")
        Catch ex As Exception
            Dim msg As String = "Failed to open " & currentCulture.FilePath & ". Error:" & ex.Message
            CloseCurrentApplication()
            Throw New Exception(msg)
        End Try

        ' A missing culture falls back to the designer's own current culture or UI culture, each
        ' one separately.
        If sCulture = "" Or sUICulture = "" Then
            If sCulture = "" Then
                sCulture = CultureInfo.CurrentCulture.Name
            End If
            If sUICulture = "" Then
                sUICulture = CultureInfo.CurrentUICulture.Name
            End If
        End If

        ' The application name builds the path prefix stripped from page URLs during migration.
        appName = AppInfoSettings.Current.GetOptionString("Name")

        Try
            ' Both the 2 and the 0 page sets are migrated. Each page whose URL starts with the
            ' prefix is rewritten without it, and any rewrite triggers one status message.
            If (bManipulatedWebConfig) Then
                Dim startPagePanel As String, signedOutPagePanel As String, errorPagePanel As String, forbiddenPagePanel As String
                Dim loginPagePanel As String, forgotUserNamePagePanel As String, sendUserInfoPagePanel As String
                Dim startPage As String, signOutPage As String, errorPage As String, forbiddenPage As String
                Dim signInPage As String, forgotUserNamePage As String, sendUserInfoPage As String

                startPage = ApplicationFunctions.GetStartPage(2)
                signInPage = ApplicationFunctions.GetSignInPage(2)
                forgotUserNamePage = ApplicationFunctions.GetForgotUserPage(2)
                sendUserInfoPage = ApplicationFunctions.GetSendUserInfoPage(2)
                signOutPage = ApplicationFunctions.GetSignedOutPage(2)
                errorPage = ApplicationFunctions.GetErrorPage(2)
                forbiddenPage = ApplicationFunctions.GetForbiddenPage(2)

                ' For example, with the name "Orders" the prefix is "/Orders/", so
                ' "/Orders/Default.aspx" is stored back as "Default.aspx".
                Dim designProjectPagePathPrefix As String = "/" & appName & "/"
                Dim bNeedsRefresh As Boolean = False

                If Not IsNothing(startPage) AndAlso startPage.StartsWith(designProjectPagePathPrefix) Then
                    ApplicationFunctions.SetStartPage(2, startPage.Replace(designProjectPagePathPrefix, ""))
                    bNeedsRefresh = True
                End If

                If Not IsNothing(signInPage) AndAlso signInPage.StartsWith(designProjectPagePathPrefix) Then
                    ApplicationFunctions.SetSignInPage(2, signInPage.Replace(designProjectPagePathPrefix, ""))
                    bNeedsRefresh = True
                End If

                If Not IsNothing(forgotUserNamePage) AndAlso forgotUserNamePage.StartsWith(designProjectPagePathPrefix) Then
                    ApplicationFunctions.SetForgotUserPage(2, forgotUserNamePage.Replace(designProjectPagePathPrefix, ""))
                    bNeedsRefresh = True
                End If

                If Not IsNothing(sendUserInfoPage) AndAlso sendUserInfoPage.StartsWith(designProjectPagePathPrefix) Then
                    ApplicationFunctions.SetSendUserInfoPage(2, sendUserInfoPage.Replace(designProjectPagePathPrefix, ""))
                    bNeedsRefresh = True
                End If

                If Not IsNothing(signOutPage) AndAlso signOutPage.StartsWith(designProjectPagePathPrefix) Then
                    ApplicationFunctions.SetSignedOutPage(2, signOutPage.Replace(designProjectPagePathPrefix, ""))
                    bNeedsRefresh = True
                End If

                If Not IsNothing(errorPage) AndAlso errorPage.StartsWith(designProjectPagePathPrefix) Then
                    ApplicationFunctions.SetErrorPage(2, errorPage.Replace(designProjectPagePathPrefix, ""))
                    bNeedsRefresh = True
                End If

                If Not IsNothing(forbiddenPage) AndAlso forbiddenPage.StartsWith(designProjectPagePathPrefix) Then
                    ApplicationFunctions.SetForbiddenPage(2, forbiddenPage.Replace(designProjectPagePathPrefix, ""))
                    bNeedsRefresh = True
                End If

                ' The 0 set has no send-user-info page, so only six pages are checked here against
                ' the seven above.
                startPagePanel = ApplicationFunctions.GetStartPage(0)
                loginPagePanel = ApplicationFunctions.GetSignInPage(0)
                forgotUserNamePagePanel = ApplicationFunctions.GetForgotUserPage(0)
                signedOutPagePanel = ApplicationFunctions.GetSignedOutPage(0)
                errorPagePanel = ApplicationFunctions.GetErrorPage(0)
                forbiddenPagePanel = ApplicationFunctions.GetForbiddenPage(0)

                If Not IsNothing(startPagePanel) AndAlso startPagePanel.StartsWith(designProjectPagePathPrefix) Then
                    ApplicationFunctions.SetStartPage(0, startPagePanel.Replace(designProjectPagePathPrefix, ""))
                    bNeedsRefresh = True
                End If

                If Not IsNothing(loginPagePanel) AndAlso loginPagePanel.StartsWith(designProjectPagePathPrefix) Then
                    ApplicationFunctions.SetSignInPage(0, loginPagePanel.Replace(designProjectPagePathPrefix, ""))
                    bNeedsRefresh = True
                End If

                If Not IsNothing(forgotUserNamePagePanel) AndAlso forgotUserNamePagePanel.StartsWith(designProjectPagePathPrefix) Then
                    ApplicationFunctions.SetForgotUserPage(0, forgotUserNamePagePanel.Replace(designProjectPagePathPrefix, ""))
                    bNeedsRefresh = True
                End If

                If Not IsNothing(signedOutPagePanel) AndAlso signedOutPagePanel.StartsWith(designProjectPagePathPrefix) Then
                    ApplicationFunctions.SetSignedOutPage(0, signedOutPagePanel.Replace(designProjectPagePathPrefix, ""))
                    bNeedsRefresh = True
                End If

                If Not IsNothing(errorPagePanel) AndAlso errorPagePanel.StartsWith(designProjectPagePathPrefix) Then
                    ApplicationFunctions.SetErrorPage(0, errorPagePanel.Replace(designProjectPagePathPrefix, ""))
                    bNeedsRefresh = True
                End If

                If Not IsNothing(forbiddenPagePanel) AndAlso forbiddenPagePanel.StartsWith(designProjectPagePathPrefix) Then
                    ApplicationFunctions.SetForbiddenPage(0, forbiddenPagePanel.Replace(designProjectPagePathPrefix, ""))
                    bNeedsRefresh = True
                End If

                If bNeedsRefresh Then
                    StatusMessage.Show(StatusMessage.MessageLevel.Information, "The Web.config file has been updated.  The path prefix " & """" & designProjectPagePathPrefix & """" & " is no longer necessary and has been removed from page URL's.")
                End If

            End If
            ' The stored version and namespace are updated on every open, not only for migrated
            ' applications, and then saved. The build status is reset to None afterwards.
            AppInfoSettings.Current.SetOptionValue("Version", designerVersion)
            AppInfoSettings.Current.SetOptionValue("Namespace", GetApplicationNamespace())

            AppInfoSettings.Current.SaveAppSettings()
            DesignerUI.StateManager.ChangeType = DesignerUI.StateManager.BuildStatus.None
        Catch ex As Exception

        End Try

        ' Each culture name must resolve to a Culture object; otherwise opening stops with an
        ' exception naming the bad culture.
        Dim cultureObj As Globalization.ResourceObj = New Globalization.ResourceObj(sCulture, False)
        If IsNothing(cultureObj.Culture) Then
            Throw New Exception(sCulture & " is not a valid Culture")
        End If

        Dim uICultureObj As Globalization.ResourceObj = New Globalization.ResourceObj(sUICulture, False)
        If IsNothing(uICultureObj.Culture) Then
            Throw New Exception(sUICulture & " is not a valid Culture")
        End If

        SessionState.Item("DesignerCulture") = cultureObj.Culture.Name
        SessionState.Item("DesignerUICulture") = uICultureObj.Culture.Name

        ' Warns about leftover data access files only for an existing application whose Web.config
        ' lists no database connections; a new application is expected to have none.
        Dim dbConnList As New DatabaseConnectionList
        ' Warning if app was opened from a configuration without databases
        If dbConnList.GetArrayList.Count = 0 And Not newApp Then
            Dim dataAccessPath As String = CommonUtils.GetDataAccessPath("", "")
            If System.IO.Directory.Exists(dataAccessPath) AndAlso System.IO.Directory.GetFiles(dataAccessPath).Length > 0 Then
                StatusMessage.Show(StatusMessage.MessageLevel.Warning, "Galvavik Designer detected that data access files exist in the " & dataAccessPath _
                    & " and there are no database connections in the Web.Config file. Make sure you delete the data acess files or create the missing connections.")
            End If
        End If

        ' Table naming state is restarted only when an existing application is reopened.
        If Not newApp Then
            TableNamingManager.Restart()
        End If

        ' In a trial edition, any authentication type other than empty or "None" blocks opening,
        ' unless the free sample-database license feature applies.
        If LicenseManager.IsTrial Then
            If Not LicenseFeatures.IsFreeUsingSampleDB Then
                Dim appSetting As AppSettingsItem = currentCulture.GetAppSetting(ApplicationSettings.ConfigurationKey.AuthenticationType)
                If Not appSetting Is Nothing AndAlso Not appSetting.Value.Trim = "" AndAlso Not appSetting.Value = "None" Then
                    Dim msg As String = "Application security is not available in Trial Edition."
                    Throw New Exception(msg)
                End If
            End If
        End If

        ' Page and table counts are computed only when a table or page limit applies. They are
        ' stored on MainForm first, and the table limit is checked before the page limit.
        If LicenseFeatures.DoesLimitApply(LicenseFeatures.LimitType.Tables) OrElse _
         LicenseFeatures.DoesLimitApply(LicenseFeatures.LimitType.Pages) Then
            Dim numPages As Integer = EstimateNumberOfPages()
            Dim tableList As List(Of SchemaManagement.XmlTableDefinition) = ApplicationFunctions.GetLinkedTables(True, True)
            Dim numTables As Integer = tableList.Count

            MainForm.Instance.NumberOfPages = numPages
            MainForm.Instance.NumberOfTables = numTables
            If Not LicenseFeatures.IsWithinLimit(LicenseFeatures.LimitType.Tables, numTables) Then
                Dim msg As String = LicenseFeatures.LimitMessage(LicenseFeatures.LimitType.Tables, numTables)
                Throw New Exception(msg)
            End If
            If Not LicenseFeatures.IsWithinLimit(LicenseFeatures.LimitType.Pages, numPages) Then
                Dim msg As String = LicenseFeatures.LimitMessage(LicenseFeatures.LimitType.Pages, numPages)
                Throw New Exception(msg)
            End If
        End If

        StatusMessage.Show(StatusMessage.MessageLevel.Success, "Open Application complete. ", StatusMessage.MessagePriority.Trace)
        MainForm.IsOpenSuccessful = True

        ' Removes the overwrite-menu prompts left by the wizards, so they ask again for the newly
        ' opened application.
        SessionState.Remove("APP_WIZARD_ASK_OVERWRITE_MENUS")
        SessionState.Remove("APP_WIZARD_PAGE_STYLE_ASK_OVERWRITE_MENUS")
        SessionState.Remove("SECURITY_WIZARD_ASK_OVERWRITE_MENUS")

        Return True
    End Function

    ''' <summary>
    ''' Estimates the page count as the number of .xml files, in all subfolders, whose containing
    ''' folder is an ordinary page folder. A folder holding two such files counts twice, and the
    ''' result is 0 when no application directory is set.
    ''' </summary>
    Friend Shared Function EstimateNumberOfPages() As Integer
        Dim pages As Integer = 0
        If IsNothing(SharedUtils.GetApplicationDirectory()) OrElse SharedUtils.GetApplicationDirectory.Length = 0 Then
            Return 0
        End If
        ' Directory.GetFiles searches the whole application tree; the reserved-folder tests below
        ' then decide which files count.
        Dim listFiles() As String = Directory.GetFiles(SharedUtils.GetApplicationDirectory(),
            "*.xml", SearchOption.AllDirectories)
        For Each currFile As String In listFiles
            If Not currFile.ToLower.Contains("-quickselector") Then
                ' Cuts the file name off to get its folder, trying "/" first and "\" second. For
                ' example "C:\Apps\Orders\Customers\Customers.xml" becomes
                ' "C:\Apps\Orders\Customers".
                Dim index As Integer = currFile.LastIndexOf("/")
                If index < 0 Then
                    index = currFile.LastIndexOf("\")
                End If
                If index > 0 Then
                    currFile = currFile.Substring(0, index)
                End If
                ' Files in reserved application or page folders are skipped, as are folders ending
                ' in "quickselector" and files lying directly in the application directory itself.
                If Not IsReservedApplicationFolder(currFile, True) AndAlso
                    Not IsReservedPageFolder(currFile, True) AndAlso
                    Not currFile.ToLower.EndsWith("quickselector") AndAlso
                    Not currFile.Equals(SharedUtils.GetApplicationDirectory(), StringComparison.InvariantCultureIgnoreCase) Then
                    pages += 1
                End If
            End If
        Next
        Return pages
    End Function

    ''' <summary>
    ''' Prepares session and designer settings for the application in appPath. It returns False when
    ''' the folder does not exist or its theme is not installed, and True otherwise.
    ''' AppInfoSettings.Current must already hold this application's settings.
    ''' </summary>
    Friend Shared Function OpenApplicationSetup(ByVal appPath As String, ByVal backupDir As String) As Boolean
        Dim appShortName As String
        Dim vDir As String
        Dim defaultYear As String = ""


        ' Returns before any state is cleared, so a missing folder leaves the current session
        ' untouched.
        If Not Directory.Exists(appPath) Then
            Return False
        End If

        ' For example, "C:\Apps\Orders\" becomes "C:\Apps\Orders", and the default directory "C:\Apps".
        appPath = appPath.TrimEnd("\".ToCharArray())

        ' The session must be cleared before AppDirectory is stored, because
        ' ClearApplicationSessionState resets AppDirectory to an empty string.
        ApplicationFunctions.ClearApplicationSessionState()
        SessionState.Item("AppDirectory") = appPath
        DesignerSettings.Current.Defaultdirectory = Path.GetDirectoryName(appPath)

        appShortName = AppInfoSettings.Current.GetOptionString("Name")
        vDir = AppInfoSettings.Current.GetOptionString("VirtualDirectory")
        defaultYear = AppInfoSettings.Current.GetOptionString("Namespace")

        ' When no Namespace option is stored, the application Name is used as the namespace.
        If IsNothing(defaultYear) Or defaultYear = "" Then
            defaultYear = AppInfoSettings.Current.GetOptionString("Name")
        End If

        SessionState.Item("AppShortName") = appShortName
        SessionState.Item("AppVirtualDirectory") = vDir
        SessionState.Item("AppNamespace") = defaultYear

        Dim choices() As String
        Dim themeName As String

        choices = SharedUtils.GetAvailableThemeNames(False, SharedUtils.themeFamilyStyle.All)
        themeName = AppInfoSettings.Current.GetOptionString("Theme")

        ' Array.Exists calls SameString for each available theme name, comparing it
        ' case-insensitively with _findString. A theme named "K2" is accepted even when it is not
        ' in the list.
        _findString = themeName
        If Not Array.Exists(choices, AddressOf SameString) AndAlso themeName <> "K2" Then
            StatusMessage.Show(
                StatusMessage.MessageLevel.InternalError,
                "The application located in " &
                appPath &
                " could not be opened.  It uses a page style called " &
                """" & themeName & """" &
                " which does not exist in " & SharedUtils.GetDesignThemesPath("", "") &
                ".  If this is a custom page style you will need to migrate the page style files to this version of GalvaVik Designer.",
                StatusMessage.MessagePriority.High)
            CloseCurrentApplication(
                )
            Return False
        End If

        ' The theme settings and the schema manager are reloaded for this application only after
        ' the theme check has passed.
        ThemeSettings.ReInitialize(AppInfoSettings.Current.GetOptionString("Theme"))

        SchemaManagement.Common.UnloadSchemaManager()

        ' Failing to record the last opened application is logged and does not stop the open.
        Try
            Dim appDir As String = DesignerSettings.Current.LastOpenApplication
            If IsNothing(appDir) OrElse appDir <> appPath Then
                'Throws an exception if DesignerSettings.xml is readonly.
                DesignerSettings.Current.LastOpenApplication = appPath
            End If
        Catch ex As Exception
            CommonUtils.LogException(ex, "Error while updating last opened application setting", "OpenApplicationSetup")
        End Try

        ' update conn if user has changed the web config connection strings.
        Dim updateConn As Boolean = False

        ' The Bin folder (the spelling the open checks for) is created if absent. Errors here are ignored.
        Try
            Dim binDir As String = SharedUtils.GetApplicationPath("Bin", "")
            If Not Directory.Exists(binDir) Then
                Directory.CreateDirectory(binDir)
            End If
        Catch ex As Exception
        End Try


        Return True
    End Function

    Private Shared Function SameString(ByVal str As String) As Boolean
        Return str.Equals(_findString, StringComparison.InvariantCultureIgnoreCase)
    End Function

    ''' <summary>
    ''' Reverses what opening sets up: it clears session keys and the last-opened setting, resets
    ''' application settings, flushes caches, unloads schema and connection data, and resets the
    ''' parser. It also stops the web server and intellisense loading.
    ''' </summary>
    Friend Shared Sub CloseCurrentApplication()

        ApplicationFunctions.ClearApplicationSessionState()

        DesignerSettings.Current.LastOpenApplication = ""

        AppInfoSettings.Reset()

        ' Cache flushing and garbage collection are attempted only; an exception here does not
        ' stop the rest of the close.
        Try
            CacheUtils.Flush()
            GC.Collect()
        Catch ex As Exception
        End Try

        SchemaManagement.Common.UnloadSchemaManager()
        SchemaLookup.RefreshDatabaseConnections(False)

        GoldParser.GoldAPI2.Reset()

        ' The port is set to "-1" whenever the server is running. The process id is set to -1 even
        ' if stopping the process throws.
        If WebServerUtils.IsWebserverRunning() Then
            MainForm.Instance.PortNumber = "-1"

            If MainForm.Instance.WebServerProcessId <> -1 Then
                Try
                    Dim p As Process = System.Diagnostics.Process.GetProcessById(MainForm.Instance.WebServerProcessId)
                    WebServerUtils.FrameworkWebserverStop(MainForm.Instance.WebServerProcessId)
                Catch ex As Exception

                End Try
                MainForm.Instance.WebServerProcessId = -1
            End If

        End If
        Globalization.ResxManager.Instance.SelectedLanguages = Nothing
        MainForm.Instance.DotNetProjectResolver.StopIntellisenseLoading()

    End Sub

    ''' <summary>
    ''' True only while the AppShortName session key holds a non-empty name; both Nothing and the
    ''' empty string set on clearing read as False.
    ''' </summary>
    Friend Shared Function IsApplicationOpen() As Boolean
        If Not IsNothing(ApplicationFunctions.GetApplicationName) AndAlso ApplicationFunctions.GetApplicationName.Length > 0 Then
            Return True
        End If
        Return False
    End Function

    Friend Shared Function GetApplicationName() As String
        Dim appName As String
        appName = CStr(SessionState.Item("AppShortName"))
        Return appName
    End Function

    ''' <summary>
    ''' The application folder that holds the application's own resx files (<application name>.<culture>.resx):
    ''' App_GlobalResources from framework 2.0 on, Bin before, as G10NRoutines.GetThisAppResx places them.
    ''' </summary>
    Friend Shared Function GetApplicationNameFolder() As String
        ' Only framework versions v1_0 and v1_1 map to Bin; every other framework value falls
        ' through to App_GlobalResources.
        Select Case AppInfoSettings.Current.GetFrameworkFromString()
            Case DesignerSettings.WhichFrameworkVersion.v1_0, DesignerSettings.WhichFrameworkVersion.v1_1
                Return "Bin"
        End Select
        Return "App_GlobalResources"
    End Function

    Friend Shared Function GetApplicationCodeLanguage() As System.Management.CodeLanguage
        Return AppInfoSettings.Current.GetCodeLanguageFromString()
    End Function

    Friend Shared Function GetApplicationType() As SharedUtils.ApplicationProjectType
        Return AppInfoSettings.Current.GetAppType
    End Function

    ''' <summary>
    ''' Any code language other than CSharp yields "vb".
    ''' </summary>
    Friend Shared Function GetApplicationCodeExtension() As String
        Dim appCodeExtension As String = ""

        If ApplicationFunctions.GetApplicationCodeLanguage() = System.Management.CodeLanguage.CSharp Then
            appCodeExtension = "cs"
        Else
            appCodeExtension = "vb"
        End If
        Return appCodeExtension
    End Function

    Friend Shared Function GetApplicationProjectTemplatePath() As String
        Dim projTemplatePath As String
        projTemplatePath = CommonUtils.GetProjectTemplatePath(GetApplicationCodeLanguage(), ProjectUtils.GetVisualStudioVersion())
        Return projTemplatePath
    End Function

    ''' <summary>
    ''' Returns False only when the style is missing from the sheet and writing the sheet is not
    ''' allowed. Empty content, a missing BaseStyles.css or a style already present all return True
    ''' with no write.
    ''' </summary>
    Friend Shared Function AddStyleToStyleSheet(ByVal styleContent As String) As Boolean
        ' This function adds a style to the current style sheet if it is not
        ' already there, and writes the file back out.

        ' FYI, this function gets the style file from the user theme directory.

        ' The current working theme - if it is custom - MUST have the suffix theme-<customtheme>
        ' in the actual theme name in Web.config.
        ' This means that we ALWAYS get the style directory location relative to the appInfo.xml
        ' theme name.
        ' Note that at runtime out on the production server the style sheets are
        ' derived from regular directories that are considered "older" versioned custom
        ' style locations.
        Dim systemStyleSheet As String = _
            System.IO.Path.Combine( _
            SharedUtils.GetApplicationCurrentStyleDirectory(AppInfoSettings.Current.GetOptionString("Theme"), False), "BaseStyles.css")
        If Not IsNothing(styleContent) AndAlso styleContent <> "" AndAlso System.IO.File.Exists(systemStyleSheet) Then

            Dim block As String = CommonUtils.ReadTextFile(systemStyleSheet)

            ' The presence test upper-cases both texts with the invariant culture, so it is a
            ' case-insensitive substring search over the whole sheet.
            If StringUtils.InvariantUCase(block).IndexOf(StringUtils.InvariantUCase(styleContent), StringComparison.InvariantCulture) < 0 Then
                ' Add the style because it's not there
                If DesignerUI.PageBuilder.PageUtils.IsWriteAllowed(systemStyleSheet, False, True, "modified", False) Then
                    SharedUtils.WriteTextFile(systemStyleSheet, styleContent, True, True, "UTF8")
                Else
                    Return False
                End If
            End If
        End If

        Return True
    End Function

    ''' <summary>
    ''' Looks for the style in the BaseStyles.css of the given theme, not of the application's
    ''' current theme. Empty content or a missing sheet returns False.
    ''' </summary>
    Friend Shared Function DoesStyleExist(ByVal styleContent As String, ByVal themename As String) As Boolean
        'This function check if a certain style exist (based on the search string passed in).

        Dim systemStyleSheet As String = _
            System.IO.Path.Combine( _
            SharedUtils.GetApplicationCurrentStyleDirectory(themename, False), "BaseStyles.css")
        If Not IsNothing(styleContent) AndAlso styleContent <> "" AndAlso System.IO.File.Exists(systemStyleSheet) Then

            Dim block As String = CommonUtils.ReadTextFile(systemStyleSheet)

            If StringUtils.InvariantUCase(block).IndexOf(StringUtils.InvariantUCase(styleContent), StringComparison.InvariantCulture) >= 0 Then
                Return True
            End If

            Return False
        End If

        Return False
    End Function

    ''' <summary>
    ''' Treats a file as an interface file when its name starts with "i" and a matching .xml and
    ''' .html pair exists in the parent directory.
    ''' </summary>
    Friend Shared Function IsInterfaceFile(ByVal interfaceFile As String, ByVal isEntireFilePath As Boolean, ByVal parentDirectory As String) As Boolean
        If IsNothing(interfaceFile) OrElse interfaceFile = "" Then Return False
        Dim imlFileName As String = ""
        Dim isInterfaceFileFlag As Boolean = False

        If isEntireFilePath Then
            imlFileName = System.IO.Path.GetFileName(interfaceFile)
        Else
            imlFileName = interfaceFile
        End If

        ' For example, "iCustomers.vb" under "C:\Apps\Orders\App_Code\Customers" loses its leading
        ' "i" and its extension to give "Customers". The "\App_Code" segment is removed from the
        ' folder, so "C:\Apps\Orders\Customers\Customers.xml" and "Customers.html" must both
        ' exist.
        If imlFileName.StartsWith("i", StringComparison.InvariantCultureIgnoreCase) Then
            Dim secondPartOfIMLfileName As String = imlFileName.Remove(0, 1)
            secondPartOfIMLfileName = System.IO.Path.GetFileNameWithoutExtension(secondPartOfIMLfileName)
            Dim appCodeFolder As String = "\" & "App_Code"
            If StringUtils.InvariantUCase(parentDirectory).IndexOf(StringUtils.InvariantUCase(appCodeFolder), StringComparison.InvariantCulture) >= 0 Then
                parentDirectory = parentDirectory.Replace(appCodeFolder, "")
            End If
            Dim xmlFile As String
            Dim htmlFile As String

            xmlFile = parentDirectory & "\" & secondPartOfIMLfileName & ".xml"
            htmlFile = parentDirectory & "\" & secondPartOfIMLfileName & ".html"
            If File.Exists(xmlFile) AndAlso File.Exists(htmlFile) Then
                isInterfaceFileFlag = True
            End If
        End If

        Return isInterfaceFileFlag
    End Function

    Friend Shared Function GetSharedDirectory() As String
        Return SharedUtils.GetApplicationDirectory() + "\" & "Shared"
    End Function

    ''' <summary>
    ''' With entirePath False, only the relative folder name "Security" is returned.
    ''' </summary>
    Friend Shared Function GetSecurityDirectory(ByVal entirePath As Boolean) As String
        If entirePath = True Then
            Return SharedUtils.GetApplicationDirectory() + "\" & "Security"
        Else
            Return "Security"
        End If
    End Function

    ''' <summary>
    ''' Only SharePoint web applications have reserved files: DefaultSP.aspx in the application root
    ''' and Master Pages\SharePointMaster.master. Every other application type returns False.
    ''' </summary>
    Friend Shared Function IsReservedApplicationFile(ByVal filePath As String) As Boolean

        Dim appType As SharedUtils.ApplicationProjectType = AppInfoSettings.Current.GetAppType
        If (appType = SharedUtils.ApplicationProjectType.WebApplicationForSharePoint) Then
            Dim appDirectory As String = SharedUtils.GetApplicationDirectory() + "\"
            ' The application directory prefix is replaced by "\", so
            ' "C:\Apps\Orders\DefaultSP.aspx" becomes "\DefaultSP.aspx" and is then compared in
            ' lower case.
            Dim ica As String = filePath.Replace(appDirectory, "\")
            If (ica.ToLowerInvariant() = "\" + "DefaultSP.aspx".ToLowerInvariant() OrElse
            ica.ToLowerInvariant() = ("\" + "Master Pages" + "\" + "SharePointMaster.master").ToLowerInvariant()) Then
                Return True
            End If
        End If

        Return False
    End Function

End Class

End Namespace
