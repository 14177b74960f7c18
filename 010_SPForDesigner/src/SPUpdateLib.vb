' Finishes a SharePoint feature deployment by locating a web application from the feature's scope,
' taking the physical folder of its first IIS zone, and copying one application's design assets
' from resources\appName under that folder into the web application. The web.config step reads
' appName_Menu.config, stores it and the web app in shared fields, and runs UpdateWebConfigUsingSP
' with elevated privileges; that method reports failures only by appending to DebugLogText, which
' the caller then writes to a timestamped log. The .resx and theme steps add missing files and
' never overwrite existing ones. Any failed step clears a flag, and once every step has run an
' exception naming the log file is thrown. The deactivation path performs no work.
Imports System.Xml
Imports System.IO

Imports Microsoft.SharePoint
Imports Microsoft.SharePoint.Administration
Imports SPForDesigner.WebConfigSettings

''' <summary>
''' Feature receiver that hands activation and deactivation to SPUpdateLib; install and uninstall do
''' nothing.
''' </summary>
Public Class FinishDesignerDeployment
    Inherits SPFeatureReceiver

    Public Overrides Sub FeatureActivated(ByVal properties As SPFeatureReceiverProperties)
        SPUpdateLib.Finish_Deployment(properties)
    End Sub

    ''' <summary>
    ''' Deactivate_Deployment's shown body is empty, so activation changes and copied files stay in
    ''' place after deactivation.
    ''' </summary>
    Public Overrides Sub FeatureDeactivating(ByVal properties As SPFeatureReceiverProperties)
        SPUpdateLib.Deactivate_Deployment(properties)
    End Sub

    Public Overrides Sub FeatureInstalled(ByVal properties As SPFeatureReceiverProperties)
    End Sub

    Public Overrides Sub FeatureUninstalling(ByVal properties As SPFeatureReceiverProperties)
    End Sub

End Class


