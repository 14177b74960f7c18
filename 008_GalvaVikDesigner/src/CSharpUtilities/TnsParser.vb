' Collects the net service names of an Oracle tnsnames.ora as TnsEntryType objects. Parse() finds
' the file from the environment and hands its text to Parse(text), which scans it character by
' character, counting parenthesis depth so that only top-level words before an '=' become entries
' and every description is skipped. TnsFileEntries is Nothing until a Parse call, and each call
' replaces it rather than adding to it.
Imports System.IO

Namespace Global.GalvaVik.CSharpUtilities.Oracle

    ''' <summary>One net service name of tnsnames.ora.</summary>
    Public Class TnsEntryType
        Private _alias As String

        Public Sub New(ByVal [alias] As String)
            _alias = [alias]
        End Sub

        Public ReadOnly Property [Alias]() As String
            Get
                Return _alias
            End Get
        End Property
    End Class

    ''' <summary>The entries of a tnsnames.ora file, in file order.</summary>
    Public Class TnsEntryCollectionType
        Inherits ArrayList
    End Class

    ''' <summary>
    ''' Reads the net service names of the Oracle client's tnsnames.ora: the file in TNS_ADMIN, or
    ''' in ORACLE_HOME's network/admin folder. A name is a word followed by '=' outside any
    ''' parentheses ("a, b =" names two); '#' starts a comment.
    ''' </summary>
    Public Class TnsParser
        Private _entries As TnsEntryCollectionType

        Public ReadOnly Property TnsFileEntries() As TnsEntryCollectionType
            Get
                Return _entries
            End Get
        End Property

        Public Shared Function GetTnsFilePath() As String
            Dim admin As String = Environment.GetEnvironmentVariable("TNS_ADMIN")
            If String.IsNullOrEmpty(admin) Then
                Dim home As String = Environment.GetEnvironmentVariable("ORACLE_HOME")
                ' With neither variable set the path is Nothing, which Parse() reports as a
                ' missing file.
                If String.IsNullOrEmpty(home) Then Return Nothing
                admin = Path.Combine(Path.Combine(home, "network"), "admin")
            End If
            Return Path.Combine(admin, "tnsnames.ora")
        End Function

        Public Sub Parse()
            Dim file As String = GetTnsFilePath()
            If file Is Nothing OrElse Not System.IO.File.Exists(file) Then Throw New FileNotFoundException("No tnsnames.ora found.", file)
            Parse(System.IO.File.ReadAllText(file))
        End Sub

        Public Sub Parse(ByVal text As String)
            _entries = New TnsEntryCollectionType
            Dim depth As Integer = 0
            Dim word As New System.Text.StringBuilder
            Dim names As New List(Of String)
            ' Splitting on line feeds leaves a carriage return at the end of CRLF lines; it is
            ' collected into word like other whitespace and removed by Trim.
            For Each line As String In text.Split(ControlChars.Lf)
                Dim hash As Integer = line.IndexOf("#"c)
                ' Comments are cut before parentheses are counted, so a '(' inside a comment
                ' leaves depth unchanged.
                If hash >= 0 Then line = line.Substring(0, hash)
                For Each c As Char In line
                    If c = "("c Then
                        depth += 1
                    ElseIf c = ")"c Then
                        depth -= 1
                    ElseIf depth = 0 Then
                        If c = "="c Then
                            ' With "a, b = (DESCRIPTION...)", a is added at the comma and b here,
                            ' giving two entries in file order.
                            If word.ToString().Trim() <> "" Then names.Add(word.ToString().Trim())
                            For Each name As String In names
                                _entries.Add(New TnsEntryType(name))
                            Next
                            names.Clear()
                            ' Cleared so that nothing written before this '=' joins the next name.
                            word.Length = 0
                        ElseIf c = ","c Then
                            If word.ToString().Trim() <> "" Then names.Add(word.ToString().Trim())
                            word.Length = 0
                        Else
                            word.Append(c)
                        End If
                    End If
                Next
                ' A line break at top level acts as whitespace between words, so text at the end
                ' of one line does not run into the start of the next.
                If depth = 0 Then word.Append(" "c)
            Next
        End Sub
    End Class

End Namespace
