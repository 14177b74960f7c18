' Holds a generated panel's designer settings, describes one substitution parameter, and reads
' code fragments from XML. PanelProperties stores the state for one panel: which buttons are
' enabled, the lists of related tables, sort orders, the query and data source, and two hashtables
' of control names. Setting IsNew to True empties ControlNamesMap. It leaves UsedControlNames
' alone, and that table can be an object the caller also holds. CodeSubstitution only stores the
' values its constructor receives. CodeFragment fills its properties from the child elements of
' one XML node, and it falls back to an attribute for the framework.
Option Compare Binary
Option Explicit On
Option Strict On


Namespace Designer
''' <summary>
''' Per-panel designer state. The related-table lists start empty, but TablePropsList, QueryDef,
''' DataSource, DataSourceArg and the menu strings start as Nothing.
''' </summary>
Friend Class PanelProperties

    ''' <summary>
    ''' Property initializers run before this body, so passing Nothing keeps the fresh empty
    ''' UsedControlNames table. A non-null argument replaces it with the caller's own Hashtable
    ''' object, so names added here are visible to the caller and to any other panel given the same
    ''' table.
    ''' </summary>
    Friend Sub New(ByVal usedControlNames As Hashtable)

        If Not (usedControlNames Is Nothing) Then
            Me.UsedControlNames = usedControlNames
        End If

    End Sub

