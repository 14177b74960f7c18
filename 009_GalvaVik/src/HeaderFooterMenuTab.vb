' Builds the tree of headers, footers and menus that can be dragged onto a page, and turns a drop
' into an inserted control. InitializeTreeView rebuilds the tree from three sources: the XML
' definitions in the application's "Header and Footer" folder, the panel templates listed under
' "Menu Panels", and the menu files already in that folder. Each node's Tag holds a header, footer
' or menu tree object. ItemDrag drags a copy of the node whose tag is a renamed clone, and Drop
' receives that copy, adds its control to the current layout section and records the control's
' Layout attribute. The Menu Panels folder ties the two together: ItemDrag picks a new menu name
' with no .xml there, and Drop writes the new menu's definition there under the control's
' Names(0).
Imports System.IO
Imports BaseClasses.Utils
Imports GalvaVik.Designer
Imports GalvaVik.DesignerUI
Imports GalvaVik.DesignerUI.PageBuilder
Imports GalvaVik.Designer.Cdf
Imports GalvaVik.Designer.Cdf.Constants


''' --- Header and Footer ---
Friend Class HeaderFooterMenuTab

    Dim _parser As New Parser.ASPXParser

    Friend Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Starts a copy drag only for nodes whose Tag is a HeaderTreeObject, FooterTreeObject or
    ''' MenuTreeObject. Group nodes such as "Headers" carry no Tag and return after being selected.
    ''' The dragged node carries a renamed copy of the tag, so the tree keeps its own entry under
    ''' its original name.
    ''' </summary>
    Private Sub TreeView1_ItemDrag(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemDragEventArgs) Handles trFields.ItemDrag
        Dim treeNode As TreeNode = TryCast(e.Item, TreeNode)
        If treeNode Is Nothing Then
            Return
        End If

        ' Selection happens before the Tag test, so dragging a group node still selects it even
        ' though nothing is dragged.
        treeNode.TreeView.SelectedNode = treeNode
        If treeNode.Tag Is Nothing Then
            Return
        End If

        ' GetType() Is compares exact types, so an object of a subclass of these tree types
        ' matches no branch and starts no drag.
        If treeNode.Tag.GetType() Is GetType(HeaderTreeObject) Then
            Dim newHeaderTreeObject As HeaderTreeObject = TryCast(treeNode.Tag, HeaderTreeObject)

            ' GetUniqueName derives the name the dropped copy will carry from the template's name,
            ' with the same flags in all three branches.
            Dim newName As String = BEditor.GetUniqueName(newHeaderTreeObject.Name, False, True)
            ' TreeNode.Clone shares the original Tag, so the tag is replaced by its own Clone
            ' before renaming; renaming through the shared reference would rename the tree's entry
            ' as well.
            Dim newTreeNode As TreeNode = CType(treeNode.Clone, TreeNode)
            newTreeNode.Tag = CType(newHeaderTreeObject.Clone, HeaderTreeObject)

            Dim reservedNames As New List(Of String)

            CType(newTreeNode.Tag, HeaderTreeObject).Name = newName
            trFields.DoDragDrop(newTreeNode, DragDropEffects.Copy)

        ElseIf treeNode.Tag.GetType() Is GetType(FooterTreeObject) Then
            Dim newFooterTreeObject As FooterTreeObject = TryCast(treeNode.Tag, FooterTreeObject)

            Dim newName As String = BEditor.GetUniqueName(newFooterTreeObject.Name, False, True)
            Dim newTreeNode As TreeNode = CType(treeNode.Clone, TreeNode)
            newTreeNode.Tag = CType(newFooterTreeObject.Clone, FooterTreeObject)

            Dim reservedNames As New List(Of String)

            CType(newTreeNode.Tag, FooterTreeObject).Name = newName
            trFields.DoDragDrop(newTreeNode, DragDropEffects.Copy)
        ElseIf treeNode.Tag.GetType() Is GetType(MenuTreeObject) Then
            Dim newMenuTreeObject As MenuTreeObject = TryCast(treeNode.Tag, MenuTreeObject)

            Dim newName As String = BEditor.GetUniqueName(newMenuTreeObject.Name, False, True)
            ' A new menu's file is named as it (Drop), so its name is none of the application's menu files.
            Dim i As Integer = 0
            ' Only new menus (those with a PanelTemp) are checked. Each retry appends a counter to
            ' the base name, not to the last candidate. For example, if GetUniqueName leaves
            ' "Menu" unchanged and Menu Panels holds Menu.xml and Menu1.xml, the loop settles on
            ' Menu2.
            While newMenuTreeObject.PanelTemp IsNot Nothing AndAlso File.Exists(Path.Combine(SharedUtils.GetApplicationDirectory(), "Menu Panels", newName & ".xml"))
                i += 1
                newName = BEditor.GetUniqueName(newMenuTreeObject.Name & i, False, True)
            End While
            Dim newTreeNode As TreeNode = CType(treeNode.Clone, TreeNode)
            newTreeNode.Tag = CType(newMenuTreeObject.Clone, MenuTreeObject)

            Dim reservedNames As New List(Of String)

            CType(newTreeNode.Tag, MenuTreeObject).Name = newName


            trFields.DoDragDrop(newTreeNode, DragDropEffects.Copy)

        End If

    End Sub

    ''' <summary>
    ''' Rebuilds the whole tree in a fixed order: Headers, Footers, then the two menu groups.
    ''' BeginUpdate and EndUpdate bracket the changes so the tree is not redrawn for each added
    ''' node.
    ''' </summary>
    Protected Overrides Sub InitializeTreeView()
        trFields.BeginUpdate()
        trFields.Nodes.Clear()
        PopulateHeaders()
        PopulateFooters()
        PopulateMenus()
        trFields.ExpandAll()
        trFields.EndUpdate()
    End Sub

    ''' <summary>
    ''' Lists each .xml in the "Header and Footer" folder whose Type self attribute is "Header",
    ''' ignoring case. Any exception ends the method silently. Because the Headers group is added
    ''' only after the loop, the tree then has no Headers group at all.
    ''' </summary>
    Private Sub PopulateHeaders()
        Try
            Dim templateLibPath As String = IO.Path.Combine(SharedUtils.GetApplicationDirectory(), "Header and Footer")
            Dim dirInfo As New DirectoryInfo(templateLibPath)
            Dim HeaderNode As New TreeNode("Headers")
            For Each fi As FileInfo In dirInfo.GetFiles
                ' Both sides are lowercased, so Top.XML and Top.xml both qualify, and files of
                ' other types are never parsed.
                If StringUtils.InvariantLCase(fi.Extension) = StringUtils.InvariantLCase(".xml") Then
                    Dim temCD As New Cdf.ComponentDefinition(fi.FullName)
                    If temCD.GetSelfAttribute("Type", Nothing) _
                                                            .Equals("Header", System.StringComparison.CurrentCultureIgnoreCase) Then

                        ' Node text is the file name up to its extension, e.g. "Top.xml" gives
                        ' "Top".
                        Dim treenode As New TreeNode(fi.Name.Substring(0, fi.Name.IndexOf(fi.Extension)))
                        ' The tag names the .ascx beside the definition, prefixed with one level
                        ' up. If the relative path is "Header and Footer\Top.xml", relPath becomes
                        ' "..\Header and Footer\Top.ascx".
                        Dim relPath As String = "..\" + IO.Path.ChangeExtension(FileUtils.GetRelativePathFromFullPath(SharedUtils.GetApplicationDirectory(), fi.FullName), ".ascx")
                        Dim Header As New HeaderTreeObject(relPath, True)
                        treenode.Tag = Header
                        Dim te As Constants.DeviceSizeEnum
                        te = DeviceSizeEnum.Large
                        ' A definition counts as Large unless it has a DeviceSize attribute equal
                        ' to "Small", ignoring case; any other value stays Large.
                        If temCD.IsSelfAttributeExisting("DeviceSize") AndAlso temCD.GetSelfAttribute("DeviceSize", Nothing).Equals("Small", System.StringComparison.CurrentCultureIgnoreCase) Then
                            te = DeviceSizeEnum.Small
                        End If

                        HeaderNode.Nodes.Add(treenode)

                        MarkForDeviceCompatibility("headers", treenode, te)

                    End If
                End If
            Next
            trFields.Nodes.Add(HeaderNode)
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Same scan of the "Header and Footer" folder as PopulateHeaders, keeping Type "Footer"
    ''' instead. Headers and footers share one folder and are told apart only by that attribute, and
    ''' an exception likewise leaves out the whole Footers group.
    ''' </summary>
    Private Sub PopulateFooters()
        Try
            Dim templateLibPath As String = IO.Path.Combine(SharedUtils.GetApplicationDirectory(), "Header and Footer")
            Dim dirInfo As New DirectoryInfo(templateLibPath)
            Dim FooterNode As New TreeNode("Footers")
            For Each fi As FileInfo In dirInfo.GetFiles
                If StringUtils.InvariantLCase(fi.Extension) = StringUtils.InvariantLCase(".xml") Then
                    Dim temCD As New Cdf.ComponentDefinition(fi.FullName)
                    If temCD.GetSelfAttribute("Type", Nothing) _
                                                            .Equals("Footer", System.StringComparison.CurrentCultureIgnoreCase) Then

                        Dim treenode As New TreeNode(fi.Name.Substring(0, fi.Name.IndexOf(fi.Extension)))
                        Dim relPath As String = "..\" + IO.Path.ChangeExtension(FileUtils.GetRelativePathFromFullPath(SharedUtils.GetApplicationDirectory(), fi.FullName), ".ascx")
                        Dim Footer As New FooterTreeObject(relPath, True)
                        treenode.Tag = Footer
                        Dim te As Constants.DeviceSizeEnum
                        te = DeviceSizeEnum.Large
                        If temCD.IsSelfAttributeExisting("DeviceSize") AndAlso temCD.GetSelfAttribute("DeviceSize", Nothing).Equals("Small", System.StringComparison.CurrentCultureIgnoreCase) Then
                            te = DeviceSizeEnum.Small
                        End If

                        FooterNode.Nodes.Add(treenode)

                        MarkForDeviceCompatibility("footers", treenode, te)

                    End If
                End If
            Next
            trFields.Nodes.Add(FooterNode)
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Builds two groups for "Menu Panels": New Menus from the panel templates, and Existing Menus
    ''' from the menu files already in that folder. Both groups are added only when the template
    ''' list has a "Menu Panels" entry, and any exception leaves out both.
    ''' </summary>
    Private Sub PopulateMenus()
        Try
            Dim mobile As Boolean
            ' Read once per rebuild; mobile templates get no node when the Mobile licence feature
            ' is off.
            mobile = LicenseFeatures.IsFeatureEnabled(LicenseFeatures.Features.Mobile)


            PanelTemplateManager.ClearComponentCache()

            Dim directoriesSorted As SortedList = New SortedList()
            directoriesSorted = PanelTemplateManager.GetTemplatesOrganizedByDirectory()


            Dim directoryListing As ArrayList
            ' 'menu panels'
            directoryListing = directoriesSorted.Item("Menu Panels")

            Dim newMenusNode As New TreeNode("New Menus")

            If Not directoryListing Is Nothing Then
                For Each menuPanel As PanelTemplate In directoryListing
                    If Not menuPanel.IsComponent Then
                        Dim displayName As String = menuPanel.DisplayName
                        Dim mobilePanel As Boolean = False
                        Dim defaultmenu As Boolean = True
                        ' Only these eight template names get friendly titles, and only the four
                        ' mobile ones set mobilePanel. Any other template keeps its DisplayName
                        ' and is never treated as mobile. For example, "New VerticalMenuMobile"
                        ' becomes "Vertical Classic-Style Mobile Menu".
                        Select Case StringUtils.InvariantLCase(displayName)
                            Case "new horizontalmenu"
                                displayName = "Horizontal Classic-Style Menu"
                            Case "new horizontalmultilevelmenu"
                                displayName = "Horizontal Multi-Level Menu"
                            Case "new verticalmenu"
                                displayName = "Vertical Classic-Style Menu"
                            Case "new verticalmultilevelmenu"
                                displayName = "Vertical Multi-Level Menu"
                            Case "new horizontalmenumobile"
                                displayName = "Horizontal Classic-Style Mobile Menu"
                                mobilePanel = True
                            Case "new horizontalmultilevelmenumobile"
                                displayName = "Horizontal Multi-Level Mobile Menu"
                                mobilePanel = True
                            Case "new verticalmenumobile"
                                displayName = "Vertical Classic-Style Mobile Menu"
                                mobilePanel = True
                            Case "new verticalmultilevelmenumobile"
                                displayName = "Vertical Multi-Level Mobile Menu"
                                mobilePanel = True
                            Case Else
                                displayName = menuPanel.DisplayName
                        End Select
                        ' In the modern family each title containing "Classic" is hidden, mobile
                        ' or not, so only multi-level and custom-named templates remain.
                        If SharedUtils.IsModernFamily() Then
                            If displayName.Contains("Classic") Then
                                defaultmenu = False
                            End If
                        End If

                        ' The two empty branches mean that a mobile template without the licence,
                        ' or a hidden classic one, adds no node.
                        If mobilePanel AndAlso Not mobile Then
                        ElseIf Not defaultmenu Then

                        Else

                            Dim treenode As New TreeNode(displayName)
                            ' No layout path is given; the template travels with the tag, and Drop
                            ' builds the menu file from it.
                            Dim tag As New MenuTreeObject(Nothing, menuPanel, True) ' can only drop the new ones on a page
                            treenode.Tag = tag
                            newMenusNode.Nodes.Add(treenode)

                            Dim te As Constants.DeviceSizeEnum
                            te = menuPanel.DeviceSize
                            MarkForDeviceCompatibility("menus", treenode, te)
                        End If
                    End If
                Next

                ' populate menus that already exist in the DEFAULT templates directory
                ' in case there are additional menu thats there
                Dim dirInfo As DirectoryInfo = New DirectoryInfo(Path.Combine(SharedUtils.GetApplicationDirectory(), "Menu Panels"))
                Dim treeFromDir As TreeNode
                ' Each child other than Thumbnails is expected to carry a FileInfo Tag, which the
                ' assignment below relies on.
                treeFromDir = PageUtils.GetFolderTreenode(dirInfo)

                ' Removal is deferred until after the loop so that Nodes is not changed while it
                ' is being enumerated.
                Dim deleteNodes As New ArrayList
                For Each treenode As TreeNode In treeFromDir.Nodes
                    If treenode.Text.Equals("Thumbnails") Then
                        deleteNodes.Add(treenode)
                        Continue For
                    End If
                    Dim FI As FileInfo = treenode.Tag

                    ' For example, if the relative path is "Menu Panels\Top.xml", the tag gets
                    ' "..\Menu Panels\Top.ascx" once Replace swaps the ".xml".
                    Dim relPath As String = "..\" + FileUtils.GetRelativePathFromFullPath(SharedUtils.GetApplicationDirectory(), FI.FullName)
                    Dim Menu As New MenuTreeObject(relPath.Replace(".xml", ".ascx"), Nothing, True)
                    treenode.Tag = Menu
                    Dim component As New Cdf.ComponentDefinition(FI.FullName) ' temporary keep the files in 'old' format
                    Dim te As Constants.DeviceSizeEnum = Constants.DeviceSizeEnum.Large
                    ' Unlike the header and footer scans, this Type test is case-sensitive and
                    ' defaults to "". A file with no Type, or with "menu", is therefore removed.
                    If component.GetSelfAttribute("Type", "") <> "Menu" Then
                        deleteNodes.Add(treenode)
                    Else
                        If component.IsSelfAttributeExisting("DeviceSize") AndAlso component.GetSelfAttribute("DeviceSize", Nothing).Equals("Small", System.StringComparison.CurrentCultureIgnoreCase) Then
                            te = Constants.DeviceSizeEnum.Small
                        End If

                        MarkForDeviceCompatibility("menus", treenode, te)
                    End If
                Next

                For Each node As TreeNode In deleteNodes
                    treeFromDir.Nodes.Remove(node)
                Next

                ' Renamed only after filtering. New Menus is added first, so it appears above
                ' Existing Menus.
                treeFromDir.Text = "Existing Menus"

                trFields.Nodes.Add(newMenusNode)

                trFields.Nodes.Add(treeFromDir)

            End If
        Catch ex As Exception
        End Try
    End Sub

    Public Overrides Function GetHTMLToInsert(ByVal e As CustomDataGrid.DropEventArgs) As String

    End Function

    ''' <summary>
    ''' Handles a dropped tree node: it adds the node's control to the section named in e, sets the
    ''' Layout attribute that ties the control to its .ascx, and returns the node's generated tag as
    ''' the HTML to insert.
    ''' </summary>
    Public Overrides Function Drop(ByVal e As CustomDataGrid.DropEventArgs) As UpdateForDrop
        Dim dragDropObject As DragNDropObject = CType(e.TreeNode.Tag, DragNDropObject)

        ' The update is built from BEditor's MasterDict, PanelProtoType and CurrentPanelName, and
        ' the control is added as a Branch row in the current layout's item template for
        ' e.SectionName.
        Dim myUpdate As BlockEditorUpdate = New BlockEditorUpdate(dragDropObject, BEditor.MasterDict, BEditor.PanelProtoType, BEditor.CurrentPanelName)
        myUpdate.AddCtrlToCBF(GalvaVik.DesignerUI.Main.MainForm.Instance.CurrentDesignAndPreviewPage.GetInsideitemTemplateOfCurrentLayout(e.SectionName), _
                              RowSectionType.Branch)
        ' A header, footer or existing menu is generated of the control its entry names (its .ascx), as the Layout of the
        ' master page's own header, menu and footer. A new menu's entry names none: its own menu file is made in Menu Panels,
        ' named as the control, of its template's orientation with the application menu's items (as New Application makes
        ' that one), and is its Layout; a multi-level template without its licence inserts nothing and makes none.
        Dim layoutFile As String = If(TypeOf dragDropObject Is HeaderTreeObject, CType(dragDropObject, HeaderTreeObject).LayoutFile, If(TypeOf dragDropObject Is FooterTreeObject, CType(dragDropObject, FooterTreeObject).LayoutFile, CType(dragDropObject, MenuTreeObject).LayoutFile))
        Dim menuTemplate As PanelTemplate = If(TypeOf dragDropObject Is MenuTreeObject, CType(dragDropObject, MenuTreeObject).PanelTemp, Nothing)
        If menuTemplate IsNot Nothing AndAlso dragDropObject.GetGenTagPrototype(0) <> "" Then
            ' The new definition goes to Menu Panels as Names(0) plus ".xml", the same folder
            ' ItemDrag checked for clashes. The builder is always Large and gets the theme's menu
            ' properties appended before BuildMenu runs.
            Dim builder As New PredefinedMenuBuilder(menuTemplate, Path.Combine(SharedUtils.GetApplicationDirectory(), "Menu Panels", dragDropObject.Names(0) & ".xml"), SharedUtils.GetApplicationDirectory(), Constants.DeviceSizeEnum.Large)
            builder.MenuPropertiesList.AddRange(PredefinedMenuBuilder.CreateMenuBuilder(menuTemplate.Theme, SharedUtils.GetApplicationDirectory(), Constants.DeviceSizeEnum.Large).MenuPropertiesList)
            MenuTransform.BuildMenu(builder, Nothing, Nothing, menuTemplate.IsHorizontalMenu, Nothing, menuTemplate.IsMultiLevelMenuPanel, True)
            ' For example, a control named "Menu2" gets the Layout "..\Menu Panels\Menu2.ascx".
            layoutFile = "..\Menu Panels\" & dragDropObject.Names(0) & ".ascx"
        End If
        ' In a VB string comparison Nothing equals "", so a missing or empty layout writes no
        ' attribute.
        If layoutFile <> "" Then GalvaVik.DesignerUI.Main.MainForm.Instance.CurrentStateManager.CDF.CreateOrUpdateCompositorAttribute(dragDropObject.Names(0), "Layout", layoutFile)

        Dim u As UpdateForDrop = New UpdateForDrop()
        ' The returned HTML is the generated tag prototype, whether or not a menu file was built.
        u.Html = dragDropObject.GetGenTagPrototype

        Return u


    End Function

End Class
