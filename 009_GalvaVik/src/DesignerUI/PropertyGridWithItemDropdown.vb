' Pairs a drop-down of parsed control tags with a property grid and passes on the selection and
' property-edit events. Controls enter the list through AddControl, which also records a PayLoad
' per identifier in a case-insensitive table; ClearControls empties both together. SortListItems
' orders the list, and SelectedControlName and SelectedControlOnLayout read the current choice
' back through that table. The names column is sized by reflection each time the grid resizes or
' the ratio changes, so it keeps the same share of the width.
Imports href.Controls.PropGridEx

Namespace DesignerUI
    ''' <summary>
    ''' A property grid under a drop-down list of the page's controls. Each listed control keeps its
    ''' parser tag and a PayLoad (OnLayout: the control sits on the page layout); choosing one in
    ''' the list raises DropdownSelectionChanged, and the owner shows its properties.
    ''' </summary>
    Friend Class PropertyGridWithItemDropdown
        Inherits System.Windows.Forms.UserControl

        Friend WithEvents ControlDropdown As System.Windows.Forms.ComboBox
        Friend WithEvents propertyGridEx1 As PropertyGridEx

        Friend Event DropdownSelectionChanged(ByVal sender As Object, ByVal e As EventArgs)
        Friend Shadows Event PropertyValueChanged(ByVal s As Object, ByVal e As PropertyValueChangedEventArgs)

        ''' <summary>
        ''' Keyed by tag identifier without regard to case, so "Button1" and "BUTTON1" count as one
        ''' control; it must be cleared together with the list.
        ''' </summary>
        Private _payLoads As New Hashtable(StringComparer.InvariantCultureIgnoreCase)
        ''' <summary>
        ''' 0.5 gives the names and values columns half of the grid's width each.
        ''' </summary>
        Private _leftColumnWidthRatio As Single = 0.5!

        ''' <summary>
        ''' One entry of the list: the control's tag, shown by its identifier.
        ''' </summary>
        Private Class ControlItem
            Friend ReadOnly Tag As Parser.Tag
            Friend Sub New(ByVal tag As Parser.Tag)
                Me.Tag = tag
            End Sub
            Public Overrides Function ToString() As String
                ' The identifier is what the combo box displays, and what sorting and name lookup
                ' compare.
                Return Me.Tag.Identifier
            End Function
        End Class

        Friend Sub New()
            MyBase.New()
            Me.propertyGridEx1 = New PropertyGridEx()
            Me.ControlDropdown = New System.Windows.Forms.ComboBox()
            ' The grid is added first and fills the space; the drop-down is docked at the top
            ' above it.
            Me.propertyGridEx1.Dock = DockStyle.Fill
            Me.propertyGridEx1.Name = "propertyGridEx1"
            Me.ControlDropdown.Dock = DockStyle.Top
            Me.ControlDropdown.DropDownStyle = ComboBoxStyle.DropDownList
            Me.ControlDropdown.Name = "ControlDropdown"
            Me.Controls.Add(Me.propertyGridEx1)
            Me.Controls.Add(Me.ControlDropdown)
        End Sub

        Friend Property SelectedObject() As Object
            Get
                Return Me.propertyGridEx1.SelectedObject
            End Get
            Set(ByVal value As Object)
                Me.propertyGridEx1.SelectedObject = value
            End Set
        End Property

        Friend Property PropertySort() As PropertySort
            Get
                Return Me.propertyGridEx1.PropertySort
            End Get
            Set(ByVal value As PropertySort)
                Me.propertyGridEx1.PropertySort = value
            End Set
        End Property

        Friend Property ToolbarVisible() As Boolean
            Get
                Return Me.propertyGridEx1.ToolbarVisible
            End Get
            Set(ByVal value As Boolean)
                Me.propertyGridEx1.ToolbarVisible = value
            End Set
        End Property

        ''' <summary>
        ''' Share of the grid's width given to the property names; applied on every resize.
        ''' </summary>
        Friend Property LeftColumnWidthRatio() As Single
            Get
                Return _leftColumnWidthRatio
            End Get
            Set(ByVal value As Single)
                _leftColumnWidthRatio = value
                Me.ApplyLeftColumnWidth()
            End Set
        End Property

        Private Sub ApplyLeftColumnWidth()
            ' The splitter is moved by calling a MoveSplitterTo method, found by reflection, on
            ' each child control of the grid; children without that method are skipped. For a
            ' 401-pixel grid at 0.5, CInt(200.5) rounds to even and passes 200.
            For Each view As Control In Me.propertyGridEx1.Controls
                Dim mi As System.Reflection.MethodInfo = view.GetType().GetMethod("MoveSplitterTo", _
                    System.Reflection.BindingFlags.Instance Or System.Reflection.BindingFlags.NonPublic Or System.Reflection.BindingFlags.Public)
                If mi IsNot Nothing Then
                    mi.Invoke(view, New Object() {CInt(Me.propertyGridEx1.Width * _leftColumnWidthRatio)})
                End If
            Next
        End Sub

        Private Sub propertyGridEx1_Resize(ByVal sender As Object, ByVal e As EventArgs) Handles propertyGridEx1.Resize
            Me.ApplyLeftColumnWidth()
        End Sub

        Friend Sub ExpandAllGridItems()
            Me.propertyGridEx1.ExpandAllGridItems()
        End Sub

        Friend Sub ClearControls()
            Me.ControlDropdown.Items.Clear()
            _payLoads.Clear()
        End Sub

        ''' <summary>
        ''' Lists a control once, by its identifier; onLayout tells whether it sits on the layout.
        ''' </summary>
        Friend Sub AddControl(ByVal tag As Parser.Tag, ByVal onLayout As Boolean)
            ' A null tag or an identifier already listed (case-insensitively) is ignored, so the
            ' first registration's OnLayout flag stays.
            If tag Is Nothing OrElse _payLoads.ContainsKey(tag.Identifier) Then Return
            Dim pl As New PayLoad()
            pl.OnLayout = onLayout
            _payLoads(tag.Identifier) = pl
            Me.ControlDropdown.Items.Add(New ControlItem(tag))
        End Sub

        Friend Sub SortListItems()
            Dim items As New List(Of ControlItem)
            For Each item As ControlItem In Me.ControlDropdown.Items
                items.Add(item)
            Next
            ' Items are ordered by identifier, ignoring case; nothing here reselects the item that
            ' was selected before the list was cleared.
            items.Sort(Function(a, b) String.Compare(a.ToString(), b.ToString(), StringComparison.InvariantCultureIgnoreCase))
            Me.ControlDropdown.Items.Clear()
            Me.ControlDropdown.Items.AddRange(items.ToArray())
        End Sub

        Friend Function GetPayLoad(ByVal controlName As String) As PayLoad
            ' Hashtable throws on a null key, so null is answered directly; an unknown name gives
            ' Nothing.
            If controlName Is Nothing Then Return Nothing
            Return CType(_payLoads(controlName), PayLoad)
        End Function

        Friend ReadOnly Property SelectedTag() As Parser.Tag
            Get
                Dim item As ControlItem = TryCast(Me.ControlDropdown.SelectedItem, ControlItem)
                If item Is Nothing Then Return Nothing
                Return item.Tag
            End Get
        End Property

        ''' <summary>
        ''' The selected control's identifier, "" when none. Setting it selects the listed control
        ''' of that name, or none.
        ''' </summary>
        Friend Property SelectedControlName() As String
            Get
                Dim tag As Parser.Tag = Me.SelectedTag
                If tag Is Nothing Then Return ""
                Return tag.Identifier
            End Get
            Set(ByVal value As String)
                ' -1 is the "no selection" index, used for an empty value or a name not in the
                ' list.
                Dim index As Integer = -1
                If Not String.IsNullOrEmpty(value) Then
                    For i As Integer = 0 To Me.ControlDropdown.Items.Count - 1
                        ' The first item whose identifier matches, ignoring case, is chosen.
                        If String.Equals(Me.ControlDropdown.Items(i).ToString(), value, StringComparison.InvariantCultureIgnoreCase) Then
                            index = i
                            Exit For
                        End If
                    Next
                End If
                Me.ControlDropdown.SelectedIndex = index
            End Set
        End Property

        Friend ReadOnly Property SelectedControlOnLayout() As Boolean
            Get
                ' With nothing selected the name is "", which has no PayLoad, so the result is
                ' False.
                Dim pl As PayLoad = Me.GetPayLoad(Me.SelectedControlName)
                Return pl IsNot Nothing AndAlso pl.OnLayout
            End Get
        End Property

        Private Sub ControlDropdown_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles ControlDropdown.SelectedIndexChanged
            ' The owner is notified of every index change, including changes made by setting
            ' SelectedControlName.
            RaiseEvent DropdownSelectionChanged(Me, e)
        End Sub

        Private Sub propertyGridEx1_PropertyValueChanged(ByVal s As Object, ByVal e As PropertyValueChangedEventArgs) Handles propertyGridEx1.PropertyValueChanged
            ' The grid's original sender is passed through rather than this control.
            RaiseEvent PropertyValueChanged(s, e)
        End Sub
    End Class
End Namespace
