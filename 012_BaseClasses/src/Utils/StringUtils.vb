#Region "Imports statements"


Imports System
Imports System.Collections
Imports System.Collections.Generic
Imports System.Globalization
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Web

Imports BaseClasses.Resources

#End Region

Namespace Utils
 
    ''' <summary>
    ''' This is a module, so _FormatSpecifierPattern is shared by every caller in the process.
    ''' </summary>
    Public Module StringUtils
    
#Region "Declarations"

    ''' <summary>
    ''' Any character outside ASCII letters and digits splits words, so "_", "-" and accented
    ''' letters such as "é" all count as dividers.
    ''' </summary>
    Public Const wordDividers As String = "[^a-zA-Z0-9]"
    Private _FormatSpecifierPattern As String

#End Region


#Region "Public Members"

    ''' <summary>
    ''' The function returns the original string with all characters
    ''' from chars parameter array being removed.
    ''' </summary>
    ''' <param name="chars">Array of the characters to be removed.</param>
    ''' <param name="s">String from which characters should be removed.</param>
    ''' <returns>String with specific characters removed (if any)</returns>
    ''' <remarks></remarks>
    Public Function RemoveCharsFromString(ByVal chars() As Char, ByVal s As String) As String

        If s Is Nothing Then
            Return s
        End If
        

        ' chars must not be Nothing. An empty array returns s unchanged.
        For Each acharC As Char In chars
            ' Each pass removes every occurrence of that character.
            s = s.Replace(acharC, "")
        Next

        Return s
    End Function

    ''' <summary>
    ''' Function converts HTML content into plain text.
    ''' </summary>
    ''' <param name="htmlContent">HTML content to be converted</param>
    ''' <returns>Unformatted plain text</returns>
    ''' <remarks>This function assumes that all references are properly closed and
    ''' tags are case insensitive</remarks>
    Public Function ConvertHTMLToPlainText(ByVal htmlContent As String) As String

        ' Nothing and "" are returned unchanged.
        If String.IsNullOrEmpty(htmlContent) Then Return htmlContent

        Dim plainText As String = ""

        ' The pattern also matches a bare "&" with no name. Lower-casing leaves that unchanged.
        Dim refPattern As String = "&(\w*;)?" 'string to match reference

        ' Entity names are lower-cased before each decode because HtmlDecode looks up named
        ' references case-sensitively. Without this, "&NBSP;" would stay as literal text.
        plainText = Regex.Replace(htmlContent, refPattern, Function(m As Match) m.Value.ToLower)
        plainText = HttpUtility.HtmlDecode(plainText)
        ' The second lower-case and decode pass unwraps double-encoded input. "&amp;lt;br&amp;gt;"
        ' becomes "&lt;br&gt;" and then "<br>", which the rules below turn into a line break.
        plainText = Regex.Replace(plainText, refPattern, Function(m As Match) m.Value.ToLower)
        plainText = HttpUtility.HtmlDecode(plainText)

        'remove recurring white spaces
        plainText = Regex.Replace(plainText, "(&nbsp;)+", " ", RegexOptions.IgnoreCase)

        ' Whitespace is collapsed before the markers are inserted. Line breaks in the source
        ' therefore never survive; only br, p and tr tags become CrLf at the end.
        plainText = Regex.Replace(plainText, "\s+", " ")
        'remove \n and \r or both
        plainText = Regex.Replace(plainText, "(<br>|<br/>|<br />)", "##LB##", RegexOptions.IgnoreCase) 'line break
        ' The ##LB## markers contain no angle brackets, so the generic "<.*?>" removal below
        ' leaves them in place. A paragraph gets two markers, which yields a blank line. Text that
        ' already contains "##LB##" also turns into a line break.
        plainText = Regex.Replace(plainText, "<p.*?>", "##LB####LB##", RegexOptions.IgnoreCase) 'p tag
        plainText = Regex.Replace(plainText, "<tr.*?>", "##LB##", RegexOptions.IgnoreCase)
        'tr and td tags don't have corresponding closed elements
        plainText = Regex.Replace(plainText, "(</tr.*?>|</td.*?>|<table.*?>|</table.*?>)", String.Empty, RegexOptions.IgnoreCase)
        ' A cell becomes a space so neighbouring cells do not run together: "<td>a</td><td>b</td>"
        ' ends as "a b".
        plainText = Regex.Replace(plainText, "<td.*?>", " ", RegexOptions.IgnoreCase)
        'remove all other HTML references
        plainText = Regex.Replace(plainText, "<.*?>", String.Empty)

        'some sites have simple places included in pre and code sections
        plainText = plainText.Replace(ChrW(0), " "c)

        ' Removing tags can leave adjacent spaces, so whitespace runs are collapsed again before
        ' the markers are cleaned up.
        plainText = Regex.Replace(plainText, "\s+", " ")
        'remove white spaces around ##LB##
        plainText = Regex.Replace(plainText, "\s*##LB##\s*", "##LB##", RegexOptions.IgnoreCase)
        'reduce more than 3 of ##LB## to ##LB####LB##
        plainText = Regex.Replace(plainText, "(##LB##){3,}", "##LB####LB##", RegexOptions.IgnoreCase)
        'replace ##LB## with a CR LF
        plainText = Regex.Replace(plainText, "##LB##", ControlChars.CrLf, RegexOptions.IgnoreCase)

        Return plainText

    End Function

    ''' <summary>
    ''' Returns a substring with whole words from the original.
    ''' </summary>
    ''' <param name="original">original string from which the substring is taken</param>
    ''' <param name="begIndex">starting position of substring</param>
    ''' <param name="endIndex">ending position of substring</param>
    ''' <param name="dir">direction for seeking for a whole word</param>
    ''' <returns>A string composed of whole words</returns>
    ''' <remarks>starting position of the substring is the greatest position from
    ''' the beginning of the original string ending position of the substring is the smallest position
    ''' from the ending of the original string</remarks>
    Public Function GetSubstringWithWholeWords(ByVal original As String, ByVal begIndex As Integer, ByVal endIndex As Integer, ByVal dir As Direction) As String
        ' Returns the whole words inside begIndex..endIndex, both inclusive. Forward drops a
        ' trailing partial word, backward drops a leading one, and any other Direction value trims
        ' both ends. A negative begIndex becomes 0 and an endIndex past the end becomes the last
        ' index. The result is "" when no whole word fits.
        Dim substring As String = ""
        If (String.IsNullOrEmpty(original)) Then Return ""
        If (begIndex < 0) Then begIndex = 0 'invalid beginning index
        If (endIndex > original.Length - 1) Then endIndex = original.Length - 1 'invalid ending index
        Dim divRegEx As Regex = New Regex(wordDividers, RegexOptions.IgnoreCase)
        Dim size As Integer
        Dim prev As Integer
        If dir = Direction.forward Then 'search in the forward direction only

            size = begIndex
            prev = begIndex

            If divRegEx.IsMatch(original, begIndex) Then
                For Each m As Match In divRegEx.Matches(original, begIndex)
                    ' A divider at endIndex + 1 is still accepted, because it closes a word that
                    ' ends exactly at endIndex.
                    If (m.Index > endIndex + 1) Then Exit For
                    ' Forward example: "the quick brown fox" with begIndex 0 and endIndex 6 has
                    ' dividers at 3 and 9. The divider at 9 lies beyond endIndex + 1, so size
                    ' stays 3 and "the" is returned.
                    If prev < m.Index - 1 Then
                        'current word is a whole word
                        size = m.Index
                    End If
                    prev = m.Index

                Next

            Else
                ' With no divider at or after begIndex, the rest of the string from begIndex is
                ' returned, whatever endIndex is.
                size = original.Length
            End If

            If size = begIndex Then Return "" ' no whole word found
            ' size holds the index of the divider that closed the last whole word, so one less is
            ' that word's last character.
            size = size - 1 ' size was increased one more time after last whole word

            Return original.Substring(begIndex, size - begIndex + 1)

        ElseIf dir = Direction.backward Then

            Dim lastIndx As Integer
            ' lastIndx = endIndex means "no start found yet", and it is still the result if
            ' nothing changes it.
            lastIndx = endIndex
            If begIndex = 0 Then
                'it all starts at index zero
                lastIndx = 0
            ElseIf (divRegEx.IsMatch(original(begIndex - 1))) AndAlso (Not divRegEx.IsMatch(original(begIndex))) Then
                'this is the beginning of a whole word
                lastIndx = begIndex
            ElseIf divRegEx.IsMatch(original, begIndex) Then
                ' Backward example: "the quick brown fox" with begIndex 1 and endIndex 14. The
                ' divider at 3 sets lastIndx to 3. The divider at 9 is not adjacent to it, so
                ' lastIndx becomes 4 and "quick brown" is returned.
                For Each seperator As Match In divRegEx.Matches(original, begIndex)
                    If (seperator.Index + 1 >= begIndex) AndAlso seperator.Index + 1 < endIndex Then

                        ' Consecutive dividers keep moving lastIndx along the divider run. The
                        ' first gap means the word after the run starts at lastIndx + 1.
                        If (seperator.Index - lastIndx = 1) OrElse (lastIndx = endIndex) Then
                            'set lastIndx to following index; this is the beginning of a whole word
                            lastIndx = seperator.Index

                        Else
                            'reset the last seperator
                            lastIndx = lastIndx + 1
                            Exit For
                        End If

                    End If
                Next
                If lastIndx <> endIndex AndAlso divRegEx.IsMatch(original(lastIndx)) Then lastIndx = lastIndx + 1

            End If

            If lastIndx = endIndex Then Return "" ' no whole word found
            ' The result runs from the chosen start through endIndex inclusive.
            Return original.Substring(lastIndx, (endIndex - lastIndx + 1))

        Else

            ' "both" first trims the end exactly as forward does, then trims the start as backward
            ' does, using sizeW as the end. Example: "the quick brown fox" with begIndex 1 and
            ' endIndex 16 gives sizeW 14 and start 4, so "quick brown" is returned.
            Dim prevW As Integer
            Dim sizeW As Integer
            sizeW = begIndex
            prevW = begIndex

            ' Unlike forward, this has no Else. With no divider at or after begIndex, sizeW stays
            ' at begIndex and the result is "".
            If divRegEx.IsMatch(original, begIndex) Then
                For Each m As Match In divRegEx.Matches(original, begIndex)
                    If (m.Index > endIndex + 1) Then Exit For
                    If prevW < m.Index - 1 Then
                        'current word is a whole word
                        sizeW = m.Index
                    End If
                    prevW = m.Index
                Next
            End If

            If sizeW = begIndex Then Return "" 'no whole word found
            sizeW = sizeW - 1 ' size was increased one more time after last whole word
            ' prev starts at sizeW as the "no start found" marker, mirroring lastIndx = endIndex
            ' in the backward branch.
            prev = sizeW


            If begIndex = 0 Then
                'it all starts at index zero
                prev = 0
            ElseIf (divRegEx.IsMatch(original(begIndex - 1))) AndAlso (Not divRegEx.IsMatch(original(begIndex))) Then
                'this is the beginning of a whole word
                prev = begIndex
            ElseIf divRegEx.IsMatch(original, begIndex) Then
                For Each seperator As Match In divRegEx.Matches(original, begIndex)
                    If (seperator.Index + 1 >= begIndex) AndAlso seperator.Index + 1 < sizeW Then

                        If (seperator.Index - prev = 1) OrElse (prev = sizeW) Then
                            'set prev to following index; this is the beginning of a whole word
                            prev = seperator.Index

                        Else
                            'reset the last seperator
                            prev = prev + 1
                            Exit For
                        End If

                    End If
                Next
                If prev <> sizeW AndAlso divRegEx.IsMatch(original(prev)) Then prev = prev + 1
            End If

            If prev = sizeW Then Return "" 'no whole word found

            Return original.Substring(prev, (sizeW - prev + 1))

        End If

    End Function

    ''' <summary>
    ''' Returns string's modified variant with randomly changed letter case
    ''' </summary>
    ''' <param name="name"></param>
    ''' <returns>Name with randomly changed letter case</returns>
    ''' <remarks></remarks>
    Public Function ModifyName(ByVal name As String) As String
        ' Nothing and whitespace-only names are returned unchanged.
        If name Is Nothing OrElse name.Trim() = "" Then
            Return name
        End If
        Dim newName As String = ""
        Try
            Dim numberGenerator As Random = New Random()
            Dim chars() As Char
            chars = name.ToCharArray()
            Dim number As Integer
            For Index As Integer = 0 To chars.Length - 1
                If Char.IsLetter(chars(Index)) Then
                    ' Next(0, 2) returns 0 or 1, so each letter is flipped with even odds. Other
                    ' characters are untouched.
                    number = numberGenerator.Next(0, 2)
                    If number > 0 Then
                        If Char.IsLower(chars(Index)) Then
                            ' This uses the current culture, unlike the Invariant helpers, so the
                            ' output depends on the thread's culture.
                            chars(Index) = Char.ToUpper(chars(Index), CultureInfo.CurrentCulture)
                        Else
                            chars(Index) = Char.ToLower(chars(Index), CultureInfo.CurrentCulture)
                        End If
                    End If
                End If
            Next
            newName = String.Concat(New String() {New String(chars)})
        Catch ex As Exception
            newName = name
        End Try
        ' Any exception or length change falls back to the input, so the result always has the
        ' input's length.
        If newName Is Nothing OrElse newName.Length <> name.Length Then
            newName = name
        End If
        Return newName
    End Function

    ''' <summary>
    ''' The function returns the original string with all characters not included
    ''' in the array of valid characters being removed.
    ''' </summary>
    ''' <param name="validChars">Array of the valid characters.</param>
    ''' <param name="s">String from which the invalid characters should be removed.</param>
    ''' <returns>String with specific invalid characters removed (if any)</returns>
    ''' <remarks></remarks>
    Public Function RemoveInvalidCharsFromString(ByVal validChars() As Char, ByVal s As String) As String
        ' Nothing is returned as is. For example, validChars "ab" and s "abxcy" leave "xcy" after
        ' the first pass, and removing those gives "ab". Repeated invalid characters only add
        ' passes that change nothing.
        If s Is Nothing Then
            Return s
        End If
        ' First, remove all valid chars and leave only the invalid characters.
        Dim cleanStr As String = RemoveCharsFromString(validChars, s)
        ' Second, get all unique characters from cleanStr and remove them from s
        Return RemoveCharsFromString(cleanStr.ToCharArray(), s)
    End Function

    ''' <summary>
    ''' Extracts the substrings from a formatted string according to 
    ''' a compatible format specification.  For ordinal format specifiers
    ''' it is expected that the order of substrings extracted will match
    ''' the order of the format specifier numbers.
    ''' All other format specifiers are not supported.
    ''' </summary>
    ''' <param name="format">The format specification to use for extraction.</param>
    ''' <param name="formattedString">The formatted string.</param>
    ''' <returns>
    ''' An object array containing the substrings found, in the relative order
    ''' of their respective format specification.
    ''' </returns>
    ''' <remarks></remarks>
    Public Function Unformat(ByVal format As String, ByVal formattedString As String) As Object()

        ' Create a regular express that will extract the original pieces
        ' from the formatted string.
        Dim sb As New StringBuilder()
        ' Passing False keeps the specifiers as separate tokens between the literal pieces.
        Dim formatTokens() As String = SplitFormatString(format, False)

        ' Set highest match to zero so all strings will be added
        Dim highestMatch As Integer = 0

        ' Build the regex string
        '
        sb.Append("^")
        Dim component As String
        Dim isFormatComponent As Boolean
        Dim formatComponentNumber As Integer
        Dim fixedWidth As Integer
        Dim expectedLength As String
        ' Each specifier becomes a greedy ".*" group and literal text is matched exactly. For
        ' format "{0}-{1}", "12-34" yields "12" and "34". For "1-2-3", group 0 takes "1-2" and
        ' group 1 takes "3".
        For Each component In formatTokens
            isFormatComponent = component.StartsWith("{", System.StringComparison.InvariantCulture)
            If isFormatComponent Then
                ' The number is the text between "{" and the first ",", ":" or "}". "{12,5:N2}"
                ' gives 12. Text that is not an integer makes Integer.Parse throw.
                formatComponentNumber = Integer.Parse( _
                    component.Substring(1, component.IndexOfAny(",:}".ToCharArray()) - 1))

                ' The result holds one entry per number up to the highest one, so "{0} {2}"
                ' produces three entries.
                highestMatch = Math.Max(highestMatch, formatComponentNumber + 1)

                'Get the appropriate padding regular expression.
                '
                fixedWidth = -1

                If fixedWidth < 0 Then
                    expectedLength = ".*"
                Else
                    expectedLength = ".{" & fixedWidth & "}"
                End If

                'Append the appropriate part of the regular expression.
                '
                sb.Append("(?<match")
                sb.Append(formatComponentNumber)
                sb.Append(">")
                sb.Append(expectedLength)
                sb.Append(")")


            Else
                ' Literal text is escaped so characters such as ".", "(" or "$" in the format
                ' match only themselves.
                sb.Append(Regex.Escape(component))
            End If
        Next component
        ' The anchors force the whole string to fit the format. The Singleline option below lets
        ' ".*" span line breaks, and ExplicitCapture keeps only the named groups.
        sb.Append("$")

        ' Now find all the matches
        Dim m As Match = Regex.Match(formattedString, sb.ToString(), _
            RegexOptions.ExplicitCapture Or RegexOptions.Singleline)
        If Not m.Success Then Return New Object() {}

        ' Now, simply extract the values in order.
        Dim results As New ArrayList(highestMatch)
        Dim matchReference As String
        Dim part As String
        Dim i As Integer
        ' Results are ordered by specifier number, not by position in the format. "{1}/{0}"
        ' applied to "a/b" returns "b", "a".
        For i = 0 To highestMatch - 1
            matchReference = "${match" & i & "}"
            part = m.Result(matchReference)
            results.Add(DirectCast(part, Object))

        Next i
        Return results.ToArray()


    End Function

#End Region


#Region "Properties"

    Private ReadOnly Property FormatSpecifierPattern() As String
        Get
            ' Just to be defensive, take care of an inadvertent race condition
            ' during initialization.
            If IsNothing(_FormatSpecifierPattern) Then
                ' This is double-checked initialization. The value is a constant, so racing
                ' callers can only assign the same string.
                SyncLock GetType(StringUtils)
                    If IsNothing(_FormatSpecifierPattern) Then
                        ' At least one character is required between the braces, so "{}" is not a
                        ' specifier.
                        _FormatSpecifierPattern = "\{[^}]+}"
                    End If
                End SyncLock
            End If
            Return _FormatSpecifierPattern
        End Get
    End Property

#End Region


#Region "Text Processing And StringBuilder Helper Functions"

    ''' <summary>
    ''' Replaces the old string with the new string (case insensitively)
    ''' </summary>
    ''' <param name="stringToModify">The string to modify.</param>
    ''' <param name="oldValue">The old string.</param>
    ''' <param name="newValue">The new string.</param>
    ''' <returns>The modified string</returns>
    ''' <remarks>The match for the string to replace should be case insensitive.
    ''' This function is only needed because compareInfo.Replace method is case sensitive.</remarks>
    Public Function InvariantReplace( _
            ByVal stringToModify As String, _
            ByVal oldValue As String, _
            ByVal newValue As String) As String

        If IsNothing(stringToModify) Then Return Nothing

        Dim index As Integer

        ' An empty input returns "" without searching.
        If InvariantUCase(stringToModify).Equals(InvariantUCase("")) Then Return ""
        ' An empty or Nothing oldValue returns the input unchanged. IndexOf of "" would match at
        ' every index and the loop would never end.
        If InvariantUCase(oldValue).Equals(InvariantUCase("")) Then Return stringToModify
        ' When old and new are identical, nothing is replaced. Replacing "abc" with "ABC"
        ' still applies the new casing.
        If String.Equals(oldValue, newValue, StringComparison.Ordinal) Then Return stringToModify

        index = InvariantUCase(stringToModify).IndexOf(InvariantUCase(oldValue), StringComparison.InvariantCulture)
        Do While index >= 0
            ' Indexes found in the upper-cased copy are applied to the original string. This
            ' relies on invariant upper-casing keeping the length.
            stringToModify = stringToModify.Remove(index, InvariantUCase(oldValue).Length).Insert(index, newValue)
            ' The search resumes after the inserted text, so a newValue that contains oldValue
            ' cannot match again. Replacing "a" with "aa" ends. Example: "Cat cAT" with "cat" and
            ' "dog" gives "dog dog".
            index = InvariantUCase(stringToModify).IndexOf( _
                InvariantUCase(oldValue), _
                index + InvariantUCase(newValue).Length, _
                StringComparison.InvariantCulture)
        Loop

        Return stringToModify

    End Function

    ''' <summary>
    ''' Splits a specified format string into either its text components or format 
    ''' specifier components.
    ''' </summary>
    ''' <param name="formatString">The format string.</param>
    ''' <param name="bReturnTextOnly">
    ''' Value indicating whether to return all components of the format string or to
    ''' simply return all of the text portions.
    ''' </param>
    ''' <returns>The array of the components of the original format string</returns>
    ''' <remarks></remarks>
    Public Function SplitFormatString( _
            ByVal formatString As String, _
            ByVal bReturnTextOnly As Boolean) As String()

        Dim reOptions As RegexOptions = RegexOptions.None
        Dim pattern As String
        If (bReturnTextOnly) Then
            pattern = FormatSpecifierPattern
        Else
            ' The capturing group makes Regex.Split return the specifiers as well. "Hi {0}!" gives
            ' "Hi ", "{0}", "!". Without the group it gives "Hi ", "!". A format that starts or
            ' ends with a specifier also yields an empty first or last element.
            pattern = "(" & FormatSpecifierPattern & ")"
        End If

        Dim re As New Regex(pattern, reOptions)
        Return re.Split(formatString)
    End Function

    ''' <summary>
    ''' Replaces format specifiers that contain names with ordinal format specifiers.
    ''' </summary>
    ''' <param name="format">The format string containing the named format specifiers.</param>
    ''' <param name="bIgnoreCase"></param>
    ''' <param name="bIgnoreWhitespace"></param>
    ''' <param name="formatSpecifierNames">The names of the format specifiers.</param>
    ''' <returns>
    ''' A string with any named format specifiers replaced with ordinal format
    ''' specifiers.
    ''' </returns>
    ''' <remarks></remarks>
    Public Function ReplaceNamedFormatSpecifiers( _
            ByVal format As String, _
            ByVal bIgnoreCase As Boolean, _
            ByVal bIgnoreWhitespace As Boolean, _
            ByVal ParamArray formatSpecifierNames() As String) As String

        Const optionalPadding As String = "(,-?\d+)?"
        Const optionalFormatCode As String = "(:[^\}]+)?"
        Const trailingSpecifierLastPart As String = optionalPadding & optionalFormatCode & "\}"

        Dim result As String = format

        Dim options As RegexOptions = RegexOptions.ExplicitCapture
        If (bIgnoreCase) Then options = options Or RegexOptions.IgnoreCase

        Dim name As String
        Dim nameExp As String
        Dim regexBuilder As StringBuilder
        Dim i As Integer = 0
        Dim replacement As String
        ' Each name becomes its position in formatSpecifierNames. "{Amount,10:C} {Name}" with
        ' names "Name" and "Amount" becomes "{1,10:C} {0}". Names are processed in order, so a
        ' later name made of digits can match a number written by an earlier one.
        For Each name In formatSpecifierNames
            ' Names are escaped so regex characters in a name match literally.
            nameExp = Regex.Escape(name)
            If (bIgnoreWhitespace) Then
                ' The optional whitespace sits inside the Name group and is replaced with the
                ' name, so "{ Name }" becomes "{0}".
                nameExp = "(?:\s)*" & nameExp & "(?:\s)*"
            End If
            regexBuilder = New StringBuilder(256)
            ' Leading {
            regexBuilder.Append("(?<=")
            regexBuilder.Append("\{")
            regexBuilder.Append(")")

            ' Name
            regexBuilder.Append("(?<Name>")
            regexBuilder.Append(nameExp)
            regexBuilder.Append(")")

            ' Trailing optional padding/formatting} using positive look-ahead
            regexBuilder.Append("(?=")
            regexBuilder.Append(trailingSpecifierLastPart)
            regexBuilder.Append(")")

            replacement = i.ToString()
            result = Regex.Replace(result, regexBuilder.ToString(), replacement, options)
            i += 1
        Next

        Return result

    End Function

    ''' <summary>
    ''' String.Format with the invariant culture.
    ''' </summary>
    Public Function InvariantFormat(ByVal format As String, ByVal ParamArray args() As Object) As String
        Return String.Format(CultureInfo.InvariantCulture, format, args)
    End Function

