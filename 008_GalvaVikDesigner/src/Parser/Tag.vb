Imports System.Collections
Imports System.Text

Namespace Global.GalvaVik.Parser

    ''' <summary>
    ''' Kind of a node in a parsed page. Element tags carry one kind under the several names the
    ''' callers write; an element's own end tag is its CloseTag, not a sibling.
    ''' </summary>
    Public Enum TagType
        UnknownTag = 0
        ''' <summary>An element: &lt;x ...&gt; with its content and end tag, or &lt;x .../&gt;.</summary>
        BeginAndEndTag = 1
        StartTag = 1
        Begin = 1
        Start = 1
        Open = 1
        Element = 1
        ASPX_CONTROL = 1
        ''' <summary>An end tag: an element's CloseTag, or a stray &lt;/x&gt; with no start.</summary>
        ClosedTags = 2
        EndTag = 2
        [End] = 2
        ''' <summary>Text between tags.</summary>
        CData = 3
        Comment = 4
        ''' <summary>Server code and directives: &lt;% ... %&gt;.</summary>
        Code = 5
    End Enum

    ''' <summary>
    ''' One node of a parsed page: an element, an end tag, text, a comment or a code block. Value is
    ''' the node's own text (an element's start tag as written, re-rendered once its name or
    ''' attributes change); ToString adds the content and the end tag.
    ''' </summary>
    Public Class Tag
        Private _name As String = ""
        Private _tagType As TagType = TagType.BeginAndEndTag
        Private _raw As String = Nothing
        Private _selfClosed As Boolean
        Friend _parent As Tag
        Friend _parser As ASPXParser
        Private _closeTag As Tag
        Private ReadOnly _childTags As TagCollection
        Private ReadOnly _attributes As AttributeCollection

        Public Sub New()
            _childTags = New TagCollection(Me)
            _attributes = New AttributeCollection(Me)
        End Sub

        ''' <summary>A new tag of the given kind, appended to parent's children.</summary>
        Public Sub New(ByVal parent As Tag, ByVal type As TagType)
            Me.New()
            _tagType = type
            If Not parent Is Nothing Then parent.ChildTags.Append(Me)
        End Sub

        Friend Sub New(ByVal type As TagType, ByVal raw As String)
            Me.New()
            _tagType = type
            _raw = raw
        End Sub

        Public Property Name() As String
            Get
                Return _name
            End Get
            Set(ByVal value As String)
                _name = value
                Touch()
                If Not _closeTag Is Nothing Then _closeTag._raw = "</" & value & ">"
            End Set
        End Property

        Public ReadOnly Property Prefix() As String
            Get
                Dim i As Integer = _name.IndexOf(":"c)
                If i < 0 Then Return Nothing
                Return _name.Substring(0, i)
            End Get
        End Property

        Public ReadOnly Property LocalName() As String
            Get
                Return _name.Substring(_name.IndexOf(":"c) + 1)
            End Get
        End Property

        Public Property TagType() As TagType
            Get
                Return _tagType
            End Get
            Set(ByVal value As TagType)
                _tagType = value
            End Set
        End Property

        Public ReadOnly Property Attributes() As AttributeCollection
            Get
                Return _attributes
            End Get
        End Property

        Public ReadOnly Property ChildTags() As TagCollection
            Get
                Return _childTags
            End Get
        End Property

        Public ReadOnly Property HasChildTags() As Boolean
            Get
                Return _childTags.Count > 0
            End Get
        End Property

        Public ReadOnly Property Parent() As Tag
            Get
                Return _parent
            End Get
        End Property

        ''' <summary>The parser whose document holds this tag.</summary>
        Public ReadOnly Property Parser() As ASPXParser
            Get
                Dim t As Tag = Me
                While t._parser Is Nothing AndAlso Not t._parent Is Nothing
                    t = t._parent
                End While
                Return t._parser
            End Get
        End Property

        ''' <summary>The element's end tag, or Nothing for a self-closed or unclosed element.</summary>
        Public Property CloseTag() As Tag
            Get
                Return _closeTag
            End Get
            Set(ByVal value As Tag)
                _closeTag = value
            End Set
        End Property

        Public Property IsSelfClosed() As Boolean
            Get
                Return _selfClosed
            End Get
            Set(ByVal value As Boolean)
                _selfClosed = value
                Touch()
            End Set
        End Property

        Public ReadOnly Property IsGenOrAsp() As Boolean
            Get
                Dim p As String = Prefix
                Return _tagType = TagType.Element AndAlso Not p Is Nothing AndAlso _
                    (String.Compare(p, "GEN", True) = 0 OrElse String.Compare(p, "ASP", True) = 0)
            End Get
        End Property

        ''' <summary>GEN tags are named by NAME, server controls and others by ID.</summary>
        Private ReadOnly Property IdentifierKey() As String
            Get
                If String.Compare(Prefix, "GEN", True) = 0 Then Return "NAME"
                Return "ID"
            End Get
        End Property

        Public ReadOnly Property HasIdentifier() As Boolean
            Get
                Return _tagType = TagType.Element AndAlso GetAttribute(IdentifierKey) <> ""
            End Get
        End Property

        Public Property Identifier() As String
            Get
                Return GetAttribute(IdentifierKey)
            End Get
            Set(ByVal value As String)
                UpdateAttribute(IdentifierKey, value)
            End Set
        End Property

        ''' <summary>The node's own text: an element's start tag, or the text of any other node.</summary>
        Public Property Value() As String
            Get
                If _raw Is Nothing Then Return RenderStartTag()
                Return _raw
            End Get
            Set(ByVal value As String)
                _raw = value
            End Set
        End Property

        Friend Sub Touch()
            If _tagType = TagType.Element Then _raw = Nothing
        End Sub

        Private Function RenderStartTag() As String
            Dim sb As New StringBuilder("<" & _name)
            For Each a As Attribute In _attributes
                sb.Append(" ").Append(a.ToString())
            Next
            If _selfClosed Then sb.Append(" /")
            sb.Append(">")
            Return sb.ToString()
        End Function

        ''' <summary>The attribute's value, or Nothing when the tag has none of that name.</summary>
        Public Function GetAttribute(ByVal name As String) As String
            Dim a As Attribute = _attributes.Item(name)
            If a Is Nothing Then Return Nothing
            Return a.Value
        End Function

        ''' <summary>Sets the attribute, adding it when the tag has none of that name; Nothing removes it.</summary>
        Public Sub UpdateAttribute(ByVal name As String, ByVal value As String)
            If value Is Nothing Then
                RemoveAttribute(name)
                Return
            End If
            Dim a As Attribute = _attributes.Item(name)
            If a Is Nothing Then
                a = New Attribute(Me)
                a.Key = name
            End If
            a.Value = value
        End Sub

        Public Sub RemoveAttribute(ByVal name As String)
            _attributes.Remove(name)
        End Sub

        Public Function GetNextSibling() As Tag
            If _parent Is Nothing Then Return Nothing
            Dim i As Integer = _parent.ChildTags.IndexOf(Me)
            If i < 0 OrElse i + 1 >= _parent.ChildTags.Count Then Return Nothing
            Return _parent.ChildTags.Item(i + 1)
        End Function

        Public Function GetPrevSibling() As Tag
            If _parent Is Nothing Then Return Nothing
            Dim i As Integer = _parent.ChildTags.IndexOf(Me)
            If i <= 0 Then Return Nothing
            Return _parent.ChildTags.Item(i - 1)
        End Function

        ''' <summary>Every element below this one, depth first.</summary>
        Public Function GetAllTagsRecursively() As ArrayList
            Dim list As New ArrayList
            For Each t As Tag In _childTags
                If t._tagType = TagType.Element Then list.Add(t)
                list.AddRange(t.GetAllTagsRecursively())
            Next
            Return list
        End Function

        Public Function GetAllTagsByNameAndAttribute(ByVal tagName As String, ByVal attributeName As String, ByVal attributeValue As String) As ArrayList
            Dim list As New ArrayList
            For Each t As Tag In GetAllTagsRecursively()
                If t.IsNamed(tagName) AndAlso String.Compare(t.GetAttribute(attributeName), attributeValue, True) = 0 Then list.Add(t)
            Next
            Return list
        End Function

        ''' <summary>True when the full name or the local name equals tagName, ignoring case.</summary>
        Friend Function IsNamed(ByVal tagName As String) As Boolean
            Return String.Compare(_name, tagName, True) = 0 OrElse String.Compare(LocalName, tagName, True) = 0
        End Function

        Public Function GetFullChildTagsValue() As String
            Dim sb As New StringBuilder
            For Each t As Tag In _childTags
                sb.Append(t.ToString())
            Next
            Return sb.ToString()
        End Function

        Public Function GetFullTagValueWithoutChild() As String
            If _closeTag Is Nothing Then Return Value
            Return Value & _closeTag.ToString()
        End Function

        Public Function GetFullTagValueWithChild() As String
            Return ToString()
        End Function

        Public Sub WriteFullTagValueWithChild(ByVal writer As System.IO.TextWriter)
            writer.Write(ToString())
        End Sub

        Public Shared Sub WriteTraverse(ByVal tag As Tag, ByVal writer As System.IO.TextWriter)
            writer.Write(tag.ToString())
        End Sub

        ''' <summary>Puts other, with its content, in this tag's place; this tag leaves the page.</summary>
        Public Sub Replace(ByVal other As Tag)
            If _parent Is Nothing OrElse other Is Nothing Then Return
            Dim parent As Tag = _parent
            parent.ChildTags.InsertBefore(Me, other)
            parent.ChildTags.Remove(Me)
        End Sub

        ''' <summary>Replaces this tag in its parent by the tags parsed from text.</summary>
        Public Sub Replace(ByVal text As String)
            If _parent Is Nothing Then Return
            Dim p As New ASPXParser
            p.AutoGenerateUniqueName = False
            p.Parse(text)
            For Each t As Tag In p.GetRoot().ChildTags.ToArrayList()
                _parent.ChildTags.InsertBefore(Me, t)
            Next
            _parent.ChildTags.Remove(Me)
        End Sub

        Public Overrides Function ToString() As String
            If _closeTag Is Nothing AndAlso _childTags.Count = 0 Then Return Value
            Return Value & GetFullChildTagsValue() & If(_closeTag Is Nothing, "", _closeTag.ToString())
        End Function
    End Class

    ''' <summary>The root of a parsed page: its children are the top-level nodes.</summary>
    Public Class Document
        Inherits Tag

        Public Sub New()
            MyBase.New()
            Name = ""
            TagType = TagType.UnknownTag
            Value = ""
        End Sub

        ''' <summary>Parses text with the given parser and takes its top-level nodes.</summary>
        Public Sub New(ByVal text As String, ByVal parser As ASPXParser)
            Me.New()
            parser.Parse(text)
            For Each t As Tag In parser.GetRoot().ChildTags.ToArrayList()
                ChildTags.Append(t)
            Next
            _parser = parser
        End Sub

        Public ReadOnly Property AllTagsInCurrentDomLevel() As ArrayList
            Get
                Dim list As New ArrayList
                For Each t As Tag In ChildTags
                    If t.TagType = TagType.Element Then list.Add(t)
                Next
                Return list
            End Get
        End Property
    End Class

End Namespace
