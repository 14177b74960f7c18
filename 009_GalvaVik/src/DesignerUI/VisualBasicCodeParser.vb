' Finds namespaces, public classes and Sub/Function declarations in Visual Basic source with
' regular expressions and records them through AddNamespaceInfo, AddClassInfo and AddMethodInfo.
' FindBlockTokens builds the StackedTokens set of opening and closing regex pairs. Each boundary
' finder passes a declaration's offset to BlockTokens.BoundaryFromPosition, so those tokens must
' exist first. The class finder asks NamespaceFromPosition and the method finder asks
' ClassnameFromPosition, so they depend on namespace and class info recorded earlier. Every finder
' skips hits that IsPositionIgnored reports.
Imports GalvaVik.Designer
Imports System.Text.RegularExpressions

Namespace DesignerUI
''' <summary>
''' Visual Basic specific code parser
''' </summary>
Friend Class VisualBasicCodeParser
    Inherits CodeParser

    ''' <summary>
    ''' strIsAFilePath is forwarded unchanged; the third base argument is always False for this
    ''' parser.
    ''' </summary>
    Friend Sub New(ByVal filePath As String, Optional ByVal strIsAFilePath As Boolean = True)
        MyBase.New(filePath, strIsAFilePath, False)
    End Sub

    ''' <summary>
    ''' The indentation unit is one tab character.
    ''' </summary>
    Protected Overrides ReadOnly Property LanguageTab() As String
        Get
            Return ControlChars.Tab
        End Get
    End Property


    ''' <summary>
    ''' Each pair is an opening declaration regex and a closing End regex that also takes the rest
    ''' of its line. The pairs cover Private Class, Public Class with optional Inherits/Implements
    ''' clauses, Sub and Function for each of Public, Protected and Private with optional
    ''' Overrides/Overridable/Shared, and Namespace. No pattern covers Friend declarations. The
    ''' Class and Namespace closers also take a preceding line break; the Sub and Function closers
    ''' do not.
    ''' </summary>
    Protected Overrides Sub FindBlockTokens(ByVal contents As String, ByRef blockTokens As StackedTokens)
        blockTokens = New StackedTokens("[ \t]*Private\s+Class[^\r\n]*\r?\n?", "\r?\n?[ \t]*End\s+Class[ \t]*[^\r\n]*", Me)
        blockTokens.ParseAdditionalTokens( _
                "[ \t]*Public\s+Class\s+[^\s]+(\s+Inherits\s+[\w.]+\s?\r?\n?)?(\s+Implements\s+[\s\w,.]*)?\r?\n?", _
                "\r?\n?[ \t]*End\s+Class[ \t]*[^\r\n]*", Me)


        blockTokens.ParseAdditionalTokens( _
                "[ \t]*Public\s+(Overrides\s+)?(Overridable\s+)?(Shared\s+)?Sub[^\r\n]*\r?\n?", _
                "[ \t]*End\s+Sub[ \t]*[^\r\n]*", Me)
        blockTokens.ParseAdditionalTokens( _
                "[ \t]*Protected\s+(Overrides\s+)?(Overridable\s+)?(Shared\s+)?Sub[^\r\n]*\r?\n?", _
                "[ \t]*End\s+Sub[ \t]*[^\r\n]*", Me)
        blockTokens.ParseAdditionalTokens( _
                "[ \t]*Private\s+(Overrides\s+)?(Overridable\s+)?(Shared\s+)?Sub[^\r\n]*\r?\n?", _
                "[ \t]*End\s+Sub[ \t]*[^\r\n]*", Me)
        blockTokens.ParseAdditionalTokens( _
                "[ \t]*Public\s+(Overrides\s+)?(Overridable\s+)?(Shared\s+)?Function[^\r\n]*\r?\n?", _
                "[ \t]*End\s+Function[ \t]*[^\r\n]*", Me)
        blockTokens.ParseAdditionalTokens( _
                "[ \t]*Protected\s+(Overrides\s+)?(Overridable\s+)?(Shared\s+)?Function[^\r\n]*\r?\n?", _
                "[ \t]*End\s+Function[ \t]*[^\r\n]*", Me)
        blockTokens.ParseAdditionalTokens( _
                "[ \t]*Private\s+(Overrides\s+)?(Overridable\s+)?(Shared\s+)?Function[^\r\n]*\r?\n?", _
                "[ \t]*End\s+Function[ \t]*[^\r\n]*", Me)

        blockTokens.ParseAdditionalTokens("[ \t]*Namespace\s+[^\s]+[^\r\n]*\r?\n?", "\r?\n?[ \t]*End\s+Namespace[ \t]*[^\r\n]*", Me)

    End Sub

