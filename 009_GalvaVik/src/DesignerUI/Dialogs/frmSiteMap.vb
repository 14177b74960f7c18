' Edits an ASP.NET sitemap menu file as a tree and writes the result back to the same file. The
' constructor reads the page layout to find the menu orientation, builds a menu builder, and loads
' the sitemap XML into tvSiteMapNodes through FillTree, AddNodeToTree and
' CreateTreeNodeFromXmlNode. Every tree node carries its editable values in its Tag: a
' MenuPropertyGrid on the root and a SitemapPropertyGrid on items. Copy writes the chosen subtree
' to a file named "temp" beside the sitemap, and paste rebuilds nodes from that file. After edits,
' validate colours nodes that share a URL and records them in linkedList for NodeClick to report.
' OK exports the tree through ExportToXml and parseNode, confirms any orientation change, rebuilds
' the menu and deletes the temp file.
#Region "Imports directives"

Imports System.Windows.Forms
Imports System.ComponentModel
Imports System.Drawing
Imports System.IO
Imports System.Text
Imports System.Web.UI
Imports System.Text.RegularExpressions
Imports System.Xml

Imports GalvaVik.DesignerUI.PageBuilder
Imports GalvaVik.DesignerUI.Main
Imports GalvaVik.Designer
Imports GalvaVik.Designer.Globalization

#End Region ' Imports directives


Namespace DesignerUI.Dialogs

    Partial Public Class frmSiteMap
        Inherits System.Windows.Forms.Form

#Region "public constants"

        Public Const o_MenuStyle As String = "MenuStyle"
        Public Const p_MenuSection As String = "NewAppOptions/WebPageControls"

#End Region

        ''' <summary>
        ''' Shared by every instance of this form; frmSiteMap_Load restores the saved size and
        ''' position through it and frmSiteMap_FormClosed stores them again.
        ''' </summary>
        Private Shared _sizeLoc As New SizeLocationUtils()

