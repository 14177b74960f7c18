' Supplies the C#-specific pieces of a source scanner built on CodeParser: the block-comment and
' brace patterns, the '//' marker, the 'cs' extension, and regex passes that locate namespaces,
' public classes and methods. Each pass walks the text with a growing offset and skips hits where
' IsPositionIgnored is true. It records each find through AddNamespaceInfo, AddClassInfo or
' AddMethodInfo, together with two BlockBoundary values taken from BlockTokens at the name's
' position. The class pass asks NamespaceFromPosition for the enclosing namespace, and the method
' pass asks ClassnameFromPosition for the enclosing class.
Namespace DesignerUI

    Friend Class CSharpCodeParser
        Inherits CodeParser

        Friend Sub New(ByVal filePath As String, Optional ByVal strIsAFilePath As Boolean = True)
            MyBase.New(filePath, strIsAFilePath, True)
        End Sub

        Protected Overrides ReadOnly Property LanguageTab() As String
            Get
                Return vbTab & vbTab
            End Get
        End Property

        Protected Overrides Sub FindMultiLineCommentBoundaries(ByVal contents As String)
            Dim regExPattern As String = "/\*[^\*]*\*+(?:[^/\*][^\*]*\*+)*/"
            FindCommentBoundariesForRegExp(regExPattern)
        End Sub

        ''' <summary>
        ''' The opening pattern takes the '{', the rest of its line up to a CR or a '}', and the
        ''' line break; the closing pattern takes the '}' and the rest of its line. Example: '{ }'
        ''' on one line yields an opening token '{ ' and a closing token '}'.
        ''' </summary>
        Protected Overrides Sub FindBlockTokens(ByVal contents As String, ByRef blockTokens As StackedTokens)
            'CSHARP uses { } to designate the beginnings and ends of blocks
            blockTokens = New StackedTokens("[ \t]*\{[^\r\}]*\r?\n?", "[ \t]*\}[^\r]*", Me)
        End Sub

        Protected Overrides Sub FindNamespaceBoundaries(ByRef contents As String)

            Dim matchObject As System.Text.RegularExpressions.Match
            Dim fromLocation As Integer = 0
            Do
                ' Finds the next 'namespace' keyword and its name, searching from fromLocation on;
                ' the indices below are relative to each substring and are added back to
                ' fromLocation.
                matchObject = System.Text.RegularExpressions.Regex.Match(contents.Substring(fromLocation), "[ \t]*namespace\s+[^\s]+", DefaultRegExOptions)
                If (matchObject.Success) Then
                    If (matchObject.Index >= 0) Then
                        Dim namespaceMatch As System.Text.RegularExpressions.Match
                        namespaceMatch = System.Text.RegularExpressions.Regex.Match(contents.Substring(fromLocation + matchObject.Index), "namespace\s+", DefaultRegExOptions)
                        If (namespaceMatch.Success) Then
                            If (namespaceMatch.Index >= 0) Then
                                Dim classMatch As System.Text.RegularExpressions.Match
                                ' The name is the run of characters after the keyword up to the
                                ' first blank or '{', so 'namespace A.B{' gives 'A.B'.
                                classMatch = System.Text.RegularExpressions.Regex.Match(contents.Substring(fromLocation + matchObject.Index + namespaceMatch.Index + namespaceMatch.Length), "[^\{\s]+", DefaultRegExOptions)
                                If (classMatch.Success) Then
                                    If (classMatch.Index >= 0) Then
                                        Dim start As Integer = fromLocation + matchObject.Index + namespaceMatch.Index + namespaceMatch.Length
                                        Dim ending As Integer = start + classMatch.Length
                                        ' Only the start of the name is tested, so a hit whose
                                        ' name begins at an ignored position is skipped.
                                        If (Not IsPositionIgnored(start) AndAlso start < ending) Then
                                            Dim b As BlockBoundary
                                            Dim ns As String = contents.Substring(start, ending - start).Trim()
                                            ns = ns.Trim()
                                            ' Both boundaries are looked up from the name's
                                            ' position; the second has its StartPosition moved
                                            ' back to the start of the declaration match, leading
                                            ' blanks included, before both go to AddNamespaceInfo.
                                            b = Me.BlockTokens.BoundaryFromPosition(start, True)
                                            Dim bend As BlockBoundary = Me.BlockTokens.BoundaryFromPosition(start)
                                            bend.StartPosition = fromLocation + matchObject.Index
                                            AddNamespaceInfo(ns, bend, b)
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
                ' A failed Match reports Index 0 and Length 0, which ends the loop; any hit moves
                ' fromLocation past its end, so the next search cannot find the same text again.
                If matchObject.Index > 0 OrElse matchObject.Length > 0 Then
                    fromLocation += matchObject.Index + matchObject.Length
                Else
                    Exit Do
                End If
            Loop
        End Sub

        Protected Overrides Sub FindClassBoundaries(ByRef contents As String)

            Dim matchObject As System.Text.RegularExpressions.Match
            Dim fromLocation As Integer = 0
            Do
                ' Only 'public class' declarations followed by a '{' are found, so non-public
                ' classes and forms such as 'public static class' are not recorded.
                matchObject = System.Text.RegularExpressions.Regex.Match(contents.Substring(fromLocation), "[ \t]*public\s+class\s+[^{]*\{", DefaultRegExOptions)
                If (matchObject.Success) Then

                    If (matchObject.Index >= 0) Then
                        If Not IsPositionIgnored(fromLocation + matchObject.Index) Then
                            Dim classMatch As System.Text.RegularExpressions.Match
                            classMatch = System.Text.RegularExpressions.Regex.Match(contents.Substring(fromLocation + matchObject.Index), "class\s+", DefaultRegExOptions)
                            If (classMatch.Success) Then
                                If (classMatch.Index >= 0) Then

                                    Dim extendsClassMatch As System.Text.RegularExpressions.Match
                                    ' Takes the text after the class keyword up to the first ':' or
                                    ' '{', plus the ':' and its trailing blanks when present.
                                    ' Example: "Foo : Bar {" matches "Foo : " at index 0, so
                                    ' start..ending covers "Foo : ".
                                    extendsClassMatch = System.Text.RegularExpressions.Regex.Match(contents.Substring(fromLocation + matchObject.Index + classMatch.Index + classMatch.Length), "\A[^\{\:]*(\:\s*)?", DefaultRegExOptions)
                                    If (extendsClassMatch.Success) Then
                                        If (extendsClassMatch.Index >= 0) Then
                                            Dim start As Integer = fromLocation + matchObject.Index + classMatch.Index + classMatch.Length
                                            Dim ending As Integer = fromLocation + matchObject.Index + classMatch.Index + classMatch.Length + extendsClassMatch.Index + extendsClassMatch.Length
                                            If (start < ending) Then
                                                Dim cn As String = contents.Substring(start, ending - start).Trim()
                                                Dim classparentclass As String = ""

                                                ' When a ':' is present, the parent is the text
                                                ' after it, up to and including any run of '{'.
                                                ' Example: 'public class Foo : Bar, IBaz {' gives
                                                ' class 'Foo' and parent 'Bar, IBaz'; with no ':',
                                                ' the parent stays empty.
                                                If (cn.IndexOf(":") >= 0) Then
                                                    Dim parentClassMatch As System.Text.RegularExpressions.Match
                                                    parentClassMatch = System.Text.RegularExpressions.Regex.Match(contents.Substring(fromLocation + matchObject.Index + classMatch.Index + classMatch.Length + extendsClassMatch.Index + extendsClassMatch.Length), "[^\{]*\{*", DefaultRegExOptions)
                                                    If (parentClassMatch.Success) Then
                                                        If (parentClassMatch.Index >= 0) Then
                                                            Dim newstart As Integer = fromLocation + matchObject.Index + classMatch.Index + classMatch.Length + extendsClassMatch.Index + extendsClassMatch.Length
                                                            Dim newending As Integer = fromLocation + matchObject.Index + classMatch.Index + classMatch.Length + extendsClassMatch.Index + extendsClassMatch.Length + parentClassMatch.Index + parentClassMatch.Length
                                                            ' If the end of the parent match lies in an ignored
                                                            ' region, the parent is left empty, but the class is
                                                            ' still recorded.
                                                            If Not IsPositionIgnored(newending) Then
                                                                classparentclass = contents.Substring(newstart, newending - newstart).Trim()
                                                                classparentclass = classparentclass.Replace(":", "")
                                                                classparentclass = classparentclass.Replace("{", "")
                                                                classparentclass = classparentclass.Trim()
                                                            End If
                                                        End If
                                                    End If
                                                End If

                                                ' Strips any ':' or '{' left in the name text, so
                                                ' 'Foo : ' becomes 'Foo'.
                                                cn = cn.Replace(":", "")
                                                cn = cn.Replace("{", "")
                                                cn = cn.Trim()
                                                Dim b As BlockBoundary
                                                b = Me.BlockTokens.BoundaryFromPosition(start, True)
                                                Dim bend As BlockBoundary = Me.BlockTokens.BoundaryFromPosition(start)
                                                bend.StartPosition = fromLocation + matchObject.Index
                                                ' The namespace is looked up at the StartPosition of
                                                ' the boundary found for the class name.
                                                Dim ns As String = NamespaceFromPosition(b.StartPosition)

                                                AddClassInfo(ns, cn, bend, b, classparentclass)
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
                If matchObject.Index > 0 OrElse matchObject.Length > 0 Then
                    fromLocation += matchObject.Index + matchObject.Length
                Else
                    Exit Do
                End If
            Loop
        End Sub 'FindClassBoundaries

        Protected Overrides Function FileExtension() As String
            Return ("cs")
        End Function

        Public Overrides ReadOnly Property SingleLineCommentIndicator() As String
            Get
                Return "//"
            End Get
        End Property

        ''' <summary>
        ''' Scans for one declaration pattern given in type, records each method by its last word
        ''' before '(', and tags it with the class found just past the next '{'. Example: '
        ''' public static int Foo(' trims to 'public static int Foo' and gives the name 'Foo'.
        ''' </summary>
        Private Sub FindSubOrFunctionBoundaries(ByRef contents As String, ByVal type As String)
            Dim matchObject As System.Text.RegularExpressions.Match
            Dim fromLocation As Integer = 0

            Dim agrs2 As System.Text.RegularExpressions.Match

            Do
                Dim method_name As String = ""
                matchObject = System.Text.RegularExpressions.Regex.Match(contents.Substring(fromLocation), type, DefaultRegExOptions)
                If (matchObject.Success) Then

                    If (matchObject.Index >= 0) Then
                        Dim start As Integer = fromLocation + matchObject.Index
                        Dim ending As Integer = fromLocation + matchObject.Index + matchObject.Length
                        If (start < ending) Then
                            method_name = contents.Substring(start, ending - start)

                            method_name = method_name.Replace("(", "").Replace(")", "")
                            method_name = method_name.Trim()

                            If Not IsPositionIgnored(start) Then
                                ' Finds the first '{' after the declaration start; if no '{'
                                ' follows anywhere later, nothing is recorded for this match.
                                agrs2 = System.Text.RegularExpressions.Regex.Match(contents.Substring(start), "\{", DefaultRegExOptions)

                                ' A matched text that contains ':' past its first character is not
                                ' recorded as a method.
                                If Not (method_name.IndexOf(":") > 0) Then
                                    If (agrs2.Success) Then
                                        If (agrs2.Index >= 0) Then
                                            Dim m As Integer
                                            For m = method_name.Length - 1 To 0 Step -1
                                                If Char.IsWhiteSpace(method_name.Chars(m)) Then
                                                    Exit For
                                                End If
                                            Next
                                            method_name = method_name.Substring(m).Trim()

                                            ' The class is resolved one character past that '{'.
                                            Dim cname As String = ClassnameFromPosition(start + agrs2.Index + 1)

                                            Dim b As BlockBoundary
                                            b = Me.BlockTokens.BoundaryFromPosition(start, True)
                                            Dim bend As BlockBoundary = Me.BlockTokens.BoundaryFromPosition(start)
                                            ' Unlike the class and namespace scans, the end
                                            ' boundary starts at the match start itself, leading
                                            ' blanks included.
                                            bend.StartPosition = start
                                            AddMethodInfo(cname, method_name, bend, b)
                                        End If
                                    End If
                                End If

                            End If
                        End If
                    End If
                Else
                    ' Unlike the other scans, this loop stops as soon as a search fails.
                    Exit Do
                End If
                ' After a match containing ':', the scan moves only five characters past the match
                ' start rather than past its end, so text inside that match is searched again.
                If method_name.IndexOf(":") < 0 Then
                    fromLocation += matchObject.Index + matchObject.Length
                Else
                    fromLocation += matchObject.Index + 5
                End If
            Loop
        End Sub

        Protected Overrides Sub FindMethodBoundaries(ByRef contents As String)

            ' Three separate scans of the whole text, one per access keyword, so methods are
            ' recorded grouped by keyword rather than in file order, and declarations without one
            ' of these keywords are not found. The pattern stops at '(', '{', '}' or ';', so a
            ' property such as 'public int X { get; }' does not match.
            FindSubOrFunctionBoundaries(contents, "[ \t]*public\s[^\(\{\};]+\(")
            FindSubOrFunctionBoundaries(contents, "[ \t]*protected\s[^\(\{\};]+\(")
            FindSubOrFunctionBoundaries(contents, "[ \t]*private\s[^\(\{\};]+\(")

        End Sub

    End Class

End Namespace