#Region "Namespace"

    ''' <summary>
    ''' For each hit, the rest of that line after the keyword, trimmed, becomes the name. For
    ''' example, "  Namespace DesignerUI.Dialogs\r\n" gives "DesignerUI.Dialogs".
    ''' </summary>
    Protected Overrides Sub FindNamespaceBoundaries(ByRef contents As String)
        Dim keyNamespace As Match
        Dim startPosition As Integer = 0

        Do
            ' Each pass searches only the text after startPosition, so match indexes are relative
            ' and startPosition is added back to get absolute offsets.
            keyNamespace = Regex.Match(contents.Substring(startPosition), "[ \t]*Namespace\s+[^\s]+", DefaultRegExOptions)

            If keyNamespace.Success AndAlso keyNamespace.Index >= 0 Then
                ' Locates the bare keyword inside the hit, so the name starts after "Namespace"
                ' and its following whitespace rather than after the indentation.
                Dim keywordNamespace As Match = Regex.Match(contents.Substring(startPosition + keyNamespace.Index), "Namespace\s+", DefaultRegExOptions)
                If keywordNamespace.Success AndAlso keywordNamespace.Index >= 0 Then
                    Dim namespaceMatch As Match
                    ' The name is everything up to the end of the line, trimmed.
                    namespaceMatch = Regex.Match(contents.Substring(startPosition + keyNamespace.Index + keywordNamespace.Index + keywordNamespace.Length), "[^\r\n]+", DefaultRegExOptions)
                    If namespaceMatch.Success AndAlso namespaceMatch.Index >= 0 Then
                        Dim startIndex As Integer
                        Dim endIndex As Integer
                        startIndex = startPosition + keyNamespace.Index + keywordNamespace.Index + keywordNamespace.Length
                        endIndex = startIndex + namespaceMatch.Length
                        If Not IsPositionIgnored(startIndex) AndAlso startIndex < endIndex Then
                            Dim strNamespaceName As String = contents.Substring(startIndex, endIndex - startIndex).Trim()
                            strNamespaceName = strNamespaceName.Trim()
                            ' Both boundaries are looked up at the declaration's start. The result
                            ' for False is passed as the start boundary and the one for True as
                            ' the end, the same order the class and method finders use.
                            Dim endNamespaceBoundary As BlockBoundary = BlockTokens.BoundaryFromPosition(startPosition + keyNamespace.Index, True)
                            Dim startNamespaceBoundary As BlockBoundary = BlockTokens.BoundaryFromPosition(startPosition + keyNamespace.Index, False)
                            ' Because [ \t]* is part of the match, this offset includes the
                            ' declaration's leading indentation.
                            startNamespaceBoundary.StartPosition = startPosition + keyNamespace.Index

                            Me.AddNamespaceInfo(strNamespaceName, startNamespaceBoundary, endNamespaceBoundary)
                        End If
                    End If
                End If
            End If


            ' Advances past the whole hit; for example, a hit at relative Index 10 with Length 20
            ' moves the next search 30 characters on. A hit at relative index 0 still advances
            ' because its Length is non-zero. A failed match has Index 0 and Length 0, which ends
            ' the loop.
            If (keyNamespace.Index > 0 OrElse keyNamespace.Length > 0) Then
                startPosition += keyNamespace.Index + keyNamespace.Length
            Else
                Exit Do
            End If
        Loop
    End Sub
#End Region

