' Generates project template folders from the extractor template folders, with one output for each
' combination of Visual Studio version, project type, language and folder suffix, driven by copy
' rules loaded from XML. The public Extract sets the working directory and loads the rules, then
' runs the private Extract for each combination. That overload gathers a source-to-destination map
' from folder and file rules, creates the destination folders, and then copies or rewrites each
' file that is missing or older at the destination. Rule requirements and the SpecificContent
' blocks inside files are both filtered by IsRequirementPassed, which uses the version and
' language lists built once by the shared constructor.
Imports System.IO
Imports System.Text.RegularExpressions
Imports BaseClasses
Imports BaseClasses.Utils

Namespace Designer

    Friend Class Extractor

        ''' <summary>
        ''' IsRequirementPassed treats every id here except the current one as an "other" version,
        ''' and an other version excludes a requirement.
        ''' </summary>
        Private Shared _vss As String()
        Private Shared _langs As String()
        ''' <summary>
        ''' The trailing space makes the opening tag match only when attributes follow it, such as
        ''' the Requirement attribute.
        ''' </summary>
        Private Shared _openTag As String
        Private Shared _closeTag As String

        Shared Sub New()
            _vss = {"vs2005", "vs2008", "vs2010"}
            _langs = {"vb", "cs"}

            _openTag = "<SpecificContent "
            _closeTag = "</SpecificContent>"
        End Sub

