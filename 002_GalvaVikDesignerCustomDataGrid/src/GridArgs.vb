''' <summary>
''' Defines the data objects passed with grid events: tag additions and removals for a section, tag
''' and id removals, a tree-node drop that carries back HTML lines and wrapper text, and a layout
''' change with two cells. Each takes its values at construction. Only the drop arguments have
''' settable properties. String constants name the kinds of content a cut can hold.
''' </summary>
Public Class ChangeOnQEEventArgs
    Private _addedtags() As Parser.Tag
    Private _removedtags() As Parser.Tag
    Private _sectionName As SectionNameType
    ''' <summary>
    ''' Both arrays are stored as passed, so later changes the caller makes to them show through
    ''' AddedTag and RemovededTag.
    ''' </summary>
    Public Sub New(ByVal addedtags() As Parser.Tag, ByVal removedtags() As Parser.Tag, ByVal sectionName As SectionNameType)
        _addedtags = addedtags
        _removedtags = removedtags
        _sectionName = sectionName
    End Sub
    Public ReadOnly Property AddedTag() As Parser.Tag()
        Get
            Return _addedtags
        End Get
    End Property
    Public ReadOnly Property RemovededTag() As Parser.Tag()
        Get
            Return _removedtags
        End Get
    End Property
    Public ReadOnly Property SectionName() As SectionNameType
        Get
            Return _sectionName
        End Get
    End Property
End Class

Public Class RemoveFromGridEventArgs
    Private _tags() As Parser.Tag
    Private _ids() As String

    ''' <summary>
    ''' Turns the untyped lists into typed arrays; ArrayList.ToArray throws InvalidCastException if
    ''' an item is not of the element type.
    ''' </summary>
    Public Sub New(ByVal tags As ArrayList, ByVal ids As ArrayList)
        ' A missing list becomes an empty array, so Tag and ID are never Nothing.
        If tags Is Nothing Then
            _tags = CType(New ArrayList().ToArray(GetType(Parser.Tag)), Parser.Tag())
        Else
            _tags = CType(tags.ToArray(GetType(Parser.Tag)), Parser.Tag())
        End If
        If ids Is Nothing Then
            _ids = CType(New ArrayList().ToArray(GetType(String)), String())
        Else
            _ids = CType(ids.ToArray(GetType(String)), String())
        End If
    End Sub

    Public ReadOnly Property Tag() As Parser.Tag()
        Get
            Return _tags
        End Get
    End Property

    Public ReadOnly Property ID() As String()
        Get
            Return _ids
        End Get
    End Property
End Class

Public Class DropEventArgs
    Private _htmlReturn() As String
    Private _treeNode As System.Windows.Forms.TreeNode
    Private _sectionType As RowSectionType
    ''' <summary>
    ''' Prolog and epilog start as empty strings, whereas HTMLReturn stays Nothing until it is set.
    ''' </summary>
    Private _PrologVal As String = ""
    Private _EpilogVal As String = ""
    ''' <summary>
    ''' Left unset, positioning is Vertical, the enum's zero value.
    ''' </summary>
    Private _controlPositioning As Orientation

    ''' <summary>
    ''' Vertical is 0 and Horizontal is 1; the two aliases reuse those values, so a setting compares
    ''' equal under either name.
    ''' </summary>
    Public Enum Orientation
        Vertical
        Horizontal
        ' The names the designer sets: a page without a device size places the controls one
        ' under the other, a page for a device size side by side.
        AbsolutePosition = Vertical
        RelativePosition = Horizontal
    End Enum

    Public Sub New(ByVal treeNode As System.Windows.Forms.TreeNode, ByVal sectionType As RowSectionType)
        _treeNode = treeNode
        _sectionType = sectionType
    End Sub

    Public ReadOnly Property TreeNode() As System.Windows.Forms.TreeNode
        Get
            Return _treeNode
        End Get
    End Property

    Public Property HTMLReturn() As String()
        Get
            Return _htmlReturn
        End Get
        Set(ByVal Value As String())
            _htmlReturn = Value
        End Set
    End Property

    Public Property ControlPositioning() As Orientation
        Get
            Return _controlPositioning
        End Get
        Set(ByVal Value As Orientation)
            _controlPositioning = Value
        End Set
    End Property

    Public Property PrologVal() As String
        Get
            Return _PrologVal
        End Get
        Set(ByVal Value As String)
            _PrologVal = Value
        End Set
    End Property

    Public Property EpilogVal() As String
        Get
            Return _EpilogVal
        End Get
        Set(ByVal Value As String)
            _EpilogVal = Value
        End Set
    End Property

    Public ReadOnly Property SectionName() As RowSectionType
        Get
            Return _sectionType
        End Get
    End Property
End Class

''' <summary>
''' Carries a layout with a current cell and a top-left cell exactly as given; neither cell is
''' checked, so either may be Nothing.
''' </summary>
Public Class LayoutChangedArgs
    Private _layout As DataLayout
    Private _currentCell As System.Windows.Forms.DataGridViewCell
    Private _topLeftCell As System.Windows.Forms.DataGridViewCell

    Public Sub New(ByVal layout As DataLayout, ByVal currentCell As System.Windows.Forms.DataGridViewCell, ByVal topLeftCell As System.Windows.Forms.DataGridViewCell)
        _layout = layout
        _currentCell = currentCell
        _topLeftCell = topLeftCell
    End Sub

    Public ReadOnly Property Layout() As DataLayout
        Get
            Return _layout
        End Get
    End Property

    Public ReadOnly Property CurrentCell() As System.Windows.Forms.DataGridViewCell
        Get
            Return _currentCell
        End Get
    End Property

    Public ReadOnly Property TopLeftCell() As System.Windows.Forms.DataGridViewCell
        Get
            Return _topLeftCell
        End Get
    End Property
End Class

''' <summary>
''' Five labels for the kind of content a cut holds, kept as string constants so they can be stored
''' or compared as plain text.
''' </summary>
Public Class CutType
    Public Const Rows As String = "Rows"
    Public Const Columns As String = "Columns"
    Public Const Tags As String = "Tags"
    Public Const Cells As String = "Cells"

    Public Const Unknown As String = "Unknown"
End Class