#Region "Class"

    ''' <summary>
    ''' Only "Public Class" declarations are recorded. The name is the first non-space run after the
    ''' keyword. The base class comes from an Inherits clause separated from the name by whitespace
    ''' alone, because of the \A anchor. For example, "Public Class Foo\r\n    Inherits Bar" gives
    ''' Foo with base Bar; with no such clause, baseClass stays "".
    ''' </summary>
    Protected Overrides Sub FindClassBoundaries(ByRef contents As String)
        Dim keyClass As Match
        Dim startPosition As Integer = 0
        Dim className As String
        Dim namespaceName As String
        Const keywordInherits As String = "\A\s+Inherits\s+"
        Dim startClassBoundary As BlockBoundary
        Dim endClassBoundary As BlockBoundary

        Do
            keyClass = Regex.Match(contents.Substring(startPosition), "[ \t]*Public\s+Class\s+", DefaultRegExOptions)

            If keyClass.Success AndAlso keyClass.Index >= 0 AndAlso Not IsPositionIgnored(startPosition + keyClass.Index) Then
                Dim classnameMatch As Match = Regex.Match(contents.Substring(startPosition + keyClass.Index + keyClass.Length), "[^\s]+", DefaultRegExOptions)
                If classnameMatch.Success AndAlso classnameMatch.Index >= 0 Then
                    Dim startIndex As Integer
                    Dim endIndex As Integer
                    startIndex = startPosition + keyClass.Index + keyClass.Length + classnameMatch.Index
                    endIndex = startIndex + classnameMatch.Length

                    If startIndex < endIndex Then
                        className = contents.Substring(startIndex, endIndex - startIndex).Trim()
                        Dim baseClass As String = ""

                        Dim inheritMatch As Match = Regex.Match(contents.Substring(endIndex), keywordInherits, DefaultRegExOptions)
                        ' The ignore test is made where the base-class name begins, just after
                        ' "Inherits ".
                        If inheritMatch.Success AndAlso inheritMatch.Index >= 0 AndAlso Not IsPositionIgnored(endIndex + inheritMatch.Index + inheritMatch.Length) Then
                            Dim inheritClassName As Match = Regex.Match(contents.Substring(endIndex + inheritMatch.Index + inheritMatch.Length), "[^\s]+", DefaultRegExOptions)
                            If inheritClassName.Success AndAlso inheritClassName.Index >= 0 Then
                                Dim classStartIndex As Integer
                                Dim classEndIndex As Integer
                                classStartIndex = endIndex + inheritMatch.Index + inheritMatch.Length + inheritClassName.Index
                                classEndIndex = classStartIndex + inheritClassName.Length
                                baseClass = contents.Substring(classStartIndex, classEndIndex - classStartIndex).Trim()
                            End If
                        End If


                        startClassBoundary = BlockTokens.BoundaryFromPosition(startPosition + keyClass.Index, False)
                        endClassBoundary = BlockTokens.BoundaryFromPosition(startPosition + keyClass.Index, True)
                        ' The namespace is looked up at the StartPosition of the boundary returned
                        ' for True, not at the keyword offset.
                        namespaceName = Me.NamespaceFromPosition(endClassBoundary.StartPosition)

                        Me.AddClassInfo(namespaceName, _
                                            className, _
                                            startClassBoundary, _
                                            endClassBoundary, _
                                            baseClass)

                    End If
                End If
            End If

            ' Uses the same advance-or-stop rule as the namespace loop.
            If keyClass.Index > 0 OrElse keyClass.Length > 0 Then
                startPosition += (keyClass.Index + keyClass.Length)
            Else
                Exit Do
            End If
        Loop

    End Sub
#End Region

    Protected Overrides Function FileExtension() As String
        Return "vb"
    End Function

