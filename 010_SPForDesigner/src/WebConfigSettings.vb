Imports System.Configuration
Imports System.IO
Imports System.Text
Imports System.Web.Configuration
Imports System.Xml
''' <summary>
''' Holds one web.config as an XmlDocument. All edits stay in memory until Save writes them back to
''' the same path.
''' </summary>
Friend Class WebConfigSettings

	Friend Const WebConfigSystemSettingGlogalization As String = "globalization"
	Friend Const WebConfigurationAppSettings As String = "appSettings"
	Friend Const WebConfigurationSystemWeb As String = "system.web"

	''' <summary>
	''' Prefix bound to the root's default namespace, when it has one. XPath queries must then use
	''' it, as in "P:system.web".
	''' </summary>
	Private Const PREFIX As String = "P"
	Private _filePath As String = ""
	Private _configXML As XmlDocument
	Private _namespaceManager As XmlNamespaceManager = Nothing
	Private Shared recoverMsg As String = "Please recover this file using editors such as Microsoft Visual Studio " & vbCrLf _
	& "and then click 'Try Again'. Click 'Close All' to close the application." & vbCrLf
	Friend Const PARTIAL_PROVIDER_NAME As String = "ElementsProvider"
	Friend Const PARTIAL_TYPE_NAME As String = "Custom"
	Friend Const PROVIDER_CLASS_NAME As String = "MenuXmlSiteMapProvider"

	' Global configuration settings
	' The configuration settings frequently cannot be referenced directly from the web.config XmlDocument
	' because of the references to sections in other configuration files
	Private Shared _ConfigContent As System.Configuration.Configuration
	''' <summary>
	''' These shared properties are one copy for the whole process, not one per loaded file.
	''' </summary>
	Friend Shared Property ConfigContent() As System.Configuration.Configuration
		Get
			Return _ConfigContent
		End Get
		Set(ByVal value As System.Configuration.Configuration)
			_ConfigContent = value
		End Set
	End Property

	Private Shared _SiteMapContent As New SiteMapSection
	Friend Shared Property SiteMapContent() As SiteMapSection
		Get
			Return _SiteMapContent
		End Get
		Set(ByVal value As SiteMapSection)
			_SiteMapContent = value
		End Set
	End Property

	Private Shared _ConnectionStrings As New ConnectionStringsSection
	Friend Shared Property ConnectionStrings() As ConnectionStringsSection
		Get
			Return _ConnectionStrings
		End Get
		Set(ByVal value As ConnectionStringsSection)
			_ConnectionStrings = value
		End Set
	End Property

	Private Shared _ConnectionStringsToRemove As New ConnectionStringsSection
	Friend Shared Property ConnectionStringsToRemove() As ConnectionStringsSection
		Get
			Return _ConnectionStringsToRemove
		End Get
		Set(ByVal value As ConnectionStringsSection)
			_ConnectionStringsToRemove = value
		End Set
	End Property

	Private Shared _RoleManagerSection As New RoleManagerSection
	Friend Shared Property RoleManagerSection() As RoleManagerSection
		Get
			Return _RoleManagerSection
		End Get
		Set(ByVal value As RoleManagerSection)
			_RoleManagerSection = value
		End Set
	End Property

	''' <summary>
	'''	Load a Web.Config file
	''' </summary>
	''' <param name="finfo">Web.Config file to load</param>
	Friend Sub New(ByVal finfo As FileInfo)
		Dim xname = finfo.FullName

		' Checked first so the message can name the missing path rather than a reader error.
		If Not File.Exists(xname) Then
			Throw New Exception("The Web.Config file [" & xname & "] does not exist.  Please recover the web.config.")
		End If

		Me._filePath = xname
		
		Try
			Me._configXML = CreateXmlDocument(GetFileContent(Me._filePath))
		Catch ex As Exception
			' Only the parse message is kept; the inner exception is not attached.
			Throw New Exception("The following error happens on web.config:" & vbCrLf & vbCrLf & "  " & ex.Message & vbCrLf & vbCrLf & "Please fix this error and then click OK.")
		End Try

		' When the root has no namespace, NamespaceManager stays Nothing and callers must allow
		' for that.
		If Me._configXML.DocumentElement.NamespaceURI IsNot Nothing AndAlso Me._configXML.DocumentElement.NamespaceURI.Trim() <> "" Then
			Me._namespaceManager = New XmlNamespaceManager(Me._configXML.NameTable)
			Me._namespaceManager.AddNamespace(PREFIX, Me._configXML.DocumentElement.NamespaceURI)
		End If

	End Sub

	''' <summary>
	'''	Full path of the loaded Web.Config file
	''' </summary>
	Friend ReadOnly Property FilePath() As String
		Get
			Return Me._filePath
		End Get
	End Property

	Friend ReadOnly Property XMLDoc() As XmlDocument
		Get
			Return Me._configXML
		End Get
	End Property

	Friend ReadOnly Property NamespaceManager() As XmlNamespaceManager
		Get
			Return Me._namespaceManager
		End Get
	End Property

	''' <summary>
	''' Get system settings in the config file. (system.web)
	''' </summary>
	''' <param name="element">XML location of the group of attributes we need</param>
	''' <param name="key">Attribute name to get</param>
	''' <remarks></remarks>
	Friend Function GetSystemSetting(ByVal element As String, ByVal key As String) As String
		' Item returns the first child element with that exact, case-sensitive name.
		Dim systemWeb As XmlElement = Me._configXML.DocumentElement.Item(WebConfigurationSystemWeb)
		If IsNothing(systemWeb) Then
			Return Nothing
		End If

		Dim ele As XmlElement = systemWeb.Item(element)
		If Not IsNothing(ele) Then
			' A missing element gives Nothing; a missing attribute on an existing element gives an
			' empty string.
			Return ele.GetAttribute(key)
		Else
			Return Nothing
		End If
	End Function
	''' <summary>
	''' Return a group of attributes we need from the configuration file (system.web)
	''' </summary>
	''' <param name="element">XML location of the group of attributes we need</param>
	''' <remarks></remarks>
	Friend Function GetSystemElement(ByVal element As String) As XmlNode
		Dim systemWeb As XmlNode = Me._configXML.DocumentElement.Item(WebConfigurationSystemWeb)
		If IsNothing(systemWeb) Then
			Return Nothing
		End If
		Return systemWeb.Item(element)
	End Function
	''' <summary>
	''' Remove a system setting (considering 3 hierarchy of elements 
	''' For example, remove the <roleManager defaultProvider="MenuRoleProvider"> element
	''' </summary>
	''' <param name="element"></param>
	''' <param name="element2"></param>
	''' <param name="element3"></param>
	''' <remarks></remarks>
	Friend Sub RemoveSystemSetting(ByVal element As String, Optional ByVal element2 As String = "", Optional ByVal element3 As String = "")
		' Removes the deepest level named. Any missing level along the way makes the call do
		' nothing, and only the first match at each level is touched.
		Dim systemWeb As XmlNode = Me._configXML.DocumentElement.Item(WebConfigurationSystemWeb)
		If IsNothing(systemWeb) Then
			Exit Sub
		End If

		' Get first hierarchy node
		Dim ele As XmlNode = systemWeb.Item(element)
		If IsNothing(ele) Then
			Exit Sub
		End If
		' if 2nd hierarchy element is not specified, delete 1st hierarchy.
		If element2 = "" Then
			systemWeb.RemoveChild(ele)
			Exit Sub
		End If

		' Delete 2nd hierarchy node under the 1st node.
		Dim ele2 As XmlNode = ele.Item(element2)
		If IsNothing(ele2) Then
			Exit Sub
		End If
		' if 3rd hierarchy element is not specified, delete 2nd hierarchy.
		If element3 = "" Then
			ele.RemoveChild(ele2)
			Exit Sub
		End If

		Dim ele3 As XmlNode = ele2.Item(element3)
		If IsNothing(ele3) Then
			Exit Sub
		End If
		ele2.RemoveChild(ele3)
	End Sub

	''' <summary>
	'''	Retrieves a page setting attribute in the configuration (system.web)
	''' </summary>
	''' <param name="element">XML element that contains the key/value pair needed</param>
	''' <param name="key">XML attribute name to get</param>
	Friend Function GetPagesSetting(ByVal element As String, ByVal key As String) As String
		' A missing system.web gives Nothing, as in the other getters.
		Dim systemWeb As XmlNode = Me._configXML.DocumentElement.Item(WebConfigurationSystemWeb)
		If IsNothing(systemWeb) Then
			Return Nothing
		End If
		Dim pagesNode As XmlNode = systemWeb.Item("pages")

		If IsNothing(pagesNode) Then
			Return Nothing
		End If

		Dim ele As XmlElement = pagesNode.Item(element)

		If Not IsNothing(ele) Then
			Return ele.GetAttribute(key)
		Else
			Return Nothing
		End If
	End Function

	''' <summary>
	'''	Load XML from a string containing valid XML
	''' </summary>
	''' <param name="xmlString">String containing XML</param>
	''' <returns>XmlDocument created from string contains</returns>
	Friend Shared Function CreateXmlDocument(ByVal xmlString As String) As XmlDocument
		Dim xDoc As New XmlDocument()
		xDoc.LoadXml(xmlString)
		Return xDoc
	End Function

	''' <summary>
	'''	Gets an XML element node from the Web.Config file
	''' </summary>
	''' <param name="element">Name of element to return</param>
	Friend Function GetConfigurationElement(ByVal element As String) As XmlNode
		Return Me._configXML.DocumentElement.Item(element)
	End Function

	''' <summary>
	''' Saves a system setting from the web.config file.
	''' </summary>
	''' <param name="element">XML location of the group of attributes we need to change</param>
	''' <param name="key">XML attribute to set</param>
	''' <param name="value">Value of the attribute</param>
	Friend Function SetSystemSetting(ByVal element As String, ByVal key As String, ByVal value As String) As Boolean
		Dim systemWeb As XmlElement = Me._configXML.DocumentElement.Item(WebConfigurationSystemWeb)
		If IsNothing(systemWeb) Then
			Return False
		End If

		Dim ele As XmlElement = systemWeb.Item(element)

		' A missing element is created and appended at the end of system.web.
		If IsNothing(ele) Then
			ele = Me._configXML.CreateElement(element)
			systemWeb.AppendChild(ele)
		End If

		' Overwrites any existing value of the attribute.
		ele.SetAttribute(key, value)

		Return True
	End Function

	''' <summary>
	''' Saves an element from the web.config file.
	''' </summary>
	''' <param name="element">XML location of the element we need to change</param>
	''' <param name="value">the element we need to set</param>
	Friend Function SetSystemElement(ByVal element As String, ByVal value As XmlNode) As Boolean
		Dim systemWeb As XmlElement = Me._configXML.DocumentElement.Item(WebConfigurationSystemWeb)
		If IsNothing(systemWeb) Then
			Return False
		End If

		' The node may come from another document, so an imported deep copy is inserted instead.
		' The caller's node is left untouched.
		value = Me._configXML.ImportNode(value, True)

		Dim ele As XmlNode = systemWeb.Item(element)

		' Replacing keeps the element's position; a new element goes to the end.
		If IsNothing(ele) Then
			systemWeb.AppendChild(value)
		Else
			systemWeb.ReplaceChild(value, ele)
		End If

		Return True
	End Function

	''' <summary>
	''' Sets a configuration element for the web.config file.
	''' </summary>
	''' <param name="element">XML location of the attributes we need to change</param>
	''' <param name="value">XML element to set</param>
	Friend Function SetConfigurationElement(ByVal element As String, ByVal value As XmlNode) As Boolean
		value = Me._configXML.ImportNode(value, True)
		Dim ele As XmlNode = Me._configXML.DocumentElement.Item(element)

		If IsNothing(ele) Then
			Me._configXML.DocumentElement.AppendChild(value)
		Else
			Me._configXML.DocumentElement.ReplaceChild(value, ele)
		End If

		Return True
	End Function

	''' <summary>
	'''	Adds an assembly reference to the asp.net compilation settings
	''' </summary>
	''' <param name="reference">Assembly reference to be added</param>
	''' <returns>True if successed</returns>
	Friend Function AddAssemblyReference(ByVal reference As String, ByVal assemblyName As String) As Boolean
		If reference Is Nothing OrElse reference.Trim() = "" OrElse assemblyName Is Nothing OrElse assemblyName.Trim() = "" Then
			Return False
		End If

		Try
			' Get the <compilation> tag.
			Dim compilationNode As XmlElement = DirectCast(Me.GetSystemElement("compilation"), XmlElement)

			If compilationNode Is Nothing Then
				Dim xmlDoc As New XmlDocument()
				xmlDoc.LoadXml("<compilation>" & vbCrLf & "</compilation>")

				Dim compilationXmlNode As XmlNode = xmlDoc.DocumentElement
				compilationXmlNode = Me._configXML.ImportNode(compilationXmlNode, True)
				Me.SetSystemElement("compilation", compilationXmlNode)
				' Read again so compilationNode refers to the node now held in this document.
				compilationNode = DirectCast(Me.GetSystemElement("compilation"), XmlElement)

			End If

			Dim hasAssembliesNode As Boolean = False
			' The reference is added to every assemblies element found.
			For Each node As XmlNode In compilationNode.ChildNodes
				If node.Name.ToLowerInvariant() = "assemblies" Then
					hasAssembliesNode = True

					' The duplicate check is a case-insensitive substring test on the XML.
					' A name contained in a longer
					' assembly name also counts as present.
					If node.InnerXml IsNot Nothing AndAlso (Not node.InnerXml.ToLowerInvariant().Contains(assemblyName.ToLowerInvariant())) Then
						Dim xmlDoc As New XmlDocument()
						' reference must be a single well-formed element. A parse error ends up in
						' the Catch below.
						xmlDoc.LoadXml(reference)
						Dim xmlNode As XmlNode = xmlDoc.DocumentElement
						xmlNode = Me._configXML.ImportNode(xmlNode, True)
						node.AppendChild(xmlNode)
					End If
				End If
			Next

			If Not hasAssembliesNode Then
				Dim assembliesXml As String = "<assemblies>" & vbCrLf & reference & vbCr & vbLf & "</assemblies>"

				Dim xmlDoc As New XmlDocument()
				xmlDoc.LoadXml(assembliesXml)

				Dim xmlNode As XmlNode = xmlDoc.DocumentElement

				xmlNode = Me._configXML.ImportNode(xmlNode, True)
				compilationNode.AppendChild(xmlNode)
			End If

			Return True
		Catch ex As Exception
			' Any failure, including a malformed reference, returns False without detail.
			Return False
		End Try
	End Function

	''' <summary>
	''' Writes the web.config file to the original file name.
	''' </summary>
	Friend Function Save(Optional ByVal overwrite As Boolean = False) As Boolean
		Try
			' Overwrites the file at the path it was loaded from. Errors are rethrown with the
			' original as the inner exception.
			Me._configXML.Save(Me._filePath)
			Return True
		Catch ex As Exception
			Throw New Exception("Unable to save application settings: " & ex.Message, ex)
		End Try
	End Function

	''' <summary>
	'''	Copy over custom app settings.
	''' </summary>
	''' <param name="origFilePath">Original web site path</param>
	''' <param name="newFilePath">New web site path</param>
	Public Shared Sub AppendAppSettingsInWebConfig(ByVal origFilePath As String, ByVal newFilePath As String)
		' Copies app settings from the new file into the original file. Keys already in the
		' original keep their original values.
		Try
			Dim oWebFileMap As New WebConfigurationFileMap
			Dim nWebFileMap As New WebConfigurationFileMap

			' Each file is opened as its own mapped virtual directory, so the two configurations
			' load apart from each other.
			Dim oVirDir As New VirtualDirectoryMapping(origFilePath, True)
			Dim nVirDir As New VirtualDirectoryMapping(newFilePath, True)

			oWebFileMap.VirtualDirectories.Add("/oVirDir", oVirDir)
			nWebFileMap.VirtualDirectories.Add("/nVirDir", nVirDir)

			Dim origConfig As System.Configuration.Configuration = System.Web.Configuration.WebConfigurationManager.OpenMappedWebConfiguration(oWebFileMap, "/oVirDir")
			Dim newConfig As System.Configuration.Configuration = System.Web.Configuration.WebConfigurationManager.OpenMappedWebConfiguration(nWebFileMap, "/nVirDir")

			If newConfig Is Nothing Or origConfig Is Nothing Then
				Return
			End If

			Dim origAppSettings As AppSettingsSection = origConfig.AppSettings
			Dim newAppSettings As AppSettingsSection = newConfig.AppSettings

			For Each newSetting As KeyValueConfigurationElement In newAppSettings.Settings
				Dim hasFound As Boolean = False
				For Each origSetting As KeyValueConfigurationElement In origAppSettings.Settings
					' Keys match trimmed and case-insensitively. For example, " Theme " in the new
					' file matches "theme" in the original and is not copied.
					If origSetting.Key.ToLower.Trim = newSetting.Key.ToLower.Trim Then
						hasFound = True
					End If
				Next
				If Not hasFound Then
					origAppSettings.Settings.Add(newSetting)
				End If
			Next

			' The read-only flag is cleared first so the save can write the file.
			SPUpdateLib.SetFileReadOnly(origConfig.FilePath, False)
			' Modified writes only the sections that changed.
			origConfig.Save(ConfigurationSaveMode.Modified)

		Catch ex As Exception
			' The cause is dropped; every failure surfaces as the same ArgumentException.
			Throw New ArgumentException("The Web.Config file could not be updated.")
		End Try
	End Sub

	''' <summary>
	''' Open a file in read-only mode, store the XML in a string variable, and close the file.
	''' </summary>
	''' <param name="path"></param>
	''' <returns></returns>
	''' <remarks></remarks>
	Private Shared Function GetFileContent(ByVal path As String) As String
		Dim sr As StreamReader = Nothing
		Try
			' A byte order mark in the file, if present, takes precedence over UTF-8.
			sr = New StreamReader(path, Encoding.UTF8)
			GetFileContent = sr.ReadToEnd()
		Finally
			If Not IsNothing(sr) Then
				Try
					' Close errors are swallowed so they do not replace the content read or an
					' earlier exception.
					sr.Close()
				Catch
					' We don't really care if the stream is closed or if fails to close
				End Try
			End If
		End Try
	End Function
End Class
