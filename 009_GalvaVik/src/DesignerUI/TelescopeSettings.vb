' Holds the state of the code telescope tree: the chosen layer, the current magnification level,
' the selected file and any preset target. It also derives the related file paths from the
' selected file: code-behind, CBF xml, layout html and class file. Magnification state is a fixed
' list of five MagnificationLevelInfo entries plus an index into it. Entry 0 records the layer
' picked at the top level, and Layer, Level and AvailableMagnifications all read that entry.
' SetTreeSelection writes the clicked node into the current entry and then calls UpdateFilePath,
' which sets _filepath. Every path property is computed from _filepath. Zoom, ZoomIn and ZoomOut
' move the index through GotoLevel, which bounds it by the length of the current layer's
' magnification list. ShowHierarchy, ShowAll and IsTreeExpanded are Shared, so all instances see
' the same values.
Imports System.Globalization
Imports System.IO
Imports System.Management

Imports BaseClasses.Utils
Imports Genghis
Imports GalvaVik.Designer
Imports GalvaVik.Designer.Cdf
Imports GalvaVik.IMLGenerator
Imports GalvaVik.DesignerUI.TelescopeShared

Namespace DesignerUI

	''----------------------------------------------------------------------------------------------
	''---------------------------Start Code Design Telescope Code------------------------------------
	''----------------------------------------------------------------------------------------------
	Friend Class TelescopeSettings

