Option Strict On
Option Explicit On 

Imports GalvaVik.Designer.Cdf
Imports GalvaVik.Designer.Cdf.Constants
Imports BaseClasses.Utils

Namespace DesignerUI
    ''' <summary>
    ''' New binder UI for category filter, it is the same as the OrderedFieldSelector except
    ''' binder code is different and it restricts the user from detaching a category from a user keyword/advanced search.
    ''' </summary>
    Friend Class CategoryFilterBinder
        Inherits TagBinderBase

        Friend Sub New()
            MyBase.New()

            'This call is required by the Windows Form Designer.
            InitializeComponent()

        End Sub

        ''' <summary>
        ''' Constructor for Category Filter binder.
        ''' </summary>
        ''' <param name="node">BinderTreeNode</param>
        ''' <param name="cbf">ComponentDefinition</param>
        ''' <remarks></remarks>
        Friend Sub New(ByVal node As BinderTreeNode, ByVal cbf As ComponentDefinition)
            ' The node's own tag type is passed through unchanged.
            MyBase.New(node, cbf, node.TagType)
            Me.InitializeComponent()

            ' The table/view combo is disabled so a category stays tied to its parent's table.
            ' PreSelectTableViewQuery fills it on Load.
            OrderedFieldSelector1.cmbTableViewQuery.Enabled = False
        End Sub

#Region " Save Bindings "

        ''' <summary>
        ''' Save Category Filter properties.
        ''' </summary>
        ''' <param name="deviceSize"></param>
        ''' <remarks></remarks>
        Friend Overrides Sub SaveBindings(ByVal deviceSize As GalvaVik.Designer.Cdf.Constants.DeviceSizeEnum)
            ' The field selector saves before the base class.
            OrderedFieldSelector1.SaveBindings()

            MyBase.SaveBindings(deviceSize)
        End Sub

#End Region

        ''' <summary>
        ''' If InsideControl attribute is not present, set combobox to point to parent table or view.
        ''' </summary>
        ''' <remarks>If parent is not table or view, do nothing.</remarks>
        Private Sub PreSelectTableViewQuery()
            ' Nothing is preselected when there is no compositor or when it has InsideControl set.
            If Not IsNothing(CurrentCompositor) Then
                Dim parentTableOrViewName As String = ""

                If Not CurrentCompositor.IsAttributePresent(ComponentAttributes.InsideControl) Then
                    Dim currentNode, parentNode As BinderTreeNode
                    ' Starts from the tree's selected node, which FindParentTableOrRecordNode also
                    ' checks itself.
                    currentNode = CType(Binder.treeBinderMain.SelectedNode, BinderTreeNode)
                    parentNode = FindParentTableOrRecordNode(currentNode)

                    If IsNothing(parentNode) Then
                        Return 'something is wrong
                    End If
                    parentTableOrViewName = parentNode.Text

                    'If parent is table or view
                    If ComponentDef.IsCompositorExisting(parentTableOrViewName) AndAlso _
                      ComponentDef.GetCompositor(parentTableOrViewName, False).IsAttributePresent(ComponentAttributes.Table) Then
                        Dim parentTableOrView As String = ComponentDef.GetCompositor(parentTableOrViewName, False).GetAttribute(ComponentAttributes.Table, Nothing)
                        Dim index As Integer = -1
                        ' FindStringExact picks the first item whose whole text matches the name,
                        ' ignoring case, so "Order" does not select "OrderDetails".
                        ' Without a match, neither the combo nor InternalUse:Table changes.
                        index = OrderedFieldSelector1.cmbTableViewQuery.FindStringExact(parentTableOrView)
                        If index >= 0 Then
                            OrderedFieldSelector1.cmbTableViewQuery.SelectedIndex = index
                            CurrentCompositor.CreateOrUpdatePassthroughAttribute("InternalUse:Table", parentTableOrView)
                        End If
                    End If
                End If

            End If
        End Sub

        ''' <summary>
        ''' Returns the nearest Table or Record node, counting currentNode itself and ignoring case.
        ''' Returns Nothing if currentNode is Nothing or the root is reached first.
        ''' </summary>
        Private Function FindParentTableOrRecordNode(ByVal currentNode As BinderTreeNode) As BinderTreeNode
            Dim parentNode As BinderTreeNode
            If Not IsNothing(currentNode) Then
                parentNode = currentNode
                Dim done As Boolean = False
                ' done must be tested first: once parentNode is Nothing, AndAlso stops before its
                ' TagType is read.
                While done = False AndAlso _
                  Not (StringUtils.InvariantUCase(parentNode.TagType).Equals(StringUtils.InvariantUCase(ComponentType.Record))) AndAlso _
                  Not (StringUtils.InvariantUCase(parentNode.TagType).Equals(StringUtils.InvariantUCase(ComponentType.Table)))
                    parentNode = CType(parentNode.Parent, BinderTreeNode)
                    If IsNothing(parentNode) Then
                        done = True
                    End If
                End While
                If Not done Then
                    Return parentNode
                Else
                    Return Nothing
                End If
            Else
                Return Nothing
            End If
        End Function

        Private Sub CategoryFilterBinder_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
            Me.PreSelectTableViewQuery()
        End Sub

    End Class

End Namespace
