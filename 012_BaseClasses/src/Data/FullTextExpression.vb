' Turns a free-text search query into a SQL Server full-text search condition that uses FORMSOF,
' NEAR, AND, OR and NOT. ParseNode walks the query with a TextParser. It recognises bare words,
' quoted phrases, parenthesised groups, angle-bracket word chains, the prefix marks -, + and ~,
' and the keywords AND, OR, NEAR and NOT, and folds each term into a left-leaning binary tree
' through the two AddNode overloads. TerminalNode and InternalNode turn that tree back into text
' in ToString, and GetFirstNonExcludedTerm walks the same tree for plain term text. Stop words are
' dropped while the tree is built, and the shared default list stays empty until InitStopWordList
' has loaded it for some connection.
#Region " Imports "

#End Region

#Region " FullTextExpression "

Option Strict On
Option Explicit On
Option Compare Binary

Imports System
Imports System.Linq
Imports BaseClasses.Data.SqlProvider
Imports BaseClasses.Utils
Imports System.Collections

Namespace Data

    Public Class FullTextExpression

#Region " Fields "

        ''' <summary>
        ''' Any of these characters ends a bare word, and a token that starts with one is handled by
        ''' the punctuation branch of ParseNode instead of being read as a word.
        ''' </summary>
        Protected Const Punctuation As String = "~""`!@#$%^&*()-+=[]{}\|;:,.<>?/"

#End Region

