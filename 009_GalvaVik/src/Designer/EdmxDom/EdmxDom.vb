' Plain data classes that the standard XmlSerializer reads from and writes to XML for an entity
' model document and part of its mapping section. Parent classes hold their children directly:
' entity types hold key references and properties, associations hold ends and a referential
' constraint, complex types hold properties, and nearly every class can carry a shared
' documentation block. Constructors create most list members up front, so callers and the
' serializer can add entries without checking for Nothing. Which optional attributes appear in the
' output depends on Nothing checks, DefaultValue attributes and paired Specified flags. The Any
' and AnyAttr catch-all lists keep unrecognised elements and attributes, so they survive a read
' and write.
#Region " Imports "
Imports GalvaVik.Designer.EdmxDom
#End Region

Namespace Designer.EdmxDom

    ' <TEntityType Name="SalesOrderDetail" xmlns="http://schemas.microsoft.com/ado/2006/04/edm">
    '       
    '        <PropertyRef Name="SalesOrderID"/>
    '        <PropertyRef Name="SalesOrderDetailID"/>
    '         
    '        <Property Name="SalesOrderDetailID" Type="Int32" Nullable="false" 
    '                  StoreGeneratedPattern="Identity"/>
    '        <NavigationProperty Name="SalesOrderHeader" 
    '                 Relationship="AdventureWorksModel.FK_SalesOrderDetail_SalesOrderHeader_SalesOrderID" 
    '                 FromRole="SalesOrderDetail" ToRole="SalesOrderHeader"/>
    ' 
    '</TEntityType>

    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "2.0.50727.3082"), _
    System.Diagnostics.DebuggerStepThroughAttribute(), _
    System.Xml.Serialization.XmlTypeAttribute(TypeName:="TEntityType", [Namespace]:="http://schemas.microsoft.com/ado/2006/04/edm")> _
    Public Class TEntityType1
        
        ''' <summary>
        ''' The XmlType name maps this class to the TEntityType schema type, so the trailing 1 of
        ''' the class name never shows in the XML. XmlSerializer writes the child elements in the
        ''' order the members are declared: Documentation, then the Key wrapper, then the mixed
        ''' property list, then the unmatched elements. Documentation stays Nothing until something
        ''' assigns it or a document supplies it, and while it is Nothing no Documentation element
        ''' is written.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
        Private documentationField As TDocumentation1
        
        ''' <summary>
        ''' The constructor does not create this list, unlike the other lists in this class. Key is
        ''' therefore Nothing on a new instance, and a caller must assign a list before adding key
        ''' references. While it is Nothing, no Key element is written.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
        Private keyField As System.Collections.Generic.List(Of TPropertyRef1)
        
        ''' <summary>
        ''' Property and NavigationProperty children share this one list, so their relative order in
        ''' the document survives a round trip. For example, a NavigationProperty placed between two
        ''' Property elements comes back out between them.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
        Private itemsField As System.Collections.Generic.List(Of Object)
        
        ''' <summary>
        ''' Receives any child element that matches no other member, so content from extensions is
        ''' kept and written back after the known elements.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
        Private anyField As System.Collections.Generic.List(Of System.Xml.XmlElement)
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
        Private nameField As String
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
        Private baseTypeField As String
        
        ''' <summary>
        ''' This value matches the DefaultValue(False) on Abstract; the constructor sets it
        ''' explicitly to the same value.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
        Private abstractField As Boolean
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
        Private typeAccessField As TPublicOrInternalAccess
        
        ''' <summary>
        ''' The Specified suffix is the naming pattern XmlSerializer looks for. It decides whether
        ''' TypeAccess is present at all, independent of its enum value.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
        Private typeAccessFieldSpecified As Boolean
        
        ''' <summary>
        ''' Receives every attribute that matches no declared member, for example one in a foreign
        ''' namespace, so it is written back unchanged.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
        Private anyAttrField As System.Collections.Generic.List(Of System.Xml.XmlAttribute)
        
        ''' <summary>
        ''' Creating the collections here lets callers and the serializer append to them straight
        ''' away. Key is not created here, so it alone starts as Nothing.
        ''' </summary>
        Public Sub New()
            MyBase.New()
            ' On a freshly constructed object every field is still Nothing, so each of these
            ' checks passes and each listed collection starts empty.
            If (Me.anyAttrField Is Nothing) Then
                Me.anyAttrField = New System.Collections.Generic.List(Of System.Xml.XmlAttribute)
            End If
            If (Me.anyField Is Nothing) Then
                Me.anyField = New System.Collections.Generic.List(Of System.Xml.XmlElement)
            End If
            If (Me.itemsField Is Nothing) Then
                Me.itemsField = New System.Collections.Generic.List(Of Object)
            End If
            ' This keeps the field in line with DefaultValue(False). A document without an
            ' Abstract attribute then reads as False, and a False value is omitted on write, so
            ' reading and writing agree.
            Me.abstractField = false
        End Sub
        
        Public Property Documentation() As TDocumentation1
            Get
                Return Me.documentationField
            End Get
            Set
                Me.documentationField = value
            End Set
        End Property
        
        ''' <summary>
        ''' Produces a Key wrapper element with one PropertyRef child per list entry, as in the
        ''' sample above. Because IsNullable is False, no xsi:nil marker is produced for entries.
        ''' </summary>
        <System.Xml.Serialization.XmlArrayItemAttribute("PropertyRef", IsNullable:=false)> _
        Public Property Key() As System.Collections.Generic.List(Of TPropertyRef1)
            Get
                Return Me.keyField
            End Get
            Set
                Me.keyField = value
            End Set
        End Property
        
        ''' <summary>
        ''' Both mappings feed one list. On read, the element name picks the class: Property gives
        ''' TEntityProperty1 and NavigationProperty gives TNavigationProperty1. On write, each
        ''' entry's runtime type picks the element name. An entry of any other type cannot be
        ''' serialized, so only these two classes belong here. There is no wrapper element, so
        ''' entries sit directly under the entity type.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute("NavigationProperty", GetType(TNavigationProperty1)), _
         System.Xml.Serialization.XmlElementAttribute("Property", GetType(TEntityProperty1))> _
        Public Property Items() As System.Collections.Generic.List(Of Object)
            Get
                Return Me.itemsField
            End Get
            Set
                Me.itemsField = value
            End Set
        End Property
        
        ''' <summary>
        ''' This attribute has no name filter, so it catches every unmatched child element, whatever
        ''' its namespace.
        ''' </summary>
        <System.Xml.Serialization.XmlAnyElementAttribute()> _
        Public Property [Any]() As System.Collections.Generic.List(Of System.Xml.XmlElement)
            Get
                Return Me.anyField
            End Get
            Set
                Me.anyField = value
            End Set
        End Property
        
        ''' <summary>
        ''' Read and written as a plain attribute. A Nothing value is simply left out of the output.
        ''' </summary>
        <System.Xml.Serialization.XmlAttributeAttribute()> _
        Public Property Name() As String
            Get
                Return Me.nameField
            End Get
            Set
                Me.nameField = value
            End Set
        End Property
        
        ''' <summary>
        ''' The value is held only as text; nothing here resolves it to another TEntityType1
        ''' instance.
        ''' </summary>
        <System.Xml.Serialization.XmlAttributeAttribute()> _
        Public Property BaseType() As String
            Get
                Return Me.baseTypeField
            End Get
            Set
                Me.baseTypeField = value
            End Set
        End Property
        
        ''' <summary>
        ''' Because of DefaultValue(False), the only form ever written is Abstract="true". For
        ''' example, an entity type left at False produces no Abstract attribute at all.
        ''' </summary>
        <System.Xml.Serialization.XmlAttributeAttribute(), _
         System.ComponentModel.DefaultValueAttribute(false)> _
        Public Property [Abstract]() As Boolean
            Get
                Return Me.abstractField
            End Get
            Set
                Me.abstractField = value
            End Set
        End Property
        
        ''' <summary>
        ''' Written as a qualified attribute in the code-generation namespace, so it carries that
        ''' namespace's prefix instead of belonging to the element. It is emitted only when
        ''' TypeAccessSpecified is True.
        ''' </summary>
        <System.Xml.Serialization.XmlAttributeAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Qualified, [Namespace]:="http://schemas.microsoft.com/ado/2006/04/codegeneration")> _
        Public Property TypeAccess() As TPublicOrInternalAccess
            Get
                Return Me.typeAccessField
            End Get
            Set
                Me.typeAccessField = value
            End Set
        End Property
        
        ''' <summary>
        ''' XmlSerializer sets this to True when it reads a TypeAccess attribute, and checks it
        ''' before writing one. XmlIgnore keeps the flag itself out of the XML. Assigning TypeAccess
        ''' while this stays False writes nothing, so callers must set both.
        ''' </summary>
        <System.Xml.Serialization.XmlIgnoreAttribute()> _
        Public Property TypeAccessSpecified() As Boolean
            Get
                Return Me.typeAccessFieldSpecified
            End Get
            Set
                Me.typeAccessFieldSpecified = value
            End Set
        End Property
        
        ''' <summary>
        ''' The serializer matches the named attributes first, so Name, BaseType, Abstract and
        ''' TypeAccess never end up in this list.
        ''' </summary>
        <System.Xml.Serialization.XmlAnyAttributeAttribute()> _
        Public Property AnyAttr() As System.Collections.Generic.List(Of System.Xml.XmlAttribute)
            Get
                Return Me.anyAttrField
            End Get
            Set
                Me.anyAttrField = value
            End Set
        End Property
    End Class
    
    ''' <summary>
    ''' An association names its ends, an optional referential constraint and any unrecognised
    ''' content. It maps to the TAssociation schema type. DebuggerStepThrough makes the debugger
    ''' step over these accessors, as it does on every class here.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "2.0.50727.3082"), _
     System.Diagnostics.DebuggerStepThroughAttribute(), _
     System.Xml.Serialization.XmlTypeAttribute(TypeName:="TAssociation", [Namespace]:="http://schemas.microsoft.com/ado/2006/04/edm")> _
    Public Class TAssociation1
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
        Private documentationField As TDocumentation1
        
        ''' <summary>
        ''' Created in the constructor, so ends can be appended without first assigning a list.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
        Private endField As System.Collections.Generic.List(Of TAssociationEnd1)
        
        ''' <summary>
        ''' Left as Nothing until something assigns it or a document supplies it. While it is
        ''' Nothing, no ReferentialConstraint element is written.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
        Private referentialConstraintField As TConstraint1
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
        Private anyField As System.Collections.Generic.List(Of System.Xml.XmlElement)
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
        Private nameField As String
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
        Private anyAttrField As System.Collections.Generic.List(Of System.Xml.XmlAttribute)
        
        ''' <summary>
        ''' Only the three list fields are created here, so Documentation, ReferentialConstraint and
        ''' Name start as Nothing.
        ''' </summary>
        Public Sub New()
            MyBase.New()
            If (Me.anyAttrField Is Nothing) Then
                Me.anyAttrField = New System.Collections.Generic.List(Of System.Xml.XmlAttribute)
            End If
            If (Me.anyField Is Nothing) Then
                Me.anyField = New System.Collections.Generic.List(Of System.Xml.XmlElement)
            End If
            If (Me.endField Is Nothing) Then
                Me.endField = New System.Collections.Generic.List(Of TAssociationEnd1)
            End If
        End Sub
        
        Public Property Documentation() As TDocumentation1
            Get
                Return Me.documentationField
            End Get
            Set
                Me.documentationField = value
            End Set
        End Property
        
        ''' <summary>
        ''' With no wrapper element, each entry becomes its own End element directly under the
        ''' association, in list order. Nothing here limits how many entries the list may hold.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute("End")> _
        Public Property [End]() As System.Collections.Generic.List(Of TAssociationEnd1)
            Get
                Return Me.endField
            End Get
            Set
                Me.endField = value
            End Set
        End Property
        
        ''' <summary>
        ''' This property has no XML attribute, so the serializer maps it to a child element named
        ''' after the property.
        ''' </summary>
        Public Property ReferentialConstraint() As TConstraint1
            Get
                Return Me.referentialConstraintField
            End Get
            Set
                Me.referentialConstraintField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlAnyElementAttribute()> _
        Public Property [Any]() As System.Collections.Generic.List(Of System.Xml.XmlElement)
            Get
                Return Me.anyField
            End Get
            Set
                Me.anyField = value
            End Set
        End Property
        
        ''' <summary>
        ''' A Nothing value writes no Name attribute.
        ''' </summary>
        <System.Xml.Serialization.XmlAttributeAttribute()> _
        Public Property Name() As String
            Get
                Return Me.nameField
            End Get
            Set
                Me.nameField = value
            End Set
        End Property
        
        ''' <summary>
        ''' Receives attributes other than Name.
        ''' </summary>
        <System.Xml.Serialization.XmlAnyAttributeAttribute()> _
        Public Property AnyAttr() As System.Collections.Generic.List(Of System.Xml.XmlAttribute)
            Get
                Return Me.anyAttrField
            End Get
            Set
                Me.anyAttrField = value
            End Set
        End Property
    End Class
    
    ''' <summary>
    ''' No TypeName is given, so the class name itself is the schema type name. Unlike TEntityType1,
    ''' this type has no key and no navigation items, only a flat list of Property elements.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "2.0.50727.3082"), _
     System.Diagnostics.DebuggerStepThroughAttribute(), _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://schemas.microsoft.com/ado/2006/04/edm")> _
    Public Class TComplexType
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
        Private documentationField As TDocumentation1
        
        ''' <summary>
        ''' Created in the constructor, so properties can be added to a new complex type right away.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
        Private propertyField As System.Collections.Generic.List(Of TComplexTypeProperty)
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
        Private anyField As System.Collections.Generic.List(Of System.Xml.XmlElement)
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
        Private nameField As String
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
        Private typeAccessField As TPublicOrInternalAccess
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
        Private typeAccessFieldSpecified As Boolean
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
        Private anyAttrField As System.Collections.Generic.List(Of System.Xml.XmlAttribute)
        
        ''' <summary>
        ''' Documentation, Name and TypeAccess are not touched here and keep their defaults:
        ''' Nothing, or the enum's zero value.
        ''' </summary>
        Public Sub New()
            MyBase.New()
            If (Me.anyAttrField Is Nothing) Then
                Me.anyAttrField = New System.Collections.Generic.List(Of System.Xml.XmlAttribute)
            End If
            If (Me.anyField Is Nothing) Then
                Me.anyField = New System.Collections.Generic.List(Of System.Xml.XmlElement)
            End If
            If (Me.propertyField Is Nothing) Then
                Me.propertyField = New System.Collections.Generic.List(Of TComplexTypeProperty)
            End If
        End Sub
        
        Public Property Documentation() As TDocumentation1
            Get
                Return Me.documentationField
            End Get
            Set
                Me.documentationField = value
            End Set
        End Property
        
        ''' <summary>
        ''' Each TComplexTypeProperty becomes its own Property element with no wrapper, written in
        ''' list order. An empty list writes no Property elements.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute("Property")> _
        Public Property [Property]() As System.Collections.Generic.List(Of TComplexTypeProperty)
            Get
                Return Me.propertyField
            End Get
            Set
                Me.propertyField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlAnyElementAttribute()> _
        Public Property [Any]() As System.Collections.Generic.List(Of System.Xml.XmlElement)
            Get
                Return Me.anyField
            End Get
            Set
                Me.anyField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlAttributeAttribute()> _
        Public Property Name() As String
            Get
                Return Me.nameField
            End Get
            Set
                Me.nameField = value
            End Set
        End Property
        
        ''' <summary>
        ''' The same qualified code-generation attribute as on TEntityType1, and it is likewise
        ''' written only when TypeAccessSpecified is True.
        ''' </summary>
        <System.Xml.Serialization.XmlAttributeAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Qualified, [Namespace]:="http://schemas.microsoft.com/ado/2006/04/codegeneration")> _
        Public Property TypeAccess() As TPublicOrInternalAccess
            Get
                Return Me.typeAccessField
            End Get
            Set
                Me.typeAccessField = value
            End Set
        End Property
        
        ''' <summary>
        ''' After reading a document that has no TypeAccess attribute, this stays False and
        ''' TypeAccess holds the enum's zero value. Checking this flag is therefore the only way to
        ''' tell a missing attribute from an explicit one.
        ''' </summary>
        <System.Xml.Serialization.XmlIgnoreAttribute()> _
        Public Property TypeAccessSpecified() As Boolean
            Get
                Return Me.typeAccessFieldSpecified
            End Get
            Set
                Me.typeAccessFieldSpecified = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlAnyAttributeAttribute()> _
        Public Property AnyAttr() As System.Collections.Generic.List(Of System.Xml.XmlAttribute)
            Get
                Return Me.anyAttrField
            End Get
            Set
                Me.anyAttrField = value
            End Set
        End Property
    End Class
    
    ''' <summary>
    ''' Documentation block used by every class here that has a Documentation property. Summary and
    ''' LongDescription are held as raw XmlElement values rather than strings, so any markup inside
    ''' them is kept exactly as read.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "2.0.50727.3082"), _
     System.Diagnostics.DebuggerStepThroughAttribute(), _
     System.Xml.Serialization.XmlTypeAttribute(TypeName:="TDocumentation", [Namespace]:="http://schemas.microsoft.com/ado/2006/04/edm")> _
    Public Class TDocumentation1
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
        Private summaryField As System.Xml.XmlElement
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
        Private longDescriptionField As System.Xml.XmlElement
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
        Private anyAttrField As System.Collections.Generic.List(Of System.Xml.XmlAttribute)
        
        Public Sub New()
            MyBase.New()
            ' Only the attribute list needs creating, because the two element members hold single
            ' elements, not lists.
            If (Me.anyAttrField Is Nothing) Then
                Me.anyAttrField = New System.Collections.Generic.List(Of System.Xml.XmlAttribute)
            End If
        End Sub
        
        ''' <summary>
        ''' With both a name and a namespace, this catches only a Summary element in the model
        ''' namespace and stores the whole element. Callers read its text through the XmlElement,
        ''' for example InnerText.
        ''' </summary>
        <System.Xml.Serialization.XmlAnyElementAttribute(Name:="Summary", [Namespace]:="http://schemas.microsoft.com/ado/2006/04/edm")> _
        Public Property Summary() As System.Xml.XmlElement
            Get
                Return Me.summaryField
            End Get
            Set
                Me.summaryField = value
            End Set
        End Property
        
        ''' <summary>
        ''' Matched the same way as Summary. Both stay Nothing when their element is absent.
        ''' </summary>
        <System.Xml.Serialization.XmlAnyElementAttribute(Name:="LongDescription", [Namespace]:="http://schemas.microsoft.com/ado/2006/04/edm")> _
        Public Property LongDescription() As System.Xml.XmlElement
            Get
                Return Me.longDescriptionField
            End Get
            Set
                Me.longDescriptionField = value
            End Set
        End Property
        
        ''' <summary>
        ''' This class has no catch-all element list, so child elements other than Summary and
        ''' LongDescription have no member to land in and are dropped on read. Unknown attributes,
        ''' by contrast, are kept here.
        ''' </summary>
        <System.Xml.Serialization.XmlAnyAttributeAttribute()> _
        Public Property AnyAttr() As System.Collections.Generic.List(Of System.Xml.XmlAttribute)
            Get
                Return Me.anyAttrField
            End Get
            Set
                Me.anyAttrField = value
            End Set
        End Property
    End Class
    
    ''' <summary>
    ''' Names one key property of an entity type, and only its Name attribute is mapped. With no
    ''' constructor and no catch-all lists, any other attributes or children of a PropertyRef are
    ''' not kept.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "2.0.50727.3082"), _
     System.Diagnostics.DebuggerStepThroughAttribute(), _
     System.Xml.Serialization.XmlTypeAttribute(TypeName:="TPropertyRef", [Namespace]:="http://schemas.microsoft.com/ado/2006/04/edm")> _
    Public Class TPropertyRef1
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
        Private nameField As String
        
        ''' <summary>
        ''' The name is stored as given; nothing here checks that it matches a Property of the
        ''' owning entity type.
        ''' </summary>
        <System.Xml.Serialization.XmlAttributeAttribute()> _
        Public Property Name() As String
            Get
                Return Me.nameField
            End Get
            Set
                Me.nameField = value
            End Set
        End Property
    End Class
    
    ''' <summary>
    ''' One end of an association, holding its role name, the entity type it refers to, its
    ''' multiplicity and any OnDelete actions.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "2.0.50727.3082"), _
     System.Diagnostics.DebuggerStepThroughAttribute(), _
     System.Xml.Serialization.XmlTypeAttribute(TypeName:="TAssociationEnd", [Namespace]:="http://schemas.microsoft.com/ado/2006/04/edm")> _
    Public Class TAssociationEnd1
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
        Private documentationField As TDocumentation1
        
        ''' <summary>
        ''' Created in the constructor, so an end with no actions simply writes no OnDelete
        ''' elements.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
        Private onDeleteField As System.Collections.Generic.List(Of TOnAction1)
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
        Private anyField As System.Collections.Generic.List(Of System.Xml.XmlElement)
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
        Private roleField As String
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
        Private typeField As String
        
        ''' <summary>
        ''' This field has no Specified partner and no DefaultValue. Multiplicity is therefore
        ''' always written, and if it was never set the enum's zero value goes out.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
        Private multiplicityField As TMultiplicity1
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
        Private anyAttrField As System.Collections.Generic.List(Of System.Xml.XmlAttribute)
        
        ''' <summary>
        ''' Role, Type and Multiplicity are not set here. A new end writes whatever the defaults
        ''' are, and the two strings are omitted while they are Nothing.
        ''' </summary>
        Public Sub New()
            MyBase.New()
            If (Me.anyAttrField Is Nothing) Then
                Me.anyAttrField = New System.Collections.Generic.List(Of System.Xml.XmlAttribute)
            End If
            If (Me.anyField Is Nothing) Then
                Me.anyField = New System.Collections.Generic.List(Of System.Xml.XmlElement)
            End If
            If (Me.onDeleteField Is Nothing) Then
                Me.onDeleteField = New System.Collections.Generic.List(Of TOnAction1)
            End If
        End Sub
        
        Public Property Documentation() As TDocumentation1
            Get
                Return Me.documentationField
            End Get
            Set
                Me.documentationField = value
            End Set
        End Property
        
        ''' <summary>
        ''' A flat list: each TOnAction1 becomes its own OnDelete child element, in list order.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute("OnDelete")> _
        Public Property OnDelete() As System.Collections.Generic.List(Of TOnAction1)
            Get
                Return Me.onDeleteField
            End Get
            Set
                Me.onDeleteField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlAnyElementAttribute()> _
        Public Property [Any]() As System.Collections.Generic.List(Of System.Xml.XmlElement)
            Get
                Return Me.anyField
            End Get
            Set
                Me.anyField = value
            End Set
        End Property
        
        ''' <summary>
        ''' Held as plain text. The ends of an association are not checked against each other here.
        ''' </summary>
        <System.Xml.Serialization.XmlAttributeAttribute()> _
        Public Property Role() As String
            Get
                Return Me.roleField
            End Get
            Set
                Me.roleField = value
            End Set
        End Property
        
        ''' <summary>
        ''' An entity type name held as text; it is not resolved to a TEntityType1 instance here.
        ''' </summary>
        <System.Xml.Serialization.XmlAttributeAttribute()> _
        Public Property Type() As String
            Get
                Return Me.typeField
            End Get
            Set
                Me.typeField = value
            End Set
        End Property
        
        ''' <summary>
        ''' Written on every serialization, as explained at the field.
        ''' </summary>
        <System.Xml.Serialization.XmlAttributeAttribute()> _
        Public Property Multiplicity() As TMultiplicity1
            Get
                Return Me.multiplicityField
            End Get
            Set
                Me.multiplicityField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlAnyAttributeAttribute()> _
        Public Property AnyAttr() As System.Collections.Generic.List(Of System.Xml.XmlAttribute)
            Get
                Return Me.anyAttrField
            End Get
            Set
                Me.anyAttrField = value
            End Set
        End Property
    End Class
    
    ''' <summary>
    ''' The referential constraint of an association. It holds a principal and a dependent role
    ''' element, plus optional documentation and unrecognised content.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "2.0.50727.3082"), _
     System.Diagnostics.DebuggerStepThroughAttribute(), _
     System.Xml.Serialization.XmlTypeAttribute(TypeName:="TConstraint", [Namespace]:="http://schemas.microsoft.com/ado/2006/04/edm")> _
    Public Class TConstraint1
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
        Private documentationField As TDocumentation1
        
        ''' <summary>
        ''' Principal and Dependent are not created in the constructor. Both are Nothing on a new
        ''' instance, and their elements are omitted until they are assigned.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
        Private principalField As TReferentialConstraintRoleElement1
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
        Private dependentField As TReferentialConstraintRoleElement1
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
        Private anyField As System.Collections.Generic.List(Of System.Xml.XmlElement)
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
        Private anyAttrField As System.Collections.Generic.List(Of System.Xml.XmlAttribute)
        
        ''' <summary>
        ''' Only the two catch-all lists are created here.
        ''' </summary>
        Public Sub New()
            MyBase.New()
            If (Me.anyAttrField Is Nothing) Then
                Me.anyAttrField = New System.Collections.Generic.List(Of System.Xml.XmlAttribute)
            End If
            If (Me.anyField Is Nothing) Then
                Me.anyField = New System.Collections.Generic.List(Of System.Xml.XmlElement)
            End If
        End Sub
        
        Public Property Documentation() As TDocumentation1
            Get
                Return Me.documentationField
            End Get
            Set
                Me.documentationField = value
            End Set
        End Property
        
        ''' <summary>
        ''' Written as a child element named Principal. Because members are written in declaration
        ''' order, it comes before Dependent.
        ''' </summary>
        Public Property Principal() As TReferentialConstraintRoleElement1
            Get
                Return Me.principalField
            End Get
            Set
                Me.principalField = value
            End Set
        End Property
        
        ''' <summary>
        ''' Mapped the same way as Principal and written right after it.
        ''' </summary>
        Public Property Dependent() As TReferentialConstraintRoleElement1
            Get
                Return Me.dependentField
            End Get
            Set
                Me.dependentField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlAnyElementAttribute()> _
        Public Property [Any]() As System.Collections.Generic.List(Of System.Xml.XmlElement)
            Get
                Return Me.anyField
            End Get
            Set
                Me.anyField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlAnyAttributeAttribute()> _
        Public Property AnyAttr() As System.Collections.Generic.List(Of System.Xml.XmlAttribute)
            Get
                Return Me.anyAttrField
            End Get
            Set
                Me.anyAttrField = value
            End Set
        End Property
    End Class
    
    ''' <summary>
    ''' One property of a complex type. Most facets are attributes. Boolean and enum facets without
    ''' a default have Specified flags so they can be absent from the XML, while string facets are
    ''' omitted by being Nothing.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "2.0.50727.3082"), _
     System.Diagnostics.DebuggerStepThroughAttribute(), _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://schemas.microsoft.com/ado/2006/04/edm")> _
    Public Class TComplexTypeProperty
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
        Private documentationField As TDocumentation1
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
        Private anyField As System.Collections.Generic.List(Of System.Xml.XmlElement)
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
        Private nameField As String
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
        Private typeField As String
        
        ''' <summary>
        ''' Set to True in the constructor so that it matches the DefaultValue on Nullable.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
        Private nullableField As Boolean
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
        Private defaultValueField As String
        
        ''' <summary>
        ''' Held as a string, so the attribute text is stored without being parsed or range checked
        ''' here.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
        Private maxLengthField As String
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
        Private unicodeField As Boolean
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
        Private unicodeFieldSpecified As Boolean
        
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
        ''' ConcurrencyMode, SetterAccess and GetterAccess each have a Specified flag, so none of
        ''' them is written unless its flag is set.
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
        Private anyAttrField As System.Collections.Generic.List(Of System.Xml.XmlAttribute)
        
        ''' <summary>
        ''' Unicode, FixedLength and the enum facets are left at False or their zero value, and
        ''' their Specified flags keep them out of the output.
        ''' </summary>
        Public Sub New()
            MyBase.New()
            If (Me.anyAttrField Is Nothing) Then
                Me.anyAttrField = New System.Collections.Generic.List(Of System.Xml.XmlAttribute)
            End If
            If (Me.anyField Is Nothing) Then
                Me.anyField = New System.Collections.Generic.List(Of System.Xml.XmlElement)
            End If
            ' Nullable defaults to True both here and in its DefaultValue. A missing Nullable
            ' attribute therefore reads as True, and a True value is not written back.
            Me.nullableField = true
        End Sub
        
        Public Property Documentation() As TDocumentation1
            Get
                Return Me.documentationField
            End Get
            Set
                Me.documentationField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlAnyElementAttribute()> _
        Public Property [Any]() As System.Collections.Generic.List(Of System.Xml.XmlElement)
            Get
                Return Me.anyField
            End Get
            Set
                Me.anyField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlAttributeAttribute()> _
        Public Property Name() As String
            Get
                Return Me.nameField
            End Get
            Set
                Me.nameField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlAttributeAttribute()> _
        Public Property Type() As String
            Get
                Return Me.typeField
            End Get
            Set
                Me.typeField = value
            End Set
        End Property
        
        ''' <summary>
        ''' Example: setting Nullable to False writes Nullable="false". Leaving it at True writes
        ''' nothing, because True equals the default.
        ''' </summary>
        <System.Xml.Serialization.XmlAttributeAttribute(), _
         System.ComponentModel.DefaultValueAttribute(true)> _
        Public Property Nullable() As Boolean
            Get
                Return Me.nullableField
            End Get
            Set
                Me.nullableField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlAttributeAttribute()> _
        Public Property DefaultValue() As String
            Get
                Return Me.defaultValueField
            End Get
            Set
                Me.defaultValueField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlAttributeAttribute()> _
        Public Property MaxLength() As String
            Get
                Return Me.maxLengthField
            End Get
            Set
                Me.maxLengthField = value
            End Set
        End Property
        
        ''' <summary>
        ''' Written only when UnicodeSpecified is True. For example, False with the flag set writes
        ''' Unicode="false", while the same value with the flag clear writes nothing.
        ''' </summary>
        <System.Xml.Serialization.XmlAttributeAttribute()> _
        Public Property Unicode() As Boolean
            Get
                Return Me.unicodeField
            End Get
            Set
                Me.unicodeField = value
            End Set
        End Property
        
        ''' <summary>
        ''' The serializer sets this when it reads a Unicode attribute, so a read and write keeps an
        ''' explicit Unicode="false".
        ''' </summary>
        <System.Xml.Serialization.XmlIgnoreAttribute()> _
        Public Property UnicodeSpecified() As Boolean
            Get
                Return Me.unicodeFieldSpecified
            End Get
            Set
                Me.unicodeFieldSpecified = value
            End Set
        End Property
        
        ''' <summary>
        ''' Gated by FixedLengthSpecified in the same way that Unicode is gated by its flag.
        ''' </summary>
        <System.Xml.Serialization.XmlAttributeAttribute()> _
        Public Property FixedLength() As Boolean
            Get
                Return Me.fixedLengthField
            End Get
            Set
                Me.fixedLengthField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlIgnoreAttribute()> _
        Public Property FixedLengthSpecified() As Boolean
            Get
                Return Me.fixedLengthFieldSpecified
            End Get
            Set
                Me.fixedLengthFieldSpecified = value
            End Set
        End Property
        
        ''' <summary>
        ''' The XML schema integer types map to String, so the value stays text and callers needing
        ''' a number must parse it. A Nothing value writes no attribute.
        ''' </summary>
        <System.Xml.Serialization.XmlAttributeAttribute(DataType:="nonNegativeInteger")> _
        Public Property Precision() As String
            Get
                Return Me.precisionField
            End Get
            Set
                Me.precisionField = value
            End Set
        End Property
        
        ''' <summary>
        ''' Mapped the same way as Precision.
        ''' </summary>
        <System.Xml.Serialization.XmlAttributeAttribute(DataType:="nonNegativeInteger")> _
        Public Property Scale() As String
            Get
                Return Me.scaleField
            End Get
            Set
                Me.scaleField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlAttributeAttribute()> _
        Public Property Collation() As String
            Get
                Return Me.collationField
            End Get
            Set
                Me.collationField = value
            End Set
        End Property
        
        ''' <summary>
        ''' Written only when ConcurrencyModeSpecified is True; otherwise the enum value is ignored
        ''' on output.
        ''' </summary>
        <System.Xml.Serialization.XmlAttributeAttribute()> _
        Public Property ConcurrencyMode() As TConcurrencyMode
            Get
                Return Me.concurrencyModeField
            End Get
            Set
                Me.concurrencyModeField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlIgnoreAttribute()> _
        Public Property ConcurrencyModeSpecified() As Boolean
            Get
                Return Me.concurrencyModeFieldSpecified
            End Get
            Set
                Me.concurrencyModeFieldSpecified = value
            End Set
        End Property
        
        ''' <summary>
        ''' A qualified code-generation attribute, written with that namespace's prefix and only
        ''' when SetterAccessSpecified is True.
        ''' </summary>
        <System.Xml.Serialization.XmlAttributeAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Qualified, [Namespace]:="http://schemas.microsoft.com/ado/2006/04/codegeneration")> _
        Public Property SetterAccess() As TAccess
            Get
                Return Me.setterAccessField
            End Get
            Set
                Me.setterAccessField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlIgnoreAttribute()> _
        Public Property SetterAccessSpecified() As Boolean
            Get
                Return Me.setterAccessFieldSpecified
            End Get
            Set
                Me.setterAccessFieldSpecified = value
            End Set
        End Property
        
        ''' <summary>
        ''' Mapped like SetterAccess and gated by GetterAccessSpecified.
        ''' </summary>
        <System.Xml.Serialization.XmlAttributeAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Qualified, [Namespace]:="http://schemas.microsoft.com/ado/2006/04/codegeneration")> _
        Public Property GetterAccess() As TAccess
            Get
                Return Me.getterAccessField
            End Get
            Set
                Me.getterAccessField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlIgnoreAttribute()> _
        Public Property GetterAccessSpecified() As Boolean
            Get
                Return Me.getterAccessFieldSpecified
            End Get
            Set
                Me.getterAccessFieldSpecified = value
            End Set
        End Property
        
        ''' <summary>
        ''' Receives attributes that none of the facets above match.
        ''' </summary>
        <System.Xml.Serialization.XmlAnyAttributeAttribute()> _
        Public Property AnyAttr() As System.Collections.Generic.List(Of System.Xml.XmlAttribute)
            Get
                Return Me.anyAttrField
            End Get
            Set
                Me.anyAttrField = value
            End Set
        End Property
    End Class
    
    ''' <summary>
    ''' A condition inside a function import mapping, in the storage mapping namespace rather than
    ''' the model namespace. It has no constructor, so every field starts at its default, and it has
    ''' no catch-all lists to keep unknown content.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "2.0.50727.3082"), _
     System.Diagnostics.DebuggerStepThroughAttribute(), _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="urn:schemas-microsoft-com:windows:storage:mapping:CS")> _
    Public Class TFunctionImportCondition
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
        Private valueField As String
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
        Private columnNameField As String
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
        Private isNullField As Boolean
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
        Private isNullFieldSpecified As Boolean
        
        ''' <summary>
        ''' Value and ColumnName are strings, so each one is omitted while it is Nothing.
        ''' </summary>
        <System.Xml.Serialization.XmlAttributeAttribute()> _
        Public Property Value() As String
            Get
                Return Me.valueField
            End Get
            Set
                Me.valueField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlAttributeAttribute()> _
        Public Property ColumnName() As String
            Get
                Return Me.columnNameField
            End Get
            Set
                Me.columnNameField = value
            End Set
        End Property
        
        ''' <summary>
        ''' Written only when IsNullSpecified is True. Reading a document without IsNull leaves both
        ''' IsNull and its flag at False.
        ''' </summary>
        <System.Xml.Serialization.XmlAttributeAttribute()> _
        Public Property IsNull() As Boolean
            Get
                Return Me.isNullField
            End Get
            Set
                Me.isNullField = value
            End Set
        End Property
        
        ''' <summary>
        ''' XmlIgnore keeps this flag out of the XML; the serializer only consults it.
        ''' </summary>
        <System.Xml.Serialization.XmlIgnoreAttribute()> _
        Public Property IsNullSpecified() As Boolean
            Get
                Return Me.isNullFieldSpecified
            End Get
            Set
                Me.isNullFieldSpecified = value
            End Set
        End Property
    End Class
    
    ''' <summary>
    ''' Pairs a TypeName attribute with a list of Condition child elements, in the storage mapping
    ''' namespace.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "2.0.50727.3082"), _
     System.Diagnostics.DebuggerStepThroughAttribute(), _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="urn:schemas-microsoft-com:windows:storage:mapping:CS")> _
    Public Class TFunctionImportEntityTypeMapping
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
        Private conditionField As System.Collections.Generic.List(Of TFunctionImportCondition)
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
        Private typeNameField As String
        
        ''' <summary>
        ''' Condition starts empty, so entries can be added directly.
        ''' </summary>
        Public Sub New()
            MyBase.New()
            If (Me.conditionField Is Nothing) Then
                Me.conditionField = New System.Collections.Generic.List(Of TFunctionImportCondition)
            End If
        End Sub
        
        ''' <summary>
        ''' Each TFunctionImportCondition becomes its own Condition element with no wrapper. An
        ''' empty list writes none, and replacing the list with Nothing also writes none.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute("Condition")> _
        Public Property Condition() As System.Collections.Generic.List(Of TFunctionImportCondition)
            Get
                Return Me.conditionField
            End Get
            Set
                Me.conditionField = value
            End Set
        End Property
        
        ''' <summary>
        ''' A Nothing value writes no TypeName attribute.
        ''' </summary>
        <System.Xml.Serialization.XmlAttributeAttribute()> _
        Public Property TypeName() As String
            Get
                Return Me.typeNameField
            End Get
            Set
                Me.typeNameField = value
            End Set
        End Property
    End Class
    
End Namespace
