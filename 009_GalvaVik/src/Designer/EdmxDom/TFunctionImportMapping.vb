' Links a function import, named by FunctionImportName, to a store function, named by
' FunctionName, and lists the entity type mappings for the import's result.
Imports System.Xml.Serialization

Namespace Designer.EdmxDom
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "2.0.50727.3082"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.Xml.Serialization.XmlTypeAttribute(Namespace:="urn:schemas-microsoft-com:windows:storage:mapping:CS")>  _
Public Class TFunctionImportMapping
    
    <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)>  _
    Private resultMappingField As List(Of TFunctionImportEntityTypeMapping)
    
    <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)>  _
    Private functionNameField As String
    
    <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)>  _
    Private functionImportNameField As String
    
    ''' <summary>
    ''' The list starts empty rather than Nothing, so result mappings can be added at once.
    ''' </summary>
    Public Sub New()
        MyBase.New
        If Me.resultMappingField Is Nothing Then
            Me.resultMappingField = New List(Of TFunctionImportEntityTypeMapping)()
        End If
    End Sub
    
    ''' <summary>
    ''' Unlike the other lists in these classes, this one is wrapped: it is written as a
    ''' ResultMapping element that contains one EntityTypeMapping child per entry. Because the list
    ''' is pre-created, an empty list still writes an empty ResultMapping element.
    ''' </summary>
    <System.Xml.Serialization.XmlArrayItemAttribute("EntityTypeMapping", IsNullable:=false)>  _
    Public Property ResultMapping() As List(Of TFunctionImportEntityTypeMapping)
        Get
            Return Me.resultMappingField
        End Get
        Set
            Me.resultMappingField = value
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
    
    <System.Xml.Serialization.XmlAttributeAttribute(DataType:="token")>  _
    Public Property FunctionImportName() As String
        Get
            Return Me.functionImportNameField
        End Get
        Set
            Me.functionImportNameField = value
        End Set
    End Property
End Class
End Namespace