#Region " Properties "

        Private m_StopWords As HashSet(Of String)

        ''' <summary>
        ''' The getter falls back to the shared default list whenever the instance set is Nothing or
        ''' empty, so assigning an empty set restores the defaults rather than turning stop-word
        ''' removal off.
        ''' </summary>
        Public Property StopWords As HashSet(Of String)
            Get
                If Not (IsNothing(m_StopWords)) AndAlso m_StopWords.Count > 0 Then
                    Return m_StopWords
                Else
                    Return DefaultStopWords
                End If
            End Get
            Set(ByVal value As HashSet(Of String))
                m_StopWords = value
            End Set
        End Property

        ''' <summary>
        ''' Shared by every instance and filled only by InitStopWordList; until then it is empty and
        ''' IsStopWord matches nothing.
        ''' </summary>
        Private Shared DefaultStopWords As New HashSet(Of String)

        ''' <summary>
        ''' Connection names whose stop words are already in DefaultStopWords, so each connection is
        ''' queried at most once per process.
        ''' </summary>
        Private Shared StopWordsConnectionNames As New ArrayList

#End Region

#Region " Constructors "

        ''' <summary>
        ''' Assigning an empty set means StopWords returns DefaultStopWords until a caller assigns a
        ''' non-empty set.
        ''' </summary>
        Public Sub New()
            'determine stop words
            StopWords = New HashSet(Of String)
        End Sub

#End Region

#Region " Functions "

        ''' <summary>
        ''' Example: "cats dogs" parses to two inflectional terms joined by the default And and
        ''' renders as "(FORMSOF(INFLECTIONAL, cats) AND FORMSOF(INFLECTIONAL, dogs))". An empty
        ''' query, or one made only of stop words, gives String.Empty.
        ''' </summary>
        Public Function ToFullTextExpression(ByVal query As String) As String
            Dim node As FullTextExpression.NodeBase = Me.ParseNode(query, TermForms.Inflectional, ConjunctionTypes.And)
            If node IsNot Nothing Then
                Return node.ToString()
            Else
                Return String.Empty
            End If
        End Function

		''' <summary>
		''' Returns raw term text with no FORMSOF or quote wrapping, taken from the leftmost term
		''' not marked as excluded.
		''' </summary>
		Public Function GetFirstNonExcludedTerm(ByVal query As String) As String
			Dim node As FullTextExpression.NodeBase = Me.ParseNode(query, TermForms.Inflectional, ConjunctionTypes.And)
			If node IsNot Nothing Then
				If node.IsTerminal Then
					If CType(node, TerminalNode).Exclude Then Return String.Empty
					Return CType(node, TerminalNode).Term
				Else
					Return CType(node, InternalNode).ToFirstNoNExclusionString()
				End If
            Else
                Return String.Empty
            End If
		End Function

		''' <summary>
		''' The modifiers (NOT, -, +, ~, AND, OR, NEAR) only set termExclude, termForm or
		''' conjunction for the next term. These three are reset to their defaults once a term or
		''' group completes, signalled by termComplete.
		''' </summary>
		Private Function ParseNode( _
			ByVal query As String, _
			ByVal termForm As TermForms, _
			ByVal defaultConjunction As ConjunctionTypes) _
		As NodeBase
			Dim term As String
			Dim conjunction As ConjunctionTypes
			Dim termExclude As Boolean = False
			Dim defaultTermForm As TermForms = termForm
			conjunction = defaultConjunction

			Dim termComplete As Boolean = True
			Dim result As NodeBase = Nothing
			Dim node As NodeBase
			Dim parser As New TextParser(query)

			While Not parser.EndOfText
				If termComplete Then
					termExclude = False
					conjunction = defaultConjunction
					termForm = defaultTermForm
					termComplete = False
				End If

				parser.MovePastWhitespace()
				If (Not (parser.EndOfText) AndAlso Not (Punctuation.Contains(CType(parser.Peek(), String)))) Then
					' extract the next potential term/conjunction
					Dim startPos As Integer = parser.Position
					parser.MoveAhead()
					Do While (Not (parser.EndOfText) AndAlso Not (Punctuation.Contains(CType(parser.Peek(), String))) AndAlso Not (Char.IsWhiteSpace(parser.Peek())))
						parser.MoveAhead()
					Loop
					' A trailing asterisk is consumed and kept inside the extracted term, and it
					' forces Literal form, so "run*" renders as "run*" in double quotes.
					If (parser.Peek() = "*"c) Then
						' String "*" indicates end of word
						parser.MoveAhead()
						termForm = TermForms.Literal
					End If
					term = parser.Extract(startPos, parser.Position)
					' Keywords are matched case-insensitively and do not complete a term, so their
					' effect carries over to the following word. A term in Literal form skips the
					' AND, NEAR and NOT tests and is kept as an ordinary word.
					If ((termForm <> TermForms.Literal) AndAlso (String.Compare(term, "AND", True) = 0)) Then
						conjunction = ConjunctionTypes.And
					ElseIf (String.Compare(term, "OR", True) = 0) Then
						conjunction = ConjunctionTypes.Or
					ElseIf ((termForm <> TermForms.Literal) AndAlso (String.Compare(term, "NEAR", True) = 0)) Then
						conjunction = ConjunctionTypes.Near
						' NEAR switches the next term to AsIs, so it renders as a bare word inside
						' the proximity expression.
						termForm = TermForms.AsIs
					ElseIf ((termForm <> TermForms.Literal) AndAlso (String.Compare(term, "NOT", True) = 0)) Then
						' Note that we cannot simply check for "-", because a term like "this-or-that" would be misinterpreted.
						conjunction = defaultConjunction
						' Example: "cats NOT dogs" gives "(FORMSOF(INFLECTIONAL, cats) AND NOT
						' FORMSOF(INFLECTIONAL, dogs))".
						termExclude = True
					Else
						result = Me.AddNode(result, term, termForm, termExclude, conjunction)
						termComplete = True
					End If

				Else

					If (parser.Peek() = """"c) Then
						' A quoted phrase was found, which is by definition not stemmed.
						termForm = TermForms.Literal
						' ExtractQuote leaves the parser on the closing quote, and the MoveAhead
						' at the end of this branch steps past it.
						term = Me.ExtractQuote(parser)
						result = Me.AddNode( _
						result, _
						term.Trim(), _
						termForm, _
						termExclude, _
						conjunction)
						termComplete = True

					ElseIf (parser.Peek() = "("c) Then
						' A parenthetical term was found
						term = Me.ExtractBlock(parser, "("c, ")"c)
						' The group is parsed recursively with the current term form and the
						' default conjunction, and the resulting subtree is joined to the result
						' with the pending conjunction.
						node = Me.ParseNode(term, termForm, defaultConjunction)
						result = Me.AddNode(result, node, conjunction)
						termComplete = True
					ElseIf (parser.Peek() = "<"c) Then
						' Angled brackets indicate a word chain
						termForm = TermForms.AsIs
						term = Me.ExtractBlock(parser, "<"c, ">"c)
						' Inside angle brackets, words are joined by Near and kept AsIs. For
						' example, "<a b c>" builds ((a NEAR b) NEAR c), which
						' InternalNode.ToString flattens to "(a NEAR b NEAR c)".
						node = Me.ParseNode( _
						term, _
						termForm, _
						ConjunctionTypes.Near)
						result = Me.AddNode(result, node, conjunction)
						termComplete = True
					ElseIf (parser.Peek() = "-"c) AndAlso (parser.Position = 0 OrElse Not Char.IsLetterOrDigit(query(parser.Position - 1))) Then
						' N.B. The term following MINUS sign is excluded. A hyphen inside a word, as in
						' "well-known", only divides it.
						termExclude = True
					ElseIf (parser.Peek() = "+"c) Then
						' N.B. The term following QUALIFIED sign is matched literally.
						termForm = TermForms.Literal
					ElseIf (parser.Peek() = "~"c) Then
						termForm = TermForms.Thesaurus
					End If
					' Every character reaching this branch is consumed here, including the prefix
					' marks and any unrecognised punctuation. The marks only change state for the
					' next term.
					parser.MoveAhead()
				End If
			End While

			Return result
		End Function


        ''' <summary>
        ''' Empty terms and stop words return root unchanged. When a term is joined by NEAR to a
        ''' root that is a single terminal, the root takes this term's form. That is how "cats NEAR
        ''' dogs" renders as "(cats NEAR dogs)" even though cats was first parsed as inflectional.
        ''' </summary>
        Protected Function AddNode( _
            ByVal root As NodeBase, _
            ByVal term As String, _
            ByVal termForm As TermForms, _
            ByVal termExclude As Boolean, _
            ByVal conjunction As ConjunctionTypes) _
        As NodeBase

            Dim terminal As TerminalNode

            If (term.Length > 0) AndAlso Not (Me.IsStopWord(term)) Then
                ' N.B. Stop words are silently excluded from query.
                If root IsNot Nothing AndAlso conjunction = ConjunctionTypes.Near AndAlso GetType(TerminalNode).IsInstanceOfType(root) Then
                    CType(root, TerminalNode).TermForm = termForm
                End If
                terminal = New TerminalNode()
                terminal.Term = term
                terminal.TermForm = termForm
                terminal.Exclude = termExclude

                root = Me.AddNode(root, terminal, conjunction)
            End If

            Return root

        End Function

        ''' <summary>
        ''' Builds the tree left-leaning: the existing root becomes Child1 and the new node Child2.
        ''' A Nothing node, for example from an empty group, leaves the root as it was.
        ''' </summary>
        Protected Function AddNode( _
            ByVal root As NodeBase, _
            ByVal node As NodeBase, _
            ByVal conjunction As ConjunctionTypes) _
        As NodeBase

            If node IsNot Nothing Then
                If root IsNot Nothing Then
                    Dim internal As New InternalNode()
                    internal.Child1 = root
                    internal.Child2 = node
                    internal.Conjunction = conjunction
                    root = internal
                Else
                    root = node
                End If
            End If

            Return root

        End Function

        ''' <summary>
        ''' The counter starts at 1 for the opening character the parser is on, and nested openings
        ''' raise it. The text between the brackets is returned without them, and the parser stops
        ''' on the matching closing character for ParseNode to consume. With no match, the rest of
        ''' the text is returned.
        ''' </summary>
        Protected Function ExtractBlock( _
            ByVal parser As TextParser, _
            ByVal openChar As Char, _
            ByVal closeChar As Char) _
        As String

            Dim counter As Integer = 1
            parser.MoveAhead()
            Dim startPos As Integer = parser.Position
            Do While Not parser.EndOfText
                If parser.Peek() = openChar Then
                    counter += 1
                ElseIf parser.Peek() = closeChar Then
                    counter -= 1
                    If counter = 0 Then Exit Do
                ElseIf parser.Peek() = """"c Then
                    ' Skips a quoted section so bracket characters inside quotes are not counted.
                    Me.ExtractQuote(parser)
                End If
                parser.MoveAhead()
            Loop
            Return parser.Extract(startPos, parser.Position)

        End Function

        ''' <summary>
        ''' Returns the text between the quotes. An unterminated quote runs to the end of the text.
        ''' </summary>
        Protected Function ExtractQuote(ByVal parser As TextParser) As String
            parser.MoveAhead()
            Dim startPos As Integer = parser.Position
            Do While Not (parser.EndOfText) AndAlso (parser.Peek() <> """"c)
                parser.MoveAhead()
            Loop
            Return parser.Extract(startPos, parser.Position)

        End Function

        Protected Function IsStopWord(ByVal word As String) As Boolean
            ' Scans the whole set with a case-insensitive comparison, so a match does not depend
            ' on the set's own comparer. The cost grows with the size of the list.
            Return StopWords.Any(Function(s) String.Compare(s, word, True) = 0)
        End Function

