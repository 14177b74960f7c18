' Builds a designer tab whose tree offers reset buttons and a "Go Search" entry that can be
' dragged onto a panel's item template. The constructor fills the tree once. Population reads the
' block editor's panel prototype and the linked table definition, clones each reset button, fills
' in its properties and tags a tree node with a tree object. Dragging copies the node and its tag
' under a unique name. Drop turns the dropped tag into a block editor update that adds the control
' to the current layout's item template and returns its generated markup.
Imports GalvaVik.DesignerUI.CommonUtil
Imports GalvaVik.DesignerUI.Main
Imports GalvaVik.DesignerUI.Root
Imports GalvaVik.Designer
Imports GalvaVik.Designer.Cdf.Util
Imports GalvaVik.Designer.SchemaManagement.Common
Imports System.Drawing
Imports System.Windows.Forms

Namespace DesignerUI

Friend Class FilterButtonsTab

    ' Mobile button images sit in the application's Images folder, one level up from the page (as in ButtonsTab).
    Private Const NavigatorLocator As String = "../"

#Region "Constructors"


    ''' <summary>
    ''' InitializeComponent must run first so trFields exists before InitializeTreeView fills it.
    ''' </summary>
    Friend Sub New()
        ' This call is needed by the Windows Form Designer.
        InitializeComponent()

        'Initialize the controls collection.
        InitializeTreeView()

    End Sub

#End Region

    ''' <summary>
    ''' Starts a copy drag of the pressed node; only reset buttons and filter entries start a drag.
    ''' </summary>
    Private Sub TreeView1_ItemDrag(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemDragEventArgs) Handles trFields.ItemDrag
        Dim tn As TreeNode = TryCast(e.Item, TreeNode)
        If tn Is Nothing Then
            Return
        Else
            ' Selecting the node makes the tree highlight the drag source.
            tn.TreeView.SelectedNode = tn
        End If
        ' The tag is tested against both tree object types, and the branch below depends on which
        ' cast succeeds.
        Dim filterTn As FilterButtonsTreeObject = TryCast(tn.Tag, FilterButtonsTreeObject)
        Dim btnTn As ButtonsTreeObject = TryCast(tn.Tag, ButtonsTreeObject)
        ' A button node with any action other than reset returns here without starting a drag.
        If btnTn IsNot Nothing Then
            If btnTn.ButtonProtoType.ButtonActionType <> ButtonActionName.ResetButton Then
                Return
            End If
        End If

        Dim uName As String = ""
        ' A tag that is not a filter object is handled as a button object.
        If IsNothing(filterTn) = True Then
            ' If GetUniqueName returns Nothing, the cloned tag keeps its original name, because of
            ' the If two lines below.
            uName = BEditor.GetUniqueName(btnTn.Name, False, True)
            Dim node As TreeNode = CType(e.Item, TreeNode).Clone()
            ' The tag is cloned explicitly so that renaming the dragged copy leaves the tree's own
            ' tag and name unchanged.
            node.Tag = CType(CType(e.Item, TreeNode).Tag, ButtonsTreeObject).Clone()
            If uName IsNot Nothing Then CType(node.Tag, ButtonsTreeObject).Name = uName
            ' With the Copy effect the palette node stays in the tree and the drop target receives
            ' the clone.
            trFields.DoDragDrop(node, DragDropEffects.Copy)
        Else
            uName = BEditor.GetUniqueName(filterTn.Name, False, True)
            Dim node As TreeNode = CType(e.Item, TreeNode).Clone()
            node.Tag = CType(CType(e.Item, TreeNode).Tag, FilterButtonsTreeObject).Clone()
            If uName IsNot Nothing Then CType(node.Tag, FilterButtonsTreeObject).Name = uName
            trFields.DoDragDrop(node, DragDropEffects.Copy)
        End If
    End Sub

