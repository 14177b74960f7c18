' Holds a condition as attributes only: a value, a property name, a column name and an optional
' null test. It has no constructor logic and no child elements. It is used in association set
' mappings, mapping fragments, complex properties and complex type mappings.
Imports System.Xml.Serialization

Namespace Designer.EdmxDom
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "2.0.50727.3082"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.Xml.Serialization.XmlTypeAttribute(Namespace:="urn:schemas-microsoft-com:windows:storage:mapping:CS")>  _
Public Class TCondition
    
    <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)>  _
    Private valueField As String
    
    <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)>  _
    Private nameField As String
    
    <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)>  _
    Private columnNameField As String
    
    <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)>  _
    Private isNullField As Boolean
    
    <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)>  _
    Private isNullFieldSpecified As Boolean
    
    ''' <summary>
    ''' Value is written as an attribute named Value, not as element text; Nothing omits it.
    ''' </summary>
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property Value() As String
        Get
            Return Me.valueField
        End Get
        Set
            Me.valueField = value
        End Set
    End Property
    
    ''' <summary>
    ''' Name and ColumnName are independent; nothing here stops a caller from setting both or
    ''' neither.
    ''' </summary>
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
    Public Property ColumnName() As String
        Get
            Return Me.columnNameField
        End Get
        Set
            Me.columnNameField = value
        End Set
    End Property
    
    ''' <summary>
    ''' A plain Boolean cannot be absent, so whether it appears in the XML is tracked by
    ''' IsNullSpecified instead.
    ''' </summary>
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property IsNull() As Boolean
        Get
            Return Me.isNullField
        End Get
        Set
            Me.isNullField = value
        End Set
    End Property
    
    ''' <summary>
    ''' Unless this is True, IsNull is not written. With IsNull False and this False, no attribute
    ''' appears; with both set, the output is IsNull="false".
    ''' </summary>
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property IsNullSpecified() As Boolean
        Get
            Return Me.isNullFieldSpecified
        End Get
        Set
            Me.isNullFieldSpecified = value
        End Set
    End Property
End Class
End Namespace
