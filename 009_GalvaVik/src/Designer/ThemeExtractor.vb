' Copies each available theme's files from the ExtractorThemes folder into that theme's Design
' Themes folder, and rewrites files that hold SpecificContent blocks. Extract() moves the current
' directory to the code path's Main\bin and loops over the themes. The per-theme Extract then
' copies newer files; for tagged files, ReplaceProjectTemplateContent keeps or drops each block
' according to the include and exclude theme lists checked by IsRequirementPassed.
Imports System.IO

Namespace Designer
Class ThemeExtractor

    Private Shared _openTag As String = "<SpecificContent "
    Private Shared _closeTag As String = "</SpecificContent>"

    Friend Shared Sub Extract()
        Dim source As String = SharedUtils.GetCodePath
        Dim themes As ThemeProperties() = SharedUtils.GetAvailableThemes(Nothing, False, Nothing)
        Dim liveDir As String = System.Environment.CurrentDirectory
        Dim destPath As String = source & "\Main\bin"
        ' The per-theme Extract resolves ..\..\ paths against the current directory, so from
        ' C:\Src\Main\bin it reaches C:\Src\ExtractorThemes. The change affects the whole process.
        If liveDir <> destPath Then
            System.Environment.CurrentDirectory = destPath
        End If
        For Each theme As ThemeProperties In themes
            Extract(theme.ThemeName)
        Next
    End Sub

    Private Shared Sub Extract(ByVal themeName As String)
        Dim rootDir As New DirectoryInfo("..\..\ExtractorThemes")
        Dim themeDir As New DirectoryInfo("..\..\Design Themes\" & themeName)

        'Copy files from the extractor themes folder to the design theme folder
        Dim files As String() = Directory.GetFiles(rootDir.FullName, "*.*", SearchOption.AllDirectories)
        Dim filesDic As New System.Collections.Generic.Dictionary(Of String, String)
        For Each filePath As String In files
            ' The destination is the source path with the ExtractorThemes root replaced by the
            ' theme folder, so the subfolder structure is kept; Replace is case-sensitive.
            filesDic.Add(filePath, filePath.Replace(rootDir.FullName, themeDir.FullName))
        Next

        Dim filesDicEnumerator As System.Collections.IDictionaryEnumerator
        filesDicEnumerator = filesDic.GetEnumerator

        While filesDicEnumerator.MoveNext
            Dim source As String = filesDicEnumerator.Key().ToString
            Dim destination As String = filesDicEnumerator.Value().ToString
            ' Skips .scc files, then copies only when the destination is missing or older.
            ' CompareTo returns 1 only when the source was written later, so equal times do not
            ' copy.
            If source.EndsWith(".scc") = False Then
                If System.IO.File.Exists(source) Then
                    'Get the last write times of the files.
                    Dim sourceInfo As New System.IO.FileInfo(source)
                    Dim sourceOutOfDate As Boolean = False
                    Dim destinationInfo As System.IO.FileInfo = New System.IO.FileInfo(destination)
                    If destinationInfo.Exists = False Then
                        sourceOutOfDate = True
                    Else
                        Dim compareResult As Integer = sourceInfo.LastWriteTime.CompareTo(destinationInfo.LastWriteTime)
                        If compareResult >= 1 Then
                            sourceOutOfDate = True
                        End If
                    End If

                    'Check file time
                    If sourceOutOfDate Then
                        Dim sourceContent As String = SharedUtils.GetFileContent(source)
                        'Check file attributes
                        If BaseClasses.Utils.FileUtils.IsFileHasAttributes(destination, System.IO.FileAttributes.ReadOnly) Then
                            ' Clearing read-only first lets the write or File.Copy below overwrite
                            ' the file.
                            BaseClasses.Utils.FileUtils.SetFileReadOnly(destination, False)
                        End If

                        ' Only files with both markers are rewritten for the theme and saved as
                        ' UTF-8; other files are copied unchanged after the destination folder is
                        ' created.
                        If sourceContent.Contains(_openTag) AndAlso sourceContent.Contains(_closeTag) Then
                            sourceContent = ReplaceProjectTemplateContent(sourceContent, themeName)
                            SharedUtils.WriteTextFile(destination, sourceContent, False, True, "UTF8")
                        Else
                            If destinationInfo.Directory.Exists = False Then destinationInfo.Directory.Create()
                            File.Copy(source, destination, True)
                        End If

                    End If
                End If
            End If
        End While
    End Sub

    ''' <summary>
    ''' Walks up one folder of startFolder for each leading ..\ on subFolder. For example, C:\A\B\
    ''' with ..\C trims to C:\A\B, drops B, and returns C:\A\C.
    ''' </summary>
    Private Shared Function GetRelativePath(ByVal startFolder As String, ByVal subFolder As String) As String
        While subFolder.StartsWith("..\")
            startFolder = startFolder.Trim("\"c)
            startFolder = startFolder.Substring(0, startFolder.LastIndexOf("\"))
            subFolder = subFolder.Substring(3)
        End While
        Dim relativeFullPath As String = startFolder.TrimEnd("\"c) & "\" & subFolder
        Return relativeFullPath
    End Function

    Private Shared Function IsRequirementPassed(ByVal currentTheme As String, ByVal include As String, ByVal exclude As String) As Boolean
        If include = "" AndAlso exclude = "" Then Return True
        Dim themeFamily As String = SharedUtils.GetThemeFamily(currentTheme)
        ' A list naming the family Modern or Classic is rewritten to the current theme's own name,
        ' so a family entry matches every theme in that family. For example, for a Modern-family
        ' theme Ocean, Modern/Dark becomes Ocean/Dark.
        If themeFamily = "Modern" Then
            include = include.Replace("Modern", currentTheme)
            exclude = exclude.Replace("Modern", currentTheme)
        End If
        If themeFamily = "Classic" Then
            include = include.Replace("Classic", currentTheme)
            exclude = exclude.Replace("Classic", currentTheme)
        End If
        Dim includeThemeArray() As String = include.Split(New Char() {"/"c}, StringSplitOptions.RemoveEmptyEntries)
        Dim excludeThemeArray() As String = exclude.Split(New Char() {"/"c}, StringSplitOptions.RemoveEmptyEntries)

        ' An exclude list wins: when it has entries, the include list is ignored and the theme
        ' passes unless it is named. Matching is exact and case-sensitive.
        If excludeThemeArray.Length > 0 Then
            If excludeThemeArray.Contains(currentTheme) Then
                Return False
            Else
                Return True
            End If
        ElseIf include.Length > 0 Then
            If includeThemeArray.Contains(currentTheme) Then
                Return True
            Else
                Return False
            End If
        Else
            Return True
        End If
    End Function

    Private Shared Function ReplaceProjectTemplateContent(ByVal fileContent As String, ByVal theme As String) As String
        Dim originalContent As String = fileContent
        ' Each pass removes the first block, pairing the first opening marker with the first
        ' closing marker in the text, until no pair remains.
        While originalContent.Contains(_openTag) AndAlso originalContent.Contains(_closeTag)
            Dim newContent As String = ""
            Dim currentTagStart As String = originalContent.IndexOf(_openTag)
            Dim currentTagEnd As String = originalContent.IndexOf(_closeTag) + _closeTag.Length
            Dim currentTag As String = originalContent.Substring(currentTagStart, currentTagEnd - currentTagStart)

            Dim includeThemes As String = System.Text.RegularExpressions.Regex.Match(currentTag, "Requirement\s*\=\s*\""[\w|\/\s]*\""", System.Text.RegularExpressions.RegexOptions.IgnoreCase).Value
            ' Attribute values may hold word characters, slashes, pipes and spaces. The include
            ' pattern cannot match Requirement != because the ! stands where it expects =.
            Dim excludeThemes As String = System.Text.RegularExpressions.Regex.Match(currentTag, "Requirement\s*\!=\s*\""[\w|\/\s]*\""", System.Text.RegularExpressions.RegexOptions.IgnoreCase).Value
            If includeThemes <> "" Then
                includeThemes = includeThemes.Substring("Requirement".Length).Trim(" "c, "="c, """"c)
            End If
            If excludeThemes <> "" Then
                excludeThemes = excludeThemes.Substring("Requirement".Length).Trim(" "c, "="c, "!"c, """"c)
            End If

            newContent = originalContent.Substring(0, currentTagStart)
            If IsRequirementPassed(theme, includeThemes, excludeThemes) Then
                'Extract the content between the opening and closing tag lines
                Dim contentArray() As String = currentTag.Split(vbCrLf)
                For i As Integer = 0 To contentArray.Length - 1
                    If i = 0 OrElse i = contentArray.Length - 1 Then
                        Continue For
                    End If
                    newContent = newContent & contentArray(i).TrimEnd & vbCr
                Next
            End If
            ' TrimEnd drops the final carriage return and any whitespace before the block, so the
            ' text after the closing marker joins directly.
            newContent = newContent.TrimEnd

            'Append the content after the closing tag
            newContent = newContent & originalContent.Substring(currentTagEnd)

            originalContent = newContent
        End While
        Return originalContent
    End Function

End Class
End Namespace