#Region "Method"

    ''' <summary>
    ''' The apostrophe marks a VB single-line comment; Rem is not reported.
    ''' </summary>
    Public Overrides ReadOnly Property SingleLineCommentIndicator() As String
        Get
            Return "'"
        End Get

    End Property


    ''' <summary>
    ''' Runs one declaration pattern (type) over the whole text. subtype, "Sub" or "Function",
    ''' selects the full regex in GetFunctionRegExpression and marks where the name begins. For
    ''' example, "    Private Sub Foo(ByVal x As Integer) Handles Bar.Click" gives methodName "Foo",
    ''' with the header ending after "Bar.Click".
    ''' </summary>
    Private Sub FindSubOrFunctionBoundaries(ByRef contents As String, ByVal type As String, ByVal subtype As String)
        Dim keyMethod As Match
        Dim startPosition As Integer = 0
        Dim methodName As String
        Dim startMethodBoundary As BlockBoundary
        Dim endMethodBoundary As BlockBoundary
        Dim startIndex As Integer
        Dim endIndex As Integer
        Dim className As String

        Do
            keyMethod = Regex.Match(contents.Substring(startPosition), Me.GetFunctionRegExpression(type, subtype), DefaultRegExOptions)

            If keyMethod.Success AndAlso keyMethod.Index >= 0 AndAlso Not IsPositionIgnored(startPosition + keyMethod.Index) Then
                ' subtype is applied as a regex, and its first occurrence after the declaration
                ' start ends the modifier part.
                Dim methodnameMatch As Match = Regex.Match(contents.Substring(startPosition + keyMethod.Index), subtype, DefaultRegExOptions)
                If methodnameMatch.Success AndAlso methodnameMatch.Index >= 0 Then
                    startIndex = startPosition + keyMethod.Index
                    endIndex = startPosition + keyMethod.Index + methodnameMatch.Index + methodnameMatch.Length
                    Dim inParenIndex As Integer = startPosition + keyMethod.Index + keyMethod.Length
                    ' The name must lie before the end of the full header match, and the header
                    ' end must not be in an ignored region.
                    If endIndex < inParenIndex AndAlso Not IsPositionIgnored(inParenIndex) Then
                        methodName = contents.Substring(endIndex, inParenIndex - endIndex).Trim()
                        ' The name is re-read as the whitespace-led run up to the first "(" after
                        ' the keyword, with the "(" and spaces removed.
                        methodName = Regex.Match(contents.Substring(endIndex), "\s+[^\(]+\(", DefaultRegExOptions).Value
                        methodName = methodName.Replace("(", "").Trim()
                        className = Me.ClassnameFromPosition(startIndex)
                        ' Against their variable names, the True result is passed last to
                        ' AddMethodInfo and the False result before it. The True result's
                        ' StartPosition is moved to inParenIndex, just past the parameter list and
                        ' any Handles or As clause.
                        startMethodBoundary = BlockTokens.BoundaryFromPosition(startIndex, True)
                        startMethodBoundary.StartPosition = inParenIndex
                        endMethodBoundary = BlockTokens.BoundaryFromPosition(startIndex, False)

                        Me.AddMethodInfo(className, methodName, endMethodBoundary, startMethodBoundary)

                    End If
                End If


            End If

            If keyMethod.Index > 0 OrElse keyMethod.Length > 0 Then
                startPosition += (keyMethod.Index + keyMethod.Length)
            Else
                Exit Do
            End If
        Loop
    End Sub

    ''' <summary>
    ''' Appends to the declaration pattern a name, then a parameter list limited to whitespace, word
    ''' characters, commas, dots and empty "()" pairs, then an optional trailer. For Sub the trailer
    ''' is a Handles clause; otherwise it is an As type with optional "()" suffixes. [\s_] lets line
    ''' continuations split the trailer. For example, "Private Function GetX() As String()" matches
    ''' through "String()".
    ''' </summary>
    Private Function GetFunctionRegExpression(ByVal type As String, ByVal subtype As String) As String
        If subtype.Equals("Sub") Then
            Return type & "\s+[^\(]+\(([\s\w,.]|\(\))*\)([\s_]+Handles[\s_]+[\w.]+)?"
        Else
            Return type & "\s+[^\(]+\(([\s\w,.]|\(\))*\)([\s_]+As[\s_]+[\w.]+(\(\))*)?"
        End If
    End Function

    ''' <summary>
    ''' Runs six independent whole-text passes, Sub then Function for each of Public, Protected and
    ''' Private. Methods are therefore recorded grouped by pattern rather than in source order.
    ''' </summary>
    Protected Overrides Sub FindMethodBoundaries(ByRef contents As String)
        FindSubOrFunctionBoundaries(contents, "[ \t]*Public\s+(Overrides\s+)?(Overridable\s+)?(Shared\s+)?Sub", "Sub")
        FindSubOrFunctionBoundaries(contents, "[ \t]*Protected\s+(Overrides\s+)?(Overridable\s+)?(Shared\s+)?Sub", "Sub")
        FindSubOrFunctionBoundaries(contents, "[ \t]*Private\s+(Overrides\s+)?(Overridable\s+)?(Shared\s+)?Sub", "Sub")

        FindSubOrFunctionBoundaries(contents, "[ \t]*Public\s+(Overrides\s+)?(Overridable\s+)?(Shared\s+)?Function", "Function")
        FindSubOrFunctionBoundaries(contents, "[ \t]*Protected\s+(Overrides\s+)?(Overridable\s+)?(Shared\s+)?Function", "Function")
        FindSubOrFunctionBoundaries(contents, "[ \t]*Private\s+(Overrides\s+)?(Overridable\s+)?(Shared\s+)?Function", "Function")

    End Sub

#End Region

    ''' <summary>
    ''' Reports False, matching Visual Basic's case-insensitive keywords and identifiers.
    ''' </summary>
    Protected Overrides ReadOnly Property CaseSensitive() As Boolean
        Get
            Return False
        End Get
    End Property


End Class
End Namespace