#Region " Properties "

    Private _IsNew As Boolean = True
    Friend Property IsNew() As Boolean
        Get
            Return _IsNew
        End Get
        Set(ByVal Value As Boolean)
            _IsNew = Value
            ' Any assignment of True clears the map, even when the flag was already True.
            ' Assigning False keeps the existing mappings.
            If _IsNew Then
                ControlNamesMap.Clear()
            End If
        End Set
    End Property

    Private _Changed As Boolean = False
    Friend Property Changed() As Boolean
        Get
            Return _Changed
        End Get
        Set(ByVal Value As Boolean)
            _Changed = Value
        End Set
    End Property

    Private _IsFirstPanel As Boolean = True
    Friend Property IsFirstPanel() As Boolean
        Get
            Return _IsFirstPanel
        End Get
        Set(ByVal Value As Boolean)
            _IsFirstPanel = Value
        End Set
    End Property

    ''' <summary>
    ''' Starts as a new instance, so it is never Nothing unless a caller assigns Nothing.
    ''' </summary>
    Private _PanelTemplateObj As New PanelTemplate
    Friend Property PanelTemplateObj() As PanelTemplate
        Get
            Return _PanelTemplateObj
        End Get
        Set(ByVal Value As PanelTemplate)
            _PanelTemplateObj = Value
        End Set
    End Property

    ''' <summary>
    ''' Unlike the ArrayList properties below, this starts as Nothing, so callers must check it
    ''' before use.
    ''' </summary>
    Private _TablePropsList As TablePropertiesList
    Friend Property TablePropsList() As TablePropertiesList
        Get
            Return _TablePropsList
        End Get
        Set(ByVal Value As TablePropertiesList)
            _TablePropsList = Value
        End Set
    End Property

    ''' <summary>
    ''' The 10 is only the starting capacity, not a limit. The list is untyped, so under Option
    ''' Strict every element read back needs an explicit cast.
    ''' </summary>
    Private _OneToManyTablePropertiesLists As New ArrayList(10)
    Friend Property OneToManyTablePropertiesLists() As ArrayList
        Get
            Return _OneToManyTablePropertiesLists
        End Get
        Set(ByVal Value As ArrayList)
            _OneToManyTablePropertiesLists = Value
        End Set
    End Property

    Private _ManyToManyTablePropertiesLists As New ArrayList(10)
    Friend Property ManyToManyTablePropertiesLists() As ArrayList
        Get
            Return _ManyToManyTablePropertiesLists
        End Get
        Set(ByVal Value As ArrayList)
            _ManyToManyTablePropertiesLists = Value
        End Set
    End Property

    Private _ManyToManyTableParentsLists As New ArrayList(10)
    Friend Property ManyToManyTableParentsLists() As ArrayList
        Get
            Return _ManyToManyTableParentsLists
        End Get
        Set(ByVal Value As ArrayList)
            _ManyToManyTableParentsLists = Value
        End Set
    End Property

    ''' <summary>
    ''' Uses the default ArrayList capacity, but otherwise behaves like the three lists above.
    ''' </summary>
    Private _ManyToOneTablePropertiesLists As New ArrayList
    Friend Property ManyToOneTablePropertiesLists() As ArrayList
        Get
            Return _ManyToOneTablePropertiesLists
        End Get
        Set(ByVal Value As ArrayList)
            _ManyToOneTablePropertiesLists = Value
        End Set
    End Property

    Private _IsOneToManyConfigured As Boolean = False
    Friend Property IsOneToManyConfigured() As Boolean
        Get
            Return _IsOneToManyConfigured
        End Get
        Set(ByVal Value As Boolean)
            _IsOneToManyConfigured = Value
        End Set
    End Property

    Private _IsManyToManyConfigured As Boolean = False
    Friend Property IsManyToManyConfigured() As Boolean
        Get
            Return _IsManyToManyConfigured
        End Get
        Set(ByVal Value As Boolean)
            _IsManyToManyConfigured = Value
        End Set
    End Property

    Private _MenuName As String
    Friend Property MenuName() As String
        Get
            Return _MenuName
        End Get
        Set(ByVal Value As String)
            _MenuName = Value
        End Set
    End Property

    Private _MenuRedirectURL As String
    Friend Property MenuRedirectURL() As String
        Get
            Return _MenuRedirectURL
        End Get
        Set(ByVal Value As String)
            _MenuRedirectURL = Value
        End Set
    End Property

    ''' <summary>
    ''' OK, Cancel and Save start disabled. Print, Add, New, Edit, Delete, Export, EditImage,
    ''' ViewImage and Selection below start enabled.
    ''' </summary>
    Private _OKButtonSelected As Boolean = False
    Friend Property OKButtonSelected() As Boolean
        Get
            Return _OKButtonSelected
        End Get
        Set(ByVal Value As Boolean)
            _OKButtonSelected = Value
        End Set
    End Property

    Private _CancelButtonSelected As Boolean = False
    Friend Property CancelButtonSelected() As Boolean
        Get
            Return _CancelButtonSelected
        End Get
        Set(ByVal Value As Boolean)
            _CancelButtonSelected = Value
        End Set
    End Property

    Private _SaveButtonSelected As Boolean = False
    Friend Property SaveButtonSelected() As Boolean
        Get
            Return _SaveButtonSelected
        End Get
        Set(ByVal Value As Boolean)
            _SaveButtonSelected = Value
        End Set
    End Property

    Private _PrintButtonSelected As Boolean = True
    Friend Property PrintButtonSelected() As Boolean
        Get
            Return _PrintButtonSelected
        End Get
        Set(ByVal Value As Boolean)
            _PrintButtonSelected = Value
        End Set
    End Property

    Private _AddButtonSelected As Boolean = True
    Friend Property AddButtonSelected() As Boolean
        Get
            Return _AddButtonSelected
        End Get
        Set(ByVal Value As Boolean)
            _AddButtonSelected = Value
        End Set
    End Property

    Private _NewButtonSelected As Boolean = True
    Friend Property NewButtonSelected() As Boolean
        Get
            Return _NewButtonSelected
        End Get
        Set(ByVal Value As Boolean)
            _NewButtonSelected = Value
        End Set
    End Property

    Private _EditButtonSelected As Boolean = True
    Friend Property EditButtonSelected() As Boolean
        Get
            Return _EditButtonSelected
        End Get
        Set(ByVal Value As Boolean)
            _EditButtonSelected = Value
        End Set
    End Property

    Private _DeleteButtonSelected As Boolean = True
    Friend Property DeleteButtonSelected() As Boolean
        Get
            Return _DeleteButtonSelected
        End Get
        Set(ByVal Value As Boolean)
            _DeleteButtonSelected = Value
        End Set
    End Property

    Private _ExportButtonSelected As Boolean = True
    Friend Property ExportButtonSelected() As Boolean
        Get
            Return _ExportButtonSelected
        End Get
        Set(ByVal Value As Boolean)
            _ExportButtonSelected = Value
        End Set
    End Property

    Private _EditImageButtonSelected As Boolean = True
    Friend Property EditImageButtonSelected() As Boolean
        Get
            Return _EditImageButtonSelected
        End Get
        Set(ByVal Value As Boolean)
            _EditImageButtonSelected = Value
        End Set
    End Property

    Private _ViewImageButtonSelected As Boolean = True
    Friend Property ViewImageButtonSelected() As Boolean
        Get
            Return _ViewImageButtonSelected
        End Get
        Set(ByVal Value As Boolean)
            _ViewImageButtonSelected = Value
        End Set
    End Property

    Private _SelectionButtonSelected As Boolean = True
    Friend Property SelectionButtonSelected() As Boolean
        Get
            Return _SelectionButtonSelected
        End Get
        Set(ByVal Value As Boolean)
            _SelectionButtonSelected = Value
        End Set
    End Property

    ''' <summary>
    ''' The parent and sort-order strings default to an empty string, while MenuName,
    ''' MenuRedirectURL, DataSource and DataSourceArg default to Nothing. Code that tests for "no
    ''' value" has to handle both forms.
    ''' </summary>
    Private _ParentName As String = ""
    Friend Property ParentName() As String
        Get
            Return _ParentName
        End Get
        Set(ByVal Value As String)
            _ParentName = Value
        End Set
    End Property

    Private _ParentPanelType As String = ""
    Friend Property ParentPanelType() As String
        Get
            Return _ParentPanelType
        End Get
        Set(ByVal Value As String)
            _ParentPanelType = Value
        End Set
    End Property

    Private _DefaultSortOrder As String = ""
    Friend Property DefaultSortOrder() As String
        Get
            Return _DefaultSortOrder
        End Get
        Set(ByVal Value As String)
            _DefaultSortOrder = Value
        End Set
    End Property

    Private _SecondarySortOrder As String = ""
    Friend Property SecondarySortOrder() As String
        Get
            Return _SecondarySortOrder
        End Get
        Set(ByVal Value As String)
            _SecondarySortOrder = Value
        End Set
    End Property

    Private _QueryDef As Cdf.ComponentDefinitionTypes.QueryDefinition = Nothing
    Friend Property QueryDef() As Cdf.ComponentDefinitionTypes.QueryDefinition
        Get
            Return _QueryDef
        End Get
        Set(ByVal Value As Cdf.ComponentDefinitionTypes.QueryDefinition)
            _QueryDef = Value
        End Set
    End Property

    Private _DataSource As String = Nothing
    Friend Property DataSource() As String
        Get
            Return _DataSource
        End Get
        Set(ByVal Value As String)
            _DataSource = Value
        End Set
    End Property

    Private _DataSourceArg As String = Nothing
    Friend Property DataSourceArg() As String
        Get
            Return _DataSourceArg
        End Get
        Set(ByVal Value As String)
            _DataSourceArg = Value
        End Set
    End Property

    ''' <summary>
    ''' Both tables start with capacity 100 and load factor 0.75, so they grow after about 75
    ''' entries. Protected Friend lets subclasses reach them as well as code in the same assembly.
    ''' </summary>
    Protected Friend Property ControlNamesMap() As Hashtable = New Hashtable(100, 0.75F)
    Protected Friend Property UsedControlNames() As Hashtable = New Hashtable(100, 0.75F)

#End Region

End Class

''' <summary>
''' Plain holder for one parameter's name, type, description, allowed items, default value and
''' related metadata. It has no behaviour beyond its constructor.
''' </summary>
Friend Class CodeSubstitution

#Region "Members"

    Friend Property NameParam() As String
    Friend Property TypeParam() As String
    Friend Property FileExtension() As String
    Friend Property AdditionalDescription() As String
    Friend Property DescriptionParam() As String
    Friend Property SpecifiedItems() As String()
    Friend Property Framework() As String

    Friend Property DefaultValue() As String

#End Region

    ''' <summary>
    ''' DefaultValue defaults to an empty string, but every other optional argument defaults to
    ''' Nothing. So DefaultValue is Nothing only when a caller passes Nothing explicitly.
    ''' </summary>
    Friend Sub New(ByVal paramName As String,
                   ByVal paramType As String,
                   ByVal paramDescription As String,
          Optional ByVal paramItemArray As String() = Nothing,
          Optional ByVal defaultValue As String = "",
          Optional ByVal fileExtension As String = Nothing,
          Optional ByVal additionalDesc As String = Nothing,
          Optional ByVal framework As String = Nothing)

        Me.NameParam = paramName
        Me.TypeParam = paramType
        Me.DescriptionParam = paramDescription
        ' Stores the caller's array reference, so later changes to that array's elements show
        ' through SpecifiedItems.
        Me.SpecifiedItems = paramItemArray
        Me.DefaultValue = defaultValue
        Me.FileExtension = fileExtension
        Me.AdditionalDescription = additionalDesc
        Me.Framework = framework

    End Sub

End Class

''' <summary>
''' One code fragment read from an XML node: the language, class, type, framework and content text.
''' </summary>
Friend Class CodeFragment

