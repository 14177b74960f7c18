' Rebuilds the language and theme-color drop-down lists inside header component definitions. It
' also copies a theme's images, header and footer pages, shared pages, style sheets and report
' defaults into an application's source folders. Both header updaters follow the same path: load
' the XML definition, find the compositor whose CommandName marks the selector, drop the old
' list-item compositors, rewrite the matching asp:DropDownList in the layout cell markup, then
' save only when the result differs from the file. The copy routines share a testMode switch: set,
' they copy nothing and collect destination paths that IsWriteAllowed refuses; otherwise they
' copy. CopyThemeFiles calls CopyThemeReportDefaultsFile and the other copy helpers and merges
' their returned lists into its own.
Imports System.IO
Imports System.Text
Imports System.Xml
Imports System.Collections.Generic
Imports System.Collections
Imports GalvaVik.DesignerUI.PageBuilder.PageUtils
Imports System.Text.RegularExpressions
Imports GalvaVik.Designer.Cdf
Imports GalvaVik.Designer.Globalization
Imports Microsoft.Win32

Namespace Designer
    Partial Friend Class AppWizardUtils


        ''' <summary>
        ''' Refreshes the language drop-down of one header definition file from the languages
        ''' selected in ResxManager. Non-XML files, files IsFileOK rejects and definitions that are
        ''' not headers are left untouched. Any exception is caught and discarded, so callers get no
        ''' indication that an update failed.
        ''' </summary>
        Friend Shared Sub UpdateHeaderXMLLanguages(ByVal headerFile As String)
            Try
                ' The selected list is read once up front, and each entry is cast to ResourceObj
                ' when the items are built below.
                Dim selectedLanguages As ArrayList = Globalization.ResxManager.Instance.SelectedLanguages
                ' The extension test lowercases the path first, so Header.XML qualifies as well as
                ' header.xml.
                If headerFile.ToLowerInvariant().EndsWith(".xml") AndAlso ComponentDefinition.IsFileOK(New System.IO.FileInfo(headerFile)) Then
                    Dim headerDef As ComponentDefinition = CacheUtils.CreateComponentDefinition(headerFile)
                    ' Only definitions whose Type attribute is exactly Header, compared
                    ' case-sensitively, are edited.
                    If headerDef.GetSelfAttribute("Type", Nothing) = "Header" Then
                        Dim groups As ComponentAttributeGroup() = headerDef.GetCompositors("")
                        Dim isTheseLanguagesDropDownFound As Boolean = False
                        ' Default drop-down id used for the search; a compositor carrying the
                        ' selector command replaces it with its own group name, so the drop-down's
                        ' id must equal that compositor's name.
                        Dim themeSelectorName As String = "LanguageSelector"
                        Dim themeSelectorDropdownHandlerList As List(Of String) = New List(Of String)()
                        ' A single pass over all compositors: the selector group supplies the
                        ' drop-down id, and every list-item group is remembered for removal. If
                        ' several groups carry the selector command, the last one wins.
                        For Each group As ComponentAttributeGroup In groups
                            ' Each compositor's CommandName passthrough value decides its role;
                            ' groups without one are ignored.
                            Dim pta As PassthroughValue = group.GetRawPassthroughAttributeValueWithType("CommandName", True)

                            If pta IsNot Nothing Then
                                ' Both sides are lowercased, so a CommandName such as
                                ' languageselector still matches.
                                If pta.Value.ToLowerInvariant() = "LanguageSelector".ToLowerInvariant() Then
                                    themeSelectorName = group.Name
                                    isTheseLanguagesDropDownFound = True
                                ElseIf pta.Value.ToLowerInvariant() = "LanguageSelectorListItem".ToLowerInvariant() Then
                                    themeSelectorDropdownHandlerList.Add(group.Name)
                                End If
                            End If
                        Next

                        ' Without a selector compositor the definition is neither edited nor
                        ' saved.
                        If isTheseLanguagesDropDownFound Then
                            ' remove the existing list item handlers before the drop down list is rebuilt
                            If themeSelectorDropdownHandlerList IsNot Nothing AndAlso themeSelectorDropdownHandlerList.Count > 0 Then
                                ' Each handler found in the scan is removed here; when none
                                ' existed the list is empty and nothing happens.
                                For Each groupName As String In themeSelectorDropdownHandlerList
                                    headerDef.RemoveCompositor(groupName, False)
                                Next
                            End If

                            ' Set once the target drop-down has been rewritten; it ends the tag
                            ' loop through GoTo and then breaks the cell, row and layout loops in
                            ' turn.
                            Dim dropdownlistFound As Boolean = False
                            ' The layout is held as an XML string. When it is empty or cannot be
                            ' parsed the method ends without saving, so the handler removals above
                            ' are not written either.
                            Dim data As Object = headerDef.GetLayoutDefinition()
                            If Not String.IsNullOrEmpty(CStr(data)) Then
                                Dim layout As LayoutDefinition = LayoutDefinition.GetLayoutFromString(CStr(data))

                                If layout IsNot Nothing Then
                                    ' you will find the drop down in one of the control
                                    For Each dataLayout As DataLayout In layout.Layout
                                        For Each dataLayoutrow As RowControl In dataLayout.Row
                                            For Each dataLayoutcell As ColumnControl In dataLayoutrow.Cell
                                                ' A case-insensitive substring test picks candidate
                                                ' cells before any parsing. A cell that mentions the
                                                ' name only in plain text is still parsed and
                                                ' re-serialized even if no drop-down in it matches.
                                                If dataLayoutcell.Value.ToLowerInvariant().Contains(themeSelectorName.ToLowerInvariant()) Then
                                                    ' parse this html
                                                    Dim aspxParser As New Parser.ASPXParser()
                                                    ' The cell markup is parsed as ASPX into a tag tree;
                                                    ' only the root's direct children are examined
                                                    ' below, not tags nested deeper.
                                                    aspxParser.Parse(dataLayoutcell.Value)
                                                    Dim document As Parser.Document = aspxParser.GetRoot()
                                                    If document IsNot Nothing AndAlso document.ChildTags IsNot Nothing AndAlso document.ChildTags.Count > 0 Then
                                                        For Each tag As Parser.Tag In document.ChildTags
                                                            ' Only begin tags with the asp prefix qualify; the
                                                            ' prefix is trimmed for the empty check and
                                                            ' lowercased for the comparison.
                                                            If tag.TagType = Parser.TagType.Begin AndAlso tag.Prefix IsNot Nothing AndAlso tag.Prefix.Trim() <> "" AndAlso tag.Prefix.ToLower(System.Globalization.CultureInfo.InvariantCulture) = "asp" Then
                                                                ' The drop-down must carry an id equal, ignoring
                                                                ' case, to the selector name, for example
                                                                ' id="LanguageSelector" when the default name is
                                                                ' kept.
                                                                If tag.LocalName.ToLowerInvariant() = "dropdownlist" AndAlso tag.Attributes("id") IsNot Nothing AndAlso tag.Attributes("id").Value.ToLowerInvariant() = themeSelectorName.ToLowerInvariant() Then
                                                                    ' Existing children are first copied to a separate
                                                                    ' list and then removed one by one, since standard
                                                                    ' .NET collections do not allow changes while a For
                                                                    ' Each is enumerating them.
                                                                    If tag.ChildTags.Count > 0 Then
                                                                        Dim listItems As New List(Of Parser.Tag)()
                                                                        For Each listItem As Parser.Tag In tag.ChildTags
                                                                            listItems.Add(listItem)
                                                                        Next

                                                                        If listItems.Count > 0 Then
                                                                            For Each listItem As Parser.Tag In listItems
                                                                                tag.ChildTags.Remove(listItem)
                                                                            Next
                                                                        End If
                                                                    End If
                                                                    ' Items are added only when more than one language
                                                                    ' is selected. With one or none, the old items are
                                                                    ' still cleared, which leaves the drop-down empty.
                                                                    If selectedLanguages IsNot Nothing AndAlso selectedLanguages.Count > 1 Then
                                                                        For Each culture As ResourceObj In selectedLanguages
                                                                            ' Each item is built as a begin tag plus a matching
                                                                            ' end tag, and both receive the drop-down tag in
                                                                            ' their constructor; this method does not insert
                                                                            ' them into ChildTags itself.
                                                                            Dim listItem As New Parser.Tag(tag, Parser.TagType.Begin)
                                                                            listItem.Name = "asp:listitem"
                                                                            Dim endTag As New Parser.Tag(tag, Parser.TagType.End)
                                                                            endTag.Name = listItem.Name
                                                                            ' The id joins the selector name, the ExtendedName
                                                                            ' with hyphens and spaces turned into underscores,
                                                                            ' and ListItem. With the default name and
                                                                            ' ExtendedName en-US this gives
                                                                            ' LanguageSelectoren_USListItem, while value keeps
                                                                            ' en-US and text takes the culture's English name.
                                                                            listItem.UpdateAttribute("id", themeSelectorName + culture.ExtendedName.Replace("-", "_").Replace(" ", "_") + "ListItem")
                                                                            listItem.UpdateAttribute("value", culture.ExtendedName)
                                                                            listItem.UpdateAttribute("text", culture.Culture.EnglishName)
                                                                        Next
                                                                    End If
                                                                    ' Marking success before the jump lets the enclosing
                                                                    ' loops exit once this cell has been written back.
                                                                    dropdownlistFound = True
                                                                    GoTo EndLoop
                                                                End If
                                                            End If
                                                            If dropdownlistFound Then
                                                                GoTo EndLoop
                                                            End If
                                                        Next
                                                    End If
