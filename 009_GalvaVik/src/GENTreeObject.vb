''' <summary>
''' This object represents a gen tree item in the treenode
''' </summary>
Friend Class GENTreeObject
    Inherits GalvaVik.DesignerUI.DragNDropObject

#Region "Constructor"

    ''' <summary>
    ''' Stores the arguments as given, except that a "PanelTitle" control has its name passed
    ''' through NamingPolicy.GetClassName. The converted name is what Name returns and what the tag
    ''' is built from.
    ''' </summary>
    Public Sub New(ByVal controlName As String, ByVal names As String(), ByVal html As String, ByVal canDrop As Boolean, ByVal controlType As String, ByVal value As String)
        _name = controlName
        _html = html
        _canDrop = canDrop
        _names = names
        _ControlType = controlType
        _value = value
        If ControlType = "PanelTitle" Then
            _name = GalvaVik.Designer.NamingPolicy.GetClassName(_name)
        End If

    End Sub

#End Region

#Region "Private Variables"

    Private _html As String
    Private _name As String
    Private _canDrop As Boolean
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
    ''' List.ToArray makes a new array, so later changes to the caller's list do not reach Names.
    ''' </summary>
    Friend Sub SetNames(ByVal namesList As List(Of String))
        _names = namesList.ToArray
    End Sub


    Public Overrides ReadOnly Property Names() As String()

        Get
            Return _names
        End Get
    End Property

    Public Overrides Function CanDrop(ByVal sectionName As GalvaVik.Designer.RowSectionType) As Boolean
        Return _canDrop

    End Function
    Public Overrides ReadOnly Property ObjectType() As String
        Get
            Return "GEN"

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
    ''' A "PanelTitle" ignores the stored HTML and emits a GEN:HTML tag built from the stored name.
    ''' Any other control type inserts its HTML unchanged. For example, a "PanelTitle" with stored
    ''' name "Title1" gives &lt;GEN:HTML NAME="Title1"/&gt;.
    ''' </summary>
    Public Overrides ReadOnly Property GetGenTagPrototype() As String()
        Get
            Dim tag As String = ""
            If ControlType.Equals("PanelTitle") Then
                tag = "<GEN:HTML NAME=""" & _name & """/>"
            Else
                tag = _html
            End If
            Return New String() {tag}
        End Get
    End Property

    ''' <summary>
    ''' The stored name is already converted. Because the control type is passed along, the
    ''' constructor applies GetClassName to it again for a "PanelTitle". The names array is the same
    ''' instance in both objects.
    ''' </summary>
    Friend Function Clone() As GENTreeObject
        Dim c As GENTreeObject = New GENTreeObject(_name, _names, _html, _canDrop, _ControlType, _value)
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
