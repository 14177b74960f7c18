' String helpers used while generating deployment code: indentation and line-break formatting,
' zero padding, character replacement, comma splitting, trimming a trailing path separator, and
' chunking long text. Every function is shared and independent, and none keeps state. SplitString
' also fills a caller-supplied list, adding one variable name for each chunk it returns.
Option Explicit On


Imports System.Text
Namespace Designer.CodeGenerator
    Friend Class DBDeploymentTools

        ''' <summary>
        ''' Indents by four spaces per tab and appends newLines CRLF pairs. For example, pFormat(2,
        ''' "x", 1) gives eight spaces, "x", then vbCrLf.
        ''' </summary>
        Friend Shared Function pFormat(ByVal tabs As Integer, ByVal line As String, ByVal newLines As Integer) As String
            Dim lineBuf As System.Text.StringBuilder = New System.Text.StringBuilder(4 * tabs + Len(line) + 2 * newLines)
            lineBuf.Append(" "c, 4 * tabs)
            lineBuf.Append(line)
            For i As Integer = 0 To newLines - 1
                lineBuf.Append(vbCrLf)
            Next
            Return lineBuf.ToString()
        End Function

        ''' <summary>
        ''' Prepends zeros until the length reaches totalSize, so ("7", 3) gives "007". Longer input
        ''' is returned unchanged.
        ''' </summary>
        Friend Shared Function lpadZeros(ByVal appendTo As String, ByVal totalSize As Integer) As String
            Dim retStr As String = appendTo
            For i As Integer = appendTo.Length To totalSize - 1
                retStr = "0" + retStr
            Next
            Return retStr
        End Function


        Friend Shared Function replaceCharByString(ByVal original As String, ByVal charToBeReplacedString As Char, ByVal newString As String) As String
            ' Nothing or empty input yields Nothing, not an empty string.
            If IsNothing(original) OrElse original.Length < 1 Then
                Return Nothing
            End If

            Dim intermediateStr As String = original
            Dim remainingQuouteIndex As Integer = intermediateStr.IndexOf(charToBeReplacedString)
            While (remainingQuouteIndex >= 0)
                If remainingQuouteIndex = intermediateStr.Length - 1 Then
                    intermediateStr = intermediateStr.Substring(0, intermediateStr.Length - 1) + newString
                ElseIf remainingQuouteIndex = 0 Then
                    intermediateStr = newString + intermediateStr.Substring(1)
                Else
                    intermediateStr = intermediateStr.Substring(0, remainingQuouteIndex) + newString + intermediateStr.Substring(remainingQuouteIndex + 1)
                End If
                ' The search resumes after the inserted text, so a replacement that contains the
                ' searched char is not rescanned. For "a'b" with ' replaced by '', the result is
                ' "a''b" and the search restarts at 1 + 2 = 3.
                remainingQuouteIndex = intermediateStr.IndexOf(charToBeReplacedString, remainingQuouteIndex + Len(newString))
            End While

            Return intermediateStr
        End Function

        Friend Shared Function parseCommaSeperated(ByVal commaSeperated As String) As String()
            ' Empty entries are kept, so "a,,b" gives three elements.
            Return commaSeperated.Split(New Char() {","c})
        End Function

        Friend Shared Function getLogDir(ByVal inputDir As String) As String
            If IsNothing(inputDir) Then Return Nothing
            Dim result As String = inputDir
            ' Only one trailing / or \ is removed, so "C:\logs\" becomes "C:\logs".
            If inputDir.EndsWith("/") Or inputDir.EndsWith("\") Then
                result = inputDir.Substring(0, inputDir.Length - 1)
            End If
            Return result
        End Function


        Friend Shared Function SplitString(ByVal inputStr As String, ByVal limit As Integer, ByVal breakOnString As String, ByVal stripTrailingString As String, ByVal variablePrefix As String, ByRef variableArray As ArrayList) As ArrayList
            Dim retList As New ArrayList

            Dim pos As Integer = 0
            Dim outputStr As String
            Dim counter As Integer = 1
            While pos < inputStr.Length()
                Dim subLength As Integer = Math.Min(limit, (inputStr.Length() - pos))
                outputStr = inputStr.Substring(pos, subLength)
                ' The final chunk is never shortened at a break.
                If ((pos + subLength) < inputStr.Length()) AndAlso (Not IsNothing(breakOnString)) Then
                    Dim lastBreakIndex As Integer = outputStr.LastIndexOf(breakOnString)
                    ' A break at index 0 is ignored, so the chunk keeps the full limit. With limit
                    ' 10 and "ab,cd,efgh,ij" breaking on ",", the chunk "ab,cd,efgh" is cut to
                    ' "ab,cd,".
                    If (lastBreakIndex > 0) Then
                        outputStr = outputStr.Substring(0, (lastBreakIndex + breakOnString.Length()))
                        subLength = outputStr.Length()
                    End If
                End If

                If Not IsNothing(stripTrailingString) AndAlso outputStr.EndsWith(stripTrailingString) Then
                    ' TrimEnd removes any trailing run of these characters. pos still advances by
                    ' subLength, so the stripped text is dropped.
                    outputStr = outputStr.TrimEnd(stripTrailingString.ToCharArray())
                End If

                retList.Add(outputStr)
                pos = pos + subLength
                ' A counter suffix is added only when the input exceeds limit. With prefix "v",
                ' 250 chars and limit 100, the names are v1, v2, v3.
                variableArray.Add(CStr(variablePrefix & IIf((inputStr.Length() > limit), CStr(counter), "")))
                counter = counter + 1
            End While

            Return retList
        End Function
    End Class
End Namespace
