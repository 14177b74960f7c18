' Pulls distinct CSS class names out of a stylesheet string and returns them as option/value
' pairs. The constructor cleans the text once, cutting out comments, rule bodies, HTML comment
' markers and angle-bracket tags so that mostly selectors remain in CssStr. The public
' getClassesValuePairs then scans that text for each "." and uses findEndOfWord and
' isValidClassNameChar to measure the name after it, gathering unique names in sorted order. Each
' call overwrites the cached ClassesValuePairs with the new result.
#Region "Imports"

Imports System.text
Imports System.Collections

#End Region

Namespace Designer

    Friend Class CssParser

#Region "Variable Declarations"

        ''' <summary>
        ''' Holds the cleaned selector text after construction; never Nothing, since null or blank
        ''' input becomes "".
        ''' </summary>
        Protected CssStr As String
        Protected ClassesValuePairs() As OptionValuePair

#End Region

#Region "Constructor"

        Friend Sub New(ByVal cssStrParam As String)
            CssStr = cssStrParam

            If Not IsNothing(CssStr) AndAlso CssStr.Trim.Length > 0 Then

                ' Comments go first, so braces or angle brackets inside a comment cannot pair with
                ' real ones in later passes.
                CssStr = removeBlocks(CssStr, "/*", "*/")

                CssStr = removeBlocks(CssStr, "{", "}")

                ' The markers are dropped before the tag pass; otherwise "<" of "<!--" would pair
                ' with ">" of "-->" and remove every selector between them.
                CssStr = CssStr.Replace("<!--", "")
                CssStr = CssStr.Replace("-->", "")

                CssStr = removeBlocks(CssStr, "<", ">")

            Else

                CssStr = ""

            End If

        End Sub

#End Region

#Region "Internal Methods"

        ''' <summary>
        ''' Takes an optional prepend entry, such as a placeholder choice, that is put ahead of the
        ''' sorted names.
        ''' </summary>
        Friend Function getClassesValuePairs(Optional ByVal prependOption As OptionValuePair = Nothing) As OptionValuePair()
            Me.ClassesValuePairs = getClassesValuePairs(CssStr, prependOption)
            Return Me.ClassesValuePairs
        End Function

#End Region

