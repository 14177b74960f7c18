Imports System.IO
Imports BaseClasses.Utils
Imports GalvaVik.Designer

Namespace DesignerUI
Class PageButtonsTab
    Inherits BaseToolBoxTab

    ''' <summary>
    ''' Only nodes tagged with a PageButtonsTreeObject can be dragged, so the placeholder node added
    ''' for master templates does nothing here.
    ''' </summary>
    Private Sub TreeView1_ItemDrag(ByVal sender As System.Object, ByVal e As ItemDragEventArgs) Handles trFields.ItemDrag
        ' Set the drag node and initiate the DragDrop

        Dim treeNode As TreeNode = TryCast(e.Item, TreeNode)

        If treeNode Is Nothing Then Return

        treeNode.TreeView.SelectedNode = treeNode

        Dim pageButtonNode As PageButtonsTreeObject = TryCast(treeNode.Tag, PageButtonsTreeObject)
        If pageButtonNode Is Nothing Then Return
        ' Names are made unique when the drag starts, so each drop of the same template gets its
        ' own compositor name.
        Dim newName As String = BEditor.GetUniqueName(pageButtonNode.Name, False, True)

        ' TreeNode.Clone shares the Tag object, so the tag is cloned as well and the renaming
        ' below leaves the listed template unchanged.
        Dim clonedTreeNode As TreeNode = CType(CType(e.Item, TreeNode).Clone(), TreeNode)
        clonedTreeNode.Tag = CType(CType(e.Item, TreeNode).Tag, PageButtonsTreeObject).Clone()

        ' When no unique name comes back, the copy keeps the template's name.
        If newName IsNot Nothing Then
            CType(clonedTreeNode.Tag, PageButtonsTreeObject).Name = newName
            ' The object name and the Name attribute are set together so they stay in step.
            CType(clonedTreeNode.Tag, PageButtonsTreeObject).CAG.UpdateAttribute("Name", newName)
        End If

        trFields.DoDragDrop(clonedTreeNode, DragDropEffects.Copy)

    End Sub

    Protected Overrides Sub InitializeTreeView()

        ' Updates are suspended so the tree is not repainted for every added node, and the early
        ' return in PopulateButtons still reaches EndUpdate.
        trFields.BeginUpdate()
        trFields.Nodes.Clear()

        PopulateButtons()

        trFields.ExpandAll()
        trFields.EndUpdate()
    End Sub

    Private Sub PopulateButtons()
        Try
            ' We don't need to populate anything in the case of master templates.
            If Main.MainForm.Instance.CurrentDesignAndPreviewPage.blockEditor.CompDef IsNot Nothing AndAlso _
               Main.MainForm.Instance.CurrentDesignAndPreviewPage.blockEditor.CompDef.GetSelfAttribute("Type", Nothing) = "Master" Then
                trFields.Nodes.Add("No object for dragging and dropping")
                Return
            End If

            Dim designSize As Cdf.Constants.DeviceSizeEnum = Main.MainForm.Instance.CurrentDesignAndPreviewPage.blockEditor.DeviceSize()

            Dim dir As String = SharedUtils.GetDesignThemesPath("Common\Page Buttons", "")

            ' Each file has its own Try, so a file that fails to load is skipped without stopping
            ' the rest.
            For Each theme As String In Directory.GetFiles(dir)
                If StringUtils.InvariantLCase(theme).EndsWith("xml") Then
                    Try
                        Dim CD As New Cdf.ComponentDefinition(theme)
                        If CD IsNot Nothing Then
                            Dim designTimeCAG As Cdf.ComponentAttributeGroup = Nothing
                            Dim RTSCAGs As Cdf.ComponentAttributeGroup() = CD.GetCompositors("")

                            For Each rtsCAG As Cdf.ComponentAttributeGroup In RTSCAGs
                                ' Every compositor is converted in mobile mode, but only the last
                                ' one is kept and listed.
                                If designSize = Cdf.Constants.DeviceSizeEnum.Small Then PageCreator.ConvertToMobileThemeButton(rtsCAG)
                                designTimeCAG = rtsCAG
                            Next

                            If designTimeCAG IsNot Nothing AndAlso designTimeCAG.IsAttributePresent("Name") _
                            AndAlso designTimeCAG.GetAttribute("Name", Nothing).Trim() <> "" Then
                                ' For example, "C:\Themes\Common\Page Buttons\Save.xml" becomes
                                ' "Save.xml" and then "Save", because the last four characters are
                                ' cut off.
                                theme = theme.Replace("\", "/")
                                theme = theme.Substring(theme.LastIndexOf("/") + 1)
                                theme = theme.Substring(0, theme.Length - 4)
                                Dim node As New TreeNode(theme)
                                Dim colobj As New PageButtonsTreeObject(designTimeCAG.GetAttribute("Name", Nothing), designTimeCAG, True, "PageButton")
                                node.Tag = colobj
                                'since compositors wont work in master pages we wont allow it
                                If Main.MainForm.Instance.objTreeView.SelectedNode IsNot Nothing AndAlso DirectCast(Main.MainForm.Instance.objTreeView.SelectedNode, DesignerTreeNode).Text.EndsWith(".master") Then
                                    ' The check runs for each file, so while a .master page is
                                    ' selected no button is listed.
                                    Continue For
                                End If
                                Dim nodetext As String = ""
                                If IsNothing(BEditor.PanelProtoType) Then
                                    If Main.MainForm.Instance.objTreeView.SelectedNode IsNot Nothing Then nodetext = Main.MainForm.Instance.objTreeView.SelectedNode.FullPath
                                Else
                                    nodetext = BEditor.PanelProtoType.PanelType
                                End If
                                ' A node is added only if it fits the current device, and it is
                                ' marked after it has been added.
                                If IncludeForDevice(nodetext, "pagebuttons", node, designSize) Then
                                    trFields.Nodes.Add(node)
                                    MarkForDeviceCompatibility("pagebuttons", node, designSize)
                                End If
                            End If
                        End If
                    Catch ex As Exception
                    End Try
                End If
            Next
        Catch ex As Exception
        End Try
    End Sub

    Public Overrides Function GetHTMLToInsert(ByVal e As CustomDataGrid.DropEventArgs) As String
    End Function

    Public Overrides Function Drop(ByVal e As CustomDataGrid.DropEventArgs) As UpdateForDrop
        ' The tag must be a PageButtonsTreeObject, because that is what ItemDrag puts on the
        ' dragged node.
        Dim dragNDropObject As DragNDropObject = CType(e.TreeNode.Tag, DragNDropObject)
        Dim cag As Cdf.ComponentAttributeGroup = CType(dragNDropObject, PageButtonsTreeObject).CAG

        'Until all applications Inside control property was set to PanelControlName in the created HTML for Mobile mode. It used to work in an earlier version.
        'However, Queries were not working in the existing applications where Save and Cancel buttons get hide in certain conditions.
        'Now if user wants to show or hide save button in certain condition in Mobile mode, they need to set VisibleFormula property instead of InsideControl property.
        'Generated code sets InsideControl property in Mobile mode, so it was impossible for user to use VisibleFormula property.
        'In Desktop mode generated code does not set InsideControl for Save button. We Drop EditButton object only in View page, so it still sets InsideControl value.
        If Main.MainForm.Instance.CurrentDesignAndPreviewPage.blockEditor.DeviceSize() = Cdf.Constants.DeviceSizeEnum.Small Then
            ' StartsWith is used so that renamed copies such as EditButton1 still match.
            If cag.Name.StartsWith("EditButton") Then
                cag.CreateOrUpdateAttribute("InsideControl", Main.MainForm.Instance.CurrentDesignAndPreviewPage.blockEditor.CurrentDataLayout.PanelControlName)
                cag.CreateOrUpdatePassthroughAttribute("RedirectURL", PanelBuilder.GetEditPageRedirectURL(Main.MainForm.Instance.CurrentDesignAndPreviewPage.blockEditor.TableDefinition.TableName, "Edit", "Mobile"))
            ElseIf cag.Name.StartsWith("DeleteButton") Then
                cag.CreateOrUpdateAttribute("InsideControl", Main.MainForm.Instance.CurrentDesignAndPreviewPage.blockEditor.CurrentDataLayout.PanelControlName)
                cag.CreateOrUpdatePassthroughAttribute("Consumers", Main.MainForm.Instance.CurrentDesignAndPreviewPage.blockEditor.CurrentDataLayout.PanelControlName)
            End If
        End If

        'Save and New button gets displayed,while going to Add page
        If cag.Name.StartsWith("SaveAndNewButton") Then
            cag.CreateOrUpdatePassthroughAttribute("InternalUse:VisibleFormula", "URL(""SaveAndNewVisible"")")
            cag.CreateOrUpdatePassthroughAttribute("InternalUse:ApplyVisibleFormula", "True")
        End If

        ' The compositor is registered under its unique name before its HTML is returned.
        Main.MainForm.Instance.CurrentStateManager.CDF.AddCompositor(cag.Name, cag)

        Dim returnVal As New UpdateForDrop
        returnVal.Html = dragNDropObject.GetGenTagPrototype

        Return returnVal

    End Function

End Class
End Namespace
