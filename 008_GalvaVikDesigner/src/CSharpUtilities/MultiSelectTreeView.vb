Imports System.Drawing
Imports System.Windows.Forms

Namespace Global.GalvaVik.CSharpUtilities.CustomControls

    ''' <summary>
    ''' A tree whose nodes can be selected together when MultiSelection is on: Ctrl+click adds or
    ''' takes away a node, Shift+click selects the visible nodes from the last clicked one. The
    ''' selected nodes are listed in SelectedNodes and shown highlighted; adding to or removing from
    ''' that list selects or unselects a node, and setting it replaces the selection.
    ''' </summary>
    Public Class MultiSelectTreeView
        Inherits TreeView

        Private _multiSelection As Boolean
        Private ReadOnly _selectedNodes As New NodeList
        Private _lastNode As TreeNode

        Public Property MultiSelection() As Boolean
            Get
                Return _multiSelection
            End Get
            Set(ByVal value As Boolean)
                _multiSelection = value
            End Set
        End Property

        Public Property SelectedNodes() As ArrayList
            Get
                Return _selectedNodes
            End Get
            Set(ByVal value As ArrayList)
                If value Is _selectedNodes Then Return
                _selectedNodes.Clear()
                If value IsNot Nothing Then
                    For Each node As TreeNode In value
                        _selectedNodes.Add(node)
                    Next
                End If
            End Set
        End Property

        Protected Overrides Sub OnAfterSelect(ByVal e As TreeViewEventArgs)
            MyBase.OnAfterSelect(e)
            Dim keys As Keys = Control.ModifierKeys
            If _multiSelection AndAlso (keys And Keys.Control) = Keys.Control Then
                If _selectedNodes.Contains(e.Node) Then
                    _selectedNodes.Remove(e.Node)
                Else
                    _selectedNodes.Add(e.Node)
                End If
                _lastNode = e.Node
            ElseIf _multiSelection AndAlso (keys And Keys.Shift) = Keys.Shift AndAlso _lastNode IsNot Nothing Then
                _selectedNodes.Clear()
                Dim upper As TreeNode = If(_lastNode.Bounds.Top <= e.Node.Bounds.Top, _lastNode, e.Node)
                Dim lower As TreeNode = If(upper Is _lastNode, e.Node, _lastNode)
                Dim n As TreeNode = upper
                While n IsNot Nothing
                    _selectedNodes.Add(n)
                    If n Is lower Then Exit While
                    n = n.NextVisibleNode
                End While
            Else
                _selectedNodes.Clear()
                _selectedNodes.Add(e.Node)
                _lastNode = e.Node
            End If
        End Sub

        ''' <summary>The selected nodes; a node in the list is drawn highlighted.</summary>
        Private Class NodeList
            Inherits ArrayList

            Public Overrides Function Add(ByVal value As Object) As Integer
                Dim node As TreeNode = CType(value, TreeNode)
                node.BackColor = SystemColors.Highlight
                node.ForeColor = SystemColors.HighlightText
                Return MyBase.Add(value)
            End Function

            Public Overrides Sub Remove(ByVal obj As Object)
                Unmark(CType(obj, TreeNode))
                MyBase.Remove(obj)
            End Sub

            Public Overrides Sub Clear()
                For Each node As TreeNode In Me
                    Unmark(node)
                Next
                MyBase.Clear()
            End Sub

            Private Shared Sub Unmark(ByVal node As TreeNode)
                If node Is Nothing Then Return
                node.BackColor = Color.Empty
                node.ForeColor = Color.Empty
            End Sub
        End Class
    End Class

    ''' <summary>The tree of the role panels: the same multi-selecting tree.</summary>
    Public Class TreeViewMultiSelectVer2
        Inherits MultiSelectTreeView
    End Class

End Namespace
