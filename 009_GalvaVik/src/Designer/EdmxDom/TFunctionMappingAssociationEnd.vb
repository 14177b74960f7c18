' Binds one association end within an entity modification function. The association set and its
' From and To ends are token attributes, and the scalar property bindings for that end are child
' elements. It is one of the item kinds in TEntityTypeModificationFunction.Items.
Imports System.Xml.Serialization

Namespace Designer.EdmxDom
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "2.0.50727.3082"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.Xml.Serialization.XmlTypeAttribute(Namespace:="urn:schemas-microsoft-com:windows:storage:mapping:CS")>  _
Public Class TFunctionMappingAssociationEnd
    
    <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)>  _
    Private scalarPropertyField As List(Of TFunctionMappingScalarProperty)
    
    <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)>  _
    Private associationSetField As String
    
    <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)>  _
    Private fromField As String
    
    <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)>  _
    Private toField As String
    
    ''' <summary>
    ''' Creates the list so bindings can be added immediately.
    ''' </summary>
    Public Sub New()
        MyBase.New
        If Me.scalarPropertyField Is Nothing Then
            Me.scalarPropertyField = New List(Of TFunctionMappingScalarProperty)()
        End If
    End Sub
    
    ''' <summary>
    ''' Holds function-mapping scalar properties, each written as a ScalarProperty child element
    ''' with no wrapper.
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
    Public Property AssociationSet() As String
        Get
            Return Me.associationSetField
        End Get
        Set
            Me.associationSetField = value
        End Set
    End Property
    
    ''' <summary>
    ''' From and To are independent strings; nothing here checks that they differ or that they
    ''' belong to AssociationSet.
    ''' </summary>
    <System.Xml.Serialization.XmlAttributeAttribute(DataType:="token")>  _
    Public Property From() As String
        Get
            Return Me.fromField
        End Get
        Set
            Me.fromField = value
        End Set
    End Property
    
    ''' <summary>
    ''' The brackets escape the VB keyword To; the XML attribute name is still To.
    ''' </summary>
    <System.Xml.Serialization.XmlAttributeAttribute(DataType:="token")>  _
    Public Property [To]() As String
        Get
            Return Me.toField
        End Get
        Set
            Me.toField = value
        End Set
    End Property
End Class
End Namespace
