' Extends the entity modification function with result bindings, written as repeated ResultBinding
' elements; it is the type of the insert and update slots.
Imports System.Xml.Serialization

Namespace Designer.EdmxDom
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "2.0.50727.3082"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.Xml.Serialization.XmlTypeAttribute(Namespace:="urn:schemas-microsoft-com:windows:storage:mapping:CS")>  _
Public Class TEntityTypeModificationFunctionWithResult
    Inherits TEntityTypeModificationFunction
    
    <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)>  _
    Private resultBindingField As List(Of TResultBinding)
    
    ''' <summary>
    ''' MyBase.New runs first and creates Items, then this constructor adds the ResultBinding list,
    ''' so both lists are ready for use.
    ''' </summary>
    Public Sub New()
        MyBase.New
        If Me.resultBindingField Is Nothing Then
            Me.resultBindingField = New List(Of TResultBinding)()
        End If
    End Sub
    
    <System.Xml.Serialization.XmlElementAttribute("ResultBinding")>  _
    Public Property ResultBinding() As List(Of TResultBinding)
        Get
            Return Me.resultBindingField
        End Get
        Set
            Me.resultBindingField = value
        End Set
    End Property
End Class
End Namespace
