' Maps an entity type, named by TypeName, to storage fragments and an optional set of modification
' functions. Fragments are repeated MappingFragment elements. The function mapping is a single
' child element that appears only once it has been assigned.
Imports System.Xml.Serialization

Namespace Designer.EdmxDom
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "2.0.50727.3082"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.Xml.Serialization.XmlTypeAttribute(Namespace:="urn:schemas-microsoft-com:windows:storage:mapping:CS")>  _
Public Class TEntityTypeMapping
    
    <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)>  _
    Private mappingFragmentField As List(Of TMappingFragment)
    
    <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)>  _
    Private modificationFunctionMappingField As TEntityTypeModificationFunctionMapping
    
    <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)>  _
    Private typeNameField As String
    
    ''' <summary>
    ''' Only the fragment list is created here. ModificationFunctionMapping is left Nothing, whereas
    ''' the function slots inside TEntityTypeModificationFunctionMapping are created by that class's
    ''' own constructor.
    ''' </summary>
    Public Sub New()
        MyBase.New
        If Me.mappingFragmentField Is Nothing Then
            Me.mappingFragmentField = New List(Of TMappingFragment)()
        End If
    End Sub
    
    <System.Xml.Serialization.XmlElementAttribute("MappingFragment")>  _
    Public Property MappingFragment() As List(Of TMappingFragment)
        Get
            Return Me.mappingFragmentField
        End Get
        Set
            Me.mappingFragmentField = value
        End Set
    End Property
    
    ''' <summary>
    ''' Nothing means no ModificationFunctionMapping element is written. Assigning a new
    ''' TEntityTypeModificationFunctionMapping brings in all three of its pre-created function slots
    ''' at once.
    ''' </summary>
    Public Property ModificationFunctionMapping() As TEntityTypeModificationFunctionMapping
        Get
            Return Me.modificationFunctionMappingField
        End Get
        Set
            Me.modificationFunctionMappingField = value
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
