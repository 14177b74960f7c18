' Edits an application's web.config through two separate models. Each instance parses the file, or
' an XML string, into an XmlDocument and wraps its appSettings in an AppSettingsEditor. Node-level
' helpers then read and change system.web, system.webServer, system.net mail settings,
' configSections, compilation assemblies and handlers, and Save or Write push the editor's items
' into the document before writing it. Shared members instead hold one System.Configuration
' snapshot (ConfigContent with its siteMap, connectionStrings and roleManager sections);
' LoadWebConfig refreshes it, and UpdateWebConfig and the site-map methods merge it and save it
' back. When the file is missing or unreadable, the default constructor and LoadWebConfig keep
' prompting with Try Again or Close All, and Close All shuts the application down and throws.
Imports GalvaVik.Configuration
Imports BaseClasses.Configuration
Imports System.Web.Configuration
Imports System.Configuration
Imports System.Text
Imports System.IO
Imports System.Xml.Serialization
Imports BaseClasses.Data
Imports System.Xml
Imports System.Web
Imports BaseClasses.Resources
Imports BaseClasses.Utils
Imports GalvaVik.Designer.API
Imports System.Reflection
Imports GalvaVik.Designer
Imports GalvaVik.DesignerUI
Imports GalvaVik.DesignerUI.Main
Imports GalvaVik.DesignerUI.PageBuilder

Namespace Designer

	''' <summary>
	''' Instance fields belong to one parsed document, while the Shared properties form a single
	''' process-wide snapshot, so every instance and every static caller reads and replaces the same
	''' ConfigContent and section objects.
	''' </summary>
	Friend Class WebConfigSettings

#Region " Web Configuration System Settings "

		''' <summary>
		''' Element names looked up with the XmlElement name indexer, which returns the first child
		''' element with exactly that name: system.web and appSettings under the root, globalization
		''' under system.web, and sectionGroup nodes under configSections as
		''' RemoveSectionGroupSetting walks them.
		''' </summary>
		Friend Const WebConfigSystemSettingGlogalization As String = "globalization"
		Friend Const WebConfigurationAppSettings As String = "appSettings"
		Friend Const WebConfigurationSystemWeb As String = "system.web"
		Friend Const WebConfigurationSectionGroup As String = "sectionGroup"
		''' <summary>
		''' Root-level element that UpdateGlobalWhereClauseSection removes and rebuilds from a
		''' serialized object, and that GetWebConfigGlobalSettingsSection reads back through an
		''' XmlSerializer.
		''' </summary>
		Friend Const WebConfigGlobalWhereClauseSection As String = "DataAccessLayerWhereClause"

#End Region

		''' <summary>
		''' Virtual path under which CreateFileMap registers the application directory; a caller
		''' opening that map must ask for the same path.
		''' </summary>
		Private Const VIRTUAL_DIRECTORY_NAME As String = "/MyVirtualDirectory"
		''' <summary>
		''' Prefix bound to the root element's namespace URI in _namespaceManager when the root
		''' declares one, so namespace-aware queries can qualify names with it.
		''' </summary>
		Private Const PREFIX As String = "P"

		''' <summary>
		''' Empty until a constructor sets it; the XML-string constructor sets Nothing, and both
		''' Save and UpdateGlobalWhereClauseSection write to whatever path is held here.
		''' </summary>
		Private _filePath As String = String.Empty
		Private _configXML As XmlDocument
		''' <summary>
		''' Stays Nothing for a root without a namespace; each constructor creates it only when the
		''' root's NamespaceURI is non-blank, and does so before building the AppSettingsEditor that
		''' receives it.
		''' </summary>
		Private _namespaceManager As XmlNamespaceManager = Nothing
		Friend ReadOnly Property FilePath() As String
			Get
				Return _filePath
			End Get
		End Property
		Friend ReadOnly Property NamespaceManager() As XmlNamespaceManager
			Get
				Return _namespaceManager
			End Get
		End Property

		''' <summary>
		''' Holds the appSettings items taken from _configXML; Save and Write call its Update to
		''' copy them back into the document before writing, and SetConfigurationElement recreates
		''' it after replacing the appSettings element.
		''' </summary>
		Private _appSettingEditor As AppSettingsEditor
		Friend ReadOnly Property AppSettingsEditor() As AppSettingsEditor
			Get
				Return _appSettingEditor
			End Get
		End Property

		''' <summary>
		''' Naming used by the site-map methods: a provider is named from the site map file name
		''' plus ElementsProvider, and its type is the application namespace plus .UI. plus
		''' MenuXmlSiteMapProvider. For example Menus\Main.sitemap in a non-WebSite project gives
		''' the provider MainElementsProvider.
		''' </summary>
		Friend Const PARTIAL_PROVIDER_NAME As String = "ElementsProvider"
		Friend Const PARTIAL_TYPE_NAME As String = "Custom"
		Friend Const PROVIDER_CLASS_NAME As String = "MenuXmlSiteMapProvider"

		''' <summary>
		''' Nothing until LoadWebConfig first succeeds; the shared site-map methods reload it and
		''' return early if it is still Nothing, while RemoveConnectionString uses it without
		''' reloading.
		''' </summary>
		Friend Shared Property ConfigContent() As System.Configuration.Configuration

		''' <summary>
		''' Starts as an empty section so callers do not meet Nothing before a load; LoadWebConfig
		''' replaces it with the file's siteMap section, and UpdateWebConfig copies its default
		''' provider and providers into a freshly opened configuration.
		''' </summary>
		Friend Shared Property SiteMapContent() As SiteMapSection = New SiteMapSection()

		Friend Shared Property ConnectionStrings() As ConnectionStringsSection = New ConnectionStringsSection()

		''' <summary>
		''' Holds a trust level set by other code; UpdateTrustForSqlCE applies its Level only when a
		''' SqlServerCe connection string exists and the level is non-empty.
		''' </summary>
		Private Shared _TrustSection As TrustSection = New TrustSection()
		Friend Shared Property TrustSction() As TrustSection
			Get
				Return _TrustSection
			End Get
			Set(ByVal value As TrustSection)
				_TrustSection = value
			End Set
		End Property

		''' <summary>
		''' Queue of connection strings that UpdateWebConfig removes from the file after merging
		''' ConnectionStrings; LoadWebConfig resets it to an empty section on every load.
		''' </summary>
		Friend Shared Property ConnectionStringsToRemove() As ConnectionStringsSection = New ConnectionStringsSection()

		''' <summary>
		''' Replaced by the file's roleManager section on each load; UpdateWebConfig copies its
		''' settings and providers into the section it saves.
		''' </summary>
		Friend Shared Property RoleManagerSection() As RoleManagerSection = New RoleManagerSection()

		''' <summary>
		''' Starts as a new empty object and is exposed only through WhereClauseSection; nothing in
		''' this class assigns it again, and the file's section is read separately by
		''' GetWebConfigGlobalSettingsSection.
		''' </summary>
		Private _WhereClauseSection As WebConfigDataAccessLayerWhereClauseSection.DataAccessLayerWhereClause = New WebConfigDataAccessLayerWhereClauseSection.DataAccessLayerWhereClause()

		Friend ReadOnly Property WhereClauseSection() As WebConfigDataAccessLayerWhereClauseSection.DataAccessLayerWhereClause
			Get
				Return _WhereClauseSection
			End Get
		End Property

		''' <summary>
		''' Member names double as XML tag names: ToString gives add or remove, which the handler
		''' and assembly helpers write as tags and compare, ignoring case, with existing child
		''' names.
		''' </summary>
		Friend Enum HandlerType
			add
			remove
		End Enum

		''' <summary>
		''' Appended to each load-failure message; its text names the Try Again and Close All
		''' buttons that ShouldTryAgain shows.
		''' </summary>
		Private Shared recoverMsg As String = "Please recover this file using editors such as Microsoft Visual Studio " & ControlChars.NewLine & _
                                    "and then click 'Try Again'. Click 'Close All' to close GalvaVik Designer." & ControlChars.NewLine

		''' <summary>
		''' Reads the application's Web.config into _configXML and does not return until the file
		''' exists and parses, or the user chooses Close All, in which case the application is shut
		''' down and an exception is thrown so no half-built instance reaches the caller. If
		''' MainForm.Exiting is already set it returns at once, leaving _configXML and the editor
		''' Nothing. With restfulDeployment True it also refreshes the shared snapshot through
		''' LoadWebConfig.
		''' </summary>
		Friend Sub New(Optional ByVal restfulDeployment As Boolean = False)
			If MainForm.Exiting Then
				Return		' If current exiting process exists, no need to proceed.
			End If

			' Load the web.config for the running application in IS Menu.
			Dim pathToSearch As String
			pathToSearch = SharedUtils.GetApplicationPath("", "Web.config", "")

			' The cross-thread check is switched off while the prompts may be shown and set back
			' to the saved value afterwards, so a dialog raised here does not trip the check if
			' this code runs off the UI thread.
			Dim check As Boolean = Control.CheckForIllegalCrossThreadCalls
			Control.CheckForIllegalCrossThreadCalls = False
			Dim message As String = "The Web.Config file [" & pathToSearch & "] does not exist. " & ControlChars.NewLine & _
				recoverMsg
			' Each Try Again re-tests File.Exists, so the user can restore the file and the
			' constructor continues with the same path.
			While Not File.Exists(pathToSearch)
				Dim tryAgain As Boolean = ShouldTryAgain(message)
				If Not tryAgain Then
					' Exiting is set before shutting down so that re-entrant calls to this
					' constructor or LoadWebConfig return early instead of prompting again; the
					' throw then stops the caller from using the instance.
					MainForm.Exiting = True
					WebConfigSettings.ForceCloseApplication()
					MainForm.Instance.OnExit(False)
					MainForm.Exiting = True
					System.Windows.Forms.Application.Exit()
					Throw New Exception(" The Web.Config file could not be read successfully.")
				End If
			End While
			Control.CheckForIllegalCrossThreadCalls = check

			_filePath = pathToSearch
			Control.CheckForIllegalCrossThreadCalls = False
			' Parse loop: a failed read shows the error and, on Try Again, Continue While reads
			' the file again; Exit While is reached only after a successful parse.
			While True
				Try
					_configXML = CacheUtils.GetXmlDocument(CacheUtils.GetFile(_filePath), False)
				Catch ex As Exception
					Dim errMessage As String = "An error occurred while reading Web.Config file:" & ControlChars.NewLine & ControlChars.NewLine & _
					"  " & ex.Message & ControlChars.NewLine & ControlChars.NewLine & _
					recoverMsg
					Dim tryAgain As Boolean = ShouldTryAgain(errMessage)
					If Not tryAgain Then
						MainForm.Exiting = True
						WebConfigSettings.ForceCloseApplication()
						MainForm.Instance.OnExit(False)
						MainForm.Exiting = True
						System.Windows.Forms.Application.Exit()
						Throw New Exception(" The Web.Config file could not be read successfully.")
					End If
					Continue While
				End Try
				Exit While
			End While
			Control.CheckForIllegalCrossThreadCalls = check

			' Initialize namespace manager if we are using namespace.
			If Not _configXML.DocumentElement.NamespaceURI Is Nothing AndAlso _
				_configXML.DocumentElement.NamespaceURI.Trim() <> String.Empty Then
				' A root declared with a default namespace gets that URI under prefix P; a root
				' without one leaves the manager Nothing.
				_namespaceManager = New XmlNamespaceManager(_configXML.NameTable)
				_namespaceManager.AddNamespace(PREFIX, _configXML.DocumentElement.NamespaceURI)
			End If

			' The editor is built only after the namespace manager exists, since it receives the
			' manager as an argument.
			_appSettingEditor = New AppSettingsEditor(_configXML, _namespaceManager)

			If restfulDeployment Then
				WebConfigSettings.LoadWebConfig("")
			End If
		End Sub

		''' <summary>
		''' Returns False without showing anything when no application is open, which sends callers
		''' straight to the shutdown path. Otherwise it shows a modal box with Try Again and Close
		''' All and treats only DialogResult.Yes as Try Again; any other result, including
		''' dismissing the box, counts as Close All.
		''' </summary>
		Private Shared Function ShouldTryAgain(ByVal msg As String) As Boolean
			If Not ApplicationFunctions.IsApplicationOpen() Then
				Return False
			End If
			Dim ret(1) As String
			ret(0) = "Try Again"
			ret(1) = "Close All"
			Dim buttons As ButtonsForOverwriteMessageBox = New ButtonsForOverwriteMessageBox(ret)
			Dim overwrite As OverwriteMessageBox = New OverwriteMessageBox(msg, "Web.Config Error", _
						   buttons)
			' Kept on top and in the taskbar so the prompt stays reachable while the rest of the
			' designer waits on it.
			overwrite.TopMost = True
			overwrite.ShowInTaskbar = True
			Dim r As DialogResult = overwrite.ShowDialog()

			If r = DialogResult.Yes Then
				Return True
			Else
				Return False
			End If
		End Function

		''' <summary>
		''' Closes the application in a way that depends on build state: with no build running it
		''' closes directly; during a build with live preview shown on the selected
		''' design-and-preview tab it first stops the build and switches to design; during any other
		''' build it cancels the build first. Each path ends with the same CloseApplication call.
		''' </summary>
		Private Shared Sub ForceCloseApplication()
			If Not BuildProgressEventHandler.BuildInProgress Then
				FileMenuHandler.CloseApplication(False, True)
			Else
				If Not MainForm.Instance.CurrentDesignAndPreviewPage Is Nothing AndAlso TabInterface.IsDesignAndPreviewTabSelected(False) AndAlso MainForm.Instance.CurrentDesignAndPreviewPage.ShowLivePreview Then
					MainForm.Instance.CurrentDesignAndPreviewPage.StopBuildAndSwitchToDesign()
					FileMenuHandler.CloseApplication(False, True)
				Else
					BuildMenuHandler.CancelBuild(True)
					FileMenuHandler.CloseApplication(False, True)
				End If
			End If
		End Sub

		''' <summary>
		''' Opens a specific web.config without any prompts: a missing file or a parse error throws
		''' with the path in the message. The content comes from AppSettingsEditor.GetFileContent
		''' and is parsed by CreateXmlDocument rather than through CacheUtils. It always ends with
		''' LoadWebConfig(appDirPath), whose path comes from GetApplicationPath for appDirPath and
		''' is worked out independently of finfo.
		''' </summary>
		Friend Sub New(ByVal finfo As FileInfo, Optional ByVal appDirPath As String = "")
			Dim newFilePath As String = finfo.FullName
			If Not File.Exists(newFilePath) Then
				Dim s As String = "The Web.Config file [" & newFilePath & "] does not exist.  Please recover the web.config."
				Throw New Exception(s)
			End If
			_filePath = newFilePath
			Try
				_configXML = CreateXmlDocument(AppSettingsEditor.GetFileContent(_filePath))
			Catch ex As Exception
				Dim s As String = "The following error happens on web.config [" & newFilePath & "]:" & ControlChars.NewLine & _
					"  " & ex.Message
				Throw New Exception(s)
			End Try

			' Initialize namespace manager if we are using namespace.
			If Not _configXML.DocumentElement.NamespaceURI Is Nothing AndAlso _
				_configXML.DocumentElement.NamespaceURI.Trim() <> String.Empty Then
				_namespaceManager = New XmlNamespaceManager(_configXML.NameTable)
				_namespaceManager.AddNamespace(PREFIX, _configXML.DocumentElement.NamespaceURI)
			End If

			_appSettingEditor = New AppSettingsEditor(_configXML, _namespaceManager)
			LoadWebConfig(appDirPath)
		End Sub

		''' <summary>
		''' Parses an XML string with no file behind it and without touching the shared snapshot;
		''' parse errors propagate unchanged.
		''' </summary>
		Friend Sub New(ByVal xmldoc As String)
			_filePath = Nothing
			_configXML = CacheUtils.GetXmlDocument(xmldoc, False)
			If Not _configXML.DocumentElement.NamespaceURI Is Nothing AndAlso _
				_configXML.DocumentElement.NamespaceURI.Trim() <> String.Empty Then
				_namespaceManager = New XmlNamespaceManager(_configXML.NameTable)
				_namespaceManager.AddNamespace(PREFIX, _configXML.DocumentElement.NamespaceURI)
			End If

			_appSettingEditor = New AppSettingsEditor(_configXML, _namespaceManager)
		End Sub

#Region "Application Settings"

		''' <summary>
		''' The enum member's name is the key, so ConfigurationKey.X looks up the appSettings key X;
		''' the callers in this class treat a Nothing result as an absent key.
		''' </summary>
		Friend Function GetAppSetting(ByVal key As ApplicationSettings.ConfigurationKey) As AppSettingsItem
			Return _appSettingEditor.Item(key.ToString())
		End Function

		Friend Function GetAppSetting(ByVal key As String) As AppSettingsItem
			Return _appSettingEditor.Item(key)
		End Function

		''' <summary>
		''' Replaces rather than edits: an existing item is removed and a new one added, so the key
		''' ends with one item holding the new value. The change stays in the editor until Save or
		''' Write pushes it into the document.
		''' </summary>
		Friend Sub SetAppSetting(ByVal key As ApplicationSettings.ConfigurationKey, ByVal valu As String)
			Dim item As AppSettingsItem = GetAppSetting(key)

			If Not IsNothing(item) Then
				_appSettingEditor.Remove(item)
			End If

			_appSettingEditor.Add(New AppSettingsItem(key.ToString(), valu))
		End Sub

		Friend Sub SetAppSetting(ByVal key As String, ByVal valu As String)
			Dim item As AppSettingsItem = GetAppSetting(key)

			If Not IsNothing(item) Then
				_appSettingEditor.Remove(item)
			End If

			_appSettingEditor.Add(New AppSettingsItem(key, valu))
		End Sub

		''' <summary>
		''' A missing key is a no-op; as with the setters, the removal reaches the file only through
		''' Save or Write.
		''' </summary>
		Friend Sub DeleteAppSetting(ByVal key As String)
			Dim item As AppSettingsItem = GetAppSetting(key)
			If Not IsNothing(item) Then
				_appSettingEditor.Remove(item)
			End If
		End Sub
