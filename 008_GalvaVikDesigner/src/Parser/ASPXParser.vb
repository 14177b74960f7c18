Imports System.Collections
Imports System.IO
Imports System.Text

Namespace Global.GalvaVik.Parser

    ''' <summary>
    ''' Parses ASPX/HTML markup into a tree of tags (GetRoot) that prints back to the same text.
    ''' Quoted attribute values are read whole, so markup inside them stays text.
    ''' </summary>
    Public Class ASPXParser
        Implements IDisposable

        Private Shared ReadOnly VoidElements() As String = {"br", "hr", "img", "input", "meta", "link", "col", "area", "base", "param", "wbr", "embed", "source"}
        Private Shared ReadOnly RawTextElements() As String = {"script", "style"}

        Private _root As Document
        Private _autoGenerateUniqueName As Boolean = True
        Private _ignoreGenTagInTagAttribute As Boolean

        Public Sub New()
            _root = New Document()
            _root._parser = Me
        End Sub

        ''' <summary>When set, each GEN tag parsed without a NAME is given one unique in the page.</summary>
        Public Property AutoGenerateUniqueName() As Boolean
            Get
                Return _autoGenerateUniqueName
            End Get
            Set(ByVal value As Boolean)
                _autoGenerateUniqueName = value
            End Set
        End Property

        ''' <summary>
        ''' When set, a tag written inside another tag's attributes (a GEN tag giving an attribute
        ''' its value, whose own quotes may be those of the value) is read as part of the attribute,
        ''' not as a tag; otherwise a quoted value ends at the next quote of its kind.
        ''' </summary>
        Public Property IgnoreGenTagInTagAttribute() As Boolean
            Get
                Return _ignoreGenTagInTagAttribute
            End Get
            Set(ByVal value As Boolean)
                _ignoreGenTagInTagAttribute = value
            End Set
        End Property

        Public ReadOnly Property Document() As Document
            Get
                Return _root
            End Get
        End Property

        Public Function GetRoot() As Document
            Return _root
        End Function

        Public Sub ParseFile(ByVal fileName As String)
            Parse(File.ReadAllText(fileName))
        End Sub

        ''' <summary>Replaces the parser's tree by the tree of text.</summary>
        Public Sub Parse(ByVal text As String)
            _root = New Document()
            _root._parser = Me
            If text Is Nothing Then Return

            Dim stack As New Stack
            Dim current As Tag = _root
            Dim i As Integer = 0
            Dim textStart As Integer = 0
            Dim n As Integer = text.Length

            While i < n
                If text(i) <> "<"c OrElse i + 1 >= n Then
                    i += 1
                    Continue While
                End If
                Dim c As Char = text(i + 1)
                Dim close As Integer = -1
                Dim node As Tag = Nothing

                If String.CompareOrdinal(text, i, "<!--", 0, 4) = 0 Then
                    close = IndexAfter(text, "-->", i + 4)
                    node = New Tag(TagType.Comment, Nothing)
                ElseIf c = "%"c Then
                    close = IndexAfter(text, "%>", i + 2)
                    node = New Tag(TagType.Code, Nothing)
                ElseIf c = "!"c OrElse c = "?"c Then
                    close = IndexAfter(text, ">", i + 2)
                    node = New Tag(TagType.UnknownTag, Nothing)
                ElseIf c = "/"c Then
                    close = IndexAfter(text, ">", i + 2)
                    If close > 0 Then
                        FlushText(text, textStart, i, current)
                        Dim endName As String = text.Substring(i + 2, close - i - 3).Trim()
                        Dim endTag As New Tag(TagType.EndTag, text.Substring(i, close - i))
                        endTag.Name = endName
                        endTag.Value = text.Substring(i, close - i)
                        current = CloseElement(stack, current, endTag)
                        i = close
                        textStart = i
                        Continue While
                    End If
                ElseIf Char.IsLetter(c) Then
                    Dim element As Tag = ReadStartTag(text, i, close, _ignoreGenTagInTagAttribute)
                    If Not element Is Nothing Then
                        FlushText(text, textStart, i, current)
                        current.ChildTags.Append(element)
                        i = close
                        If Not element.IsSelfClosed AndAlso Array.IndexOf(VoidElements, element.Name.ToLowerInvariant()) < 0 Then
                            If Array.IndexOf(RawTextElements, element.Name.ToLowerInvariant()) >= 0 Then
                                Dim endAt As Integer = text.IndexOf("</" & element.Name, i, StringComparison.OrdinalIgnoreCase)
                                If endAt < 0 Then endAt = n
                                FlushText(text, i, endAt, element)
                                i = endAt
                            End If
                            stack.Push(current)
                            current = element
                        End If
                        textStart = i
                        Continue While
                    End If
                End If

                If Not node Is Nothing AndAlso close > 0 Then
                    FlushText(text, textStart, i, current)
                    node.Value = text.Substring(i, close - i)
                    current.ChildTags.Append(node)
                    i = close
                    textStart = i
                Else
                    i += 1
                End If
            End While
            FlushText(text, textStart, n, current)

            If _autoGenerateUniqueName Then GenerateUniqueNames()
        End Sub

        ''' <summary>Index just past the first match of token at or after start, or -1.</summary>
        Private Shared Function IndexAfter(ByVal text As String, ByVal token As String, ByVal start As Integer) As Integer
            If start > text.Length Then Return -1
            Dim at As Integer = text.IndexOf(token, start, StringComparison.Ordinal)
            If at < 0 Then Return -1
            Return at + token.Length
        End Function

        Private Shared Sub FlushText(ByVal text As String, ByVal fromIndex As Integer, ByVal toIndex As Integer, ByVal parent As Tag)
            If toIndex > fromIndex Then
                parent.ChildTags.Append(New Tag(TagType.CData, text.Substring(fromIndex, toIndex - fromIndex)))
            End If
        End Sub

        ''' <summary>Closes the open element the end tag names; a stray end tag becomes a node of its own.</summary>
        Private Shared Function CloseElement(ByVal stack As Stack, ByVal current As Tag, ByVal endTag As Tag) As Tag
            Dim t As Tag = current
            Dim depth As Integer = 0
            While Not t Is Nothing AndAlso Not TypeOf t Is Document
                If String.Compare(t.Name, endTag.Name, True) = 0 Then
                    t.CloseTag = endTag
                    endTag._parent = t
                    For k As Integer = 0 To depth
                        current = CType(stack.Pop(), Tag)
                    Next
                    Return current
                End If
                t = t.Parent
                depth += 1
            End While
            current.ChildTags.Append(endTag)
            Return current
        End Function

        ''' <summary>Reads &lt;name attr="v" ...&gt; at start; Nothing when it does not end with '&gt;'.</summary>
        Private Shared Function ReadStartTag(ByVal text As String, ByVal start As Integer, ByRef close As Integer, ByVal nestedTags As Boolean) As Tag
            Dim n As Integer = text.Length
            Dim i As Integer = start + 1
            While i < n AndAlso (Char.IsLetterOrDigit(text(i)) OrElse ":_.-".IndexOf(text(i)) >= 0)
                i += 1
            End While
            Dim tag As New Tag(TagType.Element, Nothing)
            tag.Name = text.Substring(start + 1, i - start - 1)
            While i < n
                Dim c As Char = text(i)
                If Char.IsWhiteSpace(c) Then
                    i += 1
                ElseIf c = ">"c Then
                    close = i + 1
                    tag.Value = text.Substring(start, close - start)
                    Return tag
                ElseIf c = "/"c AndAlso i + 1 < n AndAlso text(i + 1) = ">"c Then
                    tag.IsSelfClosed = True
                    i += 1
                ElseIf c = "<"c AndAlso i + 1 < n AndAlso text(i + 1) = "%"c Then
                    Dim e As Integer = IndexAfter(text, "%>", i + 2)
                    If e < 0 Then Return Nothing
                    i = e
                ElseIf c = "<"c AndAlso nestedTags Then
                    i = IndexOutsideTags(text, ">"c, i) + 1
                    If i = 0 Then Return Nothing
                Else
                    Dim nameStart As Integer = i
                    While i < n AndAlso Not Char.IsWhiteSpace(text(i)) AndAlso "=>".IndexOf(text(i)) < 0 _
                        AndAlso Not (text(i) = "/"c AndAlso i + 1 < n AndAlso text(i + 1) = ">"c)
                        i += 1
                    End While
                    Dim a As New Attribute(tag)
                    a.Key = text.Substring(nameStart, i - nameStart)
                    a.Value = Nothing
                    While i < n AndAlso Char.IsWhiteSpace(text(i))
                        i += 1
                    End While
                    If i < n AndAlso text(i) = "="c Then
                        i += 1
                        While i < n AndAlso Char.IsWhiteSpace(text(i))
                            i += 1
                        End While
                        If i < n AndAlso (text(i) = """"c OrElse text(i) = "'"c) Then
                            Dim q As Char = text(i)
                            Dim e As Integer = If(nestedTags, IndexOutsideTags(text, q, i + 1), text.IndexOf(q, i + 1))
                            If e < 0 Then Return Nothing
                            a.Quote = q
                            a.Value = text.Substring(i + 1, e - i - 1)
                            i = e + 1
                        Else
                            Dim valueStart As Integer = i
                            While i < n AndAlso Not Char.IsWhiteSpace(text(i)) AndAlso text(i) <> ">"c
                                If text(i) = "<"c AndAlso nestedTags Then
                                    i = IndexOutsideTags(text, ">"c, i)
                                    If i < 0 Then Return Nothing
                                End If
                                i += 1
                            End While
                            a.Quote = ""
                            a.Value = text.Substring(valueStart, i - valueStart)
                        End If
                    End If
                End If
            End While
            Return Nothing
        End Function

        ''' <summary>
        ''' Index of the first ch at or after start that stands outside the tags written there
        ''' (each &lt; opens one, each &gt; closes one; a &gt; that closes the first counts as
        ''' outside it), or -1.
        ''' </summary>
        Private Shared Function IndexOutsideTags(ByVal text As String, ByVal ch As Char, ByVal start As Integer) As Integer
            Dim depth As Integer = 0
            For k As Integer = start To text.Length - 1
                If text(k) = "<"c Then
                    depth += 1
                ElseIf text(k) = ">"c AndAlso depth > 0 Then
                    depth -= 1
                    If depth = 0 AndAlso ch = ">"c Then Return k
                ElseIf text(k) = ch AndAlso depth = 0 Then
                    Return k
                End If
            Next
            Return -1
        End Function

        Private Sub GenerateUniqueNames()
            Dim used As New Hashtable(StringComparer.OrdinalIgnoreCase)
            Dim all As ArrayList = AllTagsInAllDomLevel
            For Each t As Tag In all
                If t.HasIdentifier Then used(t.Identifier) = True
            Next
            For Each t As Tag In all
                If String.Compare(t.Prefix, "GEN", True) = 0 AndAlso Not t.HasIdentifier Then
                    Dim k As Integer = 1
                    While used.Contains(t.LocalName & k)
                        k += 1
                    End While
                    t.Identifier = t.LocalName & k
                    used(t.Identifier) = True
                End If
            Next
        End Sub

#Region " Queries "

        ''' <summary>The elements at the top level.</summary>
        Public ReadOnly Property AllTagsInCurrentDomLevel() As ArrayList
            Get
                Return _root.AllTagsInCurrentDomLevel
            End Get
        End Property

        ''' <summary>The elements at every level, depth first.</summary>
        Public ReadOnly Property AllTagsInAllDomLevel() As ArrayList
            Get
                Return _root.GetAllTagsRecursively()
            End Get
        End Property

        ''' <summary>The GEN: and asp: elements at the top level.</summary>
        Public ReadOnly Property GenAndAspInCurrentDomLevel() As ArrayList
            Get
                Return GenOrAsp(AllTagsInCurrentDomLevel)
            End Get
        End Property

        ''' <summary>The GEN: and asp: elements at every level.</summary>
        Public ReadOnly Property GenAndAspInAllDomLevel() As ArrayList
            Get
                Return GenOrAsp(AllTagsInAllDomLevel)
            End Get
        End Property

        Private Shared Function GenOrAsp(ByVal tags As ArrayList) As ArrayList
            Dim list As New ArrayList
            For Each t As Tag In tags
                If t.IsGenOrAsp Then list.Add(t)
            Next
            Return list
        End Function

        ''' <summary>The GEN: and asp: elements inside tag.</summary>
        Public Function GetAllGenOrASPXTags(ByVal tag As Tag) As ArrayList
            Return GenOrAsp(tag.GetAllTagsRecursively())
        End Function

        Public Function GetAllGenOrASPXTagsFromRoot() As ArrayList
            Return GenAndAspInAllDomLevel
        End Function

        ''' <summary>The identifiers of the tag named id and of the GEN: and asp: elements inside it.</summary>
        Public Function GetAllGenOrAspxTagsFromParent(ByVal id As String) As ArrayList
            Dim ids As New ArrayList
            Dim parent As Tag = GetTagById(id)
            If parent Is Nothing Then Return ids
            ids.Add(parent.Identifier)
            For Each t As Tag In GetAllGenOrASPXTags(parent)
                If t.HasIdentifier Then ids.Add(t.Identifier)
            Next
            Return ids
        End Function

        ''' <summary>The first element at any level whose identifier is id (any case), or Nothing.</summary>
        Public Function GetTagById(ByVal id As String) As Tag
            If id Is Nothing OrElse id = "" Then Return Nothing
            For Each t As Tag In AllTagsInAllDomLevel
                If t.HasIdentifier AndAlso String.Compare(t.Identifier, id, True) = 0 Then Return t
            Next
            Return Nothing
        End Function

        ''' <summary>The elements at any level named tagName, as full or local name.</summary>
        Public Function GetTagByName(ByVal tagName As String) As ArrayList
            Dim list As New ArrayList
            For Each t As Tag In AllTagsInAllDomLevel
                If t.IsNamed(tagName) Then list.Add(t)
            Next
            Return list
        End Function

        Public Function GetTagByNameAndID(ByVal tagName As String, ByVal id As String) As Tag
            For Each t As Tag In GetTagByName(tagName)
                If String.Compare(t.Identifier, id, True) = 0 Then Return t
            Next
            Return Nothing
        End Function

        ''' <summary>
        ''' The names used in the page: the identifier (GEN tags' NAME, others' ID) of every element
        ''' at any level, upper case, each with the value "".
        ''' </summary>
        Public Function GetMasterDictionary() As Hashtable
            Dim names As New Hashtable
            For Each t As Tag In AllTagsInAllDomLevel
                If t.HasIdentifier Then names(t.Identifier.ToUpperInvariant()) = ""
            Next
            Return names
        End Function

#End Region

#Region " Changes and printing "

        ''' <summary>Takes tag out of the page; with withChildren False its content stays in its place.</summary>
        Public Sub Remove(ByVal tag As Tag, ByVal withChildren As Boolean)
            Dim parent As Tag = tag.Parent
            If parent Is Nothing Then Return
            If Not withChildren Then
                For Each child As Tag In tag.ChildTags.ToArrayList()
                    parent.ChildTags.InsertBefore(tag, child)
                Next
            End If
            parent.ChildTags.Remove(tag)
        End Sub

        ''' <summary>Every node at any level whose kind is type.</summary>
        Public Function GetAllTagsByTypeFromRoot(ByVal type As TagType) As ArrayList
            Dim list As New ArrayList
            CollectByType(_root, type, list)
            Return list
        End Function

        Private Shared Sub CollectByType(ByVal parent As Tag, ByVal type As TagType, ByVal list As ArrayList)
            For Each t As Tag In parent.ChildTags
                If t.TagType = type Then list.Add(t)
                CollectByType(t, type, list)
            Next
        End Sub

        ''' <summary>Gives every element named oldName (any case) the name newName.</summary>
        Public Sub Rename(ByVal oldName As String, ByVal newName As String)
            For Each t As Tag In AllTagsInAllDomLevel
                If t.HasIdentifier AndAlso String.Compare(t.Identifier, oldName, True) = 0 Then t.Identifier = newName
            Next
        End Sub

        ''' <summary>Puts the nodes of text in front of the element named name.</summary>
        Public Sub InsertAbove(ByVal name As String, ByVal text As String)
            Dim target As Tag = GetTagById(name)
            If target Is Nothing OrElse target.Parent Is Nothing Then Return
            For Each t As Tag In ConvertToTags(text)
                target.Parent.ChildTags.InsertBefore(target, t)
            Next
        End Sub

        ''' <summary>The first node parsed from text, not yet in the page.</summary>
        Public Function ConvertToTag(ByVal text As String) As Tag
            Dim tags As ArrayList = ConvertToTags(text)
            If tags.Count = 0 Then Return Nothing
            Return CType(tags(0), Tag)
        End Function

        Private Function ConvertToTags(ByVal text As String) As ArrayList
            Dim p As New ASPXParser
            p.AutoGenerateUniqueName = False
            p.IgnoreGenTagInTagAttribute = _ignoreGenTagInTagAttribute
            p.Parse(text)
            Return p.GetRoot().ChildTags.ToArrayList()
        End Function

        ''' <summary>A new element name with the given identifier and its end tag, not yet in the page.</summary>
        Public Sub CreateTag(ByVal name As String, ByVal id As String, ByRef openTag As Tag, ByRef closeTag As Tag)
            openTag = New Tag(TagType.Element, Nothing)
            openTag.Name = name
            openTag.Identifier = id
            closeTag = New Tag(TagType.EndTag, "</" & name & ">")
            closeTag.Name = name
            openTag.CloseTag = closeTag
        End Sub

        ''' <summary>
        ''' Puts openTag where the first of tags stands and moves tags into it; closeTag ends it.
        ''' An end tag in the list that belongs to an element of the list moves with its element.
        ''' </summary>
        Public Sub WrapTagsByOpenAndCloseTag(ByVal openTag As Tag, ByVal closeTag As Tag, ByVal tags As ArrayList)
            Dim first As Boolean = True
            For Each t As Tag In tags
                If t.Parent Is Nothing OrElse t.Parent.CloseTag Is t Then Continue For
                If first Then
                    t.Parent.ChildTags.InsertBefore(t, openTag)
                    first = False
                End If
                openTag.ChildTags.Append(t)
            Next
            openTag.CloseTag = closeTag
        End Sub

        ''' <summary>Replaces the page by the nodes of text; first and last are its first and last elements.</summary>
        Public Sub ReplaceContentWithTag(ByVal text As String, ByRef firstTag As Tag, ByRef lastTag As Tag)
            For Each t As Tag In _root.ChildTags.ToArrayList()
                _root.ChildTags.Remove(t)
            Next
            For Each t As Tag In ConvertToTags(text)
                _root.ChildTags.Append(t)
            Next
            firstTag = _root.ChildTags.FirstTag
            lastTag = _root.ChildTags.LastTag
        End Sub

        Public Sub RemoveTagAndMoveChildrenUp(ByVal tag As Tag)
            Remove(tag, False)
        End Sub

        ''' <summary>
        ''' The page laid out one node a line, each element's content indented two spaces deeper
        ''' than the element; text is trimmed and blank text dropped.
        ''' </summary>
        Public Function PrettyPrint(ByVal trim As Boolean) As String
            Dim sb As New StringBuilder
            For Each t As Tag In _root.ChildTags
                PrettyWrite(t, 0, sb)
            Next
            If trim Then Return sb.ToString().Trim()
            Return sb.ToString()
        End Function

        Private Shared Sub PrettyWrite(ByVal node As Tag, ByVal depth As Integer, ByVal sb As StringBuilder)
            Dim indent As New String(" "c, depth * 2)
            If node.TagType = TagType.Element Then
                sb.Append(indent).Append(node.Value).Append(vbCrLf)
                For Each child As Tag In node.ChildTags
                    PrettyWrite(child, depth + 1, sb)
                Next
                If node.CloseTag IsNot Nothing Then sb.Append(indent).Append(node.CloseTag.Value).Append(vbCrLf)
            ElseIf node.Value.Trim() <> "" Then
                sb.Append(indent).Append(node.Value.Trim()).Append(vbCrLf)
            End If
        End Sub

        Public Function Print(ByVal trim As Boolean) As String
            If trim Then Return ToString().Trim()
            Return ToString()
        End Function

        Public Function PrintWithoutTrim() As String
            Return Print(False)
        End Function

        Public Function ConvertToString() As String
            Return ToString()
        End Function

        Public Overrides Function ToString() As String
            Return _root.ToString()
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
            _root = New Document()
        End Sub

#End Region

#Region " Regions "

        ' A region is the run of nodes between the comments <!-- Begin Name --> and
        ' <!-- End Name --> that share a parent; names compare without case.

        ''' <summary>
        ''' The nodes of the region named regionName inside the element named panelName (anywhere
        ''' in the page for Nothing); empty when there is no such region.
        ''' </summary>
        Public Function GetContent(ByVal panelName As String, ByVal regionName As String) As ArrayList
            Dim endMark As Tag = Nothing
            Dim content As ArrayList = FindRegion(panelName, regionName, endMark)
            If content Is Nothing Then Return New ArrayList
            Return content
        End Function

        ''' <summary>
        ''' Puts the nodes of content (taken out of the page that held them) in the place of the
        ''' nodes of the region; nothing changes when there is no such region.
        ''' </summary>
        Public Sub ReplaceInRegion(ByVal panelName As String, ByVal regionName As String, ByVal content As ArrayList)
            Dim endMark As Tag = Nothing
            Dim current As ArrayList = FindRegion(panelName, regionName, endMark)
            If current Is Nothing Then Return
            For Each t As Tag In current
                endMark.Parent.ChildTags.Remove(t)
            Next
            For Each t As Tag In content
                endMark.Parent.ChildTags.InsertBefore(endMark, t)
            Next
        End Sub

        ''' <summary>
        ''' Makes the content of each named group (GEN:GROUP with an end tag) a region of the
        ''' group's name, where the group holds no such region yet.
        ''' </summary>
        Public Sub Regionize()
            For Each group As Tag In GetTagByName("GEN:GROUP")
                If Not group.HasIdentifier OrElse group.CloseTag Is Nothing Then Continue For
                Dim endMark As Tag = Nothing
                If Not FindRegion(group, group.Identifier, endMark) Is Nothing Then Continue For
                group.ChildTags.InsertAt(0, New Tag(TagType.Comment, "<!-- Begin " & group.Identifier & " -->"))
                group.ChildTags.Append(New Tag(TagType.Comment, "<!-- End " & group.Identifier & " -->"))
            Next
        End Sub

        ''' <summary>Puts the nodes of content into parent, at its start or at its end.</summary>
        Public Sub Insert(ByVal parent As Tag, ByVal content As ArrayList, ByVal atStart As Boolean)
            Dim index As Integer = If(atStart, 0, parent.ChildTags.Count)
            For Each t As Tag In content
                parent.ChildTags.InsertAt(index, t)
                index = parent.ChildTags.IndexOf(t) + 1
            Next
        End Sub

        Private Function FindRegion(ByVal panelName As String, ByVal regionName As String, ByRef endMark As Tag) As ArrayList
            Dim scope As Tag = _root
            If Not panelName Is Nothing Then scope = GetTagById(panelName)
            If scope Is Nothing Then Return Nothing
            Return FindRegion(scope, regionName, endMark)
        End Function

        ''' <summary>
        ''' The nodes between the first Begin mark of the region inside scope and the End mark
        ''' after it (endMark); Nothing when there are no such marks.
        ''' </summary>
        Private Shared Function FindRegion(ByVal scope As Tag, ByVal regionName As String, ByRef endMark As Tag) As ArrayList
            Dim marks As New ArrayList
            CollectByType(scope, TagType.Comment, marks)
            For Each beginMark As Tag In marks
                If String.Compare(RegionMark(beginMark, "Begin"), regionName, True) <> 0 Then Continue For
                Dim content As New ArrayList
                Dim siblings As TagCollection = beginMark.Parent.ChildTags
                For i As Integer = siblings.IndexOf(beginMark) + 1 To siblings.Count - 1
                    If String.Compare(RegionMark(siblings.Item(i), "End"), regionName, True) = 0 Then
                        endMark = siblings.Item(i)
                        Return content
                    End If
                    content.Add(siblings.Item(i))
                Next
            Next
            Return Nothing
        End Function

        ''' <summary>The region name of a &lt;!-- kind Name --&gt; comment, or Nothing for any other node.</summary>
        Private Shared Function RegionMark(ByVal node As Tag, ByVal kind As String) As String
            If node Is Nothing OrElse node.TagType <> TagType.Comment Then Return Nothing
            Dim words() As String = node.Value.Substring(4, node.Value.Length - 7).Trim().Split(New Char() {" "c}, 2)
            If words.Length < 2 OrElse String.Compare(words(0), kind, True) <> 0 Then Return Nothing
            Return words(1).Trim()
        End Function

#End Region

    End Class

End Namespace
