Imports GalvaVik.Application
Imports GalvaVik.Business
Imports BaseClasses.Configuration
Imports BaseClasses.Utils
Imports System
Imports System.Collections
Imports System.ComponentModel
Imports System.Text
Imports System.IO
Imports System.Web
Imports System.Globalization
Imports System.Text.RegularExpressions
Imports System.Xml
Imports System.Web.UI
Imports Microsoft.Win32
Imports GalvaVik.Logging
Imports GalvaVik.Designer.Cdf
Imports GalvaVik.SourceControl
Imports System.Reflection
Imports GalvaVik.Designer.Cdf.DelimiterEncoder
Imports GalvaVik.DesignerUI.Main


Namespace Designer

Partial Friend Class ApplicationFunctions

#Region "Spec/Get/Set Utilities"

	''' <summary>
	''' Test for illegal folder names for any new folder name given by the developer.
	''' </summary>
	''' <param name="folderName">The folder name in question.  This can be just the folder name or the entire path.</param>
	''' <param name="isEntireFolderPath">Whether the folder path is the entire path.  Default is false.</param>
	''' <returns>True, if illegal name.</returns>
	''' <remarks></remarks>
	Friend Shared Function IsReservedApplicationFolder(ByVal folderName As String, Optional ByVal isEntireFolderPath As Boolean = False) As Boolean

		' The list is rebuilt on every call. In name mode it holds bare folder names, and in path
		' mode each name is prefixed with the application directory, so the same nineteen folders
		' are reserved either way.
		Dim reservedFolders As New ArrayList

		If Not isEntireFolderPath Then
			' Entries are stored lower-cased, but the comparison below upper-cases both sides, so
			' matching ignores case however these are stored.
			reservedFolders.Add(StringUtils.InvariantLCase("BaseClasses"))
			reservedFolders.Add(StringUtils.InvariantLCase("bin"))
			reservedFolders.Add(StringUtils.InvariantLCase("Business Layer"))
			reservedFolders.Add(StringUtils.InvariantLCase("DataAccess"))
			reservedFolders.Add(StringUtils.InvariantLCase("Data Access Layer"))
			reservedFolders.Add(StringUtils.InvariantLCase("Controllers"))
			reservedFolders.Add(StringUtils.InvariantLCase("doc"))
			reservedFolders.Add(StringUtils.InvariantLCase("StoredProcedures"))
			reservedFolders.Add(StringUtils.InvariantLCase("_vti_cnf"))
			reservedFolders.Add(StringUtils.InvariantLCase("Web References"))
			reservedFolders.Add(StringUtils.InvariantLCase("TestConfiguration"))
			reservedFolders.Add(StringUtils.InvariantLCase("Troubleshooting"))
            reservedFolders.Add(StringUtils.InvariantLCase("App_GlobalResources"))
            reservedFolders.Add(StringUtils.InvariantLCase("AzManDemoStore"))
			reservedFolders.Add(StringUtils.InvariantLCase("FCKeditor"))
            reservedFolders.Add(StringUtils.InvariantLCase("CKEditor"))
            reservedFolders.Add(StringUtils.InvariantLCase("CuteSoft_Client"))
			reservedFolders.Add(StringUtils.InvariantLCase("Temp"))
            reservedFolders.Add(StringUtils.InvariantLCase("Obj"))


        Else
            ' A backslash is appended so each entry reads as a full folder path under the
            ' application directory, e.g. C:\Apps\Shop\bin when the directory is C:\Apps\Shop.
            Dim appDir As String = SharedUtils.GetApplicationDirectory() & "\"
            reservedFolders.Add(StringUtils.InvariantLCase(appDir & "BaseClasses"))
            reservedFolders.Add(StringUtils.InvariantLCase(appDir & "bin"))
            reservedFolders.Add(StringUtils.InvariantLCase(appDir & "Business Layer"))
            reservedFolders.Add(StringUtils.InvariantLCase(appDir & "DataAccess"))
            reservedFolders.Add(StringUtils.InvariantLCase(appDir & "Data Access Layer"))
            reservedFolders.Add(StringUtils.InvariantLCase(appDir & "Controllers"))
            reservedFolders.Add(StringUtils.InvariantLCase(appDir & "doc"))
            reservedFolders.Add(StringUtils.InvariantLCase(appDir & "StoredProcedures"))
            reservedFolders.Add(StringUtils.InvariantLCase(appDir & "_vti_cnf"))
            reservedFolders.Add(StringUtils.InvariantLCase(appDir & "Web References"))
            reservedFolders.Add(StringUtils.InvariantLCase(appDir & "TestConfiguration"))
            reservedFolders.Add(StringUtils.InvariantLCase(appDir & "Troubleshooting"))
            reservedFolders.Add(StringUtils.InvariantLCase(appDir & "App_GlobalResources"))
            reservedFolders.Add(StringUtils.InvariantLCase(appDir & "AzManDemoStore"))
            reservedFolders.Add(StringUtils.InvariantLCase(appDir & "FCKeditor"))
            reservedFolders.Add(StringUtils.InvariantLCase(appDir & "CKEditor"))
            reservedFolders.Add(StringUtils.InvariantLCase(appDir & "CuteSoft_Client"))
			reservedFolders.Add(StringUtils.InvariantLCase(appDir & "Temp"))
            reservedFolders.Add(StringUtils.InvariantLCase(appDir & "Obj"))

		End If

		Dim i As Integer
		For i = 0 To reservedFolders.Count - 1
			Dim currentFolder As String = CType(reservedFolders.Item(i), String)
			' Upper-casing and turning forward slashes into backslashes lets path mode match
			' C:/Apps/Shop/BIN against the stored c:\apps\shop\bin; name mode does not use these
			' two values.
			Dim folder1 As String = folderName.ToUpper(CultureInfo.InvariantCulture).Replace("/", "\")
			Dim folder2 As String = currentFolder.ToUpper(CultureInfo.InvariantCulture).Replace("/", "\")
			If isEntireFolderPath Then
				' Path mode is a substring test, so any path that contains a reserved path counts
				' as reserved, including a folder nested beneath it such as
				' C:\Apps\Shop\bin\Debug.
				If (folder1.Contains(folder2)) Then
					' we have found a match
					Return True
				End If
			Else
				' Name mode needs an exact, case-insensitive match of the whole name: bin and BIN
				' are reserved, but bin2 or a path ending in \bin is not.
				If (StringUtils.InvariantUCase(currentFolder).Equals(StringUtils.InvariantUCase(folderName))) Then
					'one of the illegal folders
					Return True
				End If
			End If
		Next
		' Reached only when no entry matched, and the first match ends the loop early.
		Return False
	End Function

	''' <summary>
	''' Test for illegal folder names for any new folder name given by the developer.
	''' </summary>
	''' <param name="folderName">The folder name in question.  This can be just the folder name or the entire path.</param>
	''' <returns>True, if illegal name.</returns>
	''' <remarks></remarks>
	Friend Shared Function IsReservedPageFolder(ByVal folderName As String, Optional ByVal isEntireFolderPath As Boolean = False) As Boolean
		' Unlike the application-folder check, a null or empty name is answered False up front,
		' before any string method is called on it.
		If IsNothing(folderName) OrElse folderName = "" Then
			Return False
		End If

		' Thirteen page-level folders are reserved here. They keep their original casing, which
		' does not matter because both comparisons below ignore case.
		Dim reservedFolders As New ArrayList

		If Not isEntireFolderPath Then
			reservedFolders.Add("Header and Footer")
			reservedFolders.Add("Images")
			reservedFolders.Add("Menu Panels")
			reservedFolders.Add("Master Pages")
			reservedFolders.Add("Shared")
			reservedFolders.Add("Styles")
			reservedFolders.Add("App_Code")
			reservedFolders.Add("App_Data")
			reservedFolders.Add("My Project")
			reservedFolders.Add("App_Themes")
			reservedFolders.Add("Temp")
            reservedFolders.Add("App_Start")
            reservedFolders.Add("Controllers")
        Else
            ' Path mode prefixes the application directory plus a backslash, e.g.
            ' C:\Apps\Shop\Images.
            Dim appDir As String = SharedUtils.GetApplicationDirectory() & "\"
            reservedFolders.Add(appDir & "Header and Footer")
            reservedFolders.Add(appDir & "Images")
            reservedFolders.Add(appDir & "Menu Panels")
            reservedFolders.Add(appDir & "Master Pages")
			reservedFolders.Add(appDir & "Shared")
			reservedFolders.Add(appDir & "Styles")
			reservedFolders.Add(appDir & "App_Code")
			reservedFolders.Add(appDir & "App_Data")
			reservedFolders.Add(appDir & "My Project")
			reservedFolders.Add(appDir & "App_Themes")
			reservedFolders.Add(appDir & "Temp")
            reservedFolders.Add(appDir & "App_Start")
            reservedFolders.Add(appDir & "Controllers")
        End If

		Dim i As Integer
		For i = 0 To reservedFolders.Count - 1
			Dim currentFolder As String = CType(reservedFolders.Item(i), String)
			Dim folder1 As String = folderName.ToUpper(CultureInfo.InvariantCulture).Replace("/", "\")
			Dim folder2 As String = currentFolder.ToUpper(CultureInfo.InvariantCulture).Replace("/", "\")
			If isEntireFolderPath Then
				' Same substring rule as IsReservedApplicationFolder: any full path at or under
				' C:\Apps\Shop\Images, at any depth, is reserved.
				If (folder1.Contains(folder2)) Then
					' we have found a match
					Return True
				End If
			Else
				' Name mode again needs the whole name to match ignoring case, so images is
				' reserved but Images2 is not.
				If (StringUtils.InvariantUCase(currentFolder).Equals(StringUtils.InvariantUCase(folderName))) Then
					'one of the illegal folders
					Return True
				End If
			End If
		Next
		Return False
	End Function

	''' <summary>
	''' Gets the complete app virtual directory
	''' </summary>
	''' <returns></returns>
	''' <remarks>Relative to IIS Root.  It does not include the IIS Root path itself.</remarks>
	Friend Shared Function GetApplicationVirtualDirectory() As String
		' The virtual directory comes from session state. Only when that item reads as Nothing is
		' the application name used instead, so a stored empty string is returned as is.
		Dim virtDir As String = SessionState.ItemAsString(SharedSessionState.APP_VIRTUAL_DIRECTORY)
        If IsNothing(virtDir) Then
            virtDir = GetApplicationName()
        End If
        Return virtDir
    End Function

    Friend Shared Function GetApplicationNamespace() As String
        ' Read straight from session state with no fallback, so callers get whatever the session
        ' holds, including Nothing.
        Return SessionState.ItemAsString(SharedSessionState.APP_NAMESPACE)
    End Function

    Friend Shared Function GetApplicationVersion() As Version

        ' Reads the version of the currently loaded application settings, unlike
        ' GetApplicationVersionExtended, which opens the settings found at a given path.
        Return AppInfoSettings.Current.GetVersionAsVersion

    End Function

    ''' <summary>
    ''' Get the version.  As of Version 7.2, appPath must be path to local instance of app.
    ''' </summary>
    ''' <param name="appPath">Supposed to be path to local instance of app, but may be path to IIS instance, in non-upgrade context to read v6 app.</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Shared Function GetApplicationVersionExtended(ByVal appPath As String) As Version
        Dim appSettings As AppInfoSettings
        Dim retVal As Version
        Try
            ' The read-only overwrite permission is taken from the main form, so the main form
            ' instance must exist before this is called.
            appSettings = AppInfoSettings.GetApplicationSettings(appPath, MainForm.Instance.CanOverwriteReadOnlyFiles)

            retVal = appSettings.GetVersionAsVersion()

        Catch ex As Exception
            ' An InvalidOperationException means the current reader could not determine a version,
            ' so the pre-5.2 reader is tried as a fallback.
            If TypeOf ex Is System.InvalidOperationException Then
                'Version is marked as unknown.  Return the current version as zero.
                retVal = ApplicationFunctions.GetApplicationVersionPre52(appPath)
                ' The fallback result is kept only if it is below 5.2.0. For example, 5.1.0 is
                ' returned, while 5.2.0 or later, or Nothing, rethrows the original exception.
                If IsNothing(retVal) OrElse retVal.CompareTo(New Version(5, 2, 0)) >= 0 Then
                    ' There is something wrong with the file that prevents us
                    ' from determining the version number, so throw the exception
                    Throw ex
                End If
            ElseIf ex.Message = "FailedOpeningReadOnlyAppInfo" Then
                ' This failure is passed on unchanged so callers can recognise it by its message
                ' text.
                Throw ex
            ElseIf TypeOf ex Is System.UnauthorizedAccessException Then
                ' Access denied is wrapped in a new exception whose message adds guidance on
                ' read-only, checked-in or locked AppInfo.xml files; the original stays available
                ' as InnerException.
                Dim message As String = ex.Message & vbCrLf
                message &= "This may happen because the file is read-only or in use by another program." & vbCrLf
                message &= "The AppInfo.xml file must be updateable when running GalvaVik Designer." & vbCrLf
                message &= "If the file is checked into a source code control system, please check out the file before opening the application." & vbCrLf
                message &= "If the file is set as read-only, please mark it as writable." & vbCrLf
                message &= "If another program has the file open, please exit the other program before opening the application. " & vbCrLf
                Dim newException As New Exception(message, ex)
                Throw newException
            Else
                ' Any other failure is rethrown as is.
                Throw ex
            End If
        End Try
        Return retVal
    End Function

    ''' <summary>
    ''' Gets the version prior to 5.21
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks>This function is deliberately inefficient. Its purpose is for 
    ''' good readability of the transition of the file version filenames.  
    ''' </remarks>
    Friend Shared Function GetApplicationVersionPre52(ByVal appPath As String) As Version
        Dim retVal As Version
        Dim settings As AppInfoSettingsPre52
        settings = AppInfoSettingsPre52.GetApplicationSettings(appPath, True)
        retVal = settings.Version

        ' If the older file carries no version, SharedUtils.GetVersion supplies one. When called
        ' from GetApplicationVersionExtended, that value then faces the same below-5.2.0 test.
        If IsNothing(retVal) Then
            retVal = SharedUtils.GetVersion()
        End If

        Return retVal
    End Function


    Friend Shared Function GetMobileStartPagePath() As String
        ' GetConfiguredPageUrl returns Nothing for an unset mobile start page, so the built-in
        ' default below applies. A configured value is relative to the application root and gets
        ' ../ prepended, e.g. Shared/StartMobile.aspx becomes ../Shared/StartMobile.aspx.
        Dim configureredPage As String = GetConfiguredPageUrl(ApplicationSettings.ConfigurationKey.MobileDefaultPageUrl)
        If IsNothing(configureredPage) OrElse configureredPage = "" Then
            'Default Value
            configureredPage = "../Menu Panels/StartMobile.aspx"
        Else
            configureredPage = "../" & configureredPage
        End If
        Return configureredPage
    End Function

    Friend Shared Function GetMobileStartPagePathFilename() As String
        Dim configureredPage As String = GetMobileStartPagePath()
        ' Slashes are normalised first so LastIndexOf finds the last separator of either kind.
        ' ../Menu Panels/StartMobile.aspx yields StartMobile.aspx, and a value with no separator
        ' is returned whole.
        configureredPage = configureredPage.Replace("/", "\")
        Dim slashIndex As Integer = configureredPage.LastIndexOf("\")
        If slashIndex >= 0 Then
            configureredPage = configureredPage.Substring(slashIndex + 1)
        End If
        Return configureredPage
    End Function

    Friend Shared Function GetStartPage(ByVal deviceSize As Constants.DeviceSizeEnum) As String
        ' Small selects the mobile key, and every other device size, Medium included, reads the
        ' desktop key. Each Get/Set pair below uses the same split.
        Select Case deviceSize
            Case Constants.DeviceSizeEnum.Small
                Return GetConfiguredPageUrl(ApplicationSettings.ConfigurationKey.MobileDefaultPageUrl)
            Case Else
                Return GetConfiguredPageUrl(ApplicationSettings.ConfigurationKey.DefaultPageUrl)
        End Select
    End Function

    Friend Shared Sub SetStartPage(ByVal deviceSize As Constants.DeviceSizeEnum, ByVal pagePath As String)
        ' Writes go through SetConfiguredPageUrl, which strips ../ and saves the configuration at
        ' once, so a path from GetMobileStartPagePath can be passed back unchanged.
        Select Case deviceSize
            Case Constants.DeviceSizeEnum.Small
                SetConfiguredPageUrl(ApplicationSettings.ConfigurationKey.MobileDefaultPageUrl, pagePath)
            Case Else
                SetConfiguredPageUrl(ApplicationSettings.ConfigurationKey.DefaultPageUrl, pagePath)
        End Select
    End Sub

    Friend Shared Function GetSignInPage(ByVal deviceSize As Constants.DeviceSizeEnum) As String
        ' Unlike the desktop start page there is no built-in default for sign-in, so an unset or
        ' blank key yields Nothing.
        Select Case deviceSize
            Case Constants.DeviceSizeEnum.Small
                Return GetConfiguredPageUrl(ApplicationSettings.ConfigurationKey.MobileSignInPageUrl)
            Case Else
                Return GetConfiguredPageUrl(ApplicationSettings.ConfigurationKey.SignInPageUrl)
        End Select
    End Function

    Friend Shared Sub SetSignInPage(ByVal deviceSize As Constants.DeviceSizeEnum, ByVal pagePath As String)
        ' The mobile and desktop sign-in pages are separate keys; setting one leaves the other
        ' untouched.
        Select Case deviceSize
            Case Constants.DeviceSizeEnum.Small
                SetConfiguredPageUrl(ApplicationSettings.ConfigurationKey.MobileSignInPageUrl, pagePath)
            Case Else
                SetConfiguredPageUrl(ApplicationSettings.ConfigurationKey.SignInPageUrl, pagePath)
        End Select
    End Sub

    Friend Shared Function GetForgotUserPage(ByVal deviceSize As Constants.DeviceSizeEnum) As String
        ' As with sign-in, an unset key yields Nothing, and callers must handle that.
        Select Case deviceSize
            Case Constants.DeviceSizeEnum.Small
                Return GetConfiguredPageUrl(ApplicationSettings.ConfigurationKey.MobileForgotUserPageUrl)
            Case Else
                Return GetConfiguredPageUrl(ApplicationSettings.ConfigurationKey.ForgotUserPageUrl)
        End Select
    End Function

    Friend Shared Sub SetForgotUserPage(ByVal deviceSize As Constants.DeviceSizeEnum, ByVal pagePath As String)
        Select Case deviceSize
            Case Constants.DeviceSizeEnum.Small
                SetConfiguredPageUrl(ApplicationSettings.ConfigurationKey.MobileForgotUserPageUrl, pagePath)
            Case Else
                SetConfiguredPageUrl(ApplicationSettings.ConfigurationKey.ForgotUserPageUrl, pagePath)
        End Select
    End Sub


    Friend Shared Function GetSendUserInfoPage(ByVal deviceSize As Constants.DeviceSizeEnum) As String
        ' Small reads the mobile key; all other sizes read the desktop key, with no default page.
        Select Case deviceSize
            Case Constants.DeviceSizeEnum.Small
                Return GetConfiguredPageUrl(ApplicationSettings.ConfigurationKey.MobileSendUserInfoPageUrl)
            Case Else
                Return GetConfiguredPageUrl(ApplicationSettings.ConfigurationKey.SendUserInfoPageUrl)
        End Select
    End Function

    Friend Shared Sub SetSendUserInfoPage(ByVal deviceSize As Constants.DeviceSizeEnum, ByVal pagePath As String)
        Select Case deviceSize
            Case Constants.DeviceSizeEnum.Small
                SetConfiguredPageUrl(ApplicationSettings.ConfigurationKey.MobileSendUserInfoPageUrl, pagePath)
            Case Else
                SetConfiguredPageUrl(ApplicationSettings.ConfigurationKey.SendUserInfoPageUrl, pagePath)
        End Select
    End Sub

    Friend Shared Function GetSignedOutPage(ByVal deviceSize As Constants.DeviceSizeEnum) As String
        ' Returns Nothing when the relevant key is unset or holds only whitespace.
        Select Case deviceSize
            Case Constants.DeviceSizeEnum.Small
                Return GetConfiguredPageUrl(ApplicationSettings.ConfigurationKey.MobileSignedOutPageUrl)
            Case Else
                Return GetConfiguredPageUrl(ApplicationSettings.ConfigurationKey.SignedOutPageUrl)
        End Select
    End Function

    Friend Shared Sub SetSignedOutPage(ByVal deviceSize As Constants.DeviceSizeEnum, ByVal pagePath As String)
        Select Case deviceSize
            Case Constants.DeviceSizeEnum.Small
                SetConfiguredPageUrl(ApplicationSettings.ConfigurationKey.MobileSignedOutPageUrl, pagePath)
            Case Else
                SetConfiguredPageUrl(ApplicationSettings.ConfigurationKey.SignedOutPageUrl, pagePath)
        End Select
    End Sub

    Friend Shared Function GetErrorPage(ByVal deviceSize As Constants.DeviceSizeEnum) As String
        ' Stored backslashes come back as forward slashes through GetConfiguredPageUrl.
        Select Case deviceSize
            Case Constants.DeviceSizeEnum.Small
                Return GetConfiguredPageUrl(ApplicationSettings.ConfigurationKey.MobileErrorPageUrl)
            Case Else
                Return GetConfiguredPageUrl(ApplicationSettings.ConfigurationKey.ErrorPageUrl)
        End Select
    End Function

    Friend Shared Sub SetErrorPage(ByVal deviceSize As Constants.DeviceSizeEnum, ByVal pagePath As String)
        Select Case deviceSize
            Case Constants.DeviceSizeEnum.Small
                SetConfiguredPageUrl(ApplicationSettings.ConfigurationKey.MobileErrorPageUrl, pagePath)
            Case Else
                SetConfiguredPageUrl(ApplicationSettings.ConfigurationKey.ErrorPageUrl, pagePath)
        End Select
    End Sub

    Friend Shared Function GetForbiddenPage(ByVal deviceSize As Constants.DeviceSizeEnum) As String
        ' Same mobile/desktop split and Nothing-when-unset rule as the other page lookups.
        Select Case deviceSize
            Case Constants.DeviceSizeEnum.Small
                Return GetConfiguredPageUrl(ApplicationSettings.ConfigurationKey.MobileForbiddenPageUrl)
            Case Else
                Return GetConfiguredPageUrl(ApplicationSettings.ConfigurationKey.ForbiddenPageUrl)
        End Select
    End Function

    Friend Shared Sub SetForbiddenPage(ByVal deviceSize As Constants.DeviceSizeEnum, ByVal pagePath As String)
        Select Case deviceSize
            Case Constants.DeviceSizeEnum.Small
                SetConfiguredPageUrl(ApplicationSettings.ConfigurationKey.MobileForbiddenPageUrl, pagePath)
            Case Else
                SetConfiguredPageUrl(ApplicationSettings.ConfigurationKey.ForbiddenPageUrl, pagePath)
        End Select
    End Sub

    ''' <summary>
    ''' A new WebConfigSettings is created on every call, so the value reflects the configuration as
    ''' currently stored, including writes just saved by SetConfiguredPageUrl.
    ''' </summary>
    Friend Shared Function GetConfiguredPageUrl(ByVal key As ApplicationSettings.ConfigurationKey) As String
        Dim configuredPage As String = Nothing
        Dim settings As New WebConfigSettings(False)
        Dim appSetting As AppSettingsItem = settings.GetAppSetting(key)
        ' The length test runs before Trim, so a whitespace-only value passes here, trims to an
        ' empty string, and is turned into Nothing further down.
        If Not IsNothing(appSetting) AndAlso appSetting.Value.Length > 0 Then
            configuredPage = appSetting.Value.Trim()
        ElseIf key = ApplicationSettings.ConfigurationKey.DefaultPageUrl Then
            Dim startPage As AppSettingsItem = settings.GetAppSetting(ApplicationSettings.ConfigurationKey.MobileDefaultPageUrl)
            If Not IsNothing(startPage) AndAlso startPage.Value.Length > 0 Then
                configuredPage = Nothing
            Else
                configuredPage = "Shared/Default.aspx"
            End If
        ElseIf key = ApplicationSettings.ConfigurationKey.MobileDefaultPageUrl Then
            ' An unset mobile start page has no default here, because GetMobileStartPagePath
            ' supplies its own. Every other unset key also falls through as Nothing.
            configuredPage = Nothing
        End If
        If Not IsNothing(configuredPage) Then
            'Diagnostic assurance
            If configuredPage.Length > 0 Then
                ' Stored paths may use backslashes and are returned with forward slashes, e.g.
                ' Shared\Orders.aspx becomes Shared/Orders.aspx.
                configuredPage = configuredPage.Replace("\", "/")
            Else
                configuredPage = Nothing
            End If
        End If
        Return configuredPage
    End Function

    Friend Shared Sub SetConfiguredPageUrl(ByVal key As ApplicationSettings.ConfigurationKey, ByVal pagePath As String)
        Dim defaultPage As String = ""
        ' Every ../ is removed wherever it occurs, so values built relative to a page folder are
        ' stored relative to the application root: ../Shared/Default.aspx is saved as
        ' Shared/Default.aspx.
        defaultPage = pagePath.Replace("../", "")
        Dim settings As New WebConfigSettings(False)
        settings.SetAppSetting(key, defaultPage)
        ' Saved immediately. Each setter in this region opens, updates and saves its own settings
        ' object, so no separate save step is needed.
        settings.Save(False)
    End Sub

    Friend Shared Function GetMobileUserAgents() As String
        Dim settings As New WebConfigSettings(False)
        Dim appSetting As AppSettingsItem = settings.GetAppSetting(ApplicationSettings.ConfigurationKey.MobileUserAgents)

        ' Returns the trimmed list, or an empty string rather than Nothing when the key is missing
        ' or empty.
        If Not IsNothing(appSetting) AndAlso appSetting.Value.Length > 0 Then
            Return appSetting.Value.Trim()
        End If
        Return ""
    End Function

    Friend Shared Sub SetMobileUserAgents(ByVal userAgents As String)
        Dim settings As New WebConfigSettings(False)
        ' Stored exactly as given, without trimming, and saved at once.
        settings.SetAppSetting(ApplicationSettings.ConfigurationKey.MobileUserAgents, userAgents)
        settings.Save(False)

    End Sub

	Friend Shared Sub SetRestfulEnabled(ByVal value As String)
		Dim settings As New WebConfigSettings(False)
		' The value is written as text; GetRestfulEnabled later converts it with CBool.
		settings.SetAppSetting(ApplicationSettings.ConfigurationKey.RestfulEnabled, value)
		settings.Save(False)
	End Sub

	Friend Shared Sub SetRestfulHost(ByVal value As String)
		Dim settings As New WebConfigSettings(False)
		settings.SetAppSetting(ApplicationSettings.ConfigurationKey.RestfulHost, value)
		settings.Save(False)
	End Sub

    Friend Shared Sub SetURLEncrypted(ByVal value As String)
        Dim settings As New WebConfigSettings(False)
        Dim appSetting As AppSettingsItem = settings.GetAppSetting(ApplicationSettings.ConfigurationKey.URLParametersEncrypted)
        ' This setting is changed only when the key already exists in the configuration. If it is
        ' absent, nothing is written or saved.
        If Not IsNothing(appSetting) Then
            settings.SetAppSetting(ApplicationSettings.ConfigurationKey.URLParametersEncrypted, value)
            settings.Save(False)
        End If
	End Sub

	Friend Shared Function GetRestfulEnabled() As Boolean
		Dim settings As New WebConfigSettings(False)
		Dim appSetting As AppSettingsItem = settings.GetAppSetting(ApplicationSettings.ConfigurationKey.RestfulEnabled)
		' A missing or empty value leaves the function without an explicit Return, so it yields
		' the Boolean default False; text that CBool cannot convert throws.
		If Not IsNothing(appSetting) AndAlso appSetting.Value.Length > 0 Then
			Return CBool(appSetting.Value.Trim())
		End If
	End Function

	Friend Shared Function GetUrlPrefix() As String
		Dim settings As New WebConfigSettings(False)
		' Looked up by the literal key name UrlPrefix rather than through a ConfigurationKey
		' value.
		Dim appSetting As AppSettingsItem = settings.GetAppSetting("UrlPrefix")
		If Not IsNothing(appSetting) Then
			Dim urlPrefix As String = appSetting.Value.Trim()
			If urlPrefix.StartsWith("http://") Or urlPrefix.StartsWith("https://") Then
				Return urlPrefix
			End If
		End If
		Return Nothing
	End Function

    ''' <summary>
    ''' Given a page name or URL, return the full URL.
    ''' </summary>
    ''' <param name="defaultPage">Starts with a page name or an URL starting with http:// or https://</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Shared Function GetUrl(ByVal defaultPage As String) As String
        Dim sb As New StringBuilder
        Dim webServerName As String = WebServerUtils.GetWebServerName()


        ' Absolute URLs are returned exactly as given, with no port, directory or slash changes.
        If defaultPage.StartsWith("http://") Or defaultPage.StartsWith("https://") Then
            sb.Append(defaultPage)
        Else
            Dim urlPrefix As String = GetUrlPrefix()
            If IsNothing(urlPrefix) Then
                urlPrefix = "http://" & webServerName
            End If
            If Not WebServerUtils.UseIIS() Then
                urlPrefix = urlPrefix.ToLower.Replace(webServerName.ToLower, "localhost")
            End If
            sb.Append(urlPrefix)

            Dim portNumber As String = WebServerUtils.GetWebServerPortNumber(False)
            If (portNumber <> "80") AndAlso (sb.ToString.Substring(sb.ToString.IndexOf("://", System.StringComparison.InvariantCulture) + 3).IndexOf(":", System.StringComparison.InvariantCulture) < 0) Then
                sb.Append(":")
                sb.Append(portNumber)
            End If

            ' A page starting with / is treated as server-rooted, so no separator and no virtual
            ' directory are added. Otherwise a / is ensured and, under IIS, the virtual directory
            ' follows it.
            If Not defaultPage.StartsWith("/") Then

                If Not sb.ToString.EndsWith("/") Then
                    sb.Append("/")
                End If
                If WebServerUtils.UseIIS() Then
                    sb.Append(GetApplicationVirtualDirectory())
                    sb.Append("/")
                End If
            End If
            sb.Append(defaultPage)
            sb = sb.Replace("\", "/")
        End If

        Return sb.ToString
    End Function


    Friend Shared Function GetUrl(ByVal deviceSize As Constants.DeviceSizeEnum) As String
        ' Fallback chain: the requested size's start page, then the mobile one, then the desktop
        ' one, and finally default.aspx when no key yields a page. The chosen page then goes
        ' through GetUrl(String).
        Dim defaultPage As String = GetStartPage(deviceSize)

        If IsNothing(defaultPage) Then
            defaultPage = GetStartPage(Constants.DeviceSizeEnum.Small)
            If IsNothing(defaultPage) Then
                defaultPage = GetStartPage(Constants.DeviceSizeEnum.Medium)
                If IsNothing(defaultPage) Then
                    'Last chance -- if web def exists.  Note:  We cannot just use the Web Generator to see if it exists
                    'because, it could be pending close and the file missing.  

                    defaultPage = "default.aspx"
                End If
            End If
        End If
        Return GetUrl(defaultPage)
    End Function

    Friend Shared Function GetPageUrl(ByVal pageFilePath As String, Optional ByVal processASCX As Boolean = False) As String
        Dim retVal As String = ""
        ' Only project files and .html, .htm, .aspx and .master pages get a URL; the extension
        ' check ignores case.
        Dim isProcessable As Boolean = _
       StringUtils.InvariantUCase(pageFilePath).EndsWith("." & StringUtils.InvariantUCase(CommonUtils.GetProjectFileExtension(GetApplicationCodeLanguage))) OrElse _
       StringUtils.InvariantUCase(pageFilePath).EndsWith(".HTML") OrElse _
       StringUtils.InvariantUCase(pageFilePath).EndsWith(".HTM") OrElse _
       StringUtils.InvariantUCase(pageFilePath).EndsWith(".ASPX") OrElse _
       StringUtils.InvariantUCase(pageFilePath).EndsWith(".MASTER")

        Dim processableAscx As Integer
        ' An .ascx file qualifies only when the caller asks for it. The flag is an Integer, and
        ' the test below is true when either flag is nonzero.
        If processASCX AndAlso StringUtils.InvariantUCase(pageFilePath).EndsWith(".ASCX") Then
            processableAscx = 1
        Else
            processableAscx = 0
        End If
        ' Files that qualify neither way fall through and return an empty string.
        If isProcessable Or processableAscx Then
            Dim designerDirectory As String = SharedUtils.GetApplicationDirectory
            Dim webServerName As String = Nothing
            Dim filename As String = ""
            Dim pageName As String = ""
            Dim appVirtualDirectory As String = GetApplicationVirtualDirectory()
            Dim urlPrefix As String = Nothing
            Dim framework As DesignerSettings.WhichFrameworkVersion
            filename = pageFilePath
            Dim lastSlash As Integer = pageFilePath.LastIndexOf("\", System.StringComparison.InvariantCulture)
            If lastSlash >= 0 Then
                filename = pageFilePath.Substring(lastSlash + "\".Length)
            End If

            pageName = pageFilePath

            'For all pages, the URL is based on the settings in the appSettings node 
            'and the AppInfo.xml file
            urlPrefix = GetUrlPrefix()
            webServerName = WebServerUtils.GetWebServerName()
            ' Same prefix, localhost and port rules as GetUrl(String).
            If IsNothing(urlPrefix) Then
                urlPrefix = "http://" & webServerName
            End If

            framework = AppInfoSettings.Current.GetFrameworkFromString()

            If Not WebServerUtils.UseIIS() Then
                urlPrefix = urlPrefix.ToLower.Replace(webServerName.ToLower, "localhost")
            End If

            Dim portNumber As String = WebServerUtils.GetWebServerPortNumber(False)
            If (portNumber <> "80") AndAlso (urlPrefix.Substring(urlPrefix.IndexOf("://", System.StringComparison.InvariantCulture) + 3).IndexOf(":", System.StringComparison.InvariantCulture) < 0) Then
                urlPrefix = urlPrefix & ":" & portNumber
            End If


            ' A project file maps to the desktop start page placed after the prefix, rather than
            ' to its own path.
            If pageFilePath.ToUpper(System.Globalization.CultureInfo.InvariantCulture).EndsWith("." & StringUtils.InvariantUCase(CommonUtils.GetProjectFileExtension(GetApplicationCodeLanguage))) Then
                Dim defaultPageAndName As String = GetStartPage(Constants.DeviceSizeEnum.Medium)
                retVal = urlPrefix & "/" & defaultPageAndName
                retVal = retVal.Replace("\", "/")
            Else
                Dim lookupFilePath As String = pageFilePath
                ' The application directory is located ignoring case, then the exact text found at
                ' that position is replaced, because String.Replace matches case-sensitively. For
                ' directory C:\Apps\Shop and file c:\apps\shop\Shared\Orders.aspx, this leaves
                ' \Shared\Orders.aspx.
                Dim index As Integer = pageFilePath.IndexOf(designerDirectory, System.StringComparison.InvariantCultureIgnoreCase)
                If index >= 0 Then
                    Dim designerDirectoryLocal As String = pageFilePath.Substring(index, designerDirectory.Length)
                    lookupFilePath = lookupFilePath.Replace(designerDirectoryLocal, "")
                End If
                If WebServerUtils.UseIIS() Then
                    retVal = urlPrefix & "/" & appVirtualDirectory & lookupFilePath
                Else
                    retVal = urlPrefix & lookupFilePath
                End If
                ' An .html page (lower-case extension only, since this EndsWith is case-sensitive)
                ' with an .xml file of the same base name beside it is addressed by its .aspx
                ' counterpart. Orders.html with Orders.xml yields a URL ending in Orders.aspx.
                If pageFilePath.EndsWith(".html") AndAlso _
                     File.Exists(pageFilePath.Substring(0, pageFilePath.Length - 5) & ".xml") Then
                    Dim dotIndex As Integer = -1
                    dotIndex = retVal.LastIndexOf(".", System.StringComparison.InvariantCulture)
                    If dotIndex >= 0 Then
                        retVal = retVal.Substring(0, dotIndex) & ".aspx"
                    End If
                End If
                retVal = retVal.Replace("\", "/")
            End If


            ' The finished URL from either branch goes through CommonUtils.encodeURL before being
            ' returned.
            retVal = CommonUtils.encodeURL(retVal)
        End If

        Return retVal
    End Function

    ''' <summary>
    ''' Get the URL for the web server.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Shared Function GetWebServerUrl() As String

        Dim retVal As String = Nothing
        ' Builds the site root URL using the same prefix, localhost and port rules as
        ' GetUrl(String), with no page appended.
        Dim urlPrefix As String = GetUrlPrefix()
        Dim webServerName As String = WebServerUtils.GetWebServerName()
        If IsNothing(urlPrefix) Then
            urlPrefix = "http://" & webServerName
        End If
        Dim framework As DesignerSettings.WhichFrameworkVersion = AppInfoSettings.Current.GetFrameworkFromString()
        If Not WebServerUtils.UseIIS() Then
            urlPrefix = urlPrefix.ToLower.Replace(webServerName.ToLower, "localhost")
        End If

        Dim portNumber As String = WebServerUtils.GetWebServerPortNumber(False)
        If (portNumber <> "80") AndAlso (urlPrefix.Substring(urlPrefix.IndexOf("://", System.StringComparison.InvariantCulture) + 3).IndexOf(":", System.StringComparison.InvariantCulture) < 0) Then
            urlPrefix = urlPrefix & ":" & portNumber
        End If

        Dim appVirtualDirectory As String = GetApplicationVirtualDirectory()
        retVal = ""
        If Not WebServerUtils.UseIIS() Then
            retVal = urlPrefix
        Else
            retVal = urlPrefix & "/" & appVirtualDirectory
        End If
        retVal = retVal.Replace("\", "/")

        retVal = CommonUtils.encodeURL(retVal)

        Return retVal
    End Function

#End Region

#Region "Checking for application pages"

    Friend Shared Function ApplicationIsCompiled() As Boolean
        Dim framework As DesignerSettings.WhichFrameworkVersion = AppInfoSettings.Current.GetFrameworkFromString
        ' Only the shared directory is searched for .xml component definition files.
        Dim directoryName As String = GetSharedDirectory()
        Dim newAppDirectory As New DirectoryInfo(directoryName)

        For Each reportFile As FileInfo In FileUtils.FindFiles(newAppDirectory, "*.xml", False)
            ' Files that ComponentDefinition.IsFileOK rejects are skipped, but the first accepted
            ' file alone decides the result. It is True if an .aspx or .ascx page of the same base
            ' name exists beside it, and False otherwise; later files are not examined.
            If ComponentDefinition.IsFileOK(reportFile) Then

                ' For Orders.xml, the candidates are Orders.aspx and Orders.ascx in the same
                ' directory.
                Dim normalPage As String = reportFile.Name.Replace(reportFile.Extension, ".aspx")
                Dim mobilePage As String = reportFile.Name.Replace(reportFile.Extension, ".ascx")

                If File.Exists(Path.Combine(directoryName, normalPage)) Then
                    Return True
                ElseIf File.Exists(Path.Combine(directoryName, mobilePage)) Then
                    Return True
                Else
                    Return False
                End If
            End If
        Next
        ' Also reached when no .xml file is accepted, including when the directory holds none.
        Return False
    End Function


    Friend Shared Function ApplicationIsCompiled(ByVal regenerateOlderThan As DateTime, ByVal lastBuild As DateTime) As Boolean
        Dim framework As DesignerSettings.WhichFrameworkVersion = AppInfoSettings.Current.GetFrameworkFromString
        Dim directoryName As String = GetSharedDirectory()
        Dim newAppDirectory As New DirectoryInfo(directoryName)

        For Each reportFile As FileInfo In FileUtils.FindFiles(newAppDirectory, "*.xml", False)
            ' Only definitions that BuildProcessor.IsBuildNeeded reports as needing a build, given
            ' the cutoff and last build times, are considered. Among those, the first one IsFileOK
            ' accepts decides the result, as in the parameterless version.
            If BuildProcessor.IsBuildNeeded(regenerateOlderThan, reportFile, lastBuild, False) Then
                If ComponentDefinition.IsFileOK(reportFile) Then

                    Dim normalPage As String = reportFile.Name.Replace(reportFile.Extension, ".aspx")
                    Dim mobilePage As String = reportFile.Name.Replace(reportFile.Extension, ".ascx")

                    If File.Exists(Path.Combine(directoryName, normalPage)) Then
                        Return True
                    ElseIf File.Exists(Path.Combine(directoryName, mobilePage)) Then
                        Return True
                    Else
                        Return False
                    End If
                End If
            End If
        Next
        ' False as well when no definition needs a build or none is accepted.
        Return False
    End Function

#End Region

End Class

End Namespace