#End Region

        ''' <summary>
        ''' Only SQL Server adapters are queried. A column that is Nothing, a connection already
        ''' loaded, missing adapter metadata or another adapter type all leave the list unchanged.
        ''' </summary>
        Public Shared Sub InitStopWordList(ByVal column As BaseColumn)
            If (column Is Nothing) Then Exit Sub
            If StopWordsConnectionNames.Contains(column.TableDefinition.ConnectionName) Then Exit Sub
            If Not IsNothing(column.TableDefinition.AdapterMetaData) Then
                If column.TableDefinition.AdapterMetaData.AdapterType = AdapterMetaData.SQLAdapterType.SQLServer Then
                    Dim conn As IDbConnection = Nothing
                    Try
                        conn = SqlProvider.SqlProvider.GetConnectionByName(column.TableDefinition.ConnectionName)
                        conn.Open()
                        Dim command As IDbCommand = conn.CreateCommand
                        command.CommandText = "select stopword from sys.fulltext_system_stopwords"
                        Dim dr As IDataReader = command.ExecuteReader()
                        Do While dr.Read()
                            Dim stopWord As String = dr.GetString(0)
                            If Not DefaultStopWords.Contains(stopWord) Then
                                DefaultStopWords.Add(stopWord)
                            End If
                        Loop
                        ' The connection is recorded only after every row has been read. If an
                        ' exception is swallowed, the name is not added and a later call queries
                        ' again.
                        StopWordsConnectionNames.Add(column.TableDefinition.ConnectionName)
                    Catch ex As Exception
                        'Swallow the exception
                    Finally
                        ' The connection is closed in every outcome, but only when it reached the
                        ' Open state.
                        If Not IsNothing(conn) AndAlso conn.State = ConnectionState.Open Then conn.Close()
                    End Try
                End If
            End If
        End Sub

