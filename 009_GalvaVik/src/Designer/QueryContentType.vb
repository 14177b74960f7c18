' Describes query content by a QueryContentTypeType kind plus prefix and suffix strings, as an
' XML-serializable class with plain get and set properties.
#Region " Imports "
Imports System.Xml.Serialization
#End Region

Namespace Designer
<System.Serializable(), System.CodeDom.Compiler.GeneratedCode("xsd", "2.0.50727.42"), System.ComponentModel.DesignerCategory("code")> _
Public Class QueryContentType
    Private typeField As QueryContentTypeType
    Private prefixField As String
    Private suffixField As String

    ''' <summary>
    ''' A new instance reports QueryContentTypeType.Unknown with an empty prefix and suffix until a
    ''' caller sets them.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        Me.typeField = QueryContentTypeType.Unknown
        Me.prefixField = ""
        Me.suffixField = ""
    End Sub
    
    Public Property Type() As QueryContentTypeType
        Get
            Return Me.typeField
        End Get
        Set
            Me.typeField = Value
        End Set
    End Property

    Public Property Prefix() As String
        Get
            Return Me.prefixField
        End Get
        Set
            Me.prefixField = Value
        End Set
    End Property

    Public Property Suffix() As String
        Get
            Return Me.suffixField
        End Get
        Set
            Me.suffixField = Value
        End Set
    End Property
    
End Class
End Namespace
