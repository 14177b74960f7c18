' Maps one association end, by name, to a list of scalar property mappings, and serves as the
' element type of TAssociationSetMapping.EndProperty.
Imports System.Xml.Serialization

Namespace Designer.EdmxDom
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "2.0.50727.3082"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.Xml.Serialization.XmlTypeAttribute(Namespace:="urn:schemas-microsoft-com:windows:storage:mapping:CS")>  _
Public Class TEndProperty
    
    <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)>  _
    Private scalarPropertyField As List(Of TScalarProperty)
    
    <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)>  _
    Private nameField As String
    
    ''' <summary>
    ''' The list is created up front so callers can add scalar properties without a null check.
    ''' </summary>
    Public Sub New()
        MyBase.New
        If Me.scalarPropertyField Is Nothing Then
            Me.scalarPropertyField = New List(Of TScalarProperty)()
        End If
    End Sub
    
    ''' <summary>
    ''' Each entry becomes a ScalarProperty child element with no wrapper, and the order in the list
    ''' is the order in the XML.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute("ScalarProperty")>  _
    Public Property ScalarProperty() As List(Of TScalarProperty)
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
