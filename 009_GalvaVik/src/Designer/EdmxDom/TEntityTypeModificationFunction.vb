' Describes a function bound to an entity change: the function name and rows-affected parameter as
' attributes, plus an ordered mix of scalar property, association end and complex property
' bindings. It is the base of TEntityTypeModificationFunctionWithResult and serves directly as the
' shape of the delete function.
Imports System.Xml.Serialization

Namespace Designer.EdmxDom
''' <summary>
''' XmlInclude lets the serializer accept the derived type wherever this base type is declared,
''' writing an xsi:type marker so that the subclass is restored on read.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "2.0.50727.3082"),  _
 System.Xml.Serialization.XmlIncludeAttribute(GetType(TEntityTypeModificationFunctionWithResult)),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.Xml.Serialization.XmlTypeAttribute(Namespace:="urn:schemas-microsoft-com:windows:storage:mapping:CS")>  _
Public Class TEntityTypeModificationFunction
    
    <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)>  _
    Private itemsField As List(Of Object)
    
    <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)>  _
    Private functionNameField As String
    
    <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)>  _
    Private rowsAffectedParameterField As String
    
    ''' <summary>
    ''' Runs before any derived constructor, so subclasses also start with an empty Items list.
    ''' </summary>
    Public Sub New()
        MyBase.New
        If Me.itemsField Is Nothing Then
            Me.itemsField = New List(Of Object)()
        End If
    End Sub
    
    ''' <summary>
    ''' The entry type chooses the element: TFunctionMappingScalarProperty is written as
    ''' ScalarProperty, TFunctionMappingAssociationEnd as AssociationEnd, and
    ''' TFunctionMappingComplexProperty as ComplexProperty. These are function-mapping types, not
    ''' the TScalarProperty and TComplexProperty used in fragments.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute("ScalarProperty", GetType(TFunctionMappingScalarProperty)),  _
     System.Xml.Serialization.XmlElementAttribute("AssociationEnd", GetType(TFunctionMappingAssociationEnd)),  _
     System.Xml.Serialization.XmlElementAttribute("ComplexProperty", GetType(TFunctionMappingComplexProperty))>  _
    Public Property Items() As List(Of Object)
        Get
            Return Me.itemsField
        End Get
        Set
            Me.itemsField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property FunctionName() As String
        Get
            Return Me.functionNameField
        End Get
        Set
            Me.functionNameField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property RowsAffectedParameter() As String
        Get
            Return Me.rowsAffectedParameterField
        End Get
        Set
            Me.rowsAffectedParameterField = value
        End Set
    End Property
End Class
End Namespace
