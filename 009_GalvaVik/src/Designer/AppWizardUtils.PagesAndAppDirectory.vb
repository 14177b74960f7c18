' Supports the application wizard by setting up a new or edited application: it creates and checks
' the application folder, builds the project from a template, writes the AppInfo settings, applies
' predefined pages and updates culture settings. Progress and failures are reported through
' StatusMessage.Show at Trace priority, and folder and template failures are rethrown as
' exceptions. ProcessPages writes the chosen theme into AppInfoSettings.Current.
' CreateOrUpdateAppInfoFile saves its settings object and then sets the overwrite flag on
' AppInfoSettings.Current, so later writes such as ProcessPages go to that shared object.
' IsDesignerApp separately decides from the folder layout whether a directory holds a designer
' application.
Imports System.Management
Imports GalvaVik.Designer.SchemaManagement

Namespace Designer
Partial Friend Class AppWizardUtils

#Region "Process Pages."

    ''' <summary>
    ''' Sets the status callback and the application directory on the predefined page manager before
    ''' calling Process, so Process works with them. There is no Catch, so any exception from
    ''' Process reaches the caller and the theme is not recorded.
    ''' </summary>
    Friend Shared Sub ProcessPages(ByVal selectedTables As List(Of XmlTableDefinition), _
                                   ByVal schemaMgr As SchemaManager, _
                                   ByVal predefinedMgr As PredefinedPageManger, _
                                   ByVal reportStatusProc As SchemaManagement.StatusMessage.ReportStatusCallBack, _
                                   Optional ByVal creatingNewApp As Boolean = False, _
                                   Optional ByVal addMobileToApp As Boolean = False)

        Try

            predefinedMgr.ReportStatusProc = reportStatusProc
            predefinedMgr.ApplicationSourcePath = SharedUtils.GetApplicationDirectory()
            predefinedMgr.Process(creatingNewApp, selectedTables, schemaMgr, addMobileToApp)

            ' The manager's theme is read only after Process returns and is stored in the shared
            ' current settings at Large device size; nothing is saved to disk here.
            Dim theme As String = predefinedMgr.ApplicationTheme
            AppInfoSettings.Current.SetOptionValue("Theme", theme, Nothing, Cdf.Constants.DeviceSizeEnum.Large)

        Finally

        End Try

    End Sub

#End Region

#Region "Status Reporting"

    ''' <summary>
    ''' Displays a Status Message to the Message Window
    ''' </summary>
    ''' <param name="message">Message argument to be displayed</param>
    ''' <remarks></remarks>
    Private Shared Sub ReportStatus(ByVal message As SchemaManagement.StatusMessage)
        ' A null message is ignored without showing anything.
        If message Is Nothing Then
            Exit Sub
        End If

        ' Maps message type to level and priority. Information and Success show at Normal
        ' priority, while InternalError and Warning show at High. Any other type falls through and
        ' nothing is shown.
        If (message.Type = SchemaManagement.StatusMessage.MessageType.Information) Then
            SchemaManagement.StatusMessage.Show(StatusMessage.MessageLevel.Information, message.Message, StatusMessage.MessagePriority.Normal, True)

        ElseIf (message.Type = SchemaManagement.StatusMessage.MessageType.Success) Then
            ' Pump out the message for success.
            SchemaManagement.StatusMessage.Show(StatusMessage.MessageLevel.Success, message.Message, StatusMessage.MessagePriority.Normal, True)

        ElseIf (message.Type = SchemaManagement.StatusMessage.MessageType.InternalError) Then
            ' Pump out the error message.
            SchemaManagement.StatusMessage.Show(StatusMessage.MessageLevel.InternalError, message.Message, StatusMessage.MessagePriority.High, True)

        ElseIf (message.Type = SchemaManagement.StatusMessage.MessageType.Warning) Then
            SchemaManagement.StatusMessage.Show(StatusMessage.MessageLevel.Warning, message.Message, StatusMessage.MessagePriority.High, True)

        End If
    End Sub

#End Region

