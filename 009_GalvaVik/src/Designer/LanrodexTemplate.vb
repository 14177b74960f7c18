' Loads a text template with its "##" comments stripped, then fills in "${name}" placeholders from
' a LanrodexTemplateContext. Parse must run before EvaluateTemplate, because Parse creates the
' buffer that evaluation edits in place.
Option Strict Off
Option Explicit On

Imports System.Collections
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.IO

Namespace Designer

    Class LanrodexTemplate

        Private templateState As StringBuilder

        Private Shared singleBeginRegex As Regex = New Regex("\#\#")

        Friend Function EvaluateTemplate(ByVal codegenContext As LanrodexTemplateContext) As String
            Dim ctxVars As IDictionary = codegenContext.GetContextVariables()

            Dim entry As DictionaryEntry
            For Each entry In ctxVars
                Dim value As String = CStr(entry.Value)
                Dim ctxVarString As String = "${" + entry.Key + "}"
                ' Replacing edits the stored buffer itself, so a second evaluation sees text that
                ' was already substituted. For example, key "Table" with value "Orders" turns
                ' "${Table}Row" into "OrdersRow".
                templateState.Replace(ctxVarString, value)
            Next
            Return templateState.ToString()
        End Function


        Friend Function Parse(ByVal templatePath As String)
            If Not File.Exists(templatePath) Then
                Throw New ArgumentException("Template file " + templatePath + " does not exist")
            End If

            Dim filteredString As String = Me.FilterSingleLineComments(templatePath)
            templateState = New StringBuilder(filteredString)
        End Function


        Private Function FilterSingleLineComments(ByVal templatePath As String) As String
            Dim templateReader As StreamReader = File.OpenText(templatePath)
            Dim ifCondition As String = ""
            Dim whileCondition As String = ""
            Dim singleLineComments As StringBuilder = New StringBuilder(2048)

            While templateReader.Peek() <> -1
                singleLineComments.Append(Me.RestOfSingleLineComment(templateReader.ReadLine()))
            End While

            templateReader.Close()

            Return singleLineComments.ToString()
        End Function

        Private Function RestOfSingleLineComment(ByVal line As String) As String

            ' "##" starts a comment that runs to the end of the line, so "abc ## note" keeps "abc
            ' " plus CRLF. A line with only whitespace before "##" is dropped along with its line
            ' break. A line without "##" is kept whole, and every kept line ends in CRLF whatever
            ' line endings the file used.
            Dim textSegments As String() = singleBeginRegex.Split(line)

            If textSegments.Length = 1 Then
                'did not match
                Return line + vbCrLf
            End If

            Dim startOfLine As String = textSegments(0).Trim()

            If startOfLine.Length = 0 Then
                Return ""
            End If
            Return textSegments(0) + vbCrLf
        End Function

    End Class

End Namespace