#End Region

#Region " Connection Strings "
		''' <summary>
		''' Works on the shared ConfigContent, so LoadWebConfig must have run first. Entries are
		''' removed from the loaded connectionStrings section and the configuration is saved in
		''' Modified mode; when IsWriteAllowed refuses, an ArgumentException is thrown instead of
		''' saving.
		''' </summary>
		Friend Sub RemoveConnectionString()
			Dim configConnectSection As ConnectionStringsSection = ConfigContent.ConnectionStrings

			If Not (ConnectionStrings Is Nothing) AndAlso Not (configConnectSection Is Nothing) Then
				Dim cs As ConnectionStringSettings
				For Each cs In ConfigContent.ConnectionStrings.ConnectionStrings
					configConnectSection.ConnectionStrings.Remove(cs)
				Next
			End If

			If PageUtils.IsWriteAllowed(ConfigContent.FilePath, False, True, "saved", False) Then
				ConfigContent.Save(ConfigurationSaveMode.Modified)
			Else
				Throw New ArgumentException("The Web.Config file is write protected and could not be updated.")
			End If
		End Sub

#End Region

#Region "System Configurations"
		''' <summary>
		''' Reads one attribute of system.web/element. Returns Nothing when system.web or the
		''' element is missing, and an empty string when the element exists without the attribute,
		''' since GetAttribute returns empty for a missing attribute. For example ("globalization",
		''' "culture") on a globalization element with culture="en-US" gives en-US.
		''' </summary>
		Friend Function GetSystemSetting(ByVal element As String, ByVal key As String) As String
			Dim systemWebNode As XmlElement = _configXML.DocumentElement(WebConfigurationSystemWeb)
			If IsNothing(systemWebNode) Then
				Return Nothing
			End If

			Dim elementNode As XmlElement = systemWebNode(element)
			If Not IsNothing(elementNode) Then
				Return elementNode.GetAttribute(key)
			End If

			Return Nothing
		End Function

		''' <summary>
		''' Returns the live node, so any change the caller makes to it goes straight into the
		''' document that Save writes.
		''' </summary>
		Friend Function GetSystemElement(ByVal element As String) As XmlNode
			Dim systemWebNode As XmlElement = _configXML.DocumentElement(WebConfigurationSystemWeb)
			If IsNothing(systemWebNode) Then
				Return Nothing
			End If

			Dim elementNode As XmlNode = systemWebNode(element)
			Return elementNode
		End Function

		''' <summary>
		''' Removes the deepest node of a path of up to three element names under system.web, taking
		''' the first child with each name; the first missing level ends the call silently. For
		''' example ("pages", "controls") removes system.web/pages/controls, while ("pages") alone
		''' removes pages itself.
		''' </summary>
		Friend Sub RemoveSystemSetting(ByVal element As String, Optional ByVal element2 As String = "", Optional ByVal element3 As String = "")
			Dim systemWebNode As XmlElement = _configXML.DocumentElement(WebConfigurationSystemWeb)
			If IsNothing(systemWebNode) Then
				Return
			End If

			Dim elementNode As XmlNode = systemWebNode(element)
			If IsNothing(elementNode) Then
				Return
			End If

			If element2 = "" Then
				systemWebNode.RemoveChild(elementNode)
				Return
			End If

			Dim elementNode2 As XmlNode = elementNode(element2)
			If IsNothing(elementNode2) Then
				Return
			End If

			If element3 = "" Then
				elementNode.RemoveChild(elementNode2)
				Return
			End If

			Dim elementNode3 As XmlNode = elementNode2(element3)
			If IsNothing(elementNode3) Then
				Return
			End If

			elementNode2.RemoveChild(elementNode3)
		End Sub

		''' <summary>
		''' Removes the first child of system.web/element/subElement whose name matches
		''' elementToDeleteName ignoring case and which carries every attribute in the table with a
		''' value equal ignoring case; attributes the node has beyond the table do not matter. An
		''' empty table matches the first child with that name. The call returns right after
		''' removing, so the changed child list is not enumerated further.
		''' </summary>
		Friend Sub RemoveSystemSetting(ByVal element As String, ByVal subElement As String, ByVal elementToDeleteName As String, ByVal attributes As Hashtable)
			Dim systemWebNode As XmlElement = _configXML.DocumentElement(WebConfigurationSystemWeb)
			If IsNothing(systemWebNode) Then
				Return
			End If
			Dim elementNode As XmlNode = systemWebNode(element)
			If IsNothing(elementNode) Then
				Return
			End If
			Dim subElementNode As XmlNode = elementNode(subElement)
			If IsNothing(subElementNode) Then
				Return
			End If

			For Each subElementNodeTag As XmlNode In subElementNode.ChildNodes
				If (String.Compare(elementToDeleteName, subElementNodeTag.Name, StringComparison.InvariantCultureIgnoreCase) = 0) Then
					'Name element found
					Dim loopIndex As Integer = 0
					Dim isSameAttributes As Boolean = True
					For Each attributeElement As DictionaryEntry In attributes

						' The key is lower-cased before lookup, so a table key Assembly finds only
						' an attribute spelled assembly in the file.
						Dim sub_attribute = subElementNodeTag.Attributes.GetNamedItem(attributeElement.Key.ToString.ToLowerInvariant)
						If sub_attribute Is Nothing Then
							' Only match given attributes. Not all
							isSameAttributes = False
							Exit For
						End If
						If (String.Compare(attributeElement.Value.ToString(), sub_attribute.Value, StringComparison.InvariantCultureIgnoreCase) <> 0) Then
							Debug.Print("FOUND same name as 'elementToDeleteName', but attribute values not matching")
							' Attribute values are not same. 
							isSameAttributes = False
							Exit For
						End If
						loopIndex = loopIndex + 1
					Next

					If (isSameAttributes) Then
						subElementNode.RemoveChild(subElementNodeTag)
						Return
					End If

				End If
			Next
		End Sub

		''' <summary>
		''' Walks configSections to the sectionGroup named element, then optionally into nested
		''' groups named element2 and element3, and removes the section there whose name attribute
		''' equals sectionName. Names match case-sensitively, and any missing group or section ends
		''' the call with nothing changed.
		''' </summary>
		Friend Sub RemoveSectionGroupSetting(ByVal sectionName As String, ByVal element As String, Optional ByVal element2 As String = "", Optional ByVal element3 As String = "")
			Dim configSections As XmlNode = _configXML.DocumentElement("configSections")
			If configSections Is Nothing Then
				Return
			End If
			Dim sectionGroupNode As XmlNode = GetNamedElement(WebConfigurationSectionGroup, element, configSections)
			If IsNothing(sectionGroupNode) Then
				Return
			End If
			If element2 <> "" Then
				sectionGroupNode = GetNamedElement(WebConfigurationSectionGroup, element2, sectionGroupNode)
			End If
			If IsNothing(sectionGroupNode) Then
				Return
			End If
			If element3 <> "" Then
				sectionGroupNode = GetNamedElement(WebConfigurationSectionGroup, element3, sectionGroupNode)
			End If
			If IsNothing(sectionGroupNode) Then
				Return
			End If

			Dim sectionNode As XmlNode = GetNamedElement("section", sectionName, sectionGroupNode)
			If IsNothing(sectionNode) Then
				Return
			End If

			sectionGroupNode.RemoveChild(sectionNode)
			Return
		End Sub

		''' <summary>
		''' Case-sensitive comparison of one attribute's value; False when the node or the attribute
		''' is missing. GetNamedElement calls it only for nodes whose name already matched, so
		''' comment and text nodes never reach the Attributes lookup.
		''' </summary>
		Private Function HasAttribute(ByVal attrName As String, ByVal nameValue As String, ByVal sgnode As XmlNode) As Boolean
			If IsNothing(sgnode) Then
				Return False
			End If

			Dim xNode As System.Xml.XmlAttribute
			xNode = sgnode.Attributes.ItemOf(attrName)
			If IsNothing(xNode) Then
				Return False
			End If

			Return xNode.Value = nameValue
		End Function

		''' <summary>
		''' Like GetSystemSetting but one level deeper, under system.web/pages; it has no guard for
		''' a missing system.web, so it relies on the document having one.
		''' </summary>
		Friend Function GetPagesSetting(ByVal element As String, ByVal key As String) As String
			Dim systemWebNode As XmlNode = _configXML.DocumentElement(WebConfigurationSystemWeb)
			Dim pagesNode As XmlNode = systemWebNode("pages")
			If IsNothing(pagesNode) Then
				Return Nothing
			End If

			Dim elementNode As XmlElement = pagesNode(element)
			If Not IsNothing(elementNode) Then
				Return elementNode.GetAttribute(key)
			End If

			Return Nothing
		End Function

		Friend Function GetPagesElement(ByVal element As String) As XmlNode
			Dim systemWebNode As XmlNode = _configXML.DocumentElement(WebConfigurationSystemWeb)
			Dim pagesNode As XmlNode = systemWebNode("pages")
			If IsNothing(pagesNode) Then
				Return Nothing
			End If

			Dim elementNode As XmlElement = pagesNode(element)
			Return elementNode
		End Function

		''' <summary>
		''' Searches direct children only and returns the first element with the given tag whose
		''' name attribute equals attrName; Nothing when none does.
		''' </summary>
		Friend Function GetNamedElement(ByVal nodeName As String, ByVal attrName As String, ByVal xNode As XmlNode) As XmlNode
			For Each cnode As XmlNode In xNode.ChildNodes
				If (cnode.Name = nodeName) Then
					If HasAttribute("name", attrName, cnode) Then
						Return cnode
					End If
				End If
			Next
			Return Nothing
		End Function

		''' <summary>
		''' With XmlResolver set to Nothing the parser resolves no external DTDs or entities while
		''' loading the string.
		''' </summary>
		Private Shared Function CreateXmlDocument(ByVal xmlString As String) As XmlDocument
			Dim xmlDoc As XmlDocument = New XmlDocument()
			xmlDoc.XmlResolver = Nothing
			xmlDoc.LoadXml(xmlString)

			Return xmlDoc
		End Function

		''' <summary>
		''' Returns system.net/mailSettings/element, creating whichever of the three levels is
		''' missing at the end of its parent, so the caller gets a node in the document unless
		''' something throws, in which case Nothing is returned. For example smtp on a file without
		''' system.net appends system.net, then mailSettings, then an empty smtp element to the
		''' root. New elements are created without a namespace.
		''' </summary>
		Friend Function GetMailSettingsElement(ByVal element As String) As XmlNode
			Try
				Dim systemNode As XmlNode = _configXML.DocumentElement.Item("system.net")
				If IsNothing(systemNode) Then
					systemNode = _configXML.CreateElement("system.net")
					_configXML.DocumentElement.AppendChild(systemNode)
					Dim mailSettings As XmlNode = _configXML.CreateElement("mailSettings")
					systemNode.AppendChild(mailSettings)
					Dim newNode As XmlNode = _configXML.CreateElement(element)
					mailSettings.AppendChild(newNode)
					Return newNode
				End If

				Dim mailNode As XmlNode = systemNode.Item("mailSettings")
				If IsNothing(mailNode) Then
					mailNode = _configXML.CreateElement("mailSettings")
					systemNode.AppendChild(mailNode)
					Dim newNode As XmlNode = _configXML.CreateElement(element)
					mailNode.AppendChild(newNode)
					Return newNode
				End If

				Dim elementNode As XmlNode = mailNode.Item(element)
				If IsNothing(elementNode) Then
					elementNode = _configXML.CreateElement(element)
					mailNode.AppendChild(elementNode)
				End If


				Return elementNode
			Catch
				Return Nothing
			End Try

		End Function

		''' <summary>
		''' Imports value first because a node from another document cannot be appended here;
		''' ImportNode makes the copy that is inserted. Missing system.net or mailSettings levels
		''' are created; otherwise an existing child named element is replaced, or the copy is
		''' appended. The inserted node keeps value's own name, element only selects what it
		''' replaces. Any exception yields False.
		''' </summary>
		Friend Function SetEmailSettingsElement(ByVal element As String, ByVal value As XmlNode) As Boolean
			Try
				Dim systemNode As XmlNode = _configXML.DocumentElement.Item("system.net")
				value = _configXML.ImportNode(value, True)
				If IsNothing(systemNode) Then
					systemNode = _configXML.CreateElement("system.net")
					_configXML.DocumentElement.AppendChild(systemNode)
					Dim mailSettings As XmlNode = _configXML.CreateElement("mailSettings")
					systemNode.AppendChild(mailSettings)
					mailSettings.AppendChild(value)
					Return True
				End If

				Dim mailNode As XmlNode = systemNode.Item("mailSettings")
				If IsNothing(mailNode) Then
					mailNode = _configXML.CreateElement("mailSettings")
					systemNode.AppendChild(mailNode)
					mailNode.AppendChild(value)
					Return True
				End If

				Dim elementNode As XmlNode = mailNode.Item(element)
				If IsNothing(elementNode) Then
					mailNode.AppendChild(value)
				Else
					mailNode.ReplaceChild(value, elementNode)
				End If

				Return True
			Catch
				Return False
			End Try
		End Function

		''' <summary>
		''' The element belongs to this document but is attached nowhere until the caller inserts
		''' it; it has no namespace.
		''' </summary>
		Friend Function CreateNewXmlElement(ByVal name As String) As XmlElement
			Return _configXML.CreateElement(name)
		End Function

		''' <summary>
		''' Only direct children of the root are searched; Nothing when the element is absent.
		''' </summary>
		Friend Function GetConfigurationElement(ByVal element As String) As XmlNode
			Dim elementNode As XmlNode = _configXML.DocumentElement(element)

			Return elementNode
		End Function

		''' <summary>
		''' Creates system.web/element when missing, then sets the attribute, overwriting any old
		''' value; False only when system.web itself is absent.
		''' </summary>
		Friend Function SetSystemSetting(ByVal element As String, ByVal key As String, ByVal value As String) As Boolean
			Dim systemWebNode As XmlElement = _configXML.DocumentElement(WebConfigurationSystemWeb)
			If IsNothing(systemWebNode) Then
				Return False
			End If

			Dim elementNode As XmlElement = systemWebNode(element)
			If IsNothing(elementNode) Then
				elementNode = _configXML.CreateElement(element)
				systemWebNode.AppendChild(elementNode)
			End If

			elementNode.SetAttribute(key, value)
			Return True
		End Function

		''' <summary>
		''' False when system.web/pages is missing; the element under pages is created on demand.
		''' Like GetPagesSetting it expects system.web to exist.
		''' </summary>
		Friend Function SetPagesSetting(ByVal element As String, ByVal key As String, ByVal value As String) As Boolean
			Dim systemWebNode As XmlNode = _configXML.DocumentElement(WebConfigurationSystemWeb)
			Dim pagesNode As XmlNode = systemWebNode("pages")
			If IsNothing(pagesNode) Then
				Return False
			End If

			Dim elementNode As XmlElement = pagesNode(element)
			If IsNothing(elementNode) Then
				elementNode = _configXML.CreateElement(element)
				pagesNode.AppendChild(elementNode)
			End If

			elementNode.SetAttribute(key, value)
			Return True
		End Function

		''' <summary>
		''' ImportNode inserts a copy, so the caller's node is not the one placed in the document; a
		''' caller that goes on editing must fetch the element again, as AddAssemblyReference does.
		''' An existing child named element is replaced, otherwise the copy is appended.
		''' </summary>
		Friend Function SetSystemElement(ByVal element As String, ByVal value As XmlNode) As Boolean
			Dim systemWebNode As XmlElement = _configXML.DocumentElement(WebConfigurationSystemWeb)
			If IsNothing(systemWebNode) Then
				Return False
			End If

			value = _configXML.ImportNode(value, True)
			Dim elementNode As XmlNode = systemWebNode(element)
			If IsNothing(elementNode) Then
				systemWebNode.AppendChild(value)
			Else
				systemWebNode.ReplaceChild(value, elementNode)
			End If

			Return True
		End Function

		Friend Function SetPagesElement(ByVal element As String, ByVal value As XmlNode) As Boolean
			Dim systemWebNode As XmlNode = _configXML.DocumentElement(WebConfigurationSystemWeb)
			Dim pagesNode As XmlNode = systemWebNode("pages")
			If IsNothing(pagesNode) Then
				Return False
			End If

			value = _configXML.ImportNode(value, True)
			Dim elementNode As XmlNode = pagesNode(element)
			If IsNothing(elementNode) Then
				pagesNode.AppendChild(value)
			Else
				pagesNode.ReplaceChild(value, elementNode)
			End If

			Return True
		End Function

#End Region

#Region " System.WebServer Section "
		''' <summary>
		''' Direct child of system.webServer; Nothing when either level is absent.
		''' </summary>
		Friend Function GetSystemWebServerElement(ByVal element As String) As XmlNode
			Dim systemWebNode As XmlNode = _configXML.DocumentElement("system.webServer")
			If IsNothing(systemWebNode) Then
				Return Nothing
			End If

			Dim elementNode As XmlNode = systemWebNode(element)
			Return elementNode
		End Function

		''' <summary>
		''' The element argument does not choose the parent: value always goes under
		''' system.webServer/modules, and only when the first attribute of modules' last child
		''' differs from element. For example modules ending in an add element whose first attribute
		''' is X, with element X, leaves the list unchanged. Returns False only when modules is
		''' missing, and expects system.webServer to exist and modules to have a last child with an
		''' attribute.
		''' </summary>
		Friend Function SetSystemWebServerElement(ByVal element As String, ByVal value As XmlNode) As Boolean
			Dim systemWebNode As XmlElement = _configXML.DocumentElement("system.webServer")
			Dim pagesNode As XmlNode = systemWebNode("modules")
			If IsNothing(pagesNode) Then
				Return False
			End If

			value = _configXML.ImportNode(value, True)
			If Not pagesNode.LastChild.Attributes(0).Value.Equals(element) Then
				pagesNode.AppendChild(value)
				Return True
			End If
			Return True
		End Function

		''' <summary>
		''' Removes modules' last child only when its first attribute value equals element; True
		''' whether or not anything was removed, False only when modules is missing.
		''' </summary>
		Friend Function RemoveSystemWebServerElement(ByVal element As String) As Boolean
			Dim systemWebNode As XmlElement = _configXML.DocumentElement("system.webServer")
			Dim pagesNode As XmlNode = systemWebNode("modules")

			If IsNothing(pagesNode) Then
				Return False
			End If

			Dim value As XmlNode = pagesNode.LastChild
			If pagesNode.LastChild.Attributes(0).Value.Equals(element) Then
				pagesNode.RemoveChild(value)
				Return True
			End If
			Return True
		End Function

		''' <summary>
		''' Scans every child of system.webServer/modules and compares each first attribute value
		''' with element, case-sensitively. Any exception during the lookup, such as a missing
		''' system.webServer, leaves the result False.
		''' </summary>
		Friend Function IsSystemWebServerElement(ByVal element As String) As Boolean
			Dim isPresent As Object = False
			Try
				Dim systemWebNode As XmlElement = _configXML.DocumentElement("system.webServer")
				Dim pagesNode As XmlNode = systemWebNode("modules")

				If IsNothing(pagesNode) Then
					Return False
				End If
				For Each childnode As XmlNode In pagesNode.ChildNodes
					If Not IsNothing(childnode.Attributes) AndAlso childnode.Attributes(0).Value.Equals(element) Then
						isPresent = True
						Exit For
					End If
				Next
			Catch
			End Try
			Return CBool(isPresent)
		End Function

		''' <summary>
		''' Imports a copy of value and replaces the root's child named element, or appends it.
		''' After appSettings is replaced the editor is rebuilt from the document, so later reads
		''' and Save work on the new appSettings content.
		''' </summary>
		Friend Function SetConfigurationElement(ByVal element As String, ByVal value As XmlNode) As Boolean

			value = _configXML.ImportNode(value, True)
			Dim elementNode As XmlNode = _configXML.DocumentElement(element)
			If IsNothing(elementNode) Then
				_configXML.DocumentElement.AppendChild(value)
			Else
				_configXML.DocumentElement.ReplaceChild(value, elementNode)
			End If

			If element.Equals(WebConfigurationAppSettings) Then
				_appSettingEditor = New AppSettingsEditor(_configXML, _namespaceManager)
			End If

			Return True
		End Function
#End Region


#Region " Compilers section "

		''' <summary>
		''' reference is an XML fragment, such as an add element with an assembly attribute, that is
		''' parsed and imported; assemblyName is searched for in the lower-cased inner XML of each
		''' assemblies element, so only a lower-case assemblyName can match. Missing compilation and
		''' assemblies elements are created. Returns False for blank arguments or on any exception,
		''' such as a malformed fragment.
		''' </summary>
		Friend Function AddAssemblyReference(ByVal reference As String, ByVal assemblyName As String) As Boolean
			If reference Is Nothing OrElse reference.Trim = "" OrElse assemblyName Is Nothing OrElse assemblyName.Trim = "" Then
				Return False
			End If

			Try
				Dim compilationNode As XmlElement = GetSystemElement("compilation")
				If compilationNode Is Nothing Then
					Dim compDoc As New XmlDocument
					compDoc.LoadXml("<compilation>" & ControlChars.NewLine & "</compilation>")
					Dim compElement As XmlNode = compDoc.DocumentElement
					compElement = _configXML.ImportNode(compElement, True)
					SetSystemElement("compilation", compElement)

					' Fetched again because SetSystemElement inserted an imported copy, not
					' compElement itself.
					compilationNode = GetSystemElement("compilation")
				End If

				Dim found As Boolean = False
				' Every assemblies child is checked, so the reference is appended to each such
				' element that lacks it.
				For Each node As XmlNode In compilationNode.ChildNodes
					If node.Name.ToLowerInvariant() = "assemblies" Then
						found = True
						' Get the Assemblies
						If Not node.InnerXml Is Nothing Then

							'If the node does not exist add it
							If Not node.InnerXml.ToLowerInvariant().Contains(assemblyName) Then
								Dim refAsseblyNode As New XmlDocument
								refAsseblyNode.LoadXml(reference)
								Dim toRemove As XmlNode = refAsseblyNode.DocumentElement
								toRemove = _configXML.ImportNode(toRemove, True)
								node.AppendChild(toRemove)
							End If
						End If
					End If
				Next
				' With no assemblies element at all, the fragment is wrapped in a new assemblies
				' element and appended to compilation.
				If Not found Then
					Dim compXml As String = "<assemblies>" & ControlChars.NewLine & reference & ControlChars.NewLine & "</assemblies>"

					Dim compNode As XmlDocument = New XmlDocument
					compNode.LoadXml(compXml)

					Dim compElement As XmlNode = compNode.DocumentElement
					compElement = _configXML.ImportNode(compElement, True)
					compilationNode.AppendChild(compElement)
				End If

				Return True
			Catch ex As Exception
				Return False
			End Try
		End Function

		''' <summary>
		''' Under each assemblies element removes at most one child: the first whose tag equals type
		''' and whose lower-cased XML contains assemblyName, or whose trimmed XML equals reference
		''' once both are lower-cased. Returns True when compilation is absent or nothing matched,
		''' and False for blank arguments or an exception.
		''' </summary>
		Friend Function RemoveAssemblyReference(ByVal type As HandlerType, ByVal reference As String, ByVal assemblyName As String) As Boolean
			If reference Is Nothing OrElse reference.Trim = "" OrElse assemblyName Is Nothing OrElse assemblyName.Trim = "" Then
				Return False
			End If

			Try
				Dim compilationNode As XmlElement = GetSystemElement("compilation")
				If compilationNode Is Nothing Then
					Return True
				End If

				Dim found As Boolean = False
				For Each node As XmlNode In compilationNode.ChildNodes
					If node.Name.ToLowerInvariant() = "assemblies" Then
						found = True
						' Get the Assemblies
						For Each cnode As XmlNode In node.ChildNodes
							If (LCase(cnode.Name) = LCase(type.ToString())) AndAlso LCase(cnode.OuterXml).Contains(assemblyName) Then
								' Exit For right after RemoveChild keeps the loop from continuing
								' over a child list that has just changed.
								node.RemoveChild(cnode)
								Exit For
							ElseIf LCase(cnode.OuterXml).Trim.Equals(LCase(reference)) Then
								node.RemoveChild(cnode)
								Exit For
							End If
						Next
					End If
				Next

				Return True
			Catch ex As Exception
				Return False
			End Try
		End Function

#End Region

#Region "  Handlers section"

		''' <summary>
		''' Adds a handler element under system.webServer/handlers unless a child with the same tag
		''' already contains handlerName anywhere in its XML, in which case it returns True with no
		''' change. The tag is built as text: type add, name H and attributes verb * and path a.axd
		''' give an add element with name, verb and path in that order, following the dictionary's
		''' order. Values are inserted as they are, so one holding a quote or ampersand makes
		''' LoadXml throw and the function return False.
		''' </summary>
		Friend Function AddHandlersTag(ByVal type As HandlerType, ByVal handlerName As String, ByVal attributesList As Dictionary(Of String, String)) As Boolean
			If handlerName.Trim() = "" OrElse handlerName Is Nothing Then
				Return False
			End If
			Try
				Dim handlersNode As XmlElement = GetSystemWebServerElement("handlers")
				If handlersNode Is Nothing Then
					Dim compDoc As New XmlDocument
					compDoc.LoadXml("<handlers>" & ControlChars.NewLine & "</handlers>")
					Dim compElement As XmlNode = compDoc.DocumentElement
					compElement = _configXML.ImportNode(compElement, True)
					SetSystemWebServerElement("handlers", compElement)

					handlersNode = GetSystemWebServerElement("handlers")
				End If

				For Each cnode As XmlNode In handlersNode.ChildNodes
					' Substring test: a handler name contained in a longer one, such as H inside
					' HX, also counts as present.
					If (LCase(cnode.Name) = LCase(type.ToString())) AndAlso cnode.OuterXml.Contains(handlerName) Then
						Return True
					End If
				Next

				Dim handlersXml As String = ""
				If attributesList Is Nothing Then
					handlersXml = "<" + type.ToString() + " name=""" + handlerName + """/>"
				Else
					If Not attributesList Is Nothing Then
						handlersXml = "<" + type.ToString() + " name=""" + handlerName + """"
						For Each attributeElement As KeyValuePair(Of String, String) In attributesList
							handlersXml = handlersXml + " " + attributeElement.Key + "=""" + attributeElement.Value + """"
						Next
					End If
					handlersXml = handlersXml + "/>"
				End If


				Dim handlersDoc As New XmlDocument
				handlersDoc.LoadXml(handlersXml)
				Dim handlerElement As XmlNode = handlersDoc.DocumentElement
				handlerElement = _configXML.ImportNode(handlerElement, True)
				handlersNode.AppendChild(handlerElement)
				Return True

			Catch ex As Exception
				Return False

			End Try
		End Function

		''' <summary>
		''' Removes the first child of system.webServer/handlers whose tag equals type and whose XML
		''' contains handlerName, or whose trimmed XML equals the tag rebuilt from the arguments
		''' character for character. Returns True when handlers is absent or nothing matched.
		''' </summary>
		Friend Function RemoveHandlersTag(ByVal type As HandlerType, ByVal handlerName As String, ByVal attributesList As Dictionary(Of String, String)) As Boolean
			If handlerName.Trim() = "" OrElse handlerName Is Nothing Then
				Return False
			End If
			Try
				Dim handlersNode As XmlElement = GetSystemWebServerElement("handlers")
				If handlersNode Is Nothing Then
					Return True
				End If

				Dim handlersXml As String = ""
				If attributesList Is Nothing Then
					handlersXml = "<" + type.ToString() + " name=""" + handlerName + """/>"
				Else
					If Not attributesList Is Nothing Then
						handlersXml = "<" + type.ToString() + " name=""" + handlerName + """"
						For Each attributeElement As KeyValuePair(Of String, String) In attributesList
							handlersXml = handlersXml + " " + attributeElement.Key + "=""" + attributeElement.Value + """"
						Next
					End If
					handlersXml = handlersXml + "/>"
				End If


				For Each cnode As XmlNode In handlersNode.ChildNodes
					If (LCase(cnode.Name) = LCase(type.ToString())) AndAlso cnode.OuterXml.Contains(handlerName) Then
						handlersNode.RemoveChild(cnode)
						Exit For
					ElseIf cnode.OuterXml.Trim.Equals(handlersXml) Then
						handlersNode.RemoveChild(cnode)
						Exit For
					End If

				Next
				Return True

			Catch ex As Exception
				Return False

			End Try
		End Function

#End Region

		''' <summary>
		''' The editor's items are copied into the document first so appSettings changes are part of
		''' what is written. overwrite goes to IsWriteAllowed; a refusal returns False without
		''' writing, and a write failure is rethrown with the original as inner exception. Only
		''' _configXML is written; the shared snapshot is not touched.
		''' </summary>
		Friend Function Save(Optional ByVal overwrite As Boolean = False) As Boolean
			_appSettingEditor.Update(_configXML)

			Try
				If PageUtils.IsWriteAllowed(_filePath, overwrite, True, "saved", False) Then
					SharedUtils.WriteXmlFile(_filePath, _configXML)
				Else
					Return False
				End If
				Return True
			Catch ex As Exception
				Throw New Exception("Unable to save application settings: " + ex.Message, ex)
			End Try
		End Function

		''' <summary>
		''' Writes to any file name with no write-permission check, after the same editor update as
		''' Save.
		''' </summary>
		Friend Sub Write(ByVal fileName As String)
			_appSettingEditor.Update(_configXML)
			_configXML.Save(fileName)
		End Sub

		''' <summary>
		''' Refreshes the shared snapshot from the application's Web.config, or from the one
		''' GetApplicationPath finds for appDirPath. It prompts until the file exists, then opens it
		''' and takes the siteMap, connectionStrings and roleManager sections; each failure to open
		''' shows the error with any inner message and, on Try Again, opens again. Close All shuts
		''' the application down and throws, and the method returns at once when MainForm.Exiting is
		''' already set.
		''' </summary>
		Friend Shared Sub LoadWebConfig(Optional ByVal appDirPath As String = "")
			If MainForm.Exiting Then
				Return		' If current exiting process exists, no need to proceed.
			End If

			Dim config As System.Configuration.Configuration = Nothing
			Dim pathToSearch As String = Nothing
			If String.IsNullOrEmpty(appDirPath) Then
				pathToSearch = SharedUtils.GetApplicationPath("", "Web.config", "")
			Else
				pathToSearch = SharedUtils.GetApplicationPath("", "Web.config", appDirPath)
			End If

			Dim check As Boolean = Control.CheckForIllegalCrossThreadCalls
			Control.CheckForIllegalCrossThreadCalls = False
			Dim message As String = "The Web.Config file [" & pathToSearch & "] does not exist.  " & ControlChars.NewLine & _
				recoverMsg
			While Not File.Exists(pathToSearch)
				Dim tryAgain As Boolean = ShouldTryAgain(message)
				If Not tryAgain Then
					MainForm.Exiting = True
					WebConfigSettings.ForceCloseApplication()
					MainForm.Instance.OnExit(False)
					MainForm.Exiting = True
					System.Windows.Forms.Application.Exit()
					Throw New Exception(" The Web.Config file could not be read successfully.")
				End If
			End While
			Control.CheckForIllegalCrossThreadCalls = check

			' A successful pass leaves through Exit While before the prompt; only a failed pass
			' reaches ShouldTryAgain below.
			While True
				Try
					ConfigContent = OpenWebConfig(pathToSearch)
					SiteMapContent = CType(ConfigContent.GetSection("system.web/siteMap"), SiteMapSection)
					ConnectionStrings = ConfigContent.ConnectionStrings
					' Reset on every load so removals queued against an earlier snapshot are not
					' applied by the next UpdateWebConfig.
					ConnectionStringsToRemove = New ConnectionStringsSection()
					RoleManagerSection = CType(ConfigContent.GetSection("system.web/roleManager"), RoleManagerSection)
					Exit While
				Catch ex As Exception
					Dim innerMessage As String = ""
					If Not ex.InnerException Is Nothing AndAlso ex.InnerException.Message <> "" Then
						innerMessage = ex.InnerException.Message
					End If

					message = "An error occured while loading web.config.  " & recoverMsg & ex.Message & "  " & innerMessage
				End Try
				Control.CheckForIllegalCrossThreadCalls = False
				Dim tryAgain As Boolean = ShouldTryAgain(message)
				If Not tryAgain Then
					MainForm.Exiting = True
					WebConfigSettings.ForceCloseApplication()
					MainForm.Instance.OnExit(False)
					MainForm.Exiting = True
					System.Windows.Forms.Application.Exit()
					Throw New Exception(" The Web.Config file could not be read successfully.")
				End If
				Control.CheckForIllegalCrossThreadCalls = check
			End While
		End Sub

#Region " Menu Settings "

		''' <summary>
		''' Registers a site map file as a new provider: reloads the snapshot, names the provider
		''' from the file name (prefixed by the application name for WebSite projects), adds it with
		''' siteMapFile set to ~/ plus the path in forward slashes and security trimming on,
		''' optionally makes it the default, and adds its node to the default provider. For example
		''' Menus\Main.sitemap gives MainElementsProvider with siteMapFile ~/Menus/Main.sitemap.
		''' After saving, it repoints sitemapprovider references to other providers in the component
		''' file at cbfPath.
		''' </summary>
		Friend Shared Sub UpdateSiteMapSection(ByVal menuSiteMapFilePath As String, ByVal changeDefaultProvider As Boolean, Optional ByVal cbfPath As String = "")

			Try
				LoadWebConfig("")
				If ConfigContent Is Nothing Then
					Return
				End If

				Dim siteMap As SiteMapSection = CType(ConfigContent.GetSection("system.web/siteMap"), SiteMapSection)

				Dim providerName As String = ""

				If AppInfoSettings.Current.GetAppType() = SharedUtils.ApplicationProjectType.WebSite Then
					providerName = ApplicationFunctions.GetApplicationName & Path.GetFileNameWithoutExtension(FileUtils.GetFileName(menuSiteMapFilePath))
				Else
					providerName = Path.GetFileNameWithoutExtension(FileUtils.GetFileName(menuSiteMapFilePath))
				End If

				If changeDefaultProvider Then
					siteMap.DefaultProvider = providerName + PARTIAL_PROVIDER_NAME
				End If

				Dim newSitemapProvider As New ProviderSettings(providerName + PARTIAL_PROVIDER_NAME, ApplicationFunctions.GetApplicationNamespace() + ".UI." + PROVIDER_CLASS_NAME)
				newSitemapProvider.Parameters.Add("siteMapFile", "~/" + menuSiteMapFilePath.Replace("\", "/"))
				newSitemapProvider.Parameters.Add("securityTrimmingEnabled", "true")

				siteMap.Providers.Add(newSitemapProvider)
				' We need to update the default provider as well to include the nodes.
				MenuElements.AddNewMenuNodeToDefaultSP(providerName + PARTIAL_PROVIDER_NAME)


				' Each pass saves only when the siteMap section is not locked; on a locked section
				' the error is shown and the check runs again. A write-protected file shows an
				' error and ends the call without saving. The read-only attribute is cleared
				' before saving, and the file's CacheUtils entry is removed afterwards, ignoring
				' any failure there.
				While True
					If Not siteMap.SectionInformation.IsLocked Then
						If PageUtils.IsWriteAllowed(ConfigContent.FilePath, False, True, "saved", False) Then
							FileUtils.SetFileReadOnly(ConfigContent.FilePath, False)
							ConfigContent.Save(ConfigurationSaveMode.Modified)
							Try
								CacheUtils.RemoveFile(ConfigContent.FilePath)
							Catch ex As System.Exception
							End Try
						Else
							WizardUtils.ShowError(Form.ActiveForm, "Error", "The Web.Config file is write protected and could not be updated.")
							Return
						End If
						Exit While
					Else
						WizardUtils.ShowError(Form.ActiveForm, "Error", "The Web.Config file could not be updated. site map section is locked")

					End If
				End While

				' Any exception while reading or rewriting the component file is swallowed, since
				' web.config has already been saved by this point.
				Try
					'- modify  cbf's menu provider section-
					If Not cbfPath Is Nothing AndAlso cbfPath.Trim <> "" AndAlso (File.Exists(cbfPath)) Then
						Dim cdfdef As String = CommonUtils.ReadTextFile(cbfPath)
						Dim componentDef As Cdf.ComponentDefinition = New Cdf.ComponentDefinition
						componentDef.FromStrXml(cdfdef)
						Dim layout As String = componentDef.GetLayoutDefinition()

						Dim found As Boolean = False
						For Each provider As ProviderSettings In siteMap.Providers
							' Only providers other than the new one whose quoted name occurs in
							' the layout are considered; each quoted occurrence that directly
							' follows sitemapprovider and an equals sign is replaced with the new
							' provider's name.
							If provider.Name <> newSitemapProvider.Name AndAlso layout.ToLowerInvariant.Contains("""" + provider.Name.ToLowerInvariant + """") Then
								Dim i As Integer = 0

								' Trace for layout text SiteMapProvider = "OldElementsProvider": i
								' lands on sitemapprovider, j on the opening quote of the old
								' name, and the text between, space equals space, reduces to "=",
								' so the quoted old name is swapped for the new one. If the text
								' between is anything else, i moves to the last character of that
								' sitemapprovider so the next IndexOf finds a later occurrence.
								While i >= 0 AndAlso i < layout.Length
									i = layout.ToLowerInvariant.IndexOf("sitemapprovider", i)
									If i >= 0 Then
										Dim j As Integer = layout.ToLowerInvariant.IndexOf("""" + provider.Name.ToLowerInvariant + """", i)
										If j < 0 Then
											Exit While
										End If
										Dim temp As String = layout.Substring(i + "sitemapprovider".Length, j - i - "sitemapprovider".Length)
										If temp.Replace(" ", "").Trim <> "=" Then
											i = i + "sitemapprovider".Length - 1
										Else
											Dim textBeforeName As String = layout.Substring(0, j)
											' The + 2 skips both quotes around the old name,
											' because textBeforeName stops just before the opening quote.
											Dim textAfterName As String = layout.Substring(j + provider.Name.Length + 2)
											layout = textBeforeName + """" + newSitemapProvider.Name + """" + textAfterName
											' Searching resumes near the end of the inserted name,
											' so the replacement is not scanned again for the same
											' sitemapprovider.
											i = j + newSitemapProvider.Name.Length
											found = True
										End If
									End If
								End While
							End If
						Next

						' The component file is rewritten only when a reference changed and the
						' new text differs from the file on disk.
						If found Then
							componentDef.SetLayoutDefinition(layout, True)
							If Not DesignerUI.PageBuilder.PageUtils.AreFileAndStringIdentical(cbfPath, componentDef.ToStrXml()) Then
								componentDef.PrintToFile(cbfPath)
							End If
						End If
					End If
				Catch ex As Exception

				End Try
			Catch ex As Exception
				Throw New Exception("An error occured while updating web.config's sitemap section", ex)
			End Try
		End Sub

		''' <summary>
		''' Serializes the object with XmlSerializer, drops the root-level
		''' DataAccessLayerWhereClause element, and appends a new element of that name holding the
		''' serialized root's inner XML, so attributes on the serializer's root element are not
		''' carried over. The document is saved to FilePath and then Save(False) runs, which copies
		''' the editor's app settings in and writes the file again after the write check. Any
		''' failure is rethrown wrapped.
		''' </summary>
		Friend Sub UpdateGlobalWhereClauseSection(ByVal globalWhereClause As WebConfigDataAccessLayerWhereClauseSection.DataAccessLayerWhereClause)
			Try

				Dim sw As New StringWriter
				Dim settings As New XmlWriterSettings()

				' Set XmlWriterSettings.Encoding to UTF8, 
				' so that the internal text writer interrogates 
				' the XML declaration and sets its encoding to 
				' UTF-8. The stream will use this encoding. 
				settings.Encoding = New UTF8Encoding()

				' Create the XmlWriter object. 
				Dim writer As XmlWriter = XmlWriter.Create(sw, settings)

				' Serialize the object. 
				Dim mySerializer As XmlSerializer = New  _
				 XmlSerializer(GetType(WebConfigDataAccessLayerWhereClauseSection.DataAccessLayerWhereClause))
				mySerializer.Serialize(writer, globalWhereClause)
				writer.Flush()
				writer.Close()

				Dim sb As StringBuilder = sw.GetStringBuilder()

				'remove old global settings section from web.config
				Dim existingNode As XmlNode = _configXML.DocumentElement(WebConfigGlobalWhereClauseSection)
				' The section must already exist: with no such element RemoveChild receives
				' Nothing and throws, ending the update before anything is written.
				_configXML.DocumentElement.RemoveChild(existingNode)


				Dim templateDocument As XmlDocument = CreateXmlDocument(sb.ToString())
				Dim newNode As XmlElement = _configXML.CreateElement(WebConfigGlobalWhereClauseSection)
				newNode.InnerXml = templateDocument.DocumentElement.InnerXml
				' The section goes back under the root element (the template's third top-level node,
				' after its declaration and comment, which a rewrite of the file may drop).
				_configXML.DocumentElement.AppendChild(CType(newNode, XmlNode))

				'save web.config file
				_configXML.Save(FilePath)

				'refresh in memory 
				Save(False)

			Catch ex As Exception
				Throw New Exception("An error occured while updating web.config's DataAccessLayerWhereClause section", ex)
			End Try
		End Sub

		''' <summary>
		''' Moves a site map file: every provider whose siteMapFile equals menuSiteMapFilePath with
		''' backslashes turned into slashes, compared exactly and case-sensitively, is pointed at
		''' the destination path, renamed from the source name to the destination name, renamed in
		''' the default provider, and made the default if the old name was. The section is then
		''' saved with the same locked and write-protected handling as the adding overload.
		''' </summary>
		Friend Shared Sub UpdateSiteMapSection(ByVal menuSiteMapFilePath As String, ByVal destMenuSiteMapFilePath As String)

			Try
				LoadWebConfig("")
				If ConfigContent Is Nothing Then
					Return
				End If

				Dim siteMap As SiteMapSection = CType(ConfigContent.GetSection("system.web/siteMap"), SiteMapSection)

				'modify the provider name
				If Not (siteMap Is Nothing) AndAlso Not (siteMap.Providers Is Nothing) Then
					For Each provider As ProviderSettings In siteMap.Providers
						If Not (provider.Parameters Is Nothing) AndAlso Not (provider.Parameters.Keys Is Nothing) AndAlso provider.Parameters.Item("siteMapFile") = menuSiteMapFilePath.Replace("\", "/") Then
							provider.Parameters.Set("siteMapFile", destMenuSiteMapFilePath.Replace("\", "/"))

							Dim SourcePartialProviderName As String = ""
							Dim DestPartialProviderName As String = ""
							' For example moving Main.sitemap to Side.sitemap in a non-WebSite
							' project renames MainElementsProvider to SideElementsProvider.
							If AppInfoSettings.Current.GetAppType() = SharedUtils.ApplicationProjectType.WebSite Then
								SourcePartialProviderName = ApplicationFunctions.GetApplicationName & Path.GetFileNameWithoutExtension(FileUtils.GetFileName(menuSiteMapFilePath)) + PARTIAL_PROVIDER_NAME
								DestPartialProviderName = ApplicationFunctions.GetApplicationName & Path.GetFileNameWithoutExtension(FileUtils.GetFileName(destMenuSiteMapFilePath)) + PARTIAL_PROVIDER_NAME
							Else
								SourcePartialProviderName = Path.GetFileNameWithoutExtension(FileUtils.GetFileName(menuSiteMapFilePath)) + PARTIAL_PROVIDER_NAME
								DestPartialProviderName = Path.GetFileNameWithoutExtension(FileUtils.GetFileName(destMenuSiteMapFilePath)) + PARTIAL_PROVIDER_NAME
							End If

							provider.Name = DestPartialProviderName
							MenuElements.RenameMenuProviderInDefaultSP(SourcePartialProviderName, DestPartialProviderName)
							'Also update the defaultProvider if it was set as this one
							If siteMap.DefaultProvider = SourcePartialProviderName Then
								siteMap.DefaultProvider = DestPartialProviderName
							End If
						End If
					Next
				End If

				While True
					If Not siteMap.SectionInformation.IsLocked Then
						If PageUtils.IsWriteAllowed(ConfigContent.FilePath, False, True, "saved", False) Then
							FileUtils.SetFileReadOnly(ConfigContent.FilePath, False)
							ConfigContent.Save(ConfigurationSaveMode.Modified)
							Try
								CacheUtils.RemoveFile(ConfigContent.FilePath)
							Catch ex As System.Exception
							End Try

						Else
							WizardUtils.ShowError(Form.ActiveForm, "Error", "The Web.Config file is write protected and could not be updated.")
							Return
						End If
						Exit While

					Else
						WizardUtils.ShowError(Form.ActiveForm, "Error", "The Web.Config file could not be updated. site map section is locked")
					End If
				End While
			Catch ex As Exception
				Throw New Exception("An error occured while updating web.config's sitemap section", ex)
			End Try
		End Sub

		''' <summary>
		''' Removes every provider whose siteMapFile matches the given path ignoring case,
		''' surrounding spaces and slash direction, and removes each one's node from the default
		''' provider. A blank path returns at once, and the file is saved only when at least one
		''' provider matched.
		''' </summary>
		Friend Shared Sub RemoveSiteMapSection(ByVal menuSiteMapFilePath As String)
			Try
				If menuSiteMapFilePath Is Nothing OrElse menuSiteMapFilePath.Trim() = "" Then
					Return
				End If
				LoadWebConfig("")

				If ConfigContent Is Nothing Then
					Return
				End If

				Dim siteMap As SiteMapSection = CType(ConfigContent.GetSection("system.web/siteMap"), SiteMapSection)

				Dim SourcePartialProviderName As String = Path.GetFileNameWithoutExtension(FileUtils.GetFileName(menuSiteMapFilePath))
				Dim removeDefaultProviderToo As Boolean = False

				If Not (siteMap.Providers Is Nothing) Then
					Dim providersToRemove As ArrayList = New ArrayList()
					Dim defaultIndex As Integer = -1
					'find the provider name
					For i As Integer = 0 To (siteMap.Providers.Count - 1)
						Dim provider As ProviderSettings = siteMap.Providers.Item(i)

						' Both sides are lower-cased, trimmed and converted to backslashes, so
						' ~/Menus/Main.sitemap matches ~\menus\main.sitemap but not
						' Menus\Main.sitemap, since the ~ prefix is kept.
						If Not (provider.Parameters Is Nothing) AndAlso Not (provider.Parameters.Keys Is Nothing) AndAlso Not provider.Parameters.Item("siteMapFile") Is Nothing AndAlso provider.Parameters.Item("siteMapFile").ToLowerInvariant.Trim().Replace("/", "\") = menuSiteMapFilePath.ToLowerInvariant.Trim().Replace("/", "\") Then
							' defaultIndex records the removed default's position in the list
							' before any removal.
							If siteMap.DefaultProvider = provider.Name Then
								defaultIndex = i
							End If
							providersToRemove.Add(provider)
							removeDefaultProviderToo = True
						End If
					Next

					'remove sitemap provider from all providers.
					For Each provider As ProviderSettings In providersToRemove
						siteMap.Providers.Remove(provider.Name)
						'Also remove from default sitemap provider.
						MenuElements.RemoveMenuNodeFromDefaultSP(provider.Name)
					Next

					'- Update the default provider attribute after removing the provider marked as default----

					If defaultIndex >= 0 AndAlso siteMap.Providers.Count > 0 Then
						' The new default is the provider now at the removed default's old index,
						' or the last one when that index is past the end. With providers A, B, C
						' and default B removed, C becomes default; with default C removed, index
						' 2 is past the end of A, B, so B becomes default.
						Dim newIndex As Integer = siteMap.Providers.Count - 1
						If defaultIndex < siteMap.Providers.Count Then
							newIndex = defaultIndex
						End If
						siteMap.DefaultProvider = siteMap.Providers.Item(newIndex).Name
					End If

				End If

				If removeDefaultProviderToo Then
					While True
						If Not siteMap.SectionInformation.IsLocked Then
							If PageUtils.IsWriteAllowed(ConfigContent.FilePath, False, True, "saved", False) Then
								FileUtils.SetFileReadOnly(ConfigContent.FilePath, False)
								ConfigContent.Save(ConfigurationSaveMode.Modified)
								Try
									CacheUtils.RemoveFile(ConfigContent.FilePath)
								Catch ex As System.Exception
								End Try
							Else
								WizardUtils.ShowError(Form.ActiveForm, "Error", "The Web.Config file is write protected and could not be updated.")
								Exit While
							End If
							Exit While
						Else
							WizardUtils.ShowError(Form.ActiveForm, "Error", "The Web.Config file could not be updated. site map section is locked")

						End If
					End While
				End If
			Catch ex As Exception
				Throw New Exception("An error occured while updating web.config's sitemap section", ex)
			End Try
		End Sub
#End Region

		''' <summary>
		''' Copies appSettings keys from the web.config in newFilePath into the one in origFilePath,
		''' skipping keys already present after trimming and ignoring case, so existing values in
		''' the original are kept. Both paths are physical directories mapped as application-root
		''' virtual directories and opened as web configurations. For example original keys A and b
		''' with new keys B and C add only C. Any failure, including the write-protection check,
		''' surfaces as a generic ArgumentException without the original error.
		''' </summary>
		Public Shared Sub AppendAppSettingsInWebConfig(ByVal origFilePath As String, ByVal newFilePath As String)
			Try
				Dim origFileMap As New WebConfigurationFileMap
				Dim newOrigFileMap As New WebConfigurationFileMap

				Dim origVMapping As New VirtualDirectoryMapping(origFilePath, True)
				Dim newVMapping As New VirtualDirectoryMapping(newFilePath, True)
				origFileMap.VirtualDirectories.Add("/oVirDir", origVMapping)
				newOrigFileMap.VirtualDirectories.Add("/nVirDir", newVMapping)
				Dim origWSection As System.Configuration.Configuration = WebConfigurationManager.OpenMappedWebConfiguration(origFileMap, "/oVirDir")
				Dim newWSection As System.Configuration.Configuration = WebConfigurationManager.OpenMappedWebConfiguration(newOrigFileMap, "/nVirDir")

				If newWSection Is Nothing Or origWSection Is Nothing Then
					Return
				End If
				Dim origAppSettings As AppSettingsSection = origWSection.AppSettings
				Dim newAppSettings As AppSettingsSection = newWSection.AppSettings

				For Each kvc As KeyValueConfigurationElement In newAppSettings.Settings
					Dim exist As Boolean = False

					For Each okvc As KeyValueConfigurationElement In origAppSettings.Settings
						If okvc.Key.ToLower.Trim = kvc.Key.ToLower.Trim Then
							exist = True
						End If
					Next

					If Not exist Then
						origAppSettings.Settings.Add(kvc)
					End If
				Next

				If Not PageUtils.IsWriteAllowed(origWSection.FilePath, False, True, "saved", False) Then
					Throw New ArgumentException("The Web.Config file is write protected and could not be updated.")
				End If
				FileUtils.SetFileReadOnly(origWSection.FilePath, False)
				origWSection.Save(ConfigurationSaveMode.Modified)
				Try
					' The cached entries of both files are dropped after the save; failures here
					' are ignored because the save has already happened.
					CacheUtils.RemoveFile(origWSection.FilePath)
					CacheUtils.RemoveFile(newWSection.FilePath)
				Catch ex As System.Exception
				End Try

			Catch ex As System.Exception
				Throw New ArgumentException("The Web.Config file could not be updated.")
			End Try


		End Sub

		''' <summary>The web.config at the path, opened as a mapped configuration file (its sections, with machine.config's declarations).</summary>
		Private Shared Function OpenWebConfig(ByVal webConfigPath As String) As System.Configuration.Configuration
			Return ConfigurationManager.OpenMappedExeConfiguration(New ExeConfigurationFileMap With {.ExeConfigFilename = webConfigPath}, ConfigurationUserLevel.None)
		End Function

		''' <summary>
		''' Maps the application directory, found by GetApplicationPath with no file name, to
		''' VIRTUAL_DIRECTORY_NAME as an application root; opening the map with that virtual path
		''' reads that directory's web.config.
		''' </summary>
		Public Shared Function CreateFileMap(Optional ByVal appDirPath As String = "") As WebConfigurationFileMap
			Dim webConfigFileMap As WebConfigurationFileMap = New WebConfigurationFileMap()
			Dim path As String = SharedUtils.GetApplicationPath("", "", appDirPath)
			Dim virtDir As VirtualDirectoryMapping = New VirtualDirectoryMapping(path, True)
			webConfigFileMap.VirtualDirectories.Add(VIRTUAL_DIRECTORY_NAME, virtDir)
			Return webConfigFileMap
		End Function


		''' <summary>
		''' Only reloads the shared snapshot through LoadWebConfig; nothing is written. Any failure,
		''' including the exception thrown after Close All, is replaced by an ArgumentException
		''' saying the file does not exist.
		''' </summary>
		Friend Shared Sub SaveWebConfig()
			Try
				LoadWebConfig("")
				If ConfigContent Is Nothing Then
					Return
				End If

			Catch ex As System.Exception
				Throw New ArgumentException("The Web.Config file does not exist.")
			End Try

		End Sub

		''' <summary>
		''' For WebSite projects only, rebuilds the default site map provider's nodes from scratch:
		''' all menu nodes are removed, then one is added per provider in the freshly loaded siteMap
		''' section, in collection order.
		''' </summary>
		Friend Shared Sub UpdateDefaultSP()
			Dim appType As SharedUtils.ApplicationProjectType = AppInfoSettings.Current.GetAppType()
			If appType <> SharedUtils.ApplicationProjectType.WebSite Then
				'Restful sites do not use SiteNavigation nor the default site map provider.
				Return
			End If
			LoadWebConfig("")
			MenuElements.RemoveAllMenuNodesFromDefaultSP()
			If SiteMapContent.Providers.Count > 0 Then
				For Each provider As ProviderSettings In SiteMapContent.Providers
					MenuElements.AddNewMenuNodeToDefaultSP(provider.Name)
				Next
			End If
		End Sub

		''' <summary>
		''' Builds a new instance with the default constructor, which may prompt if the file is
		''' missing, and deserializes the root-level DataAccessLayerWhereClause element into the
		''' section type. Any failure, including a missing element, returns Nothing.
		''' </summary>
		Friend Shared Function GetWebConfigGlobalSettingsSection() As WebConfigDataAccessLayerWhereClauseSection.DataAccessLayerWhereClause
			Try
				Dim configSettings As WebConfigSettings = New WebConfigSettings(False)
				Dim richReadSection As XmlNode = configSettings.GetConfigurationElement(WebConfigGlobalWhereClauseSection)
				Dim whereClauseSectionType As Type = GetType(WebConfigDataAccessLayerWhereClauseSection.DataAccessLayerWhereClause)
				Dim serializer As XmlSerializer = New XmlSerializer(whereClauseSectionType)
				Dim richReadSectionReader As XmlNodeReader = New XmlNodeReader(richReadSection)
				Dim dataAccessLayerWhereClauseSection As WebConfigDataAccessLayerWhereClauseSection.DataAccessLayerWhereClause = CType(serializer.Deserialize(richReadSectionReader), WebConfigDataAccessLayerWhereClauseSection.DataAccessLayerWhereClause)
				richReadSectionReader.Close()

				Return dataAccessLayerWhereClauseSection

			Catch ex As Exception
				Return Nothing
			End Try
		End Function

		''' <summary>
		''' When any connection string's provider name contains System.Data.SqlServerCe, ignoring
		''' case, the trust section ends with the level held in TrustSction, provided that level is
		''' non-empty; otherwise the section is left as it is.
		''' </summary>
		Private Shared Sub UpdateTrustForSqlCE(ByRef config As System.Configuration.Configuration)
			Dim trustConfig As TrustSection = CType(config.GetSection("system.web/trust"), TrustSection)
			Dim connStrings As ConnectionStringsSection = config.ConnectionStrings
			Dim hasSqlCE As Boolean = False
			For Each cs As ConnectionStringSettings In connStrings.ConnectionStrings
				If cs.ProviderName.ToLowerInvariant().Contains("System.Data.SqlServerCe".ToLowerInvariant()) Then
					hasSqlCE = True
					Exit For
				End If
			Next

			If hasSqlCE Then
				If Not WebConfigSettings.TrustSction Is Nothing AndAlso Not String.IsNullOrEmpty(WebConfigSettings.TrustSction.Level) Then
					trustConfig.Level = "Medium"
					trustConfig.Level = "Full"
					trustConfig.Level = WebConfigSettings.TrustSction.Level
				End If
			End If
		End Sub

		''' <summary>
		''' Opens Web.config afresh and, when none of the siteMap, roleManager and connectionStrings
		''' sections is locked, merges the shared snapshot into it, applies the trust rule, saves,
		''' then adjusts the SqlCe binding redirect on disk. Every failure, including the locked and
		''' write-protected cases, reaches callers as an ArgumentException saying the file does not
		''' exist.
		''' </summary>
		Friend Shared Sub UpdateWebConfig()
			Try
				Dim config As System.Configuration.Configuration = Nothing

				config = OpenWebConfig(SharedUtils.GetApplicationPath("", "Web.config", ""))
				If config Is Nothing Then
					Return
				End If

				Dim siteMap As SiteMapSection = CType(config.GetSection("system.web/siteMap"), SiteMapSection)
				Dim roleManager As RoleManagerSection = CType(config.GetSection("system.web/roleManager"), RoleManagerSection)
				Dim connectionStringSection As ConnectionStringsSection = config.ConnectionStrings

				If Not (siteMap.SectionInformation.IsLocked Or roleManager.SectionInformation.IsLocked Or connectionStringSection.SectionInformation.IsLocked) Then
					If Not (SiteMapContent Is Nothing) Then
						siteMap.DefaultProvider = SiteMapContent.DefaultProvider
						For Each provider As ProviderSettings In SiteMapContent.Providers
							siteMap.Providers.Add(provider)
						Next
					End If

					If Not (RoleManagerSection Is Nothing) Then
						roleManager.Enabled = RoleManagerSection.Enabled
						roleManager.DefaultProvider = RoleManagerSection.DefaultProvider
						roleManager.CacheRolesInCookie = RoleManagerSection.CacheRolesInCookie

						' Cookie settings are copied only when role caching in a cookie is on;
						' otherwise the file keeps its own cookie values.
						If RoleManagerSection.CacheRolesInCookie Then
							roleManager.CookieName = RoleManagerSection.CookieName
							roleManager.CookiePath = RoleManagerSection.CookiePath
							roleManager.CookieProtection = RoleManagerSection.CookieProtection
							roleManager.CookieRequireSSL = RoleManagerSection.CookieRequireSSL
							roleManager.CookieSlidingExpiration = RoleManagerSection.CookieSlidingExpiration
							roleManager.CookieTimeout = RoleManagerSection.CookieTimeout
							roleManager.CreatePersistentCookie = RoleManagerSection.CreatePersistentCookie
							roleManager.MaxCachedResults = RoleManagerSection.MaxCachedResults
							roleManager.Domain = RoleManagerSection.Domain
						End If

						For Each provider As ProviderSettings In RoleManagerSection.Providers
							roleManager.Providers.Add(provider)
						Next
					End If

					If Not (ConnectionStrings Is Nothing) Then
						For Each cs As ConnectionStringSettings In ConnectionStrings.ConnectionStrings
							' An entry found in the file whose name starts with Database,
							' case-sensitively, has its connection string and provider overwritten
							' in place, e.g. DatabaseMain; every other entry goes through Add.
							Dim tempIndex As Integer = connectionStringSection.ConnectionStrings.IndexOf(cs)
							If tempIndex >= 0 AndAlso cs.Name.StartsWith("Database") Then
								connectionStringSection.ConnectionStrings.Item(tempIndex).ConnectionString = cs.ConnectionString
								connectionStringSection.ConnectionStrings.Item(tempIndex).ProviderName = cs.ProviderName
							Else
								connectionStringSection.ConnectionStrings.Add(cs)
							End If
						Next
						' Removals run after the merge, so they apply to the merged section.
						For Each cs As ConnectionStringSettings In ConnectionStringsToRemove.ConnectionStrings
							connectionStringSection.ConnectionStrings.Remove(cs)
						Next
					End If

					UpdateTrustForSqlCE(config)
					If PageUtils.IsWriteAllowed(config.FilePath, False, True, "saved", False) Then
						config.Save(ConfigurationSaveMode.Modified)
					Else
						Throw New ArgumentException("The Web.Config file is write protected and could not be updated.")
					End If

					' The SqlCe checks run after the save because they read the saved file from
					' disk and write their change straight back to it; only one of the two can
					' apply in a run.
					If ShouldUpgradeToSQLCe40(config) Then
						UpgradeToSqlCE40(config)
					ElseIf ShouldDowngradeToSQLCe35(config) Then
						DowngradeToSqlCE35(config)
					End If

					Try
						CacheUtils.RemoveFile(config.FilePath)
					Catch ex As System.Exception
					End Try

				Else
					Throw New ArgumentException("The Web.Config file could not be updated. Sections are locked")
				End If

			Catch ex As Exception
				Throw New ArgumentException("The Web.Config file does not exist.")
			End Try
		End Sub

		''' <summary>
		''' True when the connection list reports SqlCe3.5 and the file has no
		''' runtime/assemblyBinding/dependentAssembly whose assemblyIdentity carries the
		''' publicKeyToken used here, that is, the block DowngradeToSqlCE35 adds is still missing.
		''' runtime is matched without a namespace, while assemblyBinding and below are matched in
		''' the asm.v1 namespace bound to ns.
		''' </summary>
		Friend Shared Function ShouldDowngradeToSQLCe35(config As System.Configuration.Configuration) As Boolean
			Dim content As String = BaseClasses.Utils.FileUtils.ReadTextFile(config.FilePath, False)
			Dim dbConnectionList As DatabaseConnectionList = New DatabaseConnectionList(content)
			If CommonUtils.AppSqlCEVersion(dbConnectionList) = "SqlCe3.5" Then

				Dim tmpDoc = New System.Xml.XmlDocument()
				tmpDoc.XmlResolver = Nothing
				tmpDoc.LoadXml(content)
				Dim nsmgr As XmlNamespaceManager = New XmlNamespaceManager(tmpDoc.NameTable)
				nsmgr.AddNamespace("ns", "urn:schemas-microsoft-com:asm.v1")
				Dim dependentAssemblyNode As XmlNode
				dependentAssemblyNode = tmpDoc.DocumentElement.SelectSingleNode("runtime/ns:assemblyBinding/ns:dependentAssembly[ns:assemblyIdentity/@publicKeyToken='89845dcd8080cc91']", nsmgr)

				If dependentAssemblyNode Is Nothing Then
					Return True
				End If
			End If
			Return False
		End Function

		''' <summary>
		''' Mirror of ShouldDowngradeToSQLCe35: True when the list reports SqlCe4.0 and such a
		''' dependentAssembly block is present, so UpgradeToSqlCE40 has something to remove. Once
		''' either change is written its condition turns False, so rerunning UpdateWebConfig does
		''' not repeat it.
		''' </summary>
		Friend Shared Function ShouldUpgradeToSQLCe40(config As System.Configuration.Configuration) As Boolean
			Dim content As String = BaseClasses.Utils.FileUtils.ReadTextFile(config.FilePath, False)
			Dim dbConnectionList As DatabaseConnectionList = New DatabaseConnectionList(content)
			If CommonUtils.AppSqlCEVersion(dbConnectionList) = "SqlCe4.0" Then
				Dim tmpDoc = New System.Xml.XmlDocument()
				tmpDoc.XmlResolver = Nothing
				tmpDoc.LoadXml(content)
				Dim nsmgr As XmlNamespaceManager = New XmlNamespaceManager(tmpDoc.NameTable)
				nsmgr.AddNamespace("ns", "urn:schemas-microsoft-com:asm.v1")
				Dim dependentAssemblyNode As XmlNode
				dependentAssemblyNode = tmpDoc.DocumentElement.SelectSingleNode("runtime/ns:assemblyBinding/ns:dependentAssembly[ns:assemblyIdentity/@publicKeyToken='89845dcd8080cc91']", nsmgr)

				If Not dependentAssemblyNode Is Nothing Then
					Return True
				End If
			End If

			Return False
		End Function

		Friend Shared Sub DowngradeToSqlCE35(config As System.Configuration.Configuration)
			Dim ok As Boolean = False
			Dim content As String = BaseClasses.Utils.FileUtils.ReadTextFile(config.FilePath, False)
			Dim dbConnectionList As DatabaseConnectionList = New DatabaseConnectionList(content)
			If ShouldDowngradeToSQLCe35(config) Then
				Dim tmpDoc = New System.Xml.XmlDocument()
				tmpDoc.XmlResolver = Nothing
				tmpDoc.LoadXml(content)
				Dim nsmgr As XmlNamespaceManager = New XmlNamespaceManager(tmpDoc.NameTable)
				Dim ns As String = "urn:schemas-microsoft-com:asm.v1"
				nsmgr.AddNamespace("ns", ns)

				Dim runtime As XmlNode
				runtime = tmpDoc.DocumentElement.SelectSingleNode("runtime")
				If runtime Is Nothing Then runtime = tmpDoc.DocumentElement.AppendChild(tmpDoc.CreateElement("runtime"))

				Dim assemblyBinding As XmlNode
				assemblyBinding = runtime.SelectSingleNode("ns:assemblyBinding", nsmgr)
				If assemblyBinding Is Nothing Then assemblyBinding = runtime.AppendChild(tmpDoc.CreateElement("assemblyBinding", ns))

				' A new dependentAssembly is always appended; existing blocks are left in place.
				Dim dependentAssemblyNode As XmlNode = assemblyBinding.AppendChild(tmpDoc.CreateElement("dependentAssembly", ns))

				Dim assemblyIdentity As XmlNode
				' These lookups search runtime's direct children, so when nothing of that name
				' sits there the new assemblyIdentity and bindingRedirect are created inside the
				' new dependentAssembly.
				assemblyIdentity = runtime.SelectSingleNode("ns:assemblyIdentity", nsmgr)
				If assemblyIdentity Is Nothing Then
					assemblyIdentity = dependentAssemblyNode.AppendChild(tmpDoc.CreateElement("assemblyIdentity", ns))
					Dim nameAttribute As XmlAttribute = tmpDoc.CreateAttribute("name")
					nameAttribute.Value = "System.Data.SqlserverCe"
					Dim publicKeyAttribute As XmlAttribute = tmpDoc.CreateAttribute("publicKeyToken")
					publicKeyAttribute.Value = "89845dcd8080cc91"
					assemblyIdentity.Attributes.Append(nameAttribute)
					assemblyIdentity.Attributes.Append(publicKeyAttribute)
				End If

				Dim bindingRedirect As XmlNode
				bindingRedirect = runtime.SelectSingleNode("ns:bindingRedirect", nsmgr)
				If bindingRedirect Is Nothing Then
					bindingRedirect = dependentAssemblyNode.AppendChild(tmpDoc.CreateElement("bindingRedirect", ns))
					Dim oldVersionAttribute As XmlAttribute = tmpDoc.CreateAttribute("oldVersion")
					oldVersionAttribute.Value = "4.0.0.0"
					Dim newVersionAttribute As XmlAttribute = tmpDoc.CreateAttribute("newVersion")
					newVersionAttribute.Value = "3.5.1.0"
					bindingRedirect.Attributes.Append(oldVersionAttribute)
					bindingRedirect.Attributes.Append(newVersionAttribute)
				End If

				tmpDoc.Save(config.FilePath)
			End If
		End Sub

		''' <summary>
		''' Reads the file, re-checks the upgrade condition, and removes the first dependentAssembly
		''' whose assemblyIdentity has the publicKeyToken, saving straight to disk; any further
		''' matching blocks stay and keep the condition True.
		''' </summary>
		Friend Shared Sub UpgradeToSqlCE40(config As System.Configuration.Configuration)
			Dim ok As Boolean = False
			Dim content As String = BaseClasses.Utils.FileUtils.ReadTextFile(config.FilePath, False)
			Dim dbConnectionList As DatabaseConnectionList = New DatabaseConnectionList(content)
			If ShouldUpgradeToSQLCe40(config) Then
				Dim tmpDoc = New System.Xml.XmlDocument()
				tmpDoc.XmlResolver = Nothing
				tmpDoc.LoadXml(content)
				Dim nsmgr As XmlNamespaceManager = New XmlNamespaceManager(tmpDoc.NameTable)
				nsmgr.AddNamespace("ns", "urn:schemas-microsoft-com:asm.v1")
				Dim dependentAssemblyNode As XmlNode
				dependentAssemblyNode = tmpDoc.DocumentElement.SelectSingleNode("runtime/ns:assemblyBinding/ns:dependentAssembly[ns:assemblyIdentity/@publicKeyToken='89845dcd8080cc91']", nsmgr)

				If Not dependentAssemblyNode Is Nothing Then
					dependentAssemblyNode.ParentNode.RemoveChild(dependentAssemblyNode)
					tmpDoc.Save(config.FilePath)
				End If
			End If
		End Sub
	End Class
End Namespace
