Imports GalvaVik.Designer
Imports System.ComponentModel
Imports System.Configuration.Install
Imports Microsoft.Win32
Imports System.Xml
Imports System.Web.UI
Imports System.Windows.Forms

Namespace GalvaVik.Installer

''' <summary>
''' Picked up by installer tools through RunInstaller(True). Install reads the context parameters
''' Dir, Vdir, Framework and SP, then deploys to either IIS or SharePoint.
''' </summary>
<RunInstaller(True)> _
Public Class ApplicationInstaller
    Inherits System.Configuration.Install.Installer

    ' Instance constants 
    Public installDirectory As String = ""
    Public virtualDirectory As String = ""
    Public frameworkVersion As String = ""
    Public isSharePoint As Boolean = False
    Public webConfigPath As String = ""
    Public webConfigContent As String = "" ' Text from the web.config file as a string.

    <STAThread()> _
    Public Overrides Sub Install(ByVal stateSaver As System.Collections.IDictionary)
        MyBase.Install(stateSaver)

        Try
            ' A parameter that is not passed leaves its field at the default empty string or
            ' False.
            If Not (IsNothing(Context.Parameters("Dir"))) Then
                installDirectory = Context.Parameters("Dir")
            End If
            If Not (IsNothing(Context.Parameters("Vdir"))) Then
                virtualDirectory = Context.Parameters("Vdir")
            End If
            If Not (IsNothing(Context.Parameters("Framework"))) Then
                frameworkVersion = Context.Parameters("Framework")
            End If
            If Not (IsNothing(Context.Parameters("SP"))) Then
                ' Only "true" in any letter case selects SharePoint; any other value takes the IIS
                ' path.
                If (Context.Parameters("SP").Equals("true", StringComparison.InvariantCultureIgnoreCase)) Then
                    isSharePoint = True
                End If
            End If
        Catch ex As Exception

        End Try

        WebConfigSettings.InstalledPath = installDirectory
        WebConfigSettings.VirtualPath = virtualDirectory

        ' An empty framework value becomes "20", so from Install the framework check in
        ' DeployInIIS always sees a non-empty value.
        If (frameworkVersion = "") Then
            frameworkVersion = "20"
        End If

        webConfigPath = IO.Path.Combine(installDirectory, "Web.config")
        ' The raw text is read before branching because DeployInIIS searches it and rewrites it.
        webConfigContent = FileManager.ReadTextFile(webConfigPath)

        WebConfigSettings.WebConfigPath = webConfigPath

        ' SharePoint deployment returns early, so no IIS virtual directory is touched.
        If (isSharePoint) Then
            DeployInSharePoint()
            Return
        End If

        DeployInIIS()

    End Sub 'Install

    Public Sub Testing(ByVal installDirectory As String, ByVal virtualDirectory As String, ByVal frameworkVersion As String)
        Me.installDirectory = installDirectory
        Me.virtualDirectory = virtualDirectory
        WebConfigSettings.InstalledPath = installDirectory
        WebConfigSettings.VirtualPath = virtualDirectory

        If (frameworkVersion = "") Then
            frameworkVersion = "20"
        End If
        Me.frameworkVersion = frameworkVersion

        webConfigPath = IO.Path.Combine(installDirectory, "Web.config")
        webConfigContent = FileManager.ReadTextFile(webConfigPath)

        WebConfigSettings.WebConfigPath = webConfigPath

        If (isSharePoint) Then
            DeployInSharePoint()
            Return
        End If

        DeployInIIS()

    End Sub

    Private Sub DeployInIIS()
        ' With an empty Vdir, IIS setup is skipped but the Web.config and database steps below
        ' still run.
        If (virtualDirectory.Length > 0) Then
            ' An IIS virtual directory is created with these settings/flags:
            '   ('ExecPerm', True)      Allow execute of non-DLLs, disabled when impersonation is set
            '   ('PassPerm', False)     Disable read access to web.config
            '   ('UseWinAuth, True)     In Windows domain environment, 
            '                             1. authentication set to Windows instead of cookies 
            '                                and cross domain logins are enabled for single 
            '                                sign-on (with some limitations).
            '                             2. IIS forces impersonation="true" prohibiting impersonation="auto"
            ' ----------------------------------------------------------------------------------------------------------
            Dim ExecPerm As Boolean = True
            Dim PassPerm As Boolean = False
            Dim UseWinAuth As Boolean = False

            ' This is a plain text match, case-sensitive and with this exact spacing and double
            ' quotes. Single quotes or extra spaces are not detected.
            If (webConfigContent.IndexOf("authentication mode=""Windows""") > 0) Then
                UseWinAuth = True ' Windows authentication detected. 
            End If

            ' With Windows Auth, force impersonate true, rather than auto.
            ' IIS is set to force impersonation=true
            If (webConfigContent.IndexOf("identity impersonate=""true""") > 0) Then
                UseWinAuth = True
                ExecPerm = False
            End If

            Dim virtualDirectoryPath As String = VirtualDirectoryManager.GetIISPath("localhost", "1", virtualDirectory)
            ' Only an existing virtual directory is updated; none is created here.
            If VirtualDirectoryManager.VirDirExists(virtualDirectoryPath) Then
                ' Update the virtual directory.
                Dim vdm As New VirtualDirectoryManager()
                vdm.Update(virtualDirectoryPath, installDirectory, True, Nothing, VirtualDirectoryManager.BoolToTrinary(ExecPerm), VirtualDirectoryManager.BoolToTrinary(PassPerm), VirtualDirectoryManager.BoolToTrinary(UseWinAuth))

                ' If there's a need, change the .NET Framework version of the virtual directory.
                If frameworkVersion <> "" Then
                    ' Not needed when IIS 7 is loaded.
                    If Not IIS7ApplicationManager.IsIIS7Loaded Then
                        ' Change the .NET framework version.
                        Dim virtualDirectoryFile As String = VirtualDirectoryManager.GetVirtualDirectoryPath("localhost", "1", virtualDirectory)
                        ' An empty result means the framework registration succeeded.
                        Dim errorMessage As String = AspNet.AspNetRegIIS(frameworkVersion, virtualDirectoryFile)

                        ' If changing the .NET Framework version fails, popup an error message but continue the installer.
                        If errorMessage <> "" Then
                            MessageBox.Show(errorMessage)
                        End If
                    End If
                End If
            End If
        End If

        ' --------------------------------------------------------------------------------------------
        ' Configure the web.config file with database settings.
        Dim applicationName As String = Nothing

        Dim fi As New IO.FileInfo(webConfigPath)
        ' Settings are reloaded from disk. webConfigContent still holds the text read in Install.
        Dim configSettings As WebConfigSettings = New WebConfigSettings(fi)

        Dim se As AppSettingsItem = configSettings.GetAppSetting("ApplicationName")
        If (se IsNot Nothing) Then
            applicationName = se.Value
        End If

        If (Not (IsNothing(applicationName))) Then
            If (applicationName.Length > 0) Then
                If Not (applicationName = virtualDirectory) Then
                    ' Every occurrence of "name/" in the raw text is rewritten. For example, with
                    ' ApplicationName "Shop" and Vdir "Store", "Shop/Default.aspx" becomes
                    ' "Store/Default.aspx". Text not followed by "/" is left as is.
                    webConfigContent = webConfigContent.Replace(applicationName + "/", virtualDirectory + "/")
                    FileManager.WriteTextFile(webConfigPath, webConfigContent, False)
                End If
            End If
        End If

        Try
            Dim localDir As String = installDirectory
            ' A trailing backslash is dropped, so "C:\Sites\App\" becomes "C:\Sites\App".
            If localDir.EndsWith("\") Then
                localDir = localDir.Substring(0, localDir.Length - 1)
            End If

            Dim list As New DatabaseConnectionList()
            ' The dialog appears only when there is at least one connection. applicationName may
            ' still be Nothing here.
            If list.GetConnectionList.Count > 0 Then
                Dim dialog As New DatabaseConnectionsDialog(list, applicationName, localDir)
                dialog.ShowDialog()
            End If

        Catch ex As Exception
            ' Not worried if the database connections fail.
            MessageBox.Show("Exception: " & ex.Message)
        End Try

    End Sub

    Friend Sub DeployInSharePoint()

        Dim virtualPath As String, localPath As String
        Dim designPath As String, themesPath As String
        Dim resourcePath As String

        ' The connections dialog gets the original Dir parameter, not the folder the user picks
        ' below.
        Dim localDir As String = installDirectory

        '----------------------------------------------------------------------------------------
        ' Gets the SharePoint path information from the user.
        Dim installDirectoryOut As String = ""
        ' If the dialog throws, installDirectoryOut stays "". Directory.Exists("") is False, so
        ' the method returns without changes.
        Dim virtualDirectoryOut As String = virtualDirectory

        Try
            Dim dialog As New SharePointDeploy()
            dialog.tbxInstallPath.Text = installDirectory
            dialog.tbxSharepointPath.Text = virtualDirectory
            dialog.ShowDialog()

            installDirectoryOut = dialog.tbxInstallPath.Text
            virtualDirectoryOut = dialog.tbxSharepointPath.Text
        Catch ex As Exception
            ' Not worried if getting the path informatio from the user fails.
            MessageBox.Show("Exception: " & ex.Message)
        End Try

        ' The chosen directory does not exist.
        If Not (IO.Directory.Exists(installDirectoryOut)) Then
            ' User canceled out.
            Return
        End If

        ' The chosen directory does not exist.
        If Not (IO.Directory.Exists(virtualDirectoryOut)) Then
            ' User canceled out.
            Return
        End If

        ' From here on, the configuration being edited is the one in the user's chosen install
        ' folder.
        webConfigPath = IO.Path.Combine(installDirectoryOut, "Web.config")
        WebConfigSettings.WebConfigPath = webConfigPath

        Dim fi As New IO.FileInfo(webConfigPath)
        ' This shared flag is set before the settings object is built and is never reset here.
        WebConfigSettings.IgnoreFileMap = True

        Dim configSettings As WebConfigSettings = New WebConfigSettings(fi)

        '----------------------------------------------------------------------------------------
        ' Get the application name.
        Dim applicationName As String = Nothing

        Dim se As AppSettingsItem = configSettings.GetAppSetting("ApplicationName")
        If (se IsNot Nothing) Then
            applicationName = se.Value
        End If

        Try
            If localDir.EndsWith("\") Then
                localDir = localDir.Substring(0, localDir.Length - 1)
            End If

            Dim list As New DatabaseConnectionList()
            If list.GetConnectionList.Count > 0 Then
                Dim dialog As New DatabaseConnectionsDialog(list, applicationName, localDir)
                dialog.ShowDialog()
            End If

        Catch ex As Exception
            MessageBox.Show("Exception: " & ex.Message)
            ' Not worried if the database connections fail.
        End Try
        ' The dialog saved the connections in Web.config: go on from the file as it now is.
        configSettings = New WebConfigSettings(fi)

        '----------------------------------------------------------------------------------------
        ' Removing unused sections of web.config before commiting the file
        Dim siteMapNode As Xml.XmlNode = configSettings.GetSystemElement("siteMap")
        ' The siteMap providers are captured before that section is removed. Web.config must
        ' contain a siteMap element, otherwise siteMapNode is Nothing and this call fails.
        Dim SiteMapProviderList As Xml.XmlNodeList = siteMapNode.SelectNodes("providers/add")

        configSettings.RemoveSystemSetting("roleManager")
        configSettings.RemoveSystemSetting("siteMap")
        configSettings.RemoveSystemSetting("authentication")
        configSettings.RemoveSystemSetting("sessionState")

        ' Page Processing, add viewstate
        Dim setting As AppSettingsItem = configSettings.GetAppSetting("WebServer")
        ' The WebServer appSetting must exist, or setting is Nothing.
        configSettings.SetAppSetting("WebServer", setting.Value)

        configSettings.SetSystemSetting("pages", "enableSessionState", "true")
        configSettings.SetSystemSetting("pages", "enableViewState", "true")
        configSettings.SetSystemSetting("pages", "enableViewStateMac", "true")

        ' Remove <customeErrors ...> for Sharepoint
        configSettings.RemoveSystemSetting("customErrors")

        ' This writes the install folder's Web.config. The SharePoint folder's Web.config is
        ' opened separately further down.
        configSettings.Write(webConfigPath)

        '----------------------------------------------------------------------------------------
        ' Uses the install path information from the user.
        '
        ' Copy the Bin\*.dll files to the SharePoint location.
        localPath = IO.Path.Combine(installDirectoryOut, "Bin")
        virtualPath = IO.Path.Combine(virtualDirectoryOut, "Bin")

        ' Both Bin folders must exist. GetFiles throws for a missing source, and Copy throws for a
        ' missing target folder.
        Dim files As String() = IO.Directory.GetFiles(localPath)
        Dim SecureDllFiles As New Generic.List(Of String)

        Dim file As String, ext As String, dllName As String, secureBin As String
        For Each file In files
            ext = IO.Path.GetExtension(file)

            If (ext.Equals(".dll", StringComparison.InvariantCultureIgnoreCase)) Then
                dllName = IO.Path.GetFileName(file)

                ' SharePoint's own assemblies are never copied.
                If Not (dllName.Equals("Microsoft.SharePoint.Security.dll", System.StringComparison.InvariantCultureIgnoreCase) OrElse
                        dllName.Equals("Microsoft.SharePoint.dll", System.StringComparison.InvariantCultureIgnoreCase)) Then
                    secureBin = IO.Path.Combine(virtualPath, IO.Path.GetFileName(file))

                    ' Existing target files are not overwritten and are not added to
                    ' SecureDllFiles, so only newly copied assemblies get marked as safe.
                    If Not IO.File.Exists(secureBin) Then
                        IO.File.Copy(file, secureBin)
                        SecureDllFiles.Add(secureBin)
                    End If
                End If
            End If
        Next

        '----------------------------------------------------------------------------------------
        ' Copy the App_Themes files (except core.css) from the user location.
        designPath = IO.Path.Combine(installDirectoryOut, "App_Themes")
        ' GetDirectories returns full paths. The prefix is stripped below, so
        ' "C:\Out\App_Themes\Blue" becomes "Blue".
        Dim themes As String() = IO.Directory.GetDirectories(designPath)
        themesPath = IO.Path.Combine(virtualDirectoryOut, "App_Themes")

        Dim dirName As String, themeDir As String, theme As String
        For Each dirName In themes
            theme = dirName.Replace(designPath & IO.Path.DirectorySeparatorChar, "")
            themeDir = IO.Path.Combine(themesPath, theme)

            ' A theme folder that already exists in the target is skipped as a whole, including
            ' any new files in it.
            If Not (IO.Directory.Exists(themeDir)) Then
                IO.Directory.CreateDirectory(themeDir)

                files = IO.Directory.GetFiles(dirName)
                Dim designFile As String, themeFile As String, filename As String
                For Each designFile In files
                    filename = IO.Path.GetFileName(designFile)
                    ' core.css is never copied into a theme.
                    If Not (filename.Equals("core.css", StringComparison.InvariantCultureIgnoreCase)) Then
                        themeFile = IO.Path.Combine(themeDir, filename)

                        If Not IO.File.Exists(themeFile) Then
                            IO.File.Copy(designFile, themeFile)
                        End If
                    End If
                Next
            End If
        Next

        '----------------------------------------------------------------------------------------
        ' Create the App_GlobalResources directory, copy the resx files from the user location.
        Dim designResourcesPath As String = IO.Path.Combine(installDirectoryOut, "App_GlobalResources")
        resourcePath = IO.Path.Combine(virtualDirectoryOut, "App_GlobalResources")

        ' The source App_GlobalResources folder must exist; the target folder is created on
        ' demand.
        files = IO.Directory.GetFiles(designResourcesPath)
        If Not IO.Directory.Exists(resourcePath) Then
            IO.Directory.CreateDirectory(resourcePath)
        End If
        Dim designResource As String, resource As String
        For Each designResource In files
            ' The extension check is case-sensitive, so ".RESX" files are not copied.
            If (IO.Path.GetExtension(designResource) = ".resx") Then
                resource = IO.Path.Combine(resourcePath, IO.Path.GetFileName(designResource))
                If Not IO.File.Exists(resource) Then
                    IO.File.Copy(designResource, resource)
                End If
            End If
        Next

        '----------------------------------------------------------------------------------------
        ' Open the web.config file in the SharePoint directory.
        webConfigPath = IO.Path.Combine(virtualDirectoryOut, "Web.config")
        ' Safe-control entries go into the SharePoint site's own Web.config, not the one written
        ' above.
        WebConfigSettings.WebConfigPath = webConfigPath

        fi = New IO.FileInfo(webConfigPath)
        WebConfigSettings.IgnoreFileMap = True

        configSettings = New WebConfigSettings(fi)

        ' Mark the copied bin directory dll files as safe.
        Dim dllFile As String, secureDllName As String, safeName As String

        For Each dllFile In SecureDllFiles
            secureDllName = IO.Path.GetFileNameWithoutExtension(dllFile)

            ' The safe name is the file name without its extension, so "Foo.Bar.dll" becomes
            ' "Foo.Bar".
            safeName = secureDllName
            configSettings.SetSharePointSafe(secureDllName, safeName)
        Next

        For Each provider As Xml.XmlNode In SiteMapProviderList
        Next
    End Sub

    Public Overrides Sub Commit(ByVal savedState As System.Collections.IDictionary)
        MyBase.Commit(savedState)
    End Sub 'Commit

    ''' <summary>
    ''' Only the base behaviour runs. Copied files and configuration edits made during Install are
    ''' not reverted here.
    ''' </summary>
    Public Overrides Sub Rollback(ByVal savedState As System.Collections.IDictionary)
        MyBase.Rollback(savedState)
    End Sub 'Rollback

    Public Overrides Sub Uninstall(ByVal savedState As System.Collections.IDictionary)
        MyBase.Uninstall(savedState)
    End Sub 'Uninstall

End Class


End Namespace
