' Maps part of an entity type to one store entity set, named by StoreEntitySet, through an ordered
' mix of complex properties, scalar properties and conditions. It is the item type of
' TEntityTypeMapping.MappingFragment.
Imports System.Xml.Serialization

Namespace Designer.EdmxDom
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "2.0.50727.3082"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.Xml.Serialization.XmlTypeAttribute(Namespace:="urn:schemas-microsoft-com:windows:storage:mapping:CS")>  _
Public Class TMappingFragment
    
    <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)>  _
    Private itemsField As List(Of Object)
    
    <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)>  _
    Private storeEntitySetField As String
    
    ''' <summary>
    ''' The list is ready at construction, so items can be appended without a null check.
    ''' </summary>
    Public Sub New()
        MyBase.New
        If Me.itemsField Is Nothing Then
            Me.itemsField = New List(Of Object)()
        End If
    End Sub
    
    ''' <summary>
    ''' The entry type picks the element name, and entries of any other type cannot be written. Read
    ''' order follows the document, so interleaved ComplexProperty, ScalarProperty and Condition
    ''' elements keep their sequence.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute("ComplexProperty", GetType(TComplexProperty)),  _
     System.Xml.Serialization.XmlElementAttribute("ScalarProperty", GetType(TScalarProperty)),  _
     System.Xml.Serialization.XmlElementAttribute("Condition", GetType(TCondition))>  _
    Public Property Items() As List(Of Object)
        Get
            Return Me.itemsField
        End Get
        Set
            Me.itemsField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property StoreEntitySet() As String
        Get
            Return Me.storeEntitySetField
        End Get
        Set
            Me.storeEntitySetField = value
        End Set
    End Property
End Class
End Namespace