#Region "Protected Methods"

        ''' <summary>
        ''' Worked case: ".nav .btn .nav x" yields "nav", "btn" and a duplicate "nav" that is
        ''' skipped, so the result is btn, nav. Names of one character are dropped.
        ''' </summary>
        Protected Function getClassesValuePairs(ByVal cssStrParam As String, Optional ByVal prependOption As OptionValuePair = Nothing) As OptionValuePair()

            Dim listOfPossibleClasses As New ArrayList
            Dim index As Integer
            Dim classesArrayList As New ArrayList

            If Not IsNothing(cssStrParam) AndAlso cssStrParam.Length > 0 Then
                Dim classStarter As String = "."

                Dim classNameStartIndex As Integer = cssStrParam.IndexOf(classStarter, StringComparison.InvariantCulture)
                Dim classNameEndIndex As Integer = findEndOfWord(cssStrParam, (classNameStartIndex + classStarter.Length)) '.MyClass
                Dim possibleClassName As String

                ' Each next search starts at the previous end index, which is always past the dot,
                ' so the loop keeps moving forward.
                While classNameStartIndex >= 0 AndAlso classNameEndIndex < cssStrParam.Length

                    If classNameEndIndex >= 0 AndAlso classNameEndIndex < cssStrParam.Length Then

                        possibleClassName = cssStrParam.Substring((classNameStartIndex + classStarter.Length), (classNameEndIndex - (classNameStartIndex + classStarter.Length))).Trim()

                        ' Contains compares names case-sensitively, so "Nav" and "nav" are both
                        ' kept.
                        If possibleClassName.Length > 1 AndAlso (Not listOfPossibleClasses.Contains(possibleClassName)) Then
                            listOfPossibleClasses.Add(possibleClassName) 'did not get into the possible list yet, so add
                        End If

                        'get then next instance in the string, advance the index so you dont keep finding this one
                        classNameStartIndex = cssStrParam.IndexOf(classStarter, classNameEndIndex, StringComparison.InvariantCulture)
                        classNameEndIndex = findEndOfWord(cssStrParam, (classNameStartIndex + classStarter.Length))
                    End If

                    ' Uses the ArrayList default comparer, so the order follows culture-aware
                    ' string comparison.
                    listOfPossibleClasses.Sort()

                End While '>=0

            End If 'cssStrParam

            For index = 0 To (listOfPossibleClasses.Count - 1)
                classesArrayList.Add(New OptionValuePair(CType(listOfPossibleClasses(index), String), CType(listOfPossibleClasses(index), String)))
            Next
            ' Inserted after sorting, so the prepend entry always stays first.
            If Not IsNothing(prependOption) Then
                classesArrayList.Insert(0, prependOption)
            End If
            Return CType(classesArrayList.ToArray(GetType(OptionValuePair)), OptionValuePair())
        End Function


        ''' <summary>
        ''' Only ASCII letters and underscore count; digits and hyphens end a name, so ".a1a" gives
        ''' just "a", which is then dropped as too short.
        ''' </summary>
        Protected Function isValidClassNameChar(ByVal currentchar As Char) As Boolean

            Select Case currentchar

                Case "a"c To "z"c
                    Return True
                Case "A"c To "Z"c
                    Return True
                Case "_"c
                    Return True
                Case Else

            End Select

            Return False

        End Function

        ''' <summary>
        ''' Returns the index of the first character that is not a name character, or the string
        ''' length if the name runs to the end. If the string is no longer than startIndex + 1,
        ''' startIndex is returned unchanged.
        ''' </summary>
        Protected Function findEndOfWord(ByVal cssStrParam As String, ByVal startIndex As Integer) As Integer

            'startIndex will be just after .
            Dim currentIndex As Integer = startIndex

            If Not IsNothing(cssStrParam) AndAlso cssStrParam.Length > (startIndex + 1) Then 'as X (end char) comes after current ClassChar 'I'

                Dim stopIteration As Boolean

                'if once you start getting a valid classchar and once the startIndex + 1 is not a valid classchar ( or end of string) OR 
                'the selector starts with .a1a then it is not a valid class name

                While currentIndex >= 0 AndAlso currentIndex < cssStrParam.Length AndAlso (Not stopIteration) AndAlso currentIndex < cssStrParam.Length

                    stopIteration = Not isValidClassNameChar(cssStrParam(currentIndex))
                    currentIndex += 1

                End While

                ' The loop has already stepped past the failing character, so this steps back to
                ' point at it; for ".abc d" from index 1 the result is 4.
                If stopIteration Then 'this was the last valid classchar
                    currentIndex -= 1
                End If

            End If 'cssStrParam

            Return currentIndex

        End Function

        ''' <summary>
        ''' Cuts out each span from the first opening string through the first closing string after
        ''' it, replacing it with a single space so neighbouring words stay apart; "a{x}b{y}"
        ''' becomes "a b ".
        ''' </summary>
        Protected Function removeBlocks(ByVal cssStrParam As String, ByVal openingStr As String, ByVal closingStr As String)
            If IsNothing(cssStrParam) OrElse cssStrParam.Trim().Length < 1 _
                OrElse IsNothing(openingStr) OrElse openingStr.Trim().Length < 1 _
                OrElse IsNothing(closingStr) OrElse closingStr.Trim().Length < 1 Then
                Return cssStrParam
            End If

            Dim openingIndex As Integer = cssStrParam.IndexOf(openingStr, StringComparison.InvariantCulture)
            Dim closingIndex As Integer = cssStrParam.IndexOf(closingStr, StringComparison.InvariantCulture)

            ' Stops as soon as the first closing string appears before the first opening one, so
            ' text after a stray closer is left as is.
            While openingIndex >= 0 AndAlso closingIndex >= (openingIndex + openingStr.Length)
                Dim startPart As String = If(openingIndex > 0, cssStrParam.Substring(0, openingIndex), "")
                Dim endPart As String = If(closingIndex < (cssStrParam.Length - closingStr.Length), _
                  cssStrParam.Substring(closingIndex + closingStr.Length), "")

                'concatenat the two parts
                cssStrParam = startPart + " " + endPart
                openingIndex = cssStrParam.IndexOf(openingStr, StringComparison.InvariantCulture)
                closingIndex = cssStrParam.IndexOf(closingStr, StringComparison.InvariantCulture)
            End While
            Return cssStrParam
        End Function

#End Region

    End Class

End Namespace