#Region " TerminalNode "

        ''' <summary>
        ''' IsTerminal lets callers choose between casting to TerminalNode and InternalNode without
        ''' type checks.
        ''' </summary>
        Protected MustInherit Class NodeBase

            Public MustOverride Function IsTerminal() As Boolean

        End Class

        Private Class TerminalNode : Inherits NodeBase

            Private m_Term As String
            Private m_TermForm As TermForms
            Private m_Exclude As Boolean

            Public Property Term() As String
                Get
                    Return Me.m_Term
                End Get
                Set(ByVal value As String)
                    Me.m_Term = value
                End Set
            End Property

            Public Property TermForm() As TermForms
                Get
                    Return Me.m_TermForm
                End Get
                Set(ByVal value As TermForms)
                    Me.m_TermForm = value
                End Set
            End Property

            Public Property Exclude() As Boolean
                Get
                    Return Me.m_Exclude
                End Get
                Set(ByVal value As Boolean)
                    Me.m_Exclude = value
                End Set
            End Property

            Public Overrides Function IsTerminal() As Boolean
                Return True
            End Function

            ''' <summary>
            ''' Placeholder {0} receives "NOT " for excluded terms and {1} the term. For example, an
            ''' excluded Literal term x renders as NOT followed by "x" in quotes.
            ''' </summary>
            Public Overrides Function ToString() As String
                Dim term As String = Nothing

                If Me.TermForm = TermForms.Inflectional Then
                    term = "{0}FORMSOF(INFLECTIONAL, {1})"
                ElseIf Me.TermForm = TermForms.Thesaurus Then
                    term = "{0}FORMSOF(THESAURUS, {1})"
                ElseIf Me.TermForm = TermForms.Literal Then
                    term = "{0}""{1}"""
                ElseIf Me.TermForm = TermForms.AsIs Then
                    term = "{0}{1}"
                End If

                If Me.Exclude Then
                    Return String.Format(term, "NOT ", Me.Term)
                Else
                    Return String.Format(term, String.Empty, Me.Term)
                End If

            End Function

        End Class

#End Region