''' <summary>
''' Shared fields carry input into UpdateWebConfigUsingSP because the CodeToRunElevated delegate
''' takes no arguments, so every call to Finish_Deployment overwrites them.
''' </summary>
Public Class SPUpdateLib
    ''' <summary>
    ''' GetLogFileName replaces this default before the copy steps run, so a log written from
    ''' Finish_Deployment goes to the per-run file.
    ''' </summary>
    Public Shared DebugLogFile As String = "c:\temp\debug.txt"
    ''' <summary>
    ''' Collects messages from UpdateWebConfigUsingSP; it is cleared before each elevated call so
    ''' only that run's errors decide success.
    ''' </summary>
    Public Shared DebugLogText As String = ""

    Public Shared MYappName As String = ""
    ''' <summary>
    ''' Both fields must be set before UpdateWebConfigUsingSP runs; it reads them and nothing else.
    ''' </summary>
    Private Shared MYAppModFile As XmlDocument = Nothing
    Private Shared MYwebApp As SPWebApplication = Nothing

    ''' <summary>
    ''' Resolves the app name and physical site folder from the feature, then delegates to the
    ''' overload that does the copying.
    ''' </summary>
    Public Shared Sub Finish_Deployment(ByVal properties As SPFeatureReceiverProperties)
        ' the directory name of the solution
        Dim name As String = properties.Definition.DisplayName()
        ' Replace removes every occurrence, not just a suffix: a feature named "MyApp_Deploy"
        ' yields "MyApp".
        Dim appName As String = name.Replace("_Deploy", "")

        ' get the web app
        Dim webApp As SPWebApplication = Nothing
        Dim webAppCollection As SPWebApplicationCollection = Nothing

        Dim sUrl As String = ""
        ' May return Nothing for farm-scoped or unknown parents, or when no web application has
        ' the feature.
        webApp = GetWebAppFromProperty(properties)

        ' get the URL path for the web app
        Dim iisSetting As SPIisSettings
        ' If webApp is Nothing, reading IisSettings throws; the catch leaves sUrl empty, so the
        ' checks below exit quietly without writing a log.
        Try
            ' Only the first zone in dictionary enumeration order is used; other zones' folders
            ' receive no assets.
            For Each zoneSetting As KeyValuePair(Of SPUrlZone, SPIisSettings) In webApp.IisSettings
                iisSetting = zoneSetting.Value
                ' Path is the zone's IIS folder, so sUrl holds a physical directory, not a URL.
                sUrl = iisSetting.Path.FullName
                Exit For
            Next
        Catch ex As Exception
            sUrl = ""
        End Try

        If IsNothing(webApp) Then
            Exit Sub
        End If

        If String.IsNullOrEmpty(sUrl) Then
            Exit Sub
        End If

        ' we've got the SP web-application, so calls a function to deploy
        Finish_Deployment(appName, sUrl, webApp)

    End Sub

    ''' <summary>
    ''' Check if the webapp has a feature activated or not...
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Shared Function HasFeature(ByVal webApp As SPWebApplication, featureName As String) As Boolean
        ' Matches on exact, case-sensitive display name among features activated on the web
        ' application; the first hit returns True.
        For Each feature As SPFeature In webApp.Features
            If feature.Definition.DisplayName = featureName Then
                Return True
            End If
        Next

        Return False
    End Function

    ''' <summary>
    ''' Get (one) web application that has a feature activated
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Shared Function GetWebAppFromProperty(ByVal properties As SPFeatureReceiverProperties) As SPWebApplication

        Dim sSolutionDirectoryName As String = properties.Definition.DisplayName

        Dim web As SPWeb = Nothing
        Dim site As SPSite = Nothing
        Dim siteColl As SPSiteCollection = Nothing
        Dim webApp As SPWebApplication = Nothing
        Dim service As SPWebService = Nothing
        Dim farm As SPFarm = Nothing
        Dim scopeName As String = ""
        Dim scopeObject As String = ""

        ' The parent's type depends on the feature's scope, and each branch turns it into the
        ' owning web application.
        Dim parent As Object = properties.Feature.Parent
        If TypeOf parent Is SPWeb Then
            ' SharePoint site
            web = DirectCast(parent, SPWeb)
            webApp = web.Site.WebApplication
        ElseIf TypeOf parent Is SPSite Then
            ' SharePoint site
            scopeName = "SPSite"
            site = DirectCast(parent, SPSite)
            ' Resolves the web application from the site collection's URL.
            webApp = SPWebApplication.Lookup(New Uri(site.Url))
        ElseIf TypeOf parent Is SPSiteCollection Then
            ' site collection
            scopeName = "SPSiteCollection"
            siteColl = DirectCast(parent, SPSiteCollection)
            webApp = siteColl.WebApplication
        ElseIf TypeOf parent Is SPWebApplication Then
            ' web Application
            scopeName = "SPWebApplication"
            webApp = DirectCast(parent, SPWebApplication)
        ElseIf TypeOf parent Is SPWebService Then
            ' web Service
            scopeName = "SPWebService"
            ' A farm-level activation arrives as the web service; the loop picks the first web
            ' application that also has a feature with this display name, and returns Nothing if
            ' none does.
            service = DirectCast(parent, SPWebService)
            ' When farm activation a "SPFarm-scoped" feature, instead we try to find a web-app with the feature 
            For Each webApp2 As SPWebApplication In service.WebApplications
                If HasFeature(webApp2, sSolutionDirectoryName) Then
                    webApp = webApp2
                    Exit For
                End If
            Next
        ElseIf TypeOf parent Is SPFarm Then
            ' farm
            scopeName = "SPFarm"
            ' A plain farm parent yields no web application, so the caller exits before copying
            ' anything.
            webApp = Nothing
        Else
            scopeName = "Unknown"
            webApp = Nothing
        End If

        Return webApp
    End Function

    ''' <summary>
    ''' Finish_Deployment - Copy the Design assets(files + Modifide Web.config) - to the webapplication folder
    ''' </summary>
    ''' <param name="appName"></param>
    ''' <param name="spSitePath"></param>
    ''' <param name="webApp"></param>
    ''' <remarks></remarks>
    Public Shared Sub Finish_Deployment(ByVal appName As String, ByVal spSitePath As String, _
                Optional ByVal webApp As SPWebApplication = Nothing)
        ' spSitePath must be an existing physical folder; otherwise nothing is done, and no log
        ' name is chosen.
        If Not Directory.Exists(spSitePath) Then Exit Sub

        ' Source assets live under <site folder>\resources\<appName>, for example
        ' ...\resources\MyApp for app "MyApp".
        Dim resPath As String = Path.Combine(spSitePath, "resources", appName)
        If Not Directory.Exists(resPath) Then
            Exit Sub
        End If

        MYappName = appName

        Dim MystrErr As String
        Dim sXmlFilePath As String

        Dim bOK As Boolean = True
        ' Each run gets its own minute-stamped log, computed before any step that might write to
        ' it.
        DebugLogFile = GetLogFileName(appName)

        MystrErr = ""

        ' ---- Deal with the web-config
        sXmlFilePath = Path.Combine(resPath, "config", appName & "_Menu.config")
        ' The web.config step is optional and runs only when <appName>_Menu.config exists under
        ' the app's config folder.
        If File.Exists(sXmlFilePath) Then
            Try
                ' Callers that pass no web application skip the web.config step, because the
                ' SharePoint update needs the target application.
                If Not IsNothing(webApp) Then
                    DebugLogText = ""
                    MYwebApp = webApp
                    MYAppModFile = ReadXMLDocument(sXmlFilePath)
                    ' The elevated delegate reads MYwebApp and MYAppModFile, so both are assigned
                    ' on the lines just above.
                    SPSecurity.RunWithElevatedPrivileges(New SPSecurity.CodeToRunElevated(AddressOf UpdateWebConfigUsingSP))

                    ' UpdateWebConfigUsingSP catches its own exceptions, so non-empty log text is
                    ' the only sign that it failed.
                    If DebugLogText <> "" Then
                        WriteTextFile(DebugLogFile, DebugLogText + vbCrLf, True)
                        bOK = False
                    End If

                End If

            Catch ex As Exception
                ' Reached when reading or parsing the menu config throws, or when
                ' RunWithElevatedPrivileges itself fails; any text gathered so far is flushed
                ' first.
                If DebugLogText <> "" Then
                    WriteTextFile(DebugLogFile, DebugLogText + vbCrLf, True)
                End If
                MystrErr = "SPForDesigner, Finish_Deployment  -----  update web.config failed"

                MystrErr = MystrErr & ":  appName=" & appName & vbCrLf
                MystrErr = MystrErr & ":  exception=" & ex.Message
                WriteTextFile(DebugLogFile, Format(Now(), "short time") & "  " & MystrErr + vbCrLf, True)
                bOK = False
            End Try
        End If

        ' deal with App_GlobalResources
        Dim SourcePath As String = Path.Combine(resPath, "App_GlobalResources")
        ' Copies only top-level files whose extension is exactly ".resx" (a case-sensitive
        ' comparison), skips names beginning with "wss" in any case, and never overwrites a file
        ' already in the site.
        If Directory.Exists(SourcePath) Then
            Try
                Dim siteDir As String = Path.Combine(spSitePath, "App_GlobalResources")
                If Not Directory.Exists(siteDir) Then
                    Directory.CreateDirectory(siteDir)
                End If
                Dim files() As String
                Dim sourceFile As String
                Dim siteFile As String
                files = Directory.GetFiles(SourcePath)
                For Each sourceFile In files
                    If Path.GetExtension(sourceFile) = ".resx" Then
                        If Not Path.GetFileName(sourceFile).StartsWith("wss", StringComparison.InvariantCultureIgnoreCase) Then
                            siteFile = Path.Combine(siteDir, Path.GetFileName(sourceFile))
                            If Not File.Exists(siteFile) Then
                                File.Copy(sourceFile, siteFile)
                            End If
                        End If
                    End If
                Next
            Catch ex As Exception
                MystrErr = "SPForDesigner, Finish_Deployment  -----  copy .resx files failed"

                MystrErr = MystrErr & ":  appName=" & appName & vbCrLf
                MystrErr = MystrErr & ":  exception=" & ex.Message
                WriteTextFile(DebugLogFile, Format(Now(), "short time") & "  " & MystrErr + vbCrLf, True)
                bOK = False
            End Try
        End If

        ' deal with themes

        Dim sourceThemesRoot As String
        Dim themes() As String
        Dim sourceTheme As String
        Dim siteThemesRoot As String
        Dim siteTheme As String
        Try
            sourceThemesRoot = Path.Combine(resPath, "App_Themes")
            ' Unlike the other source folders, App_Themes is not checked for existence; if it is
            ' missing, GetDirectories throws and the step is logged as a failed theme copy.
            themes = Directory.GetDirectories(sourceThemesRoot)
            siteThemesRoot = Path.Combine(spSitePath, "App_Themes")
            If Not Directory.Exists(siteThemesRoot) Then
                Directory.CreateDirectory(siteThemesRoot)
            End If
            Dim sourceCSSFile As String
            Dim cssFileName As String
            Dim siteCSSFile As String
            Dim files() As String
            Dim themeName As String
            For Each sourceTheme In themes
                ' Strips the root plus separator to get the folder name, for example
                ' ...\App_Themes\Blue becomes "Blue".
                themeName = sourceTheme.Replace(sourceThemesRoot & Path.DirectorySeparatorChar, "")
                siteTheme = Path.Combine(siteThemesRoot, themeName)
                ' A theme folder that already exists in the site is skipped entirely, so files
                ' added to an existing theme are not copied.
                If Not Directory.Exists(siteTheme) Then
                    Directory.CreateDirectory(siteTheme)
                    files = Directory.GetFiles(sourceTheme)
                    For Each sourceCSSFile In files
                        cssFileName = Path.GetFileName(sourceCSSFile)
                        ' Files named _Core.css are excluded from every theme.
                        If Not cssFileName.Equals("_Core.css", StringComparison.InvariantCultureIgnoreCase) Then
                            siteCSSFile = Path.Combine(siteTheme, cssFileName)
                            If Not File.Exists(siteCSSFile) Then
                                File.Copy(sourceCSSFile, siteCSSFile)
                            End If
                        End If
                    Next
                End If
            Next
        Catch ex As Exception
            MystrErr = "SPForDesigner, Finish_Deployment  -----  copy .theme files failed"

            MystrErr = MystrErr & ":  appName=" & appName & vbCrLf
            MystrErr = MystrErr & ":  exception=" & ex.Message
            WriteTextFile(DebugLogFile, Format(Now(), "short time") & "  " & MystrErr + vbCrLf, True)
            bOK = False
        End Try

        ' Throwing only after all three steps lets each step run even when an earlier one failed;
        ' the exception propagates to the feature receiver's caller.
        If bOK = False Then
            Dim MyerrMsg As String
            MyerrMsg = "There were errors during feature deployment."
            MyerrMsg = MyerrMsg & " Please see the log file at " & DebugLogFile
            Throw New Exception(MyerrMsg)
        End If
    End Sub

    ''' <summary>
    ''' Update the Web.config file using the SharePoint Framework
    ''' 
    ''' To use it, must set
    ''' 
    '''    mywebApp  and 
    '''    MYAppModFile
    ''' and
    '''    DebugLogText
    ''' </summary>
    ''' <remarks></remarks>
    Private Shared Sub UpdateWebConfigUsingSP()
        ' Runs under elevated privileges and relies on MYwebApp and MYAppModFile being set; errors
        ' go only into DebugLogText.
        Dim sSTR As String = ""
        Try
            ' Builds the modification set from the app's menu config, then adds the entries below
            ' before applying them to the web application.
            Dim config As New SPWebConfig(MYAppModFile)

            ' Sets the trust element's level attribute to WSS_Medium.
            config.AddAttribute("level", "configuration/system.web/trust", "WSS_Medium")

            'load the Session module if not already loaded...
            Dim sModuleTxt As String

            sModuleTxt = "<add name=""Session"" type=""System.Web.SessionState.SessionStateModule""/>"
            ' Each AddChildNode call passes a name that identifies an add element by its name
            ' attribute, the parent path, and the XML to insert for that module.
            config.AddChildNode("add [@name='Session']", "configuration/system.web/httpModules", sModuleTxt)

            sModuleTxt = "<add name=""ScriptModule"" type=""System.Web.Handlers.ScriptModule, System.Web.Extensions, Version=3.5.0.0, Culture=neutral, PublicKeyToken=31BF3856AD364E35"" />"
            config.AddChildNode("add [@name='ScriptModule']", "configuration/system.web/httpModules", sModuleTxt)

            sModuleTxt = "<add name=""SessionState"" type=""System.Web.SessionState.SessionStateModule, System.Web, Version=2.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a"" />"
            config.AddChildNode("add [@name='SessionState']", "configuration/system.webServer/modules", sModuleTxt)

            config.AddOrRemoveAjaxHandlerToWebConfig(MYwebApp, False)

            config.Add(MYwebApp)
        Catch ex As Exception
            Dim MystrErr As String

            MystrErr = "SPForDesigner  -----  update web.config failed" & vbCrLf
            MystrErr = MystrErr & ":  exception=" & ex.Message & vbCrLf
            MystrErr += ":  If access is denied, it is very likely that in order to be able to apply the webconfig modification," & vbCrLf
            MystrErr += "the application pool account running the update must be the farm admin account." & vbCrLf
            MystrErr += "Please see the deployment documentation for more detail."
            DebugLogText &= Format(Now(), "short time") & "  " & MystrErr & vbCrLf
        End Try

    End Sub

#Region "Deactivate Web.config changes "
    ''' <summary>
    ''' Called when the feature is deactivating
    ''' </summary>
    ''' <param name="properties"></param>
    ''' <remarks></remarks>
    Public Shared Sub Deactivate_Deployment(ByVal properties As SPFeatureReceiverProperties)
    End Sub

    ''' <summary>
    ''' Deactivate the deployment for an application
    ''' </summary>
    ''' <param name="appName"></param>
    ''' <param name="spSitePath"></param>
    ''' <param name="webApp"></param>
    ''' <remarks></remarks>
    Public Shared Sub Deactivate_Deployment(ByVal appName As String, ByVal spSitePath As String, _
                Optional ByVal webApp As SPWebApplication = Nothing)


    End Sub
#End Region

    ''' <summary>
    ''' Read a file into an XmlDocument
    ''' </summary>
    ''' <param name="filePath"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Shared Function ReadXMLDocument(ByVal filePath As String) As XmlDocument
        ' Reads the whole file as UTF-8 and parses the text with
        ' WebConfigSettings.CreateXmlDocument.
        Dim xmlFile As StreamReader = Nothing

        Try

            xmlFile = New StreamReader(filePath, System.Text.Encoding.UTF8)

            Return WebConfigSettings.CreateXmlDocument(xmlFile.ReadToEnd())

        Finally

            ' The Finally block closes the reader even when parsing throws; errors from Close are
            ' ignored so they cannot replace the parse exception.
            If Not IsNothing(xmlFile) Then
                Try
                    xmlFile.Close()
                Catch
                End Try
            End If

        End Try

    End Function

    ''' <summary>
    ''' Ensures the target folder exists and clears read-only before saving, so an existing
    ''' read-only file can be replaced.
    ''' </summary>
    Private Shared Sub WriteXmlFile(ByVal filename As String, ByVal xmlDoc As XmlDocument)
        ' verify the filename is completed... make sure the path exists, if not then create the directory
        Dim tmpPath As String = Left$(filename, InStrRev(filename, "\"))
        If Not Directory.Exists(tmpPath) Then
            Directory.CreateDirectory(tmpPath)
        End If

        SetFileReadOnly(filename, False)
        xmlDoc.Save(filename)
    End Sub

    ''' <summary>
    ''' Builds "&lt;filename&gt;_yyyy_MM_dd_HH_mm.log" in \temp on the current drive; runs within
    ''' the same minute share a file, and because writes append, their messages accumulate in it.
    ''' </summary>
    Private Shared Function GetLogFileName(ByVal filename As String) As String
        ' verify the filename is completed... make sure the path exists, if not then create the directory
        Dim tmpPath As String = "\temp"
        If Not Directory.Exists(tmpPath) Then
            Try
                Directory.CreateDirectory(tmpPath)
            Catch ex As Exception
                ' If \temp cannot be created, the empty path makes the log land in the root of the
                ' current drive.
                tmpPath = ""
            End Try

        End If

        'account for collisions -- append the time to the filename
        Dim MyDate As Date = Now
        Dim logName As String = filename & "_" & MyDate.ToString("yyyy")
        logName = logName & "_" & MyDate.ToString("MM")
        logName = logName & "_" & MyDate.ToString("dd")
        logName = logName & "_" & MyDate.ToString("HH")
        logName = logName & "_" & MyDate.ToString("mm")
        Return Path.Combine(tmpPath & "\", logName & ".log")
    End Function

    ''' <summary>
    ''' An empty name or a path that is neither a file nor a directory is ignored; the attribute is
    ''' written only when the read-only bit actually has to change.
    ''' </summary>
    Friend Shared Sub SetFileReadOnly(ByVal fileName As String, ByVal bReadOnly As Boolean)
        If Len(fileName) >= 1 Then
            ' make sure the file actually exists
            If Not System.IO.File.Exists(fileName) _
                AndAlso Not System.IO.Directory.Exists(fileName) _
                Then
                Return
            End If
            Dim fileAttr As FileAttributes = System.IO.File.GetAttributes(fileName)

            ' check to see if our context is to set it read-only
            If bReadOnly Then

                If ((fileAttr And System.IO.FileAttributes.ReadOnly) = 0) Then
                    System.IO.File.SetAttributes(fileName,
                                                 (fileAttr Or System.IO.FileAttributes.ReadOnly))
                End If

            Else
                If ((fileAttr And System.IO.FileAttributes.ReadOnly) > 0) Then
                    ' Xor clears the bit here because the check above has already shown it is set.
                    System.IO.File.SetAttributes(fileName,
                                                 (fileAttr Xor System.IO.FileAttributes.ReadOnly))
                End If
            End If

        End If

    End Sub

    ' write text to a text file
    Public Shared Sub WriteTextFile(ByVal filename As String, ByVal text As String, _
                               Optional ByVal append As Boolean = False, _
                               Optional ByVal canOverride As Boolean = True)

        ' verify the filename is completed... make sure the path exists, if not then create the directory
        Dim tmpPath As String = Left$(filename, InStrRev(filename, "\"))
        ' The folder is taken from the text before the last backslash and created if missing, as
        ' in WriteXmlFile.
        If Not Directory.Exists(tmpPath) Then
            Directory.CreateDirectory(tmpPath)
        End If

        Dim bSaved As Boolean = False
        Dim retries As Integer = 0
        Dim sw As System.IO.StreamWriter = Nothing
        Dim attr As FileAttributes
        Dim ex As System.Exception

        ' Retries after a one-second pause: an 11th failure, after ten retries, is rethrown, so a
        ' locked file delays the caller by about ten seconds at most.
        While Not bSaved
            Try
                If canOverride Then
                    'make sure the file is not read-only before writing to it.
                    SetFileReadOnly(filename, False)
                Else
                    ' With canOverride False, a read-only file is left untouched and the method
                    ' returns without writing or raising an error.
                    attr = File.GetAttributes(filename)
                    If ((attr And FileAttributes.ReadOnly) > 0) Then
                        Exit While
                    End If
                End If
                sw = New System.IO.StreamWriter(filename, append, System.Text.Encoding.UTF8)
                sw.Write(text)
                sw.Flush()
                sw.Close()
                bSaved = True
            Catch ex
                If retries >= 10 Then
                    Throw ex
                End If
                Try
                    ' Closes a writer left open by a failed write so that the next attempt can
                    ' reopen the file.
                    If Not IsNothing(sw) Then
                        sw.Close()
                    End If
                Catch
                End Try
                System.Threading.Thread.Sleep(1000)
                retries += 1
            End Try

        End While
    End Sub

End Class