#Region "Constants"

		Friend Const PAGE_CLASS_POSTFIX As String = " (Page Class)"

		''' <summary>
		''' Prepended to the top node's text by AddPrefixToTopNode; nothing checks for an existing
		''' prefix, so each call adds it again.
		''' </summary>
		Friend Const TOP_NODE_PREFIX As String = "..."

		''' <summary>
		''' Appended to the name of every layer root node that PopulateNTierLevel builds.
		''' </summary>
		Friend Const DOUBLE_CLICKABLE_NODE_POSTFIX As String = _
							 "..."

		' Image list indexes of the layer root nodes, the same the layer lenses give them.
		Friend Const Screen_Image_Index As Integer = 26
		Friend Const Code_Image_Index As Integer = 29
		Friend Const DataAccess_Image_Index As Integer = 27
		Friend Const StoredProcedure_Image_Index As Integer = 28

#End Region

#Region "Cached Variables"

		''' <summary>
		''' Starts True and is only read and written through UpdateWebBrowser; nothing else in this
		''' class consults it.
		''' </summary>
		Private _updateWebBrowser As Boolean = True

		''' <summary>
		''' Cleared by the constructor, ResetBuildPromptVariables and ClearCache; otherwise it
		''' changes only through BuildPromptDisplayed.
		''' </summary>
		Private _buildPromptDisplayed As Boolean
		'Flag to indicate whether to do a partial refresh when switching views
		Private _partialRefreshRequired As Boolean

		'Variables for presets

		Private _presetFilePath As String

		''' <summary>
		''' Along with the preset file path and control name, this is written only by
		''' PresetTelescopeTarget and blanked only by ClearPresets, so the three always change
		''' together and never hold Nothing after construction.
		''' </summary>
		Private _presetRecordName As String

		Private _presetControlName As String

		''' <summary>
		''' Depth the index had before the last Zoom, ZoomIn or ZoomOut; it is recorded even when
		''' the move itself is rejected.
		''' </summary>
		Private _previousMagnificationDepth As Int32

		''' <summary>
		''' The _applicationName variable holds the name of the currently opened application
		''' </summary>
		Private _applicationName As String

		''' <summary>
		''' IsTreeSelected variable holds the state of the tree, as having been selected already or not
		''' </summary>
		Private _isTreeSelected As Boolean = False

		''' <summary>
		''' The _tableName variable holds the name of the table for which Data Access or Business Layer files needs to be Shown/Edited
		''' </summary>
		Private _tableName As String

		''' <summary>
		''' The HashTable variable holds the most recently selected node at each level of the tree
		''' </summary>
		Private _previousSelectedNodeHashTable As Hashtable

		''' <summary>
		''' This variable holds the name of the constructor in case of right click in controls where a Constructor is selected
		''' </summary>
		Private _constructorNameForControls As String
#End Region

		''' <summary>
		''' _filepath must be cleared here because Reset does not touch it. ClearPresets makes the
		''' preset properties return empty strings instead of Nothing. The hashtable has to exist
		''' before SetSelectedNodeAtThisLevel or Zoom is called.
		''' </summary>
		Friend Sub New()
			_filepath = ""
			Reset()
			Me.ClearPresets()
			_partialRefreshRequired = False
			_buildPromptDisplayed = False
			_previousSelectedNodeHashTable = New Hashtable()
		End Sub

		''' <summary>
		''' Rebuilds the five level entries and returns to depth 0; the file path, presets and
		''' Shared flags are left as they are.
		''' </summary>
		Private Sub Reset()
			_name = ""

			' Exactly five entries are added, and the properties that index this list by
			' _magnificationIndex rely on it. The index must therefore stay between 0 and 4, even
			' though GotoLevel bounds it by the length of AvailableMagnifications rather than by
			' this list.
			_magnificationLevelInfo = New ArrayList(5)
			' Entry 0 is named after NTier and starts with the first layer as both text and value,
			' so Level and AvailableMagnifications resolve to that layer before the user picks
			' anything. Entries 1 to 4 start empty, with TreeSelectionType at the enum's default
			' value.
			_magnificationLevelInfo.Add _
            (New MagnificationLevelInfo(TelescopeLevels.NTier.ToString(), _
                                        Layers.First.ToString(), _
                                        Layers.First.ToString()))
			_magnificationLevelInfo.Add(New MagnificationLevelInfo("", "", ""))
			_magnificationLevelInfo.Add(New MagnificationLevelInfo("", "", ""))
			_magnificationLevelInfo.Add(New MagnificationLevelInfo("", "", ""))
			_magnificationLevelInfo.Add(New MagnificationLevelInfo("", "", ""))

			_magnificationIndex = 0
			_partialRefreshRequired = False
			_tableName = ""

		End Sub

		''' <summary>
		''' _filepath is assigned only by the constructor, ClearCache and UpdateFilePath, so this
		''' changes only when a tree selection is made or the cache is cleared.
		''' </summary>
		Friend ReadOnly Property Filepath() As String
			Get
				Return _filepath
			End Get

		End Property


		''' <summary>
		''' Returns "csharp" or "vb" for the two known languages and an empty string for any other
		''' value.
		''' </summary>
		Friend Function GetLanguageSelected() As String
			Dim codeLanguageString As String = ""
			Select Case AppInfoSettings.Current.GetCodeLanguageFromString
				Case CodeLanguage.CSharp
					codeLanguageString = "csharp"
				Case CodeLanguage.VB
					codeLanguageString = "vb"
			End Select
			Return codeLanguageString
		End Function

		'Gets the codepath for the passed filename. isPageClassCustomization parameter is used to ensure that when the
		'user is in the page customization view of a page, with page level customizations selected from relationships, when
		'the user wants to view the Coding file of this page, we will return the .VB/.CS page path, Not the Class path.
		Friend Function GetCodePathForFile(ByVal filePath As String, _
										    ByVal currentNode As TelescopeTreeNode _
												, Optional ByVal isPageClassCustomization As Boolean = False) As String
			Dim pathFile = ""
			pathFile = filePath
			' The comparison ignores case, so "csharp" matches; any other result, including an
			' empty string, takes the VB branch. For example, "C:\App\Orders.html" becomes
			' "C:\App\Orders.aspx.vb". Replace changes every occurrence of ".html", and it is
			' case-sensitive.
			If GetLanguageSelected.ToUpper(CultureInfo.InvariantCulture).Equals("CSHARP") Then
				pathFile = pathFile.Replace(".html", ".aspx.cs")
			Else
				pathFile = pathFile.Replace(".html", ".aspx.vb")
			End If

			Dim parentClassNode As TelescopeTreeNode = GetParentClassNode(currentNode)

			' The separate class file is used only when the node sits under a class node that is
			' not the page class, and the caller has not asked for page class customization. With
			' no class ancestor at all, the page code-behind path is kept.
			If Not IsNothing(parentClassNode) AndAlso parentClassNode.Type <> NodeTypes.PageClass _
			AndAlso Not isPageClassCustomization Then
				Dim classFilePath As String = ApplicationFunctions.GetClassFilePath(pathFile)
				pathFile = classFilePath
			End If

			Return pathFile
		End Function

		Friend Property UpdateWebBrowser() As Boolean
			Get
				Return _updateWebBrowser
			End Get
			Set(ByVal value As Boolean)
				_updateWebBrowser = value
			End Set
		End Property

		Friend Function AddPrefixToTopNode(ByRef tree As TreeView) As Boolean
			' Returns False when there is no tree or the tree has no visible top node; the ByRef
			' tree is never reassigned.
			If IsNothing(tree) OrElse IsNothing(tree.TopNode) Then
				Return False
			End If
			tree.TopNode.Text = TOP_NODE_PREFIX + tree.TopNode.Text
			Return True
		End Function

		Friend ReadOnly Property Filename() As String
			Get
				' Only a backslash counts as a separator, so a path using forward slashes is
				' returned whole. For example, "C:\App\Orders.html" gives "Orders.html", and an
				' empty path gives an empty string.
				Dim lastSlash As Int32 = _filepath.LastIndexOf("\")
				Dim shortName As String = _filepath
				If (lastSlash >= 0) Then
					shortName = _filepath.Substring(lastSlash + 1)
				End If
				Return shortName
			End Get
		End Property

		''' <summary>
		''' Matching ignores case, and Enum.Parse is given the matched enum name.
		''' Callers may pass the name in any case. Anything unmatched gives NodeTypes.Invalid.
		''' </summary>
		Friend Shared Function GetNodeType(ByVal typeInString As String) As NodeTypes
			Dim typeNames As String() = System.Enum.GetNames(GetType(NodeTypes))
			Dim i As Integer
			' Names are scanned in declaration order and the first case-insensitive match wins.
			' Enum.Parse receives the enum's own spelling, so the parse cannot fail on case.
			For i = 0 To typeNames.Length - 1 Step 1
				If StringUtils.InvariantUCase(typeNames(i)).Equals( _
				   StringUtils.InvariantUCase(typeInString)) Then
					Dim nodeType As NodeTypes = CType( _
						  System.Enum.Parse(GetType(NodeTypes), typeNames(i)), _
														  NodeTypes)
					Return nodeType
				End If
			Next
			Return NodeTypes.Invalid
		End Function

#Region "Framework"

		''' <summary>
		''' The version string comes straight from the shared framework check: "2.0" when it reports
		''' true, otherwise "1.1".
		''' </summary>
		Friend Function GetFrameWorkExtension() As String
			If isFrameWork20() Then
				Return "2.0"
			Else
				Return "1.1"
			End If
		End Function

		Friend Function isFrameWork20() As Boolean
			Return ApplicationFunctions.IsFrameWork20()
		End Function

#End Region


		Friend Function GetParser(ByVal parentClassNode As TelescopeTreeNode) As CodeParser
			Dim parser As CodeParser = Nothing
			' When the code-behind file is missing, the function exits with parser still Nothing,
			' so callers get Nothing.
			If Not File.Exists(CodeBehindFilepath()) Then
				Exit Function
			End If
			'CDF is needed on the page as the code parser leverages the cbf file to cache all the methods
			'on the page
			If Layer = TelescopeLevels.Layers_PresentationLayer Then

				'Get the component definitions
				Dim cdf As ComponentDefinition = PagePropertiesPageUtils.GetComponentDefinition(Filepath)
				' In the presentation layer parentClassNode must not be Nothing, since its Type is
				' read here. Page class nodes parse the page code-behind, while other class nodes
				' prefer the separate class file and fall back to the code-behind if it does not
				' exist.
				If parentClassNode.Type = NodeTypes.PageClass Then
					parser = CodeManager.GetParsedFile(CodeBehindFilepath, True)
				Else
					Dim classFilepath As String = ApplicationFunctions.GetClassFilePath(CodeBehindFilepath)
					If File.Exists(classFilepath) Then
						parser = CodeManager.GetParsedFile(classFilepath, True)
					Else
						parser = CodeManager.GetParsedFile(CodeBehindFilepath, True)
					End If

				End If
			Else
				parser = CodeManager.GetParsedFile(CodeBehindFilepath, True)
			End If
			Return parser
		End Function

		Friend ReadOnly Property CodeBehindFilepath() As String

			Get
				' An empty Filepath yields an empty path instead of a bare extension.
				If Filepath = "" Then Return ""

				Dim newExtension As String = ""
				' Names ending in .sql, or already ending in the language's extension, get nothing
				' appended; EndsWith here is case-sensitive. Any language other than C# or VB adds
				' no extension.
				Select Case AppInfoSettings.Current.GetCodeLanguageFromString
					Case CodeLanguage.CSharp
						If (Not Filename.EndsWith(".sql")) AndAlso (Not Filename.EndsWith(".cs")) Then
							newExtension = ".cs"
						End If
					Case CodeLanguage.VB
						If (Not Filename.EndsWith(".sql")) AndAlso (Not Filename.EndsWith(".vb")) Then
							newExtension = ".vb"
						End If
				End Select
				' In the presentation layer, in VB, "C:\App\Orders.html" becomes
				' "C:\App\Orders.aspx.vb". Other layers keep the path and only append the
				' extension.
				If Layer = TelescopeLevels.Layers_PresentationLayer Then
					Return Filepath.Replace(".html", ".aspx") + newExtension
				Else
					Return Filepath + newExtension
				End If
			End Get
		End Property

		Friend ReadOnly Property CBFFilepath() As String
			Get
				If Filepath = "" Then Return ""

				'Obtain CBF Filepath
				Dim cbfName As String = Filepath
				' Each Replace strips that text wherever it appears in the path, directory names
				' included. For example, "C:\App\Orders.aspx.vb" becomes "C:\App\Orders", and then
				' "C:\App\Orders.xml" once the extension is added.
				cbfName = cbfName.Replace(".html", "")
				cbfName = cbfName.Replace(".aspx", "")
				cbfName = cbfName.Replace(".ascx", "")
				cbfName = cbfName.Replace(".vb", "")
				cbfName = cbfName.Replace(".cs", "")
				cbfName = cbfName.Replace(".xml", "")
				If Not cbfName = "" Then cbfName += ".xml"
				' An empty string is returned both when there is no path and when the derived xml
				' file does not exist on disk, so callers cannot tell these cases apart.
				If Not File.Exists(cbfName) Then Return "" Else Return cbfName
			End Get
		End Property

		Friend ReadOnly Property LayoutFilepath() As String
			Get
				If Filepath = "" Then Return ""

				'Obtain Layout Filepath
				Dim layoutName As String = Filepath
				' Strips the same extensions as CBFFilepath and then looks for a .html file of the
				' same base name, returning an empty string if there is none.
				layoutName = layoutName.Replace(".html", "")
				layoutName = layoutName.Replace(".aspx", "")
				layoutName = layoutName.Replace(".ascx", "")
				layoutName = layoutName.Replace(".vb", "")
				layoutName = layoutName.Replace(".cs", "")
				layoutName = layoutName.Replace(".xml", "")
				If Not layoutName = "" Then layoutName += ".html"
				If Not File.Exists(layoutName) Then Return "" Else Return layoutName
			End Get
		End Property

		Friend ReadOnly Property CodeBehindFilename() As String
			Get
				' Uses the same extension rule as CodeBehindFilepath but applies it to the short
				' name, and never swaps .html for .aspx, whatever the layer.
				If Filename = "" Then Return ""

				Dim newExtension As String = ""
				Select Case AppInfoSettings.Current.GetCodeLanguageFromString
					Case CodeLanguage.CSharp
						If (Not Filename.EndsWith(".sql")) AndAlso (Not Filename.EndsWith(".cs")) Then
							newExtension = ".cs"
						End If
					Case CodeLanguage.VB
						If (Not Filename.EndsWith(".sql")) AndAlso (Not Filename.EndsWith(".vb")) Then
							newExtension = ".vb"
						End If
				End Select
				Return Filename + newExtension
			End Get

		End Property

		Friend Property BuildPromptDisplayed() As Boolean
			Get
				Return _buildPromptDisplayed
			End Get
			Set(ByVal value As Boolean)
				_buildPromptDisplayed = value
			End Set
		End Property

		''' <summary>
		''' Set True by PresetTelescopeTarget and cleared by Reset and ClearCache.
		''' </summary>
		Friend Property PartialRefreshRequired() As Boolean
			Get
				Return _partialRefreshRequired
			End Get
			Set(ByVal value As Boolean)
				_partialRefreshRequired = value
			End Set
		End Property

		Friend Sub ResetBuildPromptVariables()
			Me.BuildPromptDisplayed = False
		End Sub

		Friend Property IsVisible() As Boolean
			Get
			End Get
			Set(ByVal value As Boolean)
			End Set
		End Property

		Friend ReadOnly Property PresetFilePath() As String
			Get
				Return _presetFilePath
			End Get
		End Property

		Friend ReadOnly Property PresetRecordName() As String
			Get
				Return _presetRecordName
			End Get
		End Property

		Friend ReadOnly Property PresetControlName() As String
			Get
				Return _presetControlName
			End Get
		End Property

		Friend Sub ClearPresets()
			_presetFilePath = ""
			_presetRecordName = ""
			_presetControlName = ""
		End Sub

		Friend Function PresetTelescopeTarget(ByRef needToBuild As Boolean, _
														ByVal pagePath As String, _
									 Optional ByVal tableOrRecordControlName As String = "", _
										  Optional ByVal controlName As String = "") As Boolean

			' Derives the expected code-behind file for the page. For example, in VB
			' "C:\App\Orders.html" becomes "C:\App\Orders.aspx.vb", while "C:\App\Orders.xml"
			' becomes "C:\App\Orders.vb".
			Dim tmpPath As String = pagePath.Replace(".xml", "").Replace(".html", ".aspx").Replace(".vb", "").Replace(".cs", "")
			Select Case AppInfoSettings.Current.GetCodeLanguageFromString
				Case CodeLanguage.CSharp
					tmpPath += ".cs"
				Case CodeLanguage.VB
					tmpPath += ".vb"
			End Select
			' If that file is missing, the user is asked whether to build. Any answer but Yes
			' returns False and leaves the presets and needToBuild unchanged. Yes sets needToBuild
			' and still records the preset. needToBuild is never reset to False here, so callers
			' must initialise it.
			If Not File.Exists(tmpPath) Then
				Dim dr As DialogResult = MessageBox.Show( _
										 "The associated source code file cannot be modified or viewed until the application is built.  Build it now?", _
										 "Source Code Not Yet Built", _
										  MessageBoxButtons.YesNo, MessageBoxIcon.Question)
				If Not dr = System.Windows.Forms.DialogResult.Yes Then
					Return False
				End If
				needToBuild = True
			End If

			_partialRefreshRequired = True
			' The preset stores the page path exactly as passed in, not the derived code-behind
			' path.
			_presetFilePath = pagePath
			_presetRecordName = tableOrRecordControlName
			_presetControlName = controlName
			Return True
		End Function

		Friend Function GetParentControlNameFromCbf(ByVal cbf As GalvaVik.Designer.Cdf.ComponentDefinition, _
												 ByVal controlName As String) As String
			Dim parentControlNameFromCbf As String = ""
			' Returns an empty string when there is no cbf, when the cbf has no compositor for the
			' control, or when that compositor lacks an InsideControl attribute; otherwise it
			' returns that attribute's value.
			If Not IsNothing(cbf) AndAlso cbf.IsCompositorExisting(controlName) Then
				Dim componentAttrGroup As ComponentAttributeGroup = cbf.GetCompositor(controlName, False)
				If componentAttrGroup.IsAttributePresent("InsideControl") Then
					parentControlNameFromCbf = componentAttrGroup.GetAttribute("InsideControl", Nothing)
				Else
					parentControlNameFromCbf = ""
				End If
			End If
			Return parentControlNameFromCbf

		End Function

		''' <summary>
		''' True when the node or any of its ancestors is a PageClass node; the recursion goes as
		''' deep as the tree and returns False for Nothing.
		''' </summary>
		Friend Function CheckIfPageClassCustomization(ByVal currentNode As TelescopeTreeNode) As Boolean
			If IsNothing(currentNode) Then
				Return False
			End If

			If currentNode.Type = NodeTypes.PageClass Then
				Return True
			End If

			If Not IsNothing(currentNode.Parent) Then
				Return CheckIfPageClassCustomization(currentNode.Parent)
			End If

			Return False
		End Function

		Friend Function DoesCodeBehindExistButIsOutOfDate() As Boolean
			Dim outOfDate As Boolean = False
			If File.Exists(CodeBehindFilepath) Then
				' This is the design source path with its markup and xml extensions stripped, used
				' to find the .html or .xml file that drives generation.
				Dim refFilepath As String = Me.Filepath.Replace(".xml", "") _
					.Replace(".html", "").Replace(".aspx", "").Replace(".ascx", "")
				Dim codeBehindPath As String = CodeBehindFilepath
				' For an .html page, the generated .aspx or .ascx markup file is compared instead
				' of the code-behind. If neither exists, refFilepath keeps no extension and the
				' check below normally fails, giving False. For example, "C:\App\Orders.html" with
				' "Orders.aspx" present compares Orders.html against Orders.aspx.
				If File.Exists(refFilepath + ".html") Then
					If File.Exists(refFilepath + ".aspx") Then
						refFilepath += ".html"
						codeBehindPath = codeBehindPath.Replace(".aspx", "") _
							.Replace(".ascx", "").Replace(".cs", "").Replace(".vb", "") + ".aspx"
					ElseIf File.Exists(refFilepath + ".ascx") Then
						refFilepath += ".html"
						codeBehindPath = codeBehindPath.Replace(".aspx", "") _
							.Replace(".ascx", "").Replace(".cs", "").Replace(".vb", "") + ".ascx"
					End If

				ElseIf File.Exists(refFilepath + ".xml") Then
					refFilepath += ".xml"
				End If
				If File.Exists(refFilepath) AndAlso _
				   File.Exists(codeBehindPath) Then
					' Both dates first pass through UpdateDateIfInFuture, so future timestamps are
					' dealt with before the comparison.
					Dim refModified As DateTime = SharedUtils.UpdateDateIfInFuture(refFilepath)
					Dim codeBehindModified As DateTime = SharedUtils.UpdateDateIfInFuture(codeBehindPath)
					Dim cbfUpdateDate As DateTime = AppInfoSettings.Current.GetOptionDate( _
										"RegenerateFilesOlderThan", Nothing, DateTime.MinValue)

					' The file counts as out of date only when the source is newer than the
					' generated file and also newer than the RegenerateFilesOlderThan option. That
					' option defaults to DateTime.MinValue, so when it is unset only the first
					' test matters.
					If refModified > codeBehindModified AndAlso refModified > cbfUpdateDate Then
						outOfDate = True
					End If
				End If
			End If
			Return outOfDate
		End Function

		Friend ReadOnly Property Name() As String
			Get
				Return _name
			End Get
		End Property

		Friend ReadOnly Property Type() As NodeTypes
			Get
				Return _type
			End Get
		End Property

		Friend ReadOnly Property Layer() As TelescopeLevels
			Get
				' At depth 0 this reports NTier even if entry 0 already records a chosen layer.
				' Deeper, it maps entry 0's value, so every level below the top belongs to the
				' layer picked at depth 0.
				If _magnificationIndex = 0 Then
					'The most upper level (NTier)
					Return TelescopeLevels.NTier
				Else
					Dim info As MagnificationLevelInfo = DirectCast( _
										   _magnificationLevelInfo(0), _
										   MagnificationLevelInfo)
					Return TelescopeLevelFromString(info.TreeSelectionValue)
				End If
			End Get
		End Property

		Private _filepath As String
		Private _name As String
		Private _type As NodeTypes
		Private _magnificationLevelInfo As ArrayList
		''' <summary>
		''' These three flags are Shared, so toggling them through one instance changes what every
		''' instance reports.
		''' </summary>
		Private Shared _showHierarchy As Boolean = False
		Private Shared _showAll As Boolean = False
		Private Shared _isTreeExpanded As Boolean = False


		Friend Shared ReadOnly Property ShowHierarchy() As Boolean

			Get
				Return _showHierarchy
			End Get

		End Property

		Friend Shared ReadOnly Property ShowAll() As Boolean

			Get
				Return _showAll
			End Get

		End Property
		Friend Shared Property IsTreeExpanded() As Boolean
			Get
				Return _isTreeExpanded
			End Get
			Set(ByVal value As Boolean)
				_isTreeExpanded = value
			End Set
		End Property

		Friend Function ToggleHierarchy() As Boolean

			' The flag flips only at the deepest magnification of the current layer, where depth
			' equals the list count minus one; the function returns True whether or not it
			' flipped.
			If (Me.MagnificationDepth = Me.AvailableMagnifications.Count - 1) Then
				'Toggle value for Show Hierarchy option
				_showHierarchy = Not _showHierarchy
			End If
			Return True

		End Function

		Friend Function ToggleShowAll() As Boolean

			'Toggle value for Show All option
			_showAll = Not _showAll
			Return True

		End Function

		Friend Property PreviousMagnificationDepth() As Int32
			Get
				Return _previousMagnificationDepth

			End Get
			Set(ByVal value As Int32)
				_previousMagnificationDepth = value

			End Set
		End Property

		''' <summary>
		''' Unlike GotoLevel, this setter does no bounds check, so callers must keep the value
		''' between 0 and 4 or the indexed properties will fail.
		''' </summary>
		Friend Property MagnificationDepth() As Int32
			Get
				Return _magnificationIndex
			End Get
			Set(ByVal value As Int32)
				_magnificationIndex = value
			End Set
		End Property

		Friend Property Magnification() As String
			Get
				' After Reset, only entry 0 has a non-empty name, so this is empty at any depth
				' below the top.
				Dim info As MagnificationLevelInfo = DirectCast( _
									   _magnificationLevelInfo( _
									   _magnificationIndex), _
									   MagnificationLevelInfo)
				Return info.Name
			End Get
			Set(ByVal value As String)
			End Set
		End Property

		''' <summary>
		''' Joins the selection texts of the levels above the current one with " &gt; ", stopping
		''' early at the first empty text. For example, with texts "A", "B", "C" and depth 2 the
		''' result is "A &gt; B". If entry 1 is empty the result is "A", and at depth 0 it is always
		''' empty.
		''' </summary>
		Friend Sub GetBreadCrumbs(ByRef breadCrumbText As String)
			Dim i As Int32 = 0
			breadCrumbText = ""
			For Each info As MagnificationLevelInfo In _magnificationLevelInfo
				If i = _magnificationIndex Then
					Exit For
				End If

				If info.TreeSelectionText = "" Then
					Exit Sub
				End If

				If breadCrumbText <> "" Then
					breadCrumbText += " > "
				End If

				breadCrumbText += info.TreeSelectionText

				i += 1
			Next
		End Sub

		''' <summary>
		''' Unlike Reset, this keeps the level entries' recorded selections, the presets and the
		''' Shared flags. It clears the application name, the file, the table name, the remembered
		''' nodes and the depth. Assigning Nothing to the previous depth stores 0.
		''' </summary>
		Friend Sub ClearCache()
			'Reset used by file open dialog
			Me.ApplicationName = ""
			Me.BuildPromptDisplayed = False
			_filepath = ""
			_partialRefreshRequired = False 'Do a full refresh when switching WebBrowser views from CE telescope (if the user just built).
			_magnificationIndex = 0
			_constructorNameForControls = Nothing
			_name = ""
			_previousMagnificationDepth = Nothing
			_previousSelectedNodeHashTable = New Hashtable
			_tableName = ""

		End Sub

		Friend Property ApplicationName() As String
			Get
				Return _applicationName
			End Get
			Set(ByVal value As String)
				_applicationName = value
			End Set
		End Property

		Friend ReadOnly Property TreeSelectionText() As String
			Get
				' Reads the entry at the current depth, which is only meaningful after
				' SetTreeSelection has written it at that depth.
				Dim info As MagnificationLevelInfo = DirectCast( _
									   _magnificationLevelInfo( _
									   _magnificationIndex), _
									   MagnificationLevelInfo)
				Return info.TreeSelectionText
			End Get
		End Property

		''' <summary>
		''' TreeSelectionType will hold the Node Type of the tree Node clicked (or to be populated)
		''' in the TreeView
		''' </summary>
		''' <value></value>
		''' <returns></returns>
		''' <remarks></remarks>
		Friend ReadOnly Property TreeSelectionType() As NodeTypes
			Get
				Dim info As MagnificationLevelInfo = DirectCast( _
									   _magnificationLevelInfo( _
									   _magnificationIndex), _
									   MagnificationLevelInfo)
				Return info.TreeSelectionType
			End Get
		End Property

		''' <summary>
		''' TreeSelectionValue will hold the Node Value of the tree Node clicked (or to be populated)
		''' in the TreeView
		''' </summary>
		''' <value></value>
		''' <returns></returns>
		''' <remarks></remarks>
		Friend ReadOnly Property TreeSelectionValue() As String
			Get
				Dim info As MagnificationLevelInfo = _
				DirectCast(_magnificationLevelInfo(_magnificationIndex), MagnificationLevelInfo)
				Return info.TreeSelectionValue
			End Get
		End Property

		''' <summary>
		''' Getter/Setter for the IsTreeSelected variable
		''' </summary>
		''' <value>Boolean</value>
		''' <returns>Boolean</returns>
		''' <remarks></remarks>
		Friend Property IsTreeSelected() As Boolean
			Get
				Return _isTreeSelected
			End Get
			Set(ByVal value As Boolean)
				_isTreeSelected = value
			End Set
		End Property

		Friend Function NeedToBuildApplication() As Boolean
			Dim fileToCheck As String = ""


			' An empty Filepath makes File.Exists false in every branch, so the result is True.
			fileToCheck = Filepath

			If (Layer = TelescopeLevels.Layers_PresentationLayer) Then
				Dim newExtension As String = ""
				Select Case AppInfoSettings.Current.GetCodeLanguageFromString
					Case CodeLanguage.CSharp
						newExtension = ".cs"
					Case CodeLanguage.VB
						newExtension = ".vb"
				End Select
				' Presentation pages count as built when "<page>.aspx" plus the language extension
				' exists. For example, "C:\App\Orders.html" in C# checks "C:\App\Orders.aspx.cs".
				' Other layers check the selected file itself.
				If Not (File.Exists(fileToCheck.Replace(".html", ".aspx" + newExtension))) Then
					Return True
				Else
					Return False
				End If
			ElseIf (Layer = TelescopeLevels.Layers_DatabaseLayer) Then
				If Not (File.Exists(Filepath)) Then
					Return True
				Else
					Return False
				End If
			Else
				If Not (File.Exists(Filepath)) Then
					Return True
				Else
					Return False
				End If
			End If


		End Function

		''' <summary>
		''' TableName will hold the Name of the selected table on which we want to open the 
		''' Business Layer or Data Access Layer objects for e.g. Orders, Customers
		''' </summary>
		''' <value></value>
		''' <returns></returns>
		''' <remarks></remarks>
		Friend Property TableName() As String
			Get
				Return _tableName
			End Get
			Set(ByVal value As String)
				_tableName = value
			End Set
		End Property
#Region "Double-Click"

		''' <summary>
		''' Maps the clicked node to the file the telescope should open, and acts only at depth 1
		''' except in the final branch. At depth 1, node types not listed in a branch leave
		''' _filepath as it was.
		''' </summary>
		Private Sub UpdateFilePath(ByVal selectedNode As TelescopeTreeNode)

			If (IsNothing(selectedNode)) Then
				Exit Sub
			End If

			Dim nodeText As String = selectedNode.Text

			Dim nodeType As NodeTypes = selectedNode.Type

			Dim nodeValue As String = selectedNode.Value

			If (Layer = TelescopeLevels.Layers_PresentationLayer) Then
				If MagnificationDepth = 1 Then
					Dim newValue As String = nodeValue.ToUpper(CultureInfo.InvariantCulture)
					' The suffix test ignores case, but the replacement below works on the
					' original value.
					If newValue.EndsWith(".ASPX") Then
						'---------------------------------------
						_filepath = nodeValue.Replace(".aspx", ".html")
					End If
				End If
			ElseIf (Layer = TelescopeLevels.Layers_BusinessLayer) Then
				If MagnificationDepth = 1 Then
					' Only data access class nodes map to a file. Their parent node must exist,
					' because its text supplies the table name.
					If nodeType = NodeTypes.DATableClassWithPK OrElse _
					 nodeType = NodeTypes.DATableClassWithoutPK OrElse _
					 nodeType = NodeTypes.DARecordClassWithPK OrElse _
					 nodeType = NodeTypes.DARecordClassWithoutPK OrElse _
					 nodeType = NodeTypes.DAViewTableClassWithPK OrElse _
					 nodeType = NodeTypes.DAViewTableClassWithoutPK OrElse _
					 nodeType = NodeTypes.DAViewRecordClassWithPK OrElse _
					 nodeType = NodeTypes.DAViewRecordClassWithoutPK OrElse _
					 nodeType = NodeTypes.DAQueryTableClassWithPK OrElse _
					 nodeType = NodeTypes.DAQueryTableClassWithoutPK OrElse _
					 nodeType = NodeTypes.DAQueryRecordClassWithPK OrElse _
					 nodeType = NodeTypes.DAQueryRecordClassWithoutPK Then

						Dim newExtension As String = ""
						Select Case AppInfoSettings.Current.GetCodeLanguageFromString
							Case CodeLanguage.CSharp
								newExtension = ".cs"
							Case CodeLanguage.VB
								newExtension = ".vb"
						End Select
						'Sets the TableName from the parent Node (not child node as we don't want I.e Only Relationships)
						'But want all doubleClicks at Classes of Table, Record and Query levels to be done from Parent Node)
						TableName = selectedNode.Parent.Text
						Dim fullFilePath As String = ""
						Select Case nodeType
							Case NodeTypes.DATableClassWithPK, NodeTypes.DATableClassWithoutPK
								' Spaces and dots in the table name become underscores. For
								' example, parent text "Order Details" with a table class in VB
								' gives "<business layer path>\Order_DetailsTable.vb". Record,
								' view record and query record classes all map to the same
								' "Record" file.
								fullFilePath = ApplicationFunctions.GetBussinessLayerPath() _
									   + "\" + TableName.Replace(" ", "_").Replace(".", "_") _
									   + "Table" + newExtension
							Case NodeTypes.DARecordClassWithPK, NodeTypes.DARecordClassWithoutPK
								fullFilePath = ApplicationFunctions.GetBussinessLayerPath() _
									  + "\" + TableName.Replace(" ", "_").Replace(".", "_") _
									  + "Record" + newExtension
							Case NodeTypes.DAViewTableClassWithPK, NodeTypes.DAViewTableClassWithoutPK
								fullFilePath = ApplicationFunctions.GetBussinessLayerPath() _
									   + "\" + TableName.Replace(" ", "_").Replace(".", "_") _
									   + "View" + newExtension
							Case NodeTypes.DAViewRecordClassWithPK, NodeTypes.DAViewRecordClassWithoutPK
								fullFilePath = ApplicationFunctions.GetBussinessLayerPath() _
									   + "\" + TableName.Replace(" ", "_").Replace(".", "_") _
									   + "Record" + newExtension
							Case NodeTypes.DAQueryTableClassWithPK, NodeTypes.DAQueryTableClassWithoutPK
								fullFilePath = ApplicationFunctions.GetBussinessLayerPath() _
									   + "\" + TableName.Replace(" ", "_").Replace(".", "_") _
									   + "Query" + newExtension
							Case NodeTypes.DAQueryRecordClassWithPK, NodeTypes.DAQueryRecordClassWithoutPK
								fullFilePath = ApplicationFunctions.GetBussinessLayerPath() _
										   + "\" + TableName.Replace(" ", "_").Replace(".", "_") _
										   + "Record" + newExtension
						End Select
						' A computed path whose file is missing clears the selection to an empty
						' string rather than keeping the previous file.
						If File.Exists(fullFilePath) Then
							_filepath = fullFilePath
						Else
							_filepath = ""
						End If

					End If
				End If
			ElseIf (Layer = TelescopeLevels.Layers_DatabaseLayer) Then
				If (MagnificationDepth = 1) Then
					If nodeType = NodeTypes.DASqlTableClassWithoutPK OrElse _
							  nodeType = NodeTypes.DASqlTableClassWithPK OrElse _
							  nodeType = NodeTypes.DAQuerySqlTableClassWithoutPK OrElse _
							   nodeType = NodeTypes.DAQuerySqlTableClassWithPK OrElse _
							   nodeType = NodeTypes.DAViewSqlTableClassWithoutPK OrElse _
							   nodeType = NodeTypes.DAViewSqlTableClassWithPK Then
						'Sets the TableName from the parent Node 
						TableName = selectedNode.Parent.Text

						Dim fullQueryPath As String = ""
						' The file name comes from the naming policy, using the node's value
						' rather than the parent text stored in TableName.
						fullQueryPath = ApplicationFunctions.GetDataAccessPath() _
										 + "\" + GalvaVik.Designer.NamingPolicy.GetTableSqlAccessClassFileName(nodeValue, AppInfoSettings.Current.GetCodeLanguageFromString)
						If File.Exists(fullQueryPath) Then
							_filepath = fullQueryPath
						Else
							_filepath = ""
						End If
					End If
				End If
			Else
				'Layer = TelescopeLevels.Layers_StoredProcedureLayer 
				Dim storedProcedureFolderPath As String = SharedUtils.GetApplicationDirectory() + "\StoredProcedures"
				If Directory.Exists(storedProcedureFolderPath) Then
					If Directory.GetFiles(storedProcedureFolderPath).Length > 0 Then
						'Entering here implies that the application has some stored procedure(s)
						Dim files As String() = Directory.GetFiles(storedProcedureFolderPath)
						_filepath = CStr(files.GetValue(0))
					Else
						_filepath = ""
					End If
				Else
					_filepath = ""
				End If
			End If
		End Sub
