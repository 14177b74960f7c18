' Fills a designer TreeView with a presentation-layer view of the current application, at a level
' of detail chosen by Settings.MagnificationDepth. At depth 1 it scans the application directory
' and builds a "Presentation Layer" root with one folder node per page directory and one child per
' page template. At depth 2 it parses the code-behind file and its class file into a "Classes"
' node, and the shared ControlLense adds function nodes under class nodes. After either build,
' PopulateTree restores the earlier selection at that depth or falls back to the first leaf node.
Option Strict Off
Option Explicit On

Imports CommonUtilities
Imports BaseClasses.Utils.StringUtils

Namespace DesignerUI


	Friend Class Editor
	End Class


	''' <summary>
	''' Holds lenses shared across layer lenses. Only a ControlLense is kept here, created once from
	''' the settings passed to the constructor and handed out through the read-only Control
	''' property.
	''' </summary>
	Friend Class SharedLenseCollection

		''''''''''''''''''''''''''''''''''''''''''''''''''''
		'                 Private Members
		''''''''''''''''''''''''''''''''''''''''''''''''''''

		' Global Lenses
		Private _controlLense As ControlLense

		''''''''''''''''''''''''''''''''''''''''''''''''''''
		'                Internal Methods
		''''''''''''''''''''''''''''''''''''''''''''''''''''

		Friend Sub New(ByVal settings As TelescopeSettings)

			_controlLense = New ControlLense(settings)
		End Sub

		''''''''''''''''''''''''''''''''''''''''''''''''''''
		'                Internal Properties
		''''''''''''''''''''''''''''''''''''''''''''''''''''

		Friend ReadOnly Property Control() As ControlLense
			Get
				Return _controlLense
			End Get
		End Property

	End Class


	''' <summary>
	''' Lens for the presentation layer. PopulateTree is the entry point, and the other members are
	''' helpers it reaches directly or through the two tree builders.
	''' </summary>
	Friend Class PresentationLayerLense
		Inherits LayerLense

		Friend Sub New(ByVal settings As TelescopeSettings, ByVal sharedLenses As SharedLenseCollection)
			MyBase.New(settings, sharedLenses)
		End Sub

		''' <summary>
		''' Builds a new connection list from the application directory on every call, so each
		''' caller gets a fresh read rather than a cached one.
		''' </summary>
		Private Function GetDatabasesInApp() As ArrayList
			Dim databases As New GalvaVik.Designer.DatabaseConnectionList(GalvaVik.Designer.SharedUtils.GetApplicationDirectory, GalvaVik.Designer.DatabaseConnectionList.RetrievalType.ByDirectory)
			Dim databaseList As ArrayList = databases.GetArrayList

			Return databaseList
		End Function

		''' <summary>
		''' Finds the first linked table whose name equals tableName ignoring case and whose
		''' connection name is set, then maps that connection name to a database name from
		''' databaseList. If no database maps, the raw connection name is returned, and if no table
		''' matches, "" is returned, so callers must treat "" as no database. tableName must not be
		''' Nothing, because it is upper-cased on every pass.
		''' </summary>
		Private Function GetDatabaseOfTable(ByVal databaseList As ArrayList, ByVal tableName As String) As String
			Dim tableNum As Integer
			Dim linkedTables As System.Collections.Generic.List(Of GalvaVik.Designer.SchemaManagement.XmlTableDefinition) = GalvaVik.Designer.ApplicationFunctions.GetLinkedTables(True, True)
			Dim tableDef As GalvaVik.Designer.SchemaManagement.XmlTableDefinition

			tableNum = 0
			Dim connectionName As String
			Dim relTableName As String
			For tableNum = 0 To linkedTables.Count - 1
				tableDef = linkedTables(tableNum)
				relTableName = tableDef.TableName
				connectionName = tableDef.ConnectionName


				If Not IsNothing(relTableName) AndAlso relTableName.ToUpper(System.Globalization.CultureInfo.InvariantCulture).Equals(tableName.ToUpper(System.Globalization.CultureInfo.InvariantCulture)) AndAlso Not IsNothing(connectionName) Then
					' we found the slot for the table. 
					' Get the right database name from the list of database connections for the application
					Dim i As Integer
					Dim found As Boolean
					found = False
					i = 0
					Dim appConnection As BaseClasses.Configuration.DatabaseConnection
					While i < databaseList.Count AndAlso Not found
						appConnection = CType(databaseList(i), BaseClasses.Configuration.DatabaseConnection)
						' This is a substring test, not equality, and the first database in list
						' order wins: connection "SALESDB_MAIN" with database "SalesDB" yields
						' "SalesDB". If one database name is contained in another, the list order
						' decides which one is returned.
						If connectionName.ToUpper(System.Globalization.CultureInfo.InvariantCulture).IndexOf(appConnection.DatabaseName.ToUpper(System.Globalization.CultureInfo.InvariantCulture)) >= 0 Then
							found = True
							connectionName = appConnection.DatabaseName
						End If
						i = i + 1
					End While
					' Returns inside the outer loop, so later linked tables with the same name are
					' never examined.
					Return connectionName
				End If
			Next tableNum

			Return ""
		End Function


		''' <summary>
		''' Returns 0 rather than failing when the connection list comes back as Nothing.
		''' </summary>
		Private Function DatabaseCountInApp() As Integer
			Dim databases As New GalvaVik.Designer.DatabaseConnectionList(GalvaVik.Designer.SharedUtils.GetApplicationDirectory, GalvaVik.Designer.DatabaseConnectionList.RetrievalType.ByDirectory)
			Dim databaseList As ArrayList = databases.GetArrayList

			If Not IsNothing(databaseList) Then
				Return databaseList.Count
			Else
				Return 0
			End If
		End Function

		'''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
		'               Private Methods
		'''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''

		Private Function PopulatePresentationClassesTree(ByVal tree As TreeView, ByVal page As String, Optional ByVal presLayerCodePath As String = Nothing) As Boolean

			' Builds the depth-1 tree by adding a "Presentation Layer" root to the tree, then one
			' folder node per qualifying subdirectory of the application directory. The Try has no
			' Catch, so file-system errors reach the caller, and on normal completion the result
			' is always True.
			Try ' Code To Time

				Dim appDirName As String

				' Create a root level node.
				Dim lNode As System.Windows.Forms.TreeNode
				lNode = New TelescopeShared.TelescopeTreeNode("Presentation Layer", TelescopeShared.NodeTypes.PresentationLayer)

				lNode.ImageIndex = 26
				lNode.SelectedImageIndex = 26

				tree.Nodes.Add(lNode)

				Dim code As CodeParser
				Dim aClassFile As String
				Dim classInfoList As ArrayList

				' Get the current application directory name
				appDirName = GalvaVik.Designer.SharedUtils.GetApplicationDirectory()

				' If the application directory is missing, the tree keeps only the empty root
				' node, and the prefix is still applied.
				If System.IO.Directory.Exists(appDirName) Then
					Dim dir As String
					Dim lNode1 As System.Windows.Forms.TreeNode
					Dim listOfPageTemplates As String()
					Dim pageTemplatePath As String
					Dim pageTemplateName As String
					Dim pagePath As String
					Dim ascxPath As String
					Dim xmlPath As String
					Dim isPage As Boolean
					Dim isControl As Boolean
					Dim dirName As String
					Dim subDirs As String()
					subDirs = System.IO.Directory.GetDirectories(appDirName)
					Dim databasesInApp As ArrayList
					For Each dir In subDirs
						dirName = System.IO.Path.GetFileName(dir)
						' Reserved folders and those that hold no pages are skipped before
						' the name checks below.
						If Not GalvaVik.Designer.ApplicationFunctions.IsReservedApplicationFolder(dirName, False) AndAlso _
						   GalvaVik.Designer.CommonUtils.IsValidPageDirectory(dirName) Then

							' These directories need to be ignored.
							If ((dirName = "Styles") OrElse (dirName = "Menu Panels") OrElse _
							   (dirName = "Header and Footer") OrElse _
							   (dirName = "Images")) Then
								Continue For
							End If

							pageTemplatePath = System.IO.Path.Combine(appDirName, dirName)
							Dim prefix As String
							' The database list is re-read for every directory. A database prefix
							' is added only when the application has more than one database, e.g.
							' directory "Customers" whose linked table maps to database "Sales"
							' becomes "Sales.Customers", while an unmatched directory keeps its
							' bare name.
							databasesInApp = GetDatabasesInApp()
							If Not IsNothing(databasesInApp) AndAlso databasesInApp.Count > 1 Then
								prefix = ""
								prefix = GetDatabaseOfTable(databasesInApp, dirName)
								If prefix <> "" Then
									prefix = prefix + "."
								End If
								lNode1 = New TelescopeShared.TelescopeTreeNode(prefix + dirName, TelescopeShared.NodeTypes.Folder, pageTemplatePath)
							Else
								lNode1 = New TelescopeShared.TelescopeTreeNode(dirName, TelescopeShared.NodeTypes.Folder, pageTemplatePath)
							End If

							lNode1.ImageIndex = 20
							lNode1.SelectedImageIndex = 20

							' Only *.xml page templates are listed, and the .aspx and .ascx
							' siblings are found from each template's path.
							listOfPageTemplates = System.IO.Directory.GetFiles(pageTemplatePath, "*.xml")

							For Each pageTemplateName In listOfPageTemplates
								Dim pageName As String = System.IO.Path.GetFileName(pageTemplateName)
								' Preview files and files whose names contain the page-preview
								' marker are not treated as templates.
								If Not pageName.EndsWith(".preview.html") AndAlso pageName.IndexOf("%lanrodex_page_preview%_") < 0 Then
									' Replace acts on every ".xml" in the full path, not only the
									' extension, so a directory name containing ".xml" would also
									' change. xmlPath ends up equal to the template path itself.
									pagePath = pageTemplateName.Replace(".xml", ".aspx")
									ascxPath = pageTemplateName.Replace(".xml", ".ascx")
									xmlPath = pageTemplateName.Replace(".xml", ".xml")

									isPage = False
									isControl = False

									' Order of precedence: an existing .aspx makes it a page, else
									' an existing .ascx makes it a control, else the template text
									' decides, and only a "<Type>Page</Type" tag marks it as a
									' page.
									If System.IO.File.Exists(pagePath) Then
										isPage = True
									ElseIf System.IO.File.Exists(ascxPath) Then
										isControl = True
									ElseIf System.IO.File.Exists(xmlPath) Then
										Dim xmlText As String
										xmlText = GalvaVik.Designer.CommonUtils.ReadTextFile(xmlPath)
										If xmlText.Contains("<Type>Page</Type") Then
											isPage = True
										Else
											isControl = True
										End If
									End If

									' The date-selector and large-list-selector names are forced
									' to be neither page nor control, so they never get a node.
									If pageName.ToUpper(System.Globalization.CultureInfo.InvariantCulture).EndsWith("DATESELECTOR.HTML") OrElse _
									   pageName.ToUpper(System.Globalization.CultureInfo.InvariantCulture).EndsWith("LARGELISTSELECTOR.HTML") Then
										isPage = False
										isControl = False
									End If

									' Only pages produce child nodes, and a template classed as a
									' control adds nothing to the tree.
									If isPage Then
										Dim pageNode As TelescopeShared.TelescopeTreeNode
										' Shows the page name with an .aspx extension and a
										' trailing "..."; the node value is the .aspx path even
										' when that file does not exist.
										pageNode = New TelescopeShared.TelescopeTreeNode(pageName.Replace(".xml", ".aspx") & "...", TelescopeShared.NodeTypes.Page, pagePath)
										pageNode.ImageIndex = 21
										pageNode.SelectedImageIndex = 21

										lNode1.Nodes.Add(pageNode)
									ElseIf isControl Then
									End If
								End If
							Next pageTemplateName

							' Folders that end up with no page children are left out of the tree.
							If lNode1.GetNodeCount(False) > 0 Then
								lNode.Nodes.Add(lNode1)
							End If
						End If

					Next dir


				End If


				' update the Prefix/suffix string
				Settings.AddPrefixToTopNode(tree)

			Finally

			End Try ' End code to Time
			Return True
		End Function

		''' <summary>
		''' Takes the text between the last backslash and the first dot in the whole path, e.g.
		''' "C:\App\Orders.aspx.vb" gives "Orders". Because the dot is searched from the start of
		''' the path, "C:\My.App\Orders.vb" has its dot before the last backslash and gives "".
		''' Nothing or a missing file also gives "".
		''' </summary>
		Private Function GetFileNameFromFilePath(ByVal filePath As String) As String
			If Not IsNothing(filePath) Then
				If IO.File.Exists(filePath) Then
					Dim fileName As String = ""
					fileName = InvariantUCase(filePath)
					Dim slsh As String = ""
					slsh = InvariantUCase("\")
					Dim dot As String = ""
					dot = InvariantUCase(".")
					Dim startIdx As Integer = fileName.LastIndexOf(slsh) + 1
					Dim endIdx As Integer = fileName.IndexOf(dot)
					' startIdx can be no lower than 0, since LastIndexOf returns -1 when there is
					' no backslash and one is then added.
					If (startIdx >= 0 And endIdx > startIdx) Then
						Return filePath.Substring(startIdx, endIdx - startIdx)
					Else
						Return ""
					End If
				Else
					Return ""
				End If
			Else
				Return ""
			End If
		End Function

		''' <summary>
		''' Treats a class as a page class when its file exists and the file's base name matches the
		''' class name ignoring case, e.g. class "Orders" in "...\Orders.aspx.vb" gives True.
		''' </summary>
		Private Function IsPageClass(ByVal className As String, ByVal fileContainingClass As String) As Boolean
			Dim isPage As Boolean = False

			If IsNothing(className) OrElse IsNothing(fileContainingClass) Then
				isPage = False
				Return isPage
			End If

			If IO.File.Exists(fileContainingClass) Then
				Dim aFileNameWithoutExtension As String = ""
				aFileNameWithoutExtension = GetFileNameFromFilePath(fileContainingClass)

				If InvariantUCase(aFileNameWithoutExtension).Equals(InvariantUCase(className)) Then
					isPage = True
				Else
					isPage = False
				End If
			Else
				isPage = False
			End If

			Return isPage
		End Function

		''' <summary>
		''' Parses Settings.CodeBehindFilepath and returns an expanded "Classes" node with one child
		''' per parsed class, including those of type Invalid. Page classes get a " (Page Class)"
		''' suffix and have their functions filled by the shared ControlLense. Each match sets
		''' nodeFound again, so the last match wins. Any exception returns Nothing, which the caller
		''' treats as failure.
		''' </summary>
		Friend Function PopulatePageClassTree(ByVal tree As TreeView, ByRef nodeFound As TelescopeShared.TelescopeTreeNode, Optional ByVal nodeTextToSelect As String = Nothing, Optional ByVal nodeTypeToSelect As TelescopeShared.NodeTypes = TelescopeShared.NodeTypes.Invalid) As TelescopeShared.TelescopeTreeNode
			Try ' Code To Time
				' Create a root level node.
				Dim strClasses As String = "Classes"
				Dim mainPageClasses As TelescopeShared.TelescopeTreeNode = New TelescopeShared.TelescopeTreeNode(strClasses, TelescopeShared.NodeTypes.ClassGroupings)
				mainPageClasses.ImageIndex = 1
				mainPageClasses.SelectedImageIndex = 1
				mainPageClasses.Expand()

				Dim code As CodeParser = CodeManager.GetParsedFile(Settings.CodeBehindFilepath)
				Dim className As String
				Dim info As CodeParser.ClassInfo


				className = vbCrLf & vbCrLf & vbCrLf & "Public Class myClass" & vbCrLf & "inherits myClassBase" & vbCrLf & _
					vbCrLf & "End Class" & vbCrLf & vbCrLf & vbCrLf

				Dim list As ArrayList = code.Classes()
				Dim classNode As TelescopeShared.TelescopeTreeNode
				classNode = Nothing

				For Each info In list
					Dim nodeText As String = info.Name
					Dim nodeType As TelescopeShared.NodeTypes = info.Type
					' The node value keeps the bare class name even when the displayed text
					' carries the suffix, and selectPageClassNode relies on that suffix text to
					' find the page class.
					Dim nodeValue As String = nodeText
					If (info.Type = TelescopeShared.NodeTypes.PageClass) Then
						nodeText = nodeText & " (Page Class)"
						nodeType = TelescopeShared.NodeTypes.PageClass
					End If


					Dim lNode12 As TelescopeShared.TelescopeTreeNode = New TelescopeShared.TelescopeTreeNode(nodeText, nodeType, nodeValue)
					lNode12.ImageIndex = 1
					lNode12.SelectedImageIndex = 1
					mainPageClasses.Nodes.Add(lNode12)

					If info.Type = TelescopeShared.NodeTypes.PageClass Then
						SharedLenses.Control.FillFunctions(lNode12)
					End If

					' A node matches either by name ignoring case or by type, so with the default
					' Invalid type any class node of type Invalid also matches.
					If (InvariantUCase(info.Name).Equals(InvariantUCase(nodeTextToSelect))) OrElse (lNode12.Type = nodeTypeToSelect) Then
						nodeFound = lNode12
					End If

				Next info

				Return mainPageClasses

			Catch e As Exception

			Finally
				' Code To Time
			End Try ' End code To Time
			Return Nothing
		End Function

		''' <summary>
		''' Keeps only classes whose base control class name, as computed by NamingPolicy, is also a
		''' class in the list, and removes the rest from the caller's list in place. Nothing or an
		''' empty list returns at once, and the result is always True.
		''' </summary>
		Private Function RemoveBaseClasses(ByRef classInfoList As ArrayList) As Boolean

			If IsNothing(classInfoList) OrElse classInfoList.Count < 1 Then
				Return True
			End If

			' Build a hashtable of classes
			Dim table As New Hashtable()
			Dim tableEntry As CodeParser.ClassInfo
			For Each tableEntry In classInfoList
				Dim entryName As String = tableEntry.Name
				' Hashtable.Add throws on a duplicate key, so two classes with the same name raise
				' an exception, which AddClassToTree catches and reports as False.
				table.Add(entryName, tableEntry)
			Next tableEntry

			Dim key As String
			Dim basekey As String
			For Each key In table.Keys
				' get the base class
				basekey = GalvaVik.Designer.NamingPolicy.GetBaseControlClassName(key)
				If Not table.ContainsKey(basekey) Then
					'We found a key that is not present as a value
					' Remove the keys value from the class info list
					classInfoList.Remove(table(key))
				End If
			Next key

			Return True
		End Function

		''' <summary>
		''' Parses filePath, filters it through RemoveBaseClasses, and adds each remaining class
		''' whose type is not Invalid under parentNode, with its functions filled. nodeToSelect is
		''' set only while it is still Nothing, so a match already found among the code-behind
		''' classes takes priority. Any exception gives False.
		''' </summary>
		Private Function AddClassToTree(ByVal parentNode As System.Windows.Forms.TreeNode, ByVal filePath As String, ByRef nodeToSelect As TelescopeShared.TelescopeTreeNode, Optional ByVal nodeTextToSelect As String = Nothing, Optional ByVal nodeTypeToSelect As TelescopeShared.NodeTypes = TelescopeShared.NodeTypes.Invalid) As Boolean
			Dim success As Boolean = False
			Try ' Code To Time

				Dim code As CodeParser = CodeManager.GetParsedFile(filePath)
				Dim className As String
				Dim info As CodeParser.ClassInfo

				className = vbCrLf & vbCrLf & vbCrLf & "Public Class myClass" & vbCrLf & "inherits myClassBase" & vbCrLf & _
					vbCrLf & "End Class" & vbCrLf & vbCrLf & vbCrLf


				Dim list As ArrayList = code.Classes()
				Dim classNode As TelescopeShared.TelescopeTreeNode
				classNode = Nothing

				RemoveBaseClasses(list)

				Dim nodeText As String
				Dim nodeType As TelescopeShared.NodeTypes
				Dim nodeValue As String
				For Each info In list
					nodeText = info.Name
					nodeType = info.Type
					nodeValue = nodeText
					If nodeType <> TelescopeShared.NodeTypes.Invalid Then
						Dim lNode12 As TelescopeShared.TelescopeTreeNode = New TelescopeShared.TelescopeTreeNode(nodeText, nodeType, nodeValue)

						lNode12.ImageIndex = 1
						lNode12.SelectedImageIndex = 1
						parentNode.Nodes.Add(lNode12)

						SharedLenses.Control.FillFunctions(lNode12)

						If (IsNothing(nodeToSelect)) Then
							If InvariantUCase(nodeTextToSelect).Equals(InvariantUCase(info.Name)) OrElse (lNode12.Type = nodeTypeToSelect) Then
								nodeToSelect = lNode12
							End If
						End If
					End If

				Next info

				success = True

			Catch e As Exception
				success = False
			End Try ' End code To Time

			Return success
		End Function


		''' <summary>
		''' Builds the depth-2 tree. The code-behind classes come first; if that step fails, False
		''' is returned with the tree already cleared. Classes from the matching class file are then
		''' added under the same "Classes" node.
		''' </summary>
		Friend Function PopulatePresentationClassesAndControlsTree(ByVal tree As TreeView, Optional ByVal nodeTextToSelect As String = Nothing, Optional ByVal nodeTypeToSelect As TelescopeShared.NodeTypes = TelescopeShared.NodeTypes.Invalid) As Boolean
			Dim pagePresentationLayerCodePath As String
			Dim success As Boolean = True

			Dim mainPageNode As TelescopeShared.TelescopeTreeNode
			Dim nodeToSelect As TelescopeShared.TelescopeTreeNode = Nothing

			tree.Nodes.Clear()

			mainPageNode = PopulatePageClassTree(tree, nodeToSelect, nodeTextToSelect, nodeTypeToSelect)

			If IsNothing(mainPageNode) Then
				Return False
			End If

			tree.Nodes.Add(mainPageNode)


			Dim actionClassFile As String

			actionClassFile = GalvaVik.Designer.ApplicationFunctions.GetClassFilePath(Settings.CodeBehindFilepath)
			' success is still True here, so the result depends only on AddClassToTree.
			If success AndAlso AddClassToTree(mainPageNode, actionClassFile, nodeToSelect, nodeTextToSelect, nodeTypeToSelect) Then
				success = True
			Else
				success = False
			End If

			Settings.AddPrefixToTopNode(tree)

			' Selection happens after both sources are loaded, so a node from either file can be
			' selected, expanded and recorded in the settings.
			If Not IsNothing(nodeToSelect) Then
				nodeToSelect.Expand()
				tree.SelectedNode = nodeToSelect
				Settings.SetTreeSelection(nodeToSelect)
			End If

			Return success
		End Function


		''' <summary>
		''' Chooses the build from Settings.MagnificationDepth. Depth 0 and unknown depths leave the
		''' tree untouched and return False. Depth 1 rebuilds the folder and page tree and expands
		''' it fully, and depth 2 builds the class tree.
		''' </summary>
		Friend Overrides Function PopulateTree(ByVal tree As TreeView, Optional ByVal nodeTextToSelect As String = Nothing, Optional ByVal nodeTypeToSelect As TelescopeShared.NodeTypes = TelescopeShared.NodeTypes.Invalid) As Boolean
			Dim ret As Boolean = False

			Try ' Code To Time

				Select Case Settings.MagnificationDepth
					Case 0
					Case 1
						tree.Nodes.Clear()

						ret = PopulatePresentationClassesTree(tree, Nothing)

						tree.ExpandAll()

					Case 2

						' If the application still needs building, the user is told, the depth
						' reverts to the previous one, and the tree is rebuilt at that depth by
						' calling this method again.
						If Not Settings.NeedToBuildApplication Then
							ret = PopulatePresentationClassesAndControlsTree(tree, nodeTextToSelect, nodeTypeToSelect)
						Else
							Dim res As System.Windows.Forms.DialogResult
							tree.Visible = True
							res = MessageBox.Show("This information is not available until the application is built.", "Application Not Built", _
									System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Exclamation, _
									System.Windows.Forms.MessageBoxDefaultButton.Button2)
							tree.Visible = False
							Settings.MagnificationDepth = Settings.PreviousMagnificationDepth
							ret = PopulateTree(tree, Nothing, TelescopeShared.NodeTypes.Invalid)
						End If

					Case Else

				End Select

			Finally

			End Try ' End code To Time

			' When nothing is selected, the previously selected node at the current depth is
			' restored, which is the reverted depth if a revert happened. This happens only if
			' that node is a leaf and a node with the same text is in the tree, and otherwise the
			' first leaf is selected.
			If (Not Settings.IsTreeSelected) Then
				Dim prevNode As TelescopeShared.TelescopeTreeNode
				prevNode = Settings.GetPreviouslySelectedNodeAtThisLevel(Settings.MagnificationDepth)
				If Not IsNothing(prevNode) AndAlso prevNode.GetNodeCount(False) <= 0 Then
					If Me.IsNodePresentInTree(tree, prevNode) Then
						Lense.SelectThisNode(tree.TopNode, prevNode.Text, prevNode.Value, prevNode.Type)
						Settings.SetTreeSelection(prevNode)
					Else
						SelectFirstLeafNodeByVal(tree)
					End If
				Else
					SelectFirstLeafNodeByVal(tree)
				End If
			End If

			Return ret
		End Function

		''' <summary>
		''' Selects the first node whose text contains the " (Page Class)" suffix added by
		''' PopulatePageClassTree and records it in the settings. The return value is always False.
		''' </summary>
		Private Function selectPageClassNode(ByVal tree As TreeView) As Boolean
			Dim textToSearchFor, filePath, nodeText As String
			Dim nodeToSelect As TelescopeShared.TelescopeTreeNode

			' find node with text
			' select it
			textToSearchFor = "(Page Class)"
			nodeToSelect = Lense.FindNodeContainingText(tree.TopNode, textToSearchFor)
			If Not IsNothing(nodeToSelect) Then
				Lense.SelectThisNode(tree.TopNode, nodeToSelect.Text, nodeToSelect.Value, nodeToSelect.Type)
				Settings.SetTreeSelection(nodeToSelect)
			End If

			Return False
		End Function

		''' <summary>
		''' Presence is tested by text alone, so a different node with the same text also counts as
		''' present.
		''' </summary>
		Private Function IsNodePresentInTree(ByVal tree As TreeView, ByVal node As TelescopeShared.TelescopeTreeNode) As Boolean
			Dim nodeToSelect As TelescopeShared.TelescopeTreeNode

			nodeToSelect = Lense.FindNodeByText(tree.TopNode, node.Text)
			If IsNothing(nodeToSelect) Then
				Return False
			End If
			Return True
		End Function


		''' <summary>
		''' The Select has no actions for any depth, so the description always comes from
		''' StubShowDescription.
		''' </summary>
		Friend Overrides Sub ShowDescription(ByVal browser As AxSHDocVw.AxWebBrowser)
			Select Case Settings.MagnificationDepth
				Case 0
				Case 1
			End Select

			StubShowDescription(browser)
		End Sub
	End Class
End Namespace