#Region "Members"

    Friend Property CodeLanguage() As String
    Friend Property ClassParam() As String
    Friend Property TypeParam() As String
    Friend Property CodeFramework() As String
    Friend Property ContentParam() As String
    ''' <summary>
    ''' The constructor never sets this, so it stays Nothing until a caller assigns it.
    ''' </summary>
    Friend Property UpdatedCode() As String

#End Region

    ''' <summary>
    ''' Each value comes from a direct child element of itemNode with the matching name. A missing
    ''' child gives an empty string rather than Nothing.
    ''' </summary>
    Friend Sub New(ByVal itemNode As Xml.XmlNode)

        Me.CodeFramework = ""
        Me.CodeLanguage = GetChildValue("Language", itemNode)
        Me.ClassParam = GetChildValue("Class", itemNode)
        Me.TypeParam = GetChildValue("Type", itemNode)
        Me.CodeFramework = GetChildValue("Framework", itemNode)
        ' Falls back to the node's own Framework attribute only when the Framework child is
        ' missing or empty. For example, a node with Framework="X" and no Framework child gives
        ' "X". If both are present with text, the child element wins.
        If IsNothing(Me.CodeFramework) OrElse Me.CodeFramework = "" Then
            ' The cast throws InvalidCastException when itemNode is not an element, so this
            ' fallback needs an element node. GetAttribute returns an empty string when the
            ' attribute is absent.
            Dim defElement As Xml.XmlElement = CType(itemNode, Xml.XmlElement)
            Dim intFWValue As String = defElement.GetAttribute("Framework")
            ' When the attribute is empty or absent, CodeFramework keeps the empty string from the
            ' child lookup.
            If intFWValue <> "" Then
                Me.CodeFramework = intFWValue
            End If
        End If
        ' InnerText joins the text of every descendant. Any markup nested inside Content is
        ' flattened to plain text and its tags are lost.
        Me.ContentParam = GetChildValue("Content", itemNode)

    End Sub

    ''' <summary>
    ''' Looks up the first direct child called xlName with the XPath "./" plus the name. Only the
    ''' first match counts when the name repeats, and deeper descendants with that name are ignored.
    ''' The name goes into the XPath as given, so it must be a valid element name.
    ''' </summary>
    Private Function GetChildValue(ByVal xlName As String, ByVal xNode As Xml.XmlNode) As String

        'the SelectSingleNode method sets up a default Null value with no InnerText
        Dim elementNode As Xml.XmlNode = xNode.SelectSingleNode("./" & xlName)
        ' A missing child and an empty child both give an empty string, so callers cannot tell the
        ' two apart.
        If IsNothing(elementNode) Then
            Return ""
        Else
            Return elementNode.InnerText
        End If

    End Function

End Class

End Namespace