#End Region

		Friend Function PopulateNTierLevel(ByVal tree As TreeView) As Boolean
			Dim newSelectedNode As TreeNode = Nothing
			Try
				' Layout stays suspended while the roots are rebuilt, and the Finally ensures it
				' resumes even if building a node throws.
				tree.SuspendLayout()
				tree.Nodes.Clear()
				' One root node is added per layer in Layers.All, each carrying its layer's enum
				' name as its value and the matching image index.
				For Each layerLevel As TelescopeLevels In Layers.All
					Dim layerDesc As String = ItemDescription(layerLevel)
					Dim layerName As String = ItemName(layerLevel)

					Dim newNode As TreeNode = Nothing
					Select Case layerName
						Case Presentation_Layer
							newNode = New TelescopeTreeNode( _
							   layerName & DOUBLE_CLICKABLE_NODE_POSTFIX, _
							   NodeTypes.PresentationLayer, _
							   layerLevel.ToString, _
							   Nothing)
							newNode.ImageIndex = Screen_Image_Index
							newNode.SelectedImageIndex = Screen_Image_Index
						Case Business_Layer
							newNode = New TelescopeTreeNode( _
							   layerName & DOUBLE_CLICKABLE_NODE_POSTFIX, _
							   NodeTypes.BusinessLayer, _
							   layerLevel.ToString, _
							   Nothing)
							newNode.ImageIndex = Code_Image_Index
							newNode.SelectedImageIndex = Code_Image_Index
						Case DataAccess_Layer
							newNode = New TelescopeTreeNode( _
							   layerName & DOUBLE_CLICKABLE_NODE_POSTFIX, _
							   NodeTypes.DataAccessLayer, _
							   layerLevel.ToString, _
							   Nothing)
							newNode.ImageIndex = DataAccess_Image_Index
							newNode.SelectedImageIndex = DataAccess_Image_Index
						Case StoredProcedure_Layer
							newNode = New TelescopeTreeNode( _
							   layerName & DOUBLE_CLICKABLE_NODE_POSTFIX, _
							   NodeTypes.StoredProceduresLayer, _
							   layerLevel.ToString, _
							   Nothing)
							newNode.ImageIndex = StoredProcedure_Image_Index
							newNode.SelectedImageIndex = StoredProcedure_Image_Index
					End Select

					tree.Nodes.Add(newNode)
					' The root whose layer name equals the current level's selection value is
					' reselected after the rebuild. When nothing matches, the tree is left with no
					' programmatic selection.
					If layerLevel.ToString = TreeSelectionValue Then
						newSelectedNode = newNode
					End If

				Next
			Finally
				tree.ResumeLayout()
			End Try
			If Not (IsNothing(newSelectedNode)) Then
				Try
					tree.SelectedNode = newSelectedNode
				Finally
				End Try
			End If

		End Function

		Friend Sub SetTreeSelection(ByVal selectedNode As TelescopeTreeNode)
			If (IsNothing(selectedNode)) Then
				Exit Sub
			End If

			Dim nodeText As String = selectedNode.Text

			Dim nodeType As NodeTypes = selectedNode.Type

			Dim nodeValue As String = selectedNode.Value

			' The selection is stored before UpdateFilePath runs. At depth 0 this writes entry 0,
			' whose value later drives Layer, Level and AvailableMagnifications once the user
			' zooms in.
			Dim info As MagnificationLevelInfo = DirectCast(_magnificationLevelInfo(_magnificationIndex), MagnificationLevelInfo)
			info.TreeSelectionText = nodeText
			info.TreeSelectionType = nodeType
			info.TreeSelectionValue = nodeValue
			UpdateFilePath(selectedNode)
			IsTreeSelected = True
		End Sub

		''' <summary>
		''' Walks up the parent hierarchy to find the first node that serves as a class.
		''' </summary>
		''' <param name="currentNode"></param>
		''' <returns></returns>
		''' <remarks></remarks>
		Friend Shared Function GetParentClassNode(ByVal currentNode As TelescopeTreeNode) As TelescopeTreeNode

			If (IsNothing(currentNode)) Then
				Return Nothing
			End If

			' The node itself is tested first, so a class node returns itself. If neither it nor
			' any ancestor has one of these types, the search ends at the root and returns
			' Nothing.
			If (currentNode.Type = NodeTypes.PageClass) OrElse _
			   (currentNode.Type = NodeTypes.TableControl) OrElse _
			   (currentNode.Type = NodeTypes.RecordControl) OrElse _
			   (currentNode.Type = NodeTypes.Table) OrElse _
			   (currentNode.Type = NodeTypes.Record) OrElse _
			   (currentNode.Type = NodeTypes.DATableClassWithPK) OrElse _
			   (currentNode.Type = NodeTypes.DATableClassWithoutPK) OrElse _
			   (currentNode.Type = NodeTypes.DARecordClassWithPK) OrElse _
			   (currentNode.Type = NodeTypes.DARecordClassWithoutPK) OrElse _
			   (currentNode.Type = NodeTypes.DASqlTableClassWithPK) OrElse _
			   (currentNode.Type = NodeTypes.DASqlTableClassWithoutPK) OrElse _
			   (currentNode.Type = NodeTypes.DAViewTableClassWithPK) OrElse _
			   (currentNode.Type = NodeTypes.DAViewTableClassWithoutPK) OrElse _
			   (currentNode.Type = NodeTypes.DAViewRecordClassWithPK) OrElse _
			   (currentNode.Type = NodeTypes.DAViewRecordClassWithoutPK) OrElse _
			   (currentNode.Type = NodeTypes.DAViewSqlTableClassWithPK) OrElse _
			   (currentNode.Type = NodeTypes.DAViewSqlTableClassWithoutPK) OrElse _
			   (currentNode.Type = NodeTypes.DAQueryTableClassWithPK) OrElse _
			   (currentNode.Type = NodeTypes.DAQueryTableClassWithoutPK) OrElse _
			   (currentNode.Type = NodeTypes.DAQueryRecordClassWithPK) OrElse _
			   (currentNode.Type = NodeTypes.DAQueryRecordClassWithoutPK) OrElse _
			   (currentNode.Type = NodeTypes.DAQuerySqlTableClassWithPK) OrElse _
			   (currentNode.Type = NodeTypes.DAQuerySqlTableClassWithoutPK) Then
				Return currentNode
			End If

			If (Not (IsNothing(currentNode.Parent))) Then
				Return GetParentClassNode(currentNode.Parent)
			End If

			Return Nothing

		End Function

		'' A place to hold the most recently selected node at each level
		'' When we pop the code screen, we return the most recently selected node at that level to be opened
		'' If 3-page view was last used at a given level, we need to switch back to it as soon as we open 
		'' something again at that level
		Friend Function GetPreviouslySelectedNodeAtThisLevel(ByVal level As Int32) As TelescopeTreeNode
			Try
				' A Hashtable returns Nothing for a missing key, so unknown levels give Nothing;
				' the Catch turns a failed cast into Nothing as well.
				Return DirectCast(Me._previousSelectedNodeHashTable(level), TelescopeTreeNode)
			Catch ex As Exception
				Return Nothing
			End Try
		End Function

		Friend Function SetSelectedNodeAtThisLevel(ByVal level As Int32, ByVal node As TelescopeTreeNode) As Boolean
			Try
				' An existing non-Nothing entry for the level is removed before Add, since Add
				' rejects a key already present. Any exception makes the method return False
				' instead of propagating.
				If Not IsNothing(Me._previousSelectedNodeHashTable(level)) Then 'If value exists - remove it
					Me._previousSelectedNodeHashTable.Remove(level)
				End If
				Me._previousSelectedNodeHashTable.Add(level, node)
				Return True
			Catch ex As Exception
				Return False
			End Try
		End Function

