' Maps a complex type within a complex property, listing its conditions, scalar properties and
' nested complex properties in document order. It is one of the element kinds that
' TComplexProperty.Items can hold, and it uses the same optional IsPartial pattern.
Imports System.Xml.Serialization

Namespace Designer.EdmxDom
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "2.0.50727.3082"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.Xml.Serialization.XmlTypeAttribute(Namespace:="urn:schemas-microsoft-com:windows:storage:mapping:CS")>  _
Public Class TComplexTypeMapping
    
    <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)>  _
    Private itemsField As List(Of Object)
    
    <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)>  _
    Private typeNameField As String
    
    <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)>  _
    Private isPartialField As Boolean
    
    <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)>  _
    Private isPartialFieldSpecified As Boolean
    
    ''' <summary>
    ''' The list exists from construction, so items can be appended directly.
    ''' </summary>
    Public Sub New()
        MyBase.New
        If Me.itemsField Is Nothing Then
            Me.itemsField = New List(Of Object)()
        End If
    End Sub
    
    ''' <summary>
    ''' Accepts three element kinds, one fewer than TComplexProperty. A ComplexTypeMapping therefore
    ''' cannot directly contain another ComplexTypeMapping; it can reach one only through a nested
    ''' TComplexProperty.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute("Condition", GetType(TCondition)),  _
     System.Xml.Serialization.XmlElementAttribute("ScalarProperty", GetType(TScalarProperty)),  _
     System.Xml.Serialization.XmlElementAttribute("ComplexProperty", GetType(TComplexProperty))>  _
    Public Property Items() As List(Of Object)
        Get
            Return Me.itemsField
        End Get
        Set
            Me.itemsField = value
        End Set
    End Property
    
    ''' <summary>
    ''' Unlike Name on TComplexProperty, this carries no token data type, but both are held as plain
    ''' strings.
    ''' </summary>
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property TypeName() As String
        Get
            Return Me.typeNameField
        End Get
        Set
            Me.typeNameField = value
        End Set
    End Property
    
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
    ''' Must be True for IsPartial to be written; reading a document that has the attribute sets it
    ''' to True.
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