' Reached both by the GoTo and by falling out of the tag loop, so every candidate cell is
' re-serialized from its parsed tree, whether or not it was changed.
EndLoop:
                                                    ' assign the parser output back to the item in xml 
                                                    dataLayoutcell.Value = document.ToString()
                                                End If
                                                ' Breaks the cell loop; the two checks below break
                                                ' the row and layout loops, so at most one drop-down
                                                ' is rewritten per file.
                                                If dropdownlistFound Then
                                                    Exit For
                                                End If
                                            Next
                                            If dropdownlistFound Then
                                                Exit For
                                            End If
                                        Next
                                        If dropdownlistFound Then
                                            Exit For
                                        End If
                                    Next
                                    ' The layout is serialized and stored whether or not a
                                    ' drop-down was found, so handler removals alone are enough to
                                    ' change the definition.
                                    data = layout.GetXMLstring()
                                    headerDef.SetLayoutDefinition(CStr(data), True)
                                    ' Comparing the new XML with the file's contents avoids
                                    ' rewriting an unchanged file. A write also needs
                                    ' IsWriteAllowed to agree; if it refuses, the edits are
                                    ' dropped without notice.
                                    If Not AreFileAndStringIdentical(headerFile, headerDef.ToStrXml()) Then
                                        If IsWriteAllowed(headerFile, False, True, "saved", False) Then
                                            headerDef.PrintToFile(headerFile)
                                        End If
                                    End If
                                End If
                            End If

                        End If
                    End If
                End If
            Catch ex As Exception
            End Try
        End Sub

        ''' <summary>
        ''' Applies the theme-color update to every file directly inside the application's Header
        ''' and Footer folder. The per-file overload skips non-XML and non-header files, so the
        ''' folder may also hold other files. An empty theme name or a missing folder does nothing.
        ''' </summary>
        Friend Shared Sub UpdateHeaderXML(ByVal themeName As String)
            If String.IsNullOrEmpty(themeName) Then
                'Nothing to do
                Exit Sub
            End If
            Dim headerDirectory As String = SharedUtils.GetApplicationPath("Header and Footer", "", "")
            If Directory.Exists(headerDirectory) Then
                ' Directory.GetFiles without a search option lists only the top folder, so
                ' subfolders are not visited.
                For Each Filename As String In Directory.GetFiles(headerDirectory)
                    UpdateHeaderXML(themeName, Filename)
                Next
            End If
        End Sub

        ''' <summary>
        ''' Follows the same procedure as the language updater, but targets the ThemeSelector
        ''' drop-down and fills it with the colors of the given theme. Exceptions are caught and
        ''' discarded.
        ''' </summary>
        Friend Shared Sub UpdateHeaderXML(ByVal themeName As String, ByVal headerFile As String)
            Try
                If String.IsNullOrEmpty(themeName) Then
                    'Nothing to do
                    Exit Sub
                End If
                ' The color list is fetched before the file checks; a null or empty list later
                ' clears the drop-down without adding any items.
                Dim availableColors As List(Of String) = SharedUtils.GetCameleonThemeColors(themeName)
                If headerFile.ToLowerInvariant().EndsWith(".xml") AndAlso ComponentDefinition.IsFileOK(New System.IO.FileInfo(headerFile)) Then
                    Dim headerDef As ComponentDefinition = CacheUtils.CreateComponentDefinition(headerFile)
                    If headerDef.GetSelfAttribute("Type", Nothing) = "Header" Then
                        Dim groups As ComponentAttributeGroup() = headerDef.GetCompositors("")
                        Dim isColorDropDownFound As Boolean = False
                        ' As in the language updater, a compositor with CommandName ThemeSelector
                        ' overrides this default id, and ThemeSelectorListItem compositors are
                        ' collected for removal.
                        Dim themeSelectorName As String = "ThemeSelector"
                        Dim themeSelectorDropdownHandlerList As List(Of String) = New List(Of String)()
                        For Each group As ComponentAttributeGroup In groups
                            Dim pta As PassthroughValue = group.GetRawPassthroughAttributeValueWithType("CommandName", True)

                            If pta IsNot Nothing Then
                                If pta.Value.ToLowerInvariant() = "ThemeSelector".ToLowerInvariant() Then
                                    themeSelectorName = group.Name
                                    isColorDropDownFound = True
                                ElseIf pta.Value.ToLowerInvariant() = "ThemeSelectorListItem".ToLowerInvariant() Then
                                    themeSelectorDropdownHandlerList.Add(group.Name)
                                End If
                            End If
                        Next

                        ' Without a theme selector compositor nothing is changed or saved.
                        If isColorDropDownFound Then
                            ' remove the existing theme option item handlers before the drop down list is rebuilt
                            If themeSelectorDropdownHandlerList IsNot Nothing AndAlso themeSelectorDropdownHandlerList.Count > 0 Then
                                For Each groupName As String In themeSelectorDropdownHandlerList
                                    headerDef.RemoveCompositor(groupName, False)
                                Next
                            End If

                            Dim dropdownlistFound As Boolean = False
                            Dim data As Object = headerDef.GetLayoutDefinition()
                            If Not String.IsNullOrEmpty(CStr(data)) Then
                                Dim layout As LayoutDefinition = LayoutDefinition.GetLayoutFromString(CStr(data))

                                If layout IsNot Nothing Then
                                    ' you will find the drop down in one of the control
                                    For Each dataLayout As DataLayout In layout.Layout
                                        For Each dataLayoutrow As RowControl In dataLayout.Row
                                            For Each dataLayoutcell As ColumnControl In dataLayoutrow.Cell
                                                ' Candidate cells are found by a case-insensitive
                                                ' substring test on the selector name and are then
                                                ' parsed as ASPX markup.
                                                If dataLayoutcell.Value.ToLowerInvariant().Contains(themeSelectorName.ToLowerInvariant()) Then
                                                    ' parse this html
                                                    Dim aspxParser As New Parser.ASPXParser()
                                                    aspxParser.Parse(dataLayoutcell.Value)
                                                    Dim document As Parser.Document = aspxParser.GetRoot()
                                                    If document IsNot Nothing AndAlso document.ChildTags IsNot Nothing AndAlso document.ChildTags.Count > 0 Then
                                                        For Each tag As Parser.Tag In document.ChildTags
                                                            If tag.TagType = Parser.TagType.Begin AndAlso tag.Prefix IsNot Nothing AndAlso tag.Prefix.Trim() <> "" AndAlso tag.Prefix.ToLower(System.Globalization.CultureInfo.InvariantCulture) = "asp" Then
                                                                If tag.LocalName.ToLowerInvariant() = "dropdownlist" AndAlso tag.Attributes("id") IsNot Nothing AndAlso tag.Attributes("id").Value.ToLowerInvariant() = themeSelectorName.ToLowerInvariant() Then
                                                                    ' Old items are gathered into a separate list before
                                                                    ' removal, so ChildTags is not modified while it is
                                                                    ' being enumerated.
                                                                    If tag.ChildTags.Count > 0 Then
                                                                        Dim listItems As New List(Of Parser.Tag)()
                                                                        For Each listItem As Parser.Tag In tag.ChildTags
                                                                            listItems.Add(listItem)
                                                                        Next

                                                                        If listItems.Count > 0 Then
                                                                            For Each listItem As Parser.Tag In listItems
                                                                                tag.ChildTags.Remove(listItem)
                                                                            Next
                                                                        End If
                                                                    End If
                                                                    ' Unlike the language list, a single color is
                                                                    ' enough; any non-empty list rebuilds the drop-down.
                                                                    If availableColors IsNot Nothing AndAlso availableColors.Count > 0 Then
                                                                        For Each color As String In availableColors
                                                                            Dim listItem As New Parser.Tag(tag, Parser.TagType.Begin)
                                                                            listItem.Name = "asp:listitem"
                                                                            Dim endTag As New Parser.Tag(tag, Parser.TagType.End)
                                                                            endTag.Name = listItem.Name
                                                                            ' Only spaces are replaced in the id, and value and
                                                                            ' text both carry the raw color. Color Dark Blue
                                                                            ' with the default name gives id
                                                                            ' ThemeSelectorDark_BlueListItem, with value and
                                                                            ' text Dark Blue.
                                                                            listItem.UpdateAttribute("id", themeSelectorName + color.Replace(" ", "_") + "ListItem")
                                                                            listItem.UpdateAttribute("value", color)
                                                                            listItem.UpdateAttribute("text", color)

                                                                        Next
                                                                    End If
                                                                    dropdownlistFound = True
                                                                    GoTo EndLoop
                                                                End If
                                                            End If
                                                            If dropdownlistFound Then
                                                                GoTo EndLoop
                                                            End If
                                                        Next
                                                    End If
