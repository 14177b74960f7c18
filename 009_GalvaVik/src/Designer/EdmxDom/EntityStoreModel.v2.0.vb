' Classes that XmlSerializer maps to and from the store-schema part of an entity data model file
' and to two kinds of diagram connector. The store-schema part covers associations, their ends,
' and entity containers with their entity sets and association sets. Each class keeps its data in
' private fields behind plain get/set properties, and the serialization attributes on each
' property decide whether it becomes an XML attribute, a child element, or nothing. On read, the
' serializer creates each object through its parameterless constructor and then assigns or appends
' the parsed values; on write, it reads the same properties back out. Where a class has Any and
' AnyAttr lists, elements and attributes the mapping does not name are kept in them and written
' back on save.
Imports System.Xml.Serialization
Imports System.ComponentModel

Namespace Designer.EdmxDom

    ''' <summary>
    ''' One end of a store association, normally read from and written as an End element.
    ''' DebuggerStepThrough makes the debugger step over these accessors instead of into them.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "2.0.50727.3082"), _
     XmlTypeAttribute([Namespace]:="http://schemas.microsoft.com/ado/2006/04/edm/ssdl"), _
     DebuggerStepThroughAttribute()> _
    Public Class TAssociationEnd

        ''' <summary>
        ''' EditorBrowsable Never only hides the field from IntelliSense. The field stays Nothing
        ''' unless assigned or read; a Nothing value makes the serializer skip the element. With no
        ''' XmlElement attribute on the property, the element name is the property name,
        ''' Documentation.
        ''' </summary>
        <EditorBrowsableAttribute(EditorBrowsableState.Never)> _
        Private documentationField As TDocumentation

        ''' <summary>
        ''' Each item becomes one OnDelete element with no wrapping element around the group,
        ''' because the property carries XmlElement rather than XmlArray.
        ''' </summary>
        <EditorBrowsableAttribute(EditorBrowsableState.Never)> _
        Private onDeleteField As List(Of TOnAction)

        ''' <summary>
        ''' Child elements whose names match no other member land here on read and are written back
        ''' unchanged on save.
        ''' </summary>
        <EditorBrowsableAttribute(EditorBrowsableState.Never)> _
        Private anyField As List(Of System.Xml.XmlElement)

        ''' <summary>
        ''' String members left as Nothing are omitted from the output rather than written as empty
        ''' attributes.
        ''' </summary>
        <EditorBrowsableAttribute(EditorBrowsableState.Never)> _
        Private roleField As String

        <EditorBrowsableAttribute(EditorBrowsableState.Never)> _
        Private typeField As String

        <EditorBrowsableAttribute(EditorBrowsableState.Never)> _
        Private multiplicityField As TMultiplicity

        ''' <summary>
        ''' Attributes the mapping does not name, including those from other namespaces, are
        ''' gathered here so that a load and save keeps them.
        ''' </summary>
        <EditorBrowsableAttribute(EditorBrowsableState.Never)> _
        Private anyAttrField As List(Of System.Xml.XmlAttribute)

        ''' <summary>
        ''' XmlSerializer needs this parameterless constructor. Creating every list up front lets
        ''' deserialization append to an existing list, and lets callers use Add on a fresh instance
        ''' without a null check.
        ''' </summary>
        Public Sub New()
            ' Fields are Nothing when the constructor starts, so each of these checks passes and
            ' every list is created on each construction.
            If (Me.anyAttrField Is Nothing) Then
                Me.anyAttrField = New List(Of System.Xml.XmlAttribute)()
            End If
            If (Me.anyField Is Nothing) Then
                Me.anyField = New List(Of System.Xml.XmlElement)()
            End If
            If (Me.onDeleteField Is Nothing) Then
                Me.onDeleteField = New List(Of TOnAction)()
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

        <XmlElementAttribute("OnDelete")> _
        Public Property OnDelete() As List(Of TOnAction)
            Get
                Return Me.onDeleteField
            End Get
            Set(ByVal value As List(Of TOnAction))
                ' Nothing is accepted here. The serializer then writes no OnDelete elements, but
                ' code that later calls Add on this property must first assign a new list.
                Me.onDeleteField = value
            End Set
        End Property

        <XmlAnyElementAttribute()> _
        Public Property Any() As List(Of System.Xml.XmlElement)
            Get
                Return Me.anyField
            End Get
            Set(ByVal value As List(Of System.Xml.XmlElement))
                Me.anyField = value
            End Set
        End Property

        <XmlAttributeAttribute()> _
        Public Property Role() As String
            Get
                Return Me.roleField
            End Get
            Set(ByVal value As String)
                Me.roleField = value
            End Set
        End Property

        ''' <summary>
        ''' The brackets only escape the Visual Basic keyword Type; the XML attribute is still named
        ''' Type. It is a plain string, so nothing here checks that it names an existing entity
        ''' type.
        ''' </summary>
        <XmlAttributeAttribute()> _
        Public Property [Type]() As String
            Get
                Return Me.typeField
            End Get
            Set(ByVal value As String)
                Me.typeField = value
            End Set
        End Property

        ''' <summary>
        ''' No MultiplicitySpecified companion exists, so nothing in this class lets a caller
        ''' suppress the attribute apart from its value.
        ''' </summary>
        <XmlAttributeAttribute()> _
        Public Property Multiplicity() As TMultiplicity
            Get
                Return Me.multiplicityField
            End Get
            Set(ByVal value As TMultiplicity)
                Me.multiplicityField = value
            End Set
        End Property

        ''' <summary>
        ''' Combined with Any, this lets an End element pass through a load and save with its
        ''' unmapped content intact.
        ''' </summary>
        <XmlAnyAttributeAttribute()> _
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
    ''' A named store association. Its End list, ReferentialConstraint and Documentation become
    ''' child elements, and Name becomes an attribute.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "2.0.50727.3082"), _
     XmlTypeAttribute([Namespace]:="http://schemas.microsoft.com/ado/2006/04/edm/ssdl"), _
     DebuggerStepThroughAttribute()> _
    Public Class TAssociation

        <EditorBrowsableAttribute(EditorBrowsableState.Never)> _
        Private documentationField As TDocumentation

        ''' <summary>
        ''' Ends are written in list order as repeated End elements. Nothing here limits their
        ''' number or checks that their Role values differ.
        ''' </summary>
        <EditorBrowsableAttribute(EditorBrowsableState.Never)> _
        Private endField As List(Of TAssociationEnd)

        ''' <summary>
        ''' Unlike Documentation, this field is filled in the constructor, so a newly built
        ''' association is written with an empty ReferentialConstraint element. Setting it to
        ''' Nothing leaves the element out.
        ''' </summary>
        <EditorBrowsableAttribute(EditorBrowsableState.Never)> _
        Private referentialConstraintField As TConstraint

        <EditorBrowsableAttribute(EditorBrowsableState.Never)> _
        Private anyField As List(Of System.Xml.XmlElement)

        <EditorBrowsableAttribute(EditorBrowsableState.Never)> _
        Private nameField As String

        <EditorBrowsableAttribute(EditorBrowsableState.Never)> _
        Private anyAttrField As List(Of System.Xml.XmlAttribute)

        Public Sub New()
            If (Me.anyAttrField Is Nothing) Then
                Me.anyAttrField = New List(Of System.Xml.XmlAttribute)()
            End If
            If (Me.anyField Is Nothing) Then
                Me.anyField = New List(Of System.Xml.XmlElement)()
            End If
            ' When an association is read, a parsed ReferentialConstraint element replaces this
            ' placeholder through the setter. If the XML has no such element, the empty
            ' placeholder created here remains.
            If (Me.referentialConstraintField Is Nothing) Then
                Me.referentialConstraintField = New TConstraint()
            End If
            If (Me.endField Is Nothing) Then
                Me.endField = New List(Of TAssociationEnd)()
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

        ''' <summary>
        ''' The brackets escape the keyword End; each list item maps to one End element.
        ''' </summary>
        <XmlElementAttribute("End")> _
        Public Property [End]() As List(Of TAssociationEnd)
            Get
                Return Me.endField
            End Get
            Set(ByVal value As List(Of TAssociationEnd))
                Me.endField = value
            End Set
        End Property

        Public Property ReferentialConstraint() As TConstraint
            Get
                Return Me.referentialConstraintField
            End Get
            Set(ByVal value As TConstraint)
                Me.referentialConstraintField = value
            End Set
        End Property

        <XmlAnyElementAttribute()> _
        Public Property Any() As List(Of System.Xml.XmlElement)
            Get
                Return Me.anyField
            End Get
            Set(ByVal value As List(Of System.Xml.XmlElement))
                Me.anyField = value
            End Set
        End Property

        ''' <summary>
        ''' The association is identified by this Name. Association sets and association connectors
        ''' refer to it only by the same string.
        ''' </summary>
        <XmlAttributeAttribute()> _
        Public Property Name() As String
            Get
                Return Me.nameField
            End Get
            Set(ByVal value As String)
                Me.nameField = value
            End Set
        End Property

        <XmlAnyAttributeAttribute()> _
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
    ''' Entity container holding entity sets and association sets in one mixed list. AnonymousType
    ''' marks it as a type declared inline under its element rather than a named schema type.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "2.0.50727.3082"), _
     XmlTypeAttribute(AnonymousType:=True, [Namespace]:="http://schemas.microsoft.com/ado/2006/04/edm/ssdl"), _
     DebuggerStepThroughAttribute()> _
    Public Class EntityContainer

        <EditorBrowsableAttribute(EditorBrowsableState.Never)> _
        Private documentationField As TDocumentation

        ''' <summary>
        ''' Typed as Object because two element kinds share one list; the attributes on Items decide
        ''' each item's type.
        ''' </summary>
        <EditorBrowsableAttribute(EditorBrowsableState.Never)> _
        Private itemsField As List(Of Object)

        <EditorBrowsableAttribute(EditorBrowsableState.Never)> _
        Private nameField As String

        ''' <summary>
        ''' Only Items needs a list. This class has no Any or AnyAttr members, so unrecognized
        ''' children or attributes of the container are lost when it is read and saved again.
        ''' </summary>
        Public Sub New()
            If (Me.itemsField Is Nothing) Then
                Me.itemsField = New List(Of Object)()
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

        ''' <summary>
        ''' On read, an EntitySet element yields an EntityContainerEntitySet and an AssociationSet
        ''' element yields an EntityContainerAssociationSet, and the document order is kept. On
        ''' write, each item's runtime type picks its element name, so a list of an entity set then
        ''' an association set writes EntitySet then AssociationSet. An item of any other type makes
        ''' Serialize throw InvalidOperationException.
        ''' </summary>
        <XmlElementAttribute("EntitySet", GetType(EntityContainerEntitySet)), _
         XmlElementAttribute("AssociationSet", GetType(EntityContainerAssociationSet))> _
        Public Property Items() As List(Of Object)
            Get
                Return Me.itemsField
            End Get
            Set(ByVal value As List(Of Object))
                Me.itemsField = value
            End Set
        End Property

        <XmlAttributeAttribute()> _
        Public Property Name() As String
            Get
                Return Me.nameField
            End Get
            Set(ByVal value As String)
                Me.nameField = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Binds a store association, named by the Association string, to entity sets through its End
    ''' entries. All links are by name only, so renaming an association or entity set elsewhere does
    ''' not update these strings.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "2.0.50727.3082"), _
     XmlTypeAttribute(AnonymousType:=True, [Namespace]:="http://schemas.microsoft.com/ado/2006/04/edm/ssdl"), _
     DebuggerStepThroughAttribute()> _
    Public Class EntityContainerAssociationSet

        <EditorBrowsableAttribute(EditorBrowsableState.Never)> _
        Private documentationField As TDocumentation

        ''' <summary>
        ''' Each list item becomes one End element, in list order, with no wrapper element.
        ''' </summary>
        <EditorBrowsableAttribute(EditorBrowsableState.Never)> _
        Private endField As List(Of EntityContainerAssociationSetEnd)

        <EditorBrowsableAttribute(EditorBrowsableState.Never)> _
        Private anyField As List(Of System.Xml.XmlElement)

        <EditorBrowsableAttribute(EditorBrowsableState.Never)> _
        Private nameField As String

        <EditorBrowsableAttribute(EditorBrowsableState.Never)> _
        Private associationField As String

        <EditorBrowsableAttribute(EditorBrowsableState.Never)> _
        Private anyAttrField As List(Of System.Xml.XmlAttribute)

        ''' <summary>
        ''' All three lists are created here so that reading and caller code can append straight
        ''' away.
        ''' </summary>
        Public Sub New()
            If (Me.anyAttrField Is Nothing) Then
                Me.anyAttrField = New List(Of System.Xml.XmlAttribute)()
            End If
            If (Me.anyField Is Nothing) Then
                Me.anyField = New List(Of System.Xml.XmlElement)()
            End If
            If (Me.endField Is Nothing) Then
                Me.endField = New List(Of EntityContainerAssociationSetEnd)()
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

        <XmlElementAttribute("End")> _
        Public Property [End]() As List(Of EntityContainerAssociationSetEnd)
            Get
                Return Me.endField
            End Get
            Set(ByVal value As List(Of EntityContainerAssociationSetEnd))
                Me.endField = value
            End Set
        End Property

        <XmlAnyElementAttribute()> _
        Public Property Any() As List(Of System.Xml.XmlElement)
            Get
                Return Me.anyField
            End Get
            Set(ByVal value As List(Of System.Xml.XmlElement))
                Me.anyField = value
            End Set
        End Property

        <XmlAttributeAttribute()> _
        Public Property Name() As String
            Get
                Return Me.nameField
            End Get
            Set(ByVal value As String)
                Me.nameField = value
            End Set
        End Property

        ''' <summary>
        ''' Holds the name of a TAssociation as text; no object reference is kept, and nothing
        ''' checks that the name resolves.
        ''' </summary>
        <XmlAttributeAttribute()> _
        Public Property Association() As String
            Get
                Return Me.associationField
            End Get
            Set(ByVal value As String)
                Me.associationField = value
            End Set
        End Property

        <XmlAnyAttributeAttribute()> _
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
    ''' One end of an association set, pairing a Role with an EntitySet name. It keeps unknown child
    ''' elements through Any, but it has no AnyAttr, so extra attributes on its element do not
    ''' survive a round trip.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "2.0.50727.3082"), _
     XmlTypeAttribute(AnonymousType:=True, [Namespace]:="http://schemas.microsoft.com/ado/2006/04/edm/ssdl"), _
     DebuggerStepThroughAttribute()> _
    Public Class EntityContainerAssociationSetEnd

        <EditorBrowsableAttribute(EditorBrowsableState.Never)> _
        Private documentationField As TDocumentation

        <EditorBrowsableAttribute(EditorBrowsableState.Never)> _
        Private anyField As List(Of System.Xml.XmlElement)

        <EditorBrowsableAttribute(EditorBrowsableState.Never)> _
        Private roleField As String

        <EditorBrowsableAttribute(EditorBrowsableState.Never)> _
        Private entitySetField As String

        ''' <summary>
        ''' Any is the only list this class has, so it is the only member created up front.
        ''' </summary>
        Public Sub New()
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

        <XmlAnyElementAttribute()> _
        Public Property Any() As List(Of System.Xml.XmlElement)
            Get
                Return Me.anyField
            End Get
            Set(ByVal value As List(Of System.Xml.XmlElement))
                Me.anyField = value
            End Set
        End Property

        <XmlAttributeAttribute()> _
        Public Property Role() As String
            Get
                Return Me.roleField
            End Get
            Set(ByVal value As String)
                Me.roleField = value
            End Set
        End Property

        <XmlAttributeAttribute()> _
        Public Property EntitySet() As String
            Get
                Return Me.entitySetField
            End Get
            Set(ByVal value As String)
                Me.entitySetField = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' An entity set entry that can carry attributes both with no namespace and in a second,
    ''' generator namespace. Schema1 and Name1 are the generator-namespace counterparts of Schema
    ''' and Name.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "2.0.50727.3082"), _
     XmlTypeAttribute(AnonymousType:=True, [Namespace]:="http://schemas.microsoft.com/ado/2006/04/edm/ssdl"), _
     DebuggerStepThroughAttribute()> _
    Public Class EntityContainerEntitySet

        <EditorBrowsableAttribute(EditorBrowsableState.Never)> _
        Private documentationField As TDocumentation

        ''' <summary>
        ''' Maps to a DefiningQuery child element whose text content is this string; Nothing leaves
        ''' the element out.
        ''' </summary>
        <EditorBrowsableAttribute(EditorBrowsableState.Never)> _
        Private definingQueryField As String

        <EditorBrowsableAttribute(EditorBrowsableState.Never)> _
        Private anyField As List(Of System.Xml.XmlElement)

        <EditorBrowsableAttribute(EditorBrowsableState.Never)> _
        Private nameField As String

        <EditorBrowsableAttribute(EditorBrowsableState.Never)> _
        Private entityTypeField As String

        <EditorBrowsableAttribute(EditorBrowsableState.Never)> _
        Private tableField As String

        ''' <summary>
        ''' TSourceType is written as an attribute value and is paired with a separate presence flag
        ''' below, which covers the case where it has no Nothing value to stand for "absent".
        ''' </summary>
        <EditorBrowsableAttribute(EditorBrowsableState.Never)> _
        Private typeField As TSourceType

        ''' <summary>
        ''' The serializer links this flag to Type by its name suffix, Specified, and it decides
        ''' whether the Type attribute appears.
        ''' </summary>
        <EditorBrowsableAttribute(EditorBrowsableState.Never)> _
        Private typeFieldSpecified As Boolean

        <EditorBrowsableAttribute(EditorBrowsableState.Never)> _
        Private schemaField As String

        <EditorBrowsableAttribute(EditorBrowsableState.Never)> _
        Private schema1Field As String

        <EditorBrowsableAttribute(EditorBrowsableState.Never)> _
        Private name1Field As String

        <EditorBrowsableAttribute(EditorBrowsableState.Never)> _
        Private anyAttrField As List(Of System.Xml.XmlAttribute)

        ''' <summary>
        ''' Type, Schema1 and Name1 need no setup here. Type's presence is governed by
        ''' TypeSpecified, and the two strings start as Nothing and are omitted.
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

        Public Property DefiningQuery() As String
            Get
                Return Me.definingQueryField
            End Get
            Set(ByVal value As String)
                Me.definingQueryField = value
            End Set
        End Property

        <XmlAnyElementAttribute()> _
        Public Property Any() As List(Of System.Xml.XmlElement)
            Get
                Return Me.anyField
            End Get
            Set(ByVal value As List(Of System.Xml.XmlElement))
                Me.anyField = value
            End Set
        End Property

        <XmlAttributeAttribute()> _
        Public Property Name() As String
            Get
                Return Me.nameField
            End Get
            Set(ByVal value As String)
                Me.nameField = value
            End Set
        End Property

        <XmlAttributeAttribute()> _
        Public Property EntityType() As String
            Get
                Return Me.entityTypeField
            End Get
            Set(ByVal value As String)
                Me.entityTypeField = value
            End Set
        End Property

        <XmlAttributeAttribute()> _
        Public Property Table() As String
            Get
                Return Me.tableField
            End Get
            Set(ByVal value As String)
                Me.tableField = value
            End Set
        End Property

        ''' <summary>
        ''' Written as a namespace-qualified Type attribute in the generator namespace, and only
        ''' when TypeSpecified is True.
        ''' </summary>
        <XmlAttributeAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Qualified, [Namespace]:="http://schemas.microsoft.com/ado/2007/12/edm/EntityStoreSchemaGenerator")> _
        Public Property [Type]() As TSourceType
            Get
                Return Me.typeField
            End Get
            Set(ByVal value As TSourceType)
                Me.typeField = value
            End Set
        End Property

        ''' <summary>
        ''' XmlIgnore keeps the flag itself out of the XML. The serializer sets it to True when a
        ''' Type attribute is read. Assigning Type while leaving this flag False writes no
        ''' attribute, so reading that output back returns Type at its default.
        ''' </summary>
        <XmlIgnoreAttribute()> _
        Public Property TypeSpecified() As Boolean
            Get
                Return Me.typeFieldSpecified
            End Get
            Set(ByVal value As Boolean)
                Me.typeFieldSpecified = value
            End Set
        End Property

        ''' <summary>
        ''' Unqualified, so this attribute is written with no namespace and is kept apart from
        ''' Schema1, although both have the local name Schema.
        ''' </summary>
        <XmlAttributeAttribute()> _
        Public Property Schema() As String
            Get
                Return Me.schemaField
            End Get
            Set(ByVal value As String)
                Me.schemaField = value
            End Set
        End Property

        ''' <summary>
        ''' Same local name as Schema, but qualified in the generator namespace, so one element can
        ''' carry both and each lands in its own property. On write, the serializer declares a
        ''' prefix for that namespace if none is supplied.
        ''' </summary>
        <XmlAttributeAttribute("Schema", Form:=System.Xml.Schema.XmlSchemaForm.Qualified, [Namespace]:="http://schemas.microsoft.com/ado/2007/12/edm/EntityStoreSchemaGenerator")> _
        Public Property Schema1() As String
            Get
                Return Me.schema1Field
            End Get
            Set(ByVal value As String)
                Me.schema1Field = value
            End Set
        End Property

        ''' <summary>
        ''' Pairs with Name in the same way: a plain Name attribute fills Name, and a
        ''' generator-qualified Name attribute fills Name1.
        ''' </summary>
        <XmlAttributeAttribute("Name", Form:=System.Xml.Schema.XmlSchemaForm.Qualified, [Namespace]:="http://schemas.microsoft.com/ado/2007/12/edm/EntityStoreSchemaGenerator")> _
        Public Property Name1() As String
            Get
                Return Me.name1Field
            End Get
            Set(ByVal value As String)
                Me.name1Field = value
            End Set
        End Property

        <XmlAnyAttributeAttribute()> _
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
    ''' Diagram connector for an inheritance line, identified by the EntityType string and routed
    ''' through the points in ConnectorPoint. It lives in the edmx namespace and has no Any members,
    ''' so unknown content on it is not kept.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "2.0.50727.3082"), _
     XmlTypeAttribute([Namespace]:="http://schemas.microsoft.com/ado/2007/06/edmx"), _
     DebuggerStepThroughAttribute()> _
    Public Class TInheritanceConnector

        ''' <summary>
        ''' Points become repeated ConnectorPoint elements, and the list order is kept as element
        ''' order in both directions.
        ''' </summary>
        <EditorBrowsableAttribute(EditorBrowsableState.Never)> _
        Private connectorPointField As List(Of TConnectorPoint)

        <EditorBrowsableAttribute(EditorBrowsableState.Never)> _
        Private entityTypeField As String

        ''' <summary>
        ''' A Boolean cannot say "absent", so the paired Specified field records whether the
        ''' attribute appears at all.
        ''' </summary>
        <EditorBrowsableAttribute(EditorBrowsableState.Never)> _
        Private manuallyRoutedField As Boolean

        <EditorBrowsableAttribute(EditorBrowsableState.Never)> _
        Private manuallyRoutedFieldSpecified As Boolean

        Public Sub New()
            If (Me.connectorPointField Is Nothing) Then
                Me.connectorPointField = New List(Of TConnectorPoint)()
            End If
        End Sub

        <XmlElementAttribute("ConnectorPoint")> _
        Public Property ConnectorPoint() As List(Of TConnectorPoint)
            Get
                Return Me.connectorPointField
            End Get
            Set(ByVal value As List(Of TConnectorPoint))
                Me.connectorPointField = value
            End Set
        End Property

        <XmlAttributeAttribute()> _
        Public Property EntityType() As String
            Get
                Return Me.entityTypeField
            End Get
            Set(ByVal value As String)
                Me.entityTypeField = value
            End Set
        End Property

        ''' <summary>
        ''' Setting this to True while ManuallyRoutedSpecified stays False writes no attribute, so
        ''' reloading gives False. Both must be set for True to be stored.
        ''' </summary>
        <XmlAttributeAttribute()> _
        Public Property ManuallyRouted() As Boolean
            Get
                Return Me.manuallyRoutedField
            End Get
            Set(ByVal value As Boolean)
                Me.manuallyRoutedField = value
            End Set
        End Property

        ''' <summary>
        ''' XmlIgnore keeps the flag out of the XML. The serializer sets it to True on read whenever
        ''' a ManuallyRouted attribute is present, whatever its value.
        ''' </summary>
        <XmlIgnoreAttribute()> _
        Public Property ManuallyRoutedSpecified() As Boolean
            Get
                Return Me.manuallyRoutedFieldSpecified
            End Get
            Set(ByVal value As Boolean)
                Me.manuallyRoutedFieldSpecified = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' One coordinate pair on a connector route. No constructor is declared, so the default one
    ''' leaves both values at 0.0.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "2.0.50727.3082"), _
     XmlTypeAttribute([Namespace]:="http://schemas.microsoft.com/ado/2007/06/edmx"), _
     DebuggerStepThroughAttribute()> _
    Public Class TConnectorPoint

        <EditorBrowsableAttribute(EditorBrowsableState.Never)> _
        Private pointXField As Double

        <EditorBrowsableAttribute(EditorBrowsableState.Never)> _
        Private pointYField As Double

        ''' <summary>
        ''' With no Specified companion, both coordinates are always written, zero included, using
        ''' the serializer's culture-independent number format.
        ''' </summary>
        <XmlAttributeAttribute()> _
        Public Property PointX() As Double
            Get
                Return Me.pointXField
            End Get
            Set(ByVal value As Double)
                Me.pointXField = value
            End Set
        End Property

        <XmlAttributeAttribute()> _
        Public Property PointY() As Double
            Get
                Return Me.pointYField
            End Get
            Set(ByVal value As Double)
                Me.pointYField = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Same shape as TInheritanceConnector, but keyed by an Association name instead of an entity
    ''' type.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "2.0.50727.3082"), _
     XmlTypeAttribute([Namespace]:="http://schemas.microsoft.com/ado/2007/06/edmx"), _
     DebuggerStepThroughAttribute()> _
    Public Class TAssociationConnector

        <EditorBrowsableAttribute(EditorBrowsableState.Never)> _
        Private connectorPointField As List(Of TConnectorPoint)

        <EditorBrowsableAttribute(EditorBrowsableState.Never)> _
        Private associationField As String

        <EditorBrowsableAttribute(EditorBrowsableState.Never)> _
        Private manuallyRoutedField As Boolean

        <EditorBrowsableAttribute(EditorBrowsableState.Never)> _
        Private manuallyRoutedFieldSpecified As Boolean

        ''' <summary>
        ''' The point list is created up front so that read points are appended to it and callers
        ''' can add points directly.
        ''' </summary>
        Public Sub New()
            If (Me.connectorPointField Is Nothing) Then
                Me.connectorPointField = New List(Of TConnectorPoint)()
            End If
        End Sub

        <XmlElementAttribute("ConnectorPoint")> _
        Public Property ConnectorPoint() As List(Of TConnectorPoint)
            Get
                Return Me.connectorPointField
            End Get
            Set(ByVal value As List(Of TConnectorPoint))
                Me.connectorPointField = value
            End Set
        End Property

        <XmlAttributeAttribute()> _
        Public Property Association() As String
            Get
                Return Me.associationField
            End Get
            Set(ByVal value As String)
                Me.associationField = value
            End Set
        End Property

        ''' <summary>
        ''' Follows the same presence rule as on TInheritanceConnector: without
        ''' ManuallyRoutedSpecified set to True, this value is never written.
        ''' </summary>
        <XmlAttributeAttribute()> _
        Public Property ManuallyRouted() As Boolean
            Get
                Return Me.manuallyRoutedField
            End Get
            Set(ByVal value As Boolean)
                Me.manuallyRoutedField = value
            End Set
        End Property

        <XmlIgnoreAttribute()> _
        Public Property ManuallyRoutedSpecified() As Boolean
            Get
                Return Me.manuallyRoutedFieldSpecified
            End Get
            Set(ByVal value As Boolean)
                Me.manuallyRoutedFieldSpecified = value
            End Set
        End Property
    End Class

End Namespace
