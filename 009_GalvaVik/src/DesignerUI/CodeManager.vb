Imports System.Collections
Imports System.Globalization

Namespace DesignerUI
''' <summary>
''' Shared cache of code-behind parsers for the current application language. Keys are upper-cased
''' paths without the .cs or .vb extension.
''' </summary>
Friend MustInherit Class CodeManager

    'file caching mechanism -- used in design-time parsing of code behind files.
    Private Shared parserList As New Hashtable(10)

    Public Sub New()
    End Sub

    ''' <summary>
    ''' Get a parser for the Filepath.
    ''' If the parser is not available, it will return Nothing.
    ''' </summary>
    ''' <remarks>Used for reading code behind
    ''' </remarks>
    Friend Shared Function GetParsedFile(ByVal filePath As String, _
                                  Optional ByVal verifyExtension As Boolean = True) _
                                  As CodeParser

        ' The key is formed from this trimmed path with any language extension removed, so
        ' "Page" and "Page.cs" map to the same key.
        filePath = filePath.Trim().Replace(".html", "").Replace(".xml", "")

        Dim parser As CodeParser
        ' Invariant upper-casing makes lookups ignore case without depending on the current
        ' culture.
        Dim key As String = filePath.ToUpper(CultureInfo.InvariantCulture).Replace(".VB", "").Replace(".CS", "")
        parser = CType(parserList(key), CodeParser)

        If IsNothing(parser) Then

            'It's not already in the parser cache
            Select Case Designer.AppInfoSettings.Current.GetCodeLanguageFromString
                Case System.Management.CodeLanguage.CSharp
                    ' With verifyExtension False the path is parsed as given, with no extension
                    ' added and no existence check.
                    If verifyExtension Then
                        If Not filePath.EndsWith(".cs") Then
                            filePath &= ".cs"
                        End If
                        If Not System.IO.File.Exists(filePath) Then
                            ' A missing file is not cached, so a later call tries again.
                            Return Nothing
                        End If
                    End If
                    parser = New CSharpCodeParser(filePath, True)
                Case System.Management.CodeLanguage.VB
                    If verifyExtension Then
                        If Not filePath.EndsWith(".vb") Then
                            filePath &= ".vb"
                        End If
                        If Not System.IO.File.Exists(filePath) Then
                            Return Nothing
                        End If
                    End If
                    parser = New VisualBasicCodeParser(filePath, True)
            End Select
            parserList.Add(key, parser)
        Else
            ' A cached parser is refreshed in place rather than rebuilt.
            parser.RefreshIfNecessary()
        End If

        Return parser

    End Function

    ''' <summary>
    ''' Check if a given code behind file has changed.
    ''' A code behind change means though that someone has already called GetParsedFile()
    ''' on it, otherwise the parser won't be in the list and this function will behave accordingly
    ''' </summary>
    Friend Shared Function HasCodeBehindChanged(ByVal CodeBehindFilepath As String) As Boolean

        Dim contents As String
        Dim parser As CodeParser

        'is the file in the cache?
        Dim key As String = CodeBehindFilepath.ToUpper(CultureInfo.InvariantCulture)
        ' Strips the extension so the key matches the form GetParsedFile stored.
        key = key.Replace(".VB", "").Replace(".CS", "")
        parser = CType(parserList(key), CodeParser)
        ' Files that were never passed to GetParsedFile always report no change.
        If IsNothing(parser) Then
            Return False 'not in the cache
        End If

        'See if an edit was made to the code behind file
        If Not System.IO.File.Exists(CodeBehindFilepath) Then
            'File has been deleted from disk
            Return False
        End If

        contents = Designer.CommonUtils.ReadTextFile(CodeBehindFilepath)
        ' Compares whole texts, so any difference, including whitespace, counts as a change.
        Return Not (parser.Contents = contents) 'then it changed

    End Function

    ''' <summary>
    ''' Get a parser for a segment of code
    ''' </summary>
    ''' <param name="code">Code to be parsed</param>
    ''' <returns>Parser</returns>
    ''' <remarks>Used for on-the-fly reading of code behind pasted from control clipboard</remarks>
    Friend Shared Function GetParsedString(ByVal code As String) As CodeParser

        ' Nothing is returned if the language is neither C# nor VB.
        Dim parser As CodeParser = Nothing

        'Obtain the appropriate parser based on the application language
        Select Case Designer.AppInfoSettings.Current.GetCodeLanguageFromString
            Case System.Management.CodeLanguage.CSharp
                ' Not cached: each call builds a new parser.
                parser = New CSharpCodeParser(code, False)
            Case System.Management.CodeLanguage.VB
                parser = New VisualBasicCodeParser(code, False)
        End Select

        Return parser

    End Function

    ''' <summary>
    ''' Flush one parser from the parser cache
    ''' </summary>
    ''' <param name="filePath">Absolute file path for the file to be evicted</param>
    Friend Shared Sub FlushOne(ByVal filePath As String)

        ' No trimming or .html/.xml stripping is done here, so the path must already be in the
        ' form used as the cache key.
        Dim key As String = filePath.ToUpper(CultureInfo.InvariantCulture).Replace(".VB", "").Replace(".CS", "")
        parserList.Remove(key)

    End Sub

    ''' <summary>
    ''' Flush the entire cache
    ''' </summary>
    Friend Shared Sub FlushAll()
        ' The next GetParsedFile call for any file parses it from disk again.
        parserList.Clear()
    End Sub

End Class
End Namespace
