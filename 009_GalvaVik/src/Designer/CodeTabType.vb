' Holds one code tab entry as a data object that XmlSerializer can read and write. Eight String
' properties become child elements, and the two Booleans InCode and InDoc become attributes. Every
' accessor is a bare get/set over its backing field, so values pass through unchecked.
Namespace Designer

''' <summary>
''' DebuggerStepThrough makes the debugger step over these trivial accessors. Serializable also lets
''' the private fields take part in runtime serialization.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42")> _
<System.SerializableAttribute()> _
<System.Diagnostics.DebuggerStepThroughAttribute()> _
<System.ComponentModel.DesignerCategoryAttribute("code")> _
Public Class CodeTabType

    ''' <summary>
    ''' String fields start as Nothing. XmlSerializer leaves out an element whose string is Nothing
    ''' instead of writing it empty.
    ''' </summary>
    Private nameField As String

    Private displayNameField As String

    Private descriptionField As String

    Private functionNameField As String

    Private vBCodeField As String

    Private cSCodeField As String

    Private codeCommentField As String

    Private docLinkField As String

    ''' <summary>
    ''' The Boolean flags default to False when the XML has no matching attribute.
    ''' </summary>
    Private inCodeField As Boolean

    Private inDocField As Boolean

    Public Property Name() As String
        Get
            Return Me.nameField
        End Get
        Set(ByVal value As String)
            Me.nameField = value
        End Set
    End Property

    Public Property DisplayName() As String
        Get
            Return Me.displayNameField
        End Get
        Set(ByVal value As String)
            Me.displayNameField = value
        End Set
    End Property

    Public Property Description() As String
        Get
            Return Me.descriptionField
        End Get
        Set(ByVal value As String)
            Me.descriptionField = value
        End Set
    End Property

    Public Property FunctionName() As String
        Get
            Return Me.functionNameField
        End Get
        Set(ByVal value As String)
            Me.functionNameField = value
        End Set
    End Property

    Public Property VBCode() As String
        Get
            Return Me.vBCodeField
        End Get
        Set(ByVal value As String)
            Me.vBCodeField = value
        End Set
    End Property

    Public Property CSCode() As String
        Get
            Return Me.cSCodeField
        End Get
        Set(ByVal value As String)
            Me.cSCodeField = value
        End Set
    End Property

    Public Property CodeComment() As String
        Get
            Return Me.codeCommentField
        End Get
        Set(ByVal value As String)
            Me.codeCommentField = value
        End Set
    End Property

    Public Property DocLink() As String
        Get
            Return Me.docLinkField
        End Get
        Set(ByVal value As String)
            Me.docLinkField = value
        End Set
    End Property

    ''' <summary>
    ''' An XmlAttribute on a non-nullable Boolean is always written, so False shows up as an
    ''' explicit attribute instead of being left out.
    ''' </summary>
    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property InCode() As Boolean
        Get
            Return Me.inCodeField
        End Get
        Set(ByVal value As Boolean)
            Me.inCodeField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property InDoc() As Boolean
        Get
            Return Me.inDocField
        End Get
        Set(ByVal value As Boolean)
            Me.inDocField = value
        End Set
    End Property
End Class
End Namespace