#Region "Extract"

        ''' <summary>
        ''' Runs 2 languages × 2 folder suffixes × 10 version/type pairs, so the private Extract is
        ''' called 40 times; vs2005 gets no SP2007 or SP2010 output.
        ''' </summary>
        Friend Shared Sub Extract()
            Dim appPath As String = SharedUtils.GetCodePath()
            Dim copyRulesFile As String = appPath & "\Designer\Project Templates Extractor\Copy Rules.xml"
            Dim currentDirectory = System.Environment.CurrentDirectory
            Dim devEnvExeFolder As String = appPath & "\Main\bin"
            ' Every template path used later is relative ("..\..\..."), so the working directory
            ' must be Main\bin; two levels up from it is the code path itself.
            If Not currentDirectory = devEnvExeFolder Then
                System.Environment.CurrentDirectory = devEnvExeFolder
            End If

            Dim copyRules As CopyTemplateRules = CopyTemplateRules.GetFromXML(copyRulesFile)

            Dim lang As String
            ' The empty suffix pairs ExtractorTemplates with ProjectTemplates, and "Mobile" pairs
            ' ExtractorTemplatesMobile with ProjectTemplatesMobile.
            Dim folderExts As String() = {"", "Mobile"}
            Dim folderExt As String

            For Each lang In _langs
                For Each folderExt In folderExts
                    Extract("vs2005", "WS", lang, copyRules, appPath, folderExt)
                    Extract("vs2005", "WAP", lang, copyRules, appPath, folderExt)
                    Extract("vs2008", "WS", lang, copyRules, appPath, folderExt)
                    Extract("vs2008", "WAP", lang, copyRules, appPath, folderExt)
                    Extract("vs2008", "SP2007", lang, copyRules, appPath, folderExt)
                    Extract("vs2008", "SP2010", lang, copyRules, appPath, folderExt)
                    Extract("vs2010", "WS", lang, copyRules, appPath, folderExt)
                    Extract("vs2010", "WAP", lang, copyRules, appPath, folderExt)
                    Extract("vs2010", "SP2007", lang, copyRules, appPath, folderExt)
                    Extract("vs2010", "SP2010", lang, copyRules, appPath, folderExt)
                Next
            Next
        End Sub

        ''' <summary>
        ''' Works in four passes: list files from folder rules, add single-file rules, create the
        ''' destination folders, then copy. Source paths are the map keys, so a source reached by
        ''' two passing rules makes Dictionary.Add throw.
        ''' </summary>
        Private Shared Sub Extract(ByVal vs As String, ByVal type As String, ByVal lang As String, ByVal copyRules As CopyTemplateRules, ByVal codePath As String, ByVal folderExt As String)
            Dim strPath As String = "..\..\ExtractorTemplates" & folderExt & "\"
            Dim projectFolder As String = "..\..\ProjectTemplates" & folderExt & "\" & vs & "\" & type & "\" & lang & "\"
            Dim copyFiles As New Dictionary(Of String, String)
            For Each copyFolder As CopyFolderRuleType In copyRules.CopyFolderRules
                If IsRequirementPassed(copyFolder.Requirement, vs, type, lang) Then
                    Dim fromFolder As String = strPath & copyFolder.FromFolder
                    ' ToFolder is resolved against the project folder, so a leading "..\" climbs
                    ' out of the language folder. For example, with
                    ' "..\..\ProjectTemplates\vs2008\WS\vb\" and "..\Common" the result is
                    ' "..\..\ProjectTemplates\vs2008\WS\Common".
                    Dim toFolder As String = GetRelativePath(projectFolder, copyFolder.ToFolder)

                    ' "{CodeLang}" becomes the current language. Trim removes only the outer
                    ' backslashes, so the leading ".." stays.
                    fromFolder = fromFolder.Replace("{CodeLang}", lang).Trim("\")
                    toFolder = toFolder.Replace("{CodeLang}", lang).Trim("\")

                    Dim files As String() = Directory.GetFiles(fromFolder, "*.*", SearchOption.AllDirectories)
                    Dim file As String
                    Dim destFile As String

                    For Each file In files
                        ' Directory.GetFiles returns paths that begin with fromFolder as passed,
                        ' so swapping that prefix for toFolder keeps each file's subfolder path
                        ' under the destination.
                        destFile = file.Replace(fromFolder, toFolder)
                        ' The added "..\..\" plus destFile's own leading "..\..\" climbs four
                        ' levels. That strips "ProjectTemplates\vs\type\lang" from the project
                        ' folder and leaves "..\.." in front of the rest, so the path comes back
                        ' with the same text.
                        destFile = GetRelativePath(projectFolder, "..\..\" & destFile)
                        copyFiles.Add(file, destFile)
                    Next
                End If
            Next

            For Each copyFile As CopyFileRuleType In copyRules.CopyFileRules
                If IsRequirementPassed(copyFile.Requirement, vs, type, lang) Then
                    ' Sources from file rules are not checked here; the copy pass skips any that
                    ' do not exist.
                    Dim fromFile As String = strPath & copyFile.FromFile
                    Dim toFile As String = GetRelativePath(projectFolder, copyFile.ToFile)
                    fromFile = fromFile.Replace("{CodeLang}", lang)
                    toFile = toFile.Replace("{CodeLang}", lang)
                    copyFiles.Add(fromFile, toFile)
                End If
            Next

            ' Folders are created before any copy because both the text writer and File.Copy need
            ' the target directory. The root folder is added by hand because GetDirectories lists
            ' only subfolders.
            For Each copyFolder As CopyFolderRuleType In copyRules.CopyFolderRules
                If IsRequirementPassed(copyFolder.Requirement, vs, type, lang) Then
                    Dim fromFolder As String = strPath & copyFolder.FromFolder
                    Dim toFolder As String = projectFolder & copyFolder.ToFolder
                    fromFolder = fromFolder.Replace("{CodeLang}", lang).Trim("\")
                    toFolder = toFolder.Replace("{CodeLang}", lang).Trim("\")

                    Dim subDirs As String() = Directory.GetDirectories(fromFolder, "*", SearchOption.AllDirectories)
                    Dim dirs As New List(Of String)
                    dirs.Add(fromFolder)
                    dirs.AddRange(subDirs)
                    For Each dir As String In dirs
                        ' This uses the same four-level climb as the file pass: the "..\..\"
                        ' prefix and toFolder's own "..\..\" cancel the project folder segments
                        ' inside GetRelativePath.
                        Dim toPath As String = dir.Replace(fromFolder, "..\..\" & toFolder)
                        toPath = GetRelativePath(projectFolder, toPath)
                        If Not Directory.Exists(toPath) Then
                            Directory.CreateDirectory(toPath)
                        End If
                    Next
                End If
            Next

            Dim entry As IDictionaryEnumerator = CType(copyFiles.GetEnumerator(), IDictionaryEnumerator)
            Dim fromFile2 As String
            Dim toFile2 As String
            While entry.MoveNext()
                fromFile2 = entry.Key.ToString()
                toFile2 = entry.Value.ToString()

                ' Source-control ".scc" files and sources that do not exist are skipped.
                If Not fromFile2.EndsWith(".scc") AndAlso File.Exists(fromFile2) Then
#Region "Get file content from source file, and do replace."
                    Dim fromFileInfo As New FileInfo(fromFile2)
                    Dim needUpdate As Boolean = False
                    Dim toFileInfo As New FileInfo(toFile2)
                    If Not toFileInfo.Exists Then
                        needUpdate = True
                    ElseIf fromFileInfo.LastWriteTime.CompareTo(toFileInfo.LastWriteTime) >= 1 Then
                        needUpdate = True
                    End If
                    If needUpdate Then
                        Dim content As String = SharedUtils.GetFileContent(fromFile2)
                        ' A read-only destination is made writable first, because both the text
                        ' write and File.Copy with overwrite replace it.
                        If FileUtils.IsFileHasAttributes(toFile2, FileAttributes.ReadOnly) Then
                            FileUtils.SetFileReadOnly(toFile2, False)
                        End If
                        ' Files holding both SpecificContent tags are rewritten as UTF-8, with
                        ' each block kept or dropped for this combination. Other files are copied
                        ' byte for byte.
                        If content.Contains(_openTag) AndAlso content.Contains(_closeTag) Then
                            content = ReplaceProjectTemplateContent(content, vs, type, lang)
                            SharedUtils.WriteTextFile(toFile2, content, False, True, "UTF8")
                        Else
                            File.Copy(fromFile2, toFile2, True)
                        End If
                    End If
#End Region
                End If

            End While
        End Sub

        ''' <summary>
        ''' Resolves each leading "..\" of subFolder by removing one trailing part of startFolder.
        ''' For example, ("..\..\ProjectTemplates\vs2008\WS\vb\", "..\Common\x") gives
        ''' "..\..\ProjectTemplates\vs2008\WS\Common\x". A "..\" later in subFolder is left as is,
        ''' and once startFolder has no backslash left, LastIndexOf returns -1 and Substring throws.
        ''' </summary>
        Private Shared Function GetRelativePath(ByVal startFolder As String, ByVal subFolder As String) As String
            While subFolder.StartsWith("..\")
                startFolder = startFolder.Trim("\")
                startFolder = startFolder.Substring(0, startFolder.LastIndexOf("\"))
                subFolder = subFolder.Substring(3)
            End While

            Return startFolder.TrimEnd("\") & "\" & subFolder
        End Function

        ''' <summary>
        ''' Matching is by substring, so a requirement such as "vs2008|SP|vb" is read as a set of
        ''' mentions. Version and language each fail only when the requirement names another value
        ''' without naming the current one, and naming none passes. For example, "vs2008|cs" fails
        ''' for vs2010/WS/vb at the version check.
        ''' </summary>
        Private Shared Function IsRequirementPassed(ByVal requirement As String, ByVal vs As String, ByVal type As String, ByVal lang As String) As Boolean
            If requirement = "" Then Return True
            Dim vsList As New List(Of String)
            vsList.AddRange(_vss)
            vsList.Remove(vs)
            Dim langs As New List(Of String)
            langs.AddRange(_langs)
            langs.Remove(lang)

#Region "Check whether the requirement includes other vs/type/lang to be removed"
            If Not requirement.Contains(vs) Then
                For Each othervs As String In vsList
                    If requirement.Contains(othervs) Then
                        Return False
                    End If
                Next
            End If

            ' When the current type is not named, a named SP2007 or SP2010 must equal it, and a
            ' bare "SP" accepts either SharePoint type. Otherwise, naming WAP or WS fails. For
            ' example, "SP" passes with SP2010 and fails with WAP.
            If Not requirement.Contains(type) Then
                If requirement.Contains("SP2007") Then
                    If type <> "SP2007" Then
                        Return False
                    End If
                End If
                If requirement.Contains("SP2010") Then
                    If type <> "SP2010" Then
                        Return False
                    End If
                End If
                If requirement.Contains("SP") Then
                    If Not type.Contains("SP") Then
                        Return False
                    End If
                ElseIf requirement.Contains("WAP") OrElse requirement.Contains("WS") Then
                    Return False
                End If
            End If

            If Not requirement.Contains(lang) Then
                For Each otherlang As String In langs
                    If requirement.Contains(otherlang) Then
                        Return False
                    End If
                Next
            End If
#End Region
            Return True

        End Function

        ''' <summary>
        ''' Each pass takes the text from the first opening tag through the first closing tag and
        ''' reads its Requirement value. The block is replaced by its inner lines when the
        ''' requirement passes and by nothing when it fails, and the loop ends once no tag pair
        ''' remains.
        ''' </summary>
        Private Shared Function ReplaceProjectTemplateContent(ByVal fileContent As String, ByVal vs As String, ByVal type As String, ByVal lang As String) As String
            Dim result As String = fileContent
            While result.Contains(_openTag) AndAlso result.Contains(_closeTag)
                Dim newContent As String = ""
                Dim index As String = result.IndexOf(_openTag)

                Dim indexEnd As String = result.IndexOf(_closeTag) + _closeTag.Length
                Dim open As String = result.Substring(index, indexEnd - index)
                ' The value may hold only word characters, "|" and "/". A block without a matching
                ' Requirement attribute leaves req empty, and the Substring below then throws.
                Dim req As String = Regex.Match(open, "Requirement\s*\=\s*\""[\w|\/]*\""", RegexOptions.IgnoreCase).Value
                ' Takes the text between the first and last quote of the match, so
                ' Requirement="vs2010|cs" gives vs2010|cs.
                Dim reqValue As String = req.Substring(req.IndexOf("""") + 1, req.LastIndexOf("""") - req.IndexOf("""") - 1)

                newContent = result.Substring(0, index)
                If IsRequirementPassed(reqValue, vs, type, lang) Then
                    Dim lines As String() = open.Split(vbCrLf)
                    For i As Integer = 0 To lines.Length - 1
                        ' The first and last lines hold the tags, so only the lines between them
                        ' are kept, each right-trimmed and ended with vbCr.
                        If i <> 0 AndAlso i <> lines.Length - 1 Then
                            newContent &= lines(i).TrimEnd & vbCr
                        End If

                    Next
                End If
                ' Trailing whitespace is dropped here. For a failed block that includes the line
                ' break before it, so text after the closing tag follows the preceding content
                ' without an empty line.
                newContent = newContent.TrimEnd
                newContent &= result.Substring(indexEnd)
                result = newContent
            End While

            Return result
        End Function

#End Region

    End Class

End Namespace
