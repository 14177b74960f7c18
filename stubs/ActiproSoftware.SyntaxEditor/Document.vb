' Stands in for ActiproSoftware.SyntaxEditor.Document: the text an editor shows, its file name, read-only
' state, language, undo/redo history and #Region outlining.
Namespace ActiproSoftware.SyntaxEditor

    Public Enum DocumentModificationType
        [Default]
        Smart
    End Enum

    Public Enum OutliningMode
        None
        Automatic
    End Enum

    Public Class Document
        Private _text As String = ""
        Private _readOnly As Boolean
        Private ReadOnly _plainLanguage As New SyntaxLanguage()
        Friend Editor As SyntaxEditor

        Public Sub New()
            UndoRedo = New UndoRedo(Me)
            Outlining = New Outlining(Me)
            Language = _plainLanguage
        End Sub

        Public ReadOnly Property UndoRedo As UndoRedo
        Public ReadOnly Property Outlining As Outlining
        Public Property Filename As String
        Public Property Language As SyntaxLanguage
        Public Property LanguageData As Object
        Public Property AutoCaseCorrectEnabled As Boolean
        Public Property SemanticParsingEnabled As Boolean
        Public Property LexicalParsingEnabled As Boolean

        ''' <summary>Setting the text loads it: the undo and redo history starts again.</summary>
        Public Property Text As String
            Get
                Return _text
            End Get
            Set(ByVal value As String)
                UndoRedo.UndoStack.Clear()
                UndoRedo.RedoStack.Clear()
                SetText(value)
            End Set
        End Property

        Public ReadOnly Property Length As Integer
            Get
                Return _text.Length
            End Get
        End Property

        Public Property [ReadOnly] As Boolean
            Get
                Return _readOnly
            End Get
            Set(ByVal value As Boolean)
                _readOnly = value
                If Editor IsNot Nothing Then Editor.ShowDocument()
            End Set
        End Property

        Public Sub ReplaceText(ByVal type As DocumentModificationType, ByVal range As TextRange, ByVal text As String)
            UndoRedo.UndoStack.Push(_text)
            UndoRedo.RedoStack.Clear()
            SetText(_text.Remove(range.FirstOffset, range.Length).Insert(range.FirstOffset, text))
        End Sub

        ''' <summary>Loads a language definition file (see SyntaxLanguage for its form).</summary>
        Public Sub LoadLanguageFromXml(ByVal path As String, ByVal encryptionKey As Integer)
            ' This stub never reads encryptionKey and reads the file as plain text. SyntaxEditor
            ' uses the key to decrypt a definition that was saved encrypted.
            Dim language As New Addons.Dynamic.DynamicSyntaxLanguage()
            language.DefinitionXml = System.IO.File.ReadAllText(path)
            Me.Language = language
        End Sub

        Public Sub ResetLanguage()
            Language = _plainLanguage
        End Sub

        ' Sets the text as it stands and shows it, raising DocumentTextChanged.
        Friend Sub SetText(ByVal value As String)
            _text = If(value, "")
            If Editor IsNot Nothing Then
                Editor.ShowDocument()
                Editor.RaiseDocumentTextChanged()
            End If
        End Sub

        ' An edit made in the text box: the text before it goes on the undo stack.
        Friend Sub TextEdited(ByVal value As String)
            UndoRedo.UndoStack.Push(_text)
            UndoRedo.RedoStack.Clear()
            _text = value
            Editor.RaiseDocumentTextChanged()
        End Sub
    End Class

    ''' <summary>Undo and redo history of a document: each entry is the text before one edit.</summary>
    Public Class UndoRedo
        Private ReadOnly _document As Document

        Friend Sub New(ByVal document As Document)
            _document = document
        End Sub

        Public ReadOnly Property UndoStack As New Stack()
        Public ReadOnly Property RedoStack As New Stack()

        Public ReadOnly Property CanUndo As Boolean
            Get
                Return UndoStack.Count > 0
            End Get
        End Property

        Public ReadOnly Property CanRedo As Boolean
            Get
                Return RedoStack.Count > 0
            End Get
        End Property

        Public Sub Undo()
            If Not CanUndo Then Return
            RedoStack.Push(_document.Text)
            _document.SetText(CStr(UndoStack.Pop()))
        End Sub

        Public Sub Redo()
            If Not CanRedo Then Return
            UndoStack.Push(_document.Text)
            _document.SetText(CStr(RedoStack.Pop()))
        End Sub
    End Class

    ''' <summary>Outlining of a document: in Automatic mode its #Region blocks (VB or C# form).</summary>
    Public Class Outlining
        Private ReadOnly _document As Document

        Friend Sub New(ByVal document As Document)
            _document = document
        End Sub

        Public Property Mode As OutliningMode

        Public ReadOnly Property RootNode As OutliningNode
            Get
                Dim root As New OutliningNode(0, _document.Length)
                If Mode <> OutliningMode.Automatic Then Return root
                Dim open As New Stack()
                open.Push(root)
                ' In this stub, Automatic mode only pairs #Region and #End Region lines found by a
                ' regular expression, and a #Region left open runs to the end of the text.
                ' SyntaxEditor takes automatic outlining from the language's own outlining rules
                ' instead.
                For Each m As System.Text.RegularExpressions.Match In System.Text.RegularExpressions.Regex.Matches(_document.Text, "^[ \t]*#(end ?region|region)\b.*$",
                        System.Text.RegularExpressions.RegexOptions.IgnoreCase Or System.Text.RegularExpressions.RegexOptions.Multiline)
                    If m.Groups(1).Value.ToLowerInvariant() = "region" Then
                        Dim node As New OutliningNode(m.Index, _document.Length)
                        CType(open.Peek(), OutliningNode).ChildNodes.Add(node)
                        open.Push(node)
                    ElseIf open.Count > 1 Then
                        CType(open.Pop(), OutliningNode).EndOffset = m.Index + m.Length
                    End If
                Next
                Return root
            End Get
        End Property
    End Class

    Public Class OutliningNode
        Friend Sub New(ByVal startOffset As Integer, ByVal endOffset As Integer)
            Me.StartOffset = startOffset
            Me.EndOffset = endOffset
        End Sub

        Public ReadOnly Property StartOffset As Integer
        Public Property EndOffset As Integer
        Public Property Expanded As Boolean = True
        Public ReadOnly Property ChildNodes As New ArrayList()

        ''' <summary>The innermost node below this one that holds the offset, or Nothing.</summary>
        Public Function FindNodeRecursive(ByVal offset As Integer) As OutliningNode
            For Each child As OutliningNode In ChildNodes
                If offset >= child.StartOffset AndAlso offset < child.EndOffset Then
                    Return If(child.FindNodeRecursive(offset), child)
                End If
            Next
            Return Nothing
        End Function

        Public Sub ToggleExpansion()
            Expanded = Not Expanded
        End Sub
    End Class
End Namespace
