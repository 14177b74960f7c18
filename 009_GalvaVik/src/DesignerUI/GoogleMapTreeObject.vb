' Represents a map item in the table tree that can be dropped anywhere and inserts a server-side
' literal whose id is the item's name. The formula passed at construction is held unchanged and
' exposed through Formua. It plays no part in the inserted markup.
Namespace DesignerUI
    ''' <summary>
    ''' This object represents an google map item in the table treenode
    ''' </summary>
    Friend Class GoogleMapTreeObject
        Inherits DragNDropObject
#Region "Constructor"
        Public Sub New(ByVal name As String, ByVal formula As String)
            _name = name
            _formula = formula
        End Sub

#End Region

#Region "Private Variables"
        Private _name As String
        Private _formula As String
#End Region

#Region "Properties"
        Friend Property Name() As String
            Get
                Return _name
            End Get
            Set(ByVal value As String)
                _name = value
            End Set
        End Property
        Public Overrides ReadOnly Property Names() As String()
            Get
                Return New String() {_name}
            End Get
        End Property

        Friend ReadOnly Property Formua() As String
            Get
                Return _formula
            End Get
        End Property

        Public Overrides ReadOnly Property FieldName() As String
            Get
                Return Nothing
            End Get
        End Property
        ''' <summary>
        ''' Every section accepts this item, and the section argument is not consulted.
        ''' </summary>
        Public Overrides Function CanDrop(ByVal sectionName As GalvaVik.Designer.RowSectionType) As Boolean
            Return True
        End Function
        Public Overrides ReadOnly Property ObjectType() As String
            Get
                Return "GoogleMap"
            End Get
        End Property
        Public Overrides ReadOnly Property GetGenTagPrototype() As String()
            Get
                ' The name becomes the literal's id, so name "Map1" yields <asp:literal id="Map1"
                ' runat="server" />.
                Return New String() {"<asp:literal id=""" & _name & """ runat=""server"" />"}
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
        ''' Carries over only the name and the formula, which make up the whole state of this class.
        ''' </summary>
        Friend Function Clone() As GoogleMapTreeObject
            Dim googleMapTreeObject As GoogleMapTreeObject = New GoogleMapTreeObject(Name, Formua)
            Return googleMapTreeObject
        End Function
#End Region
    End Class
End Namespace
