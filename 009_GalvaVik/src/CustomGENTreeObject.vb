''' <summary>
''' This object represents a custom gen tree item in the treenode
''' </summary>
Friend Class CustomGENTreeObject
    Inherits GalvaVik.DesignerUI.DragNDropObject

#Region "Constructor"

    ''' <summary>
    ''' The field name and custom property arrays are kept by reference, not copied.
    ''' </summary>
    Public Sub New(ByVal name As String, ByVal fieldName As String(), ByVal canDrop As Boolean, ByVal panelType As String, ByVal PanelStyleName As String, ByVal customProperties() As GalvaVik.Designer.CustomPropertyType)
        _fieldNameArray = fieldName
        _name = name
        _canDrop = canDrop
        _panelType = panelType
        _panelStyle = PanelStyleName
        _CustomProperty = customProperties

    End Sub
#End Region

#Region "Private Variables"

    Private _fieldNameArray As String()
    Private _name As String
    Private _canDrop As Boolean
    Private _panelType As String
    Private _panelStyle As String
    Private _CustomProperty As GalvaVik.Designer.CustomPropertyType()
    Private _databaseTable As GalvaVik.Designer.DatabaseTable
    Private _ControlType As String = ""
    Private _value As String = ""

#End Region

#Region "Public Overrides"

    ''' <summary>
    ''' Name of the particular control namely, navigation, data table control.
    ''' </summary>
    Public Overrides ReadOnly Property Names() As String()
        Get
            Return New String() {_name}
        End Get
    End Property

    ''' <summary>
    ''' Object Type to which this class belongs to.
    ''' </summary>
    Public Overrides ReadOnly Property ObjectType() As String
        Get
            Return "CustomGEN"
        End Get
    End Property

    ''' <summary>
    ''' Field name of the genTag if associated with this object type.
    ''' </summary>
    Public Overrides ReadOnly Property FieldName() As String
        Get
            Return Nothing
        End Get
    End Property
    ''' <summary>
    ''' Table name if associated with this object type.
    ''' </summary>
    Public Overrides ReadOnly Property TableName() As String
        Get
            ' DatabaseTable must be assigned before this is read, since the constructor leaves it
            ' Nothing.
            Return DatabaseTable.TableName
        End Get
    End Property

    ''' <summary>
    ''' Database table alias name.
    ''' </summary>
    Public Overrides ReadOnly Property TableAliasName() As String

        Get
            ' Same precondition as TableName: DatabaseTable must be assigned first.
            Return DatabaseTable.TableAlias
        End Get

    End Property

    ''' <summary>
    ''' Gives the list of prototype that needs to be inserted in html when dropped on a layout.
    ''' </summary>
    Public Overrides ReadOnly Property GetGenTagPrototype() As String()
        Get
            ' For a name of "Orders" this gives <GEN:LITERAL NAME="Orders" />.
            Dim s As String() = New String() {"<GEN:LITERAL NAME=""" & _name & """ />"}
            Return s
        End Get
    End Property

    ''' <summary>
    ''' Checks if the object can be dropped on the particular layout. This check is performed with refernce to the frame on which it is being dragOver or Dropped.
    ''' </summary>
    Public Overrides Function CanDrop(ByVal sectionName As GalvaVik.Designer.RowSectionType) As Boolean
        ' The check reads the page open in the main form, so it needs a current design page with a
        ' current data layout.
        Dim MainForm As GalvaVik.DesignerUI.Main.MainForm = GalvaVik.DesignerUI.Main.MainForm.Instance
        Dim currentPage As GalvaVik.DesignerUI.DesignAndPreviewPage = MainForm.CurrentDesignAndPreviewPage
        Dim layout As GalvaVik.Designer.DataLayout = currentPage.blockEditor.CurrentDataLayout
        Dim IsIntemplateOfcurrentlayout As Boolean

        ' Blank-with-panel layouts use a check that does not depend on the section. Other layouts
        ' ask the page about the given section.
        If layout.Type = GalvaVik.Designer.LayoutType.BlankWithPanel Then
            IsIntemplateOfcurrentlayout = GalvaVik.DesignerUI.DesignAndPreviewPage.GetInsideItemTemplateForBlankPanel()
        Else
            IsIntemplateOfcurrentlayout = currentPage.GetInsideitemTemplateOfCurrentLayout(sectionName)
        End If

        ' All three must hold: the panel type is a table panel, the drop point is inside the item
        ' template, and the construction flag allows it.
        Return GalvaVik.Designer.PanelTemplateManager.IsTablePanel(_panelType) AndAlso (IsIntemplateOfcurrentlayout AndAlso _canDrop)

    End Function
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
    Friend Property DatabaseTable() As GalvaVik.Designer.DatabaseTable
        Get
            Return _databaseTable
        End Get

        Set(ByVal value As GalvaVik.Designer.DatabaseTable)
            _databaseTable = value
        End Set
    End Property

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

    Friend Property PanelStyle() As String
        Get
            Return _panelStyle
        End Get
        Set(ByVal value As String)
            _panelStyle = value
        End Set
    End Property
    Friend Property CustomProperty() As GalvaVik.Designer.CustomPropertyType()
        Get
            Return _CustomProperty
        End Get
        Set(ByVal value As GalvaVik.Designer.CustomPropertyType())
            _CustomProperty = value
        End Set
    End Property

    Public ReadOnly Property FieldNameArray() As String()
        Get
            Return _fieldNameArray
        End Get
    End Property
    Friend Property PanelType() As String
        Get
            Return _panelType
        End Get
        Set(ByVal value As String)
            _panelType = value
        End Set
    End Property

    Friend Function Clone() As CustomGENTreeObject
        ' The constructor does not take DatabaseTable, so it is copied afterwards. ControlType and
        ' Value are not carried over and start as empty strings in the clone. The arrays are
        ' shared, not duplicated.
        Dim c As CustomGENTreeObject = New CustomGENTreeObject(Name, FieldNameArray, _canDrop, _panelType, _panelStyle, _CustomProperty)
        c._databaseTable = _databaseTable
        Return c

    End Function
#End Region

End Class
