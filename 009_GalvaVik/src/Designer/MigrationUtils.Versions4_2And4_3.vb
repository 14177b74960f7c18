' Upgrades a generated web application to versions 4.2.0, 4.2.1 and 4.3.0 by editing its files in
' place. Each Migrate_ step exits early when _appVersion is already at or above its version.
' Otherwise it deletes obsolete files, rebuilds or patches Web.Config from the project template,
' and records the current time under RegenerateFilesOlderThan. The 4.2.0 step also recopies theme
' files, patches HTML pages for the detail popup, and adds passthrough attributes to component
' definition files. In TestMode, the Web.Config Save calls and component definition writes are
' skipped and unwritable paths are collected in ReadOnlyFiles. The remaining helpers scan HTML for
' nested beginGenTable/endGenTable markers, tag filter and pagination tables with region ids, and
' replace or insert header buttons.
Imports System
Imports System.IO
Imports System.Collections
Imports System.Collections.Generic
Imports System.Web.Configuration
Imports System.Text

Imports Microsoft.VisualBasic
Imports BaseClasses
Imports BaseClasses.Data
Imports BaseClasses.Data.SqlProvider
Imports BaseClasses.Utils
Imports GalvaVik.Designer.Cdf
Imports GalvaVik.DatabaseUtils
Imports GalvaVik.DesignerUI.PageBuilder
Imports GalvaVik.Designer.Cdf.ComponentDefinitionTypes