#Region "Zoom"

		Friend Property ConstructorNameForControls() As String
			Get
				Return _constructorNameForControls
			End Get
			Set(ByVal value As String)
				_constructorNameForControls = value
			End Set
		End Property

		''' <summary>
		''' Reads the layer from entry 0 rather than from Layer, so even at depth 0 this is the list
		''' for the layer last picked at the top.
		''' </summary>
		Friend ReadOnly Property AvailableMagnifications() As ArrayList
			Get
				'Get the Level of the Code Telescope indicated in the TreeView
				Dim info As MagnificationLevelInfo = DirectCast(_magnificationLevelInfo(0), MagnificationLevelInfo)
				Return Me.AvailableMagnifications(TelescopeLevelFromString(info.TreeSelectionValue))
			End Get
		End Property

		''' <summary>
		''' Unlike Layer, this never reports NTier merely because the depth is 0; it always maps
		''' entry 0's value.
		''' </summary>
		Friend ReadOnly Property Level() As TelescopeLevels
			Get
				'Get the Level of the Code Telescope indicated in the TreeView
				Dim info As MagnificationLevelInfo = DirectCast(_magnificationLevelInfo(0), MagnificationLevelInfo)
				Return TelescopeLevelFromString(info.TreeSelectionValue)
			End Get
		End Property

		Friend ReadOnly Property AvailableMagnifications(ByVal layer As TelescopeLevels) As ArrayList
			Get
				' Each layer has its own ordered list of magnifications. NTier has an empty list,
				' and any other value throws.
				Select Case layer
					Case TelescopeLevels.Layers_DatabaseLayer
						Return DataAccessMagnifications.All
					Case TelescopeLevels.Layers_PresentationLayer
						Return PresentationMagnifications.All
					Case TelescopeLevels.Layers_BusinessLayer
						Return BusinessMagnifications.All
					Case TelescopeLevels.Layers_StoredProcedureLayer
						Return StoredProcedureMagnifications.All
					Case TelescopeLevels.NTier
						Return New ArrayList
					Case Else
						Throw New Exception("Invalid Code Telescope magnification level.")
				End Select

			End Get
		End Property

		Friend Function Zoom(ByVal level As TelescopeLevels, _
				             Optional ByVal currentlySelectedNode As TelescopeTreeNode = Nothing) As Boolean
			' The previous depth and the node for the current depth are recorded before the move,
			' so they are updated even when the zoom fails.
			Dim currentDepth As Int32 = MagnificationDepth
			PreviousMagnificationDepth = currentDepth
			SetSelectedNodeAtThisLevel(MagnificationDepth, currentlySelectedNode)
			Dim available As ArrayList = Me.AvailableMagnifications
			' The target depth is the position of the level in the current layer's list. For
			' example, with list [A, B, C] at depth 0, Zoom(C) moves to depth 2 and returns True,
			' while Zoom(A) stays at 0 and returns False.
			Dim index As Int32 = available.IndexOf(level)
			If (index < 0) Then
				Return False
			End If

			'handle case where GotoLevel fails
			If (Not GotoLevel(index)) Then
				Return False
			End If

			'return whether we moved to a new level
			Return Not (currentDepth = MagnificationDepth)
		End Function

		Friend Function ZoomIn() As Boolean
			' Records the current depth before trying to move; GotoLevel rejects the move,
			' returning False, when the depth would go past the last magnification.
			_previousMagnificationDepth = _magnificationIndex
			Return GotoLevel(_magnificationIndex + 1)
		End Function

		Friend Function ZoomOut() As Boolean
			' Records the current depth before trying to move; GotoLevel rejects the move,
			' returning False, when the depth would drop below 0.
			_previousMagnificationDepth = _magnificationIndex
			Return GotoLevel(_magnificationIndex - 1)
		End Function