#Region "tree view population"

    ''' <summary>
    ''' Rebuilds from scratch. BeginUpdate and EndUpdate suppress repainting while nodes are
    ''' cleared, added and expanded.
    ''' </summary>
    Protected Overrides Sub InitializeTreeView()
        trFields.BeginUpdate()

        trFields.Nodes.Clear()

        PopulateButtons()

        trFields.ExpandAll()

        trFields.EndUpdate()
    End Sub

    ''' <summary>
    ''' Does nothing when BEditor is Nothing. An exception ends population, and the nodes added
    ''' before it stay in the tree.
    ''' </summary>
    Private Sub PopulateButtons()
        Try
            If Not BEditor Is Nothing Then
                Dim panel As PanelControl = BEditor.PanelProtoType
                ' The table linked to the editor's table supplies TableName and TableCodeName for
                ' every node tag.
                Dim xtd As SchemaManagement.XmlTableDefinition = SchemaMgr.GetCurrentlyLinkedTableDefinition(BEditor.TableDefinition.TableName)

                Dim deviceSize As Cdf.Constants.DeviceSizeEnum

                ' Defaults to Large and becomes Small only on the small-device branch, which is
                ' the only place it is passed on.
                deviceSize = Cdf.Constants.DeviceSizeEnum.Large

                ' On small devices, buttons are populated with the longer overload and given
                ' mobile images. Otherwise, buttons are listed only when IsModernFamily is true,
                ' and no device marking is applied.
                If GetDeviceSize = Cdf.Constants.DeviceSizeEnum.Small Then
                    deviceSize = Cdf.Constants.DeviceSizeEnum.Small


                    Dim btn As ButtonControl
                    For Each btn In panel.Buttons
                        If btn.ButtonActionType = ButtonActionName.ResetButton Then
                            ' Working on a clone keeps PopulateButtonProperties from altering the
                            ' panel prototype's own button.
                            btn = btn.Clone()
                            PageDefinitionPopulator.PopulateButtonProperties(btn, xtd, panel.DeviceSizeEnum, Nothing, Nothing, False, "")

                            ' Hidden buttons and non-panel buttons get no node.
                            If btn.IsShown Then
                                If PageDefinitionPopulator.IsPanelButton(btn.ButtonActionType.ToString()) = True Then

                                    Dim btnActionName As String = PageDefinitionPopulator.GetButtonActionNameString(btn.ButtonActionType)
                                    Dim tn As New TreeNode(btnActionName)
                                    Dim tnTag As New ButtonsTreeObject(xtd.TableName, xtd.TableCodeName, btn, True, "Button")
                                    ' This tests the panel's own size, not GetDeviceSize. For
                                    ' example, a tag name ending in "ResetButton" gets
                                    ' "../images/MobileButtonReset.png" for its image, mouse-out
                                    ' and mouse-over URLs. Names matching none of the endings keep
                                    ' their populated images.
                                    If panel.DeviceSizeEnum = Cdf.Constants.DeviceSizeEnum.Small Then
                                        If tnTag.Name.EndsWith("NewButton") Then
                                            tnTag.ButtonProtoType.ImageURL = NavigatorLocator & "images/MobileButtonNew.png"
                                            tnTag.ButtonProtoType.Onmouseout = NavigatorLocator & "images/MobileButtonNew.png"
                                            tnTag.ButtonProtoType.Onmouseover = NavigatorLocator & "images/MobileButtonNew.png"
                                        ElseIf tnTag.Name.EndsWith("EditButton") Then
                                            tnTag.ButtonProtoType.ImageURL = NavigatorLocator & "images/MobileButtonEdit.png"
                                            tnTag.ButtonProtoType.Onmouseout = NavigatorLocator & "images/MobileButtonEdit.png"
                                            tnTag.ButtonProtoType.Onmouseover = NavigatorLocator & "images/MobileButtonEdit.png"
                                        ElseIf tnTag.Name.EndsWith("DeleteButton") Then
                                            tnTag.ButtonProtoType.ImageURL = NavigatorLocator & "images/MobileButtonDelete.png"
                                            tnTag.ButtonProtoType.Onmouseout = NavigatorLocator & "images/MobileButtonDelete.png"
                                            tnTag.ButtonProtoType.Onmouseover = NavigatorLocator & "images/MobileButtonDelete.png"
                                        ElseIf tnTag.Name.EndsWith("RefreshButton") Then
                                            tnTag.ButtonProtoType.ImageURL = NavigatorLocator & "images/MobileButtonRefresh.png"
                                            tnTag.ButtonProtoType.Onmouseout = NavigatorLocator & "images/MobileButtonRefresh.png"
                                            tnTag.ButtonProtoType.Onmouseover = NavigatorLocator & "images/MobileButtonRefresh.png"
                                        ElseIf tnTag.Name.EndsWith("ResetButton") Then
                                            tnTag.ButtonProtoType.ImageURL = NavigatorLocator & "images/MobileButtonReset.png"
                                            tnTag.ButtonProtoType.Onmouseout = NavigatorLocator & "images/MobileButtonReset.png"
                                            tnTag.ButtonProtoType.Onmouseover = NavigatorLocator & "images/MobileButtonReset.png"
                                        End If
                                    End If
                                    tn.Tag = tnTag
                                    trFields.Nodes.Add(tn)
                                    ' Marks the node for device compatibility under the "buttons"
                                    ' category with the Small size set above.
                                    MarkForDeviceCompatibility("buttons", tn, deviceSize)
                                End If
                            End If

                        End If
                    Next

                Else
                    If SharedUtils.IsModernFamily() Then
                        'create buttons treenode for the base device views
                        Dim btn As ButtonControl
                        For Each btn In panel.Buttons
                            If btn.ButtonActionType = ButtonActionName.ResetButton Then
                                btn = btn.Clone()
                                ' Uses the shorter overload, without the extra arguments passed on
                                ' the small-device branch.
                                PageDefinitionPopulator.PopulateButtonProperties(btn, xtd, panel.DeviceSizeEnum)

                                If btn.IsShown Then
                                    If PageDefinitionPopulator.IsPanelButton(btn.ButtonActionType.ToString()) = True Then

                                        Dim btnActionName As String = PageDefinitionPopulator.GetButtonActionNameString(btn.ButtonActionType)
                                        Dim tn As New TreeNode(btnActionName)
                                        Dim tnTag As New ButtonsTreeObject(xtd.TableName, xtd.TableCodeName, btn, True, "Button")
                                        tn.Tag = tnTag
                                        trFields.Nodes.Add(tn)
                                    End If
                                End If
                            End If
                        Next
                    End If
                End If

                ' The "Go Search" node is added on every population where BEditor exists, whatever
                ' the device branch. Its tag holds Nothing in place of a button, so dragging it
                ' goes through the filter branch of the drag handler.
                Dim gsTn As New TreeNode("Go Search")
                Dim gsTag As New FilterButtonsTreeObject(xtd.TableName, xtd.TableCodeName, Nothing, True)
                gsTn.Tag = gsTag
                trFields.Nodes.Add(gsTn)

            End If
        Catch ex As Exception
            'This may be a good place for defensive coding.
            'Option strict is off so we could derefence something and get an exception.
        End Try
    End Sub

    Private Sub AddFilterTypesNodes(ByVal tn As TreeNode)

    End Sub

#End Region

#Region "DragDrop specific Overrides"

    Public Overrides Function GetHTMLToInsert(ByVal e As CustomDataGrid.DropEventArgs) As String
    End Function

    Public Overrides Function Drop(ByVal e As CustomDataGrid.DropEventArgs) As UpdateForDrop
        ' The dropped node's tag is cast to DragNDropObject, so both tree object types reach this
        ' code as one type.
        Dim foc As DragNDropObject = CType(e.TreeNode.Tag, DragNDropObject)
        Dim focProto As BlockEditorUpdate = New BlockEditorUpdate(foc, BEditor.MasterDict, BEditor.PanelProtoType, BEditor.CurrentPanelName)

        ' Adds the control to the item template of the current layout section named by
        ' e.SectionName.
        focProto.AddCtrlToCBF(MainForm.Instance.CurrentDesignAndPreviewPage.GetInsideitemTemplateOfCurrentLayout(e.SectionName), RowSectionType.ItemTemplate)

        Dim ufd As New UpdateForDrop
        ' The returned HTML is the dropped object's generated prototype markup.
        ufd.Html = foc.GetGenTagPrototype
        Return ufd
    End Function

#End Region

End Class

End Namespace
