' Builds and refreshes the generated-application part of the designer's code tree. It holds one
' node per layer (presentation, business, data access, controllers) plus stored procedures and
' base classes, and each node's Tag is the folder it mirrors. RefreshGeneratedApplicationNode
' creates any missing layer node once, keeps it in the partial class's fields, orders it among its
' siblings and then calls each layer's refresh. The presentation and controllers refreshes follow
' one pattern: SetSubtreeDirty marks the subtree, the scan of the folders re-adds or keeps nodes
' through AddNodeToCodeTree, and Prune then runs over what remains. Language-dependent icons use
' index 7 for VB, 8 for C# and 10 otherwise.
Imports System.Xml.XPath
Imports System.Management
Imports System.Web.UI
Imports System.Resources
Imports System.IO
Imports System.Security
Imports System.Security.Cryptography
Imports System.ComponentModel
Imports System.Configuration
Imports System.Web
Imports GalvaVik.Logging
Imports GalvaVik.BusinessTranslationLayerUtils
Imports GalvaVik.Designer
Imports GalvaVik.Internal
Imports GalvaVik.DesignerUI
Imports GalvaVik.DesignerUI.Treebar
Imports GalvaVik.DesignerUI.Main
Imports GalvaVik.Cdf
Imports GalvaVik.Databases
Imports GalvaVik.DataDictionary.Experimental
Imports GalvaVik.DataDictionary
Imports GalvaVik.PageSystem
Imports GalvaVik.Build.BuildFunctions

Imports ActiproSoftware.WinUICore
Imports ActiproSoftware.SyntaxEditor
Imports ActiproSoftware.Agnostic

Imports BaseClasses
Imports BaseClasses.Utils
Imports BaseClasses.Utils.StringUtils
Imports BaseClasses.Configuration
Imports BaseClasses.Data
Imports BaseClasses.Data.SqlSupport

Imports ComponentFactory.Krypton.Navigator
Imports ComponentFactory.Krypton.Toolkit
Imports GalvaVik.DesignerUI.DockingForms
Imports System.Windows.Forms.ComponentModel.Com2Interop
Imports GalvaVik.DesignerUI.DockingForms.KryptonDockableWorkspace
Imports GalvaVik.Designer.CloudIntellisense
Imports ComponentFactory.Krypton.Workspace

