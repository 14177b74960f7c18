' Holds a tag's child nodes and its attributes in order, and keeps each child's parent link in
' step with the list that holds it. Append, InsertBefore and InsertAt first take the tag out of
' its current parent's ChildTags and then add it here with this collection's owner as its parent,
' so a tag sits in one child list at a time. An Attribute joins its owner's AttributeCollection
' from its own constructor. Setting Key or Value, and adding or removing an attribute, calls the
' owner's Touch.
Imports System.Collections

Namespace Global.GalvaVik.Parser

    ''' <summary>The child nodes of a tag, in page order.</summary>
    Public Class TagCollection
        Implements IEnumerable

        Private ReadOnly _owner As Tag
        ''' <summary>
        ''' Holds nodes of every TagType, not only elements, so Count and Item(index) count text and
        ''' other nodes too.
        ''' </summary>
        Private ReadOnly _list As New ArrayList

        Friend Sub New(ByVal owner As Tag)
            _owner = owner
        End Sub

        Public ReadOnly Property Count() As Integer
            Get
                Return _list.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal index As Integer) As Tag
            Get
                Return CType(_list(index), Tag)
            End Get
        End Property

        ''' <summary>The first child element named name (full or local name, any case), or Nothing.</summary>
        Default Public ReadOnly Property Item(ByVal name As String) As Tag
            Get
                ' Walks in page order and returns the first match, skipping non-element nodes even
                ' when they carry the name.
                For Each t As Tag In _list
                    If t.TagType = TagType.Element AndAlso t.IsNamed(name) Then Return t
                Next
                Return Nothing
            End Get
        End Property

        ''' <summary>The first child element, or Nothing.</summary>
        Public ReadOnly Property FirstTag() As Tag
            Get
                For Each t As Tag In _list
                    If t.TagType = TagType.Element Then Return t
                Next
                Return Nothing
            End Get
        End Property

        ''' <summary>The last child element, or Nothing.</summary>
        Public ReadOnly Property LastTag() As Tag
            Get
                ' Walks from the end, so the first element met is the last one.
                For i As Integer = _list.Count - 1 To 0 Step -1
                    If Item(i).TagType = TagType.Element Then Return Item(i)
                Next
                Return Nothing
            End Get
        End Property

        Public Function IndexOf(ByVal tag As Tag) As Integer
            ' Returns -1 when the tag is not a child here, as ArrayList.IndexOf does.
            Return _list.IndexOf(tag)
        End Function

        Public Function ToArrayList() As ArrayList
            ' A new list holding the same Tag objects. Loop over it when moving tags out, because
            ' enumerating the live list throws once it changes.
            Return New ArrayList(_list)
        End Function

        ''' <summary>Moves tag to the end of this list, out of the list that held it.</summary>
        Public Sub Append(ByVal tag As Tag)
            ' Detaching first means a tag already in this list is moved to the end rather than
            ' listed twice.
            Detach(tag)
            _list.Add(tag)
            tag._parent = _owner
        End Sub

        ''' <summary>Moves newTag in front of existing, which must be in this list.</summary>
        Public Sub InsertBefore(ByVal existing As Tag, ByVal newTag As Tag)
            Detach(newTag)
            Dim i As Integer = _list.IndexOf(existing)
            ' When existing is not found, newTag goes to the end, as Append would put it.
            If i < 0 Then i = _list.Count
            _list.Insert(i, newTag)
            newTag._parent = _owner
        End Sub

        Public Sub InsertAt(ByVal index As Integer, ByVal newTag As Tag)
            ' If newTag was already in this list, Detach removes it first, so index counts
            ' positions after that removal.
            Detach(newTag)
            _list.Insert(index, newTag)
            newTag._parent = _owner
        End Sub

        Public Sub Remove(ByVal tag As Tag)
            _list.Remove(tag)
            ' The parent is cleared only while it still points here, so a tag already moved
            ' elsewhere keeps its new parent.
            If tag._parent Is _owner Then tag._parent = Nothing
        End Sub

        Private Shared Sub Detach(ByVal tag As Tag)
            ' Removes the tag through its current parent's ChildTags. A tag with no parent is left
            ' as it is.
            If Not tag._parent Is Nothing Then tag._parent.ChildTags.Remove(tag)
        End Sub

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return _list.GetEnumerator()
        End Function
    End Class

    ''' <summary>One attribute of a tag: Key="Value".</summary>
    Public Class Attribute
        Private ReadOnly _owner As Tag
        Private _key As String = ""
        Private _value As String = ""
        ''' <summary>
        ''' An empty Quote means the value was written unquoted; ToString still adds quotes where
        ''' they are needed.
        ''' </summary>
        Friend Quote As String = """"

        ''' <summary>A new attribute, added to owner's attributes.</summary>
        Public Sub New(ByVal owner As Tag)
            _owner = owner
            ' With no owner the attribute stands alone, and its setters skip Touch.
            If Not owner Is Nothing Then owner.Attributes.Add(Me)
        End Sub

        Public Property Key() As String
            Get
                Return _key
            End Get
            Set(ByVal value As String)
                _key = value
                If Not _owner Is Nothing Then _owner.Touch()
            End Set
        End Property

        Public Property Value() As String
            Get
                Return _value
            End Get
            Set(ByVal value As String)
                _value = value
                If Not _owner Is Nothing Then _owner.Touch()
            End Set
        End Property

        Public Overrides Function ToString() As String
            ' A Nothing value is written as the bare key, with no "=" after it.
            If _value Is Nothing Then Return _key
            Dim q As String = Quote
            ' An unquoted value that is empty or holds a space, quote or ">" gets double quotes:
            ' key with value "a b" gives key="a b".
            If q = "" AndAlso (_value = "" OrElse _value.IndexOfAny(" ""'>".ToCharArray()) >= 0) Then q = """"
            ' The chosen quote must not appear in the value. For example, value say "hi" with
            ' Quote set to a double quote switches to single quotes: key='say "hi"'.
            If q <> "" AndAlso _value.Contains(q) Then q = If(_value.Contains(""""), "'", """")
            Return _key & "=" & q & _value & q
        End Function
    End Class

    ''' <summary>The attributes of a tag in written order; names compare without case.</summary>
    Public Class AttributeCollection
        Implements IEnumerable

        Private ReadOnly _owner As Tag
        Private ReadOnly _list As New ArrayList

        Friend Sub New(ByVal owner As Tag)
            _owner = owner
        End Sub

        Public ReadOnly Property Count() As Integer
            Get
                Return _list.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal key As String) As Attribute
            Get
                For Each a As Attribute In _list
                    ' Compares without case and returns the first match in written order.
                    If String.Compare(a.Key, key, True) = 0 Then Return a
                Next
                Return Nothing
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal index As Integer) As Attribute
            Get
                Return CType(_list(index), Attribute)
            End Get
        End Property

        Friend Sub Add(ByVal a As Attribute)
            _list.Add(a)
            ' The owner must not be Nothing here, because Touch is called on it without a check.
            _owner.Touch()
        End Sub

        Public Sub Remove(ByVal key As String)
            ' Removes only the first attribute that matches; a later one with the same key stays.
            Dim a As Attribute = Item(key)
            If Not a Is Nothing Then
                _list.Remove(a)
                _owner.Touch()
            End If
        End Sub

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return _list.GetEnumerator()
        End Function
    End Class

End Namespace
