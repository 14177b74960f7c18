' Loads one web.config and lets the installer wizard edit it in two separate ways, both resolving
' the file from the same shared paths. An instance parses the file into an XmlDocument and wraps
' its appSettings in an AppSettingsEditor. Its helpers read, set and replace elements under the
' root, under system.web and under system.web/pages. Write flushes the editor into the document
' and saves it to disk. The shared loaders open the same file through System.Web.Configuration,
' using a file map built from InstalledPath. For that reason, InstalledPath must be set before the
' file-path constructor, LoadWebConfig or UpdateWebConfig runs.
Option Strict On
Option Explicit On

Imports BaseClasses.Configuration.ApplicationSettings
Imports System.Configuration
Imports System.IO
Imports System.Web.Configuration
Imports System.Xml

Imports BaseClasses
Imports BaseClasses.Utils
Imports GalvaVik.Designer
Imports System.Windows.Forms
Namespace GalvaVik.Installer
''' <summary>
''' Wraps one web.config in two ways. Each instance edits an XmlDocument for app settings and
''' system.web elements. The shared members hold System.Configuration sections (siteMap,
''' roleManager, connection strings) that are kept for the whole wizard; UpdateWebConfig writes
''' the connection strings back.
''' </summary>
Friend Class WebConfigSettings
    
    Friend Const WebConfigSystemSettingGlogalization As String = "globalization"
    
    Friend Const WebConfigurationAppSettings As String = "appSettings"
    
    Friend Const WebConfigurationSystemWeb As String = "system.web"
    ''' <summary>
    ''' LoadWebConfig uses this only as its default path when it checks that the file exists. The
    ''' configuration itself is opened through CreateFileMap, which uses InstalledPath.
    ''' </summary>
    Friend Shared WebConfigPath As String = ""
    ''' <summary>
    ''' This is the physical application folder that CreateFileMap maps to VIRTUAL_DIRECTORY_NAME.
    ''' Its parent folder is mapped to "/".
    ''' </summary>
    Friend Shared InstalledPath As String = ""
    Friend Shared VirtualPath As String = ""
    ''' <summary>
    ''' LoadWebConfig and UpdateWebConfig open the configuration at this virtual path, and
    ''' CreateFileMap registers the mapping under the same name, so the three must agree.
    ''' </summary>
    Private Const VIRTUAL_DIRECTORY_NAME As String = "/MyVirtualDirectory"
    
    Private _filePath As String = ""
    
    ''' <summary>
    ''' This is the parsed copy of the file that every instance reader and writer edits. Nothing
    ''' reaches disk until Write saves it.
    ''' </summary>
    Private _configXML As XmlDocument
    
    ''' <summary>
    ''' This stays Nothing unless the root element carries a non-blank namespace URI. In that case
    ''' it binds that URI to PREFIX before the editor is built.
    ''' </summary>
    Private _namespaceManager As XmlNamespaceManager = Nothing
    
    Private _appSettingEditor As AppSettingsEditor
    
    ''' <summary>
    ''' When True, LoadWebConfig gives up after the first failed open instead of retrying. The
    ''' shared sections then keep whatever values they held before.
    ''' </summary>
    Private Shared _ignoreFileMap As Boolean = False
    
    Friend Shared Property IgnoreFileMap() As Boolean
        Get
            Return _ignoreFileMap
        End Get
        Set
            _ignoreFileMap = value
        End Set
    End Property
    
    Private Const PREFIX As String = "P"
    
    Friend Const PARTIAL_PROVIDER_NAME As String = "ElementsProvider"
    Friend Const PARTIAL_TYPE_NAME As String = "Custom"
    
    Friend Const PROVIDER_CLASS_NAME As String = "MenuXmlSiteMapProvider"
    
    Private Shared _ConfigContent As System.Configuration.Configuration
    
    Friend Shared Property ConfigContent() As System.Configuration.Configuration
        Get
            Return _ConfigContent
        End Get
        Set
            _ConfigContent = Value
        End Set
    End Property
    
    ''' <summary>
    ''' Starts as an empty section; LoadWebConfig replaces it with the file's.
    ''' </summary>
    Private Shared _SiteMapContent As SiteMapSection = New SiteMapSection()
    
    Friend Shared Property SiteMapContent() As SiteMapSection
        Get
            Return _SiteMapContent
        End Get
        Set
            _SiteMapContent = Value
        End Set
    End Property
    
    Private Shared _ConnectionStrings As ConnectionStringsSection = New ConnectionStringsSection()
    
    Friend Shared Property ConnectionStrings() As ConnectionStringsSection
        Get
            Return _ConnectionStrings
        End Get
        Set
            _ConnectionStrings = Value
        End Set
    End Property
    
    ' IMPORTANT: If populated, this property may contain entries for
    ' connections to remove from the generated web.config.
    ' It is reset after we update the web.config.
    Private Shared _ConnectionStringsToRemove As ConnectionStringsSection = New ConnectionStringsSection()
    
    ''' <summary>
    ''' Entries here are removed from the file by UpdateWebConfig, after the connections are set. Every
    ''' successful LoadWebConfig resets it to an empty section.
    ''' </summary>
    Friend Shared Property ConnectionStringsToRemove() As ConnectionStringsSection
        Get
            Return _ConnectionStringsToRemove
        End Get
        Set
            _ConnectionStringsToRemove = Value
        End Set
    End Property
    
    Private Shared _RoleManagerSection As RoleManagerSection = New RoleManagerSection()
    
    Friend Shared Property RoleManagerSection() As RoleManagerSection
        Get
            Return _RoleManagerSection
        End Get
        Set
            _RoleManagerSection = Value
        End Set
    End Property
    
    ' read web.config from file system
    Friend Sub New(ByVal finfo As FileInfo)
        Me._filePath = finfo.FullName
        ' This blocks until the file appears. Each pass shows a modal error and checks again, so
        ' the constructor cannot go on without a file.
        Do While (Not File.Exists(Me._filePath))
            Dim errorStr As String = ("The Web.Config file [" _
                        + (Me._filePath + "] does not exist.  Please recover the web.config."))
            
            WizardUtils.ShowError(Form.ActiveForm, "Error", errorStr)
        Loop
        
        ' Each failed parse shows the exception message and retries after OK. This lets the user
        ' repair malformed XML on disk; only a successful parse leaves the loop.
        Do While (True)
            Try 
                Me._configXML = CreateXmlDocument(AppSettingsEditor.GetFileContent(Me._filePath))
                Exit Do
                
            Catch ex As Exception
                Dim errorStr As String = ("The following error happens on web.config:" + vbCrLf + vbCrLf _
                            + ("  " + (ex.Message + (vbCrLf + vbCrLf + "Please fix this error and then click OK."))))
                
                WizardUtils.ShowError(Form.ActiveForm, "Error", errorStr)
            End Try
        Loop
        
        ' The namespace manager is set up before the editor is created, because the editor takes
        ' it as a constructor argument.
        If ((Not (Me._configXML.DocumentElement.NamespaceURI) Is Nothing) _
                    AndAlso (Me._configXML.DocumentElement.NamespaceURI.Trim <> "")) Then
            Me._namespaceManager = New XmlNamespaceManager(Me._configXML.NameTable)
            Me._namespaceManager.AddNamespace(PREFIX, Me._configXML.DocumentElement.NamespaceURI)
        End If
        
        Me._appSettingEditor = New AppSettingsEditor(Me._configXML, Me._namespaceManager)
        ' This also refreshes the shared sections. LoadWebConfig works from WebConfigPath and
        ' InstalledPath, not from this instance's finfo.
        LoadWebConfig()
    End Sub
    
    ' parse web.config from file system
    Friend Sub New(ByVal xmldoc As String)
        Me._filePath = Nothing
        Me._configXML = CreateXmlDocument(xmldoc)
        If ((Not (Me._configXML.DocumentElement.NamespaceURI) Is Nothing) _
                    AndAlso (Me._configXML.DocumentElement.NamespaceURI.Trim <> "")) Then
            Me._namespaceManager = New XmlNamespaceManager(Me._configXML.NameTable)
            Me._namespaceManager.AddNamespace(PREFIX, Me._configXML.DocumentElement.NamespaceURI)
        End If
        
        Me._appSettingEditor = New AppSettingsEditor(Me._configXML, Me._namespaceManager)
    End Sub
    
    Friend ReadOnly Property FilePath() As String
        Get
            Return Me._filePath
        End Get
    End Property
    
    Friend ReadOnly Property NamespaceManager() As XmlNamespaceManager
        Get
            Return Me._namespaceManager
        End Get
    End Property
    
    Friend ReadOnly Property AppSettingsEditor() As AppSettingsEditor
        Get
            Return Me._appSettingEditor
        End Get
    End Property
    
    ''' <summary>
    ''' The key is looked up by its enum member name, the text that ToString returns.
    ''' </summary>
    Friend Function GetAppSetting(ByVal key As ConfigurationKey) As AppSettingsItem
        Return Me._appSettingEditor.Item(key.ToString())
    End Function
    
    Friend Function GetAppSetting(ByVal key As String) As AppSettingsItem
        Return Me._appSettingEditor.Item(key)
    End Function
    
    ''' <summary>
    ''' When the key is absent, nothing is removed and the new item is simply added. Setting the
    ''' same key twice leaves one item holding the last value.
    ''' </summary>
    Friend Sub SetAppSetting(ByVal key As ConfigurationKey, ByVal valu As String)
        ' We replace an item by first deleting it, and then re-adding it.
        Dim curItem As AppSettingsItem = Me.GetAppSetting(key)
        
        If (Not (IsNothing(curItem))) Then
            Me._appSettingEditor.Remove(curItem)
        End If
        
        Me._appSettingEditor.Add(New AppSettingsItem(key.ToString(), valu))
    End Sub
    
    Friend Sub SetAppSetting(ByVal key As String, ByVal valu As String)
        Dim curItem As AppSettingsItem = Me.GetAppSetting(key)
        If (Not (IsNothing(curItem))) Then
            Me._appSettingEditor.Remove(curItem)
        End If
        
        Me._appSettingEditor.Add(New AppSettingsItem(key, valu))
    End Sub
    
    ''' <summary>
    ''' This does nothing when no item with that key exists.
    ''' </summary>
    Friend Sub DeleteAppSetting(ByVal key As String)
        Dim curItem As AppSettingsItem = Me.GetAppSetting(key)
        If (Not (IsNothing(curItem))) Then
            Me._appSettingEditor.Remove(curItem)
        End If
    End Sub
    
    ''' <summary>
    ''' Returns Nothing when system.web or the named child is missing. If the element exists without
    ''' the attribute, GetAttribute returns the empty string instead. Item matches the first child
    ''' element whose name equals the argument.
    ''' </summary>
    Friend Function GetSystemSetting(ByVal element As String, ByVal key As String) As String
        Dim sysWeb As XmlElement = Me._configXML.DocumentElement.Item(WebConfigurationSystemWeb)
        If IsNothing(sysWeb) Then
            Return Nothing
        End If
        
        Dim settingNode As XmlElement = sysWeb.Item(element)
        If (Not (IsNothing(settingNode))) Then
            Return settingNode.GetAttribute(key)
        Else
            Return Nothing
        End If
    End Function
    
    ''' <summary>
    ''' Returns the live node, not a copy, so any change made to it edits this document directly.
    ''' </summary>
    Friend Function GetSystemElement(ByVal element As String) As XmlNode
        Dim sysWeb As XmlNode = Me._configXML.DocumentElement.Item(WebConfigurationSystemWeb)
        If IsNothing(sysWeb) Then
            Return Nothing
        End If
        
        Dim settingNode As XmlNode = sysWeb.Item(element)
        If (Not (IsNothing(settingNode))) Then
            Return settingNode
        Else
            Return Nothing
        End If
    End Function
    
    ''' <summary>
    ''' Only the first child with that name is removed. When system.web or the child is missing, the
    ''' document is left unchanged.
    ''' </summary>
    Friend Sub RemoveSystemSetting(ByVal element As String)
        Dim configurationDoc As XmlDocument = Me._configXML
        Dim sysWeb As XmlNode = Me._configXML.DocumentElement.Item(WebConfigurationSystemWeb)
        If IsNothing(sysWeb) Then
            Return
        End If
        
        Dim settingNode As XmlNode = sysWeb.Item(element)
        
        If (Not (IsNothing(settingNode))) Then
            sysWeb.RemoveChild(settingNode)
        End If
        
    End Sub
    
    ''' <summary>
    ''' Works like GetSystemSetting but one level deeper, under system.web/pages. A missing
    ''' system.web or pages element yields Nothing.
    ''' </summary>
    Friend Function GetPagesSetting(ByVal element As String, ByVal key As String) As String
        Dim sysWeb As XmlNode = Me._configXML.DocumentElement.Item(WebConfigurationSystemWeb)
        Dim pages As XmlNode = If(IsNothing(sysWeb), Nothing, sysWeb.Item("pages"))
        If (IsNothing(pages)) Then
            Return Nothing
        End If
        
        Dim settingNode As XmlElement = pages.Item(element)
        If (Not (IsNothing(settingNode))) Then
            Return settingNode.GetAttribute(key)
        Else
            Return Nothing
        End If
    End Function
    
    Friend Function GetPagesElement(ByVal element As String) As XmlNode
        Dim sysWeb As XmlNode = Me._configXML.DocumentElement.Item(WebConfigurationSystemWeb)
        Dim pages As XmlNode = If(IsNothing(sysWeb), Nothing, sysWeb.Item("pages"))
        If (IsNothing(pages)) Then
            Return Nothing
        End If
        
        Dim settingNode As XmlNode = pages.Item(element)
        If (Not (IsNothing(settingNode))) Then
            Return settingNode
        Else
            Return Nothing
        End If
    End Function
    
    ''' <summary>
    ''' LoadXml throws on malformed text. The file constructor catches this and retries, while the
    ''' string constructor lets it propagate.
    ''' </summary>
    Private Shared Function CreateXmlDocument(ByVal xmlString As String) As XmlDocument
        Dim xmlDocument As New XmlDocument()
        xmlDocument.LoadXml(xmlString)
        Return xmlDocument
    End Function
    
    ''' <summary>
    ''' The element is created with no namespace URI, even when the root declares one.
    ''' </summary>
    Friend Function CreateNewXmlElement(ByVal name As String) As XmlElement
        Return Me._configXML.CreateElement(name)
    End Function
    
    Friend Function GetConfigurationElement(ByVal element As String) As XmlNode
        Return Me._configXML.DocumentElement.Item(element)
    End Function
    
    ''' <summary>
    ''' Returns False only when system.web is missing. A missing child is created empty and appended
    ''' as the last child before the attribute is set. For example, setting globalization/culture on
    ''' a file without globalization adds a new globalization element holding only culture.
    ''' </summary>
    Friend Function SetSystemSetting(ByVal element As String, ByVal key As String, ByVal value As String) As Boolean
        Dim sysWeb As XmlElement = Me._configXML.DocumentElement.Item(WebConfigurationSystemWeb)
        If IsNothing(sysWeb) Then
            Return False
        End If
        
        Dim settingNode As XmlElement = sysWeb.Item(element)
        If IsNothing(settingNode) Then
            settingNode = Me._configXML.CreateElement(element)
            sysWeb.AppendChild(settingNode)
        End If
        
        settingNode.SetAttribute(key, value)
        Return True
    End Function
    
    ''' <summary>
    ''' The pages element must already exist, because it is never created here. Only its named child
    ''' is created when absent.
    ''' </summary>
    Friend Function SetPagesSetting(ByVal element As String, ByVal key As String, ByVal value As String) As Boolean
        Dim sysWeb As XmlNode = Me._configXML.DocumentElement.Item(WebConfigurationSystemWeb)
        Dim pages As XmlNode = If(IsNothing(sysWeb), Nothing, sysWeb.Item("pages"))
        If (IsNothing(pages)) Then
            Return False
        End If
        
        Dim settingNode As XmlElement = pages.Item(element)
        If IsNothing(settingNode) Then
            settingNode = Me._configXML.CreateElement(element)
            pages.AppendChild(settingNode)
        End If
        
        settingNode.SetAttribute(key, value)
        Return True
    End Function
    
    ''' <summary>
    ''' ImportNode first deep-copies the node into this document, since a node owned by another
    ''' XmlDocument cannot be inserted. The copy then replaces the first child named element or is
    ''' appended. The copy keeps its own name, which need not equal element.
    ''' </summary>
    Friend Function SetSystemElement(ByVal element As String, ByVal value As XmlNode) As Boolean
        Dim sysWeb As XmlElement = Me._configXML.DocumentElement.Item(WebConfigurationSystemWeb)
        If IsNothing(sysWeb) Then
            Return False
        End If
        
        value = Me._configXML.ImportNode(value, True)
        Dim settingNode As XmlNode = sysWeb.Item(element)
        If IsNothing(settingNode) Then
            sysWeb.AppendChild(value)
        Else
            sysWeb.ReplaceChild(value, settingNode)
        End If
        
        Return True
    End Function
    
    ''' <summary>
    ''' Follows the same import, replace-or-append rule as SetSystemElement, but under
    ''' system.web/pages, and returns False when pages is missing.
    ''' </summary>
    Friend Function SetPagesElement(ByVal element As String, ByVal value As XmlNode) As Boolean
        Dim sysWeb As XmlNode = Me._configXML.DocumentElement.Item(WebConfigurationSystemWeb)
        Dim pages As XmlNode = If(IsNothing(sysWeb), Nothing, sysWeb.Item("pages"))
        If IsNothing(pages) Then
            Return False
        End If
        
        value = Me._configXML.ImportNode(value, True)
        Dim settingNode As XmlNode = pages.Item(element)
        If IsNothing(settingNode) Then
            pages.AppendChild(value)
        Else
            pages.ReplaceChild(value, settingNode)
        End If
        
        Return True
    End Function
    
    ''' <summary>
    ''' Works directly on the root's children, so any top-level section can be replaced, not only
    ''' system.web.
    ''' </summary>
    Friend Function SetConfigurationElement(ByVal element As String, ByVal value As XmlNode) As Boolean
        value = Me._configXML.ImportNode(value, True)
        Dim settingNode As XmlNode = Me._configXML.DocumentElement.Item(element)
        If IsNothing(settingNode) Then
            Me._configXML.DocumentElement.AppendChild(value)
        Else
            Me._configXML.DocumentElement.ReplaceChild(value, settingNode)
        End If
        
        ' The current editor was built over the appSettings node that has just been replaced. A
        ' new editor makes later app-setting calls work on the inserted copy.
        If element.Equals(WebConfigurationAppSettings) Then
            Me._appSettingEditor = New AppSettingsEditor(Me._configXML, Me._namespaceManager)
        End If
        
        Return True
    End Function
    
    Friend Function SetSharePointSafe(ByVal assem As String, ByVal ns As String) As Boolean
        ' Remove request for Sharepoint assembly - Aug 2011.
        Return True
    End Function
    
    ''' <summary>
    ''' Passes the document to the editor's Update, as Write does, but writes no file.
    ''' </summary>
    Friend Function Save(Optional ByVal overwrite As Boolean = False) As Boolean
        Me._appSettingEditor.Update(Me._configXML)
        Dim success As Boolean
        Return success
    End Function
    
    ''' <summary>
    ''' The editor's Update must run before Save, so the saved file carries the app-setting changes
    ''' made through the editor.
    ''' </summary>
    Friend Sub Write(ByVal fileName As String)
        Me._appSettingEditor.Update(Me._configXML)
        Me._configXML.Save(fileName)
    End Sub
    
    ''' <summary>
    ''' Refreshes every shared section from the configuration at InstalledPath. The filePath
    ''' argument, or WebConfigPath when it is empty, is used only to wait until the file exists.
    ''' </summary>
    Friend Shared Sub LoadWebConfig(Optional ByVal filePath As String = "")
        Dim config As System.Configuration.Configuration = Nothing
        
        If ("" = filePath) Then
            filePath = WebConfigPath
        End If
        
        Dim localpath As String = filePath
        ' Shows an error and checks again until the file exists.
        Do While (Not File.Exists(localpath))
            WizardUtils.ShowError(Form.ActiveForm, "Error", ("The Web.Config file [" _
                            + (localpath + "] does not exist.  Please recover this file.")))
        Loop
        
        ' Each failure shows the outer exception message plus any non-empty inner message, then
        ' retries after OK. With IgnoreFileMap set, the loop exits silently instead.
        Do While (True)
            Try 
                Dim webConfig As WebConfigurationFileMap = CreateFileMap()
                
                ConfigContent = WebConfigurationManager.OpenMappedWebConfiguration(webConfig, VIRTUAL_DIRECTORY_NAME)
                
                SiteMapContent = CType(ConfigContent.GetSection("system.web/siteMap"),SiteMapSection)
                ConnectionStrings = ConfigContent.ConnectionStrings
                ' Each successful load starts a new, empty removal list.
                ConnectionStringsToRemove = New ConnectionStringsSection
                RoleManagerSection = CType(ConfigContent.GetSection("system.web/roleManager"),RoleManagerSection)
                Exit Do
            Catch ex As Exception
                If (WebConfigSettings.IgnoreFileMap = True) Then
                    Exit Do
                End If
                
                Dim infoStr As String = ""
                If ((Not ex.InnerException Is Nothing) _
                            AndAlso ("" <> ex.InnerException.Message)) Then
                    infoStr = ex.InnerException.Message
                End If
                
                WizardUtils.ShowError(Form.ActiveForm, "Error", ("An error occured while loading web.config.  Please recover web.config." + (ex.Message + ("  " + infoStr))))
            End Try
        Loop
        
        Return
    End Sub
    
    ''' <summary>
    ''' Merges the appSettings from newFilePath into origFilePath without overwriting anything. A
    ''' new key is added only when no original key matches it after lowercasing and trimming, so
    ''' "Theme " and "theme" count as the same key. Each path is mapped under its own virtual
    ''' directory, so the two configurations open independently. Any failure, including the save,
    ''' surfaces as one ArgumentException without the inner exception.
    ''' </summary>
    Public Shared Sub AppendAppSettingsInWebConfig(ByVal origFilePath As String, ByVal newFilePath As String)
        Try 
            Dim Config1 As System.Web.Configuration.WebConfigurationFileMap = New System.Web.Configuration.WebConfigurationFileMap
            Dim Config2 As System.Web.Configuration.WebConfigurationFileMap = New System.Web.Configuration.WebConfigurationFileMap
            
            Dim m_vdm_org As System.Web.Configuration.VirtualDirectoryMapping = New System.Web.Configuration.VirtualDirectoryMapping(origFilePath, true)
            Dim m_vdm_new As System.Web.Configuration.VirtualDirectoryMapping = New System.Web.Configuration.VirtualDirectoryMapping(newFilePath, true)
            
            Config1.VirtualDirectories.Add("/oVirDir", m_vdm_org)
            Config2.VirtualDirectories.Add("/nVirDir", m_vdm_new)
            
            Dim cfgOrg As System.Configuration.Configuration = System.Web.Configuration.WebConfigurationManager.OpenMappedWebConfiguration(Config1, "/oVirDir")
            Dim cfgNew As System.Configuration.Configuration = System.Web.Configuration.WebConfigurationManager.OpenMappedWebConfiguration(Config2, "/nVirDir")
            
            If (cfgNew Is Nothing) Or (cfgOrg Is Nothing) Then
                Return
            End If
            Dim appSettings As System.Configuration.AppSettingsSection = cfgOrg.AppSettings
            Dim newSetting As System.Configuration.AppSettingsSection = cfgNew.AppSettings
            Dim found As Boolean
            For Each keyValue As System.Configuration.KeyValueConfigurationElement In newSetting.Settings
                found = False
                For Each orgKeyValue As System.Configuration.KeyValueConfigurationElement In appSettings.Settings
                    ' if the item to add is found in the original file do not add it because it should not replace an existing setting
                    If (orgKeyValue.Key.ToLower().Trim() = keyValue.Key.ToLower().Trim()) Then
                        found = True
                    End If
                Next
                If Not found Then
                    appSettings.Settings.Add(keyValue)
                End If
            Next
            ' The read-only flag is cleared first, so that Save can write over the original file.
            BaseClasses.Utils.FileUtils.SetFileReadOnly(cfgOrg.FilePath, false)
            ' Modified mode writes only what changed in the opened configuration.
            cfgOrg.Save(System.Configuration.ConfigurationSaveMode.Modified)
        Catch ex As System.Exception
            Throw New ArgumentException("The Web.Config file could not be updated.")
        End Try
    End Sub
    
    ''' <summary>
    ''' Builds the map that both shared loaders use to open the configuration at
    ''' VIRTUAL_DIRECTORY_NAME.
    ''' </summary>
    Public Shared Function CreateFileMap() As System.Web.Configuration.WebConfigurationFileMap
        Dim Config As System.Web.Configuration.WebConfigurationFileMap = New System.Web.Configuration.WebConfigurationFileMap()
        Dim appFolder As String = InstalledPath
        Dim m_vdm As System.Web.Configuration.VirtualDirectoryMapping = New System.Web.Configuration.VirtualDirectoryMapping(appFolder, true)
        ' Trailing slashes and backslashes are trimmed before the parent is taken. For example,
        ' InstalledPath "C:\Apps\Site\" trims to "C:\Apps\Site", and "C:\Apps" is then mapped to
        ' "/".
        Config.VirtualDirectories.Add(VIRTUAL_DIRECTORY_NAME, m_vdm)
        ' Mono's configuration host maps every parent of the virtual path, "/" too: the folder above the application.
        Config.VirtualDirectories.Add("/", New System.Web.Configuration.VirtualDirectoryMapping(Path.GetDirectoryName(appFolder.TrimEnd("/"c, "\"c)), False))
        Return Config
    End Function
    
    ''' <summary>
    ''' Reopens the file and writes the shared connection strings into it. Every failure, including
    ''' the lock check below, reaches the caller as the "does not exist" ArgumentException.
    ''' </summary>
    Friend Shared Sub UpdateWebConfig()
        ' Open the web.config file.
        Dim cfg As System.Configuration.Configuration = Nothing
        Try 
            Dim Config As WebConfigurationFileMap = CreateFileMap()
            
            ' The configuration is opened again here, so the lock checks and FilePath below
            ' reflect the file as it is now.
            cfg = WebConfigurationManager.OpenMappedWebConfiguration(Config, VIRTUAL_DIRECTORY_NAME)
            
            ' Nothing is written when the open returns no configuration.
            If (cfg Is Nothing) Then
                Return
            End If
            
            Dim newSiteMapSection                       As SiteMapSection
            Dim newRoleManagerSection                   As RoleManagerSection
            Dim newConnectionStringsSection As ConnectionStringsSection
            
            newSiteMapSection       = CType(cfg.GetSection("system.web/siteMap"),SiteMapSection)
            newRoleManagerSection   = CType(cfg.GetSection("system.web/roleManager"),RoleManagerSection)
            newConnectionStringsSection = cfg.ConnectionStrings
            
            ' All three sections must be unlocked. If any one is locked, the throw below is caught
            ' and replaced by the generic message.
            If newSiteMapSection.SectionInformation.IsLocked = False _
                        And newRoleManagerSection.SectionInformation.IsLocked = False _
                        And newConnectionStringsSection.SectionInformation.IsLocked = False Then
                ' Mono's Configuration.Save drops the file's <remove> elements and its providers' settings:
                ' the connections are set in the file itself, which keeps the rest as it is. The site map
                ' and role manager sections the installer holds are the file's own and stay as they are.
                If Not (ConnectionStrings Is Nothing) Then
                    Dim doc As New XmlDocument()
                    ' PreserveWhitespace keeps the file's existing layout when the document is
                    ' saved back.
                    doc.PreserveWhitespace = True
                    doc.Load(cfg.FilePath)
                    Dim section As XmlNode = doc.SelectSingleNode("configuration/connectionStrings")
                    ' A file without a connectionStrings element gets an empty one appended at the
                    ' end of the root.
                    If section Is Nothing Then section = doc.DocumentElement.AppendChild(doc.CreateElement("connectionStrings"))
                    Dim cs As ConnectionStringSettings
                    For Each cs In ConnectionStrings.ConnectionStrings
                        ' The file entry is matched by its exact name attribute. When no entry
                        ' matches, entry is Nothing.
                        Dim entry As XmlElement = CType(section.SelectSingleNode("add[@name='" & cs.Name & "']"), XmlElement)
                        ' Only entries of the file whose name starts with "Database" (case-sensitive)
                        ' are updated in place; an entry neither the file nor its parents hold is
                        ' added. For example, "DatabaseMain" keeps its position and gets the new
                        ' string and provider, while a new "Reports" is added.
                        If newConnectionStringsSection.ConnectionStrings(cs.Name) Is Nothing Then
                            entry = CType(section.AppendChild(doc.CreateElement("add")), XmlElement)
                            entry.SetAttribute("name", cs.Name)
                        ElseIf entry Is Nothing OrElse Not cs.Name.StartsWith("Database") Then
                            Continue For
                        End If
                        entry.SetAttribute("connectionString", cs.ConnectionString)
                        entry.SetAttribute("providerName", cs.ProviderName)
                    Next
                    
                    ' Remove obsolete connections from generated web.config file.
                    For Each cs In ConnectionStringsToRemove.ConnectionStrings
                        ' Removal matches by name only and drops only the first matching add
                        ' element. Names that are not in the file are ignored.
                        Dim entry As XmlNode = section.SelectSingleNode("add[@name='" & cs.Name & "']")
                        If entry IsNot Nothing Then section.RemoveChild(entry)
                    Next
                    ' Saves to the same path that the opened configuration reports, overwriting
                    ' the file.
                    doc.Save(cfg.FilePath)
                End If
            Else
                Throw New ArgumentException("The Web.Config file could not be updated. Sections are locked")
            End If
        Catch ex As Exception
            Throw New ArgumentException("The Web.Config file does not exist.")
        End Try
    End Sub
End Class
End Namespace
