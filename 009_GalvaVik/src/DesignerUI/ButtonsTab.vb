' Two toolbox tabs fill a tree view with draggable button entries for the panel being edited:
' ButtonsTab lists panel-level buttons, and RowButtonsTab lists row buttons and selection
' checkboxes. Each tab's InitializeTreeView clears the tree and fills it from a copy of each
' prototype button on BEditor.PanelProtoType, followed by fixed extra entries. Dragging a node
' copies it, renames the copy's tree object through BEditor.GetUniqueName, and starts a copy drag.
' Drop turns the dropped node's tag into a custom button in the current layout section and returns
' that tag's generated prototype HTML.
Imports GalvaVik.Designer
Imports GalvaVik.Designer.SchemaManagement
Imports GalvaVik.Designer.Cdf
Imports GalvaVik.DesignerUI.Main

Namespace DesignerUI
Partial Friend Class ButtonsTab
    Inherits BaseToolBoxTab

    ''' <summary>
    ''' The tree is built right here in the constructor, so BEditor must already be usable; if it is
    ''' Nothing, PopulateButtons returns early and the tab stays empty.
    ''' </summary>
    Friend Sub New()
        MyBase.New()

        'Initialize the form
        InitializeComponent()
        InitializeTreeView()

        'Initialize the TreeView with Actions
    End Sub

    Private Sub TreeView1_ItemDrag(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemDragEventArgs) Handles trFields.ItemDrag
        Dim tn As TreeNode = TryCast(e.Item, TreeNode)
        If (tn Is Nothing) Then
            Return
        End If
        ' Selecting the dragged node keeps the tree's highlight in step with what is being
        ' dragged.
        tn.TreeView.SelectedNode = tn
        '
        ' Get the tiW tree object and get the filed name from there
        '
        Dim bto As ButtonsTreeObject = TryCast(tn.Tag, ButtonsTreeObject)
        If (bto Is Nothing) Then
            Return
        End If

        ' A Nothing result from GetUniqueName leaves the copied tree object with the toolbox
        ' entry's original name.
        Dim buttonName As String = BEditor.GetUniqueName(bto.Name, False, True)
        '
        ' Change the Name of the field to make it unique
        '
        Dim dragNode As TreeNode = _
            CType((CType(e.Item, TreeNode).Clone), TreeNode)
        ' The drag node gets its own tag from the tree object's Clone, so the rename below changes
        ' that object and not tn.Tag, which stays as the template for later drags.
        dragNode.Tag = CType(CType(e.Item, TreeNode).Tag, ButtonsTreeObject).Clone()
        '
        ' To prevent the drop with no uniqueness from occuring, make the algorithm above not return null
        '
        If buttonName IsNot Nothing Then
            CType(dragNode.Tag, ButtonsTreeObject).Name = buttonName
        End If
        '
        ' Do the drag & drop
        '
        trFields.DoDragDrop(dragNode, DragDropEffects.Copy)
    End Sub


    Protected Overrides Sub InitializeTreeView()
        trFields.BeginUpdate()
        ' Clearing first makes every call rebuild the list from scratch instead of appending
        ' duplicates.
        trFields.Nodes.Clear()
        PopulateButtons()
        trFields.ExpandAll()
        trFields.EndUpdate()
    End Sub

    Private Sub PopulateButtons()
        Try
            ' This stays False unless a component attribute group named like the current panel is
            ' found; with several such groups, the last one wins.
            Dim InsideItemTemplate As Boolean = False

            If BEditor Is Nothing Then
                Return
            End If

            Dim pageChoice As PanelControl = BEditor.PanelProtoType
            Dim xmltable As Designer.SchemaManagement.XmlTableDefinition
            xmltable = Designer.SchemaManagement.Common.SchemaMgr.GetCurrentlyLinkedTableDefinition(BEditor.TableDefinition.TableName)


            ' The two lists are filled in pairs, so index i in one always matches index i in the
            ' other and both have the same length.
            Dim arrLeftSearchOps As New ArrayList
            Dim arrRightSearchOps As New ArrayList

            '
            ' We gather all query definitions for the current panel.
            ' PARAMETERS ARE ALWAYS IN RIGHT QUERY CONTENT AND THE CONTROL IN LEFT QUERY CONTENT
            ' BELOW IS THE LOOP TO EXTRACT THE PREFIX AND SUFFIX IRRESPECTIVE OF THE OPERATOR
            '
            For Each de As DictionaryEntry In BEditor.CompDef.subComponentAttributeGroups
                Dim cag As ComponentAttributeGroup
                cag = CType(de.Value, ComponentAttributeGroup)
                If (cag.Name = BEditor.CurrentPanelName) Then
                    InsideItemTemplate = cag.InsideItemTemplate
                    If (Not IsNothing(cag.querys)) Then
                        For Each hmDef As Cdf.Generated.QueryType In cag.querys
                            Dim hmLeftContent As Cdf.Generated.QueryContentType
                            Dim hmRightContent As Cdf.Generated.QueryContentType
                            If (hmDef.RightQueryContent IsNot Nothing AndAlso hmDef.LeftQueryContent IsNot Nothing) Then
                                hmRightContent = hmDef.RightQueryContent
                                hmLeftContent = hmDef.LeftQueryContent
                                If (hmRightContent.Prefix IsNot Nothing AndAlso hmLeftContent.Suffix IsNot Nothing) Then
                                    arrLeftSearchOps.Add(hmRightContent.Prefix)
                                    arrRightSearchOps.Add(hmLeftContent.Suffix)
                                End If
                            End If
                        Next
                    End If
                End If
            Next

            Dim componentName As String = ""
            If Not IsNothing(BEditor.PanelProtoType) Then
                componentName = BEditor.PanelProtoType.PanelType
            End If

            For Each cp As ButtonControl In pageChoice.Buttons
                ' Properties are filled in on the copy returned by Clone, not on the object held
                ' in pageChoice.Buttons, so repeated rebuilds start from the same prototype
                ' values.
                cp = cp.Clone()

                PageDefinitionPopulator.PopulateButtonProperties(cp, xmltable, pageChoice.DeviceSizeEnum, _
                                                                 arrLeftSearchOps, arrRightSearchOps, _
                                                                 InsideItemTemplate, "")

                ' Buttons that PopulateButtonProperties marks as not shown get no node.
                If Not cp.IsShown Then
                    Continue For
                End If

                ' Only action types that IsPanelButton accepts appear here; row buttons are listed
                ' by RowButtonsTab instead.
                If PageDefinitionPopulator.IsPanelButton(cp.ButtonActionType.ToString) Then
                    Dim actionType As String = PageDefinitionPopulator.GetButtonActionNameString(cp.ButtonActionType)

                    ' Create the Button node
                    Dim trNode As New TreeNode(actionType)
                    ' Create the tree object for the node
                    Dim bto As New ButtonsTreeObject(xmltable.TableName, xmltable.TableCodeName, cp, True, "Button")

                    ' On small devices, names ending in one of these five suffixes get the
                    ' matching mobile image for the normal, mouse-out and mouse-over states. The
                    ' match is case-sensitive, and any other name keeps its populated images.
                    If pageChoice.DeviceSizeEnum = Cdf.Constants.DeviceSizeEnum.Small Then
                        '' We are saving the specifis options for Mobile New Edit Delete Refresh and Resert buttons since they are choosen by default
                        If bto.Name.EndsWith("NewButton") Then
                            bto.ButtonProtoType.ImageURL = "../Images/MobileButtonNew.png"
                            bto.ButtonProtoType.Onmouseout = "../Images/MobileButtonNew.png"
                            bto.ButtonProtoType.Onmouseover = "../Images/MobileButtonNew.png"
                        ElseIf bto.Name.EndsWith("EditButton") Then
                            bto.ButtonProtoType.ImageURL = "../Images/MobileButtonEdit.png"
                            bto.ButtonProtoType.Onmouseout = "../Images/MobileButtonEdit.png"
                            bto.ButtonProtoType.Onmouseover = "../Images/MobileButtonEdit.png"
                        ElseIf bto.Name.EndsWith("DeleteButton") Then
                            bto.ButtonProtoType.ImageURL = "../Images/MobileButtonDelete.png"
                            bto.ButtonProtoType.Onmouseout = "../Images/MobileButtonDelete.png"
                            bto.ButtonProtoType.Onmouseover = "../Images/MobileButtonDelete.png"
                        ElseIf bto.Name.EndsWith("RefreshButton") Then
                            bto.ButtonProtoType.ImageURL = "../Images/MobileButtonRefresh.png"
                            bto.ButtonProtoType.Onmouseout = "../Images/MobileButtonRefresh.png"
                            bto.ButtonProtoType.Onmouseover = "../Images/MobileButtonRefresh.png"
                        ElseIf bto.Name.EndsWith("ResetButton") Then
                            bto.ButtonProtoType.ImageURL = "../Images/MobileButtonReset.png"
                            bto.ButtonProtoType.Onmouseout = "../Images/MobileButtonReset.png"
                            bto.ButtonProtoType.Onmouseover = "../Images/MobileButtonReset.png"
                        End If
                    End If

                    trNode.Tag = bto
                    ' A button hidden for this device gets no node, but MarkForDeviceCompatibility
                    ' is still called on the node afterwards.
                    If IncludeForDevice(componentName, "buttons", trNode, GetDeviceSize) Then
                        trFields.Nodes.Add(trNode)
                    End If
                    MarkForDeviceCompatibility("buttons", trNode, GetDeviceSize)
                End If
            Next
            '
            ' Add a Pagination node
            '
            Dim pagNode As New TreeNode("Pagination")
            ' Pagination and Go Search carry no button prototype and are added for every device;
            ' their type string alone tells them apart.
            Dim pagObj As New ButtonsTreeObject(xmltable.TableName, xmltable.TableCodeName, Nothing, True, "Pagination")
            pagNode.Tag = pagObj

            trFields.Nodes.Add(pagNode)
            '
            ' Add a Go Search node
            '
            Dim goBtnNode As New TreeNode("Go Search")
            Dim goBtnObj As New ButtonsTreeObject(xmltable.TableName, xmltable.TableCodeName, Nothing, True, "GoButton")
            goBtnNode.Tag = goBtnObj
            trFields.Nodes.Add(goBtnNode)
            '
            ' Add a Menu node
            '
            Dim rowbtnNode As New TreeNode("Menu")
            ' The Menu entry is added only when the device check passes, and it is then marked
            ' against the large device size rather than the current one.
            If IncludeForDevice(componentName, "rowbuttons", rowbtnNode, GetDeviceSize) Then
                Dim rowbtnObj As New ButtonsTreeObject(xmltable.TableName, xmltable.TableCodeName, Nothing, True, "MenuButton")
                rowbtnNode.Tag = rowbtnObj
                trFields.Nodes.Add(rowbtnNode)
                MarkForDeviceCompatibility("rowbuttons", rowbtnNode, Cdf.Constants.DeviceSizeEnum.Large)
            End If

        Catch ex As Exception
        End Try
    End Sub

    Private Sub AddFilterTypesNodes(ByVal tn As TreeNode)

    End Sub

    Public Overrides Function GetHTMLToInsert(ByVal e As GalvaVik.Designer.CustomDataGrid.DropEventArgs) As String
    End Function

    Public Overrides Function Drop(ByVal e As GalvaVik.Designer.CustomDataGrid.DropEventArgs) As UpdateForDrop
        ' The dropped node's tag must be a DragNDropObject, or the cast throws before anything is
        ' added.
        Dim bu As New BlockEditorUpdate(CType(e.TreeNode.Tag, DragNDropObject), _
                                        BEditor.MasterDict, BEditor.PanelProtoType, BEditor.CurrentPanelName)

        ' The control goes into the inside-item template of the section named by e.SectionName,
        ' always as a custom button.
        bu.AddCtrlToCBF(MainForm.Instance.CurrentDesignAndPreviewPage.GetInsideitemTemplateOfCurrentLayout(e.SectionName), RowSectionType.CustomButton)

        Dim upd As New UpdateForDrop
        ' The returned HTML comes from the same tag object that was just added, so the preview
        ' matches the stored control.
        upd.Html = CType(e.TreeNode.Tag, DragNDropObject).GetGenTagPrototype
        Return upd
    End Function

