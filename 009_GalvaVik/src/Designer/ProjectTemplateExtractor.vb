' Copies template source files into per-version, per-project-type and per-language template
' folders, driven by copy rules loaded from XML. The public Extract loads the rules once and
' switches the current directory to the bin folder so the relative "..\..\" paths resolve. It then
' calls the private Extract for every language, folder suffix and version/type pair. Each private
' call filters rules with IsRequirementPassed, maps sources to destinations through
' GetRelativePath, creates destination folders, and copies only new or newer files. Files
' containing SpecificContent blocks are rewritten by ReplaceProjectTemplateContent so each block
' is kept or dropped for the current combination.
Imports System
Imports System.IO
Imports System.Xml
Imports System.Xml.Serialization

Imports GalvaVik.Designer
Imports System.Text.RegularExpressions

Namespace Designer

    Class ProjectTemplateExtractor

        ''' <summary>
        ''' These two lists name every known version and language. IsRequirementPassed uses them to
        ''' tell when a requirement names a version or language other than the current one.
        ''' </summary>
        Private Shared _vss As String() = {"vs2005", "vs2008", "vs2010", "vs2012", "vs2013"}
        Private Shared _langs As String() = {"vb", "cs"}

        ''' <summary>
        ''' Markers for conditional blocks inside template files. The opening marker ends in a space
        ''' because the tag is followed by a Requirement attribute.
        ''' </summary>
        Private Shared _openTag As String = "<SpecificContent "
        Private Shared _closeTag As String = "</SpecificContent>"

        Friend Shared Sub Extract()
            Dim codePath As String = SharedUtils.GetCodePath
            Dim copyRulesPath As String = codePath & "\Designer\Extractor\Copy Rules.xml"

            Dim oldCurrentDirectory As String = System.Environment.CurrentDirectory
            Dim binPath As String = codePath & "\Main\bin"
            ' The directory is switched only when it differs from binPath, but the Finally block
            ' always restores the saved value, even after an exception.
            If oldCurrentDirectory <> binPath Then
                System.Environment.CurrentDirectory = binPath
            End If
            Try
            'load copy rules from file
            Dim copyRules As CopyTemplateRules = CopyTemplateRules.GetFromXML(copyRulesPath)
            'loops information
            Dim langs As String() = _langs
            ' The empty suffix and "Mobile" select two parallel folder trees,
            ' ExtractorTemplates/ProjectTemplates and
            ' ExtractorTemplatesMobile/ProjectTemplatesMobile. With two languages, two suffixes
            ' and the fourteen version/type calls below, 56 extraction passes run.
            Dim folderExts As String() = {"", "Mobile"}
            For Each lang As String In langs
                For Each folderExt As String In folderExts
                    'Extract the template for each VS ver and project type
                    Extract("vs2005", "WS", lang, copyRules, codePath, folderExt)
                    Extract("vs2005", "WAP", lang, copyRules, codePath, folderExt)
                    Extract("vs2008", "WS", lang, copyRules, codePath, folderExt)
                    Extract("vs2008", "WAP", lang, copyRules, codePath, folderExt)
                    Extract("vs2008", "SP2007", lang, copyRules, codePath, folderExt)
                    Extract("vs2008", "SP2010", lang, copyRules, codePath, folderExt)
                    Extract("vs2010", "WS", lang, copyRules, codePath, folderExt)
                    Extract("vs2010", "WAP", lang, copyRules, codePath, folderExt)
                    Extract("vs2010", "SP2007", lang, copyRules, codePath, folderExt)
                    Extract("vs2010", "SP2010", lang, copyRules, codePath, folderExt)
                    Extract("vs2012", "WS", lang, copyRules, codePath, folderExt)
                    Extract("vs2012", "WAP", lang, copyRules, codePath, folderExt)
                    Extract("vs2013", "WS", lang, copyRules, codePath, folderExt)
                    Extract("vs2013", "WAP", lang, copyRules, codePath, folderExt)
                Next
            Next
            Finally
                System.Environment.CurrentDirectory = oldCurrentDirectory
            End Try
        End Sub

        ''' <summary>
        ''' Builds a map from source path to destination path for one combination, creates the
        ''' destination folders, and then copies each mapped file. All paths are relative to the
        ''' current directory that the public Extract has set. For example, with "vs2008", "WS",
        ''' "vb" and no suffix, vsFolder is "..\..\ProjectTemplates\vs2008\WS\vb\".
        ''' </summary>
        Private Shared Sub Extract(ByVal vs As String, ByVal type As String, ByVal lang As String, _
                ByVal copyRules As CopyTemplateRules, ByVal codePath As String, ByVal folderExt As String)
            Dim ExtractorTemplates As String = "..\..\ExtractorTemplates" & folderExt & "\" 'Extractor/ProjectTemplates folder
            Dim vsFolder As String = "..\..\ProjectTemplates" & folderExt & "\" & vs & "\" & type & "\" & lang & "\"

            Dim dict As New Dictionary(Of String, String)
            ' First pass: every file at any depth under each matching folder rule gets a
            ' destination made by swapping the source folder prefix for the destination folder.
            ' Trim("\") removes leading and trailing backslashes so that the prefix swap and later
            ' path joins line up.
            For Each folderRule As CopyFolderRuleType In copyRules.CopyFolderRules
                If IsRequirementPassed(folderRule.Requirement, vs, type, lang) Then
                    Dim fromFolder As String = ExtractorTemplates & folderRule.FromFolder
                    Dim toFolder As String = GetRelativePath(vsFolder, folderRule.ToFolder)

                    fromFolder = fromFolder.Replace("{CodeLang}", lang).Trim("\")
                    toFolder = toFolder.Replace("{CodeLang}", lang).Trim("\")

                    Dim files As String() = Directory.GetFiles(fromFolder, "*.*", SearchOption.AllDirectories)
                    For Each filePath As String In files
                        ' Prefixing "..\..\" and resolving against vsFolder again drops the four
                        ' segments below "..\.." from vsFolder. As a result, a destination that
                        ' already begins with "..\..\" comes back pointing at the same place.
                        Dim relativePath As String = filePath.Replace(fromFolder, toFolder)
                        relativePath = GetRelativePath(vsFolder, "..\..\" & relativePath)
                        ' Dictionary.Add throws ArgumentException if the same source path is added
                        ' twice, so two matching rules must not cover the same file.
                        dict.Add(filePath, relativePath)
                    Next
                End If
            Next

            ' Second pass: each matching file rule adds one entry without checking that the source
            ' exists. The copy loop later skips sources that are missing.
            For Each fileRule As CopyFileRuleType In copyRules.CopyFileRules
                If IsRequirementPassed(fileRule.Requirement, vs, type, lang) Then
                    Dim fromFile As String = ExtractorTemplates & fileRule.FromFile
                    Dim toFile As String = GetRelativePath(vsFolder, fileRule.ToFile)
                    fromFile = fromFile.Replace("{CodeLang}", lang)
                    toFile = toFile.Replace("{CodeLang}", lang)
                    dict.Add(fromFile, toFile)
                End If
            Next

            ' Third pass repeats the folder matching to create every destination directory,
            ' including the rule's top folder, before any file is copied. This order matters
            ' because File.Copy fails when the target folder does not exist.
            For Each folderRule As CopyFolderRuleType In copyRules.CopyFolderRules
                If IsRequirementPassed(folderRule.Requirement, vs, type, lang) Then
                    Dim fromFolder As String = ExtractorTemplates & folderRule.FromFolder
                    ' Here ToFolder is appended to vsFolder directly rather than through
                    ' GetRelativePath. The "..\..\" prefix and the resolve below then bring each
                    ' directory to the same folders as the file destinations from the first pass.
                    Dim toFolder As String = vsFolder & folderRule.ToFolder
                    fromFolder = fromFolder.Replace("{CodeLang}", lang).Trim("\")
                    toFolder = toFolder.Replace("{CodeLang}", lang).Trim("\")

                    Dim dir As String() = Directory.GetDirectories(fromFolder, "*", SearchOption.AllDirectories)
                    'Include the parent folder in addition to the sub-folders
                    Dim allDir As New List(Of String)
                    allDir.Add(fromFolder)
                    allDir.AddRange(dir)
                    For Each eachDir As String In allDir
                        Dim destDir As String = eachDir.Replace(fromFolder, "..\..\" & toFolder)
                        destDir = GetRelativePath(vsFolder, destDir)
                        ' Make the new directory if not exist
                        If Not Directory.Exists(destDir) Then
                            Directory.CreateDirectory(destDir)
                        End If
                    Next
                End If
            Next

            ' Copy loop: a file is written only when the target is missing or the source's last
            ' write time is later. CompareTo is positive only for a later time, so equal times
            ' skip the copy.
            Dim enumerator As IDictionaryEnumerator = dict.GetEnumerator
            While enumerator.MoveNext
                Dim fromFile As String = enumerator.Key.ToString
                Dim toFile As String = enumerator.Value.ToString

                'Ignore file ending with .scc (source control annotation files)
                If fromFile.EndsWith(".scc") Then Continue While
                'If source exists then copy to target
                If File.Exists(fromFile) Then
                    Dim source As New System.IO.FileInfo(fromFile)

                    Dim bCopy As Boolean = False
                    Dim target As New System.IO.FileInfo(toFile)
                    If Not target.Exists Then
                        bCopy = True
                    ElseIf source.LastWriteTime.CompareTo(target.LastWriteTime) >= 1 Then
                        bCopy = True
                    End If
                    If bCopy Then
                        Dim fileContent As String = SharedUtils.GetFileContent(fromFile)

                        ' A read-only target is made writable first so that either of the writes
                        ' below can replace it.
                        If BaseClasses.Utils.FileUtils.IsFileHasAttributes(toFile, IO.FileAttributes.ReadOnly) Then
                            BaseClasses.Utils.FileUtils.SetFileReadOnly(toFile, False)
                        End If

                        'Get extractor generated template file content
                        If fileContent.Contains(_openTag) AndAlso fileContent.Contains(_closeTag) Then
                            fileContent = ReplaceProjectTemplateContent(fileContent, vs, type, lang)
                            SharedUtils.WriteTextFile(toFile, fileContent, False, True, "UTF8")
                        Else
                            'Get user added template file content and overwrite extractor generated copy
                            File.Copy(fromFile, toFile, True)
                        End If
                    End If
                End If

            End While

        End Sub

        ''' <summary>
        ''' Resolves subFolder against startFolder. Each leading "..\" drops the last segment of
        ''' startFolder, and the rest of subFolder is then joined with a single backslash. For
        ''' example, startFolder "..\..\ProjectTemplates\vs2008\WS\vb\" with subFolder
        ''' "..\..\Common" loses two segments and gives "..\..\ProjectTemplates\vs2008\Common".
        ''' Without a leading "..\", subFolder is simply appended.
        ''' </summary>
        Private Shared Function GetRelativePath(ByVal startFolder As String, ByVal subFolder As String) As String
            While subFolder.StartsWith("..\")
                startFolder = startFolder.Trim("\")
                ' Substring throws once no backslash is left, so subFolder must not climb past the
                ' first segment of startFolder.
                startFolder = startFolder.Substring(0, startFolder.LastIndexOf("\"))
                subFolder = subFolder.Substring(3)
            End While
            Return startFolder.TrimEnd("\") & "\" & subFolder
        End Function

        ''' <summary>
        ''' Decides whether a requirement applies to a version, type and language, with an empty
        ''' string always passing. Each part is checked by substring, and a part fails only when the
        ''' requirement names some other value but not the current one. For example, "vs2008/SP"
        ''' passes for "vs2008", "SP2010", "vb". It fails for type "WAP" because "SP" appears and
        ''' "WAP" lacks it, and it fails for "vs2010" because "vs2008" appears.
        ''' </summary>
        Private Shared Function IsRequirementPassed(ByVal requirement As String, ByVal vs As String, ByVal type As String, ByVal lang As String) As Boolean
            If requirement = "" Then Return True

            Dim vss As New List(Of String)
            vss.AddRange(_vss)
            vss.Remove(vs)

            Dim langs As New List(Of String)
            langs.AddRange(_langs)
            langs.Remove(lang)

            'VS
            If Not requirement.Contains(vs) Then
                For Each otherVS As String In vss
                    If requirement.Contains(otherVS) Then
                        Return False
                    End If
                Next
            End If
            'Base Type - if base type not found in requirement (which means passed)
            If Not requirement.Contains(type) Then
                'and if any head of a version is found in requirement then it failed
                If requirement.Contains("SP2007") AndAlso type <> "SP2007" Then
                    Return False
                ElseIf requirement.Contains("SP2010") AndAlso type <> "SP2010" Then
                    Return False
                ElseIf requirement.Contains("SP") AndAlso Not type.Contains("SP") Then
                    Return False
                End If

                'Here is another situation if head of a type is not found
                'Then only if WAP/WS do have included, then it should fail
                If Not requirement.Contains("SP") Then
                    If requirement.Contains("WAP") OrElse requirement.Contains("WS") Then
                        Return False
                    End If
                End If
            End If
            'Code lang
            If Not requirement.Contains(lang) Then
                For Each otherLang As String In langs
                    If requirement.Contains(otherLang) Then
                        Return False
                    End If
                Next
            End If

            Return True
        End Function

        '<SpecificContent Requirement="vs2008/SP"></SpecificContent>
        Private Shared Function ReplaceProjectTemplateContent(ByVal fileContent As String, ByVal vs As String, ByVal type As String, ByVal lang As String) As String
            Dim result As String = fileContent
            While result.Contains(_openTag) AndAlso result.Contains(_closeTag)
                Dim newResult As String = ""

                Dim openTagEndPos As String = result.IndexOf(_openTag)
                Dim closeTagBeginPos As String = result.IndexOf(_closeTag) + _closeTag.Length
                Dim currentTag As String = result.Substring(openTagEndPos, closeTagBeginPos - openTagEndPos)
                Dim reqMatch As String = Regex.Match(currentTag, "Requirement\s*\=\s*\""[\w|\/]*\""", RegexOptions.IgnoreCase).Value
                Dim requirement As String = reqMatch.Substring(reqMatch.IndexOf("""") + 1, reqMatch.LastIndexOf("""") - reqMatch.IndexOf("""") - 1)
                newResult = result.Substring(0, openTagEndPos)
                If IsRequirementPassed(requirement, vs, type, lang) Then
                    'includes content
                    Dim lines As String() = currentTag.Split(vbCrLf)
                    For i As Integer = 0 To lines.Length - 1
                        If i = 0 OrElse i = lines.Length - 1 Then
                            Continue For
                        Else
                            newResult &= lines(i).TrimEnd(New Char() {}) & vbCr
                        End If
                    Next
                Else
                    'excludes content
                End If
                ' Trim strips whitespace from both ends of the rebuilt text before the text after
                ' the closing marker is appended. This removes the spacing before a dropped block
                ' and the final carriage return of kept lines.
                newResult = newResult.Trim
                newResult &= result.Substring(closeTagBeginPos)
                result = newResult
            End While
            Return result
        End Function

    End Class
End Namespace