#Region "public Properties"
        ''' <summary>
        ''' Last backslash-separated segment of the menu items path, set directly through the field
        ''' in the constructor; CreateTreeNodeFromXmlNode uses it as the root node's text.
        ''' </summary>
        Private _shortFileName As String
        Private Property ShortFileName() As String
            Get
                Return _shortFileName
            End Get
            Set(ByVal newValue As String)
                _shortFileName = newValue
            End Set
        End Property

        ''' <summary>
        ''' Path of the sitemap loaded by updateTreeView. OK saves to it, and its folder is where
        ''' copy, paste and cancel find the "temp" file.
        ''' </summary>
        Private _filename As String
        Private Property FileName() As String
            Get
                Return _filename
            End Get
            Set(ByVal newValue As String)
                _filename = newValue
            End Set
        End Property

        ''' <summary>
        ''' Starts as the path passed to the constructor and is then replaced by the unique path
        ''' from GenerateUniqueMenuItemsFileFullPath, which is the file actually opened and edited.
        ''' </summary>
        Private _menuItemsFullPath As String
        Private Property MenuItemsFullPath() As String
            Get
                Return _menuItemsFullPath
            End Get
            Set(ByVal newValue As String)
                _menuItemsFullPath = newValue
            End Set
        End Property

        ''' <summary>
        ''' Position of the last clicked node within its parent, recorded by ClickedNode. New,
        ''' Delete and LineSeparator use it as the insert or remove position in the parent's
        ''' collection, not the node reference.
        ''' </summary>
        Private _selectedNodeIndex As Integer
        Private Property SelectedNodeIndex() As Integer
            Get
                Return _selectedNodeIndex
            End Get
            Set(ByVal newValue As Integer)
                _selectedNodeIndex = newValue
            End Set
        End Property

        ''' <summary>
        ''' Last node passed to ClickedNode; Copy reads it, and tvSiteMapNodes_Click restores the
        ''' tree's selection from it when the tree has none.
        ''' </summary>
        Private _selectedTreeNode As DevComponents.AdvTree.Node
        Public Property SelectedTreeNode() As DevComponents.AdvTree.Node
            Get
                Return _selectedTreeNode
            End Get
            Set(ByVal newValue As DevComponents.AdvTree.Node)
                _selectedTreeNode = newValue
            End Set
        End Property

        ''' <summary>
        ''' Copy stores the original node here, while MoveUp and MoveDown store the deep copy that
        ''' they insert at the new position.
        ''' </summary>
        Private _copiedTreeNode As DevComponents.AdvTree.Node
        Private Property CopiedTreeNode() As DevComponents.AdvTree.Node
            Get
                Return _copiedTreeNode
            End Get
            Set(ByVal newValue As DevComponents.AdvTree.Node)
                _copiedTreeNode = newValue
            End Set
        End Property

        ''' <summary>
        ''' Deep copy taken by Copy. EnableDisableCopyPaste enables Paste as soon as this is not
        ''' Nothing, but PasteNode builds the inserted nodes from the temp file and only clears this
        ''' copy's children.
        ''' </summary>
        Private _pastedTreeNode As DevComponents.AdvTree.Node
        Private Property PastedTreeNode() As DevComponents.AdvTree.Node
            Get
                Return _pastedTreeNode
            End Get
            Set(ByVal newValue As DevComponents.AdvTree.Node)
                _pastedTreeNode = newValue
            End Set
        End Property

        Private _isValidated As Boolean
        Private Property IsValidated() As Boolean
            Get
                Return _isValidated
            End Get
            Set(ByVal newValue As Boolean)
                _isValidated = newValue
            End Set
        End Property

        ''' <summary>
        ''' Shown by the OK button when validate finds two or more items with the same URL.
        ''' </summary>
        Private Const DUPLICATE_MESSAGE As String = "The menu contains one or more duplicate URLs. ASP.NET menu controls may not contain duplicate URLs. Menu items containing duplicate URLs are shown in red."
        ''' <summary>
        ''' Orientation read from the layout by SetMenu; it seeds the root grid's orientation, and
        ''' btnOK_Click compares the two to decide whether the menu must be recreated.
        ''' </summary>
        Private IsHorizontal As Boolean
#End Region

        Private Sub SplitContainer1_Panel2_Paint(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles SplitContainer1.Panel2.Paint

        End Sub

#Region "Declarations"
        Private Const INSTRUCTIONS As String = "Right-click to cut, copy and paste. Drag and drop to move."
        ''' <summary>
        ''' Name of the last clicked node, recorded by ClickedNode.
        ''' </summary>
        Private _treeNodeKey As String

        ''' <summary>
        ''' Screen bounds of a node. MoveDown saves them before moving the selection so that it can
        ''' find the original node again with GetNodeAt and remove it.
        ''' </summary>
        Private nodeLocation As System.Drawing.Rectangle
        Private parentIndex As Integer
        Private nodeLevel As Integer
        Private nodeIndex As Integer
        Private nodeFullPath As String
        ''' <summary>
        ''' Level, index and FullPath of the node at the moment it was copied.
        ''' EnableDisableCopyPaste and PasteNode compare the target against these to keep a node
        ''' from being pasted inside itself.
        ''' </summary>
        Private copiednodeLevel As Integer
        Private copiednodeIndex As Integer
        Private copiednodeFullPath As String
        Private controlKeyPressed As Boolean
        Private predefinedMgr As PredefinedPageManger
        Private sr As System.IO.StreamWriter
        Private doc As New XmlDocument

#End Region

        ''' <summary>
        ''' Discards the edits, because the sitemap is written only by OK. The temp path keeps the
        ''' sitemap's folder with its trailing backslash: "C:\App\Main.sitemap" gives "C:\App\" and
        ''' then "C:\App\temp". A name with no backslash gives LastIndexOf -1 and Substring(0, 0),
        ''' so the path is just "temp", relative to the working directory.
        ''' </summary>
        Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click

            Dim filePath As String = FileName.Substring(0, FileName.LastIndexOf("\") + 1)

            filePath += "temp"

            If File.Exists(filePath) Then
                File.Delete(filePath)
            End If

            Me.Close()

        End Sub

        ''' <summary>
        ''' Uses the mobile grid when the menu builder's device size is Small. menuBuilder must
        ''' already be set by SetMenu, so this must not run before the constructor has called
        ''' SetMenu.
        ''' </summary>
        Private Function CreateSitemapPropertyGrid() As SitemapPropertyGrid
            Dim currentSize As Cdf.Constants.DeviceSizeEnum = menuBuilder.DeviceSize

            If currentSize = Cdf.Constants.DeviceSizeEnum.Small Then
                Return New SitemapPropertyGridMobile()
            End If
            Return New SitemapPropertyGrid()
        End Function

        ''' <summary>
        ''' When the root is selected, the new item is added as its last child. Otherwise it is
        ''' inserted into the selected node's parent at SelectedNodeIndex, which puts it just before
        ''' the selected node. The level passed to CreateEmptyNode is the selected node's level, and
        ''' exceptions are swallowed, so a failed insert leaves the tree unchanged.
        ''' </summary>
        Private Sub NewToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles NewNode.Click

            If (Me.tvSiteMapNodes.SelectedNode Is Nothing) Then
                Exit Sub
            End If

            ' The duplicate records hold references to tree nodes, so they are dropped before the
            ' structure changes.
            linkedList.Clear()
            Dim newtNode As DevComponents.AdvTree.Node = Me.CreateEmptyNode(Me.tvSiteMapNodes.SelectedNode.Level)

            Try
                If Me.tvSiteMapNodes.SelectedNode.Level = 0 Then
                    Me.tvSiteMapNodes.SelectedNode.Nodes.Add(newtNode)
                    Me.tvSiteMapNodes.SelectedNode = newtNode
                Else
                    If Not Me.tvSiteMapNodes.SelectedNode.Parent Is Nothing Then
                        Me.tvSiteMapNodes.SelectedNode.Parent.Nodes.Insert(SelectedNodeIndex, newtNode)
                        Me.tvSiteMapNodes.SelectedNode = newtNode
                    End If
                End If

                Me.PropertyGridEx1.Focus()
            Catch ex As Exception
            End Try

        End Sub

        Private Sub frmSiteMap_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles MyBase.FormClosed
            _sizeLoc.SetValues(Me)
        End Sub

        ''' <summary>
        ''' F1 with no modifier keys opens help. KeyPreview, set in the constructor, lets the form
        ''' see the key before the focused child control does.
        ''' </summary>
        Private Sub Dialog_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
            If e.KeyData = System.Windows.Forms.Keys.F1 AndAlso _
                Not e.Shift AndAlso Not e.Control AndAlso Not e.Alt Then
                btnHelp_Click(sender, Nothing)
            End If
        End Sub

        Dim copiedTree As New DevComponents.AdvTree.AdvTree
        ''' <summary>
        ''' Holds one DuplicateNodes record per node whose URL is shared. validate rebuilds it, and
        ''' structural edits clear it because its entries point at nodes.
        ''' </summary>
        Dim linkedList As New System.Collections.Generic.LinkedList(Of Object)()
        Dim linkedListNode As New System.Collections.Generic.LinkedListNode(Of Object)(New Object)

        ''' <summary>
        ''' Reused for both the sitemap and the temp file; each Load replaces the previous contents.
        ''' </summary>
        Private tmpxmldoc As New XmlDocument

        ''' <summary>
        ''' Device size of the master page that owns the menu items file. It selects the menu
        ''' template and layout path and is passed to AddElement for every exported node.
        ''' </summary>
        Private deviceSize As Cdf.Constants.DeviceSizeEnum
        ''' <summary>
        ''' Wraps the XML document that ExportToXml writes to. Copy and OK each create a new
        ''' instance on their own target file just before exporting.
        ''' </summary>
        Private menuElements As MenuElements

        ''' <summary>
        ''' deviceSize is read before SetMenu runs, because CreateMenuBuilderForMenu passes it to
        ''' the template lookup.
        ''' </summary>
        Public Sub New(ByVal menuItemsPath As String, ByVal layout As String)
            Me.deviceSize = PageUtils.GetMasterPageDeviceSize(menuItemsPath, True)
            ' This call is required by the Windows Form Designer.
            LoadImages()
            InitializeComponent()
            Me.KeyPreview = True

            newNodeNum = 0
            lineSeparatorNum = 0
            Me.tvSiteMapNodes.AllowDrop = True
            Me.IsValidated = False
            Me.lblInstructions.Text = INSTRUCTIONS
            If Not Me.ValidationTree.Nodes Is Nothing Then
                Me.ValidationTree.Nodes.Clear()
            End If
            ' The validation tree gets two empty nodes, because NodeClick and AfterNodeSelect
            ' write their two message lines into Nodes(0) and Nodes(1).
            Me.ValidationTree.Nodes.Add(New DevComponents.AdvTree.Node())
            Me.ValidationTree.Nodes.Add(New DevComponents.AdvTree.Node())

            MenuItemsFullPath = menuItemsPath
            ' SetMenu runs while MenuItemsFullPath still holds the caller's path. As a result,
            ' CreateMenuBuilderForMenu builds from that file, or from a template when it does not
            ' exist, and not from the unique path assigned next.
            SetMenu(layout)

            ' In VB, comparing a String with = Nothing is also true for an empty string, so both
            ' cases take the path from the wizard's menu builder.
            If MenuItemsFullPath = Nothing Then
                MenuItemsFullPath = AppWizardUtils.GenerateUniqueMenuItemsFileFullPath(MainForm.Instance.LoadAppWizard().GetMenuBuilder(Me.deviceSize).MenuDestinationFullPathName)
            Else
                MenuItemsFullPath = AppWizardUtils.GenerateUniqueMenuItemsFileFullPath(menuItemsPath)
            End If
            menuElements = New MenuElements(MenuItemsFullPath, True)

            If Not menuElements.Doc Is Nothing Then
                ' For example, "C:\App\Menu\Main.sitemap" splits into four parts and the last,
                ' "Main.sitemap", becomes the root node's label.
                Dim pathParts() As String = MenuItemsFullPath.Split("\"c)
                Me._shortFileName = pathParts(pathParts.Length - 1)
                If (Me._shortFileName.ToLower().Contains(".sitemap")) Then
                    Me._shortFileName.ToLower()
                End If
                URLHashTable = New System.Collections.Hashtable

                If Not (MenuItemsFullPath Is Nothing OrElse MenuItemsFullPath.Trim() = "") Then
                    Try

                        ' Layout and tree painting are suspended while the whole file is turned
                        ' into nodes. validate(True) then colours and expands any duplicates so
                        ' they are visible when the dialog opens.
                        Me.SuspendLayout()
                        Me.tvSiteMapNodes.BeginUpdate()

                        updateTreeView(MenuItemsFullPath)

                        Me.tvSiteMapNodes.EndUpdate()
                        Me.ResumeLayout()
                        Me.validate(True)
                    Catch
                        WizardUtils.ShowError(MainForm.Instance, "Failed to open Menu sitemap file. ", "The file: " + MenuItemsFullPath + " does not exist")
                    End Try
                Else
                    MessageBox.Show("No menu sitemap file to show")
                End If

            Else
                ' When MenuElements could not load a document, the tree control reference is
                ' dropped and no file is shown.
                Me.tvSiteMapNodes = Nothing
            End If

        End Sub
        Friend imageCut As System.Drawing.Image
        Friend imageCopy As System.Drawing.Image
        Friend imagePaste As System.Drawing.Image
        Friend imageDelete As System.Drawing.Image
        Friend imageQuestion As System.Drawing.Image

        ''' <summary>
        ''' Cuts 16x16 icons from the standard image strip by position number. imageQuestion is the
        ''' warning icon that NodeClick puts on nodes with a duplicate URL.
        ''' </summary>
        Private Sub LoadImages()
            Dim standardImages As System.Drawing.Image = MainForm.LoadImageResource("Standard16.gif")
            Me.imageCopy = MainForm.Instance.GetSubImage(standardImages, 4, New Size(16, 16))
            Me.imageCut = MainForm.Instance.GetSubImage(standardImages, 3, New Size(16, 16))
            Me.imagePaste = MainForm.Instance.GetSubImage(standardImages, 5, New Size(16, 16))
            Me.imageDelete = MainForm.Instance.GetSubImage(standardImages, 6, New Size(16, 16))
            Me.imageQuestion = MainForm.LoadImageResource("warning.png")
        End Sub

        ''' <summary>
        ''' Records the path as FileName, so the temp path and the save target both derive from it.
        ''' Filling starts at the first child of the document element, which
        ''' CreateTreeNodeFromXmlNode recognises as the root because its grandparent is the
        ''' document. Any failure is caught and its message is put into the tree's Text.
        ''' </summary>
        Private Sub updateTreeView(ByVal sitemapPath As String)
            Try
                Me._filename = sitemapPath
                Me.tvSiteMapNodes.Nodes.Clear()

                Me.tvSiteMapNodes.Show()

                Me.tmpxmldoc.Load(sitemapPath)

                Me.FillTree(Me.tmpxmldoc.DocumentElement.FirstChild, Me.tvSiteMapNodes.Nodes)
                Me.tvSiteMapNodes.ContextMenuStrip = Me.ContextMenuStrip1
                If Not Me.tvSiteMapNodes.Nodes Is Nothing Then
                    Me.tvSiteMapNodes.SelectedNode = Me.tvSiteMapNodes.Nodes(0)
                End If

                ' Throws when the file produced no nodes; the catch below then shows the message.
                Me.tvSiteMapNodes.Nodes(0).Expand()

                Me.tvSiteMapNodes.NodeStyle = Me.ElementStyle1
                Me.tvSiteMapNodes.Refresh()
            Catch ex As Exception
                Me.tvSiteMapNodes.Text = ex.Message
            End Try
        End Sub

        ''' <summary>
        ''' Walks the XML depth first. Each element becomes a tree node, and its XML children are
        ''' added under that node's own collection. Only Nothing, Text and CDATA are skipped, so
        ''' other node kinds such as XML comments still reach CreateTreeNodeFromXmlNode and get a
        ''' node titled by their node name.
        ''' </summary>
        Private Sub FillTree(ByRef node As XmlNode, ByVal parentnode As DevComponents.AdvTree.NodeCollection)
            If ((node Is Nothing) OrElse (node.NodeType = XmlNodeType.Text) OrElse (node.NodeType = XmlNodeType.CDATA)) Then
                Exit Sub
            End If
            Dim NewNodeCollection As DevComponents.AdvTree.NodeCollection = Me.AddNodeToTree(node, parentnode)

            For Each childNode As XmlNode In node.ChildNodes
                Me.FillTree(childNode, NewNodeCollection)
            Next
        End Sub

        ''' <summary>
        ''' Returns the new node's child collection so that FillTree nests the next level inside it.
        ''' When no node is created, the parent's collection is returned instead, and the XML
        ''' children land one level up. With a Nothing parent the node is built but not attached.
        ''' </summary>
        Private Function AddNodeToTree(ByRef node As XmlNode, ByVal parentnode As DevComponents.AdvTree.NodeCollection) As DevComponents.AdvTree.NodeCollection
            Dim NewTreeNode As DevComponents.AdvTree.Node = Me.CreateTreeNodeFromXmlNode(node)
            If NewTreeNode Is Nothing Then
                Return parentnode
            End If
            If Not parentnode Is Nothing Then
                parentnode.Add(NewTreeNode)
            End If
            Return NewTreeNode.Nodes
        End Function

        ''' <summary>
        ''' The root of the sitemap, the child of the document element, gets the file name as text
        ''' and a MenuPropertyGrid seeded from IsHorizontal. Every other node gets a
        ''' SitemapPropertyGrid filled from its attributes. Its text is the title with {resource}
        ''' tokens resolved, or the element name when there is no title.
        ''' </summary>
        Private Function CreateTreeNodeFromXmlNode(ByRef node As XmlNode) As DevComponents.AdvTree.Node
            Dim NewTreeNode As New DevComponents.AdvTree.Node
            Dim NewPropertyGrid As MenuPropertyGrid

            ' Needs a grandparent; FillTree's starting node has the document as its grandparent,
            ' which makes it the root.
            If String.Equals(node.ParentNode.ParentNode.Name.Trim(), "#document") Then
                NewTreeNode = New DevComponents.AdvTree.Node
                NewTreeNode.Text = _shortFileName

                NewPropertyGrid = New MenuPropertyGrid
                If Me.IsHorizontal Then
                    NewPropertyGrid.Orientaion = "Horizontal"
                Else
                    NewPropertyGrid.Orientaion = "Vertical"
                End If

                NewTreeNode.Tag = NewPropertyGrid
            Else

                ' A node with children and no title shows its element name untruncated. A leaf's
                ' element name goes through TruncateMenuIfNeeded for the device size.
                If node.HasChildNodes And node.FirstChild IsNot Nothing Then
                    If (node.Attributes IsNot Nothing) AndAlso (node.Attributes.Count > 0) Then
                        If (node.Attributes("title") IsNot Nothing) Then
                            NewTreeNode = New DevComponents.AdvTree.Node
                            NewTreeNode.Text = Me.ReplaceTextWithResourceValue(node.Attributes("title").Value.ToString)
                        Else
                            NewTreeNode = New DevComponents.AdvTree.Node
                            NewTreeNode.Text = node.Name
                        End If
                    Else
                        NewTreeNode = New DevComponents.AdvTree.Node
                        NewTreeNode.Text = node.Name
                    End If
                ElseIf node.NodeType <> XmlNodeType.CDATA Then
                    If (node.Attributes IsNot Nothing) AndAlso (node.Attributes.Count > 0) Then
                        If (node.Attributes("title") IsNot Nothing) Then
                            Me.ReplaceTextWithResourceValue(PredefinedMenuBuilder.TruncateMenuIfNeeded(node.Attributes("title").Value.ToString, menuBuilder.DeviceSize))

                            NewTreeNode = New DevComponents.AdvTree.Node
                            ' A titled node shows the untruncated title, while
                            ' SetPropertyGridValues stores the truncated title in the grid that is
                            ' later saved.
                            NewTreeNode.Text = Me.ReplaceTextWithResourceValue(node.Attributes("title").Value.ToString)

                        Else
                            NewTreeNode = New DevComponents.AdvTree.Node
                            NewTreeNode.Text = PredefinedMenuBuilder.TruncateMenuIfNeeded(node.Name, menuBuilder.DeviceSize)
                        End If
                    Else
                        NewTreeNode = New DevComponents.AdvTree.Node
                        NewTreeNode.Text = PredefinedMenuBuilder.TruncateMenuIfNeeded(node.Name, menuBuilder.DeviceSize)
                    End If
                End If

                Dim propertyGrid As SitemapPropertyGrid = Me.CreateSitemapPropertyGrid()
                SetPropertyGridValues(node, propertyGrid)
                NewTreeNode.Tag = propertyGrid
            End If
            ' Name keeps the raw title and only Text gets "<" turned into "&lt;". The saved title
            ' comes from the Tag's grid, so this escaping never reaches the file.
            NewTreeNode.Name = NewTreeNode.Text
            If NewTreeNode.Text.Contains("<") Then
                NewTreeNode.Text = NewTreeNode.Text.Replace("<", "&lt;")
            End If
            NewTreeNode.Visible = True
            NewTreeNode.Style = Me.ElementStyle1
            Return NewTreeNode
        End Function

        ''' <summary>
        ''' Builds the menu builder and then reads the orientation from the layout XML. The layout
        ''' is deserialized into a LayoutDefinition, and every non-empty Layout, Row and Cell value
        ''' is parsed as ASPX markup. Each tag with an Orientation attribute overwrites
        ''' IsHorizontal, so the last one found wins. With no such attribute anywhere, IsHorizontal
        ''' keeps its default of False.
        ''' </summary>
        Private Function SetMenu(ByVal layoutDefString As String)
            Me.menuBuilder = Me.CreateMenuBuilderForMenu(AppInfoSettings.Current.GetOptionString("Theme", Nothing, "", Cdf.Constants.DeviceSizeEnum.Large), SharedUtils.GetApplicationDirectory())


            Dim orientation As String

            ' StringReader throws on a Nothing string, so the constructor needs a layout
            ' definition string that can be deserialized.
            Dim sReader As New System.IO.StringReader(layoutDefString)
            Dim reader As New System.Xml.XmlTextReader(sReader)
            Dim serializer As New System.Xml.Serialization.XmlSerializer(GetType(GalvaVik.Designer.LayoutDefinition))
            Dim DocumentData As GalvaVik.Designer.LayoutDefinition = serializer.Deserialize(reader)
            ' One parser is reused for all cells; its tag list is read right after each Parse
            ' call.
            Dim doc As New Parser.ASPXParser()

            orientation = ""
            Dim aspchild As Parser.Tag
            If Not DocumentData Is Nothing Then
                If Not DocumentData.Layout Is Nothing Then
                    For Each datalyt As DataLayout In DocumentData.Layout
                        If Not datalyt.Row Is Nothing Then
                            For Each row As RowControl In datalyt.Row
                                If Not row.Cell Is Nothing Then
                                    For Each column As ColumnControl In row.Cell
                                        If Not column.Value Is Nothing Then
                                            column.Value = column.Value.Trim()
                                            If Not column.Value = "" Then
                                                doc.Parse(column.Value)
                                                Dim children As System.Collections.ArrayList = doc.GenAndAspInAllDomLevel
                                                For Each aspchild In children
                                                    If Not aspchild.Attributes("Orientation") Is Nothing Then
                                                        orientation = aspchild.Attributes("Orientation").Value
                                                        ' The comparisons are exact and case-sensitive after
                                                        ' trimming. " Horizontal " becomes "Horizontal" and
                                                        ' sets True, "" or "Vertical" sets False, and
                                                        ' "vertical" in lower case also sets True.
                                                        If orientation.Trim().Equals("") Or orientation.Trim().Equals("Vertical") Then
                                                            Me.IsHorizontal = False
                                                        Else
                                                            Me.IsHorizontal = True
                                                        End If
                                                    End If
                                                Next
                                            End If
                                        End If
                                    Next
                                End If
                            Next
                        End If
                    Next
                End If
            End If
            reader.Close()
        End Function

        Private menuBuilder As PredefinedMenuBuilder
        ''' <summary>
        ''' When there is no usable items file, a builder is made from the standard menu template
        ''' for the theme and device size, with a new unique layout path. The result is Nothing when
        ''' no template exists. An existing file is opened directly, with empty strings for the
        ''' other two arguments.
        ''' </summary>
        Private Function CreateMenuBuilderForMenu(ByVal theme As String, ByVal appPath As String) As PredefinedMenuBuilder
            Dim itemsPath As String = Me.MenuItemsFullPath

            If itemsPath Is Nothing OrElse itemsPath.Trim() = "" OrElse (Not File.Exists(itemsPath)) Then
                Dim menuTemplate As PanelTemplate = PanelTemplateManager.GetStandardMenuTemplate(theme, Me.deviceSize)
                If menuTemplate Is Nothing Then
                    Return Nothing
                Else
                    itemsPath = AppWizardUtils.GenerateUniqueMenuLayoutFullPath(menuTemplate, Me.deviceSize)
                    Dim menuItemsRelativePath As String = BaseClasses.Utils.FileUtils.GetRelativePathFromFullPath(appPath, itemsPath)
                    Return New PredefinedMenuBuilder(menuTemplate, itemsPath, appPath, menuTemplate.DeviceSize)
                End If
            Else
                Return New PredefinedMenuBuilder(itemsPath, "", "", Me.deviceSize)
            End If
        End Function

        ''' <summary>
        ''' Replaces each {key} with its localized text by taking the first "{" and the first "}" on
        ''' every pass. A key that translates to itself is wrapped as `key^ so the loop cannot match
        ''' it again, and the markers turn back into braces at the end. "Home {Welcome}" with the
        ''' translation "Hello" gives "Home Hello"; with no translation it gives "Home `Welcome^"
        ''' and then "Home {Welcome}". Replace changes every copy of the same {key} in one pass.
        ''' </summary>
        Private Function ReplaceTextWithResourceValue(ByVal value As String) As String
            Dim regex As New Regex("{")
            While (regex.IsMatch(value) And System.Text.RegularExpressions.Regex.IsMatch(value, "}"))
                Dim startindex As Integer = regex.Match(value).Index + regex.Match(value).Length
                If System.Text.RegularExpressions.Regex.IsMatch(value, "}") Then
                    Dim endindex As Integer = System.Text.RegularExpressions.Regex.Match(value, "}").Index
                    Dim resource As String = value.Substring(startindex, (endindex - startindex))
                    Dim resourcevalue As String = GalvaVik.Designer.Globalization.G10NRoutines.GetLocalizedStringTranslation(value.Substring(startindex, (endindex - startindex)))
                    If resource.Equals(resourcevalue) Then
                        Dim str As String = "`"
                        str = str + resourcevalue + "^"
                        value = value.Replace(value.Substring((startindex - 1), (endindex - startindex) + 2), str)
                    Else
                        value = value.Replace(value.Substring((startindex - 1), (endindex - startindex) + 2), resourcevalue)
                    End If
                End If
            End While
            value = value.Replace("`", "{")
            value = value.Replace("^", "}")
            Return value
        End Function

        ''' <summary>
        ''' Attributes are read one by one. An absent attribute leaves the grid's empty default for
        ''' that attribute alone.
        ''' </summary>
        Private Sub SetPropertyGridValues(ByVal node As XmlNode, ByRef sitemapPropertyGrid As SitemapPropertyGrid)
            ' An exception on one attribute skips the ones after it, which keep the grid's
            ' defaults. Only the title is truncated for the device size.
            Try
                sitemapPropertyGrid.NodeTitle = PredefinedMenuBuilder.TruncateMenuIfNeeded(If(node.Attributes("title")?.Value, ""), menuBuilder.DeviceSize)
                sitemapPropertyGrid.Description = If(node.Attributes("description")?.Value, "")
                sitemapPropertyGrid.Url = If(node.Attributes("url")?.Value, "")
                sitemapPropertyGrid.Imageurl = If(node.Attributes("imageUrl")?.Value, "")
                sitemapPropertyGrid.Roles = If(node.Attributes("roles")?.Value, "")
            Catch ex As Exception
            End Try
        End Sub

        ''' <summary>
        ''' Collapses the currently selected node, which may differ from the node that raised the
        ''' event.
        ''' </summary>
        Private Sub tvSiteMapNodes_AfterCollapse(ByVal sender As Object, ByVal e As DevComponents.AdvTree.AdvTreeNodeEventArgs) Handles tvSiteMapNodes.AfterCollapse
            Me.tvSiteMapNodes.SelectedNode.Collapse()
        End Sub

        Private Sub tvSiteMapNodes_BackColorChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tvSiteMapNodes.BackColorChanged
        End Sub

        ''' <summary>
        ''' Selects the node under the pointer before the context menu opens, which also raises
        ''' AfterNodeSelect. A right-click on empty space detaches the menu so that nothing pops up.
        ''' </summary>
        Private Sub tvSiteMapNodes_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles tvSiteMapNodes.MouseDown
            'Get the mouse down node
            Dim MovedNode As DevComponents.AdvTree.Node

            Dim NewtreeView As DevComponents.AdvTree.AdvTree = CType(sender, DevComponents.AdvTree.AdvTree)
            MovedNode = NewtreeView.GetNodeAt(e.X, e.Y)
            If e.Button = Windows.Forms.MouseButtons.Right AndAlso MovedNode Is Nothing Then
                Me.tvSiteMapNodes.ContextMenuStrip = Nothing
            End If

            If MovedNode IsNot Nothing Then
                NewtreeView.SelectedNode = MovedNode
                Me.EnableDisableCopyPaste(MovedNode)
            End If

        End Sub

        ''' <summary>
        ''' Records the right-clicked node as the current one. With no node under the pointer,
        ''' ClickedNode clears SelectedTreeNode, its read of Index throws and is swallowed, and the
        ''' menu is detached.
        ''' </summary>
        Private Sub tvSiteMapNodes_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles tvSiteMapNodes.MouseUp
            If e.Button = Windows.Forms.MouseButtons.Right Then

                Dim MovedNode As DevComponents.AdvTree.Node

                Dim NewtreeView As DevComponents.AdvTree.AdvTree = CType(sender, DevComponents.AdvTree.AdvTree)
                MovedNode = NewtreeView.GetNodeAt(e.X, e.Y)

                Me.ClickedNode(MovedNode)
                If MovedNode IsNot Nothing Then
                    Me.EnableDisableCopyPaste(MovedNode)
                Else
                    Me.tvSiteMapNodes.ContextMenuStrip = Nothing
                End If
            End If
        End Sub

        ''' <summary>
        ''' Sets the context menu items from the selection and from what was copied. Items 3, 4, 5,
        ''' 7 and 8 are Copy, Paste, Delete, MoveUp and MoveDown. On the root, Copy, Delete and the
        ''' moves are off. Paste is on at the copied node itself and off at any node deeper under a
        ''' path that contains the copied path. Where nothing has been copied, Paste is off.
        ''' </summary>
        Private Sub EnableDisableCopyPaste(ByVal node As DevComponents.AdvTree.Node)

            If Me.tvSiteMapNodes.SelectedNode Is Nothing Then
                Me.tvSiteMapNodes.ContextMenuStrip.Items(0).Enabled = False
                Me.tvSiteMapNodes.ContextMenuStrip.Items(1).Enabled = False
                Me.tvSiteMapNodes.ContextMenuStrip.Items(3).Enabled = False      'copy
                Me.tvSiteMapNodes.ContextMenuStrip.Items(4).Enabled = False      'paste
                Me.tvSiteMapNodes.ContextMenuStrip.Items(5).Enabled = False      'delete
                Me.tvSiteMapNodes.ContextMenuStrip.Items(7).Enabled = False      'MoveUp
                Me.tvSiteMapNodes.ContextMenuStrip.Items(8).Enabled = False      'MoveDown
                Exit Sub
            End If

            ' The mouse handlers may have set the menu to Nothing, so it is attached again before
            ' its items are changed.
            Me.tvSiteMapNodes.ContextMenuStrip = Me.ContextMenuStrip1
            If (Me.tvSiteMapNodes.SelectedNode.Level = 0) Then
                Me.tvSiteMapNodes.ContextMenuStrip.Items(0).Enabled = True
                Me.tvSiteMapNodes.ContextMenuStrip.Items(1).Enabled = False
                Me.tvSiteMapNodes.ContextMenuStrip.Items(3).Enabled = False      'copy
                Me.tvSiteMapNodes.ContextMenuStrip.Items(5).Enabled = False      'delete
                Me.tvSiteMapNodes.ContextMenuStrip.Items(7).Enabled = False      'MoveUp
                Me.tvSiteMapNodes.ContextMenuStrip.Items(8).Enabled = False      'MoveDown

                If PastedTreeNode Is Nothing Then
                    Me.tvSiteMapNodes.ContextMenuStrip.Items(4).Enabled = False
                Else
                    Me.tvSiteMapNodes.ContextMenuStrip.Items(4).Enabled = True
                End If
            ElseIf Not Me.tvSiteMapNodes.ContextMenuStrip Is Nothing Then
                If PastedTreeNode Is Nothing Then
                    Me.tvSiteMapNodes.ContextMenuStrip.Items(0).Enabled = True
                    Me.tvSiteMapNodes.ContextMenuStrip.Items(1).Enabled = True
                    Me.tvSiteMapNodes.ContextMenuStrip.Items(3).Enabled = True
                    Me.tvSiteMapNodes.ContextMenuStrip.Items(5).Enabled = True      'delete
                    Me.tvSiteMapNodes.ContextMenuStrip.Items(7).Enabled = True      'MoveUp
                    Me.tvSiteMapNodes.ContextMenuStrip.Items(8).Enabled = True      'MoveDown

                    Me.tvSiteMapNodes.ContextMenuStrip.Items(4).Enabled = False
                ElseIf node Is Nothing Then
                    Exit Sub
                ElseIf node.FullPath.Equals(copiednodeFullPath) Then

                    Me.tvSiteMapNodes.ContextMenuStrip.Items(0).Enabled = True
                    Me.tvSiteMapNodes.ContextMenuStrip.Items(1).Enabled = True
                    Me.tvSiteMapNodes.ContextMenuStrip.Items(3).Enabled = True
                    Me.tvSiteMapNodes.ContextMenuStrip.Items(5).Enabled = True      'delete
                    Me.tvSiteMapNodes.ContextMenuStrip.Items(7).Enabled = True      'MoveUp
                    Me.tvSiteMapNodes.ContextMenuStrip.Items(8).Enabled = True      'MoveDown

                    Me.tvSiteMapNodes.ContextMenuStrip.Items(4).Enabled = True

                ElseIf node.FullPath.Contains(copiednodeFullPath) Then
                    If node.Level > copiednodeLevel Then

                        Me.tvSiteMapNodes.ContextMenuStrip.Items(0).Enabled = True
                        Me.tvSiteMapNodes.ContextMenuStrip.Items(1).Enabled = True
                        Me.tvSiteMapNodes.ContextMenuStrip.Items(3).Enabled = True
                        Me.tvSiteMapNodes.ContextMenuStrip.Items(5).Enabled = True      'delete
                        Me.tvSiteMapNodes.ContextMenuStrip.Items(7).Enabled = True      'MoveUp
                        Me.tvSiteMapNodes.ContextMenuStrip.Items(8).Enabled = True      'MoveDown

                        Me.tvSiteMapNodes.ContextMenuStrip.Items(4).Enabled = False
                    ElseIf node.Level = copiednodeLevel Then
                        If node.Index <> copiednodeIndex Then

                            Me.tvSiteMapNodes.ContextMenuStrip.Items(0).Enabled = True
                            Me.tvSiteMapNodes.ContextMenuStrip.Items(1).Enabled = True
                            Me.tvSiteMapNodes.ContextMenuStrip.Items(3).Enabled = True
                            Me.tvSiteMapNodes.ContextMenuStrip.Items(4).Enabled = True
                            Me.tvSiteMapNodes.ContextMenuStrip.Items(5).Enabled = True      'delete
                            Me.tvSiteMapNodes.ContextMenuStrip.Items(7).Enabled = True      'MoveUp
                            Me.tvSiteMapNodes.ContextMenuStrip.Items(8).Enabled = True      'MoveDown
                        End If
                    End If

                Else

                    Me.tvSiteMapNodes.ContextMenuStrip.Items(0).Enabled = True
                    Me.tvSiteMapNodes.ContextMenuStrip.Items(1).Enabled = True
                    Me.tvSiteMapNodes.ContextMenuStrip.Items(3).Enabled = True
                    Me.tvSiteMapNodes.ContextMenuStrip.Items(4).Enabled = True
                    Me.tvSiteMapNodes.ContextMenuStrip.Items(5).Enabled = True      'delete
                    Me.tvSiteMapNodes.ContextMenuStrip.Items(7).Enabled = True      'MoveUp
                    Me.tvSiteMapNodes.ContextMenuStrip.Items(8).Enabled = True      'MoveDown

                End If

            End If
        End Sub

        ''' <summary>
        ''' The root cannot be copied. The selected subtree is written to the temp file with the
        ''' node itself as the first element. A new MenuElements must point at that file first,
        ''' because ExportToXml writes to whatever document menuElements holds. Pasting rebuilds
        ''' from this file, so each paste gets new nodes and new property grids.
        ''' </summary>
        Private Sub CopyToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Copy.Click
            If Not Me.SelectedTreeNode Is Nothing Then
                If Me.SelectedTreeNode.Level > 0 Then

                    Me.nodeLocation = Me.SelectedTreeNode.Bounds
                    Me.CopiedTreeNode = Me.SelectedTreeNode

                    Me.copiednodeLevel = Me.SelectedTreeNode.Level
                    Me.copiednodeIndex = Me.SelectedTreeNode.Index
                    Me.copiednodeFullPath = Me.SelectedTreeNode.FullPath
                    PastedTreeNode = Me.SelectedTreeNode.DeepCopy()

                    Dim filePath As String = FileName.Substring(0, FileName.LastIndexOf("\") + 1)

                    filePath += "temp"
                    menuElements = New MenuElements(filePath, True)

                    Me.ExportToXml(Me.SelectedTreeNode, filePath, True)

                End If
            End If
            Me.EnableDisableCopyPaste(Me.SelectedTreeNode)
        End Sub
        ''' <summary>
        ''' The duplicate records are dropped before the tree changes; PasteNode runs validate again
        ''' once it has finished.
        ''' </summary>
        Private Sub PasteToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Paste.Click

            linkedList.Clear()
            Me.PasteNode()

            Me.validate(True)
        End Sub

        ''' <summary>
        ''' The root has no parent and cannot be deleted. Removal uses SelectedNodeIndex from the
        ''' last click, checked against the parent's child count, and not the selected node
        ''' reference.
        ''' </summary>
        Private Sub DeleteToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Delete.Click
            If Me.tvSiteMapNodes.SelectedNode Is Nothing OrElse Me.tvSiteMapNodes.SelectedNode.Parent Is Nothing Then
                Exit Sub
            End If

            linkedList.Clear()

            If (Me.SelectedNodeIndex < Me.tvSiteMapNodes.SelectedNode.Parent.Nodes.Count) Then
                Me.tvSiteMapNodes.SelectedNode.Parent.Nodes.RemoveAt(Me.SelectedNodeIndex)
            End If

            Me.validate(True)

        End Sub

        ''' <summary>
        ''' The counter is incremented before use and starts at zero in the constructor, so the
        ''' first new item shows "New Menu Title1". The grid title has no number, and since the grid
        ''' is what gets saved, the number never reaches the file. The image URL is empty for Small
        ''' devices. Outside the modern family, level 1 uses bullet 1 unless the application type is
        ''' mlm, other levels use bullet 2, and the modern family keeps the grid's default.
        ''' </summary>
        Private Function CreateEmptyNode(ByVal level As Integer) As DevComponents.AdvTree.Node
            Me.newNodeNum = Me.newNodeNum + 1
            Dim newtNode As New DevComponents.AdvTree.Node
            newtNode.Text = "New Menu Title"
            newtNode.Text = (newtNode.Text + Me.newNodeNum.ToString())
            newtNode.Name = newtNode.Text
            Me.tvSiteMapNodes.ContextMenuStrip = Me.ContextMenuStrip1
            Dim sitemapGrid As SitemapPropertyGrid = Me.CreateSitemapPropertyGrid()

            sitemapGrid.NodeTitle = "New Menu Title"
            sitemapGrid.Url = ""
            If menuBuilder.DeviceSize = Cdf.Constants.DeviceSizeEnum.Small Then
                sitemapGrid.Imageurl = ""
            Else
                If Not SharedUtils.IsModernFamily() Then
                    If (level = 1) Then
                        If Not AppInfoSettings.Current.GetAppType() = SharedUtils.ApplicationProjectType.mlm Then
                            sitemapGrid.Imageurl = "../Images/MLMBullet1.gif"
                        End If
                    Else
                        sitemapGrid.Imageurl = "../Images/MLMBullet2.gif"
                    End If
                End If
            End If

            newtNode.Tag = sitemapGrid
            Return newtNode
        End Function
        ''' <summary>
        ''' Rebuilds the copied subtree from the temp file into a scratch tree. The temp file's
        ''' first element below the document element becomes a root-like node, and the copied node
        ''' is its first child, hence pastedTree.Nodes(0).Nodes(0). On the root the copy is added as
        ''' its last child; at other levels it is inserted at the selected node's index. Exceptions
        ''' are swallowed, and validate runs either way.
        ''' </summary>
        Private Sub PasteNode()
            Try
                If Me.tvSiteMapNodes.SelectedNode Is Nothing Then Exit Sub

                If Me.tvSiteMapNodes.SelectedNode.Level = 0 Then
                    Dim filePath As String = FileName.Substring(0, FileName.LastIndexOf("\") + 1)

                    filePath += "temp"
                    tmpxmldoc.Load(filePath)

                    Dim pastedTree As New DevComponents.AdvTree.AdvTree

                    Me.PastedTreeNode.Nodes.Clear()
                    Me.SuspendLayout()

                    Me.FillTree(Me.tmpxmldoc.DocumentElement.FirstChild, pastedTree.Nodes)

                    Me.tvSiteMapNodes.SelectedNode.Nodes.Add(pastedTree.Nodes(0).Nodes(0))
                    Me.tvSiteMapNodes.SelectedNode = Me.tvSiteMapNodes.SelectedNode.Nodes(0)
                    Me.ResumeLayout()
                    Me.tvSiteMapNodes.SelectedNode.ExpandAll()
                    Me.tvSiteMapNodes.SelectedNode.Expand()

                ElseIf Not Me.tvSiteMapNodes.SelectedNode.Level = 0 Then
                    ' When the target lies deeper under a path that contains the copied path,
                    ' nothing is inserted; only the menu states are set, with Paste off.
                    If Me.tvSiteMapNodes.SelectedNode.FullPath.Contains(copiednodeFullPath) Then
                        If Me.tvSiteMapNodes.SelectedNode.Level > copiednodeLevel Then

                            If Not Me.tvSiteMapNodes.ContextMenuStrip Is Nothing Then

                                Me.tvSiteMapNodes.ContextMenuStrip.Items(0).Enabled = True
                                Me.tvSiteMapNodes.ContextMenuStrip.Items(1).Enabled = True
                                Me.tvSiteMapNodes.ContextMenuStrip.Items(3).Enabled = True      'copy
                                Me.tvSiteMapNodes.ContextMenuStrip.Items(2).Enabled = True
                                Me.tvSiteMapNodes.ContextMenuStrip.Items(5).Enabled = True      'delete
                                Me.tvSiteMapNodes.ContextMenuStrip.Items(4).Enabled = False      'paste

                            End If
                        ElseIf Me.tvSiteMapNodes.SelectedNode.Level = copiednodeLevel Then
                            If Not Me.tvSiteMapNodes.Parent Is Nothing Then

                                Dim filePath As String = FileName.Substring(0, FileName.LastIndexOf("\") + 1)

                                filePath += "temp"
                                tmpxmldoc.Load(filePath)
                                Dim pastedTree As New DevComponents.AdvTree.AdvTree


                                Me.PastedTreeNode.Nodes.Clear()
                                Me.SuspendLayout()

                                Me.FillTree(Me.tmpxmldoc.DocumentElement.FirstChild, pastedTree.Nodes)

                                pastedTree.ContextMenuStrip = Me.ContextMenuStrip1

                                Me.tvSiteMapNodes.SelectedNode.Parent.Nodes.Insert(Me.tvSiteMapNodes.SelectedNode.Index, pastedTree.Nodes(0).Nodes(0))
                                Me.tvSiteMapNodes.SelectedNode = Me.tvSiteMapNodes.SelectedNode.Parent.Nodes(Me.tvSiteMapNodes.SelectedNode.Index)
                                Me.ResumeLayout()
                                Me.tvSiteMapNodes.SelectedNode.ExpandAll()
                                Me.tvSiteMapNodes.SelectedNode.Expand()

                            End If
                        End If
                    ElseIf Not Me.tvSiteMapNodes.Parent Is Nothing Then

                        Dim filePath As String = FileName.Substring(0, FileName.LastIndexOf("\") + 1)

                        filePath += "temp"
                        tmpxmldoc.Load(filePath)
                        Dim pastedTree As New DevComponents.AdvTree.AdvTree


                        Me.PastedTreeNode.Nodes.Clear()
                        Me.SuspendLayout()

                        Me.FillTree(Me.tmpxmldoc.DocumentElement.FirstChild, pastedTree.Nodes)

                        Me.tvSiteMapNodes.SelectedNode.Parent.Nodes.Insert(Me.tvSiteMapNodes.SelectedNode.Index, pastedTree.Nodes(0).Nodes(0))
                        Me.tvSiteMapNodes.SelectedNode = Me.tvSiteMapNodes.SelectedNode.Parent.Nodes(Me.tvSiteMapNodes.SelectedNode.Index)
                        Me.ResumeLayout()
                        Me.tvSiteMapNodes.SelectedNode.ExpandAll()
                        Me.tvSiteMapNodes.SelectedNode.Expand()

                    End If
                End If

            Catch ex As Exception
            End Try

            Me.validate(True)
        End Sub

        ''' <summary>
        ''' Stores the node, its index and its name. A Nothing node throws on Index and the error is
        ''' swallowed, which leaves SelectedTreeNode as Nothing.
        ''' </summary>
        Private Sub ClickedNode(ByVal Node As DevComponents.AdvTree.Node)
            Me.SelectedTreeNode = Node

            Try
                Me.SelectedNodeIndex = Node.Index
                Me._treeNodeKey = Me.SelectedTreeNode.Name
                Me.tvSiteMapNodes.SelectedNode = Node
            Catch ex As Exception
            End Try

        End Sub

        ''' <summary>
        ''' Nothing is written while duplicate URLs remain; the user sees DUPLICATE_MESSAGE instead.
        ''' Otherwise, the root's children are exported to FileName and the orientation chosen in
        ''' the root's grid is compared with IsHorizontal. On a change the user must confirm the
        ''' menu rebuild. Cancel keeps the dialog open, but the sitemap has already been saved at
        ''' that point.
        ''' </summary>
        Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click

            Dim message As String = ""
            Dim isHorizontalGUI As Boolean
            Dim orientationChanged As Boolean

            validate(True)
            If Me.validateURL = False Then
                message = DUPLICATE_MESSAGE
            End If

            If Me.validateURL = True Then
                menuElements = New MenuElements(Me.FileName, True)
                Me.ExportToXml(Me.tvSiteMapNodes.Nodes(0), FileName, False)

                Dim menuPropertyGrid As MenuPropertyGrid = New MenuPropertyGrid()

                menuPropertyGrid = CType(Me.tvSiteMapNodes.Nodes(0).Tag, MenuPropertyGrid)

                ' An orientation that is neither string leaves isHorizontalGUI at False.
                If (menuPropertyGrid.Orientaion.Equals("Horizontal")) Then
                    isHorizontalGUI = True
                ElseIf (menuPropertyGrid.Orientaion.Equals("Vertical")) Then
                    isHorizontalGUI = False
                End If
                orientationChanged = (isHorizontalGUI <> Me.IsHorizontal)

                If orientationChanged Then
                    Dim file As New IO.FileInfo(Me.FileName)
                    Dim rr As String
                    ' The layout file named in the prompt is the sitemap name with ".sitemap"
                    ' swapped for ".ascx", so "Main.sitemap" becomes "Main.ascx".
                    rr = "GalvaVik Designer will recreate your application’s menu layout in " + file.Name.Replace(".sitemap", ".ascx") + ".  If you have previously customized your menu layout, you will need to re-apply your customizations to the new menu layout."
                    Dim answer = MessageBox.Show(rr, "Recreate Menu", MessageBoxButtons.OKCancel)
                    If answer = Windows.Forms.DialogResult.OK Then
                        Me.IsHorizontal = isHorizontalGUI
                    Else
                        Exit Sub
                    End If

                End If

                ' Runs only after the sitemap is saved and the orientation is settled. The temp
                ' file is then deleted and the design page is refreshed and marked dirty.
                MenuTransform.BuildMenu(menuBuilder, Nothing, Nothing, Me.IsHorizontal, Nothing, True, orientationChanged)
                DesignAndPreviewPage.IsDirty = True
                Dim filePath As String = FileName.Substring(0, FileName.LastIndexOf("\") + 1)

                filePath += "temp"
                If File.Exists(filePath) Then
                    File.Delete(filePath)
                End If
                MainForm.Instance.CurrentDesignAndPreviewPage.RefreshTree(False, False)
                StateManager.ChangeType = StateManager.BuildStatus.None
                Me.Close()
            Else
                MessageBox.Show(message, "Configuration Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If


        End Sub

        ''' <summary>
        ''' The file written is the one menuElements was opened on, so callers create a new
        ''' MenuElements for their target first. Existing children of the target element are
        ''' removed, so an export replaces the file's items instead of adding to them. A copy writes
        ''' the node itself with order 0. A full export writes the root's children with orders
        ''' starting at 1 and leaves out the root node.
        ''' </summary>
        Private Sub ExportToXml(ByVal tv As DevComponents.AdvTree.Node, ByVal targetPath As String, ByVal isCopy As Boolean)
            Dim currentNode As New DevComponents.AdvTree.Node
            currentNode = tv


            If menuElements.Doc.ChildNodes(2).FirstChild.HasChildNodes = True Then
                menuElements.Doc.ChildNodes(2).FirstChild.RemoveAll()
            End If

            If isCopy Then
                Me.parseNode(tv, menuElements.Doc.ChildNodes(2).FirstChild, 0)
            Else
                If currentNode.Nodes.Count > 0 Then
                    For i As Integer = 0 To currentNode.Nodes.Count - 1
                        Me.parseNode(currentNode.Nodes(i), menuElements.Doc.ChildNodes(2).FirstChild, (i + 1))
                    Next
                End If
            End If

            menuElements.Save()
        End Sub

        ''' <summary>
        ''' Reused by every parseNode call during recursion; it holds the grid of the node visited
        ''' last.
        ''' </summary>
        Private sitemapNodeproperties As SitemapPropertyGrid

        ''' <summary>
        ''' Writes one node and then its children depth first, with sibling orders starting at 1;
        ''' three children get 1, 2 and 3. Tag must be a SitemapPropertyGrid. The root's
        ''' MenuPropertyGrid never arrives here, because a full export starts at the root's children
        ''' and Copy refuses the root.
        ''' </summary>
        Private Sub parseNode(ByVal tn As DevComponents.AdvTree.Node, ByVal parent As XmlElement, ByVal order As Integer)
            sitemapNodeproperties = CType(tn.Tag, SitemapPropertyGrid)


            Dim newElement As XmlElement

            newElement = menuElements.AddElement(sitemapNodeproperties.NodeTitle, sitemapNodeproperties.Url, sitemapNodeproperties.Description, sitemapNodeproperties.Imageurl, sitemapNodeproperties.Roles.ToString(), parent, deviceSize, order, True, Nothing, False)

            If tn.Nodes.Count > 0 Then
                For i As Integer = 0 To tn.Nodes.Count - 1
                    Me.parseNode(tn.Nodes(i), newElement, (i + 1))
                Next
            End If

        End Sub

        ''' <summary>
        ''' After an item's grid changes, the tree text is rebuilt from the grid title, with
        ''' resource tokens resolved and "&lt;" shown as "&amp;lt;". validate then runs because the
        ''' URL may have changed. Edits to the root's grid, such as orientation, leave the tree
        ''' alone.
        ''' </summary>
        Private Sub PropertyGridEx1_PropertyValueChanged(ByVal s As Object, ByVal e As System.Windows.Forms.PropertyValueChangedEventArgs) Handles PropertyGridEx1.PropertyValueChanged
            If Me.tvSiteMapNodes.SelectedNode Is Nothing Then Exit Sub

            If Not Me.tvSiteMapNodes.SelectedNode.Level.Equals(0) Then

                Dim sitemapProperty As SitemapPropertyGrid = Me.CreateSitemapPropertyGrid()

                sitemapProperty = CType(Me.tvSiteMapNodes.SelectedNode.Tag, SitemapPropertyGrid)
                Me.tvSiteMapNodes.SelectedNode.Text = Me.ReplaceTextWithResourceValue(sitemapProperty.NodeTitle)

                If Me.tvSiteMapNodes.SelectedNode.Text.Contains("<") Then
                    Me.tvSiteMapNodes.SelectedNode.Text = Me.tvSiteMapNodes.SelectedNode.Text.Replace("<", "&lt;")
                End If

                Me.validate(True)
            End If

        End Sub

        ''' <summary>
        ''' Moves the selected node by inserting a deep copy at the new place and removing the
        ''' original. A first child goes to the end of its parent's previous sibling. Any other node
        ''' is inserted before its previous sibling. For example, with the node at index 2 in [A, B,
        ''' S], inserting the copy at B's index 1 gives [A, C, B, S]. B is now at 2, so Nodes(2 - 1)
        ''' is C, and removing S leaves [A, C, B] with C selected.
        ''' </summary>
        Private Sub MoveUp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MoveUp.Click

            If Me.tvSiteMapNodes.SelectedNode Is Nothing Then Exit Sub

            Me.CopiedTreeNode = Me.tvSiteMapNodes.SelectedNode.DeepCopy()

            Dim index As Integer
            Dim tempnode As New DevComponents.AdvTree.Node

            If Not Me.tvSiteMapNodes.SelectedNode.Parent Is Nothing Then

                If Me.tvSiteMapNodes.SelectedNode.Index = 0 Then
                    If Not Me.tvSiteMapNodes.SelectedNode.Parent.PrevNode Is Nothing Then

                        linkedList.Clear()

                        index = Me.tvSiteMapNodes.SelectedNode.Parent.PrevNode.Nodes.Count
                        Me.tvSiteMapNodes.SelectedNode.Parent.PrevNode.Nodes.Add(Me.CopiedTreeNode)
                        tempnode = Me.tvSiteMapNodes.SelectedNode.Parent.PrevNode.LastNode
                        Me.tvSiteMapNodes.SelectedNode.Remove()
                        Me.tvSiteMapNodes.SelectedNode = tempnode
                        Me.tvSiteMapNodes.SelectedNode.ExpandAll()
                        Me.tvSiteMapNodes.SelectedNode.Expand()
                    End If
                ElseIf Me.tvSiteMapNodes.SelectedNode.Parent.Nodes.Count > 0 AndAlso Me.tvSiteMapNodes.SelectedNode.Index > 0 Then
                    If Not Me.tvSiteMapNodes.SelectedNode.PrevNode Is Nothing Then

                        linkedList.Clear()

                        Me.tvSiteMapNodes.SelectedNode.Parent.Nodes.Insert(Me.tvSiteMapNodes.SelectedNode.PrevNode.Index, Me.CopiedTreeNode)
                        tempnode = Me.tvSiteMapNodes.SelectedNode.Parent.Nodes(Me.tvSiteMapNodes.SelectedNode.PrevNode.Index - 1)
                        Me.tvSiteMapNodes.SelectedNode.Remove()

                        If Not tempnode Is Nothing Then
                            Me.tvSiteMapNodes.SelectedNode = tempnode
                            Me.tvSiteMapNodes.SelectedNode.ExpandAll()
                            Me.tvSiteMapNodes.SelectedNode.Expand()
                        Else
                            Me.tvSiteMapNodes.SelectedNode.PrevNode.ExpandAll()
                            Me.tvSiteMapNodes.SelectedNode.PrevNode.Expand()
                        End If

                    End If
                End If

            End If

        End Sub

        ''' <summary>
        ''' Mirrors MoveUp. A last child goes to the front of its parent's next sibling; the
        ''' original is found again from the bounds saved before the selection moves, then removed.
        ''' Any other node gets its copy after the next sibling. With S at 0 and N at 1, the copy
        ''' goes in at 2, giving [S, N, C]. Nodes(N.Index + 1) is C, and removing S leaves [N, C].
        ''' </summary>
        Private Sub MoveDown_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MoveDown.Click

            If Me.tvSiteMapNodes.SelectedNode Is Nothing Then Exit Sub

            Me.CopiedTreeNode = Me.tvSiteMapNodes.SelectedNode.DeepCopy()

            Dim index As Integer
            Dim tempnode As New DevComponents.AdvTree.Node

            If (Not Me.tvSiteMapNodes.SelectedNode Is Nothing AndAlso Not Me.tvSiteMapNodes.SelectedNode.Parent Is Nothing) Then

                If tvSiteMapNodes.SelectedNode.Index = tvSiteMapNodes.SelectedNode.Parent.Nodes.Count - 1 Then
                    If Not tvSiteMapNodes.SelectedNode.Parent.NextNode Is Nothing Then

                        index = Me.tvSiteMapNodes.SelectedNode.Parent.NextNode.Nodes.Count
                        tvSiteMapNodes.SelectedNode.Parent.NextNode.Nodes.Insert(0, Me.CopiedTreeNode)
                        Me.nodeLocation = Me.tvSiteMapNodes.SelectedNode.Bounds
                        tvSiteMapNodes.SelectedNode = tvSiteMapNodes.SelectedNode.Parent.NextNode.Nodes(0)
                        tvSiteMapNodes.GetNodeAt(Me.nodeLocation.X, Me.nodeLocation.Y).Remove()
                        Me.tvSiteMapNodes.SelectedNode.ExpandAll()
                        Me.tvSiteMapNodes.SelectedNode.Expand()
                    End If
                ElseIf Me.tvSiteMapNodes.SelectedNode.Parent.Nodes.Count > 0 Then
                    If Not Me.tvSiteMapNodes.SelectedNode.NextNode Is Nothing Then

                        tvSiteMapNodes.SelectedNode.Parent.Nodes.Insert(Me.tvSiteMapNodes.SelectedNode.NextNode.Index + 1, Me.CopiedTreeNode)


                        tempnode = tvSiteMapNodes.SelectedNode.Parent.Nodes(Me.tvSiteMapNodes.SelectedNode.NextNode.Index + 1)
                        tvSiteMapNodes.SelectedNode.Remove()

                        If Not tempnode Is Nothing Then
                            tvSiteMapNodes.SelectedNode = tempnode
                            Me.tvSiteMapNodes.SelectedNode.ExpandAll()
                            Me.tvSiteMapNodes.SelectedNode.Expand()
                        Else

                            tvSiteMapNodes.SelectedNode.NextNode.ExpandAll()
                            tvSiteMapNodes.SelectedNode.NextNode.Expand()
                            tvSiteMapNodes.SelectedNode = tvSiteMapNodes.SelectedNode.NextNode
                        End If

                    End If
                End If

            End If

        End Sub

        ''' <summary>
        ''' Shows the selected node's own grid object for editing: the MenuPropertyGrid for the
        ''' root, the SitemapPropertyGrid for items. Edits in PropertyGridEx1 change that Tag object
        ''' directly. The two validation messages are cleared on each selection.
        ''' </summary>
        Private Sub tvSiteMapNodes_AfterNodeSelect(ByVal sender As Object, ByVal e As DevComponents.AdvTree.AdvTreeNodeEventArgs) Handles tvSiteMapNodes.AfterNodeSelect

            If Not e.Node Is Nothing Then
                ClickedNode(e.Node)
                Me.EnableDisableCopyPaste(e.Node)

                If Not e.Node.Level.Equals(0) Then

                    Dim sitemapProperty As SitemapPropertyGrid = Me.CreateSitemapPropertyGrid()

                    sitemapProperty = CType(Me.tvSiteMapNodes.SelectedNode.Tag, SitemapPropertyGrid)
                    Me.PropertyGridEx1.SelectedObject = sitemapProperty
                    Me.tvSiteMapNodes.ContextMenuStrip = Me.ContextMenuStrip1
                Else

                    Dim Menu As New MenuPropertyGrid()

                    Menu = CType(Me.tvSiteMapNodes.SelectedNode.Tag, MenuPropertyGrid)

                    Me.PropertyGridEx1.SelectedObject = Menu

                End If

            End If
            Me.ValidationTree.Nodes(0).Text = ""
            Me.ValidationTree.Nodes(1).Text = ""
        End Sub

        ''' <summary>
        ''' Result of the last validate run; False once any two nodes share a non-empty URL.
        ''' </summary>
        Private validateURL As Boolean
        ''' <summary>
        ''' Shadows hides the base form's validate members, so calls to validate in this class come
        ''' here. The styles, images and " (Duplicate URL)" suffixes are reset before the check
        ''' runs; without that, nodes marked red in an earlier run would stay red after their URLs
        ''' are fixed.
        ''' </summary>
        Private Shadows Sub validate(ByVal expand As Boolean)
            Me.validateURL = True
            Me.linkedList.Clear()
            ChangeColor(tvSiteMapNodes.Nodes(0))
            CheckforSameURL(tvSiteMapNodes.Nodes(0), expand)

            Me.linkedListNode = Me.linkedList.First

        End Sub

        ''' <summary>
        ''' Puts every descendant back to the normal style with no image. It also removes the "
        ''' (Duplicate URL)" suffix that NodeClick appends, so the suffix never stacks up across
        ''' clicks.
        ''' </summary>
        Private Sub ChangeColor(ByVal tvSiteMapNodes As DevComponents.AdvTree.Node)
            For Each node As DevComponents.AdvTree.Node In tvSiteMapNodes.Nodes

                node.Style = Me.ElementStyle1
                If node.Text.Contains("(Duplicate URL)") Then
                    node.Text = node.Text.Replace(" (Duplicate URL)", "")
                End If
                node.Image = Nothing
                If node.HasChildNodes Then
                    ChangeColor(node)
                End If
            Next
        End Sub

        Private selectedHashTableItem As Integer
        ''' <summary>
        ''' Takes every non-root node in turn as the search node and scans the whole tree from the
        ''' root for other nodes with the same URL. The cost grows with the square of the node
        ''' count: 40 items give 40 full scans of 40 nodes.
        ''' </summary>
        Private Sub CheckforSameURL(ByVal treeViewNodes As DevComponents.AdvTree.Node, ByVal expand As Boolean)
            Dim node As DevComponents.AdvTree.Node
            Dim data As SitemapPropertyGrid = Me.CreateSitemapPropertyGrid()
            For Each node In treeViewNodes.Nodes
                data = CType(node.Tag, SitemapPropertyGrid)
                Me.HighlightSameURLNodes(tvSiteMapNodes.Nodes(0), node, expand)

                If node.HasChildNodes Then
                    CheckforSameURL(node, expand)
                End If
            Next
        End Sub

        ''' <summary>
        ''' Looks for nodes whose URL equals searchNode's URL. The root at level 0 is only walked
        ''' through, and searchNode itself is skipped by reference. An empty search URL matches
        ''' nothing and stops the search at once. The comparison is exact, so "Home.aspx" and
        ''' "home.aspx" do not match. A match turns both nodes to ElementStyle2 and adds the match
        ''' to searchNode's record.
        ''' </summary>
        Public Sub HighlightSameURLNodes(ByVal ParentNode As DevComponents.AdvTree.Node, ByVal searchNode As DevComponents.AdvTree.Node, ByVal expand As Boolean)
            Dim searchProperty As SitemapPropertyGrid = Me.CreateSitemapPropertyGrid()
            Dim nodeProperty As SitemapPropertyGrid = Me.CreateSitemapPropertyGrid()

            If ParentNode.Level > 0 Then
                If Not Object.ReferenceEquals(ParentNode, searchNode) Then

                    searchProperty = CType(searchNode.Tag, SitemapPropertyGrid)
                    nodeProperty = CType(ParentNode.Tag, SitemapPropertyGrid)

                    If Not searchProperty.Url.ToString.Equals("") Then
                        If nodeProperty.Url.ToString.Equals(searchProperty.Url.ToString) Then


                            ParentNode.Style = Me.ElementStyle2
                            If expand Then
                                ParentNode.Expand()
                            End If
                            searchNode.Style = Me.ElementStyle2
                            If expand Then
                                searchNode.ExpandAll()
                                searchNode.Expand()
                            End If

                            Me.validateURL = False

                            Dim node As New DuplicateNodes
                            node.node = searchNode
                            ' Because every node takes a turn as the search node, a pair A and B
                            ' with one URL yields two records: A listing B and B listing A.
                            If Not SearchLinkedList(node.node, ParentNode, expand) Then
                                node.linkedList = New System.Collections.Generic.LinkedList(Of DevComponents.AdvTree.Node)
                                node.linkedList.AddLast(ParentNode)
                                linkedList.AddLast(node)
                                If expand Then
                                    ParentNode.ExpandAll()
                                    ParentNode.Expand()
                                End If
                            End If

                        End If
                        If ParentNode.HasChildNodes Then
                            For Each Node As DevComponents.AdvTree.Node In ParentNode.Nodes

                                HighlightSameURLNodes(Node, searchNode, expand)

                            Next
                        End If
                    End If
                Else
                    If ParentNode.HasChildNodes Then
                        For Each Node As DevComponents.AdvTree.Node In ParentNode.Nodes

                            HighlightSameURLNodes(Node, searchNode, expand)
                        Next
                    End If
                End If
            Else
                For Each Node As DevComponents.AdvTree.Node In ParentNode.Nodes

                    HighlightSameURLNodes(Node, searchNode, expand)
                Next
            End If

        End Sub
        ''' <summary>
        ''' One record per node that has a duplicate URL: the node, plus the list of other nodes
        ''' found with the same URL.
        ''' </summary>
        Private Class DuplicateNodes
            Public node As DevComponents.AdvTree.Node
            Public linkedList As System.Collections.Generic.LinkedList(Of DevComponents.AdvTree.Node)

        End Class
        Private URLHashTable As System.Collections.Hashtable
        ''' <summary>
        ''' Counter for the default titles of new items; reset in the constructor and incremented by
        ''' CreateEmptyNode.
        ''' </summary>
        Private newNodeNum As Integer
        Private lineSeparatorNum As Integer
        ''' <summary>
        ''' Appends ParentNode to the existing record for node and returns True, or returns False so
        ''' that the caller creates a new record. The loop stops on the last entry without checking
        ''' it, which is why that entry is tested after the loop.
        ''' </summary>
        Private Function SearchLinkedList(ByVal node As DevComponents.AdvTree.Node, ByVal ParentNode As DevComponents.AdvTree.Node, ByVal expand As Boolean) As Boolean
            Dim linkeditem As New System.Collections.Generic.LinkedListNode(Of Object)(New Object)
            Dim dup As New DuplicateNodes
            If Not linkedList Is Nothing AndAlso Not linkedList.First Is Nothing Then
                linkeditem = linkedList.First
                While Not linkeditem.Next Is Nothing
                    If CType(linkeditem.Value, DuplicateNodes).node.Equals(node) Then
                        dup = CType(linkeditem.Value, DuplicateNodes)
                        dup.linkedList.AddLast(ParentNode)
                        If expand Then
                            ParentNode.ExpandAll()
                            ParentNode.Expand()
                        End If
                        Return True
                    End If
                    linkeditem = linkeditem.Next
                End While
                If CType(linkeditem.Value, DuplicateNodes).node.Equals(node) Then
                    dup = CType(linkeditem.Value, DuplicateNodes)
                    dup.linkedList.AddLast(ParentNode)
                    If expand Then
                        ParentNode.ExpandAll()
                        ParentNode.Expand()
                    End If

                    Return True
                End If
            End If
            Return False
        End Function

        ''' <summary>
        ''' The title is a horizontal-rule HTML fragment and is saved as it stands from the grid.
        ''' The tree text shows "&lt;" as "&amp;lt;", so the markup appears as text and is not
        ''' rendered.
        ''' </summary>
        Private Function CreateLineSeparatorNode() As DevComponents.AdvTree.Node
            Dim newtNode As New DevComponents.AdvTree.Node
            newtNode.Name = newtNode.Text
            Me.tvSiteMapNodes.ContextMenuStrip = Me.ContextMenuStrip1
            Dim sitemapGrid As SitemapPropertyGrid = Me.CreateSitemapPropertyGrid()
            sitemapGrid.NodeTitle = "<hr size='1'/>"
            sitemapGrid.Description = "Separator Line"
            newtNode.Text = sitemapGrid.NodeTitle

            If newtNode.Text.Contains("<") Then
                newtNode.Text = newtNode.Text.Replace("<", "&lt;")
            End If
            sitemapGrid.Url = ""
            sitemapGrid.Imageurl = ""
            newtNode.Tag = sitemapGrid
            Return newtNode
        End Function
        ''' <summary>
        ''' The separator is inserted into the selected node's parent at SelectedNodeIndex, just
        ''' before the selected node. On the root, Parent is Nothing, the exception is swallowed and
        ''' nothing is inserted.
        ''' </summary>
        Private Sub LineSeparator_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LineSeparator.Click
            linkedList.Clear()

            Dim lineSeparatorNode As DevComponents.AdvTree.Node = Me.CreateLineSeparatorNode()

            Try
                Me.tvSiteMapNodes.SelectedNode.Parent.Nodes.Insert(Me.SelectedNodeIndex, lineSeparatorNode)
                Me.tvSiteMapNodes.SelectedNode = lineSeparatorNode

                Me.PropertyGridEx1.Focus()
            Catch ex As Exception
            End Try

        End Sub

        ''' <summary>
        ''' When a click leaves the tree with no selection, the selection is restored from the last
        ''' clicked node.
        ''' </summary>
        Private Sub tvSiteMapNodes_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tvSiteMapNodes.Click
            If Me.tvSiteMapNodes.SelectedNode Is Nothing Then
                If Not Me.SelectedTreeNode Is Nothing Then
                    Me.tvSiteMapNodes.SuspendLayout()
                    Me.tvSiteMapNodes.SelectedNode = Me.SelectedTreeNode
                    Me.tvSiteMapNodes.ResumeLayout()
                End If
            End If
        End Sub

        ''' <summary>
        ''' Returns the linkedList entry whose record belongs to searchNode. With no match the loop
        ''' runs off the end and returns Nothing.
        ''' </summary>
        Private Function SearchForNode(ByVal searchNode As DevComponents.AdvTree.Node)
            Dim linkeditem As New System.Collections.Generic.LinkedListNode(Of Object)(New Object)
            Dim anode As New DevComponents.AdvTree.Node
            linkeditem = linkedList.First
            While Not linkeditem Is Nothing

                anode = CType(linkeditem.Value, DuplicateNodes).node
                If anode.Equals(searchNode) Then
                    Return linkeditem
                End If
                linkeditem = linkeditem.Next
            End While
            Return linkeditem
        End Function
        ''' <summary>
        ''' The root cannot be dragged. For Small devices a drop is refused unless the new parent is
        ''' the root itself, which keeps mobile menus one level deep. The label shows the
        ''' prospective parent.
        ''' </summary>
        Private Sub tvSiteMapNodes_NodeDragFeedback(ByVal sender As Object, ByVal e As DevComponents.AdvTree.TreeDragFeedbackEventArgs) Handles tvSiteMapNodes.NodeDragFeedback
            If e.DragNode.Level = 0 Then
                e.Effect = System.Windows.Forms.DragDropEffects.None
            End If
            If menuBuilder.DeviceSize = Cdf.Constants.DeviceSizeEnum.Small Then
                If IsNothing(e.ParentNode) OrElse Not IsNothing(e.ParentNode.Parent) Then
                    e.Effect = System.Windows.Forms.DragDropEffects.None
                    e.AllowDrop = False

                End If
            End If


            If Not IsNothing(e.ParentNode) Then
                Me.lblParentNode.Text = e.ParentNode.ToString()
            End If
        End Sub
        ''' <summary>
        ''' Runs validate without expanding, which also clears the suffixes from the previous click.
        ''' When the clicked node has a duplicate record, it and each node in its list get the
        ''' warning icon and the " (Duplicate URL)" suffix. When it has none, a general hint tells
        ''' the user to pick a red item.
        ''' </summary>
        Private Sub tvSiteMapNodes_NodeClick(ByVal sender As Object, ByVal e As DevComponents.AdvTree.TreeNodeMouseEventArgs) Handles tvSiteMapNodes.NodeClick
            validate(False)
            Me.ValidationTree.Nodes(0).Text = ""
            Me.ValidationTree.Nodes(1).Text = ""

            If Me.validateURL = False Then
                Dim linkNode As New System.Collections.Generic.LinkedListNode(Of Object)(New Object)
                linkNode = SearchForNode(tvSiteMapNodes.SelectedNode)
                If Not linkNode Is Nothing Then
                    Dim linkeditem As New System.Collections.Generic.LinkedListNode(Of DevComponents.AdvTree.Node)(New DevComponents.AdvTree.Node)
                    If Not CType(linkNode.Value, DuplicateNodes).linkedList Is Nothing Then

                        linkeditem = CType(linkNode.Value, DuplicateNodes).linkedList.First
                        While Not linkeditem Is Nothing
                            linkeditem.Value.Image = Me.imageQuestion
                            linkeditem.Value.Text = (linkeditem.Value.Text + " (Duplicate URL)")
                            linkeditem = linkeditem.Next
                        End While

                        tvSiteMapNodes.SelectedNode.Image = Me.imageQuestion
                        tvSiteMapNodes.SelectedNode.Text = (tvSiteMapNodes.SelectedNode.Text + " (Duplicate URL)")

                        Me.ValidationTree.Nodes(0).Text = "ASP.NET menu controls may not contain duplicate URLs."
                        Me.ValidationTree.Nodes(1).Text = "Specify a unique URL in the ""URL"" property."
                    End If
                Else
                    Me.ValidationTree.Nodes(0).Text = "The menu contains one or more duplicate URLs."
                    Me.ValidationTree.Nodes(1).Text = "Select any menu item highlighted in red to see its duplicates."
                End If
            End If
        End Sub

        ''' <summary>
        ''' Opens the help topic keyed "AddMultiLevelMenuItem"; the F1 key handler also calls this.
        ''' </summary>
        Private Sub btnHelp_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnHelp.Click
            HelpMenuHandler.ShowHelp(Me, "AddMultiLevelMenuItem")
        End Sub

        Private Sub frmSiteMap_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
            _sizeLoc.InitializeForm(Me)
        End Sub

    End Class

End Namespace
