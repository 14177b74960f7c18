' Stands in for ActiproSoftware.SyntaxEditor.SyntaxEditor and its view, selection and caret: a multiline
' Windows Forms text box that shows one Document at a time. Text, selection, caret, undo and redo work;
' highlighting, margins and IntelliPrompt popups are not drawn.
Namespace ActiproSoftware.SyntaxEditor

    Public Enum ScrollBarType
        None
        Automatic
        Both
        VerticalHorizontal
        DotNetMagic
    End Enum

    Public Class DocumentModificationEventArgs
        Inherits EventArgs
    End Class

    Public Class SelectionEventArgs
        Inherits EventArgs
    End Class

    Public Class SyntaxEditor
        Inherits TextBox

        Private _document As Document
        Private _showing As Boolean
        Private _lastSelectionStart As Integer
        Private _lastSelectionLength As Integer
        Private _scrollBarType As Global.ActiproSoftware.SyntaxEditor.ScrollBarType = Global.ActiproSoftware.SyntaxEditor.ScrollBarType.Automatic

        Public Event DocumentTextChanged(ByVal sender As Object, ByVal e As DocumentModificationEventArgs)
        Public Event SelectionChanged(ByVal sender As Object, ByVal e As SelectionEventArgs)

        Public Sub New()
            Multiline = True
            AcceptsReturn = True
            MaxLength = Integer.MaxValue
            WordWrap = False
            AcceptsTab = True
            ScrollBars = System.Windows.Forms.ScrollBars.Both
            SelectedView = New EditorView(Me)
            Caret = New Caret(Me)
            IntelliPrompt = New IntelliPrompt()
            Document = New Document()
        End Sub

        Public ReadOnly Property SelectedView As EditorView
        Public ReadOnly Property Caret As Caret
        Public ReadOnly Property IntelliPrompt As IntelliPrompt
        Public Property LineNumberMarginVisible As Boolean
        Public Property IndicatorMarginVisible As Boolean = True
        Public Property IndentationGuidesVisible As Boolean = True
        Public Property UseDisabledRenderingForReadOnlyMode As Boolean

        Public Property ScrollBarType As Global.ActiproSoftware.SyntaxEditor.ScrollBarType
            Get
                Return _scrollBarType
            End Get
            Set(ByVal value As Global.ActiproSoftware.SyntaxEditor.ScrollBarType)
                _scrollBarType = value
                ' Every value but None shows both scroll bars in this stub, whether or not the
                ' text overflows. SyntaxEditor shows them as the type names, and for Automatic
                ' only when the text needs them.
                ScrollBars = If(value = Global.ActiproSoftware.SyntaxEditor.ScrollBarType.None, System.Windows.Forms.ScrollBars.None, System.Windows.Forms.ScrollBars.Both)
            End Set
        End Property

        Public Property Document As Document
            Get
                Return _document
            End Get
            Set(ByVal value As Document)
                If _document IsNot Nothing Then _document.Editor = Nothing
                _document = value
                _document.Editor = Me
                ShowDocument()
            End Set
        End Property

        ' Puts the document's text and read-only state in the box without counting it as an edit.
        Friend Sub ShowDocument()
            _showing = True
            Try
                MyBase.ReadOnly = _document.ReadOnly
                MyBase.Text = _document.Text
            Finally
                _showing = False
            End Try
        End Sub

        Friend Sub RaiseDocumentTextChanged()
            RaiseEvent DocumentTextChanged(Me, New DocumentModificationEventArgs())
        End Sub

        ' Raises SelectionChanged when the selection differs from the one last seen.
        Friend Sub CheckSelection()
            If SelectionStart <> _lastSelectionStart OrElse SelectionLength <> _lastSelectionLength Then
                _lastSelectionStart = SelectionStart
                _lastSelectionLength = SelectionLength
                RaiseEvent SelectionChanged(Me, New SelectionEventArgs())
            End If
        End Sub

        ' Setting the editor's text loads it into the document, as setting Document.Text does.
        Public Overrides Property Text As String
            Get
                Return MyBase.Text
            End Get
            Set(ByVal value As String)
                If _document Is Nothing Then MyBase.Text = value Else _document.Text = value
            End Set
        End Property

        ' Typing and pasting in the box are edits of the document.
        Protected Overrides Sub OnTextChanged(ByVal e As EventArgs)
            If Not _showing AndAlso _document IsNot Nothing Then _document.TextEdited(MyBase.Text)
            MyBase.OnTextChanged(e)
        End Sub

        ''' <summary>
        ''' In this stub, SelectionChanged is raised only when a key or mouse button is released or
        ''' through Selection.SelectRange. A held arrow key therefore reports once, at release,
        ''' while SyntaxEditor raises the event each time the selection moves.
        ''' </summary>
        Protected Overrides Sub OnKeyUp(ByVal e As KeyEventArgs)
            MyBase.OnKeyUp(e)
            CheckSelection()
        End Sub

        Protected Overrides Sub OnMouseUp(ByVal e As MouseEventArgs)
            MyBase.OnMouseUp(e)
            CheckSelection()
        End Sub
    End Class

    Public Class EditorView
        Private ReadOnly _editor As SyntaxEditor

        Friend Sub New(ByVal editor As SyntaxEditor)
            _editor = editor
            Selection = New Selection(editor)
        End Sub

        Public ReadOnly Property Selection As Selection

        Public ReadOnly Property SelectedText As String
            Get
                Return _editor.SelectedText
            End Get
        End Property

        Public ReadOnly Property CanPaste As Boolean
            Get
                Return Not _editor.Document.ReadOnly AndAlso Clipboard.ContainsText()
            End Get
        End Property

        Public Sub ReplaceSelectedText(ByVal type As DocumentModificationType, ByVal text As String)
            Dim start As Integer = _editor.SelectionStart
            _editor.Document.ReplaceText(type, New TextRange(start, _editor.SelectionLength), text)
            Selection.SelectRange(start + text.Length, 0)
        End Sub

        ' Deletes the selection, or the character after the caret when nothing is selected.
        Public Sub Delete()
            Dim start As Integer = _editor.SelectionStart
            Dim length As Integer = _editor.SelectionLength
            If length = 0 AndAlso start < _editor.Document.Length Then length = 1
            If length = 0 Then Return
            _editor.Document.ReplaceText(DocumentModificationType.Default, New TextRange(start, length), "")
            Selection.SelectRange(start, 0)
        End Sub

        ' Puts the caret at the start of the line (0 is the first line).
        Public Sub GoToLine(ByVal line As Integer)
            Dim offset As Integer = _editor.GetFirstCharIndexFromLine(line)
            Selection.SelectRange(If(offset < 0, _editor.Document.Length, offset), 0)
            ScrollToCaret()
        End Sub

        Public Sub ScrollToCaret()
            _editor.ScrollToCaret()
        End Sub
    End Class

    Public Class Selection
        Private ReadOnly _editor As SyntaxEditor

        Friend Sub New(ByVal editor As SyntaxEditor)
            _editor = editor
        End Sub

        Public ReadOnly Property StartOffset As Integer
            Get
                Return _editor.SelectionStart
            End Get
        End Property

        Public ReadOnly Property TextRange As TextRange
            Get
                Return New TextRange(_editor.SelectionStart, _editor.SelectionLength)
            End Get
        End Property

        Public Sub SelectRange(ByVal offset As Integer, ByVal length As Integer)
            _editor.Select(offset, length)
            _editor.CheckSelection()
        End Sub
    End Class

    Public Class Caret
        Private ReadOnly _editor As SyntaxEditor

        Friend Sub New(ByVal editor As SyntaxEditor)
            _editor = editor
        End Sub

        Public Property Offset As Integer
            Get
                Return _editor.SelectionStart
            End Get
            Set(ByVal value As Integer)
                _editor.SelectedView.Selection.SelectRange(value, 0)
            End Set
        End Property
    End Class

    Public Structure TextRange
        Public Sub New(ByVal firstOffset As Integer, ByVal length As Integer)
            Me.FirstOffset = firstOffset
            Me.Length = length
        End Sub

        Public ReadOnly Property FirstOffset As Integer
        Public ReadOnly Property Length As Integer
    End Structure

    ''' <summary>Settings of the completion popups, which the stand-in does not draw.</summary>
    Public Class IntelliPrompt
        Public Property DropShadowEnabled As Boolean
    End Class
End Namespace
