' Binds a complex property within a modification function by name and type, holding scalar
' bindings and nested complex bindings in document order. Because it can contain itself, nested
' complex values can map to any depth.
Imports System.Xml.Serialization

Namespace Designer.EdmxDom
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "2.0.50727.3082"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.Xml.Serialization.XmlTypeAttribute(Namespace:="urn:schemas-microsoft-com:windows:storage:mapping:CS")>  _
Public Class TFunctionMappingComplexProperty
    
    <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)>  _
    Private itemsField As List(Of Object)
    
    <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)>  _
    Private nameField As String
    
    <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)>  _
    Private typeNameField As String
    
    ''' <summary>
    ''' The list exists from construction, so bindings can be appended directly.
    ''' </summary>
    Public Sub New()
        MyBase.New
        If Me.itemsField Is Nothing Then
            Me.itemsField = New List(Of Object)()
        End If
    End Sub
    
    ''' <summary>
    ''' Only two element kinds are accepted; for example, a TFunctionMappingScalarProperty becomes
    ''' ScalarProperty. The conditions and type mappings allowed in TComplexProperty have no place
    ''' here.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute("ScalarProperty", GetType(TFunctionMappingScalarProperty)),  _
     System.Xml.Serialization.XmlElementAttribute("ComplexProperty", GetType(TFunctionMappingComplexProperty))>  _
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
End Class
End Namespace
