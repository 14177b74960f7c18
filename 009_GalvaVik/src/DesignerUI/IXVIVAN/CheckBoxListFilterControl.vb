' Wraps a checked list box as a filter whose selection is the list of values of its checked items.
' Items are added already checked, as web ListItems that pair shown text with a value. The
' ItemCheck handler adds or removes that value as each check state changes, and Reset, also
' reached through IFilterControl, checks every item again.
Namespace DesignerUI.IXVIVAN
Public Class CheckBoxListFilterControl
    Implements IFilterControl

#Region "Private members"
    Private _SelectedItems As New List(Of String)()
#End Region

#Region "Constructors"
    Public Sub New()
        InitializeComponent()
    End Sub
#End Region

#Region "Properties"
    <System.ComponentModel.DisplayName("FilterLabel")> _
    <System.ComponentModel.Browsable(True)> _
    Public Property FilterLabel() As String
        Get
            Return Label1.Text
        End Get
        Set(ByVal value As String)
            Label1.Text = value
        End Set
    End Property

    ''' <summary>
    ''' Returns the list the ItemCheck handler maintains rather than a copy, so callers see every
    ''' later change to it.
    ''' </summary>
    Friend ReadOnly Property SelectedItems() As List(Of String)
        Get
            Return _SelectedItems
        End Get
    End Property
#End Region

#Region "Methods"
    Friend Sub Reset()
        For i As Integer = 0 To cblFilter.Items.Count - 1
            cblFilter.SetItemChecked(i, True)
        Next
    End Sub

    Private Sub ResetControl() Implements IFilterControl.Reset
        Me.Reset()
    End Sub

    Friend Sub AddItem(ByVal text As String, ByVal val As String)
        cblFilter.Items.Add(New System.Web.UI.WebControls.ListItem(text, val), True)
    End Sub

    ''' <summary>
    ''' Each string serves as both text and value, and passing Nothing adds nothing.
    ''' </summary>
    Friend Sub AddItems(ByVal ParamArray text As String())
        If Not text Is Nothing Then
            For Each item As String In text
                cblFilter.Items.Add(New System.Web.UI.WebControls.ListItem(item, item), True)
            Next
        End If
    End Sub
#End Region

#Region "Private event handlers"
    ''' <summary>
    ''' ItemCheck is raised before the state changes, so the handler reads e.NewValue; Remove drops
    ''' only the first matching value and does nothing if the value is absent.
    ''' </summary>
    Private Sub cblFilter_ItemCheck(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemCheckEventArgs) Handles cblFilter.ItemCheck
        If e.NewValue = CheckState.Checked Then
            _SelectedItems.Add(CType(cblFilter.Items(e.Index), System.Web.UI.WebControls.ListItem).Value)
        End If

        If e.NewValue = CheckState.Unchecked Then
            _SelectedItems.Remove(CType(cblFilter.Items(e.Index), System.Web.UI.WebControls.ListItem).Value)
        End If
    End Sub
#End Region

End Class
End Namespace
