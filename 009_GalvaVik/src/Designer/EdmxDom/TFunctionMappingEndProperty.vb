' Names an association end within an association set modification function and lists the scalar
' parameter bindings for that end. It is the item type of
' TAssociationSetModificationFunction.Items.
Imports System.Xml.Serialization

Namespace Designer.EdmxDom
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "2.0.50727.3082"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.Xml.Serialization.XmlTypeAttribute(Namespace:="urn:schemas-microsoft-com:windows:storage:mapping:CS")>  _
Public Class TFunctionMappingEndProperty
    
    <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)>  _
    Private scalarPropertyField As List(Of TFunctionMappingScalarProperty)
    
    <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)>  _
    Private nameField As String
    
    ''' <summary>
    ''' The list is created up front, so it is never Nothing unless a caller assigns Nothing.
    ''' </summary>
    Public Sub New()
        MyBase.New
        If Me.scalarPropertyField Is Nothing Then
            Me.scalarPropertyField = New List(Of TFunctionMappingScalarProperty)()
        End If
    End Sub
    
    ''' <summary>
    ''' Entries use the function-mapping scalar type rather than TScalarProperty, so they carry a
    ''' parameter name and an optional version; each entry becomes a ScalarProperty element.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute("ScalarProperty")>  _
    Public Property ScalarProperty() As List(Of TFunctionMappingScalarProperty)
        Get
            Return Me.scalarPropertyField
        End Get
        Set
            Me.scalarPropertyField = value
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
End Class
End Namespace