#Region "Project Setup Functions"

    ''' <summary>
    ''' Copy project Template Files to the destination directory.
    ''' </summary>
    ''' <param name="appShortName">Name of the application.</param>
    ''' <param name="appNamespace">Namespace for the application.</param>
    ''' <param name="appDir">Directory in which the application will be 
    ''' created.</param>
    ''' <param name="appCodeLang">Code language for the application.</param>
    ''' <param name="appType">Determines fat or thin application.</param>
    ''' <param name="vsVersion">VS Project version to be used </param>
    ''' <remarks>None.</remarks>
    Private Shared Sub CopyProjectTemplateFiles(ByVal appShortName As String, _
                ByVal appNamespace As String, _
                ByVal appDir As String, _
                ByVal appCodeLang As CodeLanguage, _
                ByVal appType As SharedUtils.ApplicationProjectType, _
                ByVal spType As SharedUtils.SharePointType, _
                ByVal vsVersion As String, _
                ByVal entityFramework As Boolean, ByVal vsForSolutionFile As String)

        ' Resolves the template folder from language, project type, SharePoint type and VS
        ' version, then passes it with the destination directory to ProjectUtils.CreateProject. An
        ' exception from either call is rethrown to the caller.
        Try
            ' Get the project template path.
            Dim projectTemplatePath As String = _
                    CommonUtils.GetProjectTemplatePath(appCodeLang, appType, spType, vsVersion)

            ProjectUtils.CreateProject(appShortName, appNamespace, appCodeLang, appType, spType, vsVersion, entityFramework, appDir, projectTemplatePath, vsForSolutionFile, Nothing)

        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' Create application directory.
    ''' </summary>
    ''' <param name="dirPath">Path of the directory to be created.</param>
    ''' <param name="appName">Name of the application.</param>
    ''' <remarks>Does not return a value. Any errors are logged
    ''' and rethrown.</remarks>
    Private Shared Sub CreateAppDirectory(ByVal dirPath As String, _
                                          ByVal appName As String)

        ' Shown at Trace priority before any folder work, so the name appears even if creation
        ' then fails.
        StatusMessage.Show(StatusMessage.MessageLevel.Information, "Creating " + appName, StatusMessage.MessagePriority.Trace, True)

        Dim dirSplit As Integer     ' Save the application
        Dim appRootDir As String    ' root directory path.
        Try
            ' Finds the parent folder from the last backslash. For example, "C:\Apps\MyApp" gives
            ' index 7 and appRootDir "C:\Apps". With no backslash, appRootDir stays unset, and it
            ' is only used in the error message below.
            dirSplit = dirPath.LastIndexOf("\")

            If dirSplit >= 0 Then
                appRootDir = dirPath.Substring(0, dirSplit)
            End If

        Catch e As Exception
            ' The new exception carries only the message text, so the original exception details
            ' are available only through the logged entry.
            Dim message As String = "Could not set permissions on folder " _
                                    + appRootDir
            CommonUtils.LogException(e, message, "ProcessNewApplication.CreateAppDirectory()", EventLogEntryType.Warning)
            Throw New Exception(message)
        End Try

        Dim dirExisted As Boolean = False
        Dim dirCreated As Boolean = False

        ' The folder is created only when it is missing, then checked again. dirCreated becomes
        ' True whenever the folder exists afterwards, whether it was just created or was already
        ' there.
        Try
            If Not IO.Directory.Exists(dirPath) Then
                dirExisted = True
                IO.Directory.CreateDirectory(dirPath)
            End If

            If IO.Directory.Exists(dirPath) Then
                dirCreated = True

                StatusMessage.Show(StatusMessage.MessageLevel.Information, _
                                   "Created application folder at " + dirPath + ".", _
                                   StatusMessage.MessagePriority.Trace, True)


            End If
        Catch excep As Exception

            ' The underlying error text is added to the message, which is shown, logged as a
            ' warning and thrown as a new exception.
            Dim msg As String = "Could not create the application folder " + dirPath + ". The Error was " + excep.Message

            StatusMessage.Show(StatusMessage.MessageLevel.InternalError, msg, StatusMessage.MessagePriority.Trace, True)

            CommonUtils.LogException(excep, msg, "ProcessNewApplication.CreateAppDirectory()", EventLogEntryType.Warning)
            Throw New Exception(msg)
        End Try

        ' This branch is reached when creation raised no error but the folder still does not
        ' exist. The same guidance is shown as three status lines and then thrown as one
        ' CRLF-joined message.
        If (Not dirCreated) Then
            StatusMessage.Show(StatusMessage.MessageLevel.InternalError, _
                               "The folder """ + dirPath + """ cannot be created.", _
                               StatusMessage.MessagePriority.Trace, True)

            StatusMessage.Show(StatusMessage.MessageLevel.InternalError, _
                               "You may need to grant write permissions on the " _
                               + dirPath + _
                               " folder to the logged in user or remove the read-only attribute.", _
                               StatusMessage.MessagePriority.Trace, True)

            StatusMessage.Show(StatusMessage.MessageLevel.InternalError, _
                               "Alternatively, you may choose a different directory.", _
                               StatusMessage.MessagePriority.Trace, True)

            Dim errMsg As String = "The folder """ + dirPath + """ cannot be created." & vbCrLf & _
                                   "You may need to grant write permissions on the " + dirPath + _
                                   " folder to the logged in user or remove the read-only attribute." & vbCrLf & _
                                   "Alternatively, you may choose a different folder."

            Throw New Exception(errMsg)
        Else
            ' Even an existing folder must pass WizardUtils.TestDirectoryPermissions. A False
            ' result is shown and thrown, so a normal return means the folder exists and passed
            ' that test.
            If Not WizardUtils.TestDirectoryPermissions(dirPath) Then

                Dim msg As String = "GalvaVik Designer is unable to gain necessary write access to the application's directory: """ _
                                            + dirPath + """.  You may need to grant write permissions on the " _
                                            + dirPath + " folder to the logged in user or remove the read-only attribute."

                StatusMessage.Show(StatusMessage.MessageLevel.InternalError, msg, StatusMessage.MessagePriority.Trace, True)

                Throw New Exception(msg)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Create or updates the AppInfo.xml file with all the application settings
    ''' </summary>
    Private Shared Sub CreateOrUpdateAppInfoFile(ByVal isEditMode As Boolean, _
                                                 ByVal appShortName As String, _
                                                 ByVal appNameSpace As String, _
                                                 ByVal appType As String, _
                                                 ByVal appDir As String, _
                                                 ByVal appVirtualDir As String, _
                                                 ByVal theme As String, _
                                                 ByVal spType As String, _
                                                 Optional ByVal aiSettings As AppInfoSettings = Nothing)

        ' Uses the caller's settings object when one is given, and otherwise loads one with the
        ' main form's read-only overwrite flag. Either way, the flag is then set again on the
        ' object that is used.
        Dim aiSetting As AppInfoSettings
        If aiSettings IsNot Nothing Then
            aiSetting = aiSettings
        Else
            aiSetting = AppInfoSettings.GetApplicationSettings(GalvaVik.DesignerUI.Main.MainForm.Instance.CanOverwriteReadOnlyFiles)
        End If

        aiSetting.CanOverwriteReadOnlyFiles = GalvaVik.DesignerUI.Main.MainForm.Instance.CanOverwriteReadOnlyFiles

        ' In edit mode the identity, version and mobile defaults are skipped. Only
        ' VirtualDirectory, Theme and the chart options below are rewritten before saving.
        Dim SupportedVersion As String = SharedUtils.GetVersionMajorMinorBuild()
        If Not isEditMode Then
            aiSetting.SetOptionValue("Name", appShortName, Nothing, Cdf.Constants.DeviceSizeEnum.Large)
            aiSetting.SetOptionValue("Short_Name", appShortName, Nothing, Cdf.Constants.DeviceSizeEnum.Large)
            aiSetting.SetOptionValue("Namespace", appNameSpace, Nothing, Cdf.Constants.DeviceSizeEnum.Large)
            aiSetting.SetOptionValue("ApplicationType", appType, Nothing, Cdf.Constants.DeviceSizeEnum.Large)
            ' A null or empty SharePoint type writes nothing, so any existing SharePointType value
            ' is left as it is.
            If Not String.IsNullOrEmpty(spType) Then
                aiSetting.SetOptionValue("SharePointType", spType, Nothing, Cdf.Constants.DeviceSizeEnum.Large)
            End If

            aiSetting.SetOptionValue("Directory", appDir, Nothing, Cdf.Constants.DeviceSizeEnum.Large)
            ' On creation, OriginalVersion and Version both receive the same trimmed
            ' major.minor.build string.
            aiSetting.SetOptionValue("OriginalVersion", Trim(SupportedVersion), Nothing, Cdf.Constants.DeviceSizeEnum.Large)
            aiSetting.SetOptionValue("Version", Trim(SupportedVersion), Nothing, Cdf.Constants.DeviceSizeEnum.Large)

            ' Android defaults go under GeneralAppOptions/AndroidAppProperties: the short name,
            ' version code "1", version name "1.0" and an empty URL.
            aiSetting.SetOptionValue("AndroidAppName", appShortName, "GeneralAppOptions/AndroidAppProperties", Cdf.Constants.DeviceSizeEnum.Large)
            aiSetting.SetOptionValue("VersionCode", "1", "GeneralAppOptions/AndroidAppProperties", Cdf.Constants.DeviceSizeEnum.Large)
            aiSetting.SetOptionValue("VersionName", "1.0", "GeneralAppOptions/AndroidAppProperties", Cdf.Constants.DeviceSizeEnum.Large)
            aiSetting.SetOptionValue("AndroidURL", "", "GeneralAppOptions/AndroidAppProperties", Cdf.Constants.DeviceSizeEnum.Large)

            ' Builds the key password from the short name, using "MyApp" when the name is empty,
            ' and pads it with the counters 1, 2, 3… until it is six characters long. For example,
            ' "Inv" becomes "Inv123", an empty name becomes "MyApp1" and "A" becomes "A12345".
            Dim passwordString As New System.Text.StringBuilder()
            passwordString.Append(appShortName)
            Dim i As Integer = 1
            If String.IsNullOrEmpty(appShortName) Then
                passwordString.Append("MyApp")
            End If

            ' lengthOfString is an Object, so the comparison and the addition are late-bound. If
            ' anything in the loop throws, "MyApp1" is appended to whatever was built so far.
            Dim lengthOfString As Object = passwordString.Length
            Try
                While lengthOfString < 6
                    passwordString.Append(i)
                    i = i + 1
                    lengthOfString = lengthOfString + 1
                End While

            Catch
                passwordString.Append("MyApp1")
            End Try

            aiSetting.SetOptionValue("Password", passwordString.ToString(), "GeneralAppOptions/AndroidAppProperties/AndroidKeyGenerationOptions", Cdf.Constants.DeviceSizeEnum.Large)
            ' KeyAlias and the iOS app name take the short name unchanged, with no "MyApp"
            ' fallback when it is empty.
            aiSetting.SetOptionValue("KeyAlias", appShortName, "GeneralAppOptions/AndroidAppProperties/AndroidKeyGenerationOptions", Cdf.Constants.DeviceSizeEnum.Large)
            aiSetting.SetOptionValue("iOSAppName", appShortName, "GeneralAppOptions/iOSAppProperties", Cdf.Constants.DeviceSizeEnum.Large)


        End If
        ' These two options are written in both create and edit mode.
        aiSetting.SetOptionValue("VirtualDirectory", appVirtualDir, Nothing, Cdf.Constants.DeviceSizeEnum.Large)
        aiSetting.SetOptionValue("Theme", theme, Nothing, Cdf.Constants.DeviceSizeEnum.Large)

        'Put the charts settings from theme to AppInfo
        Dim xmlDoc As New System.Xml.XmlDocument
        ' Reads chart defaults from the theme's ThemeForCharts.xml under "Design Themes". If the
        ' file is missing or malformed, Load throws and the method exits before SaveAppSettings is
        ' called.
        Dim chartsSettingsPath As String = SharedUtils.GetCombinedPath("Design Themes", theme, "ThemeForCharts.xml")
        xmlDoc.Load(chartsSettingsPath)

        ' Each child element of the root names one chart setting, and each node inside it supplies
        ' a value through InnerText. Every inner node makes one SetOptionValue call with that
        ' setting's name, and names not listed below are skipped.
        Dim themeForChartsNodes As System.Xml.XmlNodeList = xmlDoc.DocumentElement.ChildNodes

        For Each childNode As System.Xml.XmlNode In themeForChartsNodes
            For Each itemNode As System.Xml.XmlNode In childNode.ChildNodes
                'Background Color
                If (childNode.Name.Equals("BackgroundColor")) Then
                    ' Background, grid, plain color and palette values go under
                    ' GeneralAppOptions/ChartsConfiguration, while the two font values go one
                    ' level deeper under Fonts.
                    Dim bgColor As String = itemNode.InnerText
                    aiSetting.SetOptionValue("BackgroundColor", bgColor, "GeneralAppOptions/ChartsConfiguration", Cdf.Constants.DeviceSizeEnum.Large)
                Else
                    'Font Color
                    If (childNode.Name.Equals("FontColor")) Then
                        Dim fontColor As String = itemNode.InnerText
                        aiSetting.SetOptionValue("FontColor", fontColor, "GeneralAppOptions/ChartsConfiguration/Fonts", Cdf.Constants.DeviceSizeEnum.Large)
                    Else
                        'Font Type
                        If (childNode.Name.Equals("FontType")) Then
                            Dim fontType As String = itemNode.InnerText
                            aiSetting.SetOptionValue("FontType", fontType, "GeneralAppOptions/ChartsConfiguration/Fonts", Cdf.Constants.DeviceSizeEnum.Large)
                        Else
                            'Grid Color
                            If (childNode.Name.Equals("GridColor")) Then
                                Dim gridColor As String = itemNode.InnerText
                                aiSetting.SetOptionValue("GridColor", gridColor, "GeneralAppOptions/ChartsConfiguration", Cdf.Constants.DeviceSizeEnum.Large)
                            Else
                                'Color
                                If (childNode.Name.Equals("Color")) Then
                                    Dim color As String = itemNode.InnerText
                                    aiSetting.SetOptionValue("Color", color, "GeneralAppOptions/ChartsConfiguration", Cdf.Constants.DeviceSizeEnum.Large)
                                Else
                                    ' Color Palettes
                                    If (childNode.Name.Equals("ColorPalette")) Then
                                        Dim colorPallete As String = itemNode.InnerText
                                        aiSetting.SetOptionValue("ColorPalette", colorPallete, "GeneralAppOptions/ChartsConfiguration", Cdf.Constants.DeviceSizeEnum.Large)
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            Next
        Next

        ' reload changes, so everything saves correctly

        aiSetting.SaveAppSettings()

        ' After saving, the settings are loaded again with the overwrite flag, but the returned
        ' object is not kept here. The flag is then set on AppInfoSettings.Current, the object
        ' that ProcessPages writes its theme to.
        AppInfoSettings.GetApplicationSettings(GalvaVik.DesignerUI.Main.MainForm.Instance.CanOverwriteReadOnlyFiles)
        AppInfoSettings.Current.CanOverwriteReadOnlyFiles = GalvaVik.DesignerUI.Main.MainForm.Instance.CanOverwriteReadOnlyFiles
        ' The status text tells the user whether AppInfo.xml was updated (edit mode) or created.
        If isEditMode Then
            StatusMessage.Show(StatusMessage.MessageLevel.Information, "Updated application information file AppInfo.xml.", StatusMessage.MessagePriority.Trace, True)
        Else
            StatusMessage.Show(StatusMessage.MessageLevel.Information, "Created application information file AppInfo.xml.", StatusMessage.MessagePriority.Trace, True)
        End If

    End Sub

    ''' <summary>
    ''' Update Locale and Resx Info for the Application
    ''' </summary>
    Private Shared Sub UpdateCulture(ByVal formatting As String, _
                                     ByVal messages As String, _
                                     ByVal multiLingual As Boolean, _
                                     ByVal selectedLanguages As ArrayList, _
                                     ByVal resourceManager As Globalization.ResxManager)

        ' Passes every argument unchanged to ApplicationFunctions.UpdateCultureInfo and does no
        ' work of its own.
        ApplicationFunctions.UpdateCultureInfo(formatting, messages, multiLingual, selectedLanguages, resourceManager)

    End Sub

    ''' <summary>
    ''' Determine that the project file is present in case of Designer Apps
    ''' </summary>
    Friend Shared Function IsDesignerApp(ByVal directoryPath As String, ByVal appName As String) As Boolean
        ' Returns True only when three things hold: a DataAccess or "Data Access Layer" folder
        ' exists, a Shared folder exists, and a project file named after appName with either the
        ' VB or the C# extension exists. For example, appName "Sales" looks for
        ' directoryPath\Sales with each extension.
        If (IO.Directory.Exists(directoryPath + "\DataAccess") OrElse IO.Directory.Exists(directoryPath + "\Data Access Layer")) Then
            If IO.Directory.Exists(directoryPath + "\Shared") Then
                ' The folders alone are not enough. If neither language's project file is present,
                ' the directory is not treated as a designer app.
                If (IO.File.Exists(directoryPath & "\" & appName & "." & CommonUtils.GetProjectFileExtension(CodeLanguage.VB)) = False AndAlso IO.File.Exists(directoryPath & "\" & appName & "." & CommonUtils.GetProjectFileExtension(CodeLanguage.CSharp)) = False) Then
                    Return False
                End If
                Return True
            End If
        End If
        Return False
    End Function

#End Region

End Class
End Namespace
