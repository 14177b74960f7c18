' Fills the drag-and-drop panel when the selected page object or data layout has nothing that can
' be dropped into it. Its tree stays empty, and a label names the target. Drop still adds a
' dragged object's control to the current layout section and returns its generated tag, but sets
' no Layout attribute.
Imports GalvaVik.Designer
Imports GalvaVik.DesignerUI

''' --- NoObject ---
Friend Class NoObjectTab

    Friend Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Both overloads set the same message and differ only in where the target's name comes from.
    ''' </summary>
    Friend Sub DisplayNoObjectToDrop(ByVal pO As GalvaVik.DesignerUI.DesignAndPreviewPage.PageObject)
        Me.lblNoObject.Text = "There is no objects to drag and drop into " + pO.componentText + "."
    End Sub

    Friend Sub DisplayNoObjectToDrop(ByVal dataLayout As GalvaVik.Designer.DataLayout)
        Me.lblNoObject.Text = "There is no objects to drag and drop into " + dataLayout.Name + "."
    End Sub

    Protected Overrides Sub InitializeTreeView()
        ' Nothing
    End Sub

    Public Overrides Function GetHTMLToInsert(ByVal e As CustomDataGrid.DropEventArgs) As String

    End Function

    Public Overrides Function Drop(ByVal e As CustomDataGrid.DropEventArgs) As UpdateForDrop


        Dim dragDropObject As DragNDropObject = CType(e.TreeNode.Tag, DragNDropObject)

        Dim myUpdate As BlockEditorUpdate = New BlockEditorUpdate(dragDropObject, BEditor.MasterDict, BEditor.PanelProtoType, BEditor.CurrentPanelName)
        myUpdate.AddCtrlToCBF(GalvaVik.DesignerUI.Main.MainForm.Instance.CurrentDesignAndPreviewPage.GetInsideitemTemplateOfCurrentLayout(e.SectionName), _
                              RowSectionType.Branch)

        Dim u As UpdateForDrop = New UpdateForDrop()
        u.Html = dragDropObject.GetGenTagPrototype

        Return u


    End Function

End Class
