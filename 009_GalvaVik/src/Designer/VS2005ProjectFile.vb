Option Strict Off

Option Explicit On
Imports System.Xml
Imports System.Management
Imports System.Windows.Forms
Imports BaseClasses.Utils
Namespace Designer
	Friend Class VS2005ProjectFile

		Friend Const PROJ_ACTION As String = "BuildAction = " ' note yes, there is a space at the end of this
		''' <summary>
		''' The PROJ_ACTION_* values hold the word wrapped in literal double quotes, so they never
		''' equal an element name such as PROJ_CONTENT. They are only compared with each other
		''' inside this class and are never written into the XML.
		''' </summary>
		Friend Const PROJ_ACTION_CONTENT As String = """Content"""
		Friend Const PROJ_ACTION_COMPILE As String = """Compile"""
		Friend Const PROJ_ACTION_EMBED_RES As String = """EmbeddedResource"""
		Friend Const PROJ_ACTION_ENTITY_DEPLOY As String = """EntityDeploy"""
		Friend Const PROJ_ACTION_NONE As String = """None"""

		Friend Const PROJ_ITEM_GROUP As String = "ItemGroup"
		Friend Const PROJ_COMPILE As String = "Compile"
		Friend Const PROJ_CONTENT As String = "Content"
		Friend Const PROJ_REFERENCE As String = "Reference"
		Friend Const PROJ_NONE As String = "None"
		Friend Const PROJ_EMBED_RES As String = "EmbeddedResource"
		Friend Const PROJ_ASSEMBLY As String = "Assembly"
		Friend Const PROJ_PRIVATE As String = "Private"
		Friend Const PROJ_SPECIFICVERSION As String = "SpecificVersion"
		Friend Const PROJ_ENTITY_DEPLOY As String = "EntityDeploy"

		Friend Const PROJ_COPY_TO_OUTPUT_DIRECTORY As String = "CopyToOutputDirectory"
		Friend Const PROJ_COPY_PRESERVE_NEWEST As String = "PreserveNewest"

		Friend Const PROJ_SUBTYPE As String = "SubType"
		Friend Const PROJ_SUBTYPE_EQUALS As String = "SubType = "
		Friend Const PROJ_SUBTYPE_CODE_BEHIND As String = """ASPXCodeBehind"""
		Friend Const PROJ_SUBTYPE_CODE As String = """Code"""
		Friend Const PROJ_CODE As String = "Code"
		Friend Const PROJ_CODE_BEHIND As String = "ASPXCodeBehind"

		Friend Const PROJ_HINT_PATH As String = "HintPath"
		Friend Const PROJ_REL_PATH As String = "RelPath"
		Friend Const PROJ_REL_PATH_EQUALS As String = "RelPath = "
		Friend Const PROJ_DEPENDENT_UPON As String = "DependentUpon"
		Friend Const PROJ_DEPENDENT_UPON_EQUALS As String = "DependentUpon = "

		Friend Const PROJ_INCLUDE_PATH As String = "Include"
		Friend Const PROJ_INCLUDE_PATH_EQUALS As String = "Include="

		Friend Const PRODUCT_VERSION_NAME As String = "ProductVersion"
		Friend Const SCHEMA_VERSION_NAME As String = "SchemaVersion"
		Friend Const VS2002_PRODUCT_VERSION As String = "7.0.9466"
		Friend Const VS2002_PRODUCT_VERSION_MAJ_MIN As String = "7.0"
		Friend Const VS2002_SCHEMA_VERSION As String = "1.0"
		Friend Const VS2003_PRODUCT_VERSION As String = "7.10.3077"
		Friend Const VS2003_PRODUCT_VERSION_MAJ_MIN As String = "7.10"
		Friend Const VS2003_SCHEMA_VERSION As String = "2.0"

		Private _AppPath As String

		Private _ProjectReferenceNodes As XmlNodeList
		Private _BuildReferenceNode As XmlNode
		Private _ContentNodes As XmlNode
		Private _CompileNodes As XmlNode
		Private _EntityDeployNodes As XmlNode

		Private _ReadTime As DateTime
		Private _XMLDef As XmlDocument
		Private _ProjectFileName As String
		Private _DataChanged As Boolean ' keep track of whether the changes have been saved, default = false

		Private _projectGUID As String
		Private _solutionGUID As String 'used to look up build order in solution file (only used for vb or c#
		Private _assemblyName As String

		Private _relativePath As String 'Relative Path of Project File to Main Project Location
		Private _isDataLayer As Boolean
		Private _isBusinessLayer As Boolean


		Friend ReadOnly Property BuildReferenceNode() As XmlNode
			Get
				Return _BuildReferenceNode
			End Get
		End Property

		Friend ReadOnly Property ContentNodes() As XmlNode
			Get
				Return _ContentNodes
			End Get
		End Property

		Friend ReadOnly Property CompileNodes() As XmlNode
			Get
				Return _CompileNodes
			End Get
		End Property

		Friend ReadOnly Property EntityDeployNodes() As XmlNode
			Get
				Return _EntityDeployNodes
			End Get
		End Property

		Friend Property ReadTime() As DateTime
			Get
				Return _ReadTime
			End Get
			Set(ByVal Value As DateTime)
				_ReadTime = Value
			End Set
		End Property

		Friend Property XMLDef() As XmlDocument
			Get
				Return _XMLDef
			End Get
			Set(ByVal Value As XmlDocument)
				_XMLDef = Value
			End Set
		End Property

		Friend Property ProjectFileName() As String
			Get
				Return _ProjectFileName
			End Get
			Set(ByVal Value As String)
				_ProjectFileName = Value
			End Set
		End Property

		Friend Property DataChanged() As Boolean
			Get
				Return _DataChanged
			End Get
			Set(ByVal Value As Boolean)
				_DataChanged = Value
			End Set
		End Property

		Friend Property ProjectGUID() As String
			Get
				Return _projectGUID
			End Get
			Set(ByVal Value As String)
				_projectGUID = Value
			End Set
		End Property

		Friend Property SolutionGUID() As String
			Get
				Return _solutionGUID
			End Get
			Set(ByVal Value As String)
				_solutionGUID = Value
			End Set
		End Property

		Friend Property AssemblyName() As String
			Get
				Return _assemblyName
			End Get
			Set(ByVal Value As String)
				_assemblyName = Value
			End Set
		End Property

		Friend Property RelativePath() As String
			Get
				Return _relativePath
			End Get
			Set(ByVal Value As String)
				_relativePath = Value
			End Set
		End Property

		Friend Property IsDataLayer() As Boolean
			Get
				Return _isDataLayer
			End Get
			Set(ByVal Value As Boolean)
				_isDataLayer = Value
			End Set
		End Property

		Friend Property IsBusinessLayer() As Boolean
			Get
				Return _isBusinessLayer
			End Get
			Set(ByVal Value As Boolean)
				_isBusinessLayer = Value
			End Set
		End Property

		Friend ReadOnly Property IsMain() As Boolean
			Get
				' True only when neither layer flag is set.
				Return Not _isDataLayer And Not _isBusinessLayer
			End Get
		End Property

		Friend Sub New()
			MyBase.New()
			_AppPath = SharedUtils.GetApplicationPath("", "", "")
			Dim tempStringC As String = ""
			' For any language other than VB or C#, ProjectFileName stays Nothing.
			If ApplicationFunctions.GetApplicationCodeLanguage() = CodeLanguage.VB Then
				ProjectFileName = SharedUtils.GetApplicationPath("", ApplicationFunctions.GetApplicationName() & ".vbproj", "")
			ElseIf ApplicationFunctions.GetApplicationCodeLanguage() = CodeLanguage.CSharp Then
				ProjectFileName = SharedUtils.GetApplicationPath("", ApplicationFunctions.GetApplicationName() & ".csproj", "")
			End If
			ReadTime = DateTime.MinValue
			InitializeProject()
		End Sub

		Friend Sub New(ByVal path As String, Optional ByVal appDirPath As String = "")
			MyBase.New()
			_AppPath = SharedUtils.GetApplicationPath("", "", appDirPath)
			ProjectFileName = path
			ReadTime = DateTime.MinValue
			InitializeProject()
		End Sub

		Private Sub InitializeProject()
			XMLDef = New System.Xml.XmlDocument()
			Dim xmlContent As String = CacheUtils.GetFile(ProjectFileName)
			' ReadTime is taken at read, before parsing. CheckForOutOfDesignerChanges compares the
			' file's write time with it.
			_ReadTime = DateTime.Now
			' The whole file text is escaped before parsing; Save undoes this with XmlDecodeValue.
			xmlContent = XmlEncodeValue(xmlContent)
			'put xmlContent into XMLDef
			XMLDef.LoadXml(xmlContent)

			'save the strings for later
			'is there a better way to deal with one namespace?
			Dim mlNodeSet As XmlNodeList
			' XPath 1.0 has no default namespace, so the root's namespace is bound to the prefix
			' "my" for the queries below. This assumes the last child of the document is the
			' Project element.
			Dim strNameSpace As String = XMLDef.LastChild.NamespaceURI
			Dim mgr As XmlNamespaceManager = New XmlNamespaceManager(XMLDef.NameTable)
			mgr.AddNamespace("my", strNameSpace) ' MUST be called once per xmlns in the xml file

			' SelectSingleNode keeps only the first ItemGroup of each kind, and every later
			' addition of that kind goes into it. Each field is Nothing when no such group exists.
			_BuildReferenceNode = XMLDef.SelectSingleNode("/my:Project/my:ItemGroup[my:Reference]", mgr)
			_ContentNodes = XMLDef.SelectSingleNode("/my:Project/my:ItemGroup[my:Content]", mgr)
			_CompileNodes = XMLDef.SelectSingleNode("/my:Project/my:ItemGroup[my:Compile]", mgr)
			' The EntityDeploy group is looked up only when the option is on. Otherwise it stays
			' Nothing, and adding an .edmx creates a new ItemGroup through CreateAndAddItemGroup.
			If CBool(AppInfoSettings.Current.GetOptionValue("GenerateEntityFramework", Nothing, Cdf.Constants.DeviceSizeEnum.Large)) Then
				_EntityDeployNodes = XMLDef.SelectSingleNode("/my:Project/my:ItemGroup[my:EntityDeploy]", mgr)
			End If
			_ProjectReferenceNodes = XMLDef.SelectNodes("/my:Project/my:ItemGroup[my:ProjectReference]", mgr)

			' Reloading discards any unsaved in-memory changes.
			DataChanged = False
		End Sub

        Friend Function CreateAndAddItemGroup(ByVal nodeElt As String, ByVal buildAction As String) As Boolean
            Dim importedNode, fileNode As XmlNode
            Dim addItemGroup As String = Me.OpenElt(PROJ_ITEM_GROUP) & nodeElt & Me.CloseElt(PROJ_ITEM_GROUP)

            'import the node into the main XMLDoc
            'need to set up the nameSpaceManager such that it can load namespace correctly
            ' if you don't do this then the namespace will be set to "nodename" with whatever the namespace it is
            Dim [nameSpace] As String = XMLDef.LastChild.NamespaceURI
            Dim mgr As XmlNamespaceManager = New XmlNamespaceManager(XMLDef.NameTable)
            mgr.AddNamespace("", [nameSpace])  ' MUST be called once per xmlns in the file (even though we pass "" here)
            Dim table As XmlNameTable = mgr.NameTable
            Dim doc As XmlDocument = New XmlDocument(table)

            ' The fragment carries no xmlns, so its elements load in the empty namespace. "my:"
            ' XPath queries will not see them until Save writes the file and reloads it.
            doc.LoadXml(addItemGroup)
            fileNode = doc.FirstChild 'since that's what all these strings boil down to

            importedNode = XMLDef.ImportNode(fileNode, True) 'deep copy
            'add the item group to the end of the project

            'NOTE: there must be at least 1 reference in a valid csproj file


            Dim lastItemGroup As XmlNode
            ' The new ItemGroup is appended as the last child of the root Project element.
            lastItemGroup = XMLDef.LastChild
            lastItemGroup.AppendChild(importedNode) 'the documentElement ultimately refers to the entire XMLDoc

            ' Later EntityDeploy items go into this new group instead of creating another one.
            Select Case buildAction
                Case PROJ_ACTION_ENTITY_DEPLOY
                    _EntityDeployNodes = importedNode
            End Select

            DataChanged = True

            Return True
        End Function

		Friend Function CreateAndAddNode(ByVal nodeElt As String, ByVal targetGroup As XmlNode, Optional ByVal buildAction As String = "") As Boolean
            ' With no target group, only element text containing "EntityDeploy" gets a new
            ' ItemGroup; any other element throws.
            If targetGroup Is Nothing Then
                If nodeElt.Contains(VS2005ProjectFile.PROJ_ENTITY_DEPLOY) Then
                    Return CreateAndAddItemGroup(nodeElt, buildAction)
                Else
                    Throw New System.Exception("No Project File target for element: " & nodeElt)
                End If
            End If

            Dim importedNode, fileNode, prevNode As XmlNode

            'import the node into the main XMLDoc
            'need to set up the nameSpaceManager such that it can load namespace correctly
            ' if you don't do this then the namespace will be set to "nodename" with whatever the namespace it is
            Dim [nameSpace] As String = XMLDef.LastChild.NamespaceURI
            Dim mgr As XmlNamespaceManager = New XmlNamespaceManager(XMLDef.NameTable)
            mgr.AddNamespace("", [nameSpace])  ' MUST be called once per xmlns in the file (even though we pass "" here)
            Dim table As XmlNameTable = mgr.NameTable
            Dim doc As XmlDocument = New XmlDocument(table)

            doc.LoadXml(nodeElt)
            fileNode = doc.FirstChild 'since that's what all these strings boil down to

            importedNode = XMLDef.ImportNode(fileNode, True) 'deep copy
            'add the references to the end of the target group
            prevNode = Me.GetFileProjectReference(importedNode, targetGroup)
            ' An existing item with the same Include that matches exactly leaves the document and
            ' DataChanged untouched. One that differs is removed, and the new node is appended at
            ' the end of targetGroup. The method returns True or throws.
            If Not IsNothing(prevNode) Then
                'if the node is already in there just return it
                If ProjectNodesMatch(importedNode, prevNode) Then
                    Return True
                Else
                    Dim parent As XmlNode = prevNode.ParentNode
                    parent.RemoveChild(prevNode)
                End If
            End If
            'NOTE: there must be at least 1 reference in a valid csproj file

            targetGroup.AppendChild(importedNode) 'the documentElement ultimately refers to the entire XMLDoc

            DataChanged = True

            Return True
		End Function

        ''' <summary>
        ''' Node type, attribute count and each attribute value by name must agree, in any order.
        ''' Children are looked up in nd2 by name, so their order does not matter either.
        ''' </summary>
        Private Shared Function ProjectNodesMatch(ByVal nd1 As XmlNode, ByVal nd2 As XmlNode) As Boolean
            If (Not nd1.NodeType.Equals(nd2.NodeType)) Then Return False
            Dim nd1Attribs As XmlAttributeCollection = nd1.Attributes
            Dim nd2Attribs As XmlAttributeCollection = nd2.Attributes
            If (nd1Attribs.Count <> nd2Attribs.Count) Then Return False
            For Each attrib_Renamed As XmlAttribute In nd1Attribs
                Dim nd2attrib As XmlAttribute = nd2Attribs.Item(attrib_Renamed.Name)
                If IsNothing(nd2attrib) OrElse nd2attrib.Value <> attrib_Renamed.Value Then Return False
            Next

            Dim nd1ChildNodes As XmlNodeList = nd1.ChildNodes
            Dim nd2ChildNodes As XmlNodeList = nd2.ChildNodes
            If nd1ChildNodes.Count <> nd2ChildNodes.Count Then Return False
            For Each childNode As XmlNode In nd1ChildNodes
                Dim nd2Child As XmlNode = nd2.Item(childNode.Name)
                If IsNothing(nd2Child) OrElse nd2Child.Value <> childNode.Value Then Return False
            Next

            Return True
        End Function

		''' <summary>
		''' Returns True only when the file on disk is newer than ReadTime and Update is False. A
		''' missing file returns False.
		''' </summary>
		Friend Function CheckForOutOfDesignerChanges([Update] As Boolean) As Boolean
			If (Not IO.File.Exists([ProjectFileName])) Then
				Return False
			End If
			Dim ModDate As DateTime = IO.File.GetLastWriteTime([ProjectFileName])
			If ((DateTime.Compare(ModDate, ReadTime) > 0) _
						OrElse (ModDate.Subtract(ReadTime).Milliseconds > 0)) Then
				' Yes reloads the file. No moves ReadTime forward, so the same outside change is
				' not offered again.
				If [Update] Then
					Dim message As String = [ProjectFileName]
					message &= " has been modified outside of GalvaVik Designer."
					message &= Chr(13) & Chr(10)
					message &= "Do you want to reload it?"
					If MessageBox.Show(GalvaVik.DesignerUI.Main.MainForm.Instance, message, "GalvaVik Designer", MessageBoxButtons.YesNo) = DialogResult.Yes Then
						' Reloading drops any unsaved in-memory changes.
						InitializeProject()
						Return False
					Else
						ReadTime = DateTime.Now
						Return False
					End If
				Else
					Return True
				End If
			Else
				' no updating is necessary because the file is recent
				Return False
			End If
		End Function

		'test whether a project reference exists in the project file
		Friend Function ProjectReferenceExists(ByVal refName As String) As Boolean
			' Returns False when there is no ProjectReference group at all. Otherwise the absolute
			' "//" path matches any element in the document with that Include.
			Dim parmXpath As String = "//*[@Include='" & Me.XmlEncodeValue(refName) & "']"
			For Each node As XmlNode In _ProjectReferenceNodes
				Dim elt As XmlNode = node.SelectSingleNode(parmXpath)
				If Not elt Is Nothing Then
					Return True
				End If
			Next
			Return False

		End Function

		'gets the name of the project reference node(s) included in a project
		'Does not show the "target" path
		Friend Function GetProjectReferences() As Generic.List(Of String)
			Dim refList As New Generic.List(Of String)
			Dim mgr As XmlNamespaceManager
			Dim strNameSpace As String = XMLDef.LastChild.NamespaceURI
			mgr = New XmlNamespaceManager(XMLDef.NameTable)
			mgr.AddNamespace("my", strNameSpace)

			For Each node As XmlNode In _ProjectReferenceNodes
				Dim refNodes As XmlNodeList = node.SelectNodes("my:ProjectReference", mgr)
				Dim name As XmlNode
				For Each refNode As XmlNode In refNodes
					name = refNode.SelectSingleNode("my:Name", mgr)
					If Not IsNothing(name) Then
						refList.Add(name.InnerText)
					End If
				Next
			Next
			Return refList
		End Function

		'test whether a build reference exists in the project file
		Friend Function BuildReferenceExists(ByVal refName As String) As Boolean
			' The "//" path is absolute, so any element in the document with this Include counts,
			' not only items in the reference group.
			Dim parmXpath As String = "//*[@Include='" & Me.XmlEncodeValue(refName) & "']"

			'if specific lib is not referenced in the project file, then add it!
			Dim targetNode As XmlNode = _BuildReferenceNode.SelectSingleNode(parmXpath)
			If targetNode Is Nothing Then
				Return False
			End If
			Return True
        End Function
        'test whether the ref (usually data.dll) already displays in IS designer tree
        Friend Function BuildReferenceExists(ByVal fileNode As XmlNode, ByVal targetGroup As XmlNode) As Boolean
            ' fileNode must carry an Include attribute, or this line throws.
            Dim includePath As String = fileNode.Attributes(VS2005ProjectFile.PROJ_INCLUDE_PATH).Value
            ' path does not contain relative path just need to check the name
            Return BuildReferenceExists(includePath)
		End Function

		'get a build reference from the project file
		Friend Function GetBuildReference(ByVal refName As String) As String
			Dim parmXpath As String = "//*[@Include='" & Me.XmlEncodeValue(refName) & "']"

			Dim targetNode As XmlNode = _BuildReferenceNode.SelectSingleNode(parmXpath)
			If Not IsNothing(targetNode) Then
				Return targetNode.OuterXml
			Else
				Return Nothing
			End If
		End Function

		'add the Build references
		Friend Function AddBuildReference(ByVal refName As String, ByVal assemblyName As String, ByVal hintPath As String, ByVal isPrivate As Boolean) As Boolean
			Dim elt As String = ""

			elt = "<Reference Include=""" & refName & """ >"
			If Not IsNothing(assemblyName) AndAlso assemblyName <> "" Then elt &= Me.OpenElt(PROJ_ASSEMBLY) & assemblyName & Me.CloseElt(PROJ_ASSEMBLY)
			If Not IsNothing(hintPath) AndAlso hintPath <> "" Then elt &= Me.OpenElt(PROJ_HINT_PATH) & hintPath & Me.CloseElt(PROJ_HINT_PATH)
			' A Boolean is never Nothing, so <Private> is always written, as "True" or "False".
			If Not IsNothing(isPrivate) Then elt &= Me.OpenElt(PROJ_PRIVATE) & isPrivate.ToString & Me.CloseElt(PROJ_PRIVATE)
			elt = elt & Me.CloseElt(PROJ_REFERENCE)
			Return CreateAndAddNode(elt, _BuildReferenceNode, "")
		End Function

		'add the Build references
		Friend Function AddBuildReference(ByVal refName As String, ByVal assemblyName As String, _
			ByVal specificVersion As Boolean, ByVal hintPath As String, ByVal isPrivate As Boolean) As Boolean
			Dim elt As String = ""

			elt = "<Reference Include=""" & refName & """ >"
			If Not IsNothing(assemblyName) AndAlso assemblyName <> "" Then elt &= Me.OpenElt(PROJ_ASSEMBLY) & assemblyName & Me.CloseElt(PROJ_ASSEMBLY)
			If Not IsNothing(hintPath) AndAlso hintPath <> "" Then elt &= Me.OpenElt(PROJ_HINT_PATH) & hintPath & Me.CloseElt(PROJ_HINT_PATH)
			' A Boolean is never Nothing, so both <SpecificVersion> and <Private> are always
			' written.
			If Not IsNothing(specificVersion) Then elt &= Me.OpenElt(PROJ_SPECIFICVERSION) & specificVersion.ToString & Me.CloseElt(PROJ_SPECIFICVERSION)
			If Not IsNothing(isPrivate) Then elt &= Me.OpenElt(PROJ_PRIVATE) & isPrivate.ToString & Me.CloseElt(PROJ_PRIVATE)
			elt = elt & Me.CloseElt(PROJ_REFERENCE)
			Return CreateAndAddNode(elt, _BuildReferenceNode, "")
		End Function

		'remove buildReference
		Friend Function RemoveBuildReference(ByVal refName As String) As String
			' refName is matched against Include values anywhere in the document. Items that
			' depend on it are left in place.
			Call RemoveFileReference(refName, False)
		End Function

		' Adds a file to put in the project
		Friend Sub AddFileReference(ByVal fullFileName As String, Optional ByVal otherArgs As Dictionary(Of String, String) = Nothing)

			' fullFileName must lie under the application root, and the build action is taken from
			' the text after the file's first dot. The item is added to or replaced in the
			' matching group.
			Dim buildAction As String = ""
			Dim subType As String = ""
			Dim dependentUpon As String = ""
			Dim copyToOutputDir As String = ""
			Dim appPath As String = SharedUtils.GetApplicationPath("", "", "") ' app root path
            Dim fileInfo As New IO.FileInfo(fullFileName)
            ' Example: with root C:\App, C:\App\Pages\A.aspx gives Pages\A.aspx.
            Dim relFilePath As String = fullFileName.Substring(appPath.Length + 1)
            ' Layer projects store paths relative to their own folder. Example: Data Access
            ' Layer\Model.edmx becomes Model.edmx.
            If Me.IsDataLayer() Then
                'The location of previous data layer data.source.edmx(data.source.vb) is changed to \Data Access Layer\datasource.edmx(datasource.vb)
                relFilePath = relFilePath.Substring("Data Access Layer".Length + 1)
            ElseIf Me.IsBusinessLayer Then
                relFilePath = relFilePath.Substring("Business Layer".Length + 1)
            End If
            Dim fileBaseName As String = fileInfo.Name
            Dim dirName As String = fileInfo.DirectoryName
            ' This holds everything after the first dot of the relative path. Example:
            ' Pages\A.aspx.vb gives aspx.vb; a dot in a folder name would shift it.
            Dim lowerCaseRelFilePath As String = StringUtils.InvariantLCase(GetFileExtension(relFilePath))
            Dim fileNameWithoutExtension As String = fileInfo.Extension
            Dim extensions() As String

            extensions = lowerCaseRelFilePath.Split(New Char() {"."c}) 'Do we really have to use .net array below i.e. Split method has other overloads whcih do not compile on VS2003
            ' For three or more parts, the first part is dropped. Example: b.designer.vb becomes
            ' designer.vb. With one or two parts, this keeps the FileInfo extension, such as
            ' .resx.
            If extensions.Length > 2 Then
                fileNameWithoutExtension = (lowerCaseRelFilePath.Substring(extensions(0).Length + 1))   ' firstElement.Length will autmatically check if it is a Nothing. We will get Exception if we do extension(0) without first being sure we have at least one element
            End If

            Dim appCodeLanguage As CodeLanguage = ApplicationFunctions.GetApplicationCodeLanguage()
            Dim elementFullName As String = ""
            ' Cases are tried in order, and the first match wins. Each NamingPolicy extension is
            ' compared with the full multi-dot extension.
            Select Case lowerCaseRelFilePath
                Case StringUtils.InvariantLCase(NamingPolicy.GetFileExtension(NamingPolicy.GeneratedFileType.Page, appCodeLanguage)), _
                     StringUtils.InvariantLCase(NamingPolicy.GetFileExtension(NamingPolicy.GeneratedFileType.Component, appCodeLanguage))
                    buildAction = VS2005ProjectFile.PROJ_ACTION_CONTENT
                Case StringUtils.InvariantLCase(NamingPolicy.GetFileExtension(NamingPolicy.GeneratedFileType.PageSafeClass, appCodeLanguage))
                    subType = PROJ_CODE_BEHIND
                    buildAction = PROJ_ACTION_COMPILE
                    ' The file depends on Base<name>.<generated class ext> in the same folder when
                    ' that file exists. Otherwise it depends on <name>.<page ext>; if neither
                    ' exists, no DependentUpon is written.
                    Dim baseFile As String = "Base" & GetFileNameWithoutExtension(fileBaseName) & "." & NamingPolicy.GetFileExtension(NamingPolicy.GeneratedFileType.ComponentGeneratedClass, appCodeLanguage)
                    Dim fullPathBaseFile As String = IO.Path.Combine(dirName, baseFile)
                    If IO.File.Exists(fullPathBaseFile) Then
                        dependentUpon = baseFile
                    Else
                        baseFile = GetFileNameWithoutExtension(fileBaseName) & "." & NamingPolicy.GetFileExtension(NamingPolicy.GeneratedFileType.Page, appCodeLanguage)
                        fullPathBaseFile = IO.Path.Combine(dirName, baseFile)
                        If IO.File.Exists(fullPathBaseFile) Then
                            dependentUpon = baseFile
                        End If
                    End If
                Case StringUtils.InvariantLCase(NamingPolicy.GetFileExtension(NamingPolicy.GeneratedFileType.PageDesignerCodeBehind, appCodeLanguage))
                    buildAction = PROJ_ACTION_COMPILE
                    dependentUpon = GetFileNameWithoutExtension(fileBaseName) & "." & NamingPolicy.GetFileExtension(NamingPolicy.GeneratedFileType.Page, appCodeLanguage)

                Case StringUtils.InvariantLCase(NamingPolicy.GetFileExtension(NamingPolicy.GeneratedFileType.ComponentDesignerCodeBehind, appCodeLanguage))
                    buildAction = PROJ_ACTION_COMPILE
                    dependentUpon = GetFileNameWithoutExtension(fileBaseName) & "." & NamingPolicy.GetFileExtension(NamingPolicy.GeneratedFileType.Component, appCodeLanguage)

                Case StringUtils.InvariantLCase(NamingPolicy.GetFileExtension(NamingPolicy.GeneratedFileType.ComponentSafeClass, appCodeLanguage))
                    subType = PROJ_CODE_BEHIND
                    buildAction = PROJ_ACTION_COMPILE
                    Dim baseFile As String = "Base" & GetFileNameWithoutExtension(fileBaseName) & "." & NamingPolicy.GetFileExtension(NamingPolicy.GeneratedFileType.ComponentGeneratedClass, appCodeLanguage)
                    Dim fullPathBaseFile As String = IO.Path.Combine(dirName, baseFile)
                    If IO.File.Exists(fullPathBaseFile) Then
                        dependentUpon = baseFile
                    Else
                        baseFile = GetFileNameWithoutExtension(fileBaseName) & "." & NamingPolicy.GetFileExtension(NamingPolicy.GeneratedFileType.Component, appCodeLanguage)
                        fullPathBaseFile = IO.Path.Combine(dirName, baseFile)
                        If IO.File.Exists(fullPathBaseFile) Then
                            dependentUpon = baseFile
                        End If
                    End If

                Case StringUtils.InvariantLCase(NamingPolicy.GetFileExtension(NamingPolicy.GeneratedFileType.ControlsClass, appCodeLanguage))
                    subType = PROJ_CODE
                    buildAction = PROJ_ACTION_COMPILE

                Case StringUtils.InvariantLCase(CommonUtils.GetCodeFileExtension(appCodeLanguage))
                    subType = PROJ_CODE
                    buildAction = PROJ_ACTION_COMPILE

                    ' for vb/cs files - if the base file exists, make it depend on the base file
                    If StringUtils.InvariantUCase(fileBaseName).StartsWith(StringUtils.InvariantUCase("base")) Then
                        ' The prefix test ignores case, and the rest of the name keeps its case.
                        ' Example: BaseOrders.vb looks for Orders.aspx, then Orders.ascx.
                        Dim baseName As String = GetFileNameWithoutExtension(fileBaseName).Substring("base".Length)
                        If IO.File.Exists(IO.Path.Combine(dirName, baseName & ".aspx")) Then
                            dependentUpon = baseName & ".aspx"
                        ElseIf IO.File.Exists(IO.Path.Combine(dirName, baseName & ".ascx")) Then
                            dependentUpon = baseName & ".ascx"
                        End If
                    End If

                Case "aspx.resx", "ascx.resx", "asax.resx"
                    ' Replace changes every "resx" in the path, not only the extension. Example:
                    ' with code extension vb, Pages\A.aspx.resx depends on A.aspx.vb.
                    Dim fileName As String = relFilePath.Replace("resx", CommonUtils.GetCodeFileExtension(appCodeLanguage))
                    dependentUpon = fileName.Substring(fileName.LastIndexOf("\") + 1)
                    buildAction = PROJ_ACTION_EMBED_RES

                Case "zip", "cer", "pdf"
                    buildAction = PROJ_ACTION_NONE

                Case "xml"
                    buildAction = PROJ_ACTION_NONE

                Case "edmx"
                    'entity model definitions should be copied to the output directory so that
                    ' they load at runtime
                    copyToOutputDir = VS2005ProjectFile.PROJ_COPY_PRESERVE_NEWEST
                    buildAction = VS2005ProjectFile.PROJ_ACTION_ENTITY_DEPLOY

                ' Leaves the project unchanged.
                Case "scc"
                    'don't add scc files to project 
                    Exit Sub

                Case Else

                    Dim singlefileGeneratorPropertyKey As String = ""
                    If Not IsNothing(otherArgs) Then
                        For Each kvp As KeyValuePair(Of String, String) In otherArgs
                            ' Each entry becomes an unescaped child element <Key>Value</Key>. It
                            ' is used only by the two App_GlobalResources branches below.
                            singlefileGeneratorPropertyKey &= "<" & kvp.Key & ">" & kvp.Value & Me.CloseElt(kvp.Key)
                        Next

                    End If

                    ' The App_GlobalResources test ignores case and looks at the whole path.
                    If fileNameWithoutExtension.Equals(".resx", StringComparison.InvariantCultureIgnoreCase) Then
                        'you can't just replace resx with designer.vb.  "MyResources.Designer.vb" passes this test
                        'so we instead check the entire end of the file name
                        If fullFileName.ToUpper.Contains("App_GlobalResources".ToUpper) Then
                            'if globalres took a single file generator like textfile it may work out of the box,
                            'it still requires the proper node which wer're not sure so we're using files that have designers 
                            'the only way for now
                            buildAction = PROJ_ACTION_CONTENT
                            elementFullName = singlefileGeneratorPropertyKey
                        Else
                            buildAction = PROJ_ACTION_EMBED_RES
                        End If
                    ElseIf fileNameWithoutExtension.Equals("designer." & appCodeLanguage.ToString(), StringComparison.InvariantCultureIgnoreCase) Then
                        If fullFileName.ToUpper.Contains("App_GlobalResources".ToUpper) Then
                            buildAction = PROJ_ACTION_COMPILE
                            elementFullName = singlefileGeneratorPropertyKey
                        Else
                            buildAction = PROJ_ACTION_CONTENT
                        End If
                    Else
                        buildAction = PROJ_ACTION_CONTENT
                    End If

            End Select

            ' Content, None and EmbeddedResource items all go into the first Content group.
            Dim nodeToAddTo As XmlNode = _ContentNodes
            Dim [nameSpace] As String = XMLDef.LastChild.NamespaceURI
            Dim newElt As String = ""
            Dim newPropertyGroup As String = ""
            Dim oppositeElt As String = ""

            ' Every branch above either sets buildAction or exits, so one of these cases always
            ' builds newElt.
            Select Case buildAction
                Case PROJ_ACTION_CONTENT
                    newElt = "<" & VS2005ProjectFile.PROJ_CONTENT & " " & VS2005ProjectFile.PROJ_INCLUDE_PATH_EQUALS & """" & XmlEncodeValue(relFilePath) & """ >"
                    If Not String.IsNullOrEmpty(elementFullName) Then newElt &= elementFullName
                    newElt = newElt & Me.CloseElt(VS2005ProjectFile.PROJ_CONTENT)
                Case PROJ_ACTION_NONE
                    ' only want to set the build action to none if it is not an asp.net related file
                    newElt = "<" & VS2005ProjectFile.PROJ_NONE & " " & VS2005ProjectFile.PROJ_INCLUDE_PATH_EQUALS & """" & XmlEncodeValue(relFilePath) & """ >"
                    newElt = newElt & Me.CloseElt(VS2005ProjectFile.PROJ_NONE)
                Case PROJ_ACTION_EMBED_RES
                    newElt = "<" & VS2005ProjectFile.PROJ_EMBED_RES & " " & VS2005ProjectFile.PROJ_INCLUDE_PATH_EQUALS & """" & XmlEncodeValue(relFilePath) & """ >"
                    If subType <> "" Then newElt = newElt & Me.OpenElt(VS2005ProjectFile.PROJ_SUBTYPE) & subType & Me.CloseElt(VS2005ProjectFile.PROJ_SUBTYPE)
                    newElt = newElt & Me.CloseElt(VS2005ProjectFile.PROJ_EMBED_RES)
                Case PROJ_ACTION_COMPILE
                    nodeToAddTo = _CompileNodes
                    newElt = "<" & VS2005ProjectFile.PROJ_COMPILE & " " & VS2005ProjectFile.PROJ_INCLUDE_PATH_EQUALS & """" & XmlEncodeValue(relFilePath) & """ >"
                    If dependentUpon <> "" Then newElt = newElt & Me.OpenElt(VS2005ProjectFile.PROJ_DEPENDENT_UPON) & dependentUpon & Me.CloseElt(VS2005ProjectFile.PROJ_DEPENDENT_UPON)
                    If subType <> "" Then newElt = newElt & Me.OpenElt(VS2005ProjectFile.PROJ_SUBTYPE) & subType & Me.CloseElt(VS2005ProjectFile.PROJ_SUBTYPE)
                    If Not String.IsNullOrEmpty(elementFullName) Then newElt &= elementFullName
                    newElt = newElt & Me.CloseElt(VS2005ProjectFile.PROJ_COMPILE)
                Case PROJ_ACTION_ENTITY_DEPLOY
                    ' This may be Nothing when the option was off at load or the project has no
                    ' such group. CreateAndAddNode then creates the group.
                    nodeToAddTo = _EntityDeployNodes
                    newElt = "<" & VS2005ProjectFile.PROJ_ENTITY_DEPLOY & " " & VS2005ProjectFile.PROJ_INCLUDE_PATH_EQUALS & """" & XmlEncodeValue(relFilePath) & """ >"
                    If copyToOutputDir <> "" Then newElt &= Me.OpenElt(VS2005ProjectFile.PROJ_COPY_TO_OUTPUT_DIRECTORY) & copyToOutputDir & Me.CloseElt(VS2005ProjectFile.PROJ_COPY_TO_OUTPUT_DIRECTORY)
                    newElt = newElt & Me.CloseElt(VS2005ProjectFile.PROJ_ENTITY_DEPLOY)
            End Select

            Call CreateAndAddNode(newElt, nodeToAddTo, buildAction)

		End Sub

		' Adds a file to put in the project
		Friend Sub AddFileReference(ByVal relativeFilePath As String, ByVal buildAction As String, ByVal otherArgs As Dictionary(Of String, String))
			' buildAction must be one of the five PROJ_ACTION_* values. Any other value leaves elt
			' Nothing, and loading it fails. The path is written as given, with no prefix
			' stripped.
			Dim nodeToAddTo As XmlNode = _ContentNodes
			Dim elt As String
			Dim dependentUpon As String = ""
			Dim subType As String = ""
			Dim copyToOutputDir As String = ""

			If Not otherArgs Is Nothing Then
				' The keys "dependentUpon", "subType" and "copyToOutputDir" are read.
				' dependentUpon is only used for Compile, subType for Compile and
				' EmbeddedResource, and copyToOutputDir for EntityDeploy.
				If otherArgs.ContainsKey("dependentUpon") Then
					dependentUpon = otherArgs("dependentUpon")
				End If

				If otherArgs.ContainsKey("subType") Then
					subType = otherArgs("subType")
				End If

				If otherArgs.ContainsKey("copyToOutputDir") Then
					copyToOutputDir = otherArgs("copyToOutputDir")
				End If
			End If

			Dim tag As String
			Select Case buildAction
				Case PROJ_ACTION_CONTENT
					elt = "<" & VS2005ProjectFile.PROJ_CONTENT & " " & VS2005ProjectFile.PROJ_INCLUDE_PATH_EQUALS & """" & XmlEncodeValue(relativeFilePath) & """ >"
					elt &= Me.CloseElt(VS2005ProjectFile.PROJ_CONTENT)
					tag = PROJ_CONTENT
				Case PROJ_ACTION_NONE
					'only want to set the build action to none if it is not an asp.net related file
					elt = "<" & VS2005ProjectFile.PROJ_NONE & " " & VS2005ProjectFile.PROJ_INCLUDE_PATH_EQUALS & """" & XmlEncodeValue(relativeFilePath) & """ >"
					elt &= Me.CloseElt(VS2005ProjectFile.PROJ_NONE)
					tag = PROJ_NONE
				Case PROJ_ACTION_EMBED_RES
					elt = "<" & VS2005ProjectFile.PROJ_EMBED_RES & " " & VS2005ProjectFile.PROJ_INCLUDE_PATH_EQUALS & """" & XmlEncodeValue(relativeFilePath) & """ >"
					If subType <> "" Then
						elt = elt & Me.OpenElt(VS2005ProjectFile.PROJ_SUBTYPE) & subType & Me.CloseElt(VS2005ProjectFile.PROJ_SUBTYPE)
					End If
					elt &= Me.CloseElt(VS2005ProjectFile.PROJ_EMBED_RES)
					tag = PROJ_EMBED_RES
				Case PROJ_ACTION_COMPILE
					nodeToAddTo = _CompileNodes
					elt = "<" & VS2005ProjectFile.PROJ_COMPILE & " " & VS2005ProjectFile.PROJ_INCLUDE_PATH_EQUALS & """" & XmlEncodeValue(relativeFilePath) & """ >"
					If dependentUpon <> "" Then elt &= Me.OpenElt(VS2005ProjectFile.PROJ_DEPENDENT_UPON) & dependentUpon & Me.CloseElt(VS2005ProjectFile.PROJ_DEPENDENT_UPON)
					If subType <> "" Then elt &= Me.OpenElt(VS2005ProjectFile.PROJ_SUBTYPE) & subType & Me.CloseElt(VS2005ProjectFile.PROJ_SUBTYPE)
					elt &= Me.CloseElt(VS2005ProjectFile.PROJ_COMPILE)
					tag = PROJ_COMPILE
				Case PROJ_ACTION_ENTITY_DEPLOY
					nodeToAddTo = _EntityDeployNodes
					elt = "<" & VS2005ProjectFile.PROJ_ENTITY_DEPLOY & " " & VS2005ProjectFile.PROJ_INCLUDE_PATH_EQUALS & """" & XmlEncodeValue(relativeFilePath) & """ >"
					If Not copyToOutputDir = "" Then
						elt &= Me.OpenElt(VS2005ProjectFile.PROJ_COPY_TO_OUTPUT_DIRECTORY) & copyToOutputDir & Me.CloseElt(VS2005ProjectFile.PROJ_COPY_TO_OUTPUT_DIRECTORY)
					End If
					elt &= Me.CloseElt(VS2005ProjectFile.PROJ_ENTITY_DEPLOY)
					tag = PROJ_ENTITY_DEPLOY
			End Select

			Call CreateAndAddNode(elt, nodeToAddTo, buildAction)
		End Sub

		Private Function OpenElt(ByVal tagName As String) As String
			Return ("<" & tagName & ">")
		End Function

		Private Function CloseElt(ByVal tagName As String) As String
			Return ("</" & tagName & ">")
		End Function

		Private Function GetFileExtension(ByVal fileName As String) As String
			' Everything after the first dot. Example: A.aspx.vb gives aspx.vb.
			Return fileName.Substring(fileName.IndexOf(".") + 1)
		End Function

		Private Function GetFileNameWithoutExtension(ByVal fileName As String) As String
			' fileName must contain a dot, or Substring throws. Example: A.aspx.vb gives A.
			Return fileName.Substring(0, fileName.IndexOf("."))
		End Function

		'test whether a file reference exists in the project file
		Friend Function FileReferenceExists(ByVal fileName As String) As Boolean

			Dim elt As XmlNode
			' path to the file, relative to the app path
			' kind create new substring
			Dim relativeFileName As String = fileName.Replace(_AppPath & "\", "")

			' A file under the project file's folder is made relative to that folder instead of
			' the app root. Example: with the project in C:\App\Data Access Layer, the file
			' C:\App\Data Access Layer\Model.edmx gives Model.edmx.
			Dim dir As String = System.IO.Path.GetDirectoryName(_ProjectFileName)
			If fileName.StartsWith(dir) Then
				relativeFileName = fileName.Replace(dir & "\", "")
			End If

			Dim parmXpath As String = "//*[@Include=" & XmlDefinition.XPathLiteral(relativeFileName) & "]"
			' look in the document element
			elt = XMLDef.SelectSingleNode(parmXpath)

			If elt Is Nothing Then
				If Not _CompileNodes Is Nothing Then
					elt = _CompileNodes.SelectSingleNode(parmXpath)
				End If
			End If
			If elt Is Nothing Then
				If Not _ContentNodes Is Nothing Then
					elt = _ContentNodes.SelectSingleNode(parmXpath)
				End If
			End If
			If elt Is Nothing Then
				If Not _EntityDeployNodes Is Nothing Then
					elt = _EntityDeployNodes.SelectSingleNode(parmXpath)
				End If
			End If

			If elt Is Nothing Then
				Return False
			Else
				Return True
			End If
        End Function
        'test whether the file reference exists in the file node parent / targetgroup 
        Friend Function GetFileProjectReference(ByVal fileNode As XmlNode, ByVal targetGroup As XmlNode) As XmlNode
            'targetgroup should be same as the parent of filenode

            Dim elt As XmlNode
            ' path to the file, relative to the app path
            ' kind create new substring
            Dim relativeFileName As String

            If fileNode.Attributes.Count > 0 AndAlso Not IsNothing(fileNode.Attributes.ItemOf(VS2005ProjectFile.PROJ_INCLUDE_PATH)) Then
                relativeFileName = fileNode.Attributes.ItemOf(VS2005ProjectFile.PROJ_INCLUDE_PATH).Value
            Else
                Return Nothing
            End If

            Dim parmXpath As String = "//*[@Include='" & relativeFileName & "']"

            ' An XPath starting with "//" is absolute, so this searches the whole document, not
            ' just targetGroup. A match in another group is still returned, and CreateAndAddNode
            ' removes it from wherever it is.
            elt = targetGroup.SelectSingleNode(parmXpath)
            Return elt
		End Function

		'remove File references from the project file
		Friend Sub RemoveFileReference(ByVal fullFileName As String, ByVal removeDependentFiles As Boolean)
			If XMLDef Is Nothing Then
				Throw New System.Exception("VSProjectFile: object not initialized (no XMLDefinition)")
			End If

			If ProjectFileName Is Nothing OrElse ProjectFileName = "" Then
				Throw New System.Exception("VSProjectFile: object not initialized (no ProjectFilename)")
			End If

			Dim fileList As XmlNodeList
			' path to the file, relative to the app path
			' kind create new substring
			Dim relativeFileName As String = fullFileName.Replace(_AppPath & "\", "")
			Dim xpath As String
			' The same relative-path rule as FileReferenceExists: the project folder takes
			' precedence over the app root.
			Dim dir As String = System.IO.Path.GetDirectoryName(_ProjectFileName)
			If fullFileName.StartsWith(dir) Then
				' check whether file is in project directory or in images directory.
				relativeFileName = fullFileName.Replace(dir & "\", "")
			End If

			'the "//" prefix looks for the node anywhere -  Also, you need to do the @ for attribute values
			xpath = "//*[@" & VS2005ProjectFile.PROJ_INCLUDE_PATH & "=" & XmlDefinition.XPathLiteral(relativeFileName) & "]"
			' Every element with this Include is removed, whatever its kind or group.
			fileList = XMLDef.SelectNodes(xpath)

			If fileList.Count = 0 Then
				'no file reference exists, return
				Exit Sub
			End If

            Dim fileNode As XmlNode
            For Each fileNode In fileList

                Dim parent As XmlNode
                parent = fileNode.ParentNode
                parent.RemoveChild(fileNode)

            Next
            ' Reached only when at least one element was removed, so an absent file leaves
            ' DataChanged as it was.
            DataChanged = True

            ' Now delete any dependent nodes. If we don't do this then VS will pop-up a warning asking
            ' the user to fix up the dependencies. If the designer removed a page then remove the
            ' corresponding designer files.
            If removeDependentFiles Then
                RemoveDependentNodes(relativeFileName)
            End If


        End Sub

		Friend Sub RemoveDllReference(ByVal name As String, Optional ByVal parentNode As XmlNode = Nothing)

			If XMLDef Is Nothing Then
				Throw New System.Exception("VSProjectFile: object not initialized (no XMLDefinition)")
			End If
			If ProjectFileName Is Nothing OrElse ProjectFileName = "" Then
				Throw New System.Exception("VSProjectFile: object not initialized (no ProjectFilename)")
			End If

			Dim childNodes As XmlNodeList
			If parentNode Is Nothing Then
				childNodes = XMLDef.ChildNodes
			Else
				childNodes = parentNode.ChildNodes
			End If

			' Depth-first: children are searched before a node itself is tested. Exit Sub ends
			' only the current level, so at most one match is removed per parent element, while
			' sibling groups are still searched.
			For Each childNode As XmlNode In childNodes
				If (childNode.HasChildNodes) Then
					RemoveDllReference(name, childNode)
				End If
				' Only strong-name style Includes match. Example: "System.Data" matches
				' "System.Data, Version=..." but not "System.Data.Linq, ..." or a bare
				' "System.Data".
				If childNode.Name = PROJ_REFERENCE AndAlso Not childNode.Attributes(PROJ_INCLUDE_PATH) Is Nothing AndAlso childNode.Attributes(PROJ_INCLUDE_PATH).InnerText.StartsWith(name & ",") Then
					childNode.ParentNode.RemoveChild(childNode)
					DataChanged = True
					Exit Sub
				End If
			Next
		End Sub
		Friend Function IsDllReferenceExist(ByVal name As String, Optional ByVal parentNode As XmlNode = Nothing) As Boolean

			If XMLDef Is Nothing Then
				Throw New System.Exception("VSProjectFile: object not initialized (no XMLDefinition)")
			End If
			If ProjectFileName Is Nothing OrElse ProjectFileName = "" Then
				Throw New System.Exception("VSProjectFile: object not initialized (no ProjectFilename)")
			End If

			Dim childNodes As XmlNodeList
			If parentNode Is Nothing Then
				childNodes = XMLDef.ChildNodes
			Else
				childNodes = parentNode.ChildNodes
			End If


			For Each childNode As XmlNode In childNodes
				If (childNode.HasChildNodes) Then
					Dim isExist As Boolean = IsDllReferenceExist(name, childNode)
					If isExist Then Return True
				End If
				If childNode.Name = PROJ_REFERENCE AndAlso Not childNode.Attributes(PROJ_INCLUDE_PATH) Is Nothing AndAlso childNode.Attributes(PROJ_INCLUDE_PATH).InnerText.StartsWith(name & ",") Then
					Return True
				End If
			Next

			Return False
		End Function

		Private Sub RemoveDependentNodes(ByVal fileName As String)
			Dim fileList As XmlNodeList


			' get alll nodes that depended on the file we are deleting
			Dim mgr As XmlNamespaceManager
			Dim strNameSpace As String = XMLDef.LastChild.NamespaceURI
			mgr = New XmlNamespaceManager(XMLDef.NameTable)
			mgr.AddNamespace("my", strNameSpace)

			' The my: prefix only matches elements in the project namespace, which means those
			' read from disk. Items added since the last load have no namespace until Save reloads
			' the file.
			Dim xpath As String = "//my:" & VS2005ProjectFile.PROJ_COMPILE & "[my:" & VS2005ProjectFile.PROJ_DEPENDENT_UPON & " = " & XmlDefinition.XPathLiteral(fileName) & "]"
			fileList = XMLDef.SelectNodes(xpath, mgr)

			For Each fileNode As XmlNode In fileList

				Dim parent As XmlNode
				parent = fileNode.ParentNode
				parent.RemoveChild(fileNode)
				DataChanged = True

			Next
		End Sub

		'gets a list of name references in the project file.  includes the path from the main folder which other functions remove
		Friend Function GetAllFileReferences(ByVal nodeType As String) As ArrayList
            Dim fileList As New ArrayList
            ' path to the file, relative to the app path
            ' kind create new substring

            Dim mgr As XmlNamespaceManager
            Dim strNameSpace As String = XMLDef.LastChild.NamespaceURI
            mgr = New XmlNamespaceManager(XMLDef.NameTable)
            mgr.AddNamespace("my", strNameSpace)

            ' Only elements in the project namespace are found, and each must have an Include
            ' attribute or the loop throws. Values are returned as stored, relative to the
            ' project.
            Dim xpath As String = "//my:" & nodeType
            Dim fileNodes As XmlNodeList = XMLDef.SelectNodes(xpath, mgr)

            Dim includePath As String
            For Each fileNode As XmlNode In fileNodes
                includePath = fileNode.Attributes(VS2005ProjectFile.PROJ_INCLUDE_PATH).Value
                fileList.Add(includePath)
            Next
            Return fileList
        End Function

		Friend Function GetAllFilesIncludedSB(ByVal nodeType As String, ByVal sepChars As String, ByRef sb As Text.StringBuilder) As Text.StringBuilder
			If IsNothing(sb) Then
				sb = New Text.StringBuilder
			End If
			Dim fileNode As XmlNode
			' path to the file, relative to the app path
			' kind create new substring

			Dim mgr As XmlNamespaceManager
			Dim strNameSpace As String = XMLDef.LastChild.NamespaceURI
			mgr = New XmlNamespaceManager(XMLDef.NameTable)
			mgr.AddNamespace("my", strNameSpace)

			Dim xpath As String = "//my:" & nodeType
			Dim fileNodes As XmlNodeList = XMLDef.SelectNodes(xpath, mgr)
			' Each path is added with the separator in front, including the first. Example: sep
			' "," with a and b appends ,"a","b".
			If IsNothing(sepChars) OrElse sepChars = "" Then
				sepChars = " "
			End If

			Dim includePath As String
			For Each fileNode In fileNodes
				includePath = fileNode.Attributes(VS2005ProjectFile.PROJ_INCLUDE_PATH).Value
				sb.Append(sepChars & """" & includePath & """")
			Next
			Return sb
		End Function

		Friend Sub UpdateImageReferences()

			Dim contentFilesExisting As New ArrayList
			Dim compileFilesExisting As New ArrayList
			Dim contentImagesFound As ArrayList
			Dim contentThemesFound As ArrayList
			Dim contentGlobalResourcesFound As ArrayList
			Dim compileGlobalResourcesFound As ArrayList
			Dim solutionFile As VS2005SolutionFile

			Try

				contentFilesExisting = Me.GetAllFileReferences(VS2005ProjectFile.PROJ_CONTENT)

				contentImagesFound = New ArrayList
				contentThemesFound = New ArrayList
				contentGlobalResourcesFound = New ArrayList
				compileGlobalResourcesFound = New ArrayList
                If contentFilesExisting.Count > 0 Then

                    Dim tempFile As String
                    For Each tempFile In contentFilesExisting
                        ' "Images" is tested first, so a theme file under an Images folder counts
                        ' as an image.
                        If tempFile.ToString.Contains("Images") Then
                            'If gettting the InnerText of the tempFile will contain the /name="image file name" which is not right to generate the copy link. For example <Content Include="Data Access Layer/Images/aboutWidget.gif" />
                            contentImagesFound.Add(tempFile)
                        ElseIf tempFile.ToString.Contains("App_Themes") Then
                            contentThemesFound.Add(tempFile)
                        ElseIf tempFile.ToString.Contains("App_GlobalResources") Then
                            contentGlobalResourcesFound.Add(tempFile)
                        End If
                    Next
                End If

                ' Compile entries for global resources are gathered only when content entries for
                ' them exist.
                If contentGlobalResourcesFound.Count > 0 Then
                    compileFilesExisting = Me.GetAllFileReferences(VS2005ProjectFile.PROJ_COMPILE)
                    For Each tempFile As String In compileFilesExisting
                        If tempFile.ToString.Contains("App_GlobalResources") Then
                            compileGlobalResourcesFound.Add(tempFile)
                        End If
                    Next
                End If

                ' Without at least one image reference, nothing is refreshed, including themes and
                ' global resources.
                If contentImagesFound Is Nothing _
                        Or contentImagesFound.Count = 0 Then
                    Exit Sub
                End If

                'get the project containing the file rather than this project - won't work when Entity is in Data Layer, etc
                solutionFile = VS2005SolutionFile.Instance("")

                ' Removals and additions go to the project holding the first image reference,
                ' which may not be this one.
                Dim projectFile As VS2005ProjectFile = solutionFile.GetProjectContaining(contentImagesFound(0).ToString)
                If projectFile Is Nothing Then
                    Exit Sub
                End If

                'remove all image references
                If contentImagesFound.Count > 0 Then
                    Dim imageRefFullName As String
                    For Each imageRefFullName In contentImagesFound
                        projectFile.RemoveFileReference(imageRefFullName, False)
                    Next
                End If

                ' ======================================================================
                ' restore the reference to the images directory
                ' First get the full path of the images directory
                Dim imagesDir As String = (_AppPath & "\" & "Images")

                ' Pick up the names of all the images in the images directory.
                If System.IO.Directory.Exists(imagesDir) Then
                    Dim dirInfo As IO.DirectoryInfo = New IO.DirectoryInfo(imagesDir)
                    ' GetFiles is not recursive, so only files directly in Images are added.
                    Dim imgFiles As IO.FileInfo() = dirInfo.GetFiles
                    If imgFiles.Length > 0 Then
                        For Each img As IO.FileInfo In imgFiles

                            'copy link location and project file are same
                            projectFile.AddFileReference(img.FullName, Nothing)

                        Next
                    End If
                End If

                'theme image location fix
                If AppInfoSettings.Current.GetFrameworkFromString() = DesignerSettings.WhichFrameworkVersion.v3_5 Then
                    ' Themes and global resources are refreshed only for the WV35 framework
                    ' setting.
                    If contentThemesFound.Count > 0 Then
                        For Each imageRefFullName As String In contentThemesFound
                            projectFile.RemoveFileReference(imageRefFullName, False)
                        Next
                    End If
                    Dim themesDir As String = (_AppPath & "\" & "App_Themes")
                    If System.IO.Directory.Exists(themesDir) Then
                        Dim dirInfoThemes As IO.DirectoryInfo = New IO.DirectoryInfo(themesDir)
                        Dim themeFiles As IO.FileInfo() = FileUtils.FindFiles(dirInfoThemes, Nothing, Nothing, True)
                        If themeFiles.Length > 0 Then
                            For Each themeFile As IO.FileInfo In themeFiles
                                'copy link location and project file are same
                                projectFile.AddFileReference(themeFile.FullName, Nothing)
                            Next
                        End If
                    End If

                    'global resources....gets compiled potentially as well as in content
                    If contentGlobalResourcesFound.Count > 0 Then
                        'Remove the existing content
                        For Each tempFile As String In contentGlobalResourcesFound
                            projectFile.RemoveFileReference(tempFile, False)
                        Next
                        'Remove any compile references to the designer file
                        For Each globalResourceFileName As String In compileGlobalResourcesFound
                            projectFile.RemoveFileReference(globalResourceFileName, False)
                        Next
                    End If
                    Dim globalResourcesDir As String = (_AppPath & "\" & "App_GlobalResources")
                    If System.IO.Directory.Exists(globalResourcesDir) Then
                        Dim dirInfoGlobalRes As New IO.DirectoryInfo(globalResourcesDir)
                        Dim globalResFiles As IO.FileInfo() = FileUtils.FindFiles(dirInfoGlobalRes, Nothing, Nothing, True)
                        If globalResFiles.Length > 0 Then
                            For Each globalResFile As IO.FileInfo In globalResFiles
                                Dim globalResFileName As String = globalResFile.Name
                                Dim globalResFilePath As String = globalResFile.FullName
                                ' Example: Strings.resx gives LastGenOutput Strings.designer.vb.
                                ' The generator properties become child elements through the Case
                                ' Else branch of AddFileReference.
                                Dim globalResGenDesignerFullName As String = globalResFilePath.Replace(".resx", ".designer.vb")
                                Dim globalResGenDesignerName As String = globalResFileName.Replace(".resx", ".designer.vb")

                                Dim singleFileGeneratorProperties As New Dictionary(Of String, String)

                                singleFileGeneratorProperties.Add("Generator", "GlobalResourceProxyGenerator")
                                singleFileGeneratorProperties.Add("LastGenOutput", globalResGenDesignerName)

                                projectFile.AddFileReference(globalResFilePath, singleFileGeneratorProperties)
                            Next
                        End If
                    End If
                End If

                ' Done fixing image reference
                ' ======================================================================

            Catch ex As Exception
                StatusMessage.Show(StatusMessage.MessageLevel.Warning, "Image references in the project file could not be fully updated: " & ex.Message, StatusMessage.MessagePriority.Normal, False)
            End Try

        End Sub

        ''' <summary>
        ''' Writes only when DataChanged is set. Returns True after writing and reloading, and False
        ''' when nothing changed or writing was refused.
        ''' </summary>
        Friend Function Save(Optional ByVal force As Boolean = True, Optional ByVal prompt As Boolean = False) As Boolean
            'this function always rewrites the file

            If DataChanged = True Then
                If (IO.File.GetAttributes(ProjectFileName) And IO.FileAttributes.ReadOnly) = IO.FileAttributes.ReadOnly Then
                    ' If writing is refused, nothing is written and DataChanged stays set.
                    If Not GalvaVik.DesignerUI.PageBuilder.PageUtils.IsWriteAllowed(ProjectFileName, force, prompt, "saved", False) Then
                        Return False
                    End If

                    Dim MsgText As String = "GalvaVik Designer has unset the read-only flag of project file " & ProjectFileName & " ."
                    StatusMessage.Show(StatusMessage.MessageLevel.Warning, MsgText, StatusMessage.MessagePriority.Normal, False)
                End If
                SharedUtils.WriteXmlFile(_ProjectFileName, Me.XMLDef)
                'get file content as string
                'strip the xmlns="" section
                'save the file as UTF-8 without BOM!
                Dim xmlContent As String = SharedUtils.GetFileContent(ProjectFileName)
                ' Nodes added through CreateAndAddNode have no namespace, so under the namespaced
                ' Project root they serialize with xmlns="". This text pass strips those
                ' attributes and reverses XmlEncodeValue. The reload after the write then puts
                ' every element into the project namespace and rebinds the cached group nodes to
                ' the new document.
                Dim tempStr As String = xmlContent.Replace("xmlns=""""", "")
                SharedUtils.WriteTextFile(ProjectFileName, XmlDecodeValue(tempStr), False, True, "UTF8") 'true is to append the CRLF at the end of the file

                'the model needs to be able to reload the datafiles in case the file was changed outside designer

                'now that changes are saved reload the project file.
                InitializeProject()


                Return True
            Else
                Return False
            End If
        End Function

		Private Function XmlDecodeValue(ByVal originalVal As String) As String
			Dim new_value As New Text.StringBuilder(originalVal)
			' This reverses XmlEncodeValue for the two entities it produces.
			new_value.Replace("&apos;", "'")
			new_value.Replace("&amp;", "&")

			Return new_value.ToString
		End Function

		Friend Function XmlEncodeValue(ByVal originalVal As String) As String
			' Text that already holds &amp; or &apos; is taken as encoded and returned unchanged.
			' Otherwise "&" is replaced before "'", so the "&" of each new &apos; is not encoded
			' again. Example: a'b&c becomes a&apos;b&amp;c.
			If originalVal.IndexOf("&apos;") >= 0 OrElse originalVal.IndexOf("&amp;") >= 0 Then
				Return (originalVal)
			Else
				Dim newVal As New Text.StringBuilder(originalVal)
				newVal.Replace("&", "&amp;")
				newVal.Replace("'", "&apos;")
				Return newVal.ToString
			End If
		End Function
    End Class
End Namespace
