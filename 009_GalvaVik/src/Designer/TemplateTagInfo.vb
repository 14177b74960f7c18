' Carries type, description, name, orientation and printable settings as plain read-write
' properties, with no validation or logic of their own.
Namespace Designer
Friend Class TemplateTagInfo

    ''' <summary>
    ''' The string fields start as empty strings and Printable starts as False, so the getters of a
    ''' fresh instance never return Nothing until Nothing is assigned.
    ''' </summary>
    Private _Type As String = ""
    Private _Description As String = ""
    Private _Name As String = ""
    Private _Orientation As String = ""
    Private _Printable As Boolean = False

    Friend Property Type() As String
        Get
            Return _Type
        End Get
        Set(ByVal Value As String)
            _Type = Value
        End Set
    End Property

    Friend Property Description() As String
        Get
            Return _Description
        End Get
        Set(ByVal Value As String)
            _Description = Value
        End Set
    End Property

    Friend Property Name() As String
        Get
            Return _Name
        End Get
        Set(ByVal Value As String)
            _Name = Value
        End Set
    End Property

    Friend Property Orientation() As String
        Get
            Return _Orientation
        End Get
        Set(ByVal Value As String)
            _Orientation = Value
        End Set
    End Property

    Friend Property Printable() As Boolean
        Get
            Return _Printable
        End Get
        Set(ByVal Value As Boolean)
            _Printable = Value
        End Set
    End Property
End Class
End Namespace
