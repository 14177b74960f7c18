' Maps one complex-valued property. Its name and type are attributes, and its contents are an
' ordered mix of scalar properties, nested complex properties, conditions and complex type
' mappings held in a single object list. Because TComplexProperty can contain itself, the
' structure can nest to any depth. The optional IsPartial flag is written only when it is marked
' as specified.
Imports System.Xml.Serialization

Namespace Designer.EdmxDom
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "2.0.50727.3082"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.Xml.Serialization.XmlTypeAttribute(Namespace:="urn:schemas-microsoft-com:windows:storage:mapping:CS")>  _
Public Class TComplexProperty
    
    <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)>  _
    Private itemsField As List(Of Object)
    
    <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)>  _
    Private nameField As String
    
    <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)>  _
    Private typeNameField As String
    
    <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)>  _
    Private isPartialField As Boolean
    
    <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)>  _
    Private isPartialFieldSpecified As Boolean
    
    ''' <summary>
    ''' Only the list needs creating; the Boolean pair starts as False and False.
    ''' </summary>
    Public Sub New()
        MyBase.New
        If Me.itemsField Is Nothing Then
            Me.itemsField = New List(Of Object)()
        End If
    End Sub
    
    ''' <summary>
    ''' Each entry's runtime type picks its element name: a TCondition is written as Condition, and
    ''' a TComplexProperty as a nested ComplexProperty. Reading keeps document order, so mixed
    ''' elements come back in sequence. An entry of any other type cannot be serialized.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute("ScalarProperty", GetType(TScalarProperty)),  _
     System.Xml.Serialization.XmlElementAttribute("ComplexProperty", GetType(TComplexProperty)),  _
     System.Xml.Serialization.XmlElementAttribute("Condition", GetType(TCondition)),  _
     System.Xml.Serialization.XmlElementAttribute("ComplexTypeMapping", GetType(TComplexTypeMapping))>  _
    Public Property Items() As List(Of Object)
        Get
            Return Me.itemsField
        End Get
        Set
            Me.itemsField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlAttributeAttribute(DataType:="token")>  _
    Public Property Name() As String
        Get
            Return Me.nameField
        End Get
        Set
            Me.nameField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property TypeName() As String
        Get
            Return Me.typeNameField
        End Get
        Set
            Me.typeNameField = value
        End Set
    End Property
    
    ''' <summary>
    ''' Defaults to False, and on its own it never reaches the XML.
    ''' </summary>
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property IsPartial() As Boolean
        Get
            Return Me.isPartialField
        End Get
        Set
            Me.isPartialField = value
        End Set
    End Property
    
    ''' <summary>
    ''' XmlSerializer writes IsPartial only when this is True, and sets this to True when it reads
    ''' the attribute. Setting IsPartial to True without also setting this is therefore lost on
    ''' save.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property IsPartialSpecified() As Boolean
        Get
            Return Me.isPartialFieldSpecified
        End Get
        Set
            Me.isPartialFieldSpecified = value
        End Set
    End Property
End Class
End Namespace