Namespace DesignerUI
	Partial Friend Class DesignerTreeView
		Inherits KryptonNavigator

		''' <summary>
		''' Entry point for the whole generated-application branch. Each layer node is created only
		''' while its field is Nothing, so repeated calls reuse the same nodes and only update their
		''' icons. The layer refreshes run only after every node exists and sits in its place.
		''' </summary>
		Friend Sub RefreshGeneratedApplicationNode()

			Try
				' The cursor is saved here and restored once all refreshes are done.
				Dim currentCursor As Cursor = Cursor.Current
				Dim projectType As Designer.SharedUtils.ApplicationProjectType = AppInfoSettings.Current.GetAppType()
				' Cleared at the start, so the request for a forced refresh of the pages tree
				' counts as served by this pass.
				_forceRefreshPagesTree = False

				Dim name As String

				If IsNothing(_presentationLayerNode) Then
					' The presentation layer maps to the application directory itself; the page
					' scans below start from this Tag.
					_presentationLayerNode = AddNodeToCodeTree(GeneratedApplicationNode, _presentationLayerNodeName, 6, 6, DesignerTreeNode.TreeNodeType.Generic, DesignerTreeNode.TreeNodeStatusType.Active, False)
					_presentationLayerNode.Tag = ApplicationDirectory
				End If

				If IsNothing(_businessLayerNode) Then
					' The icon follows the code language: 7 for VB, 8 for C#, and 10 for any other
					' value.
					If AppInfoSettings.Current.GetCodeLanguageFromString = System.Management.CodeLanguage.VB Then
						_businessLayerNode = AddNodeToCodeTree(GeneratedApplicationNode, _businessLayerNodeName, 7, 7, DesignerTreeNode.TreeNodeType.Generic, DesignerTreeNode.TreeNodeStatusType.Active, False)
					ElseIf AppInfoSettings.Current.GetCodeLanguageFromString = System.Management.CodeLanguage.CSharp Then
						_businessLayerNode = AddNodeToCodeTree(GeneratedApplicationNode, _businessLayerNodeName, 8, 8, DesignerTreeNode.TreeNodeType.Generic, DesignerTreeNode.TreeNodeStatusType.Active, False)
					Else
						_businessLayerNode = AddNodeToCodeTree(GeneratedApplicationNode, _businessLayerNodeName, 10, 10, DesignerTreeNode.TreeNodeType.Generic, DesignerTreeNode.TreeNodeStatusType.Active, False)
					End If

					name = ""
					' In a WebSite project the layer folders live under App_Code. For example,
					' ApplicationDirectory "C:\Apps\Shop" gives "C:\Apps\Shop\App_Code\Business
					' Layer"; any other project type gives "C:\Apps\Shop\Business Layer".
					If projectType = SharedUtils.ApplicationProjectType.WebSite Then
						_businessLayerNode.Tag = ApplicationDirectory & "\App_Code\Business Layer"
					Else
						_businessLayerNode.Tag = ApplicationDirectory & "\Business Layer"
					End If

					'Manually moving business layer below presentation layer
					If Not IsNothing(_presentationLayerNode) Then
						' Remove followed by Insert at the presentation node's index + 1 puts the
						' business layer directly after it in codeTree's top-level list, whatever
						' order AddNodeToCodeTree gave.
						codeTree.Nodes.Remove(_businessLayerNode)
						codeTree.Nodes.Insert(codeTree.Nodes.IndexOf(_presentationLayerNode) + 1, _businessLayerNode)
					End If

				ElseIf Not IsNothing(AppInfoSettings.Current) Then
					' On later calls the node already exists, so only its icon is updated, in case
					' the project's code language has changed since the node was made.
					If AppInfoSettings.Current.GetCodeLanguageFromString = System.Management.CodeLanguage.VB Then
						_businessLayerNode.ImageIndex = 7
						_businessLayerNode.SelectedImageIndex = 7
					ElseIf AppInfoSettings.Current.GetCodeLanguageFromString = System.Management.CodeLanguage.CSharp Then
						_businessLayerNode.ImageIndex = 8
						_businessLayerNode.SelectedImageIndex = 8
					Else
						_businessLayerNode.ImageIndex = 10
						_businessLayerNode.SelectedImageIndex = 10
					End If
				End If

				If IsNothing(_dataAccessLayerNode) Then
					If AppInfoSettings.Current.GetCodeLanguageFromString = System.Management.CodeLanguage.VB Then
						_dataAccessLayerNode = AddNodeToCodeTree(GeneratedApplicationNode, _dataAccessLayerNodeName, 7, 7, DesignerTreeNode.TreeNodeType.Generic, DesignerTreeNode.TreeNodeStatusType.Active, False)
					ElseIf AppInfoSettings.Current.GetCodeLanguageFromString = System.Management.CodeLanguage.CSharp Then
						_dataAccessLayerNode = AddNodeToCodeTree(GeneratedApplicationNode, _dataAccessLayerNodeName, 8, 8, DesignerTreeNode.TreeNodeType.Generic, DesignerTreeNode.TreeNodeStatusType.Active, False)
					Else
						_dataAccessLayerNode = AddNodeToCodeTree(GeneratedApplicationNode, _dataAccessLayerNodeName, 10, 10, DesignerTreeNode.TreeNodeType.Generic, DesignerTreeNode.TreeNodeStatusType.Active, False)
					End If

					If projectType = SharedUtils.ApplicationProjectType.WebSite Then
						_dataAccessLayerNode.Tag = ApplicationDirectory & "\App_Code\Data Access Layer"
					Else
						_dataAccessLayerNode.Tag = ApplicationDirectory & "\Data Access Layer"
					End If

					'Manually moving data access layer below business layer
					If Not IsNothing(_businessLayerNode) Then
						' The data access node goes right after the business node. If that node is
						' missing, it goes right after the presentation node, which keeps the
						' three layers in sequence.
						codeTree.Nodes.Remove(_dataAccessLayerNode)
						codeTree.Nodes.Insert(codeTree.Nodes.IndexOf(_businessLayerNode) + 1, _dataAccessLayerNode)
					Else
						codeTree.Nodes.Remove(_dataAccessLayerNode)
						codeTree.Nodes.Insert(codeTree.Nodes.IndexOf(_presentationLayerNode) + 1, _dataAccessLayerNode)
					End If

				ElseIf Not IsNothing(AppInfoSettings.Current) Then
					If AppInfoSettings.Current.GetCodeLanguageFromString = System.Management.CodeLanguage.VB Then
						_dataAccessLayerNode.ImageIndex = 7
						_dataAccessLayerNode.SelectedImageIndex = 7
					ElseIf AppInfoSettings.Current.GetCodeLanguageFromString = System.Management.CodeLanguage.CSharp Then
						_dataAccessLayerNode.ImageIndex = 8
						_dataAccessLayerNode.SelectedImageIndex = 8
					Else
						_dataAccessLayerNode.ImageIndex = 10
						_dataAccessLayerNode.SelectedImageIndex = 10
					End If
				End If

				If IsNothing(_databaseLayerNode) Then
					' The stored procedures node has a fixed name and icon 9, independent of the
					' code language.
					_databaseLayerNode = AddNodeToCodeTree(GeneratedApplicationNode, "Stored Procedures", 9, 9, DesignerTreeNode.TreeNodeType.Generic, DesignerTreeNode.TreeNodeStatusType.Active, False)
					_databaseLayerNode.Tag = ApplicationDirectory & "\StoredProcedures"

					If Not IsNothing(_dataAccessLayerNode) Then
						' Unlike the layer nodes, this node is moved into dbTree's collection, not
						' codeTree's.
						dbTree.Nodes.Remove(_databaseLayerNode)
						' Second place, or last when the tree holds fewer nodes (Mono's Insert refuses an index past the end).
						dbTree.Nodes.Insert(Math.Min(1, dbTree.Nodes.Count), _databaseLayerNode)
					End If
				End If

				If IsNothing(_baseClassFilesNode) Then
					_baseClassFilesNode = AddNodeToCodeTree(GeneratedApplicationNode, "Base Classes", 5, 5, DesignerTreeNode.TreeNodeType.Generic, DesignerTreeNode.TreeNodeStatusType.Active, False)
					' The Tag set here is overwritten at the end of this method, which points the
					' node at the VB and then the C# base-class folder.
					_baseClassFilesNode.Tag = Designer.CommonUtils.GetBaseClassesPath("", "")
				End If

				' The controllers node is created only when RESTful services are enabled. When
				' they are disabled, RefreshControllersNode below removes an existing node and
				' clears the field.
				If BaseClasses.Configuration.ApplicationSettings.Current.RestfulEnabled = True Then

					If IsNothing(_controllersNode) Then
						If AppInfoSettings.Current.GetCodeLanguageFromString = System.Management.CodeLanguage.VB Then
							_controllersNode = AddNodeToCodeTree(GeneratedApplicationNode, _controllersNodeName, 7, 7, DesignerTreeNode.TreeNodeType.Generic, DesignerTreeNode.TreeNodeStatusType.Active, False)
						ElseIf AppInfoSettings.Current.GetCodeLanguageFromString = System.Management.CodeLanguage.CSharp Then
							_controllersNode = AddNodeToCodeTree(GeneratedApplicationNode, _controllersNodeName, 8, 8, DesignerTreeNode.TreeNodeType.Generic, DesignerTreeNode.TreeNodeStatusType.Active, False)
						Else
							_controllersNode = AddNodeToCodeTree(GeneratedApplicationNode, _controllersNodeName, 10, 10, DesignerTreeNode.TreeNodeType.Generic, DesignerTreeNode.TreeNodeStatusType.Active, False)
						End If

						name = ""
						If projectType = SharedUtils.ApplicationProjectType.WebSite Then
							_controllersNode.Tag = ApplicationDirectory & "\App_Code\Controllers"
						Else
							_controllersNode.Tag = ApplicationDirectory & "\Controllers"
						End If

						'Manually moving controllers node below data access layer
						If Not IsNothing(_dataAccessLayerNode) Then
							' Placed right after the data access node, so the order reads
							' presentation, business, data access, controllers.
							codeTree.Nodes.Remove(_controllersNode)
							codeTree.Nodes.Insert(codeTree.Nodes.IndexOf(_dataAccessLayerNode) + 1, _controllersNode)
						End If

					ElseIf Not IsNothing(AppInfoSettings.Current) Then
						If AppInfoSettings.Current.GetCodeLanguageFromString = System.Management.CodeLanguage.VB Then
							_controllersNode.ImageIndex = 7
							_controllersNode.SelectedImageIndex = 7
						ElseIf AppInfoSettings.Current.GetCodeLanguageFromString = System.Management.CodeLanguage.CSharp Then
							_controllersNode.ImageIndex = 8
							_controllersNode.SelectedImageIndex = 8
						Else
							_controllersNode.ImageIndex = 10
							_controllersNode.SelectedImageIndex = 10
						End If
					End If
				End If

				' The layer refreshes run in tree order. The business, database and controllers
				' refreshes pass True for their second argument; for RefreshControllersNode that
				' is refreshOnlyIfExpanded.
				Me.RefreshPresentationLayerNode(PresentationLayerNode)
				Me.RefreshBusinessLayerNode(BusinessLayerNode, True)
				Me.RefreshDataAccessLayerNode(DataAccessLayerNode)
				Me.RefreshDatabaseLayerNode(DatabaseLayerNode, True)
				Me.RefreshControllersNode(ControllersNode, True)

				'VB base classes
				_baseClassFilesNode.Tag = Designer.CommonUtils.GetBaseClassesPath("", "")
				' The same base-class node is refreshed twice, first against the VB base-class
				' path and then against the C# one, so files from both folders are gathered under
				' it. The C# path remains as its Tag afterwards.
				RefreshBaseClassFilesNode(BaseClassFilesNode)

				'CS base classes
				_baseClassFilesNode.Tag = Designer.CommonUtils.GetBaseClassesCSPath("", "")
				RefreshBaseClassFilesNode(BaseClassFilesNode)

				Cursor.Current = currentCursor

			Catch ex As Exception
				' Any failure while building the branch is reported through StatusMessage as an
				' internal error instead of propagating to the caller.
				StatusMessage.Show(StatusMessage.MessageLevel.InternalError, ex.Message, StatusMessage.MessagePriority.Normal, True)
			End Try
		End Sub

		''' <summary>
		''' Refreshes the presentation subtree by mark and sweep: everything is marked dirty, the
		''' two scans re-add or keep the current pages, and Prune then runs over the subtree.
		''' </summary>
		Private Sub RefreshPresentationLayerNode(ByVal parentNode As DesignerTreeNode)
			SetSubtreeDirty(parentNode)

			''Layout
			RefreshLayoutPages(parentNode)

			''App-- refresh top-level pages (aspx, ascx files)
			RefreshGeneratedPages(parentNode)

			If Not IsNothing(parentNode) Then
				Prune(parentNode, False)
			End If

			'' set page icons as applicable
			UpdateStartPageNode()
			UpdateDefaultMasterPageNode()
			Me.SetDefaultMenuImage(Designer.Cdf.Constants.DeviceSizeEnum.Small)
			Me.SetDefaultMenuImage(Designer.Cdf.Constants.DeviceSizeEnum.Large)
		End Sub

		''' <summary>
		''' Mirrors the page folders below parentNode's folder: a Folder node for each folder that is
		''' no reserved application folder (bin, BaseClasses, the layers...), and in it a page node
		''' for each layout (component definition .xml). A folder without pages stays dirty, so the
		''' prune after the refresh removes it.
		''' </summary>
		Private Sub RefreshLayoutPages(ByVal parentNode As DesignerTreeNode)
			If IsNothing(parentNode) OrElse Not TypeOf parentNode.Tag Is String OrElse Not Directory.Exists(CStr(parentNode.Tag)) Then
				Return
			End If
			' Each subfolder is handled depth-first: its own subfolders are scanned before this
			' folder's layout files are added.
			For Each folder As String In Directory.GetDirectories(CStr(parentNode.Tag))
				' Reserved folders such as the layer and base-class folders are skipped, so they
				' never appear as page folders.
				If ApplicationFunctions.IsReservedApplicationFolder(Path.GetFileName(folder)) Then Continue For
				Dim folderNode As DesignerTreeNode = AddNodeToCodeTree(parentNode, Path.GetFileName(folder), 5, 5, DesignerTreeNode.TreeNodeType.Folder, DesignerTreeNode.TreeNodeStatusType.Active, False)
				folderNode.Tag = folder
				RefreshLayoutPages(folderNode)
				For Each layoutFile As String In Directory.GetFiles(folder, "*.xml")
					If Designer.Cdf.ComponentDefinition.IsFileOK(New FileInfo(layoutFile)) Then
						' The layout's generated file (for example the .aspx) names the node, and
						' the layout path becomes its CBFFile. Layouts that fail
						' ComponentDefinition.IsFileOK get no node.
						AddPageNode(folderNode, FileManager.GetGenFilePath(layoutFile), layoutFile)
					End If
				Next
				' The folder starts dirty, and any child that is not dirty clears the flag. For
				' example, a folder holding only an empty subfolder keeps every child dirty, so
				' the folder stays dirty too.
				folderNode.IsDirty = True
				' Each child is cast to PrunableTreeNode, so every node under a folder must be of
				' that type.
				For Each child As PrunableTreeNode In folderNode.Nodes
					If Not child.IsDirty Then folderNode.IsDirty = False
				Next
			Next
		End Sub

		''' <summary>
		''' Adds the pages at the top of parentNode's folder by their generated files (.aspx, .ascx);
		''' a page whose layout (.xml) stands beside it carries that layout as its CBFFile.
		''' </summary>
		Private Sub RefreshGeneratedPages(ByVal parentNode As DesignerTreeNode)
			If IsNothing(parentNode) OrElse Not TypeOf parentNode.Tag Is String OrElse Not Directory.Exists(CStr(parentNode.Tag)) Then
				Return
			End If
			' Only files directly in the folder are scanned, not subfolders; those are covered by
			' RefreshLayoutPages.
			For Each pageFile As String In Directory.GetFiles(CStr(parentNode.Tag))
				' The extension is lowercased, so "HOME.ASPX" matches as well. Files ending in
				' .master are not matched here, so master pages come only from layouts.
				Dim extension As String = Path.GetExtension(pageFile).ToLowerInvariant()
				If extension = ".aspx" OrElse extension = ".ascx" Then
					' The layout is looked for beside the page under the same base name:
					' "Home.aspx" looks for "Home.xml". If no such file exists, the page gets a
					' Nothing CBFFile and the desktop icon.
					Dim layoutFile As String = Path.ChangeExtension(pageFile, ".xml")
					AddPageNode(parentNode, pageFile, If(File.Exists(layoutFile), layoutFile, Nothing))
				End If
			Next
		End Sub

		''' <summary>
		''' Adds (or keeps) the node of one page, named after its generated file: Home.aspx is a
		''' page, Menu.ascx a user control, Site.master a master page. Its Tag is the generated
		''' file's path; mobile layouts get the mobile icons.
		''' </summary>
		Private Sub AddPageNode(ByVal folderNode As DesignerTreeNode, ByVal pageFile As String, ByVal layoutFile As String)
			' RefreshLayoutPages may pass a Nothing generated path, and such a layout gets no
			' node.
			If IsNothing(pageFile) Then Return
			' A page counts as mobile only when it has a layout whose master-page device size is
			' Small. Pages without a layout always get the desktop icons.
			Dim mobile As Boolean = Not IsNothing(layoutFile) AndAlso PageBuilder.PageUtils.GetMasterPageDeviceSize(layoutFile, True) = Designer.Cdf.Constants.DeviceSizeEnum.Small
			Dim nodeType As DesignerTreeNode.TreeNodeType = DesignerTreeNode.TreeNodeType.Aspx
			' Icons: .aspx uses 11 (mobile 34), .ascx uses 15 (mobile 36), and .master keeps the
			' .aspx icons but gets the Master node type.
			Dim image As Integer = If(mobile, 34, 11)
			Select Case Path.GetExtension(pageFile).ToLowerInvariant()
				Case ".ascx"
					nodeType = DesignerTreeNode.TreeNodeType.Ascx
					image = If(mobile, 36, 15)
				Case ".master"
					nodeType = DesignerTreeNode.TreeNodeType.Master
			End Select
			Dim pageNode As DesignerTreeNode = AddNodeToCodeTree(folderNode, Path.GetFileName(pageFile), image, image, nodeType, DesignerTreeNode.TreeNodeStatusType.Active, False)
			pageNode.Tag = pageFile
			pageNode.CBFFile = layoutFile
			' The page's code-behind (Home.aspx.vb or .cs) stands under it, shown in the page class tab.
			Dim codeBehind As String = TabInterface.getCodePathForPageTabPage(pageFile)
			If File.Exists(codeBehind) Then
				' The language of the code-behind is taken from its own suffix rather than the
				' project setting, so ".cs" gets icon 18 and the C# type, and anything else gets
				' 17 and the VB type.
				Dim csharp As Boolean = codeBehind.EndsWith(".cs")
				AddNodeToCodeTree(pageNode, Path.GetFileName(codeBehind), If(csharp, 18, 17), If(csharp, 18, 17), If(csharp, DesignerTreeNode.TreeNodeType.CSharpCodeBehind, DesignerTreeNode.TreeNodeType.VisualBasicCodeBehind), DesignerTreeNode.TreeNodeStatusType.Active, False).Tag = codeBehind
			End If
		End Sub

		''' <summary>
		''' Walks the tree depth-first and, under each leaf node whose text ends in .aspx or .ascx,
		''' adds a node for the page's ".Controls" code file when that file exists.
		''' </summary>
		Private Sub RefreshFromConvertingPageType(ByVal parentNode As System.Windows.Forms.TreeNode)
			Dim i As Int32
			Dim currentPageNode As System.Windows.Forms.TreeNode
			' The count is taken once. The loop adds nodes only under the children, never to
			' parentNode itself, so the count stays valid.
			Dim numberChildren As Int32 = parentNode.Nodes.Count

			For i = 0 To numberChildren - 1
				currentPageNode = parentNode.Nodes(i)
				If currentPageNode.Nodes.Count > 0 Then
					RefreshFromConvertingPageType(currentPageNode)
				End If
				' Only leaf pages are handled, so a page that already has a child (such as a
				' code-behind added by AddPageNode or by an earlier call) gets nothing new, and
				' repeated calls add no duplicates.
				If (currentPageNode.Nodes.Count = 0) Then
					If (currentPageNode.Text.EndsWith(".ascx")) Or (currentPageNode.Text.EndsWith(".aspx")) Then
						Dim csExtension As String = ""
						If GalvaVik.Designer.ApplicationFunctions.GetApplicationCodeLanguage() = System.Management.CodeLanguage.CSharp Then
							csExtension = ".cs"
						Else
							csExtension = ".vb"
						End If

						' The file path is derived from the node's Tag: "C:\App\Home.aspx" becomes
						' "C:\App\Home.Controls.vb" in a VB application or
						' "C:\App\Home.Controls.cs" in a C# one.
						Dim fileLoc As String = currentPageNode.Tag.ToString()
						If currentPageNode.Text.ToLower.EndsWith(".ascx") Then
							fileLoc = fileLoc.Replace(".ascx", ".Controls" + csExtension)
						Else
							fileLoc = fileLoc.Replace(".aspx", ".Controls" + csExtension)
						End If
						' The node text is the part after the last backslash, here
						' "Home.Controls.vb".
						Dim justFileName As String = fileLoc.Substring(fileLoc.LastIndexOf("\") + 1)
						If System.IO.File.Exists(fileLoc) Then
							Dim newNode As DesignerTreeNode
							If AppInfoSettings.Current.GetCodeLanguageFromString = System.Management.CodeLanguage.VB Then
								newNode = AddNodeToCodeTree(DirectCast(currentPageNode, DesignerTreeNode), justFileName, 17, 17, DesignerTreeNode.TreeNodeType.VisualBasicCodeBehind, DesignerTreeNode.TreeNodeStatusType.Active, False)
							Else
								newNode = AddNodeToCodeTree(DirectCast(currentPageNode, DesignerTreeNode), justFileName, 18, 18, DesignerTreeNode.TreeNodeType.CSharpCodeBehind, DesignerTreeNode.TreeNodeStatusType.Active, False)
							End If
							newNode.Tag = fileLoc
						End If

					End If
				End If
			Next
		End Sub

		''' <summary>
		''' This property is used to send a delegate to IsxEditor using reflection.
		''' DO NOT remove it or rename it.
		''' </summary>
		Friend ReadOnly Property RefreshPresentationLayerNodeAddress() As RefreshPresentationLayerNodeDelegate
			Get
				' AddressOf binds the overload whose signature matches the delegate type, not the
				' parameterless overload below.
				Return AddressOf RefreshPresentationLayerNode
			End Get
		End Property

		''' <summary>
		''' Parameterless overload for callers outside the tree. It does nothing until
		''' RefreshGeneratedApplicationNode has created the presentation node.
		''' </summary>
		Friend Sub RefreshPresentationLayerNode()
			If Not IsNothing(PresentationLayerNode) Then
				Me.RefreshPresentationLayerNode(PresentationLayerNode)
			End If
		End Sub

		''' <summary>
		''' First fill of a controllers folder. RefreshControllersNode calls it when it is not
		''' limited to expanded nodes or when the node has no children yet. It does nothing when
		''' RESTful services are off or the node is missing.
		''' </summary>
		Private Sub InitializeControllersNode(ByVal parentNode As DesignerTreeNode)
			Try
				If Not BaseClasses.Configuration.ApplicationSettings.Current.RestfulEnabled Then
					Exit Sub
				End If
				If IsNothing(parentNode) Then
					Exit Sub
				End If

				Dim currentMainForm As MainForm = MainForm.Instance
				' Reads whether the View menu's all-code-files item is checked.
				Dim showAllCodeFiles As Boolean = currentMainForm.miView_AllCodeFiles.Checked

				SetSubtreeDirty(parentNode)

				Dim dirname As String = parentNode.Tag

				If System.IO.Directory.Exists(dirname) Then

					'populate the subfolders first
					Dim subfolders() As String = System.IO.Directory.GetDirectories(dirname)
					For Each subfolder As String In subfolders
						Dim folderName As String = subfolder.Substring(subfolder.LastIndexOf("\") + 1)

						' Reserved folder names are filtered only at the top controllers node. In
						' deeper folders every subfolder is taken.
						If parentNode IsNot Me.ControllersNode OrElse Designer.ApplicationFunctions.IsReservedApplicationFolder(folderName, False) = False Then
							Dim newNode As DesignerTreeNode = AddNodeToCodeTree(parentNode, folderName, 5, 5, DesignerTreeNode.TreeNodeType.Folder, DesignerTreeNode.TreeNodeStatusType.Active, False)
							newNode.Tag = subfolder

							'recursive sub calls after we have added this one
							RefreshControllersNode(newNode, True)
						End If
					Next 'subfolder

					'Add all other files
					Dim filenames() As String = System.IO.Directory.GetFiles(dirname)

					For Each filename As String In filenames
						Dim aspSubPageNodes As Boolean = False

						'Add the tree node
						Dim directoryName As String = System.IO.Path.GetDirectoryName(filename)
						Dim shortFilename As String = System.IO.Path.GetFileName(filename)
						Dim extension As String = System.IO.Path.GetExtension(filename)

						Dim newNode As DesignerTreeNode = Nothing

						If extension.EndsWith(".vb") Then
							Dim name As String = shortFilename

							If name.StartsWith("Base") Then
								aspSubPageNodes = True
								'remove prefix
							End If
							If aspSubPageNodes Then
								' Substring(4) drops the four-letter "Base" prefix, so
								' "BaseOrders.vb" is looked up as "Orders.vb".
								name = name.Substring(4)
							End If

							name = GetTableNameFromFileName(name)
							Dim foundNode As DesignerTreeNode

							If name = "" Then
								' When no table name can be derived from the file name, the file
								' goes directly under the folder node instead of under a table
								' group.
								foundNode = parentNode
							Else
								foundNode = parentNode.FindNode(name, False)
							End If

							If IsNothing(foundNode) Then
								foundNode = AddNodeToCodeTree(parentNode, "Refreshing Controllers Sub Folder", 5, 5, DesignerTreeNode.TreeNodeType.Generic, DesignerTreeNode.TreeNodeStatusType.Active, False)
								If aspSubPageNodes Then
									foundNode.IsDirty = True
								End If
							End If

							If aspSubPageNodes Then
								If showAllCodeFiles Then
									newNode = AddNodeToCodeTree(foundNode, "Refreshing Controllers Sub Folder", 23, 23, DesignerTreeNode.TreeNodeType.Generic, DesignerTreeNode.TreeNodeStatusType.Inactive, False)
									Exit For
								End If
							Else
								newNode = AddNodeToCodeTree(foundNode, "Refreshing Controllers Sub Folder", 23, 23, DesignerTreeNode.TreeNodeType.Generic, DesignerTreeNode.TreeNodeStatusType.Inactive, False)
								Exit For
							End If

						ElseIf extension.EndsWith(".cs") Then
							Dim name As String = shortFilename

							If name.StartsWith("Base") Then
								aspSubPageNodes = True
								'remove prefix
							End If
							If aspSubPageNodes Then
								name = name.Substring(4)
							End If
							name = GetTableNameFromFileName(name)
							Dim foundNode As DesignerTreeNode

							If name = "" Then
								foundNode = parentNode
							Else
								foundNode = parentNode.FindNode(name, False)
							End If

							If IsNothing(foundNode) Then
								foundNode = AddNodeToCodeTree(parentNode, "Refreshing Controllers Sub Folder", 5, 5, DesignerTreeNode.TreeNodeType.Generic, DesignerTreeNode.TreeNodeStatusType.Active, False)
								If aspSubPageNodes Then
									foundNode.IsDirty = True
								End If
							End If

							If aspSubPageNodes Then
								If showAllCodeFiles Then
									newNode = AddNodeToCodeTree(foundNode, "Refreshing Controllers File", 23, 23, DesignerTreeNode.TreeNodeType.Generic, DesignerTreeNode.TreeNodeStatusType.Inactive, False)
									Exit For
								End If
							Else
								newNode = AddNodeToCodeTree(foundNode, "Refreshing Controllers File", 23, 23, DesignerTreeNode.TreeNodeType.Generic, DesignerTreeNode.TreeNodeStatusType.Inactive, False)
								Exit For
							End If
						End If

						If Not IsNothing(newNode) Then
							newNode.Tag = filename
						End If
					Next 'filename

				End If

				'Prune empty subtrees
				If Not IsNothing(parentNode) Then
					Prune(parentNode, False)
				End If

				'If everything goes alright
				Me._controllersNotRefreshYet = True
			Catch ex As Exception
				MessageBox.Show("Unable to refresh tree. " & ex.Message, "Unable To Refresh Tree", MessageBoxButtons.OK, MessageBoxIcon.Information)
			End Try
		End Sub


		''' <summary>
		''' Refreshes a controllers folder node and its subfolders. With refreshOnlyIfExpanded False
		''' the node is initialized first and the scan below then runs only if the node is expanded.
		''' With True, a node without children is only initialized, and otherwise the scan runs
		''' whatever the expansion state.
		''' </summary>
		Private Sub RefreshControllersNode(ByVal parentNode As DesignerTreeNode, Optional ByVal refreshOnlyIfExpanded As Boolean = True)
			Try
				If Not BaseClasses.Configuration.ApplicationSettings.Current.RestfulEnabled OrElse IsNothing(parentNode) Then

					'remove the controllers node when RESTful services are disabled
					If Not parentNode Is Nothing Then
						' Disabling RESTful services removes the whole controllers node from the
						' tree. Clearing the field lets RefreshGeneratedApplicationNode create it
						' again once they are enabled.
						codeTree.Nodes.Remove(Me.ControllersNode)
						_controllersNode = Nothing
					End If
					Exit Sub
				End If

				If Not refreshOnlyIfExpanded Then
					InitializeControllersNode(parentNode)
				Else
					If parentNode.Nodes.Count = 0 Then
						InitializeControllersNode(parentNode)
						Exit Sub
					End If
				End If

				' This exit can only happen when refreshOnlyIfExpanded is False. The flag records
				' that a collapsed node was left as initialized and not scanned again.
				If parentNode.IsExpanded = False AndAlso refreshOnlyIfExpanded = False Then
					'If it is the first time, the tree node is collapsed, and refresh is called, we do not want to
					'expand it. So we set the _controllersNotRefreshYet variable to true.
					_controllersNotRefreshYet = True
					Exit Sub
				End If

				SetSubtreeDirty(parentNode)

				Dim currentMainForm As MainForm = MainForm.Instance
				Dim showAllCodeFiles As Boolean = currentMainForm.miView_AllCodeFiles.Checked

				SetSubtreeDirty(parentNode)

				Dim dirname As String = parentNode.Tag

				If System.IO.Directory.Exists(dirname) Then

					'populate the subfolders first
					Dim subfolders() As String = System.IO.Directory.GetDirectories(dirname)
					For Each subfolder As String In subfolders
						Dim folderName As String = subfolder.Substring(subfolder.LastIndexOf("\") + 1)

						' Same folder rule as in InitializeControllersNode: only the top
						' controllers node hides reserved folders.
						If parentNode IsNot Me.ControllersNode OrElse Designer.ApplicationFunctions.IsReservedApplicationFolder(folderName, False) = False Then
							Dim newNode As DesignerTreeNode = AddNodeToCodeTree(parentNode, folderName, 5, 5, DesignerTreeNode.TreeNodeType.Folder, DesignerTreeNode.TreeNodeStatusType.Active, False)
							newNode.Tag = subfolder

							'recursive sub calls after we have added this one
							RefreshControllersNode(newNode, True)
						End If
					Next 'subfolder

					'Add all other files
					Dim filenames() As String = System.IO.Directory.GetFiles(dirname)

					For Each filename As String In filenames
						Dim aspSubPageNodes As Boolean = False

						'Add the tree node
						Dim directoryName As String = System.IO.Path.GetDirectoryName(filename)
						Dim shortFilename As String = System.IO.Path.GetFileName(filename)
						Dim extension As String = System.IO.Path.GetExtension(filename)

						Dim newNode As DesignerTreeNode = Nothing

						If extension.EndsWith(".vb") Then
							Dim name As String = shortFilename

							If name.StartsWith("Base") Then
								aspSubPageNodes = True
								'remove prefix
							End If
							' A "Base" file is filed under the same table group as its derived
							' file. For example, "BaseOrders.vb" and "Orders.vb" both resolve
							' through GetTableNameFromFileName from "Orders.vb".
							If aspSubPageNodes Then
								name = name.Substring(4)
							End If

							name = GetTableNameFromFileName(name)
							Dim foundNode As DesignerTreeNode

							If name = "" Then
								foundNode = parentNode
							Else
								foundNode = parentNode.FindNode(name, False)
							End If

							If IsNothing(foundNode) Then
								' A table group that is missing is created and named after the
								' table. A group created for a Base file starts dirty, so it is
								' still subject to the Prune pass below.
								foundNode = AddNodeToCodeTree(parentNode, name, 5, 5, DesignerTreeNode.TreeNodeType.Generic, DesignerTreeNode.TreeNodeStatusType.Active, True)
								If aspSubPageNodes Then
									foundNode.IsDirty = True
								End If
							End If

							' Base files appear only when all code files are shown, and then with
							' the class node type. Other files always appear, with the code-behind
							' type.
							If aspSubPageNodes Then
								If showAllCodeFiles Then
									newNode = AddNodeToCodeTree(foundNode, shortFilename, 17, 17, DesignerTreeNode.TreeNodeType.VisualBasicClass, DesignerTreeNode.TreeNodeStatusType.Active, False)
								End If
							Else
								newNode = AddNodeToCodeTree(foundNode, shortFilename, 17, 17, DesignerTreeNode.TreeNodeType.VisualBasicCodeBehind, DesignerTreeNode.TreeNodeStatusType.Active, False)
							End If

						ElseIf extension.EndsWith(".cs") Then

							' Same handling for C# files, with icon 18 and the C# node types.
							Dim name As String = shortFilename

							If name.StartsWith("Base") Then
								aspSubPageNodes = True
								'remove prefix
							End If
							If aspSubPageNodes Then
								name = name.Substring(4)
							End If
							name = GetTableNameFromFileName(name)
							Dim foundNode As DesignerTreeNode

							If name = "" Then
								foundNode = parentNode
							Else
								foundNode = parentNode.FindNode(name, False)
							End If

							If IsNothing(foundNode) Then
								foundNode = AddNodeToCodeTree(parentNode, name, 5, 5, DesignerTreeNode.TreeNodeType.Generic, DesignerTreeNode.TreeNodeStatusType.Active, True)
								If aspSubPageNodes Then
									foundNode.IsDirty = True
								End If
							End If

							If aspSubPageNodes Then
								If showAllCodeFiles Then
									newNode = AddNodeToCodeTree(foundNode, shortFilename, 18, 18, DesignerTreeNode.TreeNodeType.CSharpClass, DesignerTreeNode.TreeNodeStatusType.Active, False)
								End If
							Else
								newNode = AddNodeToCodeTree(foundNode, shortFilename, 18, 18, DesignerTreeNode.TreeNodeType.CSharpCodeBehind, DesignerTreeNode.TreeNodeStatusType.Active, False)
							End If
						End If

						If Not IsNothing(newNode) Then
							' The Tag keeps the full file path of the shown file. A Base file
							' hidden by the menu setting gets no node, and so no Tag.
							newNode.Tag = filename
						End If
					Next 'filename

				End If

				'Prune empty subtrees
				If Not IsNothing(parentNode) Then
					' Prune runs over the nodes still marked dirty by SetSubtreeDirty and by the
					' group creation above.
					Prune(parentNode, False)
				End If

				'If everything goes alright
				Me._controllersNotRefreshYet = False
			Catch ex As Exception
				MessageBox.Show("Unable to refresh tree. " & ex.Message, "Unable To Refresh Tree", MessageBoxButtons.OK, MessageBoxIcon.Information)
			End Try
		End Sub

	End Class
End Namespace
