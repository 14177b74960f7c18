' Groups the insert and delete functions for an association set. Both slots hold
' TAssociationSetModificationFunction instances and are written as InsertFunction and
' DeleteFunction child elements.
Imports System.Xml.Serialization

Namespace Designer.EdmxDom
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "2.0.50727.3082"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.Xml.Serialization.XmlTypeAttribute(Namespace:="urn:schemas-microsoft-com:windows:storage:mapping:CS")>  _
Public Class TAssociationSetModificationFunctionMapping
    
    <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)>  _
    Private deleteFunctionField As TAssociationSetModificationFunction
    
    <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)>  _
    Private insertFunctionField As TAssociationSetModificationFunction
    
    ''' <summary>
    ''' Both functions are created eagerly, so a new mapping serializes both elements, each possibly
    ''' empty, unless a caller sets one to Nothing to drop it.
    ''' </summary>
    Public Sub New()
        MyBase.New
        If Me.insertFunctionField Is Nothing Then
            Me.insertFunctionField = New TAssociationSetModificationFunction()
        End If
        If Me.deleteFunctionField Is Nothing Then
            Me.deleteFunctionField = New TAssociationSetModificationFunction()
        End If
    End Sub
    
    ''' <summary>
    ''' Assigning here replaces the whole function object, including its end property list, rather
    ''' than merging into the existing one.
    ''' </summary>
    Public Property DeleteFunction() As TAssociationSetModificationFunction
        Get
            Return Me.deleteFunctionField
        End Get
        Set
            Me.deleteFunctionField = value
        End Set
    End Property
    
    Public Property InsertFunction() As TAssociationSetModificationFunction
        Get
            Return Me.insertFunctionField
        End Get
        Set
            Me.insertFunctionField = value
        End Set
    End Property
End Class
End Namespace
