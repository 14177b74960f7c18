' Keeps the designer's work-area panel showing one docked control at a time: a design and preview
' page, page properties, a source page, table properties, the start page or the embedded web
' browser. SetDesignerTreeNodeSelected is the entry point; it maps the selected tree node's type
' to one of the Set/Load/Show routines. Most of those routines check whether the wanted control is
' already the panel's first child, and only if it isn't do they call ClearWorkArea and then
' AddWorkAreaContent. Shared fields cache the property pages, the start page and the last rendered
' node across calls, so a page built once is reused for the life of the process. GetUrl resolves
' help URLs from an XML file by matching item type text, and AddVersionNumber fills in the version
' placeholder.
Imports System.Xml
Imports GalvaVik.DesignerUI.Main
Imports GalvaVik.DesignerUI.TableProperties
Imports Microsoft.VisualBasic
Imports BaseClasses.Utils
Imports System.Runtime.InteropServices
Imports System.IO

Namespace DesignerUI
	Friend Class WorkAreaManager
		Private Const WM_SETREDRAW As Integer = &HB
		<DllImport("User32.dll", EntryPoint:="SendMessage")> _
		Public Shared Function SendMessage(ByVal hWnd As IntPtr, ByVal wMsg As Integer, ByVal wParam As Boolean, ByVal lParam As Integer) As Integer
		End Function


		''' <summary>
		''' Points at the main form's page properties tab control once a page, source or table view
		''' has been shown; it is reset to Nothing when the design or page properties area is
		''' hidden. ClearWorkArea disables it whenever the panel is emptied.
		''' </summary>
		Private Shared _pagePropPage As PagePropertiesPage = Nothing
		Friend Shared Property PagePropPage() As PagePropertiesPage
			Get
				Return _pagePropPage
			End Get
			Set(ByVal value As PagePropertiesPage)
				_pagePropPage = value
			End Set
		End Property

		''' <summary>
		''' Set only when a database field node is shown and never reset to Nothing here, so after
		''' the first field the enable/reset block in SetDisplayTablePropertiesArea also runs for
		''' later table, view and query nodes.
		''' </summary>
		Private Shared _formulaTabInDatabasesTab As FormulaTabInDatabasesTab = Nothing
		Friend Shared Property FormulaTabInsideDatabasesTab() As FormulaTabInDatabasesTab
			Get
				Return _formulaTabInDatabasesTab
			End Get
			Set(ByVal value As FormulaTabInDatabasesTab)
				_formulaTabInDatabasesTab = value
			End Set
		End Property

		Private Shared _pagePropSourcePage As PagePropertiesSourcePage = Nothing
		Friend Shared Property PagePropSourcePage() As PagePropertiesSourcePage
			Get
				Return _pagePropSourcePage
			End Get
			Set(ByVal value As PagePropertiesSourcePage)
				_pagePropSourcePage = value
			End Set
		End Property

		''' <summary>
		''' Compared by reference in SetDesignerTreeNodeSelected, so re-selecting the same node
		''' object skips re-rendering unless a refresh is forced.
		''' </summary>
		Private Shared _lastRenderedNode As DesignerTreeNode = Nothing
		''' <summary>
		''' Cached by LoadStartPage so that one StartPage instance is reused whenever the start page
		''' is shown again.
		''' </summary>
		Private Shared _startPage As StartPage = Nothing
		''' <summary>
		''' Placeholder token that AddVersionNumber searches for, ignoring case, and replaces with
		''' the designer's major.minor.build version.
		''' </summary>
		Friend Shared _versionNumberString As String = "${Version Number}"

		''' <summary>
		''' Created lazily by SetDisplayTablePropertiesArea and kept afterwards; ClearWorkArea
		''' disables it each time the panel is cleared.
		''' </summary>
		Private Shared _tablePropPage As TablePropertiesPage = Nothing
		Friend Shared Property TablePropPage() As TablePropertiesPage
			Get
				Return _tablePropPage
			End Get
			Set(ByVal value As TablePropertiesPage)
				_tablePropPage = value
			End Set
		End Property


		''' <summary>
		''' Empties the panel after clearing _forceRefreshContents and disabling the cached pages;
		''' AddWorkAreaContent re-enables a page when it comes back. Controls.Clear only detaches
		''' the controls and does not dispose them, so the cached pages can be added again later.
		''' </summary>
		Friend Shared Sub ClearWorkArea()
			If Not IsNothing(_tablePropPage) Then
				_tablePropPage._forceRefreshContents = False
				_tablePropPage.Enabled = False
			End If

			If Not IsNothing(_pagePropPage) Then
				_pagePropPage._forceRefreshContents = False
				_pagePropPage.Enabled = False
			End If

			Dim mainFrm As MainForm = MainForm.Instance
			'** Must check to see if any child control has focus as calling '.Focus()' will call all events on that control that loses focus.. which in some cases calls forms dispose causing the ObjectDisposedException()
			If (mainFrm.objMainTabControl.usrWorkArea.ContainsFocus) Then
				' A disposed StartFocus control on the selected tab is dropped before focus is
				' moved onto the tab control.
				If (mainFrm.objMainTabControl.tabctrlTabs.SelectedTab IsNot Nothing) Then
					If mainFrm.objMainTabControl.tabctrlTabs.SelectedTab.StartFocus IsNot Nothing Then
						If mainFrm.objMainTabControl.tabctrlTabs.SelectedTab.StartFocus.IsDisposed Then
							mainFrm.objMainTabControl.tabctrlTabs.SelectedTab.StartFocus = Nothing
						End If
					End If
				End If
				' Any exception raised by the focus change is swallowed so that the panel still
				' gets cleared.
				Try
					mainFrm.objMainTabControl.tabctrlTabs.Focus()
				Catch ex As Exception
				End Try
			End If
			mainFrm.objMainTabControl.usrWorkArea.pnlApplicationWorkArea.Controls.Clear()
		End Sub

		''' <summary>
		''' Contains also searches nested children, so a control already anywhere inside the panel
		''' is not added a second time. The control is re-enabled in either case, which undoes the
		''' disable applied by ClearWorkArea.
		''' </summary>
		Friend Shared Sub AddWorkAreaContent(ByVal ctl As System.Windows.Forms.Control)
			Dim mainFrm As MainForm = MainForm.Instance
			If Not mainFrm.objMainTabControl.usrWorkArea.pnlApplicationWorkArea.Contains(ctl) Then
				mainFrm.objMainTabControl.usrWorkArea.pnlApplicationWorkArea.Controls.Add(ctl)
			End If
			ctl.Enabled = True
		End Sub

		''' <summary>
		''' Searches only the panel's direct children and returns the first one whose Name matches,
		''' or Nothing when none matches.
		''' </summary>
		Friend Shared Function GetWorkAreaControl(ByVal ctlName As String) As Control
			Dim mainFrm As MainForm = MainForm.Instance
			For Each area As Control In mainFrm.objMainTabControl.usrWorkArea.pnlApplicationWorkArea.Controls
				If area.Name = ctlName Then
					Return area
				End If
			Next
			Return Nothing
		End Function

		''' <summary>
		''' Depth-first search: each direct child is checked, then all of its descendants, before
		''' the next sibling is tried. The first match wins, and the result is Nothing when the name
		''' appears nowhere.
		''' </summary>
		Friend Shared Function GetWorkAreaControlRecursivly(ByVal ctlName As String) As Control
			Dim mainFrm As MainForm = MainForm.Instance
			For Each area As Control In mainFrm.objMainTabControl.usrWorkArea.pnlApplicationWorkArea.Controls
				If (area.Name = ctlName) Then
					Return area
				End If
				Dim found As Control = GetWorkAreaControlRecursivly(ctlName, area)
				If (Not IsNothing(found)) Then
					Return found
				End If
			Next
			Return Nothing
		End Function

		Private Shared Function GetWorkAreaControlRecursivly(ByVal ctlName As String, ByVal ctrl As Control) As Control
			Dim mainFrm As MainForm = MainForm.Instance
			' The parameter is reused as the loop variable; For Each evaluates ctrl.Controls once
			' before the loop starts, so the loop still walks the original parent's children.
			For Each ctrl In ctrl.Controls
				If (ctrl.Name = ctlName) Then
					Return ctrl
				End If
				Dim c As Control = GetWorkAreaControlRecursivly(ctlName, ctrl)
				If (Not IsNothing(c)) Then
					Return c
				End If
			Next
			Return Nothing
		End Function

		Friend Shared Function GetWorkAreaContent() As ApplicationWorkArea
			Dim mainFrm As MainForm = MainForm.Instance
			Return mainFrm.objMainTabControl.usrWorkArea
		End Function

		''' <summary>
		''' Returns the text of the first direct child element named "type", or Nothing when there
		''' is none; the name comparison is case-sensitive.
		''' </summary>
		Friend Shared Function GetTypeContentsInItem(ByVal item As XmlNode) As String
			If (item.HasChildNodes) Then
				Dim child As XmlNode
				For Each child In item.ChildNodes
					If (child.Name.Equals("type")) Then
						Return child.InnerText
					End If
				Next child
			End If
			Return Nothing
		End Function

		''' <summary>
		''' Same lookup for a child named "url", but a missing element yields "" rather than
		''' Nothing.
		''' </summary>
		Friend Shared Function GetURLContentsInItem(ByVal item As XmlNode) As String
			If (item.HasChildNodes) Then
				Dim child As XmlNode
				For Each child In item.ChildNodes
					If (child.Name.Equals("url")) Then
						Return child.InnerText
					End If
				Next child
			End If
			Return ""
		End Function

		''' <summary>
		''' Scans every child of the root element and keeps a URL whenever the item's type text
		''' contains itemName, ignoring case. A later match overwrites an earlier one, so the last
		''' matching item wins. itemFound is only ever set to True, so the caller must initialise it
		''' to False. For example, itemName "controllers" matches type "Controllers"; its url
		''' "topics/ctrl.html" has no "HTTP" in it and becomes the designer Html folder +
		''' "/topics/ctrl.html".
		''' </summary>
		Friend Shared Function GetUrl(ByVal xmlFilePath As String, ByVal rootElementName As String, ByVal itemName As String, ByRef itemFound As Boolean) As String
			Dim xPath As String = "/" & rootElementName
			Dim xmlDoc As XmlDocument = New XmlDocument
			Dim item As XmlNode
			Dim itemType As String
			Dim itemUrl As String

			' With no resolver, the document's external references, such as DTDs, are not fetched
			' while it loads.
			xmlDoc.XmlResolver = Nothing
			xmlDoc.Load(xmlFilePath)
			' If the document's root is not rootElementName, this returns Nothing and the next
			' line throws a NullReferenceException.
			Dim mainNode As XmlNode = xmlDoc.SelectSingleNode(xPath)
			Dim children As XmlNodeList = mainNode.ChildNodes
			itemUrl = ""

			For Each item In children
				'Only return the contents in this element if the content in the type element has what we're lookin' for
				itemType = GetTypeContentsInItem(item)
				If (StringUtils.InvariantUCase(itemType).IndexOf(StringUtils.InvariantUCase(itemName)) >= 0) Then
					itemUrl = GetURLContentsInItem(item)
					If StringUtils.InvariantUCase(itemUrl).IndexOf(StringUtils.InvariantUCase("HTTP")) < 0 Then
						itemUrl = Designer.SharedUtils.GetDesignerPath("DesignerUI", "Html") + "/" + itemUrl
					End If
					'We found the item, so return the url that might be stored in the element
					itemFound = True
				End If
			Next

			' Runs even when nothing matched; an empty URL passes through AddVersionNumber
			' unchanged.
			itemUrl = AddVersionNumber(itemUrl)

			'If before we got here and the itemUrl is not the empty string, then return it, otherwise return the empty string because we're hosed.
			Return itemUrl
		End Function

		''' <summary>
		''' Nothing or "" is returned as given. Otherwise every occurrence of the placeholder is
		''' replaced, using a text (case-insensitive) compare from position 1 with count -1. For
		''' example, "help/${Version Number}/a.html" gets the current version string in place of the
		''' token.
		''' </summary>
		Friend Shared Function AddVersionNumber(ByVal url As String) As String
			If IsNothing(url) OrElse url = "" Then
				Return url
			End If

			Dim index As Integer = StringUtils.InvariantUCase(url).IndexOf(StringUtils.InvariantUCase(_versionNumberString))
			If index >= 0 Then
				Dim version As String = Designer.SharedUtils.GetVersionMajorMinorBuild
				url = Strings.Replace(url, _versionNumberString, version, 1, -1, CompareMethod.Text)
			End If
			Return url
		End Function

		''' <summary>
		''' Displays the work area content that belongs to the selected designer tree node
		''' </summary>
		Friend Shared Sub SetDesignerTreeNodeSelected(ByVal treeNode As DesignerTreeNode, Optional ByVal forceRefresh As Boolean = False)
			Dim mainFrm As MainForm = MainForm.Instance

			If (Not mainFrm.objMainTabControl.tabPageDesignAndPreview.Visible AndAlso _
					Not mainFrm.objMainTabControl.tabPageClassPage.Visible AndAlso _
					Not mainFrm.objMainTabControl.tabPageClassControl.Visible) Then
				'** Don't change what is displayed on work area unless one of the designer pages is visible.
				Exit Sub
			End If

			' Identity comparison: a different node object with the same text still counts as a
			' change.
			Dim sameNodeSelected As Boolean = False
			If treeNode Is _lastRenderedNode Then
				sameNodeSelected = True
			End If

			If Not forceRefresh Then
				If sameNodeSelected Then
					'** Nothing needs to change so exit
					Exit Sub
				End If
			End If

			'** If the node changed, then we must full refresh all contents.
			If Not sameNodeSelected Then
				forceRefresh = True
			End If
			' From here on forceRefresh is always True: a different node sets it to True, and the
			' same node only gets this far when the caller forced a refresh. The node is recorded
			' before display, and only when a designer tab is visible.
			_lastRenderedNode = treeNode

			' The cursor that was current before is restored after the Select Case, once the
			' chosen area has been built.
			Dim currentWaitCursor As System.Windows.Forms.Cursor = Windows.Forms.Cursor.Current
			Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

			Select Case treeNode.NodeType
				Case DesignerTreeNode.TreeNodeType.Ascx
					Call WorkAreaManager.SetDesignAndPreviewArea(True, forceRefresh)

				Case DesignerTreeNode.TreeNodeType.Aspx
					Call WorkAreaManager.SetDesignAndPreviewArea(True, forceRefresh)

				Case DesignerTreeNode.TreeNodeType.Master
					Call WorkAreaManager.SetDesignAndPreviewArea(True, forceRefresh)

				Case DesignerTreeNode.TreeNodeType.DatabaseConnection
					' The level check uses the tree view's current selection rather than treeNode.
					' A level-1 selection shows table properties. A connection node two levels
					' below a node titled "Databases" shows a help topic, with "Custom Queries"
					' getting the query dialog topic; all other connection nodes show the database
					' layer topic.
					Dim parentNode As DesignerTreeNode = CType(mainFrm.objTreeView.CurrentSelectedNode, DesignerTreeNode)
					If (parentNode.Level = 1) Then
						Call WorkAreaManager.SetDisplayTablePropertiesArea(True, forceRefresh)
					ElseIf (Not IsNothing(treeNode.Parent) AndAlso Not IsNothing(treeNode.Parent.Parent) AndAlso treeNode.Parent.Parent.Text = "Databases") Then
						If treeNode.Text = "Custom Queries" Then
							ShowHtmlContent(HelpMenuHandler.GetTopicUrl("NewQueryDialog", True))
						Else
							ShowHtmlContent(HelpMenuHandler.GetTopicUrl("DatabaseLayer", True))
						End If
					Else
						ShowHtmlContent(HelpMenuHandler.GetTopicUrl("DatabaseLayer", True))
					End If

				Case DesignerTreeNode.TreeNodeType.DatabaseField
					Call WorkAreaManager.SetDisplayTablePropertiesArea(True, forceRefresh)

				Case DesignerTreeNode.TreeNodeType.DatabaseQuery
					Call WorkAreaManager.SetDisplayTablePropertiesArea(True, forceRefresh)

				Case DesignerTreeNode.TreeNodeType.DatabaseTable
					Call WorkAreaManager.SetDisplayTablePropertiesArea(True, forceRefresh)

				Case DesignerTreeNode.TreeNodeType.DatabaseView
					Call WorkAreaManager.SetDisplayTablePropertiesArea(True, forceRefresh)
				' Generic nodes are matched by reference against the tree view's fixed nodes; a
				' generic node that matches none of them leaves the work area as it was.
				Case DesignerTreeNode.TreeNodeType.Generic
					If treeNode Is mainFrm.objTreeView.RootNode Then
						LoadStartPage()
					ElseIf treeNode Is mainFrm.objTreeView.GeneratedApplicationNode Then
						ShowHtmlContent(HelpMenuHandler.GetTopicUrl("Architecture", True))
					ElseIf treeNode Is mainFrm.objTreeView.PresentationLayerNode Then
						ShowHtmlContent(HelpMenuHandler.GetTopicUrl("PresentationLayer", True))
					ElseIf treeNode Is mainFrm.objTreeView.BusinessLayerNode Then
						ShowHtmlContent(HelpMenuHandler.GetTopicUrl("BusinessLayer", True))
					ElseIf treeNode Is mainFrm.objTreeView.ControllersNode Then
						ShowHtmlContent(HelpMenuHandler.GetTopicUrl("Controllers", True))
					ElseIf treeNode Is mainFrm.objTreeView.DataAccessLayerNode Then
						ShowHtmlContent(HelpMenuHandler.GetTopicUrl("DataAccessLayer", True))
					ElseIf treeNode Is mainFrm.objTreeView.DatabaseLayerNode Then
						ShowHtmlContent(HelpMenuHandler.GetTopicUrl("DatabaseLayer", True))
					ElseIf treeNode Is mainFrm.objTreeView.BaseClassFilesNode Then
						ShowHtmlContent(HelpMenuHandler.GetTopicUrl("GalvaVikBase", True))
					ElseIf treeNode Is mainFrm.objTreeView.DatabaseNode Then
						ShowHtmlContent(HelpMenuHandler.GetTopicUrl("DataValidation", True))
					ElseIf treeNode Is mainFrm.objTreeView.DocumentationNode Then
						ShowHtmlContent(HelpMenuHandler.GetTopicUrl("ApplicationDocumentation", True))
					End If

				Case DesignerTreeNode.TreeNodeType.Folder
					Call WorkAreaManager.SetDisplayPagePropertiesArea(True, forceRefresh)

				Case DesignerTreeNode.TreeNodeType.Html
					Call WorkAreaManager.SetDisplayPagePropertiesSourceArea(True, forceRefresh)

				Case DesignerTreeNode.TreeNodeType.VisualBasicClass
					Call WorkAreaManager.SetDisplayPagePropertiesSourceArea(True, forceRefresh)

				Case DesignerTreeNode.TreeNodeType.VisualBasicCodeBehind
					Call WorkAreaManager.SetDisplayPagePropertiesSourceArea(True, forceRefresh)

				Case DesignerTreeNode.TreeNodeType.CSharpClass
					Call WorkAreaManager.SetDisplayPagePropertiesSourceArea(True, forceRefresh)

				Case DesignerTreeNode.TreeNodeType.CSharpCodeBehind
					Call WorkAreaManager.SetDisplayPagePropertiesSourceArea(True, forceRefresh)

				Case DesignerTreeNode.TreeNodeType.Sql
					Call WorkAreaManager.SetDisplayPagePropertiesSourceArea(True, forceRefresh)

				Case DesignerTreeNode.TreeNodeType.Image
					' For image nodes the Tag text is navigated to directly in the embedded
					' browser.
					If treeNode IsNot Nothing AndAlso treeNode.Tag IsNot Nothing Then
						Call WorkAreaManager.ShowHtmlContent(treeNode.Tag.ToString)
					End If

				Case DesignerTreeNode.TreeNodeType.StyleSheet
					Call WorkAreaManager.SetDisplayPagePropertiesSourceArea(True, forceRefresh)

				Case DesignerTreeNode.TreeNodeType.Config
					Call WorkAreaManager.SetDisplayPagePropertiesSourceArea(True, forceRefresh)

				Case DesignerTreeNode.TreeNodeType.Report
					Call WorkAreaManager.SetDisplayPagePropertiesSourceArea(True, forceRefresh)

				Case DesignerTreeNode.TreeNodeType.Word
					Call WorkAreaManager.SetDisplayPagePropertiesSourceArea(True, forceRefresh)

				Case DesignerTreeNode.TreeNodeType.Sitemap
					Call WorkAreaManager.SetDisplayPagePropertiesSourceArea(True, forceRefresh)

				Case DesignerTreeNode.TreeNodeType.ApplicationDocumentation
					' Shows a local explanatory page, then opens the generated index.html in a
					' browser if it exists; otherwise a message tells the user how to generate the
					' documentation.
					ShowHtmlContent(Designer.SharedUtils.GetDesignerPath("DesignerUI", "Html") & "\ApplicationDocumentation.html")
					Dim appDoc As String = Designer.SharedUtils.GetApplicationDirectory() & "\doc\index.html"
					If System.IO.File.Exists(appDoc) Then
						Call WebBrowserUtils.Browse(appDoc)
					Else
						MessageBox.Show("Documentation for your application has not yet been generated.  Select Build, Generate Documentation to create documentation for your application.", _
							"Documentation Not Yet Generated", MessageBoxButtons.OK, MessageBoxIcon.Information)
					End If
				Case DesignerTreeNode.TreeNodeType.BaseClassesDocumentation
					'Show a URL for a page about the node
					ShowHtmlContent(Designer.SharedUtils.GetDesignerPath("DesignerUI", "Html") & "\ApplicationDocumentation.html")
					Call HelpMenuHandler.BaseClassesDocumentation()

			End Select

			Windows.Forms.Cursor.Current = currentWaitCursor
		End Sub

		''' <summary>
		''' An existing CurrentDesignAndPreviewPage is reused as it is. Only when it is Nothing is a
		''' new one built from the selected node's CBFFile, falling back to the node's Tag and then
		''' to "" when nothing is selected. The panel is rebuilt only when that page isn't already
		''' its first child.
		''' </summary>
		Friend Shared Sub SetDesignAndPreviewArea(ByVal show As Boolean, Optional ByVal forceRefresh As Boolean = False)
			Dim mainFrm As MainForm = MainForm.Instance
			If show Then
				If (mainFrm.objMainTabControl.usrWorkArea.pnlApplicationWorkArea.Controls.Count = 0 OrElse _
					mainFrm.objMainTabControl.usrWorkArea.pnlApplicationWorkArea.Controls.Item(0) IsNot mainFrm.CurrentDesignAndPreviewPage) Then
					Dim fileName As String
					If (mainFrm.CurrentDesignAndPreviewPage Is Nothing) Then
						If mainFrm.objTreeView IsNot Nothing AndAlso mainFrm.objTreeView.CurrentSelectedNode IsNot Nothing Then
							Dim node As DesignerTreeNode = CType(mainFrm.objTreeView.CurrentSelectedNode, DesignerTreeNode)
							fileName = node.CBFFile
							If fileName Is Nothing Then
								If node IsNot Nothing AndAlso node.Tag IsNot Nothing Then
									fileName = node.Tag.ToString()
								End If
							End If

							mainFrm.CurrentDesignAndPreviewPage = New DesignAndPreviewPage(fileName)
						Else
							mainFrm.CurrentDesignAndPreviewPage = New DesignAndPreviewPage("")
						End If
					End If
					mainFrm.CurrentDesignAndPreviewPage.Dock = DockStyle.Fill
					Call WorkAreaManager.ClearWorkArea()
					Call WorkAreaManager.AddWorkAreaContent(mainFrm.CurrentDesignAndPreviewPage)
				End If

				' The refresh runs with layout suspended, and the tab control is re-enabled first
				' because ClearWorkArea may have disabled it.
				If forceRefresh Then
					mainFrm.objPagePropertiesTabControl.Enabled = True 'in case somehow it is disabled
					mainFrm.objPagePropertiesTabControl.SuspendLayout()
					mainFrm.objPagePropertiesTabControl.RefreshContents(True, False)
					mainFrm.objPagePropertiesTabControl.ResumeLayout()
				End If
			Else
				' Hiding empties the panel and forgets the cached page properties reference.
				Call WorkAreaManager.ClearWorkArea()
				_pagePropPage = Nothing
			End If
		End Sub

		''' <summary>
		''' The page properties tab control is swapped in only when it isn't already the first
		''' child; in both cases a forced refresh calls RefreshContents(True, False) on it.
		''' </summary>
		Friend Shared Sub SetDisplayPagePropertiesArea(ByVal show As Boolean, Optional ByVal forceRefresh As Boolean = False)
			Dim mainFrm As MainForm = MainForm.Instance
			If show Then
				If (mainFrm.objMainTabControl.usrWorkArea.pnlApplicationWorkArea.Controls.Count = 0 OrElse _
					mainFrm.objMainTabControl.usrWorkArea.pnlApplicationWorkArea.Controls.Item(0) IsNot mainFrm.objPagePropertiesTabControl) Then
					mainFrm.objPagePropertiesTabControl.Dock = DockStyle.Fill
					_pagePropPage = mainFrm.objPagePropertiesTabControl
					Call WorkAreaManager.ClearWorkArea()
					Call WorkAreaManager.AddWorkAreaContent(_pagePropPage)
				End If

				If forceRefresh Then
					_pagePropPage.RefreshContents(True, False)
				End If
			Else
				Call WorkAreaManager.ClearWorkArea()
				_pagePropPage = Nothing
			End If
		End Sub

		Friend Shared Sub SetDisplayPagePropertiesSourceArea(ByVal show As Boolean, Optional ByVal forceRefresh As Boolean = False)
			Dim mainFrm As MainForm = MainForm.Instance
			If show Then
				' An existing source page is found by name among the panel's direct children; only
				' when it is absent is the main form's instance, created on first use, swapped in.
				_pagePropSourcePage = CType(WorkAreaManager.GetWorkAreaControl(DesignerMainTabControl.PagePropertiesSourcePageName), PagePropertiesSourcePage)
				' Also recorded here so that a later ClearWorkArea disables the page properties
				' tab as well.
				_pagePropPage = mainFrm.objPagePropertiesTabControl
				If IsNothing(_pagePropSourcePage) Then
					If (IsNothing(mainFrm.objPagePropertiesSourcePage)) Then
						mainFrm.objPagePropertiesSourcePage = New PagePropertiesSourcePage(False, True)
					End If
					_pagePropSourcePage = mainFrm.objPagePropertiesSourcePage
					' The page takes the selected tab's background colour so that it blends into
					' the tab.
					_pagePropSourcePage.BackColor = mainFrm.objMainTabControl.tabctrlTabs.SelectedTab.BackColor
					_pagePropSourcePage.Dock = DockStyle.Fill
					Call WorkAreaManager.ClearWorkArea()
					Call WorkAreaManager.AddWorkAreaContent(_pagePropSourcePage)
				End If

				If forceRefresh Then
					_pagePropSourcePage.RefreshContents()
				End If
			Else
				Call WorkAreaManager.ClearWorkArea()
				_pagePropSourcePage = Nothing
			End If
		End Sub

		Friend Shared Sub SetDisplayTablePropertiesArea(ByVal show As Boolean, Optional ByVal forceRefresh As Boolean = False)
			Dim mainFrm As MainForm = MainForm.Instance
			'** We use the one Page Properties tab to show TableProperties Page
			'** since Database Pages have no page properties but they do have settings or properties
			_pagePropPage = mainFrm.objPagePropertiesTabControl
			If show Then
				If IsNothing(_tablePropPage) Then
					_tablePropPage = New TablePropertiesPage
					' A page that has just been created is not refreshed explicitly in this call.
					forceRefresh = False
				End If

				_tablePropPage.Dock = DockStyle.Fill
				Call WorkAreaManager.ClearWorkArea()
				Dim treeNode As DesignerTreeNode = CType(mainFrm.objTreeView.CurrentSelectedNode, DesignerTreeNode)

				' Connection nodes skip table definition setup; tables, views, queries and fields
				' go through it.
				If treeNode.NodeType <> DesignerTreeNode.TreeNodeType.DatabaseConnection Then
					Call _tablePropPage.InitializeTableDefinition()
				End If


				' For field nodes the formula tab is fetched and the table page is not added to
				' the panel here, so the panel stays as ClearWorkArea left it.
				If treeNode.NodeType = DesignerTreeNode.TreeNodeType.DatabaseField Then
					_formulaTabInDatabasesTab = Designer.DatabaseFormulaTabMethods.GetFormulaTab("String")
				Else
					_tablePropPage.SuspendLayout()
					_tablePropPage.Dock = DockStyle.Fill
					' Sizes the page's first child and that child's first child to the page, so
					' the page must contain at least that nesting.
					_tablePropPage.Controls(0).Size = _tablePropPage.Size
					_tablePropPage.Controls(0).Controls(0).Size = _tablePropPage.Controls(0).Size
					_tablePropPage.ResumeLayout()
					Call WorkAreaManager.AddWorkAreaContent(_tablePropPage)
				End If

				If forceRefresh Then
					_tablePropPage.RefreshContents()
				End If

				' ARGB values are compared, so any colour equal to DarkGray or Orange matches. A
				' field node in one of those colours resets the formula tab with True and disables
				' the table page. Any other field node resets it with False and enables the page,
				' and non-field nodes just enable it.
				If _formulaTabInDatabasesTab IsNot Nothing Then
					Dim dbField As Boolean = (treeNode.NodeType = DesignerTreeNode.TreeNodeType.DatabaseField)
					Dim colorMatch As Boolean = (treeNode.ForeColor.ToArgb = Color.DarkGray.ToArgb) OrElse _
												(treeNode.ForeColor.ToArgb = Color.Orange.ToArgb)
					If (dbField And colorMatch) Then
						_formulaTabInDatabasesTab.Reset("String", True)
						TablePropPage.Enabled = False
					ElseIf treeNode.NodeType <> DesignerTreeNode.TreeNodeType.DatabaseField Then
						TablePropPage.Enabled = True
					Else
						_formulaTabInDatabasesTab.Reset("String", False)
						TablePropPage.Enabled = True
					End If
				End If

			Else
				Call WorkAreaManager.ClearWorkArea()
			End If
		End Sub

		''' <summary>
		''' The start page is reused in place when it is the panel's only child. Otherwise the
		''' cached instance, created on first use, is swapped in and the panel takes its background
		''' colour. UpdatePage runs in every case.
		''' </summary>
		Friend Shared Sub LoadStartPage()
			Dim mainFrm As MainForm = MainForm.Instance
			Dim appName As String = Designer.ApplicationFunctions.GetApplicationName
			Dim sp As StartPage
			If (mainFrm.objMainTabControl.usrWorkArea.pnlApplicationWorkArea.Controls.Count = 1 AndAlso _
				TypeOf mainFrm.objMainTabControl.usrWorkArea.pnlApplicationWorkArea.Controls.Item(0) Is StartPage) Then
				sp = CType(mainFrm.objMainTabControl.usrWorkArea.pnlApplicationWorkArea.Controls.Item(0), StartPage)
			Else
				If Not IsNothing(_startPage) Then
					sp = _startPage
				Else
					sp = New StartPage
					_startPage = sp
				End If

				sp.Dock = DockStyle.Fill
				Call WorkAreaManager.ClearWorkArea()
				Call WorkAreaManager.AddWorkAreaContent(sp)
				mainFrm.objMainTabControl.usrWorkArea.pnlApplicationWorkArea.BackColor = sp.BackColor
			End If
			sp.UpdatePage()
		End Sub

		''' <summary>
		''' Does nothing unless the start page is currently the panel's only child.
		''' </summary>
		Friend Shared Sub UpdateStartPage()
			Dim mainFrm As MainForm = MainForm.Instance
			If (mainFrm.objMainTabControl.usrWorkArea.pnlApplicationWorkArea.Controls.Count = 1 AndAlso _
				TypeOf mainFrm.objMainTabControl.usrWorkArea.pnlApplicationWorkArea.Controls.Item(0) Is StartPage) Then
				Dim sp As StartPage
				sp = CType(mainFrm.objMainTabControl.usrWorkArea.pnlApplicationWorkArea.Controls.Item(0), StartPage)
				sp.UpdatePage()
			End If
		End Sub

		Friend Shared Sub ShowHtmlContent(ByVal url As String)
			Dim mainFrm As MainForm = MainForm.Instance
			' Contains also looks through nested children, so a browser sitting inside
			' the work area panel still counts as present.
			If mainFrm.objWebBrowserControl Is Nothing OrElse Not mainFrm.Contains(mainFrm.objWebBrowserControl) Then
				' Recreates the browser control when it is missing or no longer anywhere inside
				' the main form.
				mainFrm.InitializeWebBrowserControl()
			End If

			If (mainFrm.objMainTabControl.usrWorkArea.pnlApplicationWorkArea.Controls.Count = 0 OrElse _
				mainFrm.objMainTabControl.usrWorkArea.pnlApplicationWorkArea.Controls.Item(0) IsNot mainFrm.objWebBrowserControl) Then
				mainFrm.objWebBrowserControl.Dock = DockStyle.Fill
				Call WorkAreaManager.ClearWorkArea()
				Call WorkAreaManager.AddWorkAreaContent(mainFrm.objWebBrowserControl)
			End If

			' The header is hidden and the context menu removed on every call, whatever state an
			' earlier use left the browser in, and only then does navigation start.
			mainFrm.objWebBrowserControl.pnlHeader.Enabled = False
			mainFrm.objWebBrowserControl.pnlHeader.Visible = False
			mainFrm.objWebBrowserControl.SetContextMenu(WebBrowserControl.ContextMenuType.None)
			mainFrm.objWebBrowserControl.Navigate(url)
		End Sub

		Friend Shared Sub InitializeHtmlContent()
			' Shows the designer's local Initialize.html page in the embedded browser.
			Call ShowHtmlContent(Designer.SharedUtils.GetDesignerPath("DesignerUI", "Html") & "\Initialize.html")
		End Sub

	End Class
End Namespace
