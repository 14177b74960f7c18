' Stands in for the GOLD parser engine (Grammar, Parser, ParseMessage, Rule, Symbol, XToken) that the
' code-block parser control (006) drives. The compiled grammar tables are not to be had: a grammar file
' here holds only the name of its language (VB or CSharp), and the parse is handed on to Roslyn's syntax
' trees. The types sit in the control's own namespace, so that the designer's GoldParser.GoldAPI2 and
' the control's unqualified engine names both bind.
'
' Model: the text is read as a series of events in text order. A block (region, namespace, imports,
' class, method) is shifted onto the stack where it begins and reduced where it ends; Roslyn's syntax
' errors come where they stand (after the EOF token when they stand at the end). After an error the
' caller pops the stack to a safe token and clears the input; parsing then resumes at the end of the
' innermost block left open, or at the end of the text when none is.
Imports System.IO
Imports Microsoft.CodeAnalysis
Imports VB = Microsoft.CodeAnalysis.VisualBasic
Imports VBS = Microsoft.CodeAnalysis.VisualBasic.Syntax
Imports CS = Microsoft.CodeAnalysis.CSharp
Imports CSS = Microsoft.CodeAnalysis.CSharp.Syntax

Namespace GalvaVik.Designer.GoldParser

    Public Enum ParseMessage
        TokenRead
        Reduction
        Accept
        LexicalError
        SyntaxError
        CommentError
        InternalError
    End Enum

    Public Class Symbol
        Public Sub New(ByVal name As String)
            Me.Name = name
        End Sub

        Public ReadOnly Property Name As String
    End Class

    Public Class Rule
        Friend Sub New(ByVal name As String, ByVal count As Integer)
            Me.Name = name
            Me.Count = count
        End Sub

        ''' <summary>The rule's nonterminal in angle brackets, e.g. "&lt;ClassBlock&gt;".</summary>
        Public ReadOnly Property Name As String
        ''' <summary>Number of symbols on the rule's right-hand side.</summary>
        Public ReadOnly Property Count As Integer
    End Class

    ''' <summary>A grammar file: the name of the language it parses.</summary>
    Public Class Grammar
        Public Sub New(ByVal reader As BinaryReader)
            Language = System.Text.Encoding.UTF8.GetString(reader.ReadBytes(CInt(reader.BaseStream.Length))).Trim()
            If Language <> "VB" AndAlso Language <> "CSharp" Then
                Throw New InvalidDataException("Not a grammar file: it must name VB or CSharp.")
            End If
        End Sub

        Public ReadOnly Property Language As String
    End Class

    ''' <summary>A token of a reduction: a terminal with its place in the text, or a nonterminal made of tokens.</summary>
    Public Class XToken
        Private ReadOnly _children As XToken()

        Public Sub New(ByVal symbol As String, ByVal start As Integer, ByVal length As Integer)
            Me.Symbol = New Symbol(symbol)
            Me.Start = start
            Me.Length = length
        End Sub

        Public Sub New(ByVal symbol As String, ByVal children As XToken())
            Me.Symbol = New Symbol(symbol)
            _children = children
            If children.Length > 0 Then
                Start = children(0).Start
                Length = children(children.Length - 1).Start + children(children.Length - 1).Length - Start
            End If
        End Sub

        Public ReadOnly Property Symbol As Symbol
        Public ReadOnly Property Start As Integer
        Public ReadOnly Property Length As Integer

        ''' <summary>The first terminal of the token (itself for a terminal), or Nothing when it is empty.</summary>
        Public Function GetTerminal() As XToken
            If _children Is Nothing Then Return Me
            For Each child As XToken In _children
                Dim terminal As XToken = child.GetTerminal()
                If terminal IsNot Nothing Then Return terminal
            Next
            Return Nothing
        End Function

        ''' <summary>The last terminal of the token (itself for a terminal), or Nothing when it is empty.</summary>
        Public Function GetTrailer() As XToken
            If _children Is Nothing Then Return Me
            For i As Integer = _children.Length - 1 To 0 Step -1
                Dim trailer As XToken = _children(i).GetTrailer()
                If trailer IsNot Nothing Then Return trailer
            Next
            Return Nothing
        End Function
    End Class

    Friend Class Block
        Friend RuleName As String
        Friend Tokens As XToken()
        Friend Sub New(ByVal ruleName As String, ByVal tokens As XToken())
            Me.RuleName = ruleName
            Me.Tokens = tokens
        End Sub
    End Class

    Friend Class ParseEvent
        Friend Kind As Integer ' 0 reduce, 1 error, 2 shift: the order of events at one position
        Friend Position As Integer
        Friend Block As Block
        Friend Message As ParseMessage
        Friend Symbol As Symbol
    End Class

    Public Class Parser
        Private ReadOnly _text As String
        Private ReadOnly _events As New List(Of ParseEvent)()
        Private ReadOnly _stack As New List(Of Block)()
        Private _next As Integer
        Private _recovering As Boolean
        Private _eofRead As Boolean
        Private _position As Integer
        Private _tokenSymbol As Symbol
        Private _reduction As Block

        Public Sub New(ByVal reader As TextReader, ByVal grammar As Grammar)
            _text = reader.ReadToEnd()
            _stack.Add(New Block("Program", New XToken() {}))
            If grammar.Language = "VB" Then ReadVB() Else ReadCSharp()
            _events = _events.OrderBy(Function(e) e.Position).ThenBy(Function(e) e.Kind).ToList()
        End Sub

        ''' <summary>Kept for the callers; reductions here are always whole blocks.</summary>
        Public Property TrimReductions As Boolean

        Public ReadOnly Property TokenCharPosition As Integer
            Get
                Return _position
            End Get
        End Property

        Public ReadOnly Property LineNumber As Integer
            Get
                Return 1 + _text.Take(_position).Count(Function(c) c = ControlChars.Lf)
            End Get
        End Property

        Public ReadOnly Property TokenSymbol As Symbol
            Get
                Return _tokenSymbol
            End Get
        End Property

        Public ReadOnly Property ReductionRule As Rule
            Get
                Return New Rule("<" & _reduction.RuleName & ">", _reduction.Tokens.Length)
            End Get
        End Property

        Public Function GetReductionTokens() As ArrayList
            Return New ArrayList(_reduction.Tokens)
        End Function

        ''' <summary>Index of the top of the stack; 0 is the start entry, which is never popped.</summary>
        Public ReadOnly Property StackIndex As Integer
            Get
                Return _stack.Count - 1
            End Get
        End Property

        Public Function PeekToken() As Symbol
            Return New Symbol(_stack(_stack.Count - 1).RuleName)
        End Function

        Public Sub PopToken()
            If _stack.Count > 1 Then _stack.RemoveAt(_stack.Count - 1)
        End Sub

        ''' <summary>Drops the input at the error: parsing resumes at the end of the innermost open block.</summary>
        Public Sub ClearInputTokens()
            _recovering = True
        End Sub

        Public Function Parse() As ParseMessage
            If _recovering Then
                _recovering = False
                Dim open As Block = If(_stack.Count > 1, _stack(_stack.Count - 1), Nothing)
                While _next < _events.Count AndAlso Not (_events(_next).Kind = 0 AndAlso _events(_next).Block Is open)
                    _next += 1
                End While
            End If
            While _next < _events.Count
                Dim ev As ParseEvent = _events(_next)
                _next += 1
                If ev.Position >= _text.Length AndAlso ev.Kind = 1 AndAlso Not _eofRead Then
                    ' An error at the end of the text comes after the EOF token.
                    _next -= 1
                    Exit While
                End If
                _position = ev.Position
                Select Case ev.Kind
                    Case 2
                        _stack.Add(ev.Block)
                    Case 0
                        ' A block popped by a recovery is not reduced.
                        If _stack(_stack.Count - 1) Is ev.Block Then
                            _stack.RemoveAt(_stack.Count - 1)
                            _reduction = ev.Block
                            Return ParseMessage.Reduction
                        End If
                    Case 1
                        _tokenSymbol = ev.Symbol
                        Return ev.Message
                End Select
            End While
            If Not _eofRead Then
                _eofRead = True
                _position = _text.Length
                _tokenSymbol = New Symbol("EOF")
                Return ParseMessage.TokenRead
            End If
            Return ParseMessage.Accept
        End Function

#Region "Blocks from the syntax tree"
        Private Sub AddBlock(ByVal ruleName As String, ByVal begin As XToken, ByVal name As XToken, ByVal [end] As XToken)
            Dim tokens As XToken() = If([end] Is Nothing, New XToken() {begin, name}, New XToken() {begin, name, [end]})
            Dim block As New Block(ruleName, tokens)
            Dim last As XToken = If([end], begin)
            _events.Add(New ParseEvent With {.Kind = 2, .Position = begin.Start, .Block = block})
            _events.Add(New ParseEvent With {.Kind = 0, .Position = last.Start + last.Length, .Block = block})
        End Sub

        Private Sub AddErrors(ByVal diagnostics As IEnumerable(Of Diagnostic), ByVal root As SyntaxNode, ByVal kindName As Func(Of SyntaxToken, String))
            ' A modifier out of place (CS0106, e.g. on a method outside any class) is no syntax error of the grammar.
            For Each d As Diagnostic In diagnostics.Where(Function(x) x.Severity = DiagnosticSeverity.Error AndAlso x.Id <> "CS0106")
                Dim position As Integer = d.Location.SourceSpan.Start
                Dim message As ParseMessage = If(d.Id = "CS1035", ParseMessage.CommentError, ParseMessage.SyntaxError)
                _events.Add(New ParseEvent With {.Kind = 1, .Position = position, .Message = message,
                                                 .Symbol = New Symbol(kindName(root.FindToken(Math.Min(position, Math.Max(0, _text.Length - 1)))))})
            Next
        End Sub

        Private Shared Function Tokens(ByVal symbol As String, ByVal items As IEnumerable(Of SyntaxToken), ByVal kindName As Func(Of SyntaxToken, String)) As XToken
            Return New XToken(symbol, items.Where(Function(t) t.Span.Length > 0).Select(Function(t) New XToken(kindName(t), t.SpanStart, t.Span.Length)).ToArray())
        End Function

        Private Shared Function Terminal(ByVal span As Microsoft.CodeAnalysis.Text.TextSpan) As XToken
            Return New XToken("Name", span.Start, span.Length)
        End Function

        ''' <summary>Pairs region and end-region directives; each region is named by the text after its keyword, which ends its directive.</summary>
        Private Sub AddRegions(ByVal directives As IEnumerable(Of SyntaxNode), ByVal isRegion As Func(Of SyntaxNode, Boolean), ByVal regionName As Func(Of SyntaxNode, Microsoft.CodeAnalysis.Text.TextSpan), ByVal kindName As Func(Of SyntaxToken, String))
            Dim open As New Stack(Of SyntaxNode)()
            For Each directive As SyntaxNode In directives.OrderBy(Function(d) d.SpanStart)
                If isRegion(directive) Then
                    open.Push(directive)
                ElseIf open.Count > 0 Then
                    Dim region As SyntaxNode = open.Pop()
                    AddBlock("RegionBlock", New XToken("RegionDirective", {Tokens("Keywords", region.DescendantTokens(), kindName), Terminal(regionName(region))}), Terminal(regionName(region)), Tokens("EndRegionDirective", directive.DescendantTokens(), kindName))
                End If
            Next
        End Sub

        Private Sub ReadVB()
            Dim kindName As Func(Of SyntaxToken, String) = Function(t) CType(t.RawKind, VB.SyntaxKind).ToString()
            Dim root As SyntaxNode = VB.VisualBasicSyntaxTree.ParseText(_text).GetRoot()
            For Each node As SyntaxNode In root.DescendantNodes()
                If TypeOf node Is VBS.NamespaceBlockSyntax Then
                    Dim n As VBS.NamespaceBlockSyntax = CType(node, VBS.NamespaceBlockSyntax)
                    If Not n.EndNamespaceStatement.IsMissing Then AddBlock("NamespaceBlock", Tokens("NamespaceStatement", n.NamespaceStatement.DescendantTokens(), kindName), Terminal(n.NamespaceStatement.Name.Span), Tokens("EndNamespaceStatement", n.EndNamespaceStatement.DescendantTokens(), kindName))
                ElseIf TypeOf node Is VBS.ClassBlockSyntax OrElse TypeOf node Is VBS.ModuleBlockSyntax OrElse TypeOf node Is VBS.StructureBlockSyntax Then
                    Dim t As VBS.TypeBlockSyntax = CType(node, VBS.TypeBlockSyntax)
                    If Not t.EndBlockStatement.IsMissing Then AddBlock("TypeBlock", Tokens("TypeStatement", t.BlockStatement.DescendantTokens(), kindName), Terminal(t.BlockStatement.Identifier.Span), Tokens("EndTypeStatement", t.EndBlockStatement.DescendantTokens(), kindName))
                ElseIf TypeOf node Is VBS.MethodBlockSyntax OrElse TypeOf node Is VBS.ConstructorBlockSyntax Then
                    Dim m As VBS.MethodBlockBaseSyntax = CType(node, VBS.MethodBlockBaseSyntax)
                    Dim name As SyntaxToken = If(TypeOf m.BlockStatement Is VBS.MethodStatementSyntax, CType(m.BlockStatement, VBS.MethodStatementSyntax).Identifier, CType(m.BlockStatement, VBS.SubNewStatementSyntax).NewKeyword)
                    If Not m.EndBlockStatement.IsMissing Then AddBlock("MethodBlock", Tokens("MethodStatement", m.BlockStatement.DescendantTokens(), kindName), Terminal(name.Span), Tokens("EndMethodStatement", m.EndBlockStatement.DescendantTokens(), kindName))
                ElseIf TypeOf node Is VBS.ImportsStatementSyntax Then
                    Dim i As VBS.ImportsStatementSyntax = CType(node, VBS.ImportsStatementSyntax)
                    If i.ImportsClauses.Count > 0 Then AddBlock("ImportsDirective", Tokens("ImportsStatement", i.DescendantTokens(), kindName), Terminal(i.ImportsClauses(0).Span), Nothing)
                End If
            Next
            AddRegions(root.DescendantNodes(descendIntoTrivia:=True).Where(Function(d) TypeOf d Is VBS.RegionDirectiveTriviaSyntax OrElse TypeOf d Is VBS.EndRegionDirectiveTriviaSyntax),
                       Function(d) TypeOf d Is VBS.RegionDirectiveTriviaSyntax, Function(d) CType(d, VBS.RegionDirectiveTriviaSyntax).Name.Span, kindName)
            AddErrors(root.GetDiagnostics(), root, kindName)
        End Sub

        Private Sub ReadCSharp()
            Dim kindName As Func(Of SyntaxToken, String) = Function(t) CType(t.RawKind, CS.SyntaxKind).ToString()
            Dim root As SyntaxNode = CS.CSharpSyntaxTree.ParseText(_text).GetRoot()
            For Each node As SyntaxNode In root.DescendantNodes()
                Dim open As SyntaxToken = Nothing, close As SyntaxToken = Nothing, name As Microsoft.CodeAnalysis.Text.TextSpan, rule As String = Nothing
                If TypeOf node Is CSS.NamespaceDeclarationSyntax Then
                    Dim n As CSS.NamespaceDeclarationSyntax = CType(node, CSS.NamespaceDeclarationSyntax)
                    rule = "NamespaceBlock" : open = n.OpenBraceToken : close = n.CloseBraceToken : name = n.Name.Span
                ElseIf TypeOf node Is CSS.ClassDeclarationSyntax OrElse TypeOf node Is CSS.StructDeclarationSyntax Then
                    Dim t As CSS.TypeDeclarationSyntax = CType(node, CSS.TypeDeclarationSyntax)
                    rule = "TypeBlock" : open = t.OpenBraceToken : close = t.CloseBraceToken : name = t.Identifier.Span
                ElseIf TypeOf node Is CSS.MethodDeclarationSyntax AndAlso CType(node, CSS.MethodDeclarationSyntax).Body IsNot Nothing Then
                    Dim m As CSS.MethodDeclarationSyntax = CType(node, CSS.MethodDeclarationSyntax)
                    rule = "MethodBlock" : open = m.Body.OpenBraceToken : close = m.Body.CloseBraceToken : name = m.Identifier.Span
                ElseIf TypeOf node Is CSS.LocalFunctionStatementSyntax AndAlso TypeOf node.Parent Is CSS.GlobalStatementSyntax AndAlso CType(node, CSS.LocalFunctionStatementSyntax).Body IsNot Nothing Then
                    ' A method outside any class (a code fragment) is a top-level function to Roslyn.
                    Dim f As CSS.LocalFunctionStatementSyntax = CType(node, CSS.LocalFunctionStatementSyntax)
                    rule = "MethodBlock" : open = f.Body.OpenBraceToken : close = f.Body.CloseBraceToken : name = f.Identifier.Span
                ElseIf TypeOf node Is CSS.ConstructorDeclarationSyntax AndAlso CType(node, CSS.ConstructorDeclarationSyntax).Body IsNot Nothing Then
                    Dim c As CSS.ConstructorDeclarationSyntax = CType(node, CSS.ConstructorDeclarationSyntax)
                    rule = "MethodBlock" : open = c.Body.OpenBraceToken : close = c.Body.CloseBraceToken : name = c.Identifier.Span
                ElseIf TypeOf node Is CSS.UsingDirectiveSyntax AndAlso CType(node, CSS.UsingDirectiveSyntax).Name IsNot Nothing Then
                    AddBlock("ImportsDirective", Tokens("UsingDirective", node.DescendantTokens(), kindName), Terminal(CType(node, CSS.UsingDirectiveSyntax).Name.Span), Nothing)
                End If
                If rule IsNot Nothing AndAlso Not open.IsMissing AndAlso Not close.IsMissing Then
                    Dim headerEnd As Integer = open.Span.End
                    AddBlock(rule, Tokens("Header", node.DescendantTokens().Where(Function(t) t.Span.End <= headerEnd), kindName), Terminal(name), New XToken(kindName(close), close.SpanStart, close.Span.Length))
                End If
            Next
            AddRegions(root.DescendantNodes(descendIntoTrivia:=True).Where(Function(d) TypeOf d Is CSS.RegionDirectiveTriviaSyntax OrElse TypeOf d Is CSS.EndRegionDirectiveTriviaSyntax),
                       Function(d) TypeOf d Is CSS.RegionDirectiveTriviaSyntax, AddressOf RegionMessage, kindName)
            AddErrors(root.GetDiagnostics(), root, kindName)
        End Sub

        ' The C# region name is the message after the keyword, up to the end of the line.
        Private Function RegionMessage(ByVal directive As SyntaxNode) As Microsoft.CodeAnalysis.Text.TextSpan
            Dim start As Integer = CType(directive, CSS.RegionDirectiveTriviaSyntax).RegionKeyword.Span.End
            Dim [end] As Integer = directive.Span.End
            While start < [end] AndAlso Char.IsWhiteSpace(_text(start))
                start += 1
            End While
            While [end] > start AndAlso Char.IsWhiteSpace(_text([end] - 1))
                [end] -= 1
            End While
            Return Microsoft.CodeAnalysis.Text.TextSpan.FromBounds(start, [end])
        End Function
#End Region
    End Class
End Namespace