#Region " InternalNode "

        Private Class InternalNode : Inherits NodeBase

            Private m_Child1 As NodeBase
            Private m_Child2 As NodeBase
            Private m_Conjunction As ConjunctionTypes

            Public Property Child1() As NodeBase
                Get
                    Return Me.m_Child1
                End Get
                Set(ByVal value As NodeBase)
                    Me.m_Child1 = value
                End Set
            End Property

            Public Property Child2() As NodeBase
                Get
                    Return Me.m_Child2
                End Get
                Set(ByVal value As NodeBase)
                    Me.m_Child2 = value
                End Set
            End Property

            Public Property Conjunction() As ConjunctionTypes
                Get
                    Return Me.m_Conjunction
                End Get
                Set(ByVal value As ConjunctionTypes)
                    Me.m_Conjunction = value
                End Set
            End Property

            Public Overrides Function IsTerminal() As Boolean
                Return False
            End Function

            ''' <summary>
            ''' When Child1 is an excluded terminal, the operands are swapped so the NOT lands on
            ''' the right. For example, "-cats dogs" renders as "(FORMSOF(INFLECTIONAL, dogs) AND
            ''' NOT FORMSOF(INFLECTIONAL, cats))", and two excluded terminals render as an empty
            ''' string. Only Child1 is checked this way.
            ''' </summary>
            Public Overrides Function ToString() As String
                Dim node1 As String
                Dim node2 As String
                ' N.B. It is an error to have a term on the left side of an exclusion.
                ' Therefore, we move it to the right (which hopefully is not excluded).
                If Me.Child1.IsTerminal() Then
                    Dim terminal As TerminalNode = CType(Me.Child1, TerminalNode)
                    If terminal.Exclude Then
                        If Me.Child2.IsTerminal Then
                            Dim childterminal As TerminalNode = CType(Me.Child2, TerminalNode)

                            If childterminal.Exclude Then
                                Return String.Empty ' Both excluded terms
                            Else
                                Return String.Format("({0} {1} {2})", Me.Child2.ToString(), Me.Conjunction.ToString().ToUpper(), Me.Child1.ToString())
                            End If
                        Else
                            Return String.Format("({0} {1} {2})", Me.Child2.ToString(), Me.Conjunction.ToString().ToUpper(), Me.Child1.ToString())
                        End If
                    End If
                End If

                ' Avoid multiple sets of parenthesis when using NEAR
                node1 = Me.Child1.ToString()
                node2 = Me.Child2.ToString()
                ' In a chain of NEARs the child's outer parentheses are removed, so nested
                ' proximity terms read as one flat sequence.
                If Me.Conjunction = FullTextExpression.ConjunctionTypes.Near Then
                    If Not Me.Child1.IsTerminal Then
                        If DirectCast(Me.Child1, FullTextExpression.InternalNode).Conjunction = FullTextExpression.ConjunctionTypes.Near AndAlso node1.StartsWith("(") AndAlso node1.EndsWith(")") Then
                            node1 = node1.Substring(1, node1.Length - 2)
                        End If
                    End If
                    If Not Me.Child2.IsTerminal Then
                        If DirectCast(Me.Child2, FullTextExpression.InternalNode).Conjunction = FullTextExpression.ConjunctionTypes.Near AndAlso node2.StartsWith("(") AndAlso node2.EndsWith(")") Then
                            node2 = node2.Substring(1, node2.Length - 2)
                        End If
                    End If
                End If
                Return String.Format( _
                    "({0} {1} {2})", _
                    node1, _
                    Me.Conjunction.ToString().ToUpper(), _
                    node2)


            End Function

			''' <summary>
			''' Searches depth-first, left before right, and returns String.Empty when every term in
			''' the subtree is excluded.
			''' </summary>
			Public Function ToFirstNoNExclusionString() As String
				'Similar to ToString, but just returns the first term which is not excluded.
				If Me.Child1.IsTerminal() Then
					Dim terminal As TerminalNode = CType(Me.Child1, TerminalNode)
					If terminal.Exclude Then
						If Me.Child2.IsTerminal Then
							Dim childterminal As TerminalNode = CType(Me.Child2, TerminalNode)

							If childterminal.Exclude Then
								Return String.Empty ' Both excluded terms
							Else
								Return childterminal.Term
							End If
						Else
							Return CType(Me.Child2, InternalNode).ToFirstNoNExclusionString()
						End If
					Else
						Return terminal.Term
					End If
				Else
					' If the left subtree has no usable term, the right side is tried. An excluded
					' right terminal falls through to return the empty first.
					Dim first As String = CType(Me.Child1, InternalNode).ToFirstNoNExclusionString()
					If String.IsNullOrEmpty(first) Then
						If Me.Child2.IsTerminal Then
							If Not CType(Me.Child2, TerminalNode).Exclude Then Return CType(Me.Child2, TerminalNode).Term
						Else
							Return CType(Me.Child2, InternalNode).ToFirstNoNExclusionString()
						End If
					End If
					Return first
				End If

			End Function

        End Class

#End Region

#Region " ConjunctionTypes "

        ''' <summary>
        ''' ToString().ToUpper() of these names is written directly as the operator, so each name
        ''' must match its SQL full-text keyword.
        ''' </summary>
        Protected Enum ConjunctionTypes

            [And]
            [Or]
            Near

        End Enum

#End Region

#Region " TermForms "

        ''' <summary>
        ''' Selects the format string in TerminalNode.ToString: FORMSOF inflectional, FORMSOF
        ''' thesaurus, double-quoted, or bare.
        ''' </summary>
        Protected Enum TermForms

            Inflectional
            Thesaurus
            Literal
            AsIs

        End Enum

#End Region

    End Class

End Namespace

#End Region
