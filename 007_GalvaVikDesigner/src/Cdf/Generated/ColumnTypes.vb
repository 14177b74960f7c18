' Plain data classes that XmlSerializer maps to and from the designer's XML. A
' ContainedComponentType describes one component through its display settings, lists of nested
' entries and query pieces, and it can hold a QueryDefinitionType, which in turn holds
' WhereClauseType conditions, operator lists, blocks and table aliases. Each property only reads
' or writes its private backing field, with no checks or side effects, so callers see exactly what
' the serializer reads. Optional value settings are paired with ignored Boolean Specified flags,
' and enums with defaults keep a DefaultValueAttribute that matches their field initializer. Every
' collection is a raw array that is Nothing until it is assigned or read from XML.
Option Strict On
Option Explicit On

Imports System.Xml.Serialization
Imports GalvaVik.Designer.h.Generated

Namespace Cdf.Generated
    
    <System.SerializableAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Diagnostics.DebuggerStepThrough(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42"),  _
     System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://www.galvavik.com/designer")>  _
    Partial Public Class WhereClauseType
        
        ''' <summary>
        ''' One condition of a query definition. The class-level DebuggerStepThrough makes the
        ''' debugger step over these accessors rather than into them.
        ''' </summary>
        Private positionField As String
        
        Private tableAliasField As String
        
        Private fieldField As String
        
        ''' <summary>
        ''' There is no initializer, so a new instance starts with the type's default value. Unlike
        ''' CompareDFKA and IgnoreBlankString, this member has no DefaultValueAttribute and no
        ''' Specified flag.
        ''' </summary>
        Private operatorField As QueryOperatorType
        
        Private operandField As OperandType
        
        Private foreignKeyField As String
        
        ''' <summary>
        ''' This initializer must name the same member as the DefaultValueAttribute on CompareDFKA.
        ''' XmlSerializer leaves the element out when the value equals that default, and on reading
        ''' a missing element leaves the field at its initializer. If the two differed, a value
        ''' equal to the attribute's default would be dropped on save and come back as the
        ''' initializer's value.
        ''' </summary>
        Private compareDFKAField As CompareDFKAType = CompareDFKAType.Default
        
        Private radiusField As String
        
        Private originField As String
        
        ''' <summary>
        ''' As with compareDFKAField, this initializer and the DefaultValueAttribute on
        ''' IgnoreBlankString must stay equal so that the value survives a write and a read
        ''' unchanged.
        ''' </summary>
        Private ignoreBlankStringField As IgnoreBlankStringType = IgnoreBlankStringType.No
        
        ''' <summary>
        ''' The value is held as a String, so the XML text passes through as written. The DataType
        ''' only names xsd nonNegativeInteger for the schema, and nothing in this class checks that
        ''' the text is a number, so callers that need a number must parse it themselves.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute(DataType:="nonNegativeInteger")>  _
        Public Property Position() As String
            Get
                Return Me.positionField
            End Get
            Set
                Me.positionField = value
            End Set
        End Property
        
        ''' <summary>
        ''' This alias is free text. Nothing here ties it to an entry in the owning
        ''' QueryDefinitionType.TableAliases.
        ''' </summary>
        Public Property TableAlias() As String
            Get
                Return Me.tableAliasField
            End Get
            Set
                Me.tableAliasField = value
            End Set
        End Property
        
        Public Property Field() As String
            Get
                Return Me.fieldField
            End Get
            Set
                Me.fieldField = value
            End Set
        End Property
        
        ''' <summary>
        ''' The brackets only escape the Visual Basic keyword. The XML element is still named
        ''' Operator, because the element name comes from the member name without the brackets.
        ''' </summary>
        Public Property [Operator]() As QueryOperatorType
            Get
                Return Me.operatorField
            End Get
            Set
                Me.operatorField = value
            End Set
        End Property
        
        Public Property Operand() As OperandType
            Get
                Return Me.operandField
            End Get
            Set
                Me.operandField = value
            End Set
        End Property
        
        ''' <summary>
        ''' A Nothing value is simply not written, so a missing element and an unset property look
        ''' the same after reading.
        ''' </summary>
        Public Property ForeignKey() As String
            Get
                Return Me.foreignKeyField
            End Get
            Set
                Me.foreignKeyField = value
            End Set
        End Property
        
        ''' <summary>
        ''' The serializer compares the current value with this attribute to decide whether to write
        ''' the element, and the field initializer supplies the value when the element is absent.
        ''' </summary>
        <System.ComponentModel.DefaultValueAttribute(CompareDFKAType.Default)>  _
        Public Property CompareDFKA() As CompareDFKAType
            Get
                Return Me.compareDFKAField
            End Get
            Set
                Me.compareDFKAField = value
            End Set
        End Property
        
        ''' <summary>
        ''' There is no DataType, so any format rule for Radius is left to the code that reads it.
        ''' </summary>
        Public Property Radius() As String
            Get
                Return Me.radiusField
            End Get
            Set
                Me.radiusField = value
            End Set
        End Property
        
        ''' <summary>
        ''' Origin is free text as well. Nothing here relates it to Radius or checks it.
        ''' </summary>
        Public Property Origin() As String
            Get
                Return Me.originField
            End Get
            Set
                Me.originField = value
            End Set
        End Property
        
        ''' <summary>
        ''' A value of IgnoreBlankStringType.No is never written, so documents that leave out the
        ''' element read back as No through the field initializer.
        ''' </summary>
        <System.ComponentModel.DefaultValueAttribute(IgnoreBlankStringType.No)>  _
        Public Property IgnoreBlankString() As IgnoreBlankStringType
            Get
                Return Me.ignoreBlankStringField
            End Get
            Set
                Me.ignoreBlankStringField = value
            End Set
        End Property
    End Class
    
    
    <System.SerializableAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Diagnostics.DebuggerStepThrough(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42"),  _
     System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://www.galvavik.com/designer")>  _
    Partial Public Class QueryDefinitionType
        
        ''' <summary>
        ''' Groups the parts of one query. It has a description, flat WhereClause conditions,
        ''' WhereClauseBlock groups, a wrapped Operators list and wrapped table aliases. Each array
        ''' field stays Nothing until it is assigned or filled from matching XML, so callers must
        ''' check for Nothing before looping.
        ''' </summary>
        Private descriptionField As String
        
        Private whereClauseField() As WhereClauseType
        
        Private operatorsField() As OperatorsType
        
        Private whereClauseBlockField() As WhereClauseBlockType
        
        Private tableAliasesField() As AliasType
        
        Public Property Description() As String
            Get
                Return Me.descriptionField
            End Get
            Set
                Me.descriptionField = value
            End Set
        End Property
        
        ''' <summary>
        ''' XmlElement on an array writes each condition as its own sibling WhereClause element with
        ''' no wrapper, and reading gathers those elements back into the array. If there are no
        ''' WhereClause elements the property is left as Nothing, not as an empty array.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute("WhereClause")>  _
        Public Property WhereClause() As WhereClauseType()
            Get
                Return Me.whereClauseField
            End Get
            Set
                Me.whereClauseField = value
            End Set
        End Property
        
        ''' <summary>
        ''' This uses the same flat layout as WhereClause. The short attribute name resolves through
        ''' the file's Imports System.Xml.Serialization and is the same attribute.
        ''' </summary>
        <XmlElementAttribute("WhereClauseBlock")>  _
        Public Property WhereClauseBlock() As WhereClauseBlockType()
            Get
                Return Me.whereClauseBlockField
            End Get
            Set
                Me.whereClauseBlockField = value
            End Set
        End Property
        
        ''' <summary>
        ''' XmlArrayItem produces a wrapper element named Operators with one Operator child for each
        ''' entry. An empty wrapper reads back as a zero-length array, while a missing wrapper
        ''' leaves the property Nothing.
        ''' </summary>
        <System.Xml.Serialization.XmlArrayItemAttribute("Operator")>  _
        Public Property Operators() As OperatorsType()
            Get
                Return Me.operatorsField
            End Get
            Set
                Me.operatorsField = value
            End Set
        End Property
        
        ''' <summary>
        ''' Entries are written as Alias children inside a TableAliases wrapper. IsNullable false
        ''' means a Nothing entry is not emitted as a nil element.
        ''' </summary>
        <System.Xml.Serialization.XmlArrayItemAttribute("Alias", IsNullable:=false)>  _
        Public Property TableAliases() As AliasType()
            Get
                Return Me.tableAliasesField
            End Get
            Set
                Me.tableAliasesField = value
            End Set
        End Property
    End Class
    
    <System.SerializableAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Diagnostics.DebuggerStepThrough(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42"),  _
     System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://www.galvavik.com/designer")>  _
    Partial Public Class NameValueType
        
        ''' <summary>
        ''' A plain name and value pair. ContainedComponentType.SpecifiedItems uses it for its Item
        ''' entries.
        ''' </summary>
        Private nameField As String
        
        Private valueField As String
        
        Public Property Name() As String
            Get
                Return Me.nameField
            End Get
            Set
                Me.nameField = value
            End Set
        End Property
        
        Public Property Value() As String
            Get
                Return Me.valueField
            End Get
            Set
                Me.valueField = value
            End Set
        End Property
    End Class
    
    <System.SerializableAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Diagnostics.DebuggerStepThrough(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42"),  _
     System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://www.galvavik.com/designer")>  _
    Partial Public Class [ContainedComponentType]
        
        ''' <summary>
        ''' The brackets on the class name only escape the identifier, and the XML type name is
        ''' still ContainedComponentType. Value settings that may be absent each pair a value field
        ''' with a Boolean Specified field.
        ''' </summary>
        Private nameField As String
        
        ''' <summary>
        ''' This initializer matches the DefaultValueAttribute on the Type property, so Unspecified
        ''' is never written and a missing element reads back as Unspecified.
        ''' </summary>
        Private typeField As ComponentType = ComponentType.Unspecified
        
        Private panelStyleField As String
        
        Private imageUrlField As String
        
        Private fieldField As String
        
        ''' <summary>
        ''' The enum value on its own cannot show whether the element was present, so
        ''' displayStyleFieldSpecified carries that fact.
        ''' </summary>
        Private displayStyleField As DisplayStyleType
        
        ''' <summary>
        ''' XmlSerializer writes DisplayStyle only while this flag is True, and it sets the flag to
        ''' True when it reads the element. Code that assigns DisplayStyle must also set
        ''' DisplayStyleSpecified, or the new value is dropped on save.
        ''' </summary>
        Private displayStyleFieldSpecified As Boolean
        
        Private fieldValueStyleField As FieldValueStyleType
        
        Private fieldValueStyleFieldSpecified As Boolean
        
        Private widthField As String
        
        Private descriptionField As String
        
        ''' <summary>
        ''' A Boolean defaults to False. For example, a missing Editable element gives Editable
        ''' False with EditableSpecified False, while an Editable element holding false gives False
        ''' with True, and only the flag tells the two apart.
        ''' </summary>
        Private editableField As Boolean
        
        Private editableFieldSpecified As Boolean
        
        Private tableField As String
        
        Private recordSourceField As String
        
        Private urlKeyField As String
        
        Private nullValueTextField As String
        
        Private autoGenerateItemsField As Boolean
        
        Private autoGenerateItemsFieldSpecified As Boolean
        
        Private maxItemsField As String
        
        Private paginationTypeField As PaginationType
        
        Private paginationTypeFieldSpecified As Boolean
        
        Private controlNameField As String
        
        Private fieldStatisticTypeField As FieldStatisticType
        
        Private fieldStatisticTypeFieldSpecified As Boolean
        
        Private fieldStatisticScopeField As FieldStatisticScope
        
        Private fieldStatisticScopeFieldSpecified As Boolean
        
        ''' <summary>
        ''' The Item entries are stored in document order. Nothing checks for duplicate names, so
        ''' two items with the same Name both stay in the array.
        ''' </summary>
        Private specifiedItemsField() As NameValueType
        
        Private layoutField As String
        
        Private eventBindingsField() As EventBindingType
        
        ''' <summary>
        ''' This is a single nested object, not an array. When it is Nothing no QueryDefinition
        ''' element is written.
        ''' </summary>
        Private queryDefinitionField As QueryDefinitionType
        
        Private passthroughAttributesField() As PassThroughNVType
        
        Private substitutionsField() As SubstitutionsTypeVariable
        
        Private insideControlField As String
        
        Private controlClassField As String
        
        Private insideItemTemplateField As Boolean
        
        Private insideItemTemplateFieldSpecified As Boolean
        
        Private querysField() As QueryType
        
        Private selectsField() As SelectType
        
        Private joinsField() As JoinsListType
        
        Private orderBysField() As OrderByType
        
        Private clusterField As ClusterType
        
        ''' <summary>
        ''' At class level Dim declares a Private field, so it has the same access as the Private
        ''' fields around it.
        ''' </summary>
        Dim marriageApplyToField As String()
        
        Private controlsToFilterField() As ControlToFilterType

        ''' <summary>
        ''' This is Private through Dim as well. Its entries share the item name Attribute with
        ''' passthroughAttributesField, but each list sits inside its own wrapper element, so the
        ''' two never mix.
        ''' </summary>
        Dim recordInfoAttributesField() As RecordInfoNVType

        ''' <summary>
        ''' This is Private through Dim too, and plain text with no link checked against ControlName
        ''' or InsideControl.
        ''' </summary>
        Dim parentControlNameField As String
        
        ''' <summary>
        ''' The ID DataType marks the name as an xsd ID. XML Schema expects an ID to be unique
        ''' within a document, but this class does not enforce uniqueness.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute(DataType:="ID")>  _
        Public Property Name() As String
            Get
                Return Me.nameField
            End Get
            Set
                Me.nameField = value
            End Set
        End Property
        
        <System.ComponentModel.DefaultValueAttribute(ComponentType.Unspecified)>  _
        Public Property Type() As ComponentType
            Get
                Return Me.typeField
            End Get
            Set
                Me.typeField = value
            End Set
        End Property
        
        Public Property PanelStyle() As String
            Get
                Return Me.panelStyleField
            End Get
            Set
                Me.panelStyleField = value
            End Set
        End Property
        
        ''' <summary>
        ''' The anyURI DataType only describes the schema type. The value stays a String, and this
        ''' class does not parse or check it.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute(DataType:="anyURI")>  _
        Public Property ImageUrl() As String
            Get
                Return Me.imageUrlField
            End Get
            Set
                Me.imageUrlField = value
            End Set
        End Property
        
        Public Property Field() As String
            Get
                Return Me.fieldField
            End Get
            Set
                Me.fieldField = value
            End Set
        End Property
        
        Public Property DisplayStyle() As DisplayStyleType
            Get
                Return Me.displayStyleField
            End Get
            Set
                Me.displayStyleField = value
            End Set
        End Property
        
        ''' <summary>
        ''' XmlIgnore keeps the flag itself out of the XML. XmlSerializer finds the flag by its
        ''' exact name, DisplayStyle followed by Specified, so renaming either property breaks the
        ''' pairing.
        ''' </summary>
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property DisplayStyleSpecified() As Boolean
            Get
                Return Me.displayStyleFieldSpecified
            End Get
            Set
                Me.displayStyleFieldSpecified = value
            End Set
        End Property
        
        Public Property FieldValueStyle() As FieldValueStyleType
            Get
                Return Me.fieldValueStyleField
            End Get
            Set
                Me.fieldValueStyleField = value
            End Set
        End Property
        
        ''' <summary>
        ''' This pairs with FieldValueStyle in the same way. FieldValueStyle is written only while
        ''' this flag is True.
        ''' </summary>
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property FieldValueStyleSpecified() As Boolean
            Get
                Return Me.fieldValueStyleFieldSpecified
            End Get
            Set
                Me.fieldValueStyleFieldSpecified = value
            End Set
        End Property
        
        ''' <summary>
        ''' Like Position on WhereClauseType, the width is held as unchecked text under a
        ''' nonNegativeInteger schema type, so callers must parse it before doing arithmetic.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute(DataType:="nonNegativeInteger")>  _
        Public Property Width() As String
            Get
                Return Me.widthField
            End Get
            Set
                Me.widthField = value
            End Set
        End Property
        
        Public Property Description() As String
            Get
                Return Me.descriptionField
            End Get
            Set
                Me.descriptionField = value
            End Set
        End Property
        
        Public Property Editable() As Boolean
            Get
                Return Me.editableField
            End Get
            Set
                Me.editableField = value
            End Set
        End Property
        
        ''' <summary>
        ''' Set this to True whenever Editable is assigned. Otherwise even an Editable value of True
        ''' is not written.
        ''' </summary>
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property EditableSpecified() As Boolean
            Get
                Return Me.editableFieldSpecified
            End Get
            Set
                Me.editableFieldSpecified = value
            End Set
        End Property
        
        Public Property Table() As String
            Get
                Return Me.tableField
            End Get
            Set
                Me.tableField = value
            End Set
        End Property
        
        Public Property RecordSource() As String
            Get
                Return Me.recordSourceField
            End Get
            Set
                Me.recordSourceField = value
            End Set
        End Property
        
        Public Property UrlKey() As String
            Get
                Return Me.urlKeyField
            End Get
            Set
                Me.urlKeyField = value
            End Set
        End Property
        
        Public Property NullValueText() As String
            Get
                Return Me.nullValueTextField
            End Get
            Set
                Me.nullValueTextField = value
            End Set
        End Property
        
        Public Property AutoGenerateItems() As Boolean
            Get
                Return Me.autoGenerateItemsField
            End Get
            Set
                Me.autoGenerateItemsField = value
            End Set
        End Property
        
        ''' <summary>
        ''' AutoGenerateItems follows the same pairing. If this flag is False, the Boolean is not
        ''' serialized at all.
        ''' </summary>
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property AutoGenerateItemsSpecified() As Boolean
            Get
                Return Me.autoGenerateItemsFieldSpecified
            End Get
            Set
                Me.autoGenerateItemsFieldSpecified = value
            End Set
        End Property
        
        ''' <summary>
        ''' MaxItems is kept as text, the same way as Width, and nothing here relates it to the
        ''' length of SpecifiedItems.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute(DataType:="nonNegativeInteger")>  _
        Public Property MaxItems() As String
            Get
                Return Me.maxItemsField
            End Get
            Set
                Me.maxItemsField = value
            End Set
        End Property
        
        Public Property PaginationType() As PaginationType
            Get
                Return Me.paginationTypeField
            End Get
            Set
                Me.paginationTypeField = value
            End Set
        End Property
        
        ''' <summary>
        ''' PaginationType is written only while this flag is True, and reading a PaginationType
        ''' element sets the flag to True.
        ''' </summary>
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property PaginationTypeSpecified() As Boolean
            Get
                Return Me.paginationTypeFieldSpecified
            End Get
            Set
                Me.paginationTypeFieldSpecified = value
            End Set
        End Property
        
        Public Property ControlName() As String
            Get
                Return Me.controlNameField
            End Get
            Set
                Me.controlNameField = value
            End Set
        End Property
        
        Public Property FieldStatisticType() As FieldStatisticType
            Get
                Return Me.fieldStatisticTypeField
            End Get
            Set
                Me.fieldStatisticTypeField = value
            End Set
        End Property
        
        ''' <summary>
        ''' This flag controls only FieldStatisticType. FieldStatisticScope has its own flag, so
        ''' either value can be present without the other.
        ''' </summary>
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property FieldStatisticTypeSpecified() As Boolean
            Get
                Return Me.fieldStatisticTypeFieldSpecified
            End Get
            Set
                Me.fieldStatisticTypeFieldSpecified = value
            End Set
        End Property
        
        Public Property FieldStatisticScope() As FieldStatisticScope
            Get
                Return Me.fieldStatisticScopeField
            End Get
            Set
                Me.fieldStatisticScopeField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property FieldStatisticScopeSpecified() As Boolean
            Get
                Return Me.fieldStatisticScopeFieldSpecified
            End Get
            Set
                Me.fieldStatisticScopeFieldSpecified = value
            End Set
        End Property
        
        ''' <summary>
        ''' The items are written as Item children inside a SpecifiedItems wrapper, and a Nothing
        ''' entry is skipped rather than written as nil.
        ''' </summary>
        <System.Xml.Serialization.XmlArrayItemAttribute("Item", IsNullable:=false)>  _
        Public Property SpecifiedItems() As NameValueType()
            Get
                Return Me.specifiedItemsField
            End Get
            Set
                Me.specifiedItemsField = value
            End Set
        End Property
        
        Public Property Layout() As String
            Get
                Return Me.layoutField
            End Get
            Set
                Me.layoutField = value
            End Set
        End Property
        
        ''' <summary>
        ''' This attribute has no trailing underscore and relies on implicit line continuation.
        ''' Entries are written as Event children inside an EventBindings wrapper.
        ''' </summary>
        <System.Xml.Serialization.XmlArrayItemAttribute("Event", IsNullable:=false)>
        Public Property EventBindings() As EventBindingType()
            Get
                Return Me.eventBindingsField
            End Get
            Set
                Me.eventBindingsField = value
            End Set
        End Property
        
        Public Property QueryDefinition() As QueryDefinitionType
            Get
                Return Me.queryDefinitionField
            End Get
            Set
                Me.queryDefinitionField = value
            End Set
        End Property
        
        ''' <summary>
        ''' Entries are written as Attribute children inside a PassthroughAttributes wrapper. The
        ''' wrapper name comes from the property name, so renaming the property changes the XML.
        ''' </summary>
        <System.Xml.Serialization.XmlArrayItemAttribute("Attribute", IsNullable:=false)>  _
        Public Property PassthroughAttributes() As PassThroughNVType()
            Get
                Return Me.passthroughAttributesField
            End Get
            Set
                Me.passthroughAttributesField = value
            End Set
        End Property
        
        ''' <summary>
        ''' Each Variable child maps to a SubstitutionsTypeVariable, whose type is anonymous in the
        ''' schema.
        ''' </summary>
        <System.Xml.Serialization.XmlArrayItemAttribute("Variable", IsNullable:=false)>  _
        Public Property Substitutions() As SubstitutionsTypeVariable()
            Get
                Return Me.substitutionsField
            End Get
            Set
                Me.substitutionsField = value
            End Set
        End Property
        
        Public Property InsideControl() As String
            Get
                Return Me.insideControlField
            End Get
            Set
                Me.insideControlField = value
            End Set
        End Property
        
        Public Property ControlClass() As String
            Get
                Return Me.controlClassField
            End Get
            Set
                Me.controlClassField = value
            End Set
        End Property
        
        Public Property InsideItemTemplate() As Boolean
            Get
                Return Me.insideItemTemplateField
            End Get
            Set
                Me.insideItemTemplateField = value
            End Set
        End Property
        
        ''' <summary>
        ''' This flag decides whether InsideItemTemplate is written. A False InsideItemTemplate with
        ''' a True flag is still emitted.
        ''' </summary>
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property InsideItemTemplateSpecified() As Boolean
            Get
                Return Me.insideItemTemplateFieldSpecified
            End Get
            Set
                Me.insideItemTemplateFieldSpecified = value
            End Set
        End Property
        
        ''' <summary>
        ''' Element names come from the property name as it stands, so the wrapper is named Querys
        ''' and holds Query children.
        ''' </summary>
        <System.Xml.Serialization.XmlArrayItemAttribute("Query", IsNullable:=false)>  _
        Public Property Querys() As QueryType()
            Get
                Return Me.querysField
            End Get
            Set
                Me.querysField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlArrayItemAttribute("Select", IsNullable:=false)>  _
        Public Property Selects() As SelectType()
            Get
                Return Me.selectsField
            End Get
            Set
                Me.selectsField = value
            End Set
        End Property
        
        ''' <summary>
        ''' The JoinList item name differs from the Joins wrapper name, so each entry appears as a
        ''' JoinList element inside Joins.
        ''' </summary>
        <System.Xml.Serialization.XmlArrayItemAttribute("JoinList", IsNullable:=false)>  _
        Public Property Joins() As JoinsListType()
            Get
                Return Me.joinsField
            End Get
            Set
                Me.joinsField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlArrayItemAttribute("OrderBy", IsNullable:=false)>  _
        Public Property OrderBys() As OrderByType()
            Get
                Return Me.orderBysField
            End Get
            Set
                Me.orderBysField = value
            End Set
        End Property
        
        ''' <summary>
        ''' This is a single nested element. When it is Nothing, no Cluster element is written.
        ''' </summary>
        Public Property Cluster() As ClusterType
            Get
                Return Me.clusterField
            End Get
            Set
                Me.clusterField = value
            End Set
        End Property
        
        ''' <summary>
        ''' This uses the flat layout with no wrapper. Each string becomes its own MarriageApplyTo
        ''' element, and if none are present on reading the property stays Nothing.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute("MarriageApplyTo")>
        Public Property MarriageApplyTo() As String()
            Get
                Return Me.marriageApplyToField
            End Get
            Set
                Me.marriageApplyToField = value
            End Set
        End Property
        
        ''' <summary>
        ''' Entries are written as ControlToFilter children inside a ControlsToFilter wrapper.
        ''' </summary>
        <System.Xml.Serialization.XmlArrayItemAttribute("ControlToFilter", IsNullable:=false)>
        Public Property ControlsToFilter() As ControlToFilterType()
            Get
                Return Me.controlsToFilterField
            End Get
            Set
                Me.controlsToFilterField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlArrayItemAttribute("Attribute", IsNullable:=false)> _
        Public Property RecordInfoAttributes() As RecordInfoNVType()
            Get
                Return Me.recordInfoAttributesField
            End Get
            Set(ByVal Value As RecordInfoNVType())
                Me.recordInfoAttributesField = value
            End Set
        End Property

        ''' <summary>
        ''' This has no attribute, so it maps to a plain ParentControlName element that is left out
        ''' while the value is Nothing.
        ''' </summary>
        Public Property ParentControlName() As String
            Get
                Return Me.parentControlNameField
            End Get
            Set(ByVal Value As String)
                Me.parentControlNameField = value
            End Set
        End Property
    End Class
    
    <System.SerializableAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Diagnostics.DebuggerStepThrough(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42"),  _
     System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true, Namespace:="http://www.galvavik.com/designer")>  _
    Partial Public Class SubstitutionsTypeVariable
        
        ''' <summary>
        ''' This type is anonymous in the schema (AnonymousType true), so it has no named type of
        ''' its own and is defined inline under each Variable element. Every member is a String with
        ''' no checks.
        ''' </summary>
        Private nameField As String
        
        Private valueField As String
        
        ''' <summary>
        ''' The element name follows the property's spelling exactly as Filevalue, so renaming the
        ''' property changes the XML.
        ''' </summary>
        Private filevalueField As String
        
        Private typeField As String
        
        Private serverField As String
        
        Private databaseField As String
        
        Private tableField As String
        
        Private infoField As String
        
        Public Property Name() As String
            Get
                Return Me.nameField
            End Get
            Set
                Me.nameField = value
            End Set
        End Property
        
        Public Property Value() As String
            Get
                Return Me.valueField
            End Get
            Set
                Me.valueField = value
            End Set
        End Property
        
        Public Property Filevalue() As String
            Get
                Return Me.filevalueField
            End Get
            Set
                Me.filevalueField = value
            End Set
        End Property
        
        ''' <summary>
        ''' This Type is a free-text String. It is unrelated to the ComponentType enum on
        ''' ContainedComponentType.Type.
        ''' </summary>
        Public Property Type() As String
            Get
                Return Me.typeField
            End Get
            Set
                Me.typeField = value
            End Set
        End Property
        
        Public Property Server() As String
            Get
                Return Me.serverField
            End Get
            Set
                Me.serverField = value
            End Set
        End Property
        
        Public Property Database() As String
            Get
                Return Me.databaseField
            End Get
            Set
                Me.databaseField = value
            End Set
        End Property
        
        Public Property Table() As String
            Get
                Return Me.tableField
            End Get
            Set
                Me.tableField = value
            End Set
        End Property
        
        Public Property Info() As String
            Get
                Return Me.infoField
            End Get
            Set
                Me.infoField = value
            End Set
        End Property
    End Class
    
End Namespace