#End Region


#Region "String Comparison Functions"

    '============================================================
    '       Function InvariantLCase (String Version)
    '============================================================
    ' Converts a string into a lower-case string, using the casing
    ' rules of the invariant culture. This is safer than using the
    ' ToLower&#40;&#41; method, because ToLower&#40;&#41; uses the casing rules
    ' of the current thread's locale. In some locales, changing 
    ' the case of a character can change its meaning. For instance,
    ' in the Turkish locale, changing 
    ' the case of the character "I" does not make it lower-case "i",
    ' because Turkish has two versions of the letter "i".
    ''' <summary>
    ''' Converts a string into a lower-case string using the casing rules of the
    ''' invariant culture. 
    ''' </summary>
    ''' <param name="s">The string to convert.</param>
    ''' <returns> If s is a null string, then an empty string is returned. Otherwise, s is
    ''' returned with all its characters in lower-case.</returns>
    ''' <remarks> This should be used in place of ToLower&#40;&#41; in situations
    ''' when the current thread's locale should not affect the string being converted,
    ''' such as when dealing with entities that are language-independent (e.g.
    ''' converting XML elements to lower-case).</remarks>
    Public Function InvariantLCase(ByVal s As String) As String

        If IsNothing(s) Then
            s = String.Empty
        End If

        Return s.ToLower(CultureInfo.InvariantCulture)

    End Function

    ''' <summary>
    ''' Converts a character into a lower-case character using the casing rules of the
    ''' invariant culture. 
    ''' </summary>
    ''' <param name="c">The character to convert.</param>
    ''' <returns> c is returned in lower-case representation using invariant culture
    ''' casing rules.</returns>
    ''' <remarks> This should be used in place of Char&#46;ToLower&#40;&#41; in situations
    ''' when the current thread's locale should not affect the character being converted,
    ''' such as when dealing with entities that are language-independent (e.g.
    ''' converting XML elements to lower-case).</remarks>
    Public Function InvariantLCase(ByVal c As Char) As Char
        Return Char.ToLower(c, CultureInfo.InvariantCulture)
    End Function
    '============================================================
    '       Function InvariantUCase (String Version)
    '============================================================
    ' Converts a string into a upper-case string, using the casing
    ' rules of the invariant culture. This is safer than using the
    ' ToUpper&#40;&#41; method, because ToUpper&#40;&#41; uses the casing rules
    ' of the current thread's locale. In some locales, changing 
    ' the case of a character can change its meaning. For instance,
    ' in the Turkish locale, changing 
    ' the case of the character "i" does not make it upper-case "I",
    ' because Turkish has two versions of the letter "i".
    ''' <summary>
    ''' Converts a string into a upper-case string using the casing rules of the
    ''' invariant culture. 
    ''' </summary>
    ''' <param name="s">The string to convert.</param>
    ''' <returns> If s is a null string, then an empty string is returned. Otherwise, s is
    ''' returned with all its characters in upper-case.</returns>
    ''' <remarks> This should be used in place of ToUpper&#40;&#41; in situations
    ''' when the current thread's locale should not affect the string being converted,
    ''' such as when dealing with entities that are language-independent.</remarks>
    Public Function InvariantUCase(ByVal s As String) As String

        If IsNothing(s) Then
            s = String.Empty
        End If

        Return s.ToUpper(CultureInfo.InvariantCulture)

    End Function
    '============================================================
    '       Function InvariantUCase (Character Version)
    '============================================================
    ''' <summary>
    ''' Converts a character into a upper-case character using the casing rules of the
    ''' invariant culture. 
    ''' </summary>
    ''' <param name="c">The character to convert.</param>
    ''' <returns> c is returned in upper-case representation using invariant culture
    ''' casing rules.</returns>
    ''' <remarks> This should be used in place of Char&#46;ToUpper&#40;&#41; in situations
    ''' when the current thread's locale should not affect the character being converted,
    ''' such as when dealing with entities that are language-independent.</remarks>
    Public Function InvariantUCase(ByVal c As Char) As Char
        Return Char.ToUpper(c, CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' Compare whether two strings are equal using the invariant culture
    ''' </summary>
    ''' <param name="s">The first string to compare.</param>
    ''' <param name="s2">The second string to compare.</param>
    ''' <param name="bIgnoreCase">Determines whether the compare
    ''' is case-sensitive.</param>
    ''' <returns>
    ''' Values are: True if the two strings are equal, false otherwise.
    ''' </returns>
    ''' <remarks>This should be used in place of String.Equals() when
    ''' the current thread's locale should not affect the case
    ''' sensitivity of the comparison.</remarks>
    Public Function InvariantEquals( _
            ByVal s As String, _
            ByVal s2 As String, _
            ByVal bIgnoreCase As Boolean) As Boolean

        If IsNothing(s) AndAlso IsNothing(s2) Then
            Return True
        ElseIf IsNothing(s) OrElse IsNothing(s2) Then
            Return False
        End If

        ' Strings of different length are unequal even when a culture-aware comparison might treat
        ' them as equal.
        If s.Length <> s2.Length Then
            Return False
        End If

        Return ( _
            String.Compare _
                (s, s2, bIgnoreCase, CultureInfo.InvariantCulture) _
            = 0)

    End Function

    ''' <summary>
    ''' Determines whether the beginning of this string instance matches the specified
    ''' string using the invariant culture.
    ''' </summary>
    ''' <param name="s">The string to test against.</param>
    ''' <param name="prefix">The string to compare with s.</param>
    ''' <param name="bIgnoreCase">Determines whether the match
    ''' is case-sensitive.</param>
    ''' <returns>
    ''' Value is true if prefix matches the beginning of s; otherwise, false.
    ''' </returns>
    ''' <remarks>This method compares s with prefix and returns an indication 
    ''' of whether s begins with prefix.</remarks>
    Public Function InvariantStartsWith( _
            ByVal s As String, _
            ByVal prefix As String, _
            ByVal bIgnoreCase As Boolean) As Boolean

        If IsNothing(s) Then
            Return False
        End If

        ' A Nothing prefix throws, while a Nothing s only returns False. An empty prefix always
        ' matches.
        If IsNothing(prefix) Then
            Throw New ArgumentNullException("prefix")

        End If

        ' This check keeps the Compare call below within the bounds of s.
        If s.Length < prefix.Length Then
            Return False
        End If

        Return ( _
            String.Compare _
                (s, 0, prefix, 0, prefix.Length, bIgnoreCase, CultureInfo.InvariantCulture) _
            = 0)

    End Function

    ''' <summary>
    ''' Determines whether the beginning of this string instance matches
    ''' any of the specified strings.
    ''' </summary>
    ''' <param name="s">This string instance.</param>
    ''' <param name="substrings">An array of strings to compare with s.</param>
    ''' <returns>
    ''' Value is true if s starts with one of the values in substrings; otherwise, 
    ''' false.
    ''' </returns>
    ''' <remarks>This method compares s with substrings and returns an indication of 
    ''' whether s begins with any of the values in substrings.</remarks>
    Public Function StartsWithAny( _
            ByVal s As String, _
            ByVal ParamArray substrings() As String) As Boolean
        If IsNothing(s) Then
            Throw New ArgumentNullException("s")
        End If
        For Each substring As String In substrings
            ' String.StartsWith(String) compares with the current culture, unlike
            ' InvariantStartsWith. An empty array returns False, an empty element always matches,
            ' and a Nothing element throws.
            If s.StartsWith(substring) Then
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Determines whether the end of this string instance matches
    ''' any of the specified strings.
    ''' </summary>
    ''' <param name="s">This string instance.</param>
    ''' <param name="substrings">An array of strings to compare with s.</param>
    ''' <returns>
    ''' Value is true if s ends with one of the values in substrings; otherwise, 
    ''' false.
    ''' </returns>
    ''' <remarks>This method compares s with substrings and returns an indication
    ''' of whether s ends with one of the values in substrings.</remarks>
    Public Function EndsWithAny( _
            ByVal s As String, _
            ByVal ParamArray substrings() As String) As Boolean
        If IsNothing(s) Then
            Throw New ArgumentNullException("s")
        End If
        For Each substring As String In substrings
            ' EndsWith(String) also uses the current culture, with the same rules for empty and
            ' Nothing elements.
            If s.EndsWith(substring) Then
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Counts the occurences of a given character in the range of 
    ''' characters ending at designated count.
    ''' </summary>
    ''' <param name="source">String to examine for character occurences.</param>
    ''' <param name="c">The character to count.</param>
    ''' <param name="startIndex">The position to start the count.</param>
    ''' <param name="count">The number of characters to search.</param>
    ''' <returns>The number of occurences or 0 if none found.</returns>
    ''' <remarks></remarks>
    Public Function GetCharCount( _
            ByVal source As String, _
            ByVal c As Char, _
            ByVal startIndex As Integer, _
            ByVal count As Integer) As Integer

        If IsNothing(source) Then Throw New ArgumentNullException("source")
        If startIndex < 0 Then _
            Throw New ArgumentOutOfRangeException( _
                Nothing, _
                RU.GetErrMsg(RU.ErrRes.MustBeNonNegative). _
                    Replace("{Parameter}", "Start Index"). _
                    Replace("{Value}", startIndex.ToString()))
        If count < 1 Then _
            Throw New ArgumentOutOfRangeException( _
                Nothing, _
                RU.GetErrMsg(RU.ErrRes.MustBePositive). _
                    Replace("{Parameter}", "Count"). _
                    Replace("{Value}", count.ToString()))

        Dim charCount As Integer = 0
        Dim indx As Integer
        Dim lastIndx As Integer

        ' lastIndx is the last position counted. Example: ",a,b," from 0 with count 5 gives
        ' lastIndx 4. Hits at 0 and 2 are counted in the loop, and the hit at 4 ends it.
        lastIndx = startIndex + count - 1
        indx = source.IndexOf(c, startIndex, count, StringComparison.InvariantCulture)
        Do While (indx >= 0) AndAlso (indx < lastIndx)
            charCount += 1
            indx = source.IndexOf(c, indx + 1, lastIndx - indx, StringComparison.InvariantCulture)
        Loop
        ' The loop stops when a hit lands on lastIndx, so that final hit is counted here.
        If indx = lastIndx Then charCount += 1
        Return charCount

    End Function
#End Region


#Region "String Parsing Functions"

    ''' <summary>
    ''' Retrieves the index of the first digit in a string.
    ''' </summary>
    ''' <param name="s">The string to search.</param>
    ''' <returns>A zero-based index of the first digit found, else -1 if no digit is
    ''' found</returns>
    ''' <remarks></remarks>
    Public Function IndexOfDigit(ByVal s As String) As Integer
        ' s must not be Nothing. An empty string gives -1.
        Return IndexOfDigit(s, 0, s.Length)
    End Function

    ''' <summary>
    ''' Retrieves the index of the first digit in a string within the designated range.
    ''' </summary>
    ''' <param name="s">The string to search.</param>
    ''' <param name="startIndex">The starting position of the range to search.</param>
    ''' <param name="count">The number of characters to search.</param>
    ''' <returns>An index between startIndex and the last character searched of the
    ''' first digit found, 
    ''' else -1 if no digit is found</returns>
    ''' <remarks></remarks>
    Public Function IndexOfDigit( _
            ByVal s As String, _
            ByVal startIndex As Integer, _
            ByVal count As Integer) As Integer

        Dim c As Char
        Dim i, lastIndx As Integer


        lastIndx = startIndex + count - 1
        ' The range is not checked. Positions beyond s make Chars throw, and a count of 0 returns
        ' -1.
        For i = startIndex To lastIndx
            c = s.Chars(i)
            ' Char.IsDigit also accepts non-ASCII decimal digits, such as Arabic-Indic ones.
            If Char.IsDigit(c) Then
                Return i
            End If

        Next i

        Return -1

    End Function

#End Region


#Region "String Formatting And Parsing Functions"


    ''' <summary>
    ''' Formats an input money string according to the format string. 
    ''' </summary>
    ''' <param name="value">The input money string.</param>
    ''' <param name="format">
    ''' The format string follws the ".Net" guidelines of standard and custom money formatting.
    ''' For details, please refer to the official .Net manual on string formating.
    ''' </param>
    ''' <returns> The formatted money string</returns>
    ''' <remarks>
    ''' If the format string is Nothing or "", then the
    ''' value string itself will be returned.
    ''' </remarks>
    Public Function FormatMoney(ByVal value As String, ByVal format As String) As String
        ' This follows FormatDecimal's rules, including Nothing for blank input.
        Return (FormatDecimal(value, format))
    End Function

    ''' <summary>
    ''' Formats an input integer string according to the format string.
    ''' </summary>
    ''' <param name="value">The input integer string.</param>
    ''' <param name="format">
    ''' The format string follws the ".Net" guidelines of standard and custom integer formatting.
    ''' For details, please refer to the official .Net manual on string formating.
    ''' </param>
    ''' <returns> The formatted integer string</returns>
    ''' <remarks>
    ''' If the format string is Nothing or "" then the
    ''' value string itself will be returned.
    ''' </remarks>
    Public Function FormatInteger(ByVal value As String, ByVal format As String) As String


        ' Blank input returns Nothing. A blank format returns value untrimmed.
        If value Is Nothing OrElse value.Trim = "" Then
            Return (Nothing)
        End If

        If format Is Nothing OrElse format.Trim = "" Then
            Return (value)
        End If

        ' CType parses with the current culture and throws InvalidCastException on text that is
        ' not numeric. The same holds for Decimal, Date and Double below.
        Return (CType(value, Long).ToString(format))

    End Function

    ''' <summary>
    ''' Formats an input decimal string according to the format string.
    ''' </summary>
    ''' <param name="value">The input decimal string.</param>
    ''' <param name="format">The format string follws the ".Net" guidelines of standard
    ''' and custom decimal formatting.
    ''' For details, please refer to the official .Net manual on string formating.
    ''' </param>
    ''' <returns>The formatted decimal string</returns>
    ''' <remarks>If the format string is Nothing or "" then the
    ''' value string itself will be returned.
    ''' </remarks>
    Public Function FormatDecimal(ByVal value As String, ByVal format As String) As String

        If value Is Nothing OrElse value.Trim = "" Then
            Return (Nothing)
        End If

        If format Is Nothing OrElse format.Trim = "" Then
            Return (value)
        End If

        Return (CType(value, Decimal).ToString(format))

    End Function

    ''' <summary>
    ''' Formats an input date string according to the format string.
    ''' </summary>
    ''' <param name="value">The input date string.</param>
    ''' <param name="format">The format string follws the ".Net" guidelines of standard
    ''' and custom date formatting.
    ''' For details, please refer to the official .Net manual on string formating.
    ''' </param>
    ''' <returns>The formatted date string</returns>
    ''' <remarks>If the format string is Nothing or "" then the
    ''' value string itself will be returned.
    ''' </remarks>
    Public Function FormatDate(ByVal value As String, ByVal format As String) As String

        If value Is Nothing OrElse value.Trim = "" Then
            Return (Nothing)
        End If

        If format Is Nothing OrElse format.Trim = "" Then
            Return (value)
        End If

        ' The date text is read with the current culture's date order.
        Return (CType(value, Date).ToString(format))

    End Function

    ''' <summary>
    ''' Formats an input double string according to the format string.
    ''' </summary>
    ''' <param name="value">The input double string.</param>
    ''' <param name="format">The format string follws the ".Net" guidelines of standard
    ''' and custom double formatting.
    ''' For details, please refer to the official .Net manual on string formating.
    ''' </param>
    ''' <returns>The formatted double string</returns>
    ''' <remarks>If the format string is Nothing or "" then the
    ''' value string itself will be returned.
    ''' </remarks>
    Public Function FormatDouble(ByVal value As String, ByVal format As String) As String

        If value Is Nothing OrElse value.Trim = "" Then
            Return (Nothing)
        End If

        If format Is Nothing OrElse format.Trim = "" Then
            Return (value)
        End If

        Return (CType(value, Double).ToString(format))

    End Function

    ''' <summary>
    ''' Parses an input money string according to the format string.
    ''' </summary>
    ''' <param name="value">The input money string.</param>
    ''' <param name="format">The format string follws the ".Net" guidelines of standard and
    ''' custom money formatting.
    ''' For details, please refer to the official .Net manual on string formating.
    ''' </param>
    ''' <returns> The parsed money value in decimal type</returns>
    ''' <remarks>If the format string is Nothing or "",
    ''' then the default decimal parsing will be used.
    ''' </remarks>
    Public Function ParseMoney(ByVal value As String, ByVal format As String) As Decimal
        Return (ParseDecimal(value, format))
    End Function


#Region "Integer ParseInteger methods"
    ''' <summary>
    ''' Parses an input integer object according to standard .NET number formatting 
    ''' conventions (in this case, we don't format numbers
    ''' according to layout format).
    ''' </summary>
    ''' <param name="value">The input integer object</param>
    ''' <returns>The parsed integer value in long integer type</returns>
    ''' <remarks></remarks>
    Public Function ParseInteger(ByVal value As Object) As Long
        Return ParseInteger(value, Nothing)
    End Function

    ''' <summary>
    ''' Parses an input integer object according to standard .NET number formatting 
    ''' conventions (in this case, we don't format numbers
    ''' according to layout format).  If a passed in string has percent (%) characters,
    ''' these will be considered formatting characters and the function will return
    ''' the value divided by 100.
    ''' </summary>
    ''' <param name="value">The input integer object</param>
    ''' <param name="format">
    ''' The format string follows the ".Net" guidelines of standard and custom number formatting. For details, please refer to the official .Net manual on string formating.
    ''' </param>
    ''' <returns>The parsed integer value in long integer type</returns>
    ''' <remarks>If the format string is Nothing or "", then the number
    ''' will be parsed according to standard .NET number formatting 
    ''' conventions (in this case, we don't format numbers
    ''' according to layout format).  If the value to be parsed is already an integer
    ''' type, we just convert it to a Long and return it.</remarks>
    Public Function ParseInteger(ByVal value As Object, ByVal format As String) As Long
        ' value must not be Nothing, since GetType is called on it.
        If value.GetType Is GetType(String) Then
            Return ParseInteger(CType(value, String), format)
        Else
            ' A non-string value is converted to Long. It must fit the Int64 range, and
            ' fractional values round to even.
            Return CType(value, Long)
        End If
    End Function

    ''' <summary>
    ''' Parses an input integer string according to
    ''' standard .NET number formatting conventions
    ''' (in this case, we don't format numbers
    ''' according to layout format).
    ''' </summary>
    ''' <param name="value">The input integer object</param>
    ''' <returns>The parsed integer value in long integer type</returns>
    ''' <remarks></remarks>
    Public Function ParseInteger(ByVal value As String) As Long
        Return ParseInteger(value, Nothing)
    End Function

    ''' <summary>
    ''' Parses an input integer string according to
    ''' standard .NET number formatting conventions
    ''' (in this case, we don't 
    ''' format numbers according to layout format).  
    ''' </summary>
    ''' <param name="value">The input integer object</param>
    ''' <param name="format">
    ''' The format string follows the ".Net" guidelines of standard and custom number formatting. For details, please refer to the official .Net manual on string formating.
    ''' </param>
    ''' <returns>The parsed integer value in long integer type</returns>
    ''' <remarks>If the format string is Nothing or "", then the number
    ''' will be parsed according to standard .NET number formatting 
    ''' conventions (in this case, we don't format numbers
    ''' according to layout format).</remarks>
    Public Function ParseInteger(ByVal value As String, ByVal format As String) As Long

        Dim decimalValue As Decimal

        If value Is Nothing OrElse value.Trim = "" Then
            ' Returning Nothing from a Long function yields 0, so a blank value and "0" give the
            ' same result.
            Return (Nothing)
        End If

        value = value.Trim

        decimalValue = ParseDecimal(value, format)

        ' Decimal.Round rounds midpoints to even: "2.5" gives 2, "3.5" gives 4 and "-2.5" gives
        ' -2. Values outside the Long range throw OverflowException.
        Return (Decimal.ToInt64(Decimal.Round(decimalValue, 0)))

    End Function
#End Region

#Region "Decimal ParseDecimal methods"

    ''' <summary>
    ''' Parses an input decimal object according to standard .NET number formatting 
    ''' conventions (in this case, we don't format numbers
    ''' according to layout format).
    ''' </summary>
    ''' <param name="value">The input Decimal object</param>
    ''' <returns>The parsed Decimal value in Decimal type</returns>
    ''' <remarks></remarks>
    Public Function ParseDecimal(ByVal value As Object) As Decimal
        Return ParseDecimal(value, Nothing)
    End Function

    ''' <summary>
    ''' Parses an input decimal object according to standard .NET number formatting 
    ''' conventions (in this case, we don't format numbers
    ''' according to layout format).  If a passed in string has percent (%) characters,
    ''' these will be considered formatting characters and the function will return
    ''' the value divided by 100.
    ''' </summary>
    ''' <param name="value">The input decimal object</param>
    ''' <param name="format">
    ''' The format string follows the ".Net" guidelines of standard and custom number formatting. For details, please refer to the official .Net manual on string formating.
    ''' </param>
    ''' <returns>The parsed decimal value in Decimal type</returns>
    ''' <remarks>If the format string is Nothing or "", then the number
    ''' will be parsed according to standard .NET number formatting 
    ''' conventions (in this case, we don't format numbers
    ''' according to layout format).  If the value to be parsed is already a decimal
    ''' type, we just convert it to a Decimal and return it.</remarks>
    Public Function ParseDecimal(ByVal value As Object, ByVal format As String) As Decimal
        If value.GetType Is GetType(String) Then
            Return ParseDecimal(CType(value, String), format)
        Else
            Return CType(value, Decimal)
        End If
    End Function

    ''' <summary>
    ''' Parses an input decimal string according to
    ''' standard .NET number formatting conventions
    ''' (in this case, we don't format numbers
    ''' according to layout format).
    ''' </summary>
    ''' <param name="value">The input decimal object</param>
    ''' <returns>The parsed decimal value in Decimal type</returns>
    ''' <remarks></remarks>
    Public Function ParseDecimal(ByVal value As String) As Decimal
        Return ParseDecimal(value, Nothing)
    End Function

    ''' <summary>
    ''' Parses an input decimal string positive or negative decimal value 
    ''' and currency format according to
    ''' standard .NET number formatting conventions
    ''' including the percent symbol (%), plus (+), minus (-), 
    ''' currency 
    ''' sign and 
    ''' parentheses indicating negative values 
    ''' (in this case, we don't
    ''' format numbers according to layout format).  For percent, the value,
    ''' before being converted to double, will be
    ''' divided by 100 ("25.5%" yields "0.255").
    ''' </summary>
    ''' <param name="value">The input decimal object formated as positive or
    ''' negative value and any valid currency sign, separator, plus or minus sign and
    ''' percent.</param>
    ''' <param name="format">
    ''' The value being passed in to initialize which format is used, the representation
    ''' returned is the LDML definition in <see cref="Data.NumberParser"/> and 
    ''' CLDR site for cultures and locales.  The value is passed directly into the 
    ''' <see cref="Data.NumberParser.ParseDecimal(string,string)"/> method via:
    ''' BaseClasses.Data.NumberParser.ParseDecimal(value, format).
    ''' </param>
    ''' <returns>Returns a parsed decimal value, no checking is done to see if the
    ''' input value is valid for the given format.</returns>
    ''' <remarks>
    ''' If the format string is Nothing or "", then the number
    ''' will be parsed according to standard .NET number formatting 
    ''' conventions allowing any number style.</remarks>
    Public Function ParseDecimal(ByVal value As String, ByVal format As String) As Decimal

        ' If the input value is nothing or empty string then just return nothing.
        If value Is Nothing OrElse value.Trim = "" Then
            ' Nothing converts to 0D here, so blank input parses as zero.
            Return Nothing

            ' If it's not required value and not Nothing or empty string then remove
            '   any spaces before or after the value.
        Else
            value = value.Trim
        End If

        ' Now do the conversion.

        ' If format is nothing or empty string then use the default percent or 
        '   non percent parsing.
        If format Is Nothing OrElse format.Trim = "" Then
            ' Only a "%" after the first character selects percent parsing. For example "12%" is
            ' passed on with format "P".
            If value.IndexOf("%"c) > 0 Then
                Return (BaseClasses.Data.NumberParser.ParseDecimal(value, "P"))
            Else
                ' NumberStyles.Any with the current culture accepts currency symbols, thousands
                ' separators, exponents and parentheses. Under en-US, "(1,234.50)" gives -1234.50.
                Return (Decimal.Parse(value, NumberStyles.Any))
            End If
        Else
            Return (BaseClasses.Data.NumberParser.ParseDecimal(value, format))
        End If

    End Function
#End Region

#Region "Double ParseDouble Methods"
    ''' <summary>
    ''' Parses an input Double object according to standard .NET number formatting 
    ''' conventions (in this case, we don't format numbers
    ''' according to layout format).
    ''' </summary>
    ''' <param name="value">The input Double object</param>
    ''' <returns>The parsed Double value in Double type</returns>
    ''' <remarks></remarks>
    Public Function ParseDouble(ByVal value As Object) As Double
        ' Strings are parsed as Double; other values go through Decimal as in the two-argument
        ' overload.
        Return ParseDouble(value, Nothing)
    End Function

    ''' <summary>
    ''' Parses an input Double object according to standard .NET number formatting 
    ''' conventions (in this case, we don't format numbers
    ''' according to layout format).  If a passed in string has percent (%) characters,
    ''' these will be considered formatting characters and the function will return
    ''' the value divided by 100.
    ''' </summary>
    ''' <param name="value">The input Double object</param>
    ''' <param name="format">
    ''' The format string follows the ".Net" guidelines of standard and custom number formatting. For details, please refer to the official .Net manual on string formating.
    ''' </param>
    ''' <returns>The parsed Double value in Double type</returns>
    ''' <remarks>If the format string is Nothing or "", then the number
    ''' will be parsed according to standard .NET number formatting 
    ''' conventions (in this case, we don't format numbers
    ''' according to layout format).  If the value to be parsed is not a string,
    ''' we convert it to a Decimal and then to a Double and return it.</remarks>
    Public Function ParseDouble(ByVal value As Object, ByVal format As String) As Double
        If value.GetType Is GetType(String) Then
            Return ParseDouble(CType(value, String), format)
        Else
            ' Non-string values also pass through Decimal first, so NaN, infinities and very large
            ' doubles throw.
            Return CType(CType(value, Decimal), Double)
        End If
    End Function

    ''' <summary>
    ''' Parses an input Double string according to
    ''' standard .NET number formatting conventions
    ''' (in this case, we don't format numbers
    ''' according to layout format).
    ''' </summary>
    ''' <param name="value">The input Double object</param>
    ''' <returns>The parsed Double value in Double type</returns>
    ''' <remarks></remarks>
    Public Function ParseDouble(ByVal value As String) As Double
        Return ParseDouble(value, Nothing)
    End Function

    ''' <summary>
    ''' Parses an input Double string positive or negative decimal value 
    ''' and currency format according to
    ''' standard .NET number formatting conventions
    ''' including the percent symbol (%), plus (+), minus (-), 
    ''' currency 
    ''' sign and 
    ''' parentheses indicating negative values 
    ''' (in this case, we don't
    ''' format numbers according to layout format).  For percent, the value,
    ''' before being converted to double, will be
    ''' divided by 100 ("25.5%" yields "0.255").
    ''' </summary>
    ''' <param name="value">The input Double object formated as positive or
    ''' negative value and any valid currency sign, separator, plus or minus sign and
    ''' percent.</param>
    ''' <param name="format">
    ''' The value being passed in to initialize which format is used, the representation
    ''' returned is the LDML definition in <see cref="Data.NumberParser"/> and 
    ''' CLDR site for cultures and locales.  The value is passed directly into the 
    ''' <see cref="Data.NumberParser.ParseDouble(string,string)"/> method via:
    ''' BaseClasses.Data.NumberParser.ParseDouble(value, format).
    ''' </param>
    ''' <returns>Returns a parsed Double value, no checking is done to see if the
    ''' input value is valid for the given format.</returns>
    ''' <remarks>If the format string is Nothing or "", then the number
    ''' will be parsed according to standard .NET number formatting 
    ''' conventions allowing any number style.</remarks>
    Public Function ParseDouble(ByVal value As String, ByVal format As String) As Double

        ' If the input value is nothing or empty string than just return zero.
        If value Is Nothing OrElse value.Trim = "" Then

            ' Blank input returns 0, the same as ParseDecimal.
            Return 0
            ' If it's not required value and not nothing or empty string then remove
            '   any spaces before or after the value.
        Else
            value = value.Trim
        End If

        ' Now do the conversion.

        '   If format is nothing or empty string uses the default percent or 
        '   non percent parsing.
        If format Is Nothing OrElse format.Trim = "" Then
            ' As in ParseDecimal, a leading "%" does not select percent parsing.
            If value.IndexOf("%"c) > 0 Then
                Return (CType(BaseClasses.Data.NumberParser.ParseDouble(value, "P"), Double))
            Else
                Return (CType( _
                    Double.Parse( _
                        value, NumberStyles.Any), Double))
            End If

            ' If the format is not nothing or empty string use the format to parse 
            '   the value if possible.
        Else
            Return ( _
                CType( _
                BaseClasses.Data.NumberParser.ParseDouble(value, format), Double)
                )
        End If

    End Function
#End Region

#End Region



    ''' <summary>
    ''' Returns a display string that when included in the HTML body of 
    ''' a page, results in the same format as the original string.  The 
    ''' purpose of this method is to replace line breaks and tabs
    ''' with the HTML equivalent so that they
    ''' will appear in the browser with the same formatting.
    ''' </summary>
    ''' <param name="stringToEncode">The string to format for HTML display</param>
    ''' <returns>The original string with special characters replaced by their
    ''' HTML equivalents.</returns>
    ''' <remarks></remarks>
    Public Function EncodeStringForHtmlDisplay(ByVal stringToEncode As String) As String
        If IsNothing(stringToEncode) Then
            Return stringToEncode
        End If
        Dim displayString As New StringBuilder(stringToEncode)
        ' CrLf is replaced first so a Windows line break becomes one "<br>", not two.
        displayString.Replace(ControlChars.CrLf, "<br>")
        displayString.Replace(Chr(13), "<br>")
        displayString.Replace(Chr(10), "<br>")
        ' A tab becomes four non-breaking spaces.
        displayString.Replace(Chr(9), "&nbsp;&nbsp;&nbsp;&nbsp;")
        Return displayString.ToString

    End Function


    ''' <summary>
    ''' Searches if an ArrayList contains the string. The search is case insensitive.
    ''' </summary>
    ''' <param name="collection">The collection to search</param>
    ''' <param name="str">The string searching for</param>
    ''' <returns>The index to the collection if found, otherwise -1</returns>
    ''' <remarks></remarks>
    Public Function ContainsInvariant(ByVal collection As ICollection, ByVal str As String) As Integer
        Dim i As Integer = -1

        If collection Is Nothing Then Return -1
        If str Is Nothing Then Return -1

        Dim collectionElement As String

        ' The index counts every element in enumeration order, and the first match wins.
        For Each o As Object In collection
            i = i + 1
            collectionElement = InvariantLCase(o.ToString())

            If collectionElement = InvariantLCase(str) Then
                Return i
            End If
        Next

        Return -1
    End Function

    ''' <summary>
    ''' Removes the spaces in a given string and returns the new string without
    ''' the spaces.
    ''' </summary>
    ''' <param name="stringToTrim">The string to trim.</param>
    ''' <returns>Returns the string without spaces.</returns>
    ''' <remarks></remarks>
    Public Function TrimSpaces(ByVal stringToTrim As String) As String
        Dim resultString As String = stringToTrim
        ' Only U+0020 is removed, and only inside strings with other content. "   " and tabs stay
        ' as they are.
        If (Not IsNothing(resultString)) AndAlso resultString.Trim() <> "" Then
            resultString = resultString.Replace(" ", "")
        End If
        Return resultString

    End Function

    ''' <summary>
    ''' This selects which end GetSubstringWithWholeWords trims. Any value other than forward or
    ''' backward takes the "both" path.
    ''' </summary>
    Public Enum Direction
        forward
        backward
        both
    End Enum

End Module
End Namespace