' Shared by the jump and the normal loop exit; the candidate cell always receives the
' re-serialized markup.
EndLoop:
                                                    ' assign the parser output back to the item in xml 
                                                    dataLayoutcell.Value = document.ToString()
                                                End If
                                                If dropdownlistFound Then
                                                    Exit For
                                                End If
                                            Next
                                            If dropdownlistFound Then
                                                Exit For
                                            End If
                                        Next
                                        If dropdownlistFound Then
                                            Exit For
                                        End If
                                    Next
                                    ' Stored even when no drop-down matched, so removed handlers
                                    ' alone still count as a change.
                                    data = layout.GetXMLstring()
                                    headerDef.SetLayoutDefinition(CStr(data), True)
                                    ' The file is written only when the XML differs from disk and
                                    ' IsWriteAllowed permits it.
                                    If Not AreFileAndStringIdentical(headerFile, headerDef.ToStrXml()) Then
                                        If IsWriteAllowed(headerFile, False, True, "saved", False) Then
                                            headerDef.PrintToFile(headerFile)
                                        End If
                                    End If
                                End If
                            End If

                        End If
                    End If
                End If
            Catch ex As Exception
            End Try
        End Sub

        ''' <summary>
        ''' Copies every top-level file of the project template's Images folder into the
        ''' application's Images folder. In testMode it only lists the destinations IsWriteAllowed
        ''' refuses. The template path depends on the application's code language and the Visual
        ''' Studio version.
        ''' </summary>
        Friend Shared Function ReplaceImagesFromProjectTemplate(ByVal applicationSourcePath As String, ByVal testMode As Boolean) As List(Of String)
            Dim currentCultureTemplateDir As String = CommonUtils.GetProjectTemplatePath(ApplicationFunctions.GetApplicationCodeLanguage(), ProjectUtils.GetVisualStudioVersion())
            Dim applicationImagesDir As String = applicationSourcePath + "\Images"

            Dim writeFailedList = New List(Of String)()
            Dim projectImagesPath As String = Path.Combine(currentCultureTemplateDir, "Images")
            ' For the modern family the ImagesModern folder is used instead. String.Replace
            ' changes each occurrence of \Images in the path, so ...\Template\Images becomes
            ' ...\Template\ImagesModern.
            If SharedUtils.IsModernFamily() Then
                projectImagesPath = projectImagesPath.Replace("\Images", "\ImagesModern")
            End If
            ' A missing template folder returns the empty list before anything is created.
            If Not Directory.Exists(projectImagesPath) Then
                Return writeFailedList
            End If
            ' The destination folder is created even in testMode.
            If Not Directory.Exists(applicationImagesDir) Then
                Directory.CreateDirectory(applicationImagesDir)
            End If
            Dim allFiles As String() = Directory.GetFiles(projectImagesPath, "*", SearchOption.TopDirectoryOnly)
            For Each imageFile As String In allFiles
                Dim imageFileName = Path.GetFileName(imageFile)
                ' The destination keeps the template file's name, so Images\Arrow.gif in the
                ' template goes to Images\Arrow.gif under the application source path.
                Dim appFilename As String = Path.Combine(applicationImagesDir, imageFileName)
                ' Every template file is handled whether or not it already exists in the
                ' application; whether an existing file gets replaced is left to
                ' CopyFileConditionally.
                If testMode Then
                    If Not IsWriteAllowed(appFilename, False, False, "saved", False) Then
                        writeFailedList.Add(appFilename)
                    End If
                Else
                    CopyFileConditionally(imageFile, appFilename, True, False)
                End If
            Next
            ' Outside testMode nothing is added, so this list is returned empty.
            Return writeFailedList
        End Function

        ''' <summary>
        ''' Copies one theme's images, header and footer pages, and shared pages and definitions
        ''' into an application, then delegates style sheets and report defaults to the helpers. It
        ''' returns the destination paths that testMode found unwritable, together with the lists
        ''' those helpers return. A file is copied only when the destination is missing or
        ''' overwriteFiles is set, and ignoreLogo additionally protects the logo.
        ''' </summary>
        Friend Shared Function CopyThemeFiles(ByVal applicationSourcePath As String, ByVal themeName As String, _
                                              ByVal ignoreHeaderFooter As Boolean, ByVal overwriteFiles As Boolean, _
                                              ByVal ignoreLogo As Boolean, _
                                              Optional ByVal ignoreSharedFolder As Boolean = False, Optional ByVal appVer As System.Version = Nothing, Optional ByVal ForceRTLflg As Boolean = False, Optional ByVal testMode As Boolean = False, Optional ByVal rightToLeft As String = "", Optional ByVal replaceStyleCSS As Boolean = True) As List(Of String)
            Dim isCameleonTheme As Boolean = SharedUtils.IsCameleonTheme(themeName)

            Dim reportDefaultsList, tempList As List(Of String)

            Dim writeFailedList As List(Of String) = New List(Of String)()

            Dim isAppThemeRightToLeft As Boolean
            ' Theme images come from the theme's Images folder and go to the Images folder under
            ' the application source path.
            Dim projectPath As String = SharedUtils.GetDesignThemesPath(themeName & "\Images", "")
            Dim applicationPath As String = applicationSourcePath & "\Images"
            Dim imagesToSkip() As String = {}
            ' With ignoreLogo, logo.gif is matched against the lowercased file name, so Logo.GIF
            ' is protected as well.
            If ignoreLogo Then
                imagesToSkip = New String() {"logo.gif"}
            End If
            ' These two shared pages are never copied from the theme, whatever overwriteFiles
            ' says.
            Dim fileToSkipForShared = New String() {"signin.html", "signout.html"}

            If System.IO.Directory.Exists(projectPath) Then
                If Not System.IO.Directory.Exists(applicationPath) Then
                    System.IO.Directory.CreateDirectory(applicationPath)
                End If

                Dim files As String() = System.IO.Directory.GetFiles(projectPath)
                For Each sourceFile As String In files
                    ' Each file starts from the caller's overwrite choice; the logo only loses the
                    ' overwrite, so a missing logo.gif is still copied.
                    Dim overwriteImage As Boolean = overwriteFiles
                    Dim fileName As String = System.IO.Path.GetFileName(sourceFile)
                    If Array.IndexOf(imagesToSkip, BaseClasses.Utils.StringUtils.InvariantLCase(fileName)) >= 0 Then
                        overwriteImage = False ' don't overwrite logo pages
                    End If
                    ' Copy when the destination is missing or overwriting is allowed. For example,
                    ' with overwriteFiles False an existing Images\Banner.gif is left alone, while
                    ' a file new to the application is added.
                    If Not File.Exists(applicationPath & "\" & fileName) OrElse overwriteImage Then
                        Dim desFileName As String = applicationPath & "\" & System.IO.Path.GetFileName(fileName)
                        If testMode Then
                            If Not IsWriteAllowed(desFileName, False, False, "saved", False) Then
                                writeFailedList.Add(desFileName)
                            End If
                        Else
                            CopyFileConditionally(sourceFile, desFileName, True, False)
                        End If
                    End If
                Next
            End If
            Dim headerPath As String
            Dim applicationHeaderPath As String
            ' Header and footer pages are handled unless ignoreHeaderFooter is set, and only
            ' *.html files are taken from the theme's Header and Footer folder.
            If Not ignoreHeaderFooter Then

                headerPath = SharedUtils.GetDesignThemesPath(themeName & "\Header and Footer", "")
                applicationHeaderPath = applicationSourcePath & "\Header and Footer"
                If System.IO.Directory.Exists(headerPath) Then
                    If Not System.IO.Directory.Exists(applicationHeaderPath) Then
                        System.IO.Directory.CreateDirectory(applicationHeaderPath)
                    End If

                    Dim files As String() = System.IO.Directory.GetFiles(headerPath, "*.html")
                    For Each sourceFile As String In files
                        Dim fileName As String = System.IO.Path.GetFileName(sourceFile)
                        ' Same rule as for images: copy when missing or when overwriteFiles is
                        ' set, and in testMode only record refused writes.
                        If Not File.Exists(applicationHeaderPath & "\" & fileName) OrElse overwriteFiles Then
                            Dim desFileName As String = applicationHeaderPath & "\" & fileName
                            If testMode Then
                                If Not IsWriteAllowed(desFileName, False, False, "saved", False) Then
                                    writeFailedList.Add(desFileName)
                                End If
                            Else
                                CopyFileConditionally(sourceFile, desFileName, True, False)
                            End If
                        End If
                    Next
                End If
            End If

            ' The theme's Shared folder is copied in two passes, HTML pages first and then XML
            ' component definitions. Both passes skip signin.html and signout.html and follow the
            ' missing-or-overwrite rule.
            If Not ignoreSharedFolder Then
                Dim sharedProjectPath As String = SharedUtils.GetDesignThemesPath(themeName & "\Shared", "")
                Dim applicationSharedPath As String = applicationSourcePath & "\Shared"
                If System.IO.Directory.Exists(sharedProjectPath) Then
                    If Not System.IO.Directory.Exists(applicationSharedPath) Then
                        System.IO.Directory.CreateDirectory(applicationSharedPath)
                    End If

                    Dim sharedfiles As String() = System.IO.Directory.GetFiles(sharedProjectPath, "*.html")
                    For Each sourceFile As String In sharedfiles
                        Dim fileName As String = System.IO.Path.GetFileName(sourceFile)
                        ' The skip list is compared with the lowercased file name, so SignIn.html
                        ' is skipped too.
                        If Array.IndexOf(fileToSkipForShared, BaseClasses.Utils.StringUtils.InvariantLCase(fileName)) < 0 Then
                            If Not File.Exists(applicationSharedPath & "\" & fileName) OrElse overwriteFiles Then
                                Dim desFileName As String = applicationSharedPath & "\" & fileName
                                If testMode Then
                                    If Not IsWriteAllowed(desFileName, False, False, "saved", False) Then
                                        writeFailedList.Add(desFileName)
                                    End If
                                Else
                                    CopyFileConditionally(sourceFile, desFileName, True, False)
                                End If
                                ' After Pagination.html is placed, its text is patched so that
                                ' FindControl looks up _PageSizeButton instead of PageSizeButton.
                                ' The file is rewritten as UTF8 only when the old call is present.
                                ' Both this EndsWith test and the text match are case-sensitive,
                                ' so a file named pagination.html is not patched.
                                If desFileName.EndsWith("\Pagination.html") Then
                                    Dim strB As StringBuilder = New StringBuilder(CommonUtils.ReadTextFile(desFileName))
                                    Dim fileContents As String = strB.ToString
                                    Dim version As DesignerSettings.WhichFrameworkVersion = AppInfoSettings.Current.GetFrameworkFromString()
                                    If fileContents.IndexOf("FindControl(""PageSizeButton"")", StringComparison.InvariantCulture) >= 0 Then
                                        fileContents = fileContents.Replace("FindControl(""PageSizeButton"")", "FindControl(""_PageSizeButton"")")
                                        If testMode Then
                                            If Not IsWriteAllowed(desFileName, False, False, "saved", False) Then
                                                writeFailedList.Add(desFileName)
                                            End If
                                        Else
                                            SharedUtils.WriteTextFile(desFileName, fileContents, False, True, "UTF8")
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    Next

                    ' copy all component definitions from Themes\<ThemeName>\Shared\* to Project\Shared\.
                    Dim sharedComponentDefinitionFiles As String() = System.IO.Directory.GetFiles(sharedProjectPath, "*.xml")
                    For Each sourceFile As String In sharedComponentDefinitionFiles
                        Dim fileName As String = System.IO.Path.GetFileName(sourceFile)
                        If Array.IndexOf(fileToSkipForShared, BaseClasses.Utils.StringUtils.InvariantLCase(fileName)) < 0 Then
                            ' Definitions already present in the application are kept unless
                            ' overwriteFiles is set.
                            If Not File.Exists(applicationSharedPath & "\" & fileName) OrElse overwriteFiles Then
                                Dim desFileName As String = applicationSharedPath & "\" & fileName
                                If testMode Then
                                    If Not IsWriteAllowed(desFileName, False, False, "saved", False) Then
                                        writeFailedList.Add(desFileName)
                                    End If
                                Else
                                    CopyFileConditionally(sourceFile, desFileName, True, False)
                                End If
                            End If
                        End If
                    Next
                End If
            End If
            ' Right-to-left is chosen in priority order: a non-empty rightToLeft string wins, then
            ' ForceRTLflg, then the application's own theme setting for appVer.
            If rightToLeft = "" Then
                If ForceRTLflg = True Then
                    isAppThemeRightToLeft = True
                Else
                    isAppThemeRightToLeft = SharedUtils.IsAppThemeRightToLeft(applicationSourcePath, appVer)
                End If

            Else
                ' Convert.ToBoolean accepts True or False in any letter case and throws
                ' FormatException for other text, which nothing here catches.
                isAppThemeRightToLeft = Convert.ToBoolean(rightToLeft)
            End If
            ' Style sheet copying receives the resolved direction and replaceStyleCSS, and its
            ' returned list is merged directly.
            writeFailedList.AddRange(ProjectUtils.CopyStyleSheets(testMode, applicationSourcePath, themeName, isAppThemeRightToLeft, overwriteFiles, replaceStyleCSS))
            ' PDF report defaults are handled first, then Word report defaults; each list is
            ' merged only when it is non-empty.
            reportDefaultsList = CopyThemeReportDefaultsFile(applicationSourcePath, themeName, overwriteFiles, testMode)
            If reportDefaultsList IsNot Nothing AndAlso reportDefaultsList.Count > 0 Then
                writeFailedList.AddRange(reportDefaultsList)
            End If
            tempList = CopyThemeWordReportDefaultsFile(applicationSourcePath, themeName, overwriteFiles, testMode)
            If tempList IsNot Nothing AndAlso tempList.Count > 0 Then
                writeFailedList.AddRange(tempList)
            End If
            ' Paths appear in the order the stages checked them: images, header and footer, shared
            ' pages, style sheets, then report defaults.
            Return writeFailedList
        End Function

        ''' <summary>
        ''' Generates Images.skin and ImageButtons.skin in the theme's current style directory, with
        ''' one skin entry for each file in its Images subfolder. Both files are recreated from
        ''' scratch on every call. Nothing is written when the Images subfolder is missing.
        ''' </summary>
        Friend Shared Sub CreateSkinFiles(ByVal themeName As String)
            Dim imagefileSkinString As String
            Dim imageButtonSkinString As String
            Dim contentImageSkinName As String = SharedUtils.GetApplicationCurrentStyleDirectory(themeName, False) & "\Images.skin"
            Dim contentImageButtonSkinName As String = SharedUtils.GetApplicationCurrentStyleDirectory(themeName, False) & "\ImageButtons.skin"
            Dim imageDirectoryPath As String = SharedUtils.GetApplicationCurrentStyleDirectory(themeName, False) & "\Images"
            Dim imageDirectoryInfo As New DirectoryInfo(imageDirectoryPath)
            Dim streamWriter As StreamWriter

            ' The skin file paths are computed before this check, but neither file is opened
            ' unless the folder exists.
            If Not System.IO.Directory.Exists(imageDirectoryPath) Then Exit Sub

            ' Passing False for append truncates any existing Images.skin; the header lines that
            ' follow form an ASP.NET comment block only.
            streamWriter = New StreamWriter(contentImageSkinName, False, System.Text.Encoding.UTF8)

            streamWriter.WriteLine("<%--")
            streamWriter.WriteLine("Default skin template. The following skins are provided as examples only.")
            streamWriter.WriteLine("")
            streamWriter.WriteLine("1. Named control skin. The SkinId should be uniquely defined because")
            streamWriter.WriteLine("  duplicate(SkinId) 's per control type are not allowed in the same theme.")
            streamWriter.WriteLine("")
            streamWriter.WriteLine("<asp:GridView runat=""server"" SkinId=""gridviewSkin"" BackColor=""White"" >")
            streamWriter.WriteLine("  <AlternatingRowStyle BackColor=""Blue"" />")
            streamWriter.WriteLine("</asp:GridView>")
            streamWriter.WriteLine("")
            streamWriter.WriteLine("2. Default skin. The SkinId is not defined. Only one default")
            streamWriter.WriteLine("  control skin per control type is allowed in the same theme.")
            streamWriter.WriteLine("")
            streamWriter.WriteLine("<asp:Image runat=""server"" ImageUrl=""../images/image1.jpg"" />")
            streamWriter.WriteLine("--%>")
            streamWriter.WriteLine("")
            For Each image As FileInfo In imageDirectoryInfo.GetFiles()
                ' The extension comparison is case-sensitive, so .PNG files still get an entry
                ' while .scc and .png files do not.
                If image.Extension <> ".scc" AndAlso image.Extension <> ".png" Then
                    ' For example, Banner.gif yields <asp:Image runat="server"
                    ' ImageUrl="Images/Banner.gif" skinid="Banner" />. Files that share a base
                    ' name, such as a.gif and a.jpg, yield the same skinid.
                    imagefileSkinString = ("<asp:Image runat=""server"" ImageUrl=""Images/" + (image.Name + """ skinid=""" + (Path.GetFileNameWithoutExtension(image.FullName) + """ />")))
                    streamWriter.WriteLine(imagefileSkinString)
                End If
            Next

            ' Flush then Close completes Images.skin before the same variable is reused for the
            ' second file.
            streamWriter.Flush()
            streamWriter.Close()

            ' ImageButtons.skin repeats the same header and filter but emits asp:ImageButton
            ' entries instead of asp:Image.
            streamWriter = New StreamWriter(contentImageButtonSkinName, False, System.Text.Encoding.UTF8)
            streamWriter.WriteLine("<%--")
            streamWriter.WriteLine("Default skin template. The following skins are provided as examples only.")
            streamWriter.WriteLine("")
            streamWriter.WriteLine("1. Named control skin. The SkinId should be uniquely defined because")
            streamWriter.WriteLine("  duplicate(SkinId) 's per control type are not allowed in the same theme.")
            streamWriter.WriteLine("")
            streamWriter.WriteLine("<asp:GridView runat=""server"" SkinId=""gridviewSkin"" BackColor=""White"" >")
            streamWriter.WriteLine("  <AlternatingRowStyle BackColor=""Blue"" />")
            streamWriter.WriteLine("</asp:GridView>")
            streamWriter.WriteLine("")
            streamWriter.WriteLine("2. Default skin. The SkinId is not defined. Only one default")
            streamWriter.WriteLine("  control skin per control type is allowed in the same theme.")
            streamWriter.WriteLine("")
            streamWriter.WriteLine("<asp:Image runat=""server"" ImageUrl=""../images/image1.jpg"" />")
            streamWriter.WriteLine("--%>")
            streamWriter.WriteLine("")
            ' The folder is enumerated again rather than reusing the first listing.
            For Each image As FileInfo In imageDirectoryInfo.GetFiles()

                If image.Extension <> ".scc" AndAlso image.Extension <> ".png" Then
                    imageButtonSkinString = ("<asp:ImageButton runat=""server"" ImageUrl=""Images/" + (image.Name + """ skinid=""" + (Path.GetFileNameWithoutExtension(image.FullName) + """ />")))
                    streamWriter.WriteLine(imageButtonSkinString)
                End If

            Next

            streamWriter.Flush()
            streamWriter.Close()
        End Sub
        ''' <summary>
        ''' Copies the theme's PDF.report into the application's Reports folder when it is missing
        ''' there or overwriteFiles is set. In testMode it only records the destination if
        ''' IsWriteAllowed refuses it. The Reports folder is created in every mode, even when the
        ''' theme has no PDF.report.
        ''' </summary>
        Friend Shared Function CopyThemeReportDefaultsFile(ByVal applicationSourcePath As String, ByVal themeName As String, ByVal overwriteFiles As Boolean, Optional ByVal testMode As Boolean = False) As List(Of String)
            Dim writeFailedList As List(Of String) = New List(Of String)()
            Dim version As DesignerSettings.WhichFrameworkVersion = AppInfoSettings.Current.GetFrameworkFromString()
            Dim themePDFReportDefaultFilePath As String = SharedUtils.GetDesignThemesPath(themeName, "PDF.report")
            Dim contentReportsFolderPath As String = applicationSourcePath & "\Reports"
            Dim applicationPDFReportDefaultFilePath As String = contentReportsFolderPath & "\PDF.report"
            If Not System.IO.Directory.Exists(contentReportsFolderPath) Then
                System.IO.Directory.CreateDirectory(contentReportsFolderPath)
            End If
            ' A theme without PDF.report leaves the application file untouched and returns an
            ' empty list.
            If File.Exists(themePDFReportDefaultFilePath) Then
                If Not File.Exists(applicationPDFReportDefaultFilePath) OrElse overwriteFiles Then
                    If testMode Then
                        If Not IsWriteAllowed(applicationPDFReportDefaultFilePath, False, False, "saved", False) Then
                            writeFailedList.Add(applicationPDFReportDefaultFilePath)
                        End If
                    Else
                        CopyFileConditionally(themePDFReportDefaultFilePath, applicationPDFReportDefaultFilePath, True, False)
                        ' After a real copy, SetFileReadOnly is called with False on the copied
                        ' file.
                        BaseClasses.Utils.FileUtils.SetFileReadOnly(applicationPDFReportDefaultFilePath, False)
                    End If
                End If
            End If

            ' Paths are added only in testMode, so non-test calls always return an empty list.
            Return writeFailedList
        End Function
    End Class
End Namespace
