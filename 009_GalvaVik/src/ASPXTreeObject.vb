''' <summary>
''' This object represents a gen tree item in the treenode
''' </summary>
Friend Class ASPXTreeObject
    Inherits GalvaVik.DesignerUI.DragNDropObject

#Region "Constructor"

    ''' <summary>
    ''' Stores the constructor arguments as given. _names is not set here, so Names returns Nothing
    ''' until SetNames is called.
    ''' </summary>
    Public Sub New(ByVal controlName As String, ByVal html As String, ByVal canDrop As Boolean, ByVal controlType As String, ByVal value As String)
        _name = controlName
        _html = html
        _canDrop = canDrop
        _ControlType = controlType
        _value = value
    End Sub

#End Region

#Region "Private Variables"

    Private _html As String
    Private _name As String
    Private _canDrop As Boolean
    ''' <summary>
    ''' Only SetNames assigns this field. Clone passes the same array to the copy, so both objects
    ''' share one array instance.
    ''' </summary>
    Private _names As String()
    Private _ControlType As String = ""
    Private _value As String = ""

#End Region


#Region "Properties"

    Friend Property HTML() As String
        Get
            Return _html
        End Get
        Set(ByVal value As String)
            _html = value
        End Set
    End Property
    Friend Property Name() As String
        Get
            Return _name
        End Get
        Set(ByVal value As String)
            _name = value
        End Set
    End Property

    ''' <summary>
    ''' Keeps the caller's array reference as it is, without copying it.
    ''' </summary>
    Friend Sub SetNames(ByVal names As String())
        _names = names
    End Sub

    Public Overrides ReadOnly Property Names() As String()

        Get
            Return _names
        End Get
    End Property

    ''' <summary>
    ''' The target section is ignored. The answer is fixed by the canDrop value passed at
    ''' construction.
    ''' </summary>
    Public Overrides Function CanDrop(ByVal sectionName As GalvaVik.Designer.RowSectionType) As Boolean
        Return _canDrop

    End Function
    Public Overrides ReadOnly Property ObjectType() As String
        Get
            Return "ASPX"

        End Get
    End Property

    Public Overrides ReadOnly Property FieldName() As String
        Get
            Return Nothing
        End Get
    End Property

    Public Overrides ReadOnly Property TableName() As String
        Get
            Return Nothing
        End Get
    End Property

    Public Overrides ReadOnly Property TableAliasName() As String

        Get
            Return Nothing
        End Get

    End Property

    ''' <summary>
    ''' Wraps the stored markup as the single prototype, so whatever was passed as html is inserted
    ''' unchanged on drop.
    ''' </summary>
    Public Overrides ReadOnly Property GetGenTagPrototype() As String()
        Get
            Dim s As String() = New String() {_html}
            Return s
        End Get
    End Property

    ''' <summary>
    ''' Rebuilds the object through the constructor and then copies the names array, which the
    ''' constructor does not take.
    ''' </summary>
    Friend Function Clone() As ASPXTreeObject
        Dim c As ASPXTreeObject = New ASPXTreeObject(_name, _html, _canDrop, _ControlType, _value)
        c.SetNames(_names)
        Return c
    End Function

    Friend Property ControlType() As String
        Get
            Return _ControlType
        End Get

        Set(ByVal value As String)
            _ControlType = value
        End Set
    End Property

    Friend Property Value() As String
        Get
            Return _value
        End Get
        Set(ByVal value As String)
            _value = value
        End Set
    End Property

#End Region
End Class