End Class

Partial Friend Class RowButtonsTab
    Inherits BaseToolBoxTab

    ''' <summary>
    ''' Unlike ButtonsTab, this constructor only builds the designer components; the tree is filled
    ''' when InitializeTreeView runs.
    ''' </summary>
    Friend Sub New()
        MyBase.New()

        'Initialize the form
        InitializeComponent()
    End Sub

    Private Sub TreeView1_ItemDrag(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemDragEventArgs) Handles trFields.ItemDrag
        Dim tn As TreeNode = TryCast(e.Item, TreeNode)
        If (tn Is Nothing) Then
            Return
        End If
        tn.TreeView.SelectedNode = tn
        '
        ' Get the tiW tree object and get the filed name from there
        '
        Dim rbto As RowButtonsTreeObject = TryCast(tn.Tag, RowButtonsTreeObject)
        If (rbto Is Nothing) Then
            Return
        End If

        ' A Nothing result keeps the row button's original name on the copy.
        Dim buttonName As String = BEditor.GetUniqueName(rbto.Name, False, True)
        '
        ' Change the Name of the field to make it unique
        '
        Dim dragNode As TreeNode = _
            CType((CType(e.Item, TreeNode).Clone), TreeNode)
        ' As in ButtonsTab, the copy gets its own cloned tree object, so the toolbox template is
        ' not renamed.
        dragNode.Tag = CType(CType(e.Item, TreeNode).Tag, RowButtonsTreeObject).Clone()
        '
        ' To prevent the drop with no uniqueness from occuring, make the algorithm above not return null
        '
        If buttonName IsNot Nothing Then
            CType(dragNode.Tag, RowButtonsTreeObject).Name = buttonName
        End If
        '
        ' Do the drag & drop
        '
        trFields.DoDragDrop(dragNode, DragDropEffects.Copy)
    End Sub

    Protected Overrides Sub InitializeTreeView()
        trFields.BeginUpdate()
        trFields.Nodes.Clear()
        PopulateButtons()
        trFields.ExpandAll()
        trFields.EndUpdate()
    End Sub

    Private Sub PopulateButtons()
        Try
            ' There is no BEditor check here, so a missing editor or prototype raises an exception
            ' that the Catch below absorbs, leaving an empty tree.
            Dim pageChoice As PanelControl = BEditor.PanelProtoType

            Dim xmltable As Designer.SchemaManagement.XmlTableDefinition
            xmltable = Designer.SchemaManagement.Common.SchemaMgr.GetCurrentlyLinkedTableDefinition(BEditor.TableDefinition.TableName)

            Dim componentName As String = Nothing
            If Not BEditor.PanelProtoType Is Nothing Then
                componentName = BEditor.PanelProtoType.PanelType
            End If

            ' The two checkbox entries need a primary key, presumably to identify the selected
            ' rows, so tables without one do not get them.
            If xmltable.HasPrimayKey Then
                Dim trNodeToggleAllCheckbox As New TreeNode("Toggle All CheckBox")
                Dim rbto As New RowButtonsTreeObject(xmltable.TableName, xmltable.TableCodeName, Nothing, True, componentName, "SelectAllCheckbox")
                trNodeToggleAllCheckbox.Tag = rbto
                trFields.Nodes.Add(trNodeToggleAllCheckbox)
                MarkForDeviceCompatibility("rowbuttons", trNodeToggleAllCheckbox, pageChoice.DeviceSizeEnum)

                Dim trNodeRowSelectCheckbox As New TreeNode("Row Selection CheckBox")
                rbto = New RowButtonsTreeObject(xmltable.TableName, xmltable.TableCodeName, Nothing, True, componentName, "RowSelectCheckbox")
                trNodeRowSelectCheckbox.Tag = rbto
                trFields.Nodes.Add(trNodeRowSelectCheckbox)
                MarkForDeviceCompatibility("rowbuttons", trNodeRowSelectCheckbox, pageChoice.DeviceSizeEnum)
            End If

            For Each cp As ButtonControl In pageChoice.Buttons
                cp = cp.Clone()
                ' Row buttons get no search operators and are always treated as outside an item
                ' template.
                PageDefinitionPopulator.PopulateButtonProperties(cp, xmltable, pageChoice.DeviceSizeEnum, Nothing, Nothing, False, "")
                If Not cp.IsShown Then
                    Continue For
                End If
                If PageDefinitionPopulator.IsRowButton(cp.ButtonActionType.ToString) Then
                    Dim buttonCaption As String = ""
                    ' The caption comes from a non-blank tooltip first. If that is missing or
                    ' blank, or yields an empty name, it falls back to a UI name derived from the
                    ' action type.
                    If cp.ToolTip IsNot Nothing AndAlso cp.ToolTip.Trim() <> "" Then
                        buttonCaption = Designer.CommonUtils.GetUserFriendlyNameFromToolTip(cp.ToolTip)
                    End If
                    If buttonCaption = "" Then
                        buttonCaption = Designer.CommonUtils.ConvertDBNameToUIName(cp.ButtonActionType.ToString, True)
                    End If
                    ' Create the Button node
                    Dim trNode As New TreeNode(buttonCaption)
                    ' Create the tree object for the node
                    Dim rbto As New RowButtonsTreeObject(xmltable.TableName, xmltable.TableCodeName, cp, True, componentName, "Button")
                    trNode.Tag = rbto
                    ' Every shown row button is added without a device check;
                    ' MarkForDeviceCompatibility only flags it against the panel's device size.
                    trFields.Nodes.Add(trNode)
                    MarkForDeviceCompatibility("rowbuttons", trNode, pageChoice.DeviceSizeEnum)
                End If
            Next

            ' Go Search is appended last for every table, whether or not it has a primary key.
            Dim goBtnNode As New TreeNode("Go Search")
            Dim goBtnObj As New RowButtonsTreeObject(xmltable.TableName, xmltable.TableCodeName, Nothing, True, componentName, "GoButton")
            goBtnNode.Tag = goBtnObj
            trFields.Nodes.Add(goBtnNode)
            MarkForDeviceCompatibility("rowbuttons", goBtnNode, pageChoice.DeviceSizeEnum)

        Catch ex As Exception
        End Try
    End Sub


    Private Sub AddFilterTypesNodes(ByVal tn As TreeNode)

    End Sub

    Public Overrides Function GetHTMLToInsert(ByVal e As GalvaVik.Designer.CustomDataGrid.DropEventArgs) As String
    End Function

    Public Overrides Function Drop(ByVal e As GalvaVik.Designer.CustomDataGrid.DropEventArgs) As UpdateForDrop

        ' Row buttons go through the same update path as panel buttons, so the tag must again be a
        ' DragNDropObject.
        Dim bu As New BlockEditorUpdate(CType(e.TreeNode.Tag, DragNDropObject), _
                                        BEditor.MasterDict, BEditor.PanelProtoType, BEditor.CurrentPanelName)

        ' Row buttons also land in the inside-item template of the target section as custom
        ' buttons.
        bu.AddCtrlToCBF(MainForm.Instance.CurrentDesignAndPreviewPage.GetInsideitemTemplateOfCurrentLayout(e.SectionName), RowSectionType.CustomButton)

        Dim upd As New UpdateForDrop
        upd.Html = CType(e.TreeNode.Tag, DragNDropObject).GetGenTagPrototype
        Return upd
    End Function

End Class
End Namespace
