' Describes one function bound to a change in an association set: a function name and a
' rows-affected parameter as attributes, plus the end properties whose scalar bindings feed it. It
' is the type of both the insert and the delete slots of
' TAssociationSetModificationFunctionMapping, so one shape serves both operations.
Imports System.Xml.Serialization

Namespace Designer.EdmxDom
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "2.0.50727.3082"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.Xml.Serialization.XmlTypeAttribute(Namespace:="urn:schemas-microsoft-com:windows:storage:mapping:CS")>  _
Public Class TAssociationSetModificationFunction
    
    <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)>  _
    Private itemsField As List(Of TFunctionMappingEndProperty)
    
    <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)>  _
    Private functionNameField As String
    
    <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)>  _
    Private rowsAffectedParameterField As String
    
    ''' <summary>
    ''' Starts with an empty list so end properties can be appended without a null check.
    ''' </summary>
    Public Sub New()
        MyBase.New
        If Me.itemsField Is Nothing Then
            Me.itemsField = New List(Of TFunctionMappingEndProperty)()
        End If
    End Sub
    
    ''' <summary>
    ''' The property is named Items, but each entry serializes as an EndProperty element, one per
    ''' TFunctionMappingEndProperty, with no wrapper element.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute("EndProperty")>  _
    Public Property Items() As List(Of TFunctionMappingEndProperty)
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
