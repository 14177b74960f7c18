' Holds one association set mapping as an XmlSerializer object graph: the name, type name and
' store entity set become XML attributes, while end properties, conditions, a query view string
' and an optional modification function mapping become child elements in the shared mapping
' namespace. The constructor fills the two lists up front, so code that builds or edits a mapping
' can add to EndProperty and Condition straight away. ModificationFunctionMapping stays Nothing
' until a caller assigns one.
Imports System.Xml.Serialization

Namespace Designer.EdmxDom
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "2.0.50727.3082"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.Xml.Serialization.XmlTypeAttribute(Namespace:="urn:schemas-microsoft-com:windows:storage:mapping:CS")>  _
Public Class TAssociationSetMapping
    
    <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)>  _
    Private queryViewField As String
    
    <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)>  _
    Private endPropertyField As List(Of TEndProperty)
    
    <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)>  _
    Private conditionField As List(Of TCondition)
    
    <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)>  _
    Private modificationFunctionMappingField As TAssociationSetModificationFunctionMapping
    
    <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)>  _
    Private nameField As String
    
    <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)>  _
    Private typeNameField As String
    
    <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)>  _
    Private storeEntitySetField As String
    
    ''' <summary>
    ''' Both lists are created here so a new mapping never hands out a Nothing list. The checks
    ''' always pass inside a constructor, but a setter can later put Nothing back, and after that
    ''' callers must test the list before adding to it.
    ''' </summary>
    Public Sub New()
        MyBase.New
        If Me.conditionField Is Nothing Then
            Me.conditionField = New List(Of TCondition)()
        End If
        If Me.endPropertyField Is Nothing Then
            Me.endPropertyField = New List(Of TEndProperty)()
        End If
    End Sub
    
    ''' <summary>
    ''' Has no XmlAttribute, so it maps to a QueryView child element whose text is this string;
    ''' Nothing leaves the element out.
    ''' </summary>
    Public Property QueryView() As String
        Get
            Return Me.queryViewField
        End Get
        Set
            Me.queryViewField = value
        End Set
    End Property
    
    ''' <summary>
    ''' Each TEndProperty is written as its own EndProperty element directly under the mapping, with
    ''' no wrapping list element; an empty list writes nothing.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute("EndProperty")>  _
    Public Property EndProperty() As List(Of TEndProperty)
        Get
            Return Me.endPropertyField
        End Get
        Set
            Me.endPropertyField = value
        End Set
    End Property
    
    ''' <summary>
    ''' Conditions follow the same unwrapped pattern, one Condition element per entry, in list
    ''' order.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute("Condition")>  _
    Public Property Condition() As List(Of TCondition)
        Get
            Return Me.conditionField
        End Get
        Set
            Me.conditionField = value
        End Set
    End Property
    
    ''' <summary>
    ''' Not created by the constructor, so a mapping writes no ModificationFunctionMapping element
    ''' until a caller assigns one.
    ''' </summary>
    Public Property ModificationFunctionMapping() As TAssociationSetModificationFunctionMapping
        Get
            Return Me.modificationFunctionMappingField
        End Get
        Set
            Me.modificationFunctionMappingField = value
        End Set
    End Property
    
    ''' <summary>
    ''' The token data type only labels the schema type; the value is still held and written as a
    ''' plain string.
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
    
    <System.Xml.Serialization.XmlAttributeAttribute(DataType:="token")>  _
    Public Property TypeName() As String
        Get
            Return Me.typeNameField
        End Get
        Set
            Me.typeNameField = value
        End Set
    End Property
    
    ''' <summary>
    ''' Written as a plain attribute; Nothing omits it.
    ''' </summary>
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