Namespace Designer
    Friend Partial Class MigrationUtils

        ''' <summary>
        ''' Returns the contents of a GEN:Table tag within html content, 
        ''' starting at startIndex.
        ''' </summary>
        Private Function GetGenTableContents(ByVal htmlContent As String, ByVal startIndex As Integer) As String
            ' Callers treat the empty string as "no table here", and RemoveCollapsibleButton
            ' checks for zero length before editing anything.
            If IsNothing(htmlContent) OrElse htmlContent.Equals("") OrElse startIndex < 0 Then Return ""

            Dim indexBeginTag As Integer
            Dim indexEndTag As Integer
            Dim beginTagCount As Integer = 1

            ' Searches run on an upper-cased copy so matching ignores case, but the final
            ' Substring cuts the original string with these indexes, so both copies must have the
            ' same length.
            Dim upperHtmlContent As String = StringUtils.InvariantUCase(htmlContent)
            'Find the index of the first beginTag
            indexBeginTag = upperHtmlContent.IndexOf(StringUtils.InvariantUCase(beginGenTable), startIndex, StringComparison.InvariantCulture)
            ' This stays -1 until the matching closing marker is found.
            indexEndTag = -1
            ' A negative index means no begin marker exists at or after startIndex.
            If indexBeginTag >= 0 Then
                ' The loop keeps running while this is True and stops once the depth count reaches
                ' zero.
                Dim foundEndTag As Boolean = True
                Dim foundBeginTag As Integer = indexBeginTag
                ' Searching from one past the opening marker keeps it from being counted again as
                ' the next tag.
                Dim currentIndex As Integer = foundBeginTag + 1
                'Find the matching closing tag. While we encounter open and 
                'close tags, increment and decrement the count of openTags 
                'that haven't yet been closed. When this count goes to 0, we have found
                'the end tag corresponding to the start tag.
                While foundEndTag
                    ' foundBeginTag is passed ByRef and receives the position of whichever marker
                    ' came first, so it can hold the position of an end marker.
                    Dim nextTag As String = GetNextGenTableTag(htmlContent, currentIndex, foundBeginTag)
                    Dim upperNextTag As String = StringUtils.InvariantUCase(nextTag)

                    ' Worked example: an outer begin at 0, a nested begin at 20, and ends at 50
                    ' and 80 move the count 1→2→1→0, so the match is the end at 80.
                    If upperNextTag.Equals(StringUtils.InvariantUCase(beginGenTable)) Then
                        beginTagCount += 1
                    ElseIf upperNextTag.Equals(StringUtils.InvariantUCase(endGenTable)) Then
                        ' If neither marker is found before balancing (unbalanced markup), the
                        ' Else branch returns "" rather than a partial table.
                        beginTagCount -= 1
                    Else
                        'No begin/end tag found
                        Return ""
                    End If

                    ' A depth of zero means the outermost begin marker has just been closed.
                    If beginTagCount <= 0 Then
                        foundEndTag = False
                        indexEndTag = foundBeginTag
                    Else
                        ' The next search starts just past the marker that was found.
                        currentIndex = foundBeginTag + 1
                    End If
                End While

                ' The length runs through the whole closing marker. With a begin at 0, an end at
                ' 80 and an end marker of length L, it returns 80+L characters.
                Return htmlContent.Substring(indexBeginTag, indexEndTag - indexBeginTag + StringUtils.InvariantUCase(endGenTable).Length)
            Else
                'The startIndex is pointing beyond the last beginTag, so there are no more scrollTables.
                Return ""
            End If
        End Function

        ''' <summary>
        ''' Finds, whichever comes first, the next GEN:Table start or end tag 
        ''' in htmlContent starting at startIndex.
        ''' </summary>
        Private Function GetNextGenTableTag(ByVal htmlContent As String, ByVal startIndex As Integer, _
                                           ByRef foundIndex As Integer) As String
            ' On any early or not-found return, foundIndex is left unchanged.
            If IsNothing(htmlContent) OrElse htmlContent.Equals("") OrElse startIndex < 0 Then Return ""
            Dim indexBeginTag As Integer
            Dim indexEndTag As Integer
            Dim upperHtmlContent As String = StringUtils.InvariantUCase(htmlContent)

            'find begin and end tags and return the one which is found first
            indexBeginTag = upperHtmlContent.IndexOf(StringUtils.InvariantUCase(beginGenTable), startIndex, StringComparison.InvariantCulture)
            ' Both markers are searched for independently from the same start, and the one at the
            ' lower index wins.
            indexEndTag = upperHtmlContent.IndexOf(StringUtils.InvariantUCase(endGenTable), startIndex, StringComparison.InvariantCulture)
            ' With neither marker left, the caller gets "" and stops scanning.
            If indexBeginTag < 0 AndAlso indexEndTag < 0 Then
                Return "" 'didn't find any tag
            ElseIf indexBeginTag < 0 AndAlso indexEndTag >= 0 Then
                foundIndex = indexEndTag
                Return endGenTable
            ElseIf indexBeginTag >= 0 AndAlso indexEndTag < 0 Then
                foundIndex = indexBeginTag
                Return beginGenTable
            ElseIf indexBeginTag < indexEndTag Then
                foundIndex = indexBeginTag
                Return beginGenTable
            Else
                ' The marker fields themselves are returned, and GetGenTableContents upper-cases
                ' them before comparing.
                foundIndex = indexEndTag
                Return endGenTable
            End If
        End Function
        ''' <summary>
        ''' Determines whether this scrollTable can be converted to a pagingTable or not
        ''' </summary>
        ''' <returns>Returns false if the scrollTable cannot be converted to a pagingTable</returns>
        Private Function IsScrollTableType(ByVal tableContents As String) As Boolean
            ' Empty or missing content is never treated as a scrolling table.
            If IsNothing(tableContents) OrElse tableContents.Equals("") Then Return False

            ' Only the first FILE=" attribute in the table text is checked, even if nested tables
            ' have their own.
            Dim beginGenTableFileAttrName As String = StringUtils.InvariantUCase("FILE=""")
            Dim upperTableContents As String = StringUtils.InvariantUCase(tableContents)
            Dim indexBeginFileTag As Integer = upperTableContents.IndexOf(beginGenTableFileAttrName, StringComparison.InvariantCulture)
            If indexBeginFileTag >= 0 Then
                Dim endDoubleQuote As String = """"
                ' The closing quote is searched for after the opening quote, so the value can't
                ' end at that quote.
                Dim indexEndFileTag As Integer = upperTableContents.IndexOf(StringUtils.InvariantUCase(endDoubleQuote), indexBeginFileTag + beginGenTableFileAttrName.Length, StringComparison.InvariantCulture)
                If indexEndFileTag >= 0 Then
                    ' The slice includes both quotes, for example FILE="SCROLLING.HTML" from
                    ' file="Scrolling.html".
                    Dim fileTagDefinition As String = upperTableContents.Substring(indexBeginFileTag, indexEndFileTag - indexBeginFileTag + 1)
                    ' This is a substring test, so any FILE value that contains scrolling.html
                    ' qualifies.
                    If fileTagDefinition.IndexOf(StringUtils.InvariantUCase("scrolling.html"), StringComparison.InvariantCulture) >= 0 Then
                        Return True
                    End If
                End If
            End If

            ' A table without a FILE attribute, or with an unterminated one, counts as not
            ' scrolling.
            Return False
        End Function
        ''' <summary>
        ''' Replaces the collapsible button of the tables in the html file
        ''' with the toggle regions button.
        ''' </summary>
        ''' <param name="filePath">file path of the html file.</param>
        Private Sub RemoveCollapsibleButton(ByVal filePath As String)
            ' Any exception ends the method without rethrowing. Because the file is written only
            ' at the end, a failure partway leaves it unchanged on disk.
            Try
                ' This header cell marks the old collapsible button, and files without it are left
                ' untouched.
                Dim searchTableBeginTag As String = _
                    "<td class=""dialogHeaderExpandCollapseIcon"""

                Dim scrollTableEndTag As String = "</td>"
                ' upperContent is refreshed after every edit to fileContent, because all positions
                ' are found in the upper copy and then applied to the original.
                Dim fileContent As String = CommonUtils.ReadTextFile(filePath)
                Dim upperContent As String = StringUtils.InvariantUCase(fileContent)
                'First see if there is a collapsible button placeholder
                Dim indexBeginSearchTableTag As Integer = upperContent.IndexOf(StringUtils.InvariantUCase(searchTableBeginTag), StringComparison.InvariantCulture)
                ' The first match only gates processing; each table is searched separately below.
                If indexBeginSearchTableTag >= 0 Then
                    Dim contentWasModified As Boolean = False
                    Dim foundTable As Boolean = False

                    Dim indexBeginScrollTableTag As Integer
                    'Find all scroll tables
                    indexBeginScrollTableTag = upperContent.IndexOf(StringUtils.InvariantUCase(beginGenTable), StringComparison.InvariantCulture)
                    ' The search starts with the first table marker in the file.
                    If indexBeginScrollTableTag >= 0 Then
                        foundTable = True
                    End If
                    While foundTable
                        ' This is the whole outermost table starting here, including any nested
                        ' tables, or "" if its markers don't balance.
                        Dim scrollTable As String = GetGenTableContents(fileContent, indexBeginScrollTableTag)
                        Dim upperScrollTable As String = StringUtils.InvariantUCase(scrollTable)
                        'Remove the table and insert it again with the region ids
                        Dim isScrolledTableType As Boolean = IsScrollTableType(scrollTable)
                        ' Tables that point to scrolling.html keep their layout, while all other
                        ' non-empty tables get FilterRegion/PaginationRegion ids.
                        If Not isScrolledTableType AndAlso upperScrollTable.Length > 0 Then
                            ' Removing and then inserting at the same index swaps the table for
                            ' its id-tagged copy. Text after it shifts by the number of characters
                            ' added.
                            fileContent = fileContent.Remove(indexBeginScrollTableTag, upperScrollTable.Length)
                            Dim pagedTableLayout As String = Me.addIdsForTriStateButton(scrollTable)
                            fileContent = fileContent.Insert(indexBeginScrollTableTag, pagedTableLayout)

                            'Set the contentWasModified flag to true so you can "save"
                            'changes to this html file later.
                            contentWasModified = True
                            ' The upper copy is rebuilt so the header-cell search below sees the
                            ' shifted positions.
                            upperContent = StringUtils.InvariantUCase(fileContent)
                        End If

                        ' Is there an old collapsible button to remove? Only this table's own is searched.
                        indexBeginSearchTableTag = upperContent.IndexOf(StringUtils.InvariantUCase(searchTableBeginTag), indexBeginScrollTableTag, GetGenTableContents(fileContent, indexBeginScrollTableTag).Length, StringComparison.InvariantCulture)
                        ' The search above is bounded by the table's length recomputed after the
                        ' rewrite, so an empty table gives a count of zero, and the Length check
                        ' here also skips it.
                        If upperScrollTable.Length > 0 AndAlso indexBeginSearchTableTag >= 0 Then
                            'There is an old collapsible button. Remove it
                            Dim indexEndSearchTableTag As Integer = upperContent.IndexOf(StringUtils.InvariantUCase(scrollTableEndTag), indexBeginSearchTableTag, StringComparison.InvariantCulture)
                            ' The cell is taken to end at the first </td> after its start.
                            If indexEndSearchTableTag >= 0 Then
                                ' The removed length includes the closing tag. A cell starting at
                                ' 100 with </td> at 140 removes 140-100+5 = 45 characters.
                                Dim lengthOfScrollTableSearchTag As Integer = indexEndSearchTableTag - indexBeginSearchTableTag + scrollTableEndTag.Length
                                'Remove the old collapsible button
                                fileContent = fileContent.Remove(indexBeginSearchTableTag, lengthOfScrollTableSearchTag)
                                ' Scrolling tables lose the old button with no replacement, and
                                ' other tables get the toggle link in the same position.
                                If Not isScrolledTableType Then
                                    ' Add the show/Hide Button
                                    Dim toggleRegionsLink As String = _
                                        "<td class=""dheci"" valign=""middle""><a onclick=""toggleRegions(this);""><img id=""ToggleRegionIcon"" src=""../Images/ToggleHideFilters.gif"" border=""0"" alt=""Hide Filters""/></a></td>"
                                    ' The link goes exactly where the removed cell began, so the
                                    ' header keeps its column order.
                                    fileContent = fileContent.Insert(indexBeginSearchTableTag, toggleRegionsLink)
                                End If
                                'Set the contentWasModified flag to true so you can "save"
                                'changes to this html file later.
                                contentWasModified = True
                                upperContent = StringUtils.InvariantUCase(fileContent)
                            End If
                        End If
                        ' Check if there are any more tables to configure.
                        indexBeginScrollTableTag = upperContent.IndexOf(StringUtils.InvariantUCase(beginGenTable), indexBeginScrollTableTag + 1, StringComparison.InvariantCulture)
                        ' The next search starts one past this table's start, so nested table
                        ' markers inside it are also visited as tables of their own.
                        If indexBeginScrollTableTag >= 0 Then
                            foundTable = True
                        Else
                            foundTable = False
                        End If
                    End While

                    ' The file is written at most once, and only if some table or button changed.
                    If contentWasModified Then
                        WriteFile(filePath, fileContent, False)
                    End If

                End If

            Catch ex As Exception
                Dim exMessage As String = ex.Message
            End Try
        End Sub
        ''' <summary>
        ''' addids for  tristate toggle button
        ''' </summary>
        Private Function addIdsForTriStateButton(ByVal tableLayoutContent As String) As String
            ' Positions are found in this upper copy and used to insert into the original text.
            Dim upperContent As String = StringUtils.InvariantUCase(tableLayoutContent)
            Dim startIndex As Integer
            Dim indexTable As Integer
            'find out all the indexes
            Dim filterText As String = "<!-- Search & Filter Area -->"
            ' Each region is located by an HTML comment placed in front of it.
            Dim paginationText As String = "<!-- Pagination Area -->"
            Dim tableTag As String = "<table"
            Dim IdAttribute As String = " id="

            'DO for Filter region Area
            Dim filterRegionId As String = " id=""FilterRegion"" "
            ' The trailing space keeps the inserted id from running into the attribute that
            ' follows.
            Dim paginationRegionId As String = " id=""PaginationRegion"" "
            ' For the filter region, the tagged table is the last "<table" before the filter
            ' comment.
            startIndex = upperContent.IndexOf(StringUtils.InvariantUCase(filterText), StringComparison.InvariantCulture)
            If startIndex >= 0 Then
                ' LastIndexOf runs only over the text before the comment and gives -1 when no
                ' table precedes it, which skips the insert.
                Dim tableIndex As Object = upperContent.Substring(0, startIndex).LastIndexOf(StringUtils.InvariantUCase(tableTag), StringComparison.InvariantCulture)
                ' Any " id=" text between that "<table" and the comment, in any case, counts as an
                ' existing id and prevents the insert.
                If tableIndex >= 0 AndAlso upperContent.IndexOf(StringUtils.InvariantUCase(IdAttribute), CInt(tableIndex), CInt(startIndex - tableIndex), StringComparison.InvariantCulture) < 0 Then
                    ' The id goes straight after "<table", so "<table class=..." becomes "<table
                    ' id="FilterRegion"  class=...".
                    tableLayoutContent = tableLayoutContent.Insert(CInt(tableIndex + tableTag.Length), filterRegionId)
                    ' The copy is refreshed because the insert shifted every later position, which
                    ' the pagination search depends on.
                    upperContent = StringUtils.InvariantUCase(tableLayoutContent)
                End If
            End If

            'DO for Pagination  Area
            indexTable = upperContent.IndexOf(StringUtils.InvariantUCase(paginationText), StringComparison.InvariantCulture)
            ' For the pagination region, the tagged table is the first "<table" after the comment,
            ' unlike the backward search used for the filter region.
            If indexTable >= 0 Then
                Dim tableIndex As Object = upperContent.IndexOf(StringUtils.InvariantUCase(tableTag), indexTable + 1, StringComparison.InvariantCulture)
                If tableIndex >= 0 Then
                    Dim endBracket As String = ">"
                    ' The existing-id check covers only this tag's text, up to its first ">".
                    Dim indexEnd As Integer = upperContent.IndexOf(StringUtils.InvariantUCase(endBracket), tableIndex, StringComparison.InvariantCulture)
                    If indexEnd >= 0 AndAlso upperContent.IndexOf(StringUtils.InvariantUCase(IdAttribute), CInt(tableIndex), CInt(indexEnd - tableIndex), StringComparison.InvariantCulture) < 0 Then
                        ' This is the last edit, so the upper copy isn't refreshed afterwards.
                        tableLayoutContent = tableLayoutContent.Insert(CInt(tableIndex + tableTag.Length), paginationRegionId)
                    End If
                End If
            End If

            ' Content with neither comment, or with ids already present, is returned unchanged.
            Return tableLayoutContent
        End Function
        ''' <summary>
        ''' Replaces the collapsible buttons in page html files and adds the print button
        ''' placeholder to the html files that can contain it.
        ''' </summary>
        Private Function MigrateHtmlFiles() As Boolean
            ' Every .html file that FileUtils.FindFiles returns under _appPath is checked.
            Dim htmlFiles As New DirectoryInfo(_appPath)
            Dim htmlFiles2Upd As FileInfo() = FileUtils.FindFiles(htmlFiles, "*.html", True)
            For Each file As FileInfo In htmlFiles2Upd
                ' Only pages whose sibling .xml is of type Page have their collapsible buttons
                ' replaced.
                If Me.isUpdatableHtmlFile(file.FullName, True) Then
                    Me.RemoveCollapsibleButton(file.FullName)
                End If

                ' The two checks are independent, so each file is tested for both changes.
                If Me.canContainPrintButton(file.FullName) Then
                    Me.AddPrintButton(file.FullName)
                End If

            Next
        End Function
        ''' <summary>
        ''' Verifies whether the page type of the htmlFile can contain the printButton.
        ''' </summary>
        ''' <param name="htmlFilePath">file path of the htmlFile.</param>
        ''' <returns>Returns true if the page type of htmlFile is 'Header'; Otherwise, false</returns>
        Private Function canContainPrintButton(ByVal htmlFilePath As String) As Boolean
            ' The page type lives in the .xml file that shares the .html file's folder and base
            ' name.
            Dim xmlFilePath As String

            'The file path is *.html
            'Replace the extension with ".xml" instead of ".html"
            If Not Path.HasExtension(htmlFilePath) OrElse Not StringUtils.InvariantUCase(Path.GetExtension(htmlFilePath)).Equals(StringUtils.InvariantUCase(".html")) Then
                Return False
            End If

            ' For example, Pages\Orders.html maps to Pages\Orders.xml.
            xmlFilePath = Path.GetDirectoryName(htmlFilePath) + "\" + Path.GetFileNameWithoutExtension(htmlFilePath) + ".xml"
            If Not IO.File.Exists(xmlFilePath) Then
                Return False
            End If

            Dim fileContents As String = SharedUtils.GetFileContent(xmlFilePath)
            ' An .xml file whose IsType check for Header passes qualifies for the print
            ' placeholder.
            Return Me.IsType("Header", fileContents)
        End Function
        ''' <summary>
        ''' Verifies whether the app file is a valid page type
        ''' </summary>
        ''' <param name="filePath">file path of the Updating html file.</param>
        ''' <returns>Returns true if the page type is 'Page', or if isIgnoreAscx is false</returns>
        Private Function isUpdatableHtmlFile(ByVal filePath As String, Optional ByVal isIgnoreAscx As Boolean = False) As Boolean
            Dim xmlFilePath As String

            'The file path is *.html
            'Replace the extension with ".xml" instead of ".html"
            If Not Path.HasExtension(filePath) OrElse Not StringUtils.InvariantUCase(Path.GetExtension(filePath)).Equals(StringUtils.InvariantUCase(".html")) Then
                Return False
            End If
            ' The sibling .xml path is built the same way as in canContainPrintButton.
            xmlFilePath = Path.GetDirectoryName(filePath) + "\" + Path.GetFileNameWithoutExtension(filePath) + ".xml"
            If Not IO.File.Exists(xmlFilePath) Then
                Return False
            End If

            Dim fileContents As String = SharedUtils.GetFileContent(xmlFilePath)
            ' With isIgnoreAscx set, the page must be of type Page. Otherwise any .html file with
            ' a sibling .xml counts as updatable.
            If (isIgnoreAscx) Then
                Dim IsPage As Boolean = Me.IsType("Page", fileContents)
                Return IsPage
            Else
                Return True
            End If
        End Function
        ''' <summary>
        ''' Inserts a print button placeholder comment right after the logo cell of a header page,
        ''' and writes the file only when it inserts it.
        ''' </summary>
        Private Sub AddPrintButton(ByVal filePath As String)
            ' Exceptions are swallowed, so a file that can't be read or written is simply skipped.
            Try
                Dim searchTableBeginTag As String = "<td class=""logoBG"">"
                Dim fileContent As String = CommonUtils.ReadTextFile(filePath)
                Dim upperContent As String = StringUtils.InvariantUCase(fileContent)
                Dim indexBeginGenPrintButtonTag As String = "<!-- InsertPrintButtonHere -->"
                ' Only the first logo cell in the file is used.
                Dim indexBeginSearchTableTag As Integer = upperContent.IndexOf(StringUtils.InvariantUCase(searchTableBeginTag), StringComparison.InvariantCulture)
                ' A file that already has the placeholder is skipped, so rerunning the migration
                ' doesn't add a second one.
                If upperContent.IndexOf(StringUtils.InvariantUCase(indexBeginGenPrintButtonTag), StringComparison.InvariantCulture) < 0 AndAlso indexBeginSearchTableTag >= 0 Then
                    'Find the end of the logo cell
                    Dim imageEndTag As String = "</td>"
                    'Add the print button placeholder after it
                    Dim indexEndImageTag As Integer = upperContent.IndexOf(StringUtils.InvariantUCase(imageEndTag), indexBeginSearchTableTag, StringComparison.InvariantCulture)
                    ' The placeholder is added only when a closing </td> follows the logo cell.
                    If indexEndImageTag > 0 Then
                        Dim indexEndOfExpandCollTag As Integer = indexEndImageTag + imageEndTag.Length
                        ' The insert point is just past the closing </td>, so the placeholder sits
                        ' between the logo cell and whatever follows it.
                        fileContent = fileContent.Insert(indexEndOfExpandCollTag, "<!-- InsertPrintButtonHere -->")
                        WriteFile(filePath, fileContent, False)

                    End If
                End If

            Catch ex As Exception
                Dim exMessage As String = ex.Message
            End Try
        End Sub


        Private Sub Migrate_4_2_0()
            ' Steps can run back to back: each one exits as soon as the application is already at
            ' or past its version.
            If _appVersion >= New Version(4, 2, 0) Then
                Exit Sub
            End If

            ' Web.Config is rebuilt before any files are deleted or copied.
            MigrateWebConfig4_2()

            ' Every .pdb file that FindFiles returns under the application folder is deleted.
            Dim pdbFiles As FileInfo() = FileUtils.FindFiles(New DirectoryInfo(_appPath), "*.pdb", True)

            For Each file As FileInfo In pdbFiles
                DeleteFile(file.FullName, True)
            Next

            ' The extension from GetFileExtension is appended to .aspx names to reach their
            ' code-behind files.
            Dim fileType As String = GetFileExtension()

            DeleteFile(_appPath & "\ApplicationWebForm.js", True)  'not necessary to migrate

            DeleteFile(_appPath & "\Shared\ExportFieldValue.aspx" & fileType, True)
            DeleteFile(_appPath & "\Shared\ShowCrystalReport.aspx", True)
            DeleteFile(_appPath & "\Shared\ShowCrystalReport.aspx" & fileType, True)

            ' The theme name is read from the application options for the Large device size.
            Dim themeFolder As String = CStr(AppInfoSettings.Current.GetOptionValue("Theme", Nothing, Cdf.Constants.DeviceSizeEnum.Large))
            ' Copy the modified .js and .css files
            Dim readOnlyThemeFiles As List(Of String) = AppWizardUtils.CopyThemeFiles(_appPath, themeFolder, True, True, True, True, _appVersion, False, TestMode, "", True)
            ' Paths returned by CopyThemeFiles are appended to ReadOnlyFiles, and a null or empty
            ' result adds nothing.
            If Not IsNothing(readOnlyThemeFiles) AndAlso readOnlyThemeFiles.Count > 0 Then
                ReadOnlyFiles.AddRange(readOnlyThemeFiles)
            End If

            ' On framework 1.1, an AjaxPro reference is added to the rsp file and, if present, the
            ' VS project. On 2.0 or 3.5, the Atlas assembly is deleted instead.
            If ApplicationFunctions.IsFrameWork11() Then
                ProjectUtils.UpdateRspFile("Ajaxpro.dll")

                ' update the vs project files
                Dim vsProjectFileName As String = GetVSProjectFileName()

                If IO.File.Exists(vsProjectFileName) Then
                    ' Update the vs project
                    Dim vsPrjFile As New VSProjectFile()
                    ' The reference name, assembly name and relative hint path are passed to the
                    ' project file before it is saved.
                    vsPrjFile.AddBuildReference("Ajaxpro.dll", "Ajaxpro", ".\bin\AjaxPro.dll", False)
                    vsPrjFile.Save(True, False)
                End If

            ElseIf ApplicationFunctions.IsFrameWork20() OrElse ApplicationFunctions.IsFrameWork35() Then
                DeleteFile(_appPath & "\Bin\Microsoft.Web.Atlas.dll", True)
            End If

            ' HTML pages are patched before the component definitions are updated.
            MigrateHtmlForAjax()

            Me.ProcessCbfFiles_4_2()

            ' The current time is stored in DateTime.ToBinary form under RegenerateFilesOlderThan.
            AppInfoSettings.Current.SetOptionValue("RegenerateFilesOlderThan", System.DateTime.Now.ToBinary(), Nothing, Cdf.Constants.DeviceSizeEnum.Large)

        End Sub


        Private Sub MigrateWebConfig4_2()
            ' Web.Config is read before it is overwritten so its old nodes can be carried over.
            Dim configPath As String = _appPath & "\Web.Config"
            Dim content As String = CommonUtils.ReadTextFile(configPath)

            ' The old settings are parsed from the captured text, so they survive the overwrite
            ' below.
            Dim webConfig As New WebConfigSettings(content)

            Dim templatePath As String
            templatePath = ApplicationFunctions.GetApplicationProjectTemplatePath() & "\Web.Config"
            Dim templateContent As String = CommonUtils.ReadTextFile(templatePath)

            ' The template's {ProjectNamespace} placeholder is replaced with the application
            ' namespace.
            Dim newWebConfigContent As String = templateContent.Replace("{ProjectNamespace}", ApplicationFunctions.GetApplicationNamespace())
            ' This write happens regardless of TestMode and replaces the old file with the
            ' template text.
            WriteFile(configPath, newWebConfigContent, False)

            Dim newWebConfig As New WebConfigSettings(False)

            ' The whole appSettings element is copied from the old settings, followed by
            ' system.web globalization.
            Dim appSettingsNode As System.Xml.XmlNode = webConfig.GetConfigurationElement("appSettings")
            newWebConfig.SetConfigurationElement("appSettings", appSettingsNode)

            'Migrating the globalization element from the old config to the new config

            Dim system_web_globalizationNode As System.Xml.XmlNode = webConfig.GetSystemElement("globalization")
            newWebConfig.SetSystemElement("globalization", system_web_globalizationNode)

            ' In TestMode nothing is saved, and the path is recorded only if it can't be written.
            If TestMode Then
                If Not PageUtils.IsWriteAllowed(newWebConfig.FilePath, False, False, "saved", False) Then
                    ReadOnlyFiles.Add(newWebConfig.FilePath)
                End If
            Else
                newWebConfig.Save(True)
            End If

            ' The message is shown whether or not a save occurred.
            ShowMigrationMessage(configPath)

        End Sub

        Private Sub ProcessCbfFiles_4_2()
            Dim fileName As String
            ' The capacity of 100 is only an initial size and doesn't cap the file count.
            Dim cbfFileNames As ArrayList = New ArrayList(100)
            Dim listViewPTAttrs As ArrayList
            Dim dataViewPTAttrs As ArrayList

            ' GetCbfFileNames fills the list passed to it.
            GetCbfFileNames(cbfFileNames)

            ' Query lists pick compositors by attribute, and the paired lists give defaults to add
            ' where missing. Literal list fields get popup settings, Label fields get the same
            ' set, and Image fields get image popup settings.
            listViewPTAttrs = New ArrayList(2)
            listViewPTAttrs.Add(New NameValuePair("Type", "FieldValue"))
            listViewPTAttrs.Add(New NameValuePair("FieldDisplayStyle", "Literal"))

            Dim dataViewLabelPTAttrs As ArrayList
            dataViewLabelPTAttrs = New ArrayList(2)
            dataViewLabelPTAttrs.Add(New NameValuePair("Type", "FieldValue"))
            dataViewLabelPTAttrs.Add(New NameValuePair("FieldDisplayStyle", "Label"))

            dataViewPTAttrs = New ArrayList(8)
            dataViewPTAttrs.Add(New NameValuePair("PopupThreshold", "Default"))
            dataViewPTAttrs.Add(New NameValuePair("PopupDisplay", "True"))
            dataViewPTAttrs.Add(New NameValuePair("FieldMaxLength", "Default"))
            dataViewPTAttrs.Add(New NameValuePair("PopupWindowTitle", "%LANRODEX_DEFAULT%"))
            dataViewPTAttrs.Add(New NameValuePair("PopupWindowPersist", "False"))
            dataViewPTAttrs.Add(New NameValuePair("PopupWindowHeight", "200"))
            dataViewPTAttrs.Add(New NameValuePair("PopupWindowWidth", "300"))
            dataViewPTAttrs.Add(New NameValuePair("PopupWindowScrollBar", "True"))

            Dim listViewPTAttrs2 As ArrayList
            listViewPTAttrs2 = New ArrayList(2)
            listViewPTAttrs2.Add(New NameValuePair("Type", "FieldValue"))
            listViewPTAttrs2.Add(New NameValuePair("FieldDisplayStyle", "Image"))

            Dim dataViewPTAttrs2 As ArrayList
            dataViewPTAttrs2 = New ArrayList(7)
            dataViewPTAttrs2.Add(New NameValuePair("PopupDisplay", "True"))
            dataViewPTAttrs2.Add(New NameValuePair("ImagePercentSize", "Default"))
            dataViewPTAttrs2.Add(New NameValuePair("PopupWindowTitle", "%LANRODEX_DEFAULT%"))
            dataViewPTAttrs2.Add(New NameValuePair("PopupWindowPersist", "False"))
            dataViewPTAttrs2.Add(New NameValuePair("PopupWindowHeight", "200"))
            dataViewPTAttrs2.Add(New NameValuePair("PopupWindowWidth", "300"))
            dataViewPTAttrs2.Add(New NameValuePair("PopupWindowScrollBar", "True"))

            ' Table and Record compositors both receive SmoothPanelUpdate=True.
            Dim pagedTableQuery As ArrayList = New ArrayList(1)
            pagedTableQuery.Add(New NameValuePair("Type", "Table"))

            Dim pageFormQuery As ArrayList = New ArrayList(1)
            pageFormQuery.Add(New NameValuePair("Type", "Record"))

            Dim pageFormPTAttrsList As ArrayList = New ArrayList(1)
            pageFormPTAttrsList.Add(New NameValuePair("SmoothPanelUpdate", "True"))

            ' Each file gets five passes and is saved once if any pass added an attribute.
            For Each fileName In cbfFileNames
                If IO.File.Exists(fileName) Then
                    Dim isCbfModified As Boolean = False
                    Dim cbf As ComponentDefinition
                    Try
                        ' A file that fails to load or save is skipped, and the loop moves on to
                        ' the next one.
                        cbf = New ComponentDefinition(fileName)

                        If AddPTAttributes(cbf, listViewPTAttrs, dataViewPTAttrs) Then
                            isCbfModified = True
                        End If

                        If AddPTAttributes(cbf, dataViewLabelPTAttrs, dataViewPTAttrs) Then
                            isCbfModified = True
                        End If

                        If AddPTAttributes(cbf, listViewPTAttrs2, dataViewPTAttrs2) Then
                            isCbfModified = True
                        End If

                        If AddPTAttributes(cbf, pagedTableQuery, pageFormPTAttrsList) Then
                            isCbfModified = True
                        End If

                        If AddPTAttributes(cbf, pageFormQuery, pageFormPTAttrsList) Then
                            isCbfModified = True
                        End If

                        If isCbfModified Then
                            ' In TestMode the definition isn't written, and it is recorded only if
                            ' it can't be written.
                            If TestMode Then
                                If Not PageUtils.IsWriteAllowed(fileName, False, False, "saved", False) Then
                                    ReadOnlyFiles.Add(fileName)
                                End If
                            Else
                                cbf.PrintToFile(fileName)
                            End If
                        End If
                    Catch ex As Exception
                        Continue For
                    End Try
                Else
                    ' Listed paths that no longer exist are skipped.
                    Continue For
                End If
            Next
        End Sub


        ''' <summary>
        ''' For every compositor that matches the query, this adds each listed attribute it doesn't
        ''' already have, and returns True if at least one was added.
        ''' </summary>
        Private Function AddPTAttributes(ByVal cbf As ComponentDefinition, ByVal query As ArrayList, ByVal attrlst As ArrayList, _
                                Optional ByVal isAttrValueDynamic As Boolean = False) As Boolean
            Dim result As Boolean = False
            Dim compositor As ComponentAttributeGroup
            Dim result_list As IList
            Dim nvPair As NameValuePair

            ' SelectCompositors returns the compositors whose attributes match the query pairs.
            result_list = cbf.SelectCompositors(query)

            For Each compositor In result_list
                For Each nvPair In attrlst
                    ' Existing attributes are never overwritten, so a compositor that already has
                    ' PopupDisplay keeps its value.
                    If Not compositor.IsPropertyExists(nvPair.Name, False) Then
                        ' When isAttrValueDynamic is set, the value comes from
                        ' NamingPolicy.GetClassName applied to the compositor's Table attribute
                        ' instead of from the pair. The callers in this file leave it False.
                        If Not isAttrValueDynamic Then
                            compositor.CreateOrUpdatePassthroughAttribute(nvPair.Name, nvPair.Value)
                        Else
                            compositor.CreateOrUpdatePassthroughAttribute(nvPair.Name, _
                                NamingPolicy.GetClassName(compositor.GetAttribute("Table", Nothing)))
                        End If
                        ' One added attribute is enough to mark the definition for saving.
                        result = True
                    End If
                Next
            Next

            Return result
        End Function

        Private Sub MigrateHtmlForAjax()

            Dim htmlFiles As New DirectoryInfo(_appPath)
            Dim htmlFiles2Upd As FileInfo() = FileUtils.FindFiles(htmlFiles, "*.html", True)
            ' These exact strings serve both as the markup to insert and as the marker that shows
            ' a page was already patched.
            Dim detailPopup As String = "<div id=""detailPopup"" style=""Z-INDEX:2; VISIBILITY:visible; POSITION:absolute""></div>"
            Dim detailPopupDropShadow As String = "<div id=""detailPopupDropShadow"" class=""detailPopupDropShadow"" style=""Z-INDEX:1; VISIBILITY:visible; POSITION:absolute""></div>"

            Dim htmlFileList As New ArrayList()
            ' Only .html files with a matching .xml file are patched.
            For Each file As FileInfo In htmlFiles2Upd
                If IO.File.Exists(file.FullName.Replace(".html", ".xml")) Then
                    htmlFileList.Add(file)
                End If
            Next

            Dim newContent As String
            Dim htmlFile As FileInfo
            Dim sbContent As System.Text.StringBuilder
            Dim indexPopup As Integer
            Dim indexBodyTag As Integer

            For Each htmlFile In htmlFileList
                newContent = CommonUtils.ReadTextFile(htmlFile.FullName)
                ' The check is case-sensitive and needs the whole div string, so only
                ' byte-identical earlier inserts are recognized.
                indexPopup = newContent.IndexOf(detailPopup, StringComparison.InvariantCulture)
                If (indexPopup < 0) Then
                    ' The divs go just before the first lowercase </body>, and a file without one,
                    ' or with it at index 0, is left alone.
                    indexBodyTag = newContent.IndexOf("</body>", StringComparison.InvariantCulture)
                    If (indexBodyTag > 0) Then
                        sbContent = New System.Text.StringBuilder(newContent)
                        ' The popup div and then its drop shadow are each placed on their own line
                        ' ahead of </body>.
                        sbContent.Insert(indexBodyTag, vbNewLine & detailPopup & vbNewLine & detailPopupDropShadow & vbNewLine)
                        WriteFile(htmlFile.FullName, sbContent.ToString, False)
                    End If
                End If
            Next
        End Sub


        Private Sub Migrate_4_2_1()
            ' This exits once the application is at or past 4.2.1.
            If _appVersion >= New Version(4, 2, 1) Then
                Exit Sub
            End If

            Dim fileType As String = GetFileExtension()
            ' ApplicationWebForm.js is deleted here as well as in Migrate_4_2_0, for applications
            ' that start between the two versions.
            DeleteFile(_appPath & "\ApplicationWebForm.js", True)

            ' The regeneration timestamp is refreshed for this step.
            AppInfoSettings.Current.SetOptionValue("RegenerateFilesOlderThan", System.DateTime.Now.ToBinary(), Nothing, Cdf.Constants.DeviceSizeEnum.Large)
        End Sub


        Private Sub Migrate_4_3_0()
            ' This exits once the application is at or past 4.3.0.
            If _appVersion >= New Version(4, 3, 0) Then
                Exit Sub
            End If

            ' An image and a validation script are deleted before the config is patched.
            DeleteFile(_appPath & "\Images\Batwing.gif", True)
            DeleteFile(_appPath & "\ApplicationWebUIValidation.js", True)
            MigrateWebConfig4_3()

            AppInfoSettings.Current.SetOptionValue("RegenerateFilesOlderThan", System.DateTime.Now.ToBinary(), Nothing, Cdf.Constants.DeviceSizeEnum.Large)
        End Sub


        ''' <summary>
        ''' Adds the template's pages tagMapping element to the application's Web.Config when it
        ''' doesn't have one, leaving the rest of the file as it is.
        ''' </summary>
        Private Sub MigrateWebConfig4_3()
            Dim configPath As String = _appPath & "\Web.Config"
            Dim content As String = CommonUtils.ReadTextFile(configPath)

            Dim oldWebConfig As WebConfigSettings

            ' These settings are what get saved, so only the tagMapping element can be added to
            ' them here.
            oldWebConfig = New WebConfigSettings(False)

            Dim oldTagMappingNode As System.Xml.XmlNode

            Dim templatePath As String
            templatePath = ApplicationFunctions.GetApplicationProjectTemplatePath() & "\Web.Config"
            Dim templateContent As String = CommonUtils.ReadTextFile(templatePath)

            ' The template is parsed from text and used only as the source of the tagMapping node.
            Dim newWebConfig As New WebConfigSettings(templateContent)

            Dim newTagMappingNode As System.Xml.XmlNode = newWebConfig.GetPagesElement("tagMapping")
            oldTagMappingNode = oldWebConfig.GetPagesElement("tagMapping")

            ' An existing tagMapping is kept, and nothing is added if the template has none.
            If Not IsNothing(newTagMappingNode) And oldTagMappingNode Is Nothing Then
                oldWebConfig.SetPagesElement("tagMapping", newTagMappingNode)
            End If

            ' As in the 4.2 step, TestMode only records an unwritable config path and doesn't
            ' save.
            If TestMode Then
                If Not PageUtils.IsWriteAllowed(oldWebConfig.FilePath, False, False, "saved", False) Then
                    ReadOnlyFiles.Add(oldWebConfig.FilePath)
                End If
            Else
                oldWebConfig.Save(False)
            End If


            ShowMigrationMessage(configPath)

        End Sub


    End Class

End Namespace
