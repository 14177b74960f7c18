' Classes the XmlSerializer maps onto the runtime section of an EDMX document. TRuntime owns one
' wrapper each for the storage models, the conceptual models and the mappings, and each wrapper
' owns a single Schema or Mapping element. XML namespaces are what tell the two halves apart:
' TSchema and TSchema1, and the two referential constraint role classes, share type and element
' names but bind to the SSDL and CSDL namespaces respectively. Every object and list field starts
' filled, so a newly built tree can be walked and appended to without null checks; only a setter
' given Nothing can leave a gap.
Option Explicit On
Option Strict Off

Imports System.Collections.Generic
Imports System.Xml.Serialization

Namespace Designer.EdmxDom

    ' The runtime part of an EDMX document: the storage model (SSDL), the conceptual model
    ' (CSDL) and the mapping between them (MSL), with the schema, key and mapping elements they
    ' hold that the other EdmxDom files refer to.

    <XmlType(Namespace:="http://schemas.microsoft.com/ado/2007/06/edmx")> _
    Public Class TRuntime

        ''' <summary>
        ''' Each part is written as a child element named after its property. With no namespace set
        ''' on the member, the child takes the edmx namespace from this class's XmlType.
        ''' </summary>
        Private storageModelsField As TRuntimeStorageModels
        Private conceptualModelsField As TRuntimeConceptualModels
        Private mappingsField As TRuntimeMappings

        ''' <summary>A new runtime part holds empty storage, conceptual and mapping models.</summary>
        Public Sub New()
            ' Filling the parts here means a deserialized TRuntime whose document lacks one of
            ' these elements still holds an empty instance. The serializer calls a setter only for
            ' elements it actually finds.
            Me.storageModelsField = New TRuntimeStorageModels()
            Me.conceptualModelsField = New TRuntimeConceptualModels()
            Me.mappingsField = New TRuntimeMappings()
        End Sub

        Public Property StorageModels() As TRuntimeStorageModels
            Get
                Return Me.storageModelsField
            End Get
            Set(ByVal value As TRuntimeStorageModels)
                ' A part set to Nothing is left out of the serialized output rather than written
                ' as an empty element.
                Me.storageModelsField = value
            End Set
        End Property

        Public Property ConceptualModels() As TRuntimeConceptualModels
            Get
                Return Me.conceptualModelsField
            End Get
            Set(ByVal value As TRuntimeConceptualModels)
                Me.conceptualModelsField = value
            End Set
        End Property

        Public Property Mappings() As TRuntimeMappings
            Get
                Return Me.mappingsField
            End Get
            Set(ByVal value As TRuntimeMappings)
                Me.mappingsField = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' AnonymousType makes the serializer treat this as the inline type of the StorageModels
    ''' element, not as a named schema type. The same holds for the other two wrappers below.
    ''' </summary>
    <XmlType(AnonymousType:=True, Namespace:="http://schemas.microsoft.com/ado/2007/06/edmx")> _
    Public Class TRuntimeStorageModels

        ''' <summary>
        ''' Initialized at the declaration, so StorageModels.Schema can be used right after
        ''' TRuntime's constructor runs.
        ''' </summary>
        Private schemaField As TSchema = New TSchema()

        ''' <summary>
        ''' The explicit SSDL namespace overrides the edmx namespace the child would otherwise
        ''' inherit. A Schema element in any other namespace is not read into this property.
        ''' </summary>
        <XmlElement("Schema", Namespace:="http://schemas.microsoft.com/ado/2006/04/edm/ssdl")> _
        Public Property Schema() As TSchema
            Get
                Return Me.schemaField
            End Get
            Set(ByVal value As TSchema)
                Me.schemaField = value
            End Set
        End Property
    End Class

    <XmlType(AnonymousType:=True, Namespace:="http://schemas.microsoft.com/ado/2007/06/edmx")> _
    Public Class TRuntimeConceptualModels

        ''' <summary>
        ''' Starts as an empty conceptual schema, just as the storage wrapper starts with an empty
        ''' TSchema.
        ''' </summary>
        Private schemaField As TSchema1 = New TSchema1()

        ''' <summary>
        ''' Same element name as the storage Schema; only the CSDL namespace tells the two apart
        ''' when a document is read.
        ''' </summary>
        <XmlElement("Schema", Namespace:="http://schemas.microsoft.com/ado/2006/04/edm")> _
        Public Property Schema() As TSchema1
            Get
                Return Me.schemaField
            End Get
            Set(ByVal value As TSchema1)
                Me.schemaField = value
            End Set
        End Property
    End Class

    <XmlType(AnonymousType:=True, Namespace:="http://schemas.microsoft.com/ado/2007/06/edmx")> _
    Public Class TRuntimeMappings

        ''' <summary>
        ''' Starts as an empty mapping, so Mappings.Mapping is never Nothing until a setter assigns
        ''' it.
        ''' </summary>
        Private mappingField As TMapping = New TMapping()

        ''' <summary>
        ''' The mapping element has its own MSL namespace, distinct from both schema namespaces.
        ''' </summary>
        <XmlElement("Mapping", Namespace:="urn:schemas-microsoft-com:windows:storage:mapping:CS")> _
        Public Property Mapping() As TMapping
            Get
                Return Me.mappingField
            End Get
            Set(ByVal value As TMapping)
                Me.mappingField = value
            End Set
        End Property
    End Class

    ''' <summary>The storage (SSDL) schema: the store's container, tables, keys and functions.</summary>
    <XmlType(Namespace:="http://schemas.microsoft.com/ado/2006/04/edm/ssdl")> _
    Public Class TSchema

        ''' <summary>
        ''' The serializer fills each list through its getter, appending one item per repeated
        ''' element in document order. The XmlElement attributes below place the items directly
        ''' under Schema, with no wrapping collection element.
        ''' </summary>
        Private entityContainerField As New List(Of EntityContainer)
        Private entityTypeField As New List(Of TEntityType)
        Private associationField As New List(Of TAssociation)
        Private functionField As New List(Of TFunction)
        ''' <summary>
        ''' Attribute strings start as Nothing, and the serializer writes no attribute for a Nothing
        ''' value.
        ''' </summary>
        Private namespaceField As String
        Private aliasField As String
        Private providerField As String
        Private providerManifestTokenField As String

        <XmlElement("EntityContainer")> _
        Public Property EntityContainer() As List(Of EntityContainer)
            Get
                Return Me.entityContainerField
            End Get
            Set(ByVal value As List(Of EntityContainer))
                Me.entityContainerField = value
            End Set
        End Property

        <XmlElement("EntityType")> _
        Public Property EntityType() As List(Of TEntityType)
            Get
                Return Me.entityTypeField
            End Get
            Set(ByVal value As List(Of TEntityType))
                Me.entityTypeField = value
            End Set
        End Property

        <XmlElement("Association")> _
        Public Property Association() As List(Of TAssociation)
            Get
                Return Me.associationField
            End Get
            Set(ByVal value As List(Of TAssociation))
                Me.associationField = value
            End Set
        End Property

        ''' <summary>
        ''' Function is a Visual Basic keyword, hence the brackets; the XML name comes from the
        ''' XmlElement attribute.
        ''' </summary>
        <XmlElement("Function")> _
        Public Property [Function]() As List(Of TFunction)
            Get
                Return Me.functionField
            End Get
            Set(ByVal value As List(Of TFunction))
                Me.functionField = value
            End Set
        End Property

        ''' <summary>
        ''' Namespace and Alias are also keywords, so they need the brackets too; the XmlAttribute
        ''' keeps the XML names unchanged.
        ''' </summary>
        <XmlAttribute()> _
        Public Property [Namespace]() As String
            Get
                Return Me.namespaceField
            End Get
            Set(ByVal value As String)
                Me.namespaceField = value
            End Set
        End Property

        <XmlAttribute()> _
        Public Property [Alias]() As String
            Get
                Return Me.aliasField
            End Get
            Set(ByVal value As String)
                Me.aliasField = value
            End Set
        End Property

        <XmlAttribute()> _
        Public Property Provider() As String
            Get
                Return Me.providerField
            End Get
            Set(ByVal value As String)
                Me.providerField = value
            End Set
        End Property

        <XmlAttribute()> _
        Public Property ProviderManifestToken() As String
            Get
                Return Me.providerManifestTokenField
            End Get
            Set(ByVal value As String)
                Me.providerManifestTokenField = value
            End Set
        End Property
    End Class

    ''' <summary>The conceptual (CSDL) schema: the entity container, entity types and associations.</summary>
    <XmlType(TypeName:="TSchema", Namespace:="http://schemas.microsoft.com/ado/2006/04/edm")> _
    Public Class TSchema1

        ''' <summary>
        ''' The TypeName in the attribute makes this class serialize under the type name TSchema,
        ''' the same as the storage class. Its distinct namespace keeps the two types from clashing
        ''' in one serializer.
        ''' </summary>
        Private entityContainerField As New List(Of EntityContainer1)
        Private entityTypeField As New List(Of TEntityType1)
        Private associationField As New List(Of TAssociation1)
        ''' <summary>
        ''' ComplexType is held only by the conceptual schema. The storage schema has Function and
        ''' provider attributes in its place.
        ''' </summary>
        Private complexTypeField As New List(Of TComplexType)
        Private namespaceField As String
        Private aliasField As String

        <XmlElement("EntityContainer")> _
        Public Property EntityContainer() As List(Of EntityContainer1)
            Get
                Return Me.entityContainerField
            End Get
            Set(ByVal value As List(Of EntityContainer1))
                Me.entityContainerField = value
            End Set
        End Property

        <XmlElement("EntityType")> _
        Public Property EntityType() As List(Of TEntityType1)
            Get
                Return Me.entityTypeField
            End Get
            Set(ByVal value As List(Of TEntityType1))
                Me.entityTypeField = value
            End Set
        End Property

        <XmlElement("Association")> _
        Public Property Association() As List(Of TAssociation1)
            Get
                Return Me.associationField
            End Get
            Set(ByVal value As List(Of TAssociation1))
                Me.associationField = value
            End Set
        End Property

        <XmlElement("ComplexType")> _
        Public Property ComplexType() As List(Of TComplexType)
            Get
                Return Me.complexTypeField
            End Get
            Set(ByVal value As List(Of TComplexType))
                Me.complexTypeField = value
            End Set
        End Property

        <XmlAttribute()> _
        Public Property [Namespace]() As String
            Get
                Return Me.namespaceField
            End Get
            Set(ByVal value As String)
                Me.namespaceField = value
            End Set
        End Property

        <XmlAttribute()> _
        Public Property [Alias]() As String
            Get
                Return Me.aliasField
            End Get
            Set(ByVal value As String)
                Me.aliasField = value
            End Set
        End Property
    End Class

    ''' <summary>One end (Principal or Dependent) of a storage referential constraint.</summary>
    <XmlType(Namespace:="http://schemas.microsoft.com/ado/2006/04/edm/ssdl")> _
    Public Class TReferentialConstraintRoleElement

        ''' <summary>
        ''' Lists the properties on this end of the constraint, in document order. Role names the
        ''' association end that the list belongs to.
        ''' </summary>
        Private propertyRefField As New List(Of TPropertyRef)
        Private roleField As String

        <XmlElement("PropertyRef")> _
        Public Property PropertyRef() As List(Of TPropertyRef)
            Get
                Return Me.propertyRefField
            End Get
            Set(ByVal value As List(Of TPropertyRef))
                Me.propertyRefField = value
            End Set
        End Property

        <XmlAttribute()> _
        Public Property Role() As String
            Get
                Return Me.roleField
            End Get
            Set(ByVal value As String)
                Me.roleField = value
            End Set
        End Property
    End Class

    ''' <summary>One end (Principal or Dependent) of a conceptual referential constraint.</summary>
    <XmlType(TypeName:="TReferentialConstraintRoleElement", Namespace:="http://schemas.microsoft.com/ado/2006/04/edm")> _
    Public Class TReferentialConstraintRoleElement1

        ''' <summary>
        ''' Conceptual counterpart of the class above. It differs only in its namespace and in
        ''' holding TPropertyRef1 items.
        ''' </summary>
        Private propertyRefField As New List(Of TPropertyRef1)
        Private roleField As String

        <XmlElement("PropertyRef")> _
        Public Property PropertyRef() As List(Of TPropertyRef1)
            Get
                Return Me.propertyRefField
            End Get
            Set(ByVal value As List(Of TPropertyRef1))
                Me.propertyRefField = value
            End Set
        End Property

        <XmlAttribute()> _
        Public Property Role() As String
            Get
                Return Me.roleField
            End Get
            Set(ByVal value As String)
                Me.roleField = value
            End Set
        End Property
    End Class

    ''' <summary>A mapping of one entity property to one store column.</summary>
    <XmlType(Namespace:="urn:schemas-microsoft-com:windows:storage:mapping:CS")> _
    Public Class TScalarProperty

        ''' <summary>
        ''' Name is the entity property and ColumnName the store column. Both are plain attributes,
        ''' and nothing here checks that either one exists.
        ''' </summary>
        Private nameField As String
        Private columnNameField As String

        <XmlAttribute()> _
        Public Property Name() As String
            Get
                Return Me.nameField
            End Get
            Set(ByVal value As String)
                Me.nameField = value
            End Set
        End Property

        <XmlAttribute()> _
        Public Property ColumnName() As String
            Get
                Return Me.columnNameField
            End Get
            Set(ByVal value As String)
                Me.columnNameField = value
            End Set
        End Property
    End Class

    ''' <summary>A column a modification function returns, bound to an entity property.</summary>
    <XmlType(Namespace:="urn:schemas-microsoft-com:windows:storage:mapping:CS")> _
    Public Class TResultBinding

        ''' <summary>
        ''' Same shape as TScalarProperty, but used for values a function hands back rather than for
        ''' a fixed column mapping.
        ''' </summary>
        Private nameField As String
        Private columnNameField As String

        <XmlAttribute()> _
        Public Property Name() As String
            Get
                Return Me.nameField
            End Get
            Set(ByVal value As String)
                Me.nameField = value
            End Set
        End Property

        <XmlAttribute()> _
        Public Property ColumnName() As String
            Get
                Return Me.columnNameField
            End Get
            Set(ByVal value As String)
                Me.columnNameField = value
            End Set
        End Property
    End Class

    ''' <summary>Which value of a property a function parameter receives.</summary>
    <XmlType(Namespace:="urn:schemas-microsoft-com:windows:storage:mapping:CS")> _
    Public Enum TVersion
        ''' <summary>
        ''' Member names are written to the XML as they stand. Renaming one changes the text that
        ''' documents must contain.
        ''' </summary>
        Current
        Original
    End Enum

    ''' <summary>The mapping space; C-S maps the conceptual model to the store.</summary>
    <XmlType(Namespace:="urn:schemas-microsoft-com:windows:storage:mapping:CS")> _
    Public Enum TSpace
        ''' <summary>
        ''' XmlEnum maps the member to the text C-S, because a hyphen cannot appear in an
        ''' identifier. A document holding any other value makes deserialization throw.
        ''' </summary>
        <XmlEnum("C-S")> CS
    End Enum

    ''' <summary>How the store fills a column: not at all, on insert, or on every change.</summary>
    <XmlType(Namespace:="http://schemas.microsoft.com/ado/2006/04/edm/ssdl")> _
    Public Enum TStoreGeneratedPattern
        ''' <summary>
        ''' Unlike TSpace, these members carry no XmlEnum. So None, Identity and Computed are
        ''' themselves the attribute values the serializer reads and writes.
        ''' </summary>
        None
        Identity
        Computed
    End Enum

End Namespace
