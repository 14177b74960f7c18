' Offers a toolbox tab whose tree lists Google map formulas that can be dragged onto the block
' editor's field grid. InitializeTreeView rebuilds the tree from the current editor state through
' PopulateGoogleMap. The ItemDrag handler hands over a copy of the node, with a unique name,
' rather than the node itself. Drop reads that copy's GoogleMapTreeObject, registers the map with
' the block editor and returns its tag prototype as HTML.
Option Explicit On
Option Strict On
Imports System.Windows.Forms
Imports ComponentFactory.Krypton.Toolkit
Imports GalvaVik.Designer
Imports GalvaVik.DesignerUI.Main
Namespace DesignerUI
Friend Class GoogleMapTab
    Inherits BaseToolBoxTab

    Friend Sub New()

        MyBase.New()

        InitializeComponent()

    End Sub

    ''' <summary>
    ''' Only nodes whose Tag is a GoogleMapTreeObject start a drag, so placeholder message nodes,
    ''' which carry no tag, are ignored. The node is selected first so the tree shows which item is
    ''' being dragged.
    ''' </summary>
    Private Sub TreeView1_ItemDrag(sender As Object, e As System.Windows.Forms.ItemDragEventArgs) Handles trFields.ItemDrag

        Dim tn As TreeNode = TryCast(e.Item, TreeNode)
        If (tn Is Nothing) Then
            Exit Sub
        End If
        tn.TreeView.SelectedNode = tn


        Dim fti As GoogleMapTreeObject
        Dim tagFti As Object = tn.Tag
        If (tagFti IsNot Nothing) AndAlso (TypeOf tagFti Is GoogleMapTreeObject) Then
            fti = DirectCast(tagFti, GoogleMapTreeObject)
        Else
            Exit Sub
        End If

        ' the current item has to be dropped to the correct item set
        Dim uniqueName As String = BEditor.GetUniqueName(fti.Name, False, True)

        ' The node and its tag are both cloned, and the unique name is set only on the copy. The
        ' tree's own tag keeps its base name, so every drag asks BEditor for a fresh name from the
        ' same base.
        Dim temptn As Object = tn.Clone()

        ' setting the correct unique name before drag to field grid 
        Dim tempfti As GoogleMapTreeObject = CType(CType(e.Item, TreeNode).Tag, GoogleMapTreeObject).Clone()
        tempfti.Name = uniqueName
        CType(temptn, TreeNode).Tag = tempfti
        ' Copy leaves the source item in the tree, so it can be dropped again.
        trFields.DoDragDrop(temptn, DragDropEffects.Copy)


    End Sub

    Protected Overrides Sub InitializeTreeView()
        ' Layout stays suspended while the nodes are cleared and rebuilt, then all nodes are
        ' expanded before layout resumes.
        trFields.SuspendLayout()
        trFields.Nodes.Clear()
        ' fields have to be populated every time when drag and drop events are triggered
        PopulateGoogleMap()
        trFields.ExpandAll()
        trFields.ResumeLayout(False)
    End Sub

    ''' <summary>
    ''' A Master component definition, or an empty inside-control name for the selected page-object
    ''' node, yields a single message node and no map items.
    ''' </summary>
    Private Sub PopulateGoogleMap()
        If MainForm.Instance.CurrentDesignAndPreviewPage.blockEditor.CompDef IsNot Nothing Then
            If MainForm.Instance.CurrentDesignAndPreviewPage.blockEditor.CompDef.GetSelfAttribute("Type") = "Master" Then
                trFields.Nodes.Add("No object for dragging and dropping")
                Exit Sub
            End If
        End If

        Dim objectName As String = MainForm.Instance.CurrentDesignAndPreviewPage.GetInsideControlFromParent( _
            MainForm.Instance.CurrentDesignAndPreviewPage.pageObjectTree.SelectedNode.Text)
        If objectName = "" Then
            trFields.Nodes.Add("No object for dragging and dropping")
            Exit Sub
        End If

        Dim newDeviceSize As Cdf.Constants.DeviceSizeEnum = MainForm.Instance.CurrentDesignAndPreviewPage.blockEditor.DeviceSize()
        Dim prefix As String = ""
        ' Outside Page definitions, names get a "_" prefix, so the directions item is named
        ' "_Direction" rather than "Direction". The three map variants share one base name and
        ' differ only in their formula text.
        If MainForm.Instance.CurrentStateManager.CDF.GetSelfAttribute("Type") <> "Page" Then
            prefix = "_"
        End If

        Dim direction As New TreeNode()
        direction.Text = "GoogleDirections(start, end)"
        direction.Tag = New GoogleMapTreeObject(prefix & "Direction", direction.Text)
        trFields.Nodes.Add(direction)

        Dim interactiveMap As New TreeNode()
        interactiveMap.Text = "GoogleInteractiveMap(location)"
        interactiveMap.Tag = New GoogleMapTreeObject(prefix & "Map", interactiveMap.Text)
        trFields.Nodes.Add(interactiveMap)

        Dim mapWithLatAndLong As New TreeNode()
        mapWithLatAndLong.Text = "GoogleMap(latitude, longitude)"
        mapWithLatAndLong.Tag = New GoogleMapTreeObject(prefix & "Map", mapWithLatAndLong.Text)
        trFields.Nodes.Add(mapWithLatAndLong)

        Dim mapWithLocation As New TreeNode()
        mapWithLocation.Text = "GoogleMap(location)"
        mapWithLocation.Tag = New GoogleMapTreeObject(prefix & "Map", mapWithLocation.Text)
        trFields.Nodes.Add(mapWithLocation)

        Dim mapWithDirection As New TreeNode()
        mapWithDirection.Text = "GoogleMapWithDirections(start, end)"
        mapWithDirection.Tag = New GoogleMapTreeObject(prefix & "MapWithDirections", mapWithDirection.Text)
        trFields.Nodes.Add(mapWithDirection)
    End Sub

    ''' <summary>
    ''' Returns Nothing, and Drop supplies the markup through UpdateForDrop.Html instead.
    ''' </summary>
    Public Overrides Function GetHTMLToInsert(ByVal e As CustomDataGrid.DropEventArgs) As String
        Return Nothing
    End Function

    Public Overrides Function Drop(ByVal e As CustomDataGrid.DropEventArgs) As UpdateForDrop

        ' DirectCast expects every dropped node from this tab to carry a GoogleMapTreeObject, as
        ' the ItemDrag handler sets up. The inherited-template flag from the current data layout
        ' and section is passed along with the name and formula text.
        Dim cm As GoogleMapTreeObject = DirectCast(e.TreeNode.Tag, GoogleMapTreeObject)
        Dim isRightTabSelected As Boolean = DesignAndPreviewPage.GetInheritedInsideItemTemplate(BEditor.CurrentDataLayout, e.SectionName)

        BlockEditorUpdate.AddGoogleMapToCBF(cm.Name, cm.Formua, isRightTabSelected)

        Dim result As New UpdateForDrop
        result.Html = cm.GetGenTagPrototype
        Return result
    End Function
End Class

End Namespace
