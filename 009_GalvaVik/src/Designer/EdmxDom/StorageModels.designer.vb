Option Strict Off

Imports System
Imports System.ComponentModel
Imports System.Xml.Serialization

Namespace Designer.EdmxDom

    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "2.0.50727.3082"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://schemas.microsoft.com/ado/2006/04/edm/ssdl")>  _
    Public Class TDocumentation
        Inherits Object

        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)>  _
        Private summaryField As System.Xml.XmlElement

        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)>  _
        Private longDescriptionField As System.Xml.XmlElement

        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)>  _
        Private anyAttrField As System.Collections.Generic.List(Of System.Xml.XmlAttribute)

        Public Sub New()
            MyBase.New()
            If (Me.anyAttrField Is Nothing) Then
                Me.anyAttrField = New System.Collections.Generic.List(Of System.Xml.XmlAttribute)
            End If
        End Sub

        '''<remarks/>
        <System.Xml.Serialization.XmlAnyElementAttribute(Name:="Summary", Namespace:="http://schemas.microsoft.com/ado/2006/04/edm/ssdl")>  _
        Public Property Summary() As System.Xml.XmlElement
            Get
                Return Me.summaryField
            End Get
            Set(ByVal value As System.Xml.XmlElement)
                Me.summaryField = value
            End Set
        End Property

        '''<remarks/>
        <System.Xml.Serialization.XmlAnyElementAttribute(Name:="LongDescription", Namespace:="http://schemas.microsoft.com/ado/2006/04/edm/ssdl")>  _
        Public Property LongDescription() As System.Xml.XmlElement
            Get
                Return Me.longDescriptionField
            End Get
            Set(ByVal value As System.Xml.XmlElement)
                Me.longDescriptionField = value
            End Set
        End Property

        '''<remarks/>
        <System.Xml.Serialization.XmlAnyAttributeAttribute()>  _
        Public Property AnyAttr() As System.Collections.Generic.List(Of System.Xml.XmlAttribute)
            Get
                Return Me.anyAttrField
            End Get
            Set(ByVal value As System.Collections.Generic.List(Of System.Xml.XmlAttribute))
                Me.anyAttrField = value
            End Set
        End Property
    End Class

    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "2.0.50727.3082"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://schemas.microsoft.com/ado/2006/04/edm/ssdl")>  _
    Public Class TFunction
        Inherits Object

        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)>  _
        Private documentationField As TDocumentation

        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)>  _
        Private commandTextField As String

        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)>  _
        Private parameterField As System.Collections.Generic.List(Of TParameter)

        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)>  _
        Private anyField As System.Collections.Generic.List(Of System.Xml.XmlElement)

        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)>  _
        Private nameField As String

        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)>  _
        Private returnTypeField As String

        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)>  _
        Private aggregateField As Boolean

        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)>  _
        Private aggregateFieldSpecified As Boolean

        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)>  _
        Private builtInField As Boolean

        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)>  _
        Private builtInFieldSpecified As Boolean

        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)>  _
        Private storeFunctionNameField As String

        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)>  _
        Private niladicFunctionField As Boolean

        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)>  _
        Private niladicFunctionFieldSpecified As Boolean

        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)>  _
        Private isComposableField As Boolean

        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)>  _
        Private parameterTypeSemanticsField As TParameterTypeSemantics

        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)>  _
        Private schemaField As String

        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)>  _
        Private schema1Field As String

        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)>  _
        Private name1Field As String

        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)>  _
        Private anyAttrField As System.Collections.Generic.List(Of System.Xml.XmlAttribute)

        Public Sub New()
            MyBase.New()
            If (Me.anyAttrField Is Nothing) Then
                Me.anyAttrField = New System.Collections.Generic.List(Of System.Xml.XmlAttribute)
            End If
            If (Me.anyField Is Nothing) Then
                Me.anyField = New System.Collections.Generic.List(Of System.Xml.XmlElement)
            End If
            If (Me.parameterField Is Nothing) Then
                Me.parameterField = New System.Collections.Generic.List(Of TParameter)
            End If
            Me.isComposableField = True
            Me.parameterTypeSemanticsField = TParameterTypeSemantics.AllowImplicitConversion
        End Sub

        '''<remarks/>
        Public Property Documentation() As TDocumentation
            Get
                Return Me.documentationField
            End Get
            Set(ByVal value As TDocumentation)
                Me.documentationField = value
            End Set
        End Property

        '''<remarks/>
        Public Property CommandText() As String
            Get
                Return Me.commandTextField
            End Get
            Set(ByVal value As String)
                Me.commandTextField = value
            End Set
        End Property

        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute("Parameter")>  _
        Public Property Parameter() As System.Collections.Generic.List(Of TParameter)
            Get
                Return Me.parameterField
            End Get
            Set(ByVal value As System.Collections.Generic.List(Of TParameter))
                Me.parameterField = value
            End Set
        End Property

        '''<remarks/>
        <System.Xml.Serialization.XmlAnyElementAttribute()>  _
        Public Property Any() As System.Collections.Generic.List(Of System.Xml.XmlElement)
            Get
                Return Me.anyField
            End Get
            Set(ByVal value As System.Collections.Generic.List(Of System.Xml.XmlElement))
                Me.anyField = value
            End Set
        End Property

        '''<remarks/>
        <System.Xml.Serialization.XmlAttributeAttribute()>  _
        Public Property Name() As String
            Get
                Return Me.nameField
            End Get
            Set(ByVal value As String)
                Me.nameField = value
            End Set
        End Property

        '''<remarks/>
        <System.Xml.Serialization.XmlAttributeAttribute()>  _
        Public Property ReturnType() As String
            Get
                Return Me.returnTypeField
            End Get
            Set(ByVal value As String)
                Me.returnTypeField = value
            End Set
        End Property

        '''<remarks/>
        <System.Xml.Serialization.XmlAttributeAttribute()>  _
        Public Property Aggregate() As Boolean
            Get
                Return Me.aggregateField
            End Get
            Set(ByVal value As Boolean)
                Me.aggregateField = value
            End Set
        End Property

        '''<remarks/>
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property AggregateSpecified() As Boolean
            Get
                Return Me.aggregateFieldSpecified
            End Get
            Set(ByVal value As Boolean)
                Me.aggregateFieldSpecified = value
            End Set
        End Property

        '''<remarks/>
        <System.Xml.Serialization.XmlAttributeAttribute()>  _
        Public Property BuiltIn() As Boolean
            Get
                Return Me.builtInField
            End Get
            Set(ByVal value As Boolean)
                Me.builtInField = value
            End Set
        End Property

        '''<remarks/>
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property BuiltInSpecified() As Boolean
            Get
                Return Me.builtInFieldSpecified
            End Get
            Set(ByVal value As Boolean)
                Me.builtInFieldSpecified = value
            End Set
        End Property

        '''<remarks/>
        <System.Xml.Serialization.XmlAttributeAttribute()>  _
        Public Property StoreFunctionName() As String
            Get
                Return Me.storeFunctionNameField
            End Get
            Set(ByVal value As String)
                Me.storeFunctionNameField = value
            End Set
        End Property

        '''<remarks/>
        <System.Xml.Serialization.XmlAttributeAttribute()>  _
        Public Property NiladicFunction() As Boolean
            Get
                Return Me.niladicFunctionField
            End Get
            Set(ByVal value As Boolean)
                Me.niladicFunctionField = value
            End Set
        End Property

        '''<remarks/>
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property NiladicFunctionSpecified() As Boolean
            Get
                Return Me.niladicFunctionFieldSpecified
            End Get
            Set(ByVal value As Boolean)
                Me.niladicFunctionFieldSpecified = value
            End Set
        End Property

        '''<remarks/>
        <DefaultValueAttribute(True), _
         System.Xml.Serialization.XmlAttributeAttribute()>  _
        Public Property IsComposable() As Boolean
            Get
                Return Me.isComposableField
            End Get
            Set(ByVal value As Boolean)
                Me.isComposableField = value
            End Set
        End Property

        '''<remarks/>
        <DefaultValueAttribute(TParameterTypeSemantics.AllowImplicitConversion), _
         System.Xml.Serialization.XmlAttributeAttribute()>  _
        Public Property ParameterTypeSemantics() As TParameterTypeSemantics
            Get
                Return Me.parameterTypeSemanticsField
            End Get
            Set(ByVal value As TParameterTypeSemantics)
                Me.parameterTypeSemanticsField = value
            End Set
        End Property

        '''<remarks/>
        <System.Xml.Serialization.XmlAttributeAttribute()>  _
        Public Property Schema() As String
            Get
                Return Me.schemaField
            End Get
            Set(ByVal value As String)
                Me.schemaField = value
            End Set
        End Property

        '''<remarks/>
        <System.Xml.Serialization.XmlAttributeAttribute("Schema", Namespace:="http://schemas.microsoft.com/ado/2007/12/edm/EntityStoreSchemaGenerator",  _
            Form:=System.Xml.Schema.XmlSchemaForm.Qualified)>  _
        Public Property Schema1() As String
            Get
                Return Me.schema1Field
            End Get
            Set(ByVal value As String)
                Me.schema1Field = value
            End Set
        End Property

        '''<remarks/>
        <System.Xml.Serialization.XmlAttributeAttribute("Name", Namespace:="http://schemas.microsoft.com/ado/2007/12/edm/EntityStoreSchemaGenerator",  _
            Form:=System.Xml.Schema.XmlSchemaForm.Qualified)>  _
        Public Property Name1() As String
            Get
                Return Me.name1Field
            End Get
            Set(ByVal value As String)
                Me.name1Field = value
            End Set
        End Property

        '''<remarks/>
        <System.Xml.Serialization.XmlAnyAttributeAttribute()>  _
        Public Property AnyAttr() As System.Collections.Generic.List(Of System.Xml.XmlAttribute)
            Get
                Return Me.anyAttrField
            End Get
            Set(ByVal value As System.Collections.Generic.List(Of System.Xml.XmlAttribute))
                Me.anyAttrField = value
            End Set
        End Property
    End Class

    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "2.0.50727.3082"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://schemas.microsoft.com/ado/2006/04/edm/ssdl")>  _
    Public Class TNavigationProperty
        Inherits Object

        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)>  _
        Private documentationField As TDocumentation

        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)>  _
        Private anyField As System.Collections.Generic.List(Of System.Xml.XmlElement)

        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)>  _
        Private nameField As String

        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)>  _
        Private relationshipField As String

        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)>  _
        Private toRoleField As String

        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)>  _
        Private fromRoleField As String

        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)>  _
        Private anyAttrField As System.Collections.Generic.List(Of System.Xml.XmlAttribute)

        Public Sub New()
            MyBase.New()
            If (Me.anyAttrField Is Nothing) Then
                Me.anyAttrField = New System.Collections.Generic.List(Of System.Xml.XmlAttribute)
            End If
            If (Me.anyField Is Nothing) Then
                Me.anyField = New System.Collections.Generic.List(Of System.Xml.XmlElement)
            End If
        End Sub

        '''<remarks/>
        Public Property Documentation() As TDocumentation
            Get
                Return Me.documentationField
            End Get
            Set(ByVal value As TDocumentation)
                Me.documentationField = value
            End Set
        End Property

        '''<remarks/>
        <System.Xml.Serialization.XmlAnyElementAttribute()>  _
        Public Property Any() As System.Collections.Generic.List(Of System.Xml.XmlElement)
            Get
                Return Me.anyField
            End Get
            Set(ByVal value As System.Collections.Generic.List(Of System.Xml.XmlElement))
                Me.anyField = value
            End Set
        End Property

        '''<remarks/>
        <System.Xml.Serialization.XmlAttributeAttribute()>  _
        Public Property Name() As String
            Get
                Return Me.nameField
            End Get
            Set(ByVal value As String)
                Me.nameField = value
            End Set
        End Property

        '''<remarks/>
        <System.Xml.Serialization.XmlAttributeAttribute()>  _
        Public Property Relationship() As String
            Get
                Return Me.relationshipField
            End Get
            Set(ByVal value As String)
                Me.relationshipField = value
            End Set
        End Property

        '''<remarks/>
        <System.Xml.Serialization.XmlAttributeAttribute()>  _
        Public Property ToRole() As String
            Get
                Return Me.toRoleField
            End Get
            Set(ByVal value As String)
                Me.toRoleField = value
            End Set
        End Property

        '''<remarks/>
        <System.Xml.Serialization.XmlAttributeAttribute()>  _
        Public Property FromRole() As String
            Get
                Return Me.fromRoleField
            End Get
            Set(ByVal value As String)
                Me.fromRoleField = value
            End Set
        End Property

        '''<remarks/>
        <System.Xml.Serialization.XmlAnyAttributeAttribute()>  _
        Public Property AnyAttr() As System.Collections.Generic.List(Of System.Xml.XmlAttribute)
            Get
                Return Me.anyAttrField
            End Get
            Set(ByVal value As System.Collections.Generic.List(Of System.Xml.XmlAttribute))
                Me.anyAttrField = value
            End Set
        End Property
    End Class

    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "2.0.50727.3082"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://schemas.microsoft.com/ado/2006/04/edm/ssdl")>  _
    Public Class TEntityProperty
        Inherits Object

        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)>  _
        Private documentationField As TDocumentation

        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)>  _
        Private anyField As System.Collections.Generic.List(Of System.Xml.XmlElement)

        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)>  _
        Private nameField As String

        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)>  _
        Private typeField As String

        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)>  _
        Private nullableField As Boolean

        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)>  _
        Private defaultValueField As String

        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)>  _
        Private maxLengthField As String

        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)>  _
        Private unicodeField As Boolean

        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)>  _
        Private unicodeFieldSpecified As Boolean

        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)>  _
        Private fixedLengthField As Boolean

        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)>  _
        Private fixedLengthFieldSpecified As Boolean

        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)>  _
        Private precisionField As String

        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)>  _
        Private scaleField As String

        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)>  _
        Private collationField As String

        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)>  _
        Private storeGeneratedPatternField As TStoreGeneratedPattern

        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)>  _
        Private storeGeneratedPatternFieldSpecified As Boolean

        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)>  _
        Private anyAttrField As System.Collections.Generic.List(Of System.Xml.XmlAttribute)

        Public Sub New()
            MyBase.New()
            If (Me.anyAttrField Is Nothing) Then
                Me.anyAttrField = New System.Collections.Generic.List(Of System.Xml.XmlAttribute)
            End If
            If (Me.anyField Is Nothing) Then
                Me.anyField = New System.Collections.Generic.List(Of System.Xml.XmlElement)
            End If
            Me.nullableField = True
        End Sub

        '''<remarks/>
        Public Property Documentation() As TDocumentation
            Get
                Return Me.documentationField
            End Get
            Set(ByVal value As TDocumentation)
                Me.documentationField = value
            End Set
        End Property

        '''<remarks/>
        <System.Xml.Serialization.XmlAnyElementAttribute()>  _
        Public Property Any() As System.Collections.Generic.List(Of System.Xml.XmlElement)
            Get
                Return Me.anyField
            End Get
            Set(ByVal value As System.Collections.Generic.List(Of System.Xml.XmlElement))
                Me.anyField = value
            End Set
        End Property

        '''<remarks/>
        <System.Xml.Serialization.XmlAttributeAttribute()>  _
        Public Property Name() As String
            Get
                Return Me.nameField
            End Get
            Set(ByVal value As String)
                Me.nameField = value
            End Set
        End Property

        '''<remarks/>
        <System.Xml.Serialization.XmlAttributeAttribute()>  _
        Public Property Type() As String
            Get
                Return Me.typeField
            End Get
            Set(ByVal value As String)
                Me.typeField = value
            End Set
        End Property

        '''<remarks/>
        <System.Xml.Serialization.XmlAttributeAttribute(),  _
         DefaultValueAttribute(True)>  _
        Public Property Nullable() As Boolean
            Get
                Return Me.nullableField
            End Get
            Set(ByVal value As Boolean)
                Me.nullableField = value
            End Set
        End Property

        '''<remarks/>
        <System.Xml.Serialization.XmlAttributeAttribute()>  _
        Public Property DefaultValue() As String
            Get
                Return Me.defaultValueField
            End Get
            Set(ByVal value As String)
                Me.defaultValueField = value
            End Set
        End Property

        '''<remarks/>
        <System.Xml.Serialization.XmlAttributeAttribute()>  _
        Public Property MaxLength() As String
            Get
                Return Me.maxLengthField
            End Get
            Set(ByVal value As String)
                Me.maxLengthField = value
            End Set
        End Property

        '''<remarks/>
        <System.Xml.Serialization.XmlAttributeAttribute()>  _
        Public Property Unicode() As Boolean
            Get
                Return Me.unicodeField
            End Get
            Set(ByVal value As Boolean)
                Me.unicodeField = value
            End Set
        End Property

        '''<remarks/>
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property UnicodeSpecified() As Boolean
            Get
                Return Me.unicodeFieldSpecified
            End Get
            Set(ByVal value As Boolean)
                Me.unicodeFieldSpecified = value
            End Set
        End Property

        '''<remarks/>
        <System.Xml.Serialization.XmlAttributeAttribute()>  _
        Public Property FixedLength() As Boolean
            Get
                Return Me.fixedLengthField
            End Get
            Set(ByVal value As Boolean)
                Me.fixedLengthField = value
            End Set
        End Property

        '''<remarks/>
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property FixedLengthSpecified() As Boolean
            Get
                Return Me.fixedLengthFieldSpecified
            End Get
            Set(ByVal value As Boolean)
                Me.fixedLengthFieldSpecified = value
            End Set
        End Property

        '''<remarks/>
        <System.Xml.Serialization.XmlAttributeAttribute(DataType:="nonNegativeInteger")>  _
        Public Property Precision() As String
            Get
                Return Me.precisionField
            End Get
            Set(ByVal value As String)
                Me.precisionField = value
            End Set
        End Property

        '''<remarks/>
        <System.Xml.Serialization.XmlAttributeAttribute(DataType:="nonNegativeInteger")>  _
        Public Property Scale() As String
            Get
                Return Me.scaleField
            End Get
            Set(ByVal value As String)
                Me.scaleField = value
            End Set
        End Property

        '''<remarks/>
        <System.Xml.Serialization.XmlAttributeAttribute()>  _
        Public Property Collation() As String
            Get
                Return Me.collationField
            End Get
            Set(ByVal value As String)
                Me.collationField = value
            End Set
        End Property

        '''<remarks/>
        <System.Xml.Serialization.XmlAttributeAttribute()>  _
        Public Property StoreGeneratedPattern() As TStoreGeneratedPattern
            Get
                Return Me.storeGeneratedPatternField
            End Get
            Set(ByVal value As TStoreGeneratedPattern)
                Me.storeGeneratedPatternField = value
            End Set
        End Property

        '''<remarks/>
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property StoreGeneratedPatternSpecified() As Boolean
            Get
                Return Me.storeGeneratedPatternFieldSpecified
            End Get
            Set(ByVal value As Boolean)
                Me.storeGeneratedPatternFieldSpecified = value
            End Set
        End Property

        '''<remarks/>
        <System.Xml.Serialization.XmlAnyAttributeAttribute()>  _
        Public Property AnyAttr() As System.Collections.Generic.List(Of System.Xml.XmlAttribute)
            Get
                Return Me.anyAttrField
            End Get
            Set(ByVal value As System.Collections.Generic.List(Of System.Xml.XmlAttribute))
                Me.anyAttrField = value
            End Set
        End Property
    End Class

    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "2.0.50727.3082"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://schemas.microsoft.com/ado/2006/04/edm/ssdl")>  _
    Public Class TEntityKeyElement
        Inherits Object

        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)>  _
        Private propertyRefField As System.Collections.Generic.List(Of TPropertyRef)

        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)>  _
        Private anyField As System.Collections.Generic.List(Of System.Xml.XmlElement)

        Public Sub New()
            MyBase.New()
            If (Me.anyField Is Nothing) Then
                Me.anyField = New System.Collections.Generic.List(Of System.Xml.XmlElement)
            End If
            If (Me.propertyRefField Is Nothing) Then
                Me.propertyRefField = New System.Collections.Generic.List(Of TPropertyRef)
            End If
        End Sub

        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute("PropertyRef")>  _
        Public Property PropertyRef() As System.Collections.Generic.List(Of TPropertyRef)
            Get
                Return Me.propertyRefField
            End Get
            Set(ByVal value As System.Collections.Generic.List(Of TPropertyRef))
                Me.propertyRefField = value
            End Set
        End Property

        '''<remarks/>
        <System.Xml.Serialization.XmlAnyElementAttribute()>  _
        Public Property Any() As System.Collections.Generic.List(Of System.Xml.XmlElement)
            Get
                Return Me.anyField
            End Get
            Set(ByVal value As System.Collections.Generic.List(Of System.Xml.XmlElement))
                Me.anyField = value
            End Set
        End Property
    End Class

    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "2.0.50727.3082"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://schemas.microsoft.com/ado/2006/04/edm/ssdl")>  _
    Public Class TPropertyRef
        Inherits Object

        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)>  _
        Private documentationField As TDocumentation

        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)>  _
        Private anyField As System.Collections.Generic.List(Of System.Xml.XmlElement)

        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)>  _
        Private nameField As String

        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)>  _
        Private anyAttrField As System.Collections.Generic.List(Of System.Xml.XmlAttribute)

        Public Sub New()
            MyBase.New()
            If (Me.anyAttrField Is Nothing) Then
                Me.anyAttrField = New System.Collections.Generic.List(Of System.Xml.XmlAttribute)
            End If
            If (Me.anyField Is Nothing) Then
                Me.anyField = New System.Collections.Generic.List(Of System.Xml.XmlElement)
            End If
        End Sub

        '''<remarks/>
        Public Property Documentation() As TDocumentation
            Get
                Return Me.documentationField
            End Get
            Set(ByVal value As TDocumentation)
                Me.documentationField = value
            End Set
        End Property

        '''<remarks/>
        <System.Xml.Serialization.XmlAnyElementAttribute()>  _
        Public Property Any() As System.Collections.Generic.List(Of System.Xml.XmlElement)
            Get
                Return Me.anyField
            End Get
            Set(ByVal value As System.Collections.Generic.List(Of System.Xml.XmlElement))
                Me.anyField = value
            End Set
        End Property

        '''<remarks/>
        <System.Xml.Serialization.XmlAttributeAttribute()>  _
        Public Property Name() As String
            Get
                Return Me.nameField
            End Get
            Set(ByVal value As String)
                Me.nameField = value
            End Set
        End Property

        '''<remarks/>
        <System.Xml.Serialization.XmlAnyAttributeAttribute()>  _
        Public Property AnyAttr() As System.Collections.Generic.List(Of System.Xml.XmlAttribute)
            Get
                Return Me.anyAttrField
            End Get
            Set(ByVal value As System.Collections.Generic.List(Of System.Xml.XmlAttribute))
                Me.anyAttrField = value
            End Set
        End Property
    End Class

    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "2.0.50727.3082"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://schemas.microsoft.com/ado/2006/04/edm/ssdl")>  _
    Public Class TEntityType
        Inherits Object

        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)>  _
        Private documentationField As TDocumentation

        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)>  _
        Private keyField As TEntityKeyElement

        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)>  _
        Private itemsField As System.Collections.Generic.List(Of Object)

        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)>  _
        Private anyField As System.Collections.Generic.List(Of System.Xml.XmlElement)

        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)>  _
        Private nameField As String

        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)>  _
        Private anyAttrField As System.Collections.Generic.List(Of System.Xml.XmlAttribute)

        Public Sub New()
            MyBase.New()
            If (Me.anyAttrField Is Nothing) Then
                Me.anyAttrField = New System.Collections.Generic.List(Of System.Xml.XmlAttribute)
            End If
            If (Me.anyField Is Nothing) Then
                Me.anyField = New System.Collections.Generic.List(Of System.Xml.XmlElement)
            End If
            If (Me.itemsField Is Nothing) Then
                Me.itemsField = New System.Collections.Generic.List(Of Object)
            End If
        End Sub

        '''<remarks/>
        Public Property Documentation() As TDocumentation
            Get
                Return Me.documentationField
            End Get
            Set(ByVal value As TDocumentation)
                Me.documentationField = value
            End Set
        End Property

        '''<remarks/>
        Public Property Key() As TEntityKeyElement
            Get
                Return Me.keyField
            End Get
            Set(ByVal value As TEntityKeyElement)
                Me.keyField = value
            End Set
        End Property

        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute("NavigationProperty", GetType(TNavigationProperty)),  _
         System.Xml.Serialization.XmlElementAttribute("Property", GetType(TEntityProperty))>  _
        Public Property Items() As System.Collections.Generic.List(Of Object)
            Get
                Return Me.itemsField
            End Get
            Set(ByVal value As System.Collections.Generic.List(Of Object))
                Me.itemsField = value
            End Set
        End Property

        '''<remarks/>
        <System.Xml.Serialization.XmlAnyElementAttribute()>  _
        Public Property Any() As System.Collections.Generic.List(Of System.Xml.XmlElement)
            Get
                Return Me.anyField
            End Get
            Set(ByVal value As System.Collections.Generic.List(Of System.Xml.XmlElement))
                Me.anyField = value
            End Set
        End Property

        '''<remarks/>
        <System.Xml.Serialization.XmlAttributeAttribute()>  _
        Public Property Name() As String
            Get
                Return Me.nameField
            End Get
            Set(ByVal value As String)
                Me.nameField = value
            End Set
        End Property

        '''<remarks/>
        <System.Xml.Serialization.XmlAnyAttributeAttribute()>  _
        Public Property AnyAttr() As System.Collections.Generic.List(Of System.Xml.XmlAttribute)
            Get
                Return Me.anyAttrField
            End Get
            Set(ByVal value As System.Collections.Generic.List(Of System.Xml.XmlAttribute))
                Me.anyAttrField = value
            End Set
        End Property
    End Class

    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "2.0.50727.3082"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://schemas.microsoft.com/ado/2006/04/edm/ssdl")>  _
    Public Class TConstraint
        Inherits Object

        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)>  _
        Private documentationField As TDocumentation

        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)>  _
        Private principalField As TReferentialConstraintRoleElement

        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)>  _
        Private dependentField As TReferentialConstraintRoleElement

        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)>  _
        Private anyField As System.Collections.Generic.List(Of System.Xml.XmlElement)

        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)>  _
        Private anyAttrField As System.Collections.Generic.List(Of System.Xml.XmlAttribute)

        Public Sub New()
            MyBase.New()
            If (Me.anyAttrField Is Nothing) Then
                Me.anyAttrField = New System.Collections.Generic.List(Of System.Xml.XmlAttribute)
            End If
            If (Me.anyField Is Nothing) Then
                Me.anyField = New System.Collections.Generic.List(Of System.Xml.XmlElement)
            End If
            If (Me.dependentField Is Nothing) Then
                Me.dependentField = New TReferentialConstraintRoleElement
            End If
            If (Me.principalField Is Nothing) Then
                Me.principalField = New TReferentialConstraintRoleElement
            End If
        End Sub

        '''<remarks/>
        Public Property Documentation() As TDocumentation
            Get
                Return Me.documentationField
            End Get
            Set(ByVal value As TDocumentation)
                Me.documentationField = value
            End Set
        End Property

        '''<remarks/>
        Public Property Principal() As TReferentialConstraintRoleElement
            Get
                Return Me.principalField
            End Get
            Set(ByVal value As TReferentialConstraintRoleElement)
                Me.principalField = value
            End Set
        End Property

        '''<remarks/>
        Public Property Dependent() As TReferentialConstraintRoleElement
            Get
                Return Me.dependentField
            End Get
            Set(ByVal value As TReferentialConstraintRoleElement)
                Me.dependentField = value
            End Set
        End Property

        '''<remarks/>
        <System.Xml.Serialization.XmlAnyElementAttribute()>  _
        Public Property Any() As System.Collections.Generic.List(Of System.Xml.XmlElement)
            Get
                Return Me.anyField
            End Get
            Set(ByVal value As System.Collections.Generic.List(Of System.Xml.XmlElement))
                Me.anyField = value
            End Set
        End Property

        '''<remarks/>
        <System.Xml.Serialization.XmlAnyAttributeAttribute()>  _
        Public Property AnyAttr() As System.Collections.Generic.List(Of System.Xml.XmlAttribute)
            Get
                Return Me.anyAttrField
            End Get
            Set(ByVal value As System.Collections.Generic.List(Of System.Xml.XmlAttribute))
                Me.anyAttrField = value
            End Set
        End Property
    End Class

    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "2.0.50727.3082"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://schemas.microsoft.com/ado/2006/04/edm/ssdl")>  _
    Public Class TOnAction
        Inherits Object

        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)>  _
        Private documentationField As TDocumentation

        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)>  _
        Private anyField As System.Collections.Generic.List(Of System.Xml.XmlElement)

        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)>  _
        Private actionField As TAction

        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)>  _
        Private anyAttrField As System.Collections.Generic.List(Of System.Xml.XmlAttribute)

        Public Sub New()
            MyBase.New()
            If (Me.anyAttrField Is Nothing) Then
                Me.anyAttrField = New System.Collections.Generic.List(Of System.Xml.XmlAttribute)
            End If
            If (Me.anyField Is Nothing) Then
                Me.anyField = New System.Collections.Generic.List(Of System.Xml.XmlElement)
            End If
        End Sub

        '''<remarks/>
        Public Property Documentation() As TDocumentation
            Get
                Return Me.documentationField
            End Get
            Set(ByVal value As TDocumentation)
                Me.documentationField = value
            End Set
        End Property

        '''<remarks/>
        <System.Xml.Serialization.XmlAnyElementAttribute()>  _
        Public Property Any() As System.Collections.Generic.List(Of System.Xml.XmlElement)
            Get
                Return Me.anyField
            End Get
            Set(ByVal value As System.Collections.Generic.List(Of System.Xml.XmlElement))
                Me.anyField = value
            End Set
        End Property

        '''<remarks/>
        <System.Xml.Serialization.XmlAttributeAttribute()>  _
        Public Property Action() As TAction
            Get
                Return Me.actionField
            End Get
            Set(ByVal value As TAction)
                Me.actionField = value
            End Set
        End Property

        '''<remarks/>
        <System.Xml.Serialization.XmlAnyAttributeAttribute()>  _
        Public Property AnyAttr() As System.Collections.Generic.List(Of System.Xml.XmlAttribute)
            Get
                Return Me.anyAttrField
            End Get
            Set(ByVal value As System.Collections.Generic.List(Of System.Xml.XmlAttribute))
                Me.anyAttrField = value
            End Set
        End Property
    End Class

End Namespace
