' Object model that XmlSerializer reads from and writes to mapping and model XML: each class
' stands for one XML element type, each public property for one child element or attribute, and
' the attributes on them fix element names, namespaces and schema types. On a read, the serializer
' builds each object through its constructor, fills fields through the setters and appends
' children to the lists the constructors create. On a write, it reads the same properties back.
' TMapping holds a list of TAlias and one TEntityContainerMapping, whose Items in turn hold set
' mappings such as TEntitySetMapping. The parameter and property classes share two patterns:
' catch-all lists that carry unknown elements and attributes through a round trip, and Specified
' flags that decide whether optional value-type attributes are written. None of the classes
' validate anything, so checks on names, type strings and numeric text belong to the callers.
Namespace Designer.EdmxDom

#Region "EF Mapping Generated From XSD"

    ''' <summary>
    ''' One entity set mapping element. Its child elements, of six possible kinds, share a single
    ''' ordered Items list. Its three string attributes are written only when they are not Nothing,
    ''' because XmlSerializer skips null string attributes.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(), _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="urn:schemas-microsoft-com:windows:storage:mapping:CS"), _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "2.0.50727.3082")> _
    Public Class TEntitySetMapping

        ''' <summary>
        ''' Holds the mixed child elements in document order; the runtime type of each entry decides
        ''' which element name it is written under.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
        Private itemsField As List(Of Object)

        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
        Private nameField As String

        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
        Private typeNameField As String

        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
        Private storeEntitySetField As String

        ''' <summary>
        ''' Creates the list so the serializer and callers can Add to Items without a null check. A
        ''' new instance has no other initializer, so the branch always runs here.
        ''' </summary>
        Public Sub New()
            If (Me.itemsField Is Nothing) Then
                Me.itemsField = New List(Of Object)()
            End If
        End Sub

        ''' <summary>
        ''' On read, each child element's name picks the class to create and append; for example, a
        ''' Condition element becomes a TCondition. On write, each item's runtime type picks the
        ''' element name back. An item whose type is not listed here makes serialization throw
        ''' InvalidOperationException. Assigning Nothing replaces the constructor's list, so code
        ''' that adds items afterwards must check for it.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute("Condition", GetType(TCondition)), _
         System.Xml.Serialization.XmlElementAttribute("MappingFragment", GetType(TMappingFragment)), _
         System.Xml.Serialization.XmlElementAttribute("EntityTypeMapping", GetType(TEntityTypeMapping)), _
         System.Xml.Serialization.XmlElementAttribute("ComplexProperty", GetType(TComplexProperty)), _
         System.Xml.Serialization.XmlElementAttribute("ScalarProperty", GetType(TScalarProperty)), _
         System.Xml.Serialization.XmlElementAttribute("QueryView", GetType(TQueryView))> _
        Public Property Items() As List(Of Object)
            Get
                Return Me.itemsField
            End Get
            Set(ByVal value As List(Of Object))
                Me.itemsField = value
            End Set
        End Property

        ''' <summary>
        ''' DataType token declares the schema type as xs:token while the value stays a plain
        ''' String; a Nothing value leaves the attribute out.
        ''' </summary>
        <System.Xml.Serialization.XmlAttributeAttribute(DataType:="token")> _
        Public Property Name() As String
            Get
                Return Me.nameField
            End Get
            Set(ByVal value As String)
                Me.nameField = value
            End Set
        End Property

        ''' <summary>
        ''' Has no DataType, so the attribute carries arbitrary string text; Nothing omits it.
        ''' </summary>
        <System.Xml.Serialization.XmlAttributeAttribute()> _
        Public Property TypeName() As String
            Get
                Return Me.typeNameField
            End Get
            Set(ByVal value As String)
                Me.typeNameField = value
            End Set
        End Property

        ''' <summary>
        ''' Plain string attribute; the serializer does not check that it names an existing store
        ''' entity set.
        ''' </summary>
        <System.Xml.Serialization.XmlAttributeAttribute()> _
        Public Property StoreEntitySet() As String
            Get
                Return Me.storeEntitySetField
            End Get
            Set(ByVal value As String)
                Me.storeEntitySetField = value
            End Set
        End Property

    End Class

    ''' <summary>
    ''' Container-level mapping element. It holds the StorageEntityContainer and CdmEntityContainer
    ''' names as attributes, and the set and function import mappings below them in one ordered
    ''' Items list.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "2.0.50727.3082"), _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="urn:schemas-microsoft-com:windows:storage:mapping:CS"), _
     System.Diagnostics.DebuggerStepThroughAttribute()> _
    Public Class TEntityContainerMapping

        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
        Private itemsField As List(Of Object)

        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
        Private storageEntityContainerField As String

        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
        Private cdmEntityContainerField As String

        ''' <summary>
        ''' Creates the Items list up front, for the same reason as in TEntitySetMapping.
        ''' </summary>
        Public Sub New()
            If (Me.itemsField Is Nothing) Then
                Me.itemsField = New List(Of Object)()
            End If
        End Sub

        ''' <summary>
        ''' Three element kinds are accepted here. An EntitySetMapping child is created as a
        ''' TEntitySetMapping, which links this class to the set-level mappings. The rule is the
        ''' same type-driven naming as TEntitySetMapping.Items, and an unlisted item type makes
        ''' serialization fail.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute("FunctionImportMapping", GetType(TFunctionImportMapping)), _
         System.Xml.Serialization.XmlElementAttribute("EntitySetMapping", GetType(TEntitySetMapping)), _
         System.Xml.Serialization.XmlElementAttribute("AssociationSetMapping", GetType(TAssociationSetMapping))> _
        Public Property Items() As List(Of Object)
            Get
                Return Me.itemsField
            End Get
            Set(ByVal value As List(Of Object))
                Me.itemsField = value
            End Set
        End Property

        ''' <summary>
        ''' Plain string attribute with no DataType; Nothing omits it on write.
        ''' </summary>
        <System.Xml.Serialization.XmlAttributeAttribute()> _
        Public Property StorageEntityContainer() As String
            Get
                Return Me.storageEntityContainerField
            End Get
            Set(ByVal value As String)
                Me.storageEntityContainerField = value
            End Set
        End Property

        ''' <summary>
        ''' Declared as xs:token like TEntitySetMapping.Name; the value is still stored as the exact
        ''' string assigned.
        ''' </summary>
        <System.Xml.Serialization.XmlAttributeAttribute(DataType:="token")> _
        Public Property CdmEntityContainer() As String
            Get
                Return Me.cdmEntityContainerField
            End Get
            Set(ByVal value As String)
                Me.cdmEntityContainerField = value
            End Set
        End Property

    End Class

    ''' <summary>
    ''' One Alias element with Key and Value attributes. The class has no lists, so the constructor
    ''' does nothing and both properties start as Nothing, which means neither attribute is written
    ''' until one is assigned.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(), _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "2.0.50727.3082"), _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="urn:schemas-microsoft-com:windows:storage:mapping:CS")> _
    Public Class TAlias

        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
        Private keyField As String

        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
        Private valueField As String

        Public Sub New()
        End Sub

        ''' <summary>
        ''' Declared as xs:token, so it is meant as a short name without spaces; the class itself
        ''' accepts any string.
        ''' </summary>
        <System.Xml.Serialization.XmlAttributeAttribute(DataType:="token")> _
        Public Property Key() As String
            Get
                Return Me.keyField
            End Get
            Set(ByVal value As String)
                Me.keyField = value
            End Set
        End Property

        ''' <summary>
        ''' Value has no DataType, so it carries plain string text.
        ''' </summary>
        <System.Xml.Serialization.XmlAttributeAttribute()> _
        Public Property Value() As String
            Get
                Return Me.valueField
            End Get
            Set(ByVal value As String)
                Me.valueField = value
            End Set
        End Property

    End Class

    ''' <summary>
    ''' Mapping element that holds the alias list, a single container mapping and the Space
    ''' attribute.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(), _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "2.0.50727.3082"), _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="urn:schemas-microsoft-com:windows:storage:mapping:CS")> _
    Public Class TMapping

        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
        Private aliasField As List(Of TAlias)

        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
        Private entityContainerMappingField As TEntityContainerMapping

        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
        Private spaceField As TSpace

        ''' <summary>
        ''' Builds a complete skeleton, so a new TMapping serializes with an empty
        ''' EntityContainerMapping element and no Alias elements. On read, a present
        ''' EntityContainerMapping element makes the serializer assign a new instance over this one.
        ''' Space is set to TSpace.CS and has no DefaultValueAttribute, so the attribute is written
        ''' on every save. A document without a Space attribute reads back as CS.
        ''' </summary>
        Public Sub New()
            If (Me.entityContainerMappingField Is Nothing) Then
                Me.entityContainerMappingField = New TEntityContainerMapping()
            End If
            If (Me.aliasField Is Nothing) Then
                Me.aliasField = New List(Of TAlias)()
            End If
            Me.spaceField = TSpace.CS
        End Sub

        ''' <summary>
        ''' XmlElement with a name and no wrapper writes each TAlias as a sibling Alias element
        ''' directly under the mapping element, so an empty list writes nothing. The brackets are
        ''' needed because Alias is a Visual Basic keyword.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute("Alias")> _
        Public Property [Alias]() As List(Of TAlias)
            Get
                Return Me.aliasField
            End Get
            Set(ByVal value As List(Of TAlias))
                Me.aliasField = value
            End Set
        End Property

        ''' <summary>
        ''' Has no serialization attribute, so it is written as a child element named after the
        ''' property, in the class's namespace. Setting it to Nothing drops the element entirely.
        ''' </summary>
        Public Property EntityContainerMapping() As TEntityContainerMapping
            Get
                Return Me.entityContainerMappingField
            End Get
            Set(ByVal value As TEntityContainerMapping)
                Me.entityContainerMappingField = value
            End Set
        End Property

        ''' <summary>
        ''' An enum-valued attribute with no Specified flag, so its current value is always written,
        ''' including the CS set by the constructor.
        ''' </summary>
        <System.Xml.Serialization.XmlAttributeAttribute()> _
        Public Property Space() As TSpace
            Get
                Return Me.spaceField
            End Get
            Set(ByVal value As TSpace)
                Me.spaceField = value
            End Set
        End Property

    End Class

    ''' <summary>
    ''' Parameter of a function import in the model namespace. It uses TDocumentation1 and
    ''' TParameterMode1, whereas TParameter in the storage namespace uses TDocumentation and
    ''' TParameterMode, so instances of the two classes cannot stand in for each other. Unknown
    ''' child elements and attributes are kept in the catch-all lists, so they survive a read
    ''' followed by a write.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(), _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "2.0.50727.3082"), _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://schemas.microsoft.com/ado/2006/04/edm")> _
    Public Class TFunctionImportParameter

        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
        Private documentationField As TDocumentation1

        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
        Private anyField As List(Of System.Xml.XmlElement)

        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
        Private nameField As String

        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
        Private typeField As String

        ''' <summary>
        ''' Holds the Mode value; it counts only when modeFieldSpecified is True.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
        Private modeField As TParameterMode1

        ''' <summary>
        ''' True when Mode was present on read, or should be written on save.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
        Private modeFieldSpecified As Boolean

        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
        Private maxLengthField As String

        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
        Private precisionField As String

        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
        Private scaleField As String

        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
        Private anyAttrField As List(Of System.Xml.XmlAttribute)

        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
        Private anyAttr1Field As List(Of System.Xml.XmlAttribute)

        ''' <summary>
        ''' Creates all three catch-all lists, so reads can append to them and a freshly built
        ''' object never hands the serializer a Nothing list.
        ''' </summary>
        Public Sub New()
            If (Me.anyAttr1Field Is Nothing) Then
                Me.anyAttr1Field = New List(Of System.Xml.XmlAttribute)()
            End If
            If (Me.anyAttrField Is Nothing) Then
                Me.anyAttrField = New List(Of System.Xml.XmlAttribute)()
            End If
            If (Me.anyField Is Nothing) Then
                Me.anyField = New List(Of System.Xml.XmlElement)()
            End If
        End Sub

        ''' <summary>
        ''' Has no serialization attribute, so it is written as a Documentation child element;
        ''' Nothing omits the element.
        ''' </summary>
        Public Property Documentation() As TDocumentation1
            Get
                Return Me.documentationField
            End Get
            Set(ByVal value As TDocumentation1)
                Me.documentationField = value
            End Set
        End Property

        ''' <summary>
        ''' XmlAnyElement without a name takes every child element that no other member claims,
        ''' stores it as a raw XmlElement and writes it back unchanged. Code that walks only the
        ''' typed properties will not see these elements.
        ''' </summary>
        <System.Xml.Serialization.XmlAnyElementAttribute()> _
        Public Property Any() As List(Of System.Xml.XmlElement)
            Get
                Return Me.anyField
            End Get
            Set(ByVal value As List(Of System.Xml.XmlElement))
                Me.anyField = value
            End Set
        End Property

        ''' <summary>
        ''' Plain string attribute; whether the name is unique among the function's parameters is
        ''' left to callers.
        ''' </summary>
        <System.Xml.Serialization.XmlAttributeAttribute()> _
        Public Property Name() As String
            Get
                Return Me.nameField
            End Get
            Set(ByVal value As String)
                Me.nameField = value
            End Set
        End Property

        ''' <summary>
        ''' Brackets are needed because Type is a Visual Basic keyword; the value is a type name
        ''' kept as text, not resolved here.
        ''' </summary>
        <System.Xml.Serialization.XmlAttributeAttribute()> _
        Public Property [Type]() As String
            Get
                Return Me.typeField
            End Get
            Set(ByVal value As String)
                Me.typeField = value
            End Set
        End Property

        ''' <summary>
        ''' An enum value can never be Nothing, so on its own it cannot show that Mode was left
        ''' unset. Mode is written only when ModeSpecified is True.
        ''' </summary>
        <System.Xml.Serialization.XmlAttributeAttribute()> _
        Public Property Mode() As TParameterMode1
            Get
                Return Me.modeField
            End Get
            Set(ByVal value As TParameterMode1)
                Me.modeField = value
            End Set
        End Property

        ''' <summary>
        ''' XmlIgnore keeps the flag out of the XML. The serializer sets it True when it reads a
        ''' Mode attribute. A caller that assigns Mode must also set this True, otherwise the new
        ''' value is silently dropped on write.
        ''' </summary>
        <System.Xml.Serialization.XmlIgnoreAttribute()> _
        Public Property ModeSpecified() As Boolean
            Get
                Return Me.modeFieldSpecified
            End Get
            Set(ByVal value As Boolean)
                Me.modeFieldSpecified = value
            End Set
        End Property

        ''' <summary>
        ''' MaxLength has no DataType, unlike Precision and Scale, so it takes any text rather than
        ''' only digits.
        ''' </summary>
        <System.Xml.Serialization.XmlAttributeAttribute()> _
        Public Property MaxLength() As String
            Get
                Return Me.maxLengthField
            End Get
            Set(ByVal value As String)
                Me.maxLengthField = value
            End Set
        End Property

        ''' <summary>
        ''' The schema type is nonNegativeInteger, but the value is kept as a String, so a value
        ''' such as "18" round-trips as the same text. Parsing it and checking its range are up to
        ''' callers.
        ''' </summary>
        <System.Xml.Serialization.XmlAttributeAttribute(DataType:="nonNegativeInteger")> _
        Public Property Precision() As String
            Get
                Return Me.precisionField
            End Get
            Set(ByVal value As String)
                Me.precisionField = value
            End Set
        End Property

        ''' <summary>
        ''' Same text-based handling as Precision; nothing here relates Scale to Precision.
        ''' </summary>
        <System.Xml.Serialization.XmlAttributeAttribute(DataType:="nonNegativeInteger")> _
        Public Property Scale() As String
            Get
                Return Me.scaleField
            End Get
            Set(ByVal value As String)
                Me.scaleField = value
            End Set
        End Property

        ''' <summary>
        ''' XmlAnyAttribute collects attributes that no other member claims and writes them back on
        ''' save, which keeps unrecognized markup in place.
        ''' </summary>
        <System.Xml.Serialization.XmlAnyAttributeAttribute()> _
        Public Property AnyAttr() As List(Of System.Xml.XmlAttribute)
            Get
                Return Me.anyAttrField
            End Get
            Set(ByVal value As List(Of System.Xml.XmlAttribute))
                Me.anyAttrField = value
            End Set
        End Property

        ''' <summary>
        ''' A second catch-all attribute list. The constructor creates it before AnyAttr, so neither
        ''' list is Nothing on a fresh object.
        ''' </summary>
        <System.Xml.Serialization.XmlAnyAttributeAttribute()> _
        Public Property AnyAttr1() As List(Of System.Xml.XmlAttribute)
            Get
                Return Me.anyAttr1Field
            End Get
            Set(ByVal value As List(Of System.Xml.XmlAttribute))
                Me.anyAttr1Field = value
            End Set
        End Property

    End Class

    ''' <summary>
    ''' TypeName keeps the XML type name TNavigationProperty while the class name carries a 1. The
    ''' class describes a navigation through Relationship, FromRole and ToRole, plus optional access
    ''' levels in a separate code-generation namespace.
    ''' </summary>
    <System.Xml.Serialization.XmlTypeAttribute(TypeName:="TNavigationProperty", [Namespace]:="http://schemas.microsoft.com/ado/2006/04/edm"), _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "2.0.50727.3082"), _
     System.Diagnostics.DebuggerStepThroughAttribute()> _
    Public Class TNavigationProperty1

        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
        Private documentationField As TDocumentation1

        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
        Private anyField As List(Of System.Xml.XmlElement)

        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
        Private nameField As String

        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
        Private relationshipField As String

        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
        Private fromRoleField As String

        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
        Private toRoleField As String

        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
        Private getterAccessField As TAccess

        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
        Private getterAccessFieldSpecified As Boolean

        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
        Private setterAccessField As TAccess

        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
        Private setterAccessFieldSpecified As Boolean

        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
        Private anyAttrField As List(Of System.Xml.XmlAttribute)

        ''' <summary>
        ''' Creates the catch-all element and attribute lists so the serializer can append unknown
        ''' content to them during a read.
        ''' </summary>
        Public Sub New()
            If (Me.anyAttrField Is Nothing) Then
                Me.anyAttrField = New List(Of System.Xml.XmlAttribute)()
            End If
            If (Me.anyField Is Nothing) Then
                Me.anyField = New List(Of System.Xml.XmlElement)()
            End If
        End Sub

        ''' <summary>
        ''' Has no serialization attribute, so it maps to a Documentation child element; Nothing
        ''' writes none.
        ''' </summary>
        Public Property Documentation() As TDocumentation1
            Get
                Return Me.documentationField
            End Get
            Set(ByVal value As TDocumentation1)
                Me.documentationField = value
            End Set
        End Property

        ''' <summary>
        ''' Unclaimed child elements are kept raw here and written back in order on save.
        ''' </summary>
        <System.Xml.Serialization.XmlAnyElementAttribute()> _
        Public Property Any() As List(Of System.Xml.XmlElement)
            Get
                Return Me.anyField
            End Get
            Set(ByVal value As List(Of System.Xml.XmlElement))
                Me.anyField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute()> _
        Public Property Name() As String
            Get
                Return Me.nameField
            End Get
            Set(ByVal value As String)
                Me.nameField = value
            End Set
        End Property

        ''' <summary>
        ''' Relationship, FromRole and ToRole are independent strings; nothing here checks that the
        ''' roles belong to the named relationship.
        ''' </summary>
        <System.Xml.Serialization.XmlAttributeAttribute()> _
        Public Property Relationship() As String
            Get
                Return Me.relationshipField
            End Get
            Set(ByVal value As String)
                Me.relationshipField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute()> _
        Public Property FromRole() As String
            Get
                Return Me.fromRoleField
            End Get
            Set(ByVal value As String)
                Me.fromRoleField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute()> _
        Public Property ToRole() As String
            Get
                Return Me.toRoleField
            End Get
            Set(ByVal value As String)
                Me.toRoleField = value
            End Set
        End Property

        ''' <summary>
        ''' Qualified form with its own namespace: the attribute is written with a namespace prefix,
        ''' and on read only an attribute in that namespace fills this property. An unprefixed
        ''' GetterAccess attribute would not match and would end up in AnyAttr instead.
        ''' </summary>
        <System.Xml.Serialization.XmlAttributeAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Qualified, [Namespace]:="http://schemas.microsoft.com/ado/2006/04/codegeneration")> _
        Public Property GetterAccess() As TAccess
            Get
                Return Me.getterAccessField
            End Get
            Set(ByVal value As TAccess)
                Me.getterAccessField = value
            End Set
        End Property

        ''' <summary>
        ''' Must be True for GetterAccess to be written; the serializer sets it when it reads a
        ''' matching attribute. It is independent of SetterAccessSpecified.
        ''' </summary>
        <System.Xml.Serialization.XmlIgnoreAttribute()> _
        Public Property GetterAccessSpecified() As Boolean
            Get
                Return Me.getterAccessFieldSpecified
            End Get
            Set(ByVal value As Boolean)
                Me.getterAccessFieldSpecified = value
            End Set
        End Property

        ''' <summary>
        ''' Same namespace-qualified rule as GetterAccess, with its own Specified flag, so either
        ''' access level can be present without the other.
        ''' </summary>
        <System.Xml.Serialization.XmlAttributeAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Qualified, [Namespace]:="http://schemas.microsoft.com/ado/2006/04/codegeneration")> _
        Public Property SetterAccess() As TAccess
            Get
                Return Me.setterAccessField
            End Get
            Set(ByVal value As TAccess)
                Me.setterAccessField = value
            End Set
        End Property

        ''' <summary>
        ''' Setting SetterAccess without also setting this flag to True leaves the attribute out of
        ''' the saved XML.
        ''' </summary>
        <System.Xml.Serialization.XmlIgnoreAttribute()> _
        Public Property SetterAccessSpecified() As Boolean
            Get
                Return Me.setterAccessFieldSpecified
            End Get
            Set(ByVal value As Boolean)
                Me.setterAccessFieldSpecified = value
            End Set
        End Property

        ''' <summary>
        ''' Also receives any attribute whose name or namespace misses the typed members, including
        ''' wrongly namespaced access attributes.
        ''' </summary>
        <System.Xml.Serialization.XmlAnyAttributeAttribute()> _
        Public Property AnyAttr() As List(Of System.Xml.XmlAttribute)
            Get
                Return Me.anyAttrField
            End Get
            Set(ByVal value As List(Of System.Xml.XmlAttribute))
                Me.anyAttrField = value
            End Set
        End Property

    End Class

    ''' <summary>
    ''' TypeName maps the class to the XML type TEntityProperty. It describes one property of an
    ''' entity type, with facet attributes of three kinds: Nullable defaults to True, the optional
    ''' Boolean and enum facets use Specified flags, and the numeric facets are kept as text.
    ''' </summary>
    <System.Xml.Serialization.XmlTypeAttribute(TypeName:="TEntityProperty", [Namespace]:="http://schemas.microsoft.com/ado/2006/04/edm"), _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "2.0.50727.3082"), _
     System.Diagnostics.DebuggerStepThroughAttribute()> _
    Public Class TEntityProperty1

        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
        Private documentationField As TDocumentation1

        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
        Private anyField As List(Of System.Xml.XmlElement)

        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
        Private nameField As String

        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
        Private typeField As String

        ''' <summary>
        ''' Has no Specified flag; whether it is written is governed by the DefaultValue attribute
        ''' on Nullable instead.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
        Private nullableField As Boolean

        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
        Private defaultValueField As String

        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
        Private maxLengthField As String

        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
        Private unicodeField As Boolean

        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
        Private unicodeFieldSpecified As Boolean

        ''' <summary>
        ''' Holds the FixedLength value; it is written only while fixedLengthFieldSpecified is True.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
        Private fixedLengthField As Boolean

        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
        Private fixedLengthFieldSpecified As Boolean

        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
        Private precisionField As String

        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
        Private scaleField As String

        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
        Private collationField As String

        ''' <summary>
        ''' Holds the concurrency mode; it is ignored on write unless concurrencyModeFieldSpecified
        ''' is True.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
        Private concurrencyModeField As TConcurrencyMode

        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
        Private concurrencyModeFieldSpecified As Boolean

        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
        Private setterAccessField As TAccess

        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
        Private setterAccessFieldSpecified As Boolean

        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
        Private getterAccessField As TAccess

        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
        Private getterAccessFieldSpecified As Boolean

        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
        Private anyAttrField As List(Of System.Xml.XmlAttribute)

        ''' <summary>
        ''' Sets Nullable to True before any read, so a property with no Nullable attribute reads as
        ''' nullable, which matches the DefaultValue declared on Nullable.
        ''' </summary>
        Public Sub New()
            If (Me.anyAttrField Is Nothing) Then
                Me.anyAttrField = New List(Of System.Xml.XmlAttribute)()
            End If
            If (Me.anyField Is Nothing) Then
                Me.anyField = New List(Of System.Xml.XmlElement)()
            End If
            Me.nullableField = True
        End Sub

        Public Property Documentation() As TDocumentation1
            Get
                Return Me.documentationField
            End Get
            Set(ByVal value As TDocumentation1)
                Me.documentationField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlAnyElementAttribute()> _
        Public Property Any() As List(Of System.Xml.XmlElement)
            Get
                Return Me.anyField
            End Get
            Set(ByVal value As List(Of System.Xml.XmlElement))
                Me.anyField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute()> _
        Public Property Name() As String
            Get
                Return Me.nameField
            End Get
            Set(ByVal value As String)
                Me.nameField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute()> _
        Public Property [Type]() As String
            Get
                Return Me.typeField
            End Get
            Set(ByVal value As String)
                Me.typeField = value
            End Set
        End Property

        ''' <summary>
        ''' DefaultValue(True) makes the serializer leave the attribute out when Nullable is True
        ''' and write Nullable="false" only when it is False. This and the constructor must change
        ''' together. If the constructor set False while the default stayed True, a True value would
        ''' be omitted on save and read back as False.
        ''' </summary>
        <System.Xml.Serialization.XmlAttributeAttribute(), _
         System.ComponentModel.DefaultValueAttribute(True)> _
        Public Property Nullable() As Boolean
            Get
                Return Me.nullableField
            End Get
            Set(ByVal value As Boolean)
                Me.nullableField = value
            End Set
        End Property

        ''' <summary>
        ''' The default value is kept as raw text; no conversion to the property's Type happens
        ''' here.
        ''' </summary>
        <System.Xml.Serialization.XmlAttributeAttribute()> _
        Public Property DefaultValue() As String
            Get
                Return Me.defaultValueField
            End Get
            Set(ByVal value As String)
                Me.defaultValueField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute()> _
        Public Property MaxLength() As String
            Get
                Return Me.maxLengthField
            End Get
            Set(ByVal value As String)
                Me.maxLengthField = value
            End Set
        End Property

        ''' <summary>
        ''' Brackets are needed because Unicode is a Visual Basic keyword. The value is written only
        ''' when UnicodeSpecified is True, unlike Nullable, which uses a default value instead of a
        ''' flag.
        ''' </summary>
        <System.Xml.Serialization.XmlAttributeAttribute()> _
        Public Property [Unicode]() As Boolean
            Get
                Return Me.unicodeField
            End Get
            Set(ByVal value As Boolean)
                Me.unicodeField = value
            End Set
        End Property

        ''' <summary>
        ''' Set True by the serializer when a Unicode attribute is read; callers who assign Unicode
        ''' must set it themselves.
        ''' </summary>
        <System.Xml.Serialization.XmlIgnoreAttribute()> _
        Public Property UnicodeSpecified() As Boolean
            Get
                Return Me.unicodeFieldSpecified
            End Get
            Set(ByVal value As Boolean)
                Me.unicodeFieldSpecified = value
            End Set
        End Property

        ''' <summary>
        ''' Written only when FixedLengthSpecified is True, so False with the flag cleared and a
        ''' missing attribute look the same on save.
        ''' </summary>
        <System.Xml.Serialization.XmlAttributeAttribute()> _
        Public Property FixedLength() As Boolean
            Get
                Return Me.fixedLengthField
            End Get
            Set(ByVal value As Boolean)
                Me.fixedLengthField = value
            End Set
        End Property

        ''' <summary>
        ''' XmlIgnore keeps this flag out of the XML; it only decides whether FixedLength is
        ''' emitted.
        ''' </summary>
        <System.Xml.Serialization.XmlIgnoreAttribute()> _
        Public Property FixedLengthSpecified() As Boolean
            Get
                Return Me.fixedLengthFieldSpecified
            End Get
            Set(ByVal value As Boolean)
                Me.fixedLengthFieldSpecified = value
            End Set
        End Property

        ''' <summary>
        ''' The value is kept as text, so "10" stays "10"; any numeric comparison needs an explicit
        ''' parse by the caller.
        ''' </summary>
        <System.Xml.Serialization.XmlAttributeAttribute(DataType:="nonNegativeInteger")> _
        Public Property Precision() As String
            Get
                Return Me.precisionField
            End Get
            Set(ByVal value As String)
                Me.precisionField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute(DataType:="nonNegativeInteger")> _
        Public Property Scale() As String
            Get
                Return Me.scaleField
            End Get
            Set(ByVal value As String)
                Me.scaleField = value
            End Set
        End Property

        ''' <summary>
        ''' Plain string attribute with no DataType; any collation name is accepted as text.
        ''' </summary>
        <System.Xml.Serialization.XmlAttributeAttribute()> _
        Public Property Collation() As String
            Get
                Return Me.collationField
            End Get
            Set(ByVal value As String)
                Me.collationField = value
            End Set
        End Property

        ''' <summary>
        ''' Written only when ConcurrencyModeSpecified is True; otherwise the attribute is left out
        ''' whatever the enum holds.
        ''' </summary>
        <System.Xml.Serialization.XmlAttributeAttribute()> _
        Public Property ConcurrencyMode() As TConcurrencyMode
            Get
                Return Me.concurrencyModeField
            End Get
            Set(ByVal value As TConcurrencyMode)
                Me.concurrencyModeField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlIgnoreAttribute()> _
        Public Property ConcurrencyModeSpecified() As Boolean
            Get
                Return Me.concurrencyModeFieldSpecified
            End Get
            Set(ByVal value As Boolean)
                Me.concurrencyModeFieldSpecified = value
            End Set
        End Property

        ''' <summary>
        ''' Lives in the same qualified code-generation namespace as in TNavigationProperty1. It is
        ''' declared before GetterAccess here, which changes only the order in which the serializer
        ''' writes the attributes, and XML gives that order no meaning.
        ''' </summary>
        <System.Xml.Serialization.XmlAttributeAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Qualified, [Namespace]:="http://schemas.microsoft.com/ado/2006/04/codegeneration")> _
        Public Property SetterAccess() As TAccess
            Get
                Return Me.setterAccessField
            End Get
            Set(ByVal value As TAccess)
                Me.setterAccessField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlIgnoreAttribute()> _
        Public Property SetterAccessSpecified() As Boolean
            Get
                Return Me.setterAccessFieldSpecified
            End Get
            Set(ByVal value As Boolean)
                Me.setterAccessFieldSpecified = value
            End Set
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Qualified, [Namespace]:="http://schemas.microsoft.com/ado/2006/04/codegeneration")> _
        Public Property GetterAccess() As TAccess
            Get
                Return Me.getterAccessField
            End Get
            Set(ByVal value As TAccess)
                Me.getterAccessField = value
            End Set
        End Property

        ''' <summary>
        ''' Independent of SetterAccessSpecified, so each access level can be written on its own.
        ''' </summary>
        <System.Xml.Serialization.XmlIgnoreAttribute()> _
        Public Property GetterAccessSpecified() As Boolean
            Get
                Return Me.getterAccessFieldSpecified
            End Get
            Set(ByVal value As Boolean)
                Me.getterAccessFieldSpecified = value
            End Set
        End Property

        ''' <summary>
        ''' Unmatched attributes on an entity property are collected here and written back on save.
        ''' </summary>
        <System.Xml.Serialization.XmlAnyAttributeAttribute()> _
        Public Property AnyAttr() As List(Of System.Xml.XmlAttribute)
            Get
                Return Me.anyAttrField
            End Get
            Set(ByVal value As List(Of System.Xml.XmlAttribute))
                Me.anyAttrField = value
            End Set
        End Property

    End Class

    ''' <summary>
    ''' TypeName maps the class to the XML type TOnAction. Its single Action attribute has no
    ''' Specified flag, so it is always written, holding the enum's default value when it was never
    ''' assigned.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "2.0.50727.3082"), _
     System.Diagnostics.DebuggerStepThroughAttribute(), _
     System.Xml.Serialization.XmlTypeAttribute(TypeName:="TOnAction", [Namespace]:="http://schemas.microsoft.com/ado/2006/04/edm")> _
    Public Class TOnAction1

        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
        Private documentationField As TDocumentation1

        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
        Private anyField As List(Of System.Xml.XmlElement)

        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
        Private actionField As TAction1

        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
        Private anyAttrField As List(Of System.Xml.XmlAttribute)

        ''' <summary>
        ''' Creates the catch-all lists; Action needs no initialization because it is an enum value.
        ''' </summary>
        Public Sub New()
            If (Me.anyAttrField Is Nothing) Then
                Me.anyAttrField = New List(Of System.Xml.XmlAttribute)()
            End If
            If (Me.anyField Is Nothing) Then
                Me.anyField = New List(Of System.Xml.XmlElement)()
            End If
        End Sub

        Public Property Documentation() As TDocumentation1
            Get
                Return Me.documentationField
            End Get
            Set(ByVal value As TDocumentation1)
                Me.documentationField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlAnyElementAttribute()> _
        Public Property Any() As List(Of System.Xml.XmlElement)
            Get
                Return Me.anyField
            End Get
            Set(ByVal value As List(Of System.Xml.XmlElement))
                Me.anyField = value
            End Set
        End Property

        ''' <summary>
        ''' Always serialized, because there is no Specified flag to suppress it.
        ''' </summary>
        <System.Xml.Serialization.XmlAttributeAttribute()> _
        Public Property Action() As TAction1
            Get
                Return Me.actionField
            End Get
            Set(ByVal value As TAction1)
                Me.actionField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlAnyAttributeAttribute()> _
        Public Property AnyAttr() As List(Of System.Xml.XmlAttribute)
            Get
                Return Me.anyAttrField
            End Get
            Set(ByVal value As List(Of System.Xml.XmlAttribute))
                Me.anyAttrField = value
            End Set
        End Property

    End Class

    ''' <summary>
    ''' Storage-namespace parameter with the same attribute set as TFunctionImportParameter, but
    ''' with a single catch-all attribute list and the TDocumentation and TParameterMode types. Each
    ''' class is tied to its own XML namespace, so one cannot be read or written in place of the
    ''' other.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(), _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "2.0.50727.3082"), _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://schemas.microsoft.com/ado/2006/04/edm/ssdl")> _
    Public Class TParameter

        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
        Private documentationField As TDocumentation

        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
        Private anyField As List(Of System.Xml.XmlElement)

        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
        Private nameField As String

        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
        Private typeField As String

        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
        Private modeField As TParameterMode

        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
        Private modeFieldSpecified As Boolean

        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
        Private maxLengthField As String

        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
        Private precisionField As String

        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
        Private scaleField As String

        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
        Private anyAttrField As List(Of System.Xml.XmlAttribute)

        ''' <summary>
        ''' Creates the catch-all lists before any read so the serializer can append unknown
        ''' elements and attributes to them.
        ''' </summary>
        Public Sub New()
            If (Me.anyAttrField Is Nothing) Then
                Me.anyAttrField = New List(Of System.Xml.XmlAttribute)()
            End If
            If (Me.anyField Is Nothing) Then
                Me.anyField = New List(Of System.Xml.XmlElement)()
            End If
        End Sub

        Public Property Documentation() As TDocumentation
            Get
                Return Me.documentationField
            End Get
            Set(ByVal value As TDocumentation)
                Me.documentationField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlAnyElementAttribute()> _
        Public Property Any() As List(Of System.Xml.XmlElement)
            Get
                Return Me.anyField
            End Get
            Set(ByVal value As List(Of System.Xml.XmlElement))
                Me.anyField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute()> _
        Public Property Name() As String
            Get
                Return Me.nameField
            End Get
            Set(ByVal value As String)
                Me.nameField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute()> _
        Public Property [Type]() As String
            Get
                Return Me.typeField
            End Get
            Set(ByVal value As String)
                Me.typeField = value
            End Set
        End Property

        ''' <summary>
        ''' Written only when ModeSpecified is True, following the same pattern as in
        ''' TFunctionImportParameter.
        ''' </summary>
        <System.Xml.Serialization.XmlAttributeAttribute()> _
        Public Property Mode() As TParameterMode
            Get
                Return Me.modeField
            End Get
            Set(ByVal value As TParameterMode)
                Me.modeField = value
            End Set
        End Property

        ''' <summary>
        ''' The serializer sets this flag when it reads a Mode attribute; a caller that assigns Mode
        ''' must set it too, or the mode is lost on save.
        ''' </summary>
        <System.Xml.Serialization.XmlIgnoreAttribute()> _
        Public Property ModeSpecified() As Boolean
            Get
                Return Me.modeFieldSpecified
            End Get
            Set(ByVal value As Boolean)
                Me.modeFieldSpecified = value
            End Set
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute()> _
        Public Property MaxLength() As String
            Get
                Return Me.maxLengthField
            End Get
            Set(ByVal value As String)
                Me.maxLengthField = value
            End Set
        End Property

        ''' <summary>
        ''' The value is kept as text in the same way as the other Precision properties; no parsing
        ''' or range check happens here.
        ''' </summary>
        <System.Xml.Serialization.XmlAttributeAttribute(DataType:="nonNegativeInteger")> _
        Public Property Precision() As String
            Get
                Return Me.precisionField
            End Get
            Set(ByVal value As String)
                Me.precisionField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute(DataType:="nonNegativeInteger")> _
        Public Property Scale() As String
            Get
                Return Me.scaleField
            End Get
            Set(ByVal value As String)
                Me.scaleField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlAnyAttributeAttribute()> _
        Public Property AnyAttr() As List(Of System.Xml.XmlAttribute)
            Get
                Return Me.anyAttrField
            End Get
            Set(ByVal value As List(Of System.Xml.XmlAttribute))
                Me.anyAttrField = value
            End Set
        End Property

    End Class

#End Region

End Namespace
