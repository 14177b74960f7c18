' A tree node that carries the details of one markup element: its name, type, file and scope
' parameters, its row section type and a validity flag. The constructor fills these parameters,
' while TagType, TagText and IsValid keep their defaults until set from outside.
' GetMarkupTagSource rebuilds an element's opening tag as text. Bold and UnBold switch the node's
' font and dispose of the font they replace.
Imports GalvaVik.Designer
Imports GalvaVik.Designer.IML

Namespace DesignerUI
    Friend Class BinderTreeNode
        Inherits TreeNode
        Private _tagType As String
        Private _nameParam As String
        Private _typeParam As String
        Private _fileParam As String
        Private _scopeParam As String
        Private _tagText As String
        Private _RowType As RowSectionType = RowSectionType.unknown
        Private _isvalid As Boolean

        Friend Property TagType() As String
            Get
                Return _tagType
            End Get
            Set(ByVal Value As String)
                _tagType = Value
            End Set
        End Property
        Friend Property NameParam() As String
            Get
                Return _nameParam
            End Get
            Set(ByVal Value As String)
                _nameParam = Value
            End Set
        End Property
        Friend Property TypeParam() As Object
            Get
                Return _typeParam
            End Get
            Set(ByVal Value As Object)
                _typeParam = Value
            End Set
        End Property
        Friend Property FileParam() As String
            Get
                Return _fileParam
            End Get
            Set(ByVal Value As String)
                _fileParam = Value
            End Set
        End Property
        Friend Property ScopeParam() As String
            Get
                Return _scopeParam
            End Get
            Set(ByVal Value As String)
                _scopeParam = Value
            End Set
        End Property
        Friend Property TagText() As String
            Get
                Return _tagText
            End Get
            Set(ByVal Value As String)
                _tagText = Value
            End Set
        End Property
        Friend Property RowType() As RowSectionType
            Get
                Return _RowType
            End Get
            Set(ByVal Value As RowSectionType)
                _RowType = Value
            End Set
        End Property
        Friend Property IsValid() As Boolean
            Get
                Return _isvalid
            End Get
            Set(ByVal Value As Boolean)
                _isvalid = Value
            End Set
        End Property

        ''' <summary>
        ''' nodeName becomes the node's displayed text through the TreeNode constructor; the other
        ''' arguments only fill the properties.
        ''' </summary>
        Friend Sub New(ByVal nodeName As String, ByVal rowType As RowSectionType, ByVal name As String, ByVal type As String, ByVal file As String, ByVal scope As String)
            MyBase.New(nodeName)
            NameParam = name
            TypeParam = type
            FileParam = file
            ScopeParam = scope
            Me.RowType = rowType
        End Sub

        ''' <summary>
        ''' Attributes are written in the order the dictionary enumerator returns them, each
        ''' followed by a space. For example, prefixed name x:a with path=c:\d gives &lt;x:a
        ''' path="c:\\d" &gt; when the element has children, or &lt;x:a path="c:\\d" /&gt; when it
        ''' has none.
        ''' </summary>
        Friend Function GetMarkupTagSource(ByVal elt As GalvaVik.Designer.ImlParser.LanrodexMarkupElement) As String
            Dim markupTagSource As String = "<"
            Dim attr As DictionaryEntry
            markupTagSource += elt.GetPrefixedName() + " "
            Dim enumer As IDictionaryEnumerator = elt.GetAttributes.GetEnumerator()


            While (enumer.MoveNext())
                attr = enumer.Current
                ' Backslashes in values are doubled. CStr requires every attribute value to be
                ' convertible to a string.
                markupTagSource &= attr.Key & "=" & """" & CStr(attr.Value).Replace("\", "\\") & """" & " "
            End While
            ' An element with children is left open, so no closing tag is written here.
            If elt.GetImmediateChildren.Count > 0 Then
                markupTagSource += ">"
            Else
                markupTagSource += "/>"
            End If
            Return markupTagSource
        End Function

        Friend Sub Bold()
            'condition fixes crash if node has been removed from tree
            If TreeView IsNot Nothing Then
                Dim oldFont As System.Drawing.Font = NodeFont
                NodeFont = New System.Drawing.Font(TreeView.Font, FontStyle.Bold)
                ' The replaced font is disposed only if it was set earlier and is not the
                ' TreeView's own font object, which the control is still using.
                If oldFont IsNot Nothing AndAlso oldFont IsNot TreeView.Font Then oldFont.Dispose()
            End If
        End Sub

        Friend Sub UnBold()
            'condition fixes crash if node has been removed from tree
            If TreeView IsNot Nothing Then
                Dim oldFont As System.Drawing.Font = NodeFont
                NodeFont = New System.Drawing.Font(TreeView.Font, FontStyle.Regular)
                ' The Regular font is also a new object, so the next Bold call can dispose of it.
                If oldFont IsNot Nothing AndAlso oldFont IsNot TreeView.Font Then oldFont.Dispose()
            End If
        End Sub
    End Class

End Namespace
