' Holds a typed operand as two strings, Type and Value, in an XML-serializable class.
#Region " Imports "
Imports System.Xml.Serialization
#End Region

Namespace Designer
<System.Serializable(), System.CodeDom.Compiler.GeneratedCode("xsd", "2.0.50727.42"), System.ComponentModel.DesignerCategory("code")> _
Public Class OperandType
    Private typeField As String
    Private valueField As String
    
    ''' <summary>
    ''' Both strings start as "" so an unset operand serializes as empty text rather than being
    ''' omitted.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        Me.typeField = ""
        Me.valueField = ""
    End Sub

    Public Property Type() As String
        Get
            Return Me.typeField
        End Get
        Set
            Me.typeField = Value
        End Set
    End Property

    Public Property Value() As String
        Get
            Return Me.valueField
        End Get
        Set
            Me.valueField = Value
        End Set
    End Property
End Class
End Namespace
