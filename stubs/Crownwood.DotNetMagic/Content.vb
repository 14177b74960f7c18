' Stand-in for Crownwood.DotNetMagic.Docking.Content, ContentCollection, State and
' RestoreContentState: a control that a DockingManager docks, floats, shows and hides, with its
' title and sizes; the collection of a manager's contents; the places a content can be docked.

Namespace Docking

    Public Enum State
        DockLeft
        DockRight
        DockTop
        DockBottom
        Floating
    End Enum

    ''' <summary>Where a content goes when it is shown again after it has left its zone.</summary>
    Public Class RestoreContentState

        Private ReadOnly _state As State

        ''' <summary>
        ''' Only the state is kept; the content argument is ignored in this stub, unlike
        ''' DotNetMagic, where the restore object records where the content sat so that showing it
        ''' again can put it back in that place.
        ''' </summary>
        Public Sub New(ByVal state As State, ByVal content As Content)
            _state = state
        End Sub

        Friend ReadOnly Property State() As State
            Get
                Return _state
            End Get
        End Property

    End Class

    Public Class Content

        Private ReadOnly _control As Control
        Private _title As String
        Private _displaySize As New Size(200, 200)
        Private _autoHideSize As New Size(200, 200)
        Private _floatingSize As New Size(300, 300)
        Private _dockingRestore As RestoreContentState
        Friend State As State = State.DockLeft
        Friend Window As WindowContent
        Friend IsVisible As Boolean
        Friend AutoHidden As Boolean
        Friend ReadOnly Image As Image

        Friend Sub New(ByVal control As Control, ByVal title As String, ByVal image As Image)
            _control = control
            _title = title
            Me.Image = image
        End Sub

        Public ReadOnly Property Control() As Control
            Get
                Return _control
            End Get
        End Property

        Public Property Title() As String
            Get
                Return _title
            End Get
            Set(ByVal value As String)
                _title = value
                If Window IsNot Nothing Then Window.UpdateCaption()
            End Set
        End Property

        Public ReadOnly Property FullTitle() As String
            Get
                Return _title
            End Get
        End Property

        ''' <summary>Width (docked left or right) or height (docked top or bottom) of the content's zone.</summary>
        Public Property DisplaySize() As Size
            Get
                Return _displaySize
            End Get
            Set(ByVal value As Size)
                _displaySize = value
                If Window IsNot Nothing AndAlso Window.ParentZone IsNot Nothing Then Window.ParentZone.ApplySize(value)
            End Set
        End Property

        ''' <summary>
        ''' Stored only and read nowhere in this stub, unlike DotNetMagic, where it sizes the panel
        ''' that an auto-hidden content slides out in.
        ''' </summary>
        Public Property AutoHideSize() As Size
            Get
                Return _autoHideSize
            End Get
            Set(ByVal value As Size)
                _autoHideSize = value
            End Set
        End Property

        ''' <summary>Client size of the window the content floats in.</summary>
        Public Property FloatingSize() As Size
            Get
                Return _floatingSize
            End Get
            Set(ByVal value As Size)
                _floatingSize = value
            End Set
        End Property

        Public Property DockingRestore() As RestoreContentState
            Get
                Return _dockingRestore
            End Get
            Set(ByVal value As RestoreContentState)
                _dockingRestore = value
            End Set
        End Property

        Public ReadOnly Property IsDocked() As Boolean
            Get
                Return State <> State.Floating
            End Get
        End Property

        Public ReadOnly Property IsAutoHidden() As Boolean
            Get
                Return AutoHidden
            End Get
        End Property

        Public ReadOnly Property Visible() As Boolean
            Get
                Return IsVisible
            End Get
        End Property

    End Class

    Public Class ContentCollection
        Implements IEnumerable

        Private ReadOnly _list As New List(Of Content)

        ''' <summary>Makes a content of a control; it is placed by AddContentWithState or ShowContent.</summary>
        Public Function Add(ByVal control As Control, ByVal title As String, ByVal imageList As ImageList, ByVal imageIndex As Integer) As Content
            Dim image As Image = Nothing
            If imageList IsNot Nothing AndAlso imageIndex >= 0 AndAlso imageIndex < imageList.Images.Count Then image = imageList.Images(imageIndex)
            Dim c As New Content(control, title, image)
            _list.Add(c)
            Return c
        End Function

        Public ReadOnly Property Count() As Integer
            Get
                Return _list.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal index As Integer) As Content
            Get
                Return _list(index)
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal title As String) As Content
            Get
                Return _list.Find(Function(c) c.Title = title)
            End Get
        End Property

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return _list.GetEnumerator()
        End Function

    End Class

End Namespace
