' Groups the delete, insert and update functions for an entity type. Insert and update use the
' result-carrying subtype while delete uses the base type, so only the insert and update slots are
' typed to hold result bindings.
Imports System.Xml.Serialization

Namespace Designer.EdmxDom
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "2.0.50727.3082"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.Xml.Serialization.XmlTypeAttribute(Namespace:="urn:schemas-microsoft-com:windows:storage:mapping:CS")>  _
Public Class TEntityTypeModificationFunctionMapping
    
    <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)>  _
    Private deleteFunctionField As TEntityTypeModificationFunction
    
    <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)>  _
    Private insertFunctionField As TEntityTypeModificationFunctionWithResult
    
    <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)>  _
    Private updateFunctionField As TEntityTypeModificationFunctionWithResult
    
    ''' <summary>
    ''' All three slots are filled at construction, so a new mapping writes DeleteFunction,
    ''' InsertFunction and UpdateFunction elements even when they are empty. Set a slot to Nothing
    ''' to leave its element out.
    ''' </summary>
    Public Sub New()
        MyBase.New
        If Me.updateFunctionField Is Nothing Then
            Me.updateFunctionField = New TEntityTypeModificationFunctionWithResult()
        End If
        If Me.insertFunctionField Is Nothing Then
            Me.insertFunctionField = New TEntityTypeModificationFunctionWithResult()
        End If
        If Me.deleteFunctionField Is Nothing Then
            Me.deleteFunctionField = New TEntityTypeModificationFunction()
        End If
    End Sub
    
    ''' <summary>
    ''' Typed as the base class, so it also accepts a TEntityTypeModificationFunctionWithResult; the
    ''' XmlInclude on the base class then writes it with an xsi:type marker.
    ''' </summary>
    Public Property DeleteFunction() As TEntityTypeModificationFunction
        Get
            Return Me.deleteFunctionField
        End Get
        Set
            Me.deleteFunctionField = value
        End Set
    End Property
    
    Public Property InsertFunction() As TEntityTypeModificationFunctionWithResult
        Get
            Return Me.insertFunctionField
        End Get
        Set
            Me.insertFunctionField = value
        End Set
    End Property
    
    Public Property UpdateFunction() As TEntityTypeModificationFunctionWithResult
        Get
            Return Me.updateFunctionField
        End Get
        Set
            Me.updateFunctionField = value
        End Set
    End Property
End Class
End Namespace