#End Region

#Region "Jump"

		Friend Function JumpToFile(ByVal fullPath As String) As Boolean
			Return False
		End Function

		Friend Function JumpToComponent(ByVal fullPath As String, ByVal controlName As String) As Boolean
			Return False
		End Function

		Friend Function JumpToTable(ByVal connectionName As String, ByVal tableName As String) As Boolean
			Return False
		End Function
#End Region

#Region "Building and Managing MagnificationLevels"
		''' <summary>
		''' This one index selects both the entry in _magnificationLevelInfo and the position in
		''' AvailableMagnifications.
		''' </summary>
		Private _magnificationIndex As Int32

		Private Function GotoLevel(ByVal level As Int32) As Boolean
			' The bound is the current layer's magnification count. When entry 0's value maps to
			' NTier that list is empty, so every move fails.
			If ((level < 0) OrElse (level >= Me.AvailableMagnifications.Count)) Then
				Return False
			End If
			_magnificationIndex = level
			Return True
		End Function

		Private ReadOnly Property SmallestMagnification() As MagnificationLevelInfo
			Get
				Return DirectCast(_magnificationLevelInfo(0), _
								  MagnificationLevelInfo)
			End Get
		End Property

		Private ReadOnly Property CurrentMagificationInfo() As MagnificationLevelInfo
			Get
				Return DirectCast(_magnificationLevelInfo(_magnificationIndex), _
								  MagnificationLevelInfo)
			End Get
		End Property

		''' <summary>
		''' One record per magnification level. Its name is fixed at construction, while the
		''' selection text, type and value are overwritten by SetTreeSelection each time a node at
		''' that depth is clicked.
		''' </summary>
		Private Class MagnificationLevelInfo
			Friend ReadOnly Property Name() As String
				Get
					Return _name
				End Get
			End Property

			Friend Property TreeSelectionText() As String
				Get
					Return _treeSelectionText
				End Get
				Set(ByVal value As String)
					_treeSelectionText = value
				End Set
			End Property

			Friend Property TreeSelectionType() As NodeTypes
				Get
					Return _treeSelectionType
				End Get
				Set(ByVal value As NodeTypes)
					_treeSelectionType = value
				End Set
			End Property

			Friend Property TreeSelectionValue() As String
				Get
					Return _treeSelectionValue
				End Get
				Set(ByVal value As String)
					_treeSelectionValue = value
				End Set
			End Property

			Private _name As String
			Private _treeSelectionText As String
			Private _treeSelectionType As NodeTypes
			Private _treeSelectionValue As String

			''' <summary>
			''' The type is not among the constructor's parameters, so it keeps the enum's default
			''' value until SetTreeSelection assigns one.
			''' </summary>
			Friend Sub New(ByVal name As String, _
						   ByVal treeSelectionText As String, _
						   ByVal treeSelectionValue As String)
				_name = name
				_treeSelectionText = treeSelectionText
				_treeSelectionValue = treeSelectionValue
			End Sub

		End Class


#End Region
	End Class

End Namespace
