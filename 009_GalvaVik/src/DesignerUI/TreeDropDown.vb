' Keeps a TreeDropDownForm whose events it can handle, the drop-down size and open state, and two
' callbacks, one passing the selected node as a String. Button width and row height are fixed at
' 25.
Namespace DesignerUI
Partial Friend Class TreeDropDown

    Friend Const ButtonWidth As Integer = 25
    Friend Const DropDownRowHeight As Integer = 25

    Friend droppedDown As Boolean
    Friend dropDownHeight As Integer
    Friend selectedNodeChanged As SelectedNodeChangedCallback
    Friend dropDownClosed As DropDownClosedCallback
    Friend WithEvents treeForm As TreeDropDownForm
    Friend dropDownWidth As Integer

    Friend Delegate Sub SelectedNodeChangedCallback(ByVal selectedNode As String)
    Friend Delegate Sub DropDownClosedCallback()

End Class
End Namespace
