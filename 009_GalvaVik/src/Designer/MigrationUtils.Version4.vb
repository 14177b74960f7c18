' Migrates a generated web application from an older version to the 4.0 layout by rewriting its
' page markup, page definition XML, configuration and project files in place. Migrate_4_0_0 drives
' the run: it moves the sign-in pages, walks every .html page and its .xml definition, then copies
' templates and rebuilds the project. Most markup helpers take the page text as a StringBuilder
' and edit it by plain string search, re-reading the builder after each insert or removal so later
' indices stay in step. The helpers share _appPath and _appVersion. In several places TestMode
' replaces the write with a check that adds files that cannot be written to ReadOnlyFiles.
Option Strict Off
Option Explicit On

Imports System.IO
Imports System.Management
Imports System.Text.RegularExpressions
Imports System.Xml
Imports System.Web.UI
Imports BaseClasses.Utils
Imports GalvaVik.Designer.Cdf
Imports GalvaVik.Designer.Cdf.ComponentDefinitionTypes

Namespace Designer

    Partial Friend Class MigrationUtils

#Region "Migration Code Shared Functions"

        ''' <summary>
        ''' Moves event bindings from a page definition into comma-separated Consumers attributes on
        ''' the producer's compositor, saves the XML and reloads the builder from disk. Returns True
        ''' when any binding was found, even in TestMode where nothing is written. Returns False for
        ''' files that are not .xml, for definitions with no bindings and when any step throws.
        ''' </summary>
        Private Function MigrateBindingsConsumers(ByVal filePath As String, ByVal fileContentBldr As System.Text.StringBuilder) As Boolean
            Dim fileExt As String
            Dim migrated As Boolean = False

            fileExt = IO.Path.GetExtension(filePath)
            ' Both sides are upper-cased, so ".XML" and ".Xml" also qualify. Other files fall
            ' straight through to Return with migrated still False.
            If (BaseClasses.Utils.StringUtils.InvariantUCase(fileExt).Equals(BaseClasses.Utils.StringUtils.InvariantUCase(".xml"))) Then
                ' Any exception from parsing, from the binding loops or from writing lands in the
                ' Catch below, and the function then reports False.
                Try
                    Dim def As New ComponentDefinition
                    def.FromStrXml(fileContentBldr.ToString())

                    Dim bindingList As New ArrayList(100)
                    ' Bindings come from two places, the definition itself and each attribute
                    ' group, and both are cleared as they are collected. When the definition is
                    ' saved later, its event bindings are replaced by Consumers attributes.
                    If def.GetEventBindingsForSelf() IsNot Nothing Then
                        For Each binding As ProducerConsumerPair In def.GetEventBindingsForSelf()
                            bindingList.Add(binding)
                        Next
                        def.setEventBindingsInSelf(New ArrayList)
                    End If
                    For Each attGroup As ComponentAttributeGroup In def.GetAttributeGroups().Values
                        For Each binding As ProducerConsumerPair In attGroup.GetAllEventBindings()
                            bindingList.Add(binding)
                        Next
                        attGroup.eventBindings = Nothing
                    Next

                    ' In TestMode the function stops after collecting, so the cleared definition
                    ' is never saved and the file is only checked for write access.
                    If bindingList.Count > 0 Then
                        migrated = True
                        If (TestMode) Then
                            If (Not GalvaVik.DesignerUI.PageBuilder.PageUtils.IsWriteAllowed(filePath, False, False, "saved", False)) Then
                                ReadOnlyFiles.Add(filePath)
                            End If
                            Return True
                        End If
                        For Each binding As ProducerConsumerPair In bindingList
                            ' Bindings with a missing producer or consumer, or whose producer or
                            ' consumer ends in .FirstItem or .LastItem, are skipped. They were
                            ' already cleared above, so after saving they are simply gone from the
                            ' file.
                            If (Not binding Is Nothing AndAlso binding.Producer IsNot Nothing AndAlso binding.Consumer IsNot Nothing AndAlso _
                                Not binding.Producer.EndsWith(".FirstItem", StringComparison.InvariantCulture) AndAlso Not binding.Consumer.EndsWith(".FirstItem", StringComparison.InvariantCulture) AndAlso _
                                Not binding.Producer.EndsWith(".LastItem", StringComparison.InvariantCulture) AndAlso Not binding.Consumer.EndsWith(".LastItem", StringComparison.InvariantCulture)) Then
                                Dim compName As String
                                Dim fieldName As String = "Consumers"
                                compName = binding.Producer
                                ' Only a dot after the first character splits the producer.
                                ' Producer "Grid1.Row" gives compName "Grid1" and fieldName
                                ' "Row-Consumers". Producer "Grid1" keeps the default "Consumers".
                                ' With "A.B.C", everything after "B" is dropped.
                                If (compName.IndexOf(".", StringComparison.InvariantCulture) > 0) Then
                                    Dim dot As String = "."
                                    Dim parts() As String = compName.Split(dot.ToCharArray())
                                    compName = parts(0)
                                    fieldName = parts(1) + "-" + fieldName
                                End If
                                Dim consumer As String = binding.Consumer
                                ' Every dot in the consumer becomes a hyphen, so "Panel2.Refresh"
                                ' is stored as "Panel2-Refresh".
                                consumer = consumer.Replace(".", "-")
                                UpdateConsumers(def, compName, consumer, fieldName)
                            End If
                        Next
                        ' The builder is rebuilt from the saved file so the caller continues with
                        ' the XML exactly as PrintToFile wrote it, not with the pre-migration
                        ' text.
                        def.PrintToFile(filePath)
                        'Refresh the file content
                        fileContentBldr.Remove(0, fileContentBldr.Length)
                        fileContentBldr.Append(CommonUtils.ReadTextFile(filePath))
                    End If
                Catch ex As Exception
                    'Bad xml files, don't need to migrate these files.
                    migrated = False
                End Try

            End If
            Return migrated
        End Function


        ' Migration from 3.5 to 4.0: Set scope="row" for new header row added in form componente
        Private Sub InsertHeaderRowScope(ByVal fileContentBldr As System.Text.StringBuilder)
            ' Walks the markup one icon_cell/table_cell pair at a time. After tagging an icon
            ' cell, it looks for the next table_cell and then for the next icon_cell after that.
            ' It stops as soon as either search fails, so icon cells after the last table_cell are
            ' left alone.
            Dim matchStr As String
            Dim index As Integer
            Dim tdIndex As Integer
            Dim tableCellIndex As Integer

            matchStr = fileContentBldr.ToString()
            index = matchStr.IndexOf("<td class=""icon_cell""", System.StringComparison.InvariantCulture)
            While index > 0
                tdIndex = matchStr.IndexOf(">", index, System.StringComparison.InvariantCulture)
                If (tdIndex < 0) Then
                    Exit Sub
                Else
                    ' For a self-closing tag the text goes before "/>" rather than between "/" and
                    ' ">", keeping the tag well formed: <td class="icon_cell"/> becomes <td
                    ' class="icon_cell" scope="row" />.
                    If (fileContentBldr.Chars(tdIndex - 1) = "/") Then
                        tdIndex = tdIndex - 1
                    End If
                    fileContentBldr.Insert(tdIndex, " scope=""row"" ")
                    ' The insertion shifted everything after tdIndex, so the string snapshot is
                    ' refreshed before the next search uses positions from it.
                    matchStr = fileContentBldr.ToString()
                    tableCellIndex = matchStr.IndexOf("<td class=""table_cell""", tdIndex, System.StringComparison.InvariantCulture)
                    If (tableCellIndex < 0) Then
                        Exit Sub
                    End If
                    index = matchStr.IndexOf("<td class=""icon_cell""", tableCellIndex, System.StringComparison.InvariantCulture)
                End If
            End While
        End Sub

        ''' <summary>
        ''' Each &lt;th class="header_cell" opening tag gets the first "&lt;/td&gt;" that follows it
        ''' turned into "&lt;/th&gt;", so a header cell opened as th is also closed as th.
        ''' </summary>
        Private Sub FixClosingTagForHeader(ByVal fileContentBldr As System.Text.StringBuilder)
            Dim matchStr As String
            Dim index As Integer
            Dim closeIndex As Integer

            matchStr = fileContentBldr.ToString()
            index = matchStr.IndexOf("<th class=""header_cell""", System.StringComparison.InvariantCulture)
            While index > 0
                closeIndex = matchStr.IndexOf("</td>", index, System.StringComparison.InvariantCulture)
                If (closeIndex > 0) Then
                    ' "</td>" and "</th>" are the same length, so the in-place Replace moves
                    ' nothing and positions taken from the older matchStr snapshot stay valid
                    ' without re-reading the builder.
                    fileContentBldr.Replace("</td>", "</th>", closeIndex, "</td>".Length)
                Else
                    Exit While
                End If
                ' The next header search starts at the close tag just rewritten, so each header
                ' cell uses up at most one "</td>".
                index = matchStr.IndexOf("<th class=""header_cell""", closeIndex, System.StringComparison.InvariantCulture)
            End While
        End Sub

        ''' <summary>
        ''' Adds consumerName to the comma-separated list held in the producer compositor's
        ''' consumersAttributeName property. Producers with no compositor in the definition are
        ''' silently ignored.
        ''' </summary>
        Private Sub UpdateConsumers(ByVal def As ComponentDefinition, ByVal producerName As String, ByVal consumerName As String, ByVal consumersAttributeName As String)
            Dim composAttGrp As ComponentAttributeGroup

            If (Not def.IsCompositorExisting(producerName)) Then
                Exit Sub
            End If
            composAttGrp = def.GetCompositor(producerName, False)
            'Don't need to search the entire attribtue list as all the runnable component attributes are added through Code-of-the-box layouts migration
            If (Not composAttGrp.IsPropertyExists(consumersAttributeName, False)) Then
                ' No property yet, so the list starts with this one consumer and no comma.
                composAttGrp.CreateOrUpdatePassthroughAttribute(consumersAttributeName, consumerName)
            Else
                Dim consumeSeparator As String
                Dim consumeStr As String = composAttGrp.GetPropertyString(consumersAttributeName, False, Nothing)
                Dim needToAddComma As Boolean = True
                needToAddComma = True
                ' Entries are compared whole and case-sensitively. With "Panel1-Refresh" stored,
                ' adding "Panel2-Refresh" gives "Panel1-Refresh,Panel2-Refresh", while adding
                ' "Panel1-Refresh" again leaves the string as it was.
                If (consumeStr.Length > 0) Then
                    Dim comma As String = ","
                    Dim consumeList() As String
                    consumeList = consumeStr.Split(comma.ToCharArray())
                    For Each consumeSeparator In consumeList
                        If (consumeSeparator = consumerName) Then
                            needToAddComma = False
                            Exit For
                        End If
                    Next
                    If (needToAddComma) Then
                        consumeStr = consumeStr + ","
                    End If
                End If
                ' An empty stored string skips the comma step, so the result is just the consumer
                ' name, never a leading comma.
                If (needToAddComma) Then
                    consumeStr = consumeStr + consumerName
                End If

                ' The property is rewritten even when the consumer was already listed, which
                ' leaves the value unchanged.
                composAttGrp.CreateOrUpdatePassthroughAttribute(consumersAttributeName, consumeStr)
            End If
        End Sub

        ''' <summary>
        ''' Removes the first attribute="value" pair found inside each tag that starts at an
        ''' occurrence of matchStr. Returns True if at least one removal was made.
        ''' </summary>
        Private Function DeleteAttribute(ByVal matchStr As String, ByVal attribute As String, ByVal fileContentBldr As System.Text.StringBuilder) As Boolean
            Dim modified As Boolean = False
            Dim fileContent As String
            Dim index As Integer
            Dim endIndex As Integer
            Dim attIndex As Integer
            Dim attEndIndex As Integer

            fileContent = fileContentBldr.ToString()
            index = fileContent.IndexOf(matchStr, System.StringComparison.InvariantCulture)
            While index > -1
                attIndex = fileContent.IndexOf(attribute & "=", index, System.StringComparison.InvariantCulture)
                endIndex = fileContent.IndexOf(">", index, System.StringComparison.InvariantCulture)
                ' The attribute only counts if it starts before the tag's first ">". An attribute
                ' of the same name in a later tag is ignored for this occurrence.
                If (attIndex > -1 AndAlso attIndex < endIndex) Then
                    ' The search for the closing quote starts past attribute=" (name length plus
                    ' 2). For width in <td width="10" class="x">, it removes width="10" and leaves
                    ' <td  class="x">, with the surrounding spaces kept.
                    attEndIndex = fileContent.IndexOf("""", attIndex + attribute.Length + 2, System.StringComparison.InvariantCulture)
                    If (attEndIndex > -1 AndAlso attEndIndex < endIndex) Then
                        fileContentBldr.Remove(attIndex, attEndIndex - attIndex + 1)
                        fileContent = fileContentBldr.ToString()
                        modified = True
                    End If
                End If
                ' Without any later ">" there is no tag end to resume from, so the scan stops.
                If (endIndex < 0) Then
                    Exit While
                End If
                index = fileContent.IndexOf(matchStr, endIndex, System.StringComparison.InvariantCulture)
            End While
            Return modified
        End Function

        ''' <summary>
        ''' Makes every tag whose text starts with "&lt;" &amp; tagName self-closing by inserting "
        ''' /" before its "&gt;". Tags already closed with "/&gt;" are left as they are. The search
        ''' is a plain prefix match.
        ''' </summary>
        Private Function CloseTag(ByVal tagName As String, ByVal fileContentBldr As System.Text.StringBuilder) As Boolean
            Dim modified As String = False
            Dim fileContent As String
            Dim index As Integer
            Dim endTagindex As Integer
            Dim nextEndTagindex As Integer
            Dim startTag As String
            Dim blankEndTag As String = ">"
            Dim closeEndTag As String = "/>"
            Dim toInsert As String

            fileContent = fileContentBldr.ToString()
            startTag = "<" & tagName
            index = fileContent.IndexOf(startTag, System.StringComparison.InvariantCulture)
            toInsert = " /"
            While index > -1
                endTagindex = fileContent.IndexOf(blankEndTag, index, System.StringComparison.InvariantCulture)
                nextEndTagindex = fileContent.IndexOf(closeEndTag, index, System.StringComparison.InvariantCulture)
                ' For <br>, there is no "/>" after it, so <br> becomes <br />. For <img src="a"
                ' />, the ">" sits one position after the "/>" found, so endTagindex is not
                ' smaller and nothing is inserted.
                If (nextEndTagindex = -1 OrElse endTagindex < nextEndTagindex) Then
                    fileContentBldr.Insert(endTagindex, toInsert)
                    modified = True
                    ' The snapshot is refreshed because the insert shifted later text by two
                    ' characters.
                    fileContent = fileContentBldr.ToString()
                End If
                If (Not endTagindex > -1) Then
                    Exit While
                End If
                index = fileContent.IndexOf(startTag, endTagindex, System.StringComparison.InvariantCulture)
            End While
            Return modified
        End Function

        ''' <summary>
        ''' Adds attributeName="attributeValue" to every tag starting with "&lt;" &amp; tagName that
        ''' does not already carry that attribute before its first "&gt;". Returns True if any tag
        ''' changed.
        ''' </summary>
        Private Function InsertAttributeInTag(ByVal tagName As String, ByVal attributeName As String, ByVal attributeValue As String, ByVal fileContentBldr As System.Text.StringBuilder) As Boolean
            Dim modified As Boolean = False
            Dim fileContent As String
            Dim index As Integer
            Dim endTagindex As Integer
            Dim attIndex As Integer
            Dim attributeMatch As String
            Dim startTag As String
            Dim blankEndTag As String = ">"
            Dim toInsert As String


            fileContent = fileContentBldr.ToString()
            startTag = "<" & tagName
            attributeMatch = attributeName & "="
            ' The inserted text has a space on both sides. For tag td with scope/row, <td
            ' class="x"> becomes <td class="x" scope="row" >.
            toInsert = " " & attributeName & "=" & """" & attributeValue & """" & " "
            index = fileContent.IndexOf(startTag, System.StringComparison.InvariantCulture)
            While index > -1
                endTagindex = fileContent.IndexOf(blankEndTag, index, System.StringComparison.InvariantCulture)
                attIndex = fileContent.IndexOf(attributeMatch, index, System.StringComparison.InvariantCulture)
                ' attIndex may point into a later tag, so the attribute only counts as present
                ' when it is found before this tag's ">".
                If (attIndex = -1 OrElse endTagindex < attIndex) Then
                    ' As in InsertHeaderRowScope, a self-closing tag gets the attribute before its
                    ' "/", not between "/" and ">".
                    If (fileContentBldr.Chars(endTagindex - 1) = "/") Then
                        endTagindex = endTagindex - 1
                    End If
                    fileContentBldr.Insert(endTagindex, toInsert)
                    fileContent = fileContentBldr.ToString()
                    modified = True
                End If
                If (Not endTagindex > -1) Then
                    Exit While
                End If
                index = fileContent.IndexOf(startTag, endTagindex, System.StringComparison.InvariantCulture)
            End While
            Return modified
        End Function

        ''' <summary>
        ''' Collects tag-name tokens first and attribute-name tokens second, each group in document
        ''' order, with duplicates kept. The list capacity is only an initial size, not a limit.
        ''' </summary>
        Private Function GetAllTagsAndAttributes(ByVal content As String) As String()
            Dim list As New ArrayList(500)
            Dim tagRegx As Regex

            ' The repeated group lets adjacent tags match as one token. For <tr><td class="a">,
            ' the tag pass yields "<tr><td " and the attribute pass yields " class=". Each token
            ' keeps its leading space or trailing whitespace and ">".
            Dim tagPattern As String = "(<[a-zA-Z0-9]+[\s>]+)+|(</[a-zA-Z0-9]+[\s>]+)+"
            Dim attributesPattern As String = "\s[a-zA-Z0-9]+="


            tagRegx = New Regex(tagPattern)
            Dim mat As Match = tagRegx.Match(content)
            While mat.Success()
                list.Add(mat.Value)
                mat = mat.NextMatch()
            End While
            Dim attRegx As Regex = New Regex(attributesPattern)
            mat = attRegx.Match(content)
            While mat.Success()
                list.Add(mat.Value)
                mat = mat.NextMatch()
            End While
            Return list.ToArray(GetType(String))
        End Function

#End Region

        '''Migrate application to 4.0 version
        '''and include: Paging on other list layout, 
        '''                 Row count menu in pages
        '''                 Add summary layout in base file
        Private Sub Migrate_4_0_0()
            ' Runs the whole 4.0 migration once; applications already at 4.0.0 or later are left
            ' untouched. The order matters: sign-in pages are moved before pages are scanned, and
            ' project and config rebuilding comes near the end.
            Dim EfOrLinqString As String
            Dim appLanguage As CodeLanguage
            Dim controlsFiles() As System.IO.FileInfo
            Dim controlFile As System.IO.FileInfo
            Dim files() As System.IO.FileInfo
            Dim htmlFile As System.IO.FileInfo
            Dim deployableTables As List(Of SchemaManagement.XmlTableDefinition)
            Dim moveSignPageFailed As Boolean
            Dim version40 As Version = New Version(4, 0, 0)

            If (_appVersion >= version40) Then
                Return
            End If

            ReplacePaginationFiles()
            MigrateSignInControl()
            ' The result tells Migrate40Bindings, for every page below, whether the sign-in or
            ' signed-out page definition was moved to Security.
            moveSignPageFailed = MoveSignInpages()
            files = FileUtils.FindFiles(New System.IO.DirectoryInfo(_appPath), "*.html", True)
            For Each htmlFile In files
                ' Each page is first migrated on disk and then re-read, so the layout and
                ' key-capture edits below work on the updated text.
                MigratePagesAndControls(htmlFile)
                Dim fileContent As String = CommonUtils.ReadTextFile(htmlFile.FullName)
                Dim contentBldr As New System.Text.StringBuilder(fileContent)
                Migrate40Layout(htmlFile.FullName, contentBldr)
                UpdateGenerateKeyCapture(contentBldr)
                ' The page is written before AddOrReplaceSummaryControlsToEndOfForm, which works
                ' from the FileInfo and so sees the layout changes just made.
                WriteFile(htmlFile.FullName, contentBldr.ToString, False)
                AddOrReplaceSummaryControlsToEndOfForm(htmlFile)
                ' The whole path is lower-cased before .html becomes .xml, so a page at
                ' ...\Orders.html is paired with ...\orders.xml. The lower-cased path is used
                ' directly for the File.Exists check and for Migrate40Bindings.
                Dim defFileName As String = StringUtils.InvariantLCase(htmlFile.FullName).Replace(".html", ".xml")
                If (IO.File.Exists(defFileName)) Then
                    Migrate40Bindings(defFileName, moveSignPageFailed)
                End If
            Next

            ' Code-behind files end in .controls.vb or .controls.cs depending on the application
            ' language. Only files of that language are migrated.
            EfOrLinqString = "vb"
            appLanguage = AppInfoSettings.[Current].GetCodeLanguageFromString()
            If appLanguage = CodeLanguage.CSharp Then
                EfOrLinqString = "cs"
            End If

            controlsFiles = FileUtils.FindFiles(New System.IO.DirectoryInfo(_appPath), "*.controls." & EfOrLinqString, True)
            For Each controlFile In controlsFiles
                MigrateControlsFile(controlFile)
            Next

            Dim theme As String = AppInfoSettings.Current.GetOptionValue("Theme", Nothing, GalvaVik.Designer.Cdf.Constants.DeviceSizeEnum.Large)
            ' Copy the 4.0 theme's images and css file
            If (Not _ThemeUpdated) Then
                ' force copy
                Dim readOnlyFilesList As List(Of String) = AppWizardUtils.CopyThemeFiles(_appPath, theme, True, True, True, False, _appVersion, False, TestMode, "", True)
                ' Theme files that could not be written are added to the shared ReadOnlyFiles
                ' list. _ThemeUpdated keeps the forced copy from running a second time in the same
                ' run.
                If readOnlyFilesList IsNot Nothing AndAlso readOnlyFilesList.Count > 0 Then
                    ReadOnlyFiles.AddRange(readOnlyFilesList)
                End If
                _ThemeUpdated = True
            End If

            deployableTables = ApplicationFunctions.GetDeployableTables()
            MigrateDataAccessClassFiles(deployableTables)

            CopyJavaScriptFiles()
            CopyResourceFiles()
            CopyNewDateSelectorImage()
            CopyNewDateSelector()
            CopyLanguageFolder()
            MigrateLargeListSelector()
            MigrateExportFieldValue()
            MigrateAllBaseFiles()
            MigrateGlobalAsaxFiles()
            DeleteProjectFiles()
            MigrateSignInPage()
            ' UpdateDateSelectorImages comes after all the copy steps, so it edits the
            ' DateSelector.html left in place by them.
            UpdateLanguagePageMenuOrientation()

            ' if default date selector images are used, update them
            UpdateDateSelectorImages()
        End Sub

        ''' <summary>
        ''' If the Save button's enter-key capture block is nested inside the Cancel button's block,
        ''' the marker pairs are swapped so the Save markers become the outer pair and the Cancel
        ''' markers the inner one.
        ''' </summary>
        Friend Sub UpdateGenerateKeyCapture(ByVal layoutStrBldr As System.Text.StringBuilder)
            Dim cancelBegin As String
            Dim cancelEnd As String
            Dim saveBegin As String
            Dim saveEnd As String
            Dim cancelIndex As Integer
            Dim saveIndex As Integer
            Dim endIndex As Integer

            cancelBegin = "<%= SystemUtils.GenerateEnterKeyCaptureBeginTag(FindControl(""CancelButton:Button"")) %>"
            cancelEnd = "<%= SystemUtils.GenerateEnterKeyCaptureEndTag(FindControl(""CancelButton:Button"")) %>"
            saveBegin = "<%= SystemUtils.GenerateEnterKeyCaptureBeginTag(FindControl(""SaveButton:Button"")) %>"
            saveEnd = "<%= SystemUtils.GenerateEnterKeyCaptureEndTag(FindControl(""SaveButton:Button"")) %>"

            ' These markers match the FindControl naming with "$_" that the search below looks
            ' for.
            cancelBegin = "<%= SystemUtils.GenerateEnterKeyCaptureBeginTag(FindControl(""CancelButton$_Button"")) %>"
            cancelEnd = "<%= SystemUtils.GenerateEnterKeyCaptureEndTag(FindControl(""CancelButton$_Button"")) %>"
            saveBegin = "<%= SystemUtils.GenerateEnterKeyCaptureBeginTag(FindControl(""SaveButton$_Button"")) %>"
            saveEnd = "<%= SystemUtils.GenerateEnterKeyCaptureEndTag(FindControl(""SaveButton$_Button"")) %>"

            cancelIndex = layoutStrBldr.ToString.IndexOf(cancelBegin, StringComparison.InvariantCulture)
            endIndex = layoutStrBldr.ToString.IndexOf(cancelEnd, StringComparison.InvariantCulture)
            If (cancelIndex > -1 AndAlso endIndex > -1) Then
                saveIndex = layoutStrBldr.ToString.IndexOf(saveBegin, StringComparison.InvariantCulture)
                ' The swap needs the strict nesting cancelBegin < saveBegin < saveEnd < cancelEnd.
                ' With the markers at 100, 150, 300 and 400, the swap happens. If saveBegin comes
                ' before cancelBegin, the text is left alone.
                If (saveIndex > cancelIndex AndAlso saveIndex < endIndex) Then
                    ' find out the end index
                    Dim testEndIndex As Integer
                    testEndIndex = layoutStrBldr.ToString.IndexOf(saveEnd, StringComparison.InvariantCulture)
                    If (testEndIndex > saveIndex AndAlso testEndIndex < endIndex) Then
                        ' interchange cancel and save buttons
                        layoutStrBldr.Replace(cancelBegin, "TEMP_CANCEL_BEGIN_TAG")
                        layoutStrBldr.Replace(cancelEnd, "TEMP_CANCEL_END_TAG")
                        layoutStrBldr.Replace(saveBegin, cancelBegin)
                        layoutStrBldr.Replace(saveEnd, cancelEnd)
                        layoutStrBldr.Replace("TEMP_CANCEL_BEGIN_TAG", saveBegin)
                        layoutStrBldr.Replace("TEMP_CANCEL_END_TAG", saveEnd)
                    End If
                End If
            End If
        End Sub

        ''' <summary>
        ''' For right-to-left themes only, swaps the arrow image references in
        ''' Shared\DateSelector.html so the arrows point the other way. A missing file is skipped
        ''' with no write.
        ''' </summary>
        Friend Sub UpdateDateSelectorImages()
            Dim rightToLeft As Boolean

            rightToLeft = SharedUtils.IsAppThemeRightToLeft(_appPath, _appVersion)
            If (rightToLeft) Then
                Dim imageFilePath As String
                Dim begArrow As String
                Dim endArrow As String
                Dim leftArrow As String
                Dim rightArrow As String

                imageFilePath = _appPath & "\Shared\DateSelector.html"
                ' Each marker ends with the closing quote of its attribute value, so only a whole
                ' file name such as .../arrow_left.gif" is matched.
                begArrow = "/arrow_beg.gif"""
                rightArrow = "/arrow_left.gif"""
                leftArrow = "/arrow_right.gif"""
                endArrow = "/arrow_end.gif"""

                Dim tempImage As String = "LANRODEX_TEMP_IMAGE"
                Dim imageString As String = Nothing
                Dim imageStrBldr As Text.StringBuilder = Nothing
                Dim fileExist As Boolean
                fileExist = False
                If (IO.File.Exists(imageFilePath)) Then
                    imageString = CommonUtils.ReadTextFile(imageFilePath)
                    imageStrBldr = New System.Text.StringBuilder(imageString)
                    fileExist = True
                End If
                If (fileExist) Then
                    ' The order test uses the original string, not the builder, so the first swap
                    ' cannot affect the second test. IndexOf returns -1 for a missing marker. If
                    ' the arrow_left marker is absent, the test still passes and every arrow_right
                    ' reference becomes arrow_left.
                    If (imageString.IndexOf(rightArrow, StringComparison.InvariantCulture) < imageString.IndexOf(leftArrow, StringComparison.InvariantCulture)) Then
                        imageStrBldr.Replace(rightArrow, tempImage)
                        imageStrBldr.Replace(leftArrow, rightArrow)
                        imageStrBldr.Replace(tempImage, leftArrow)
                    End If
                    ' The same swap for the begin and end images. Applied to a file already
                    ' swapped, the order test fails, so the step does not swap it back.
                    If (imageString.IndexOf(begArrow, StringComparison.InvariantCulture) < imageString.IndexOf(endArrow, StringComparison.InvariantCulture)) Then
                        imageStrBldr.Replace(begArrow, tempImage)
                        imageStrBldr.Replace(endArrow, begArrow)
                        imageStrBldr.Replace(tempImage, endArrow)
                    End If
                End If
                If (fileExist) Then
                    WriteFile(imageFilePath, imageStrBldr.ToString, False)
                End If
            End If
        End Sub
        ''' <summary>
        ''' The language page's menu update is done entirely by ApplicationFunctions, using the
        ''' application folder.
        ''' </summary>
        Friend Sub UpdateLanguagePageMenuOrientation()
            ApplicationFunctions.UpdateMenuForSetLanguagePage(_appPath)
        End Sub

        ''' <summary>
        ''' Strips the Save and Cancel enter-key capture markers from one sign-in page, given a path
        ''' relative to the application folder. Blank or whitespace-only paths are ignored.
        ''' </summary>
        Friend Sub MigrateOneSignInPage(ByVal signInPagePath As String)
            If signInPagePath.Trim() <> "" Then
                Dim appName As String = ApplicationFunctions.GetApplicationName()
                ' The application name is removed case-sensitively from every place it follows a
                ' backslash. The path arrives lower-cased from MigrateSignInPage, so the name is
                ' only removed when its case matches.
                signInPagePath = signInPagePath.Replace("\" & appName, "")
                Dim fileString As String
                Dim fileContent As String
                Dim beginTagString1 As String
                Dim endTagString1 As String
                Dim beginTagString2 As String
                Dim endTagString2 As String
                fileString = _appPath & "\" & signInPagePath
                beginTagString1 = "<%= SystemUtils.GenerateEnterKeyCaptureBeginTag(FindControl(""SaveButton$_Button"")) %>"
                endTagString1 = "<%= SystemUtils.GenerateEnterKeyCaptureEndTag(FindControl(""SaveButton$_Button"")) %>"
                beginTagString2 = "<%= SystemUtils.GenerateEnterKeyCaptureBeginTag(FindControl(""CancelButton$_Button"")) %>"
                endTagString2 = "<%= SystemUtils.GenerateEnterKeyCaptureEndTag(FindControl(""CancelButton$_Button"")) %>"
                fileContent = CommonUtils.ReadTextFile(fileString)
                ' String.Replace removes every occurrence, so repeated marker pairs are all
                ' removed. Pages without the markers are written back unchanged.
                fileContent = fileContent.Replace(beginTagString1, "")
                fileContent = fileContent.Replace(endTagString1, "")
                fileContent = fileContent.Replace(beginTagString2, "")
                fileContent = fileContent.Replace(endTagString2, "")
                WriteFile(fileString, fileContent, False)
            End If
        End Sub

        ''' <summary>
        ''' Turns the sign-in page URL into a file path by lower-casing it, changing "/" to "\" and
        ''' ".aspx" to ".html". /shared/signin.aspx becomes \shared\signin.html.
        ''' </summary>
        Friend Sub MigrateSignInPage()
            Dim signInPagePath As String
            signInPagePath = StringUtils.InvariantLCase(ApplicationFunctions.GetSignInPage(GalvaVik.Designer.Cdf.Constants.DeviceSizeEnum.Large)).Replace("/", "\").Replace(".aspx", ".html")
            MigrateOneSignInPage(signInPagePath)
        End Sub

        ''' <summary>
        ''' Moves the sign-in and signed-out pages from the shared folder to a Security folder,
        ''' together with their .xml definitions. Each definition is updated to generate into
        ''' Security and the stored page path is changed. Returns True when a definition was
        ''' updated, and also in TestMode when the signed-out page is under shared.
        ''' </summary>
        Friend Function MoveSignInpages() As Boolean
            Dim signInPagePath As String
            Dim signedOutPagePath As String
            Dim appName As String
            Dim webConfigFilePath As String
            Dim webConfigXMLFilePath As String
            Dim securityFilePath As String
            Dim securityASPXFilePath As String
            Dim secDirPath As String
            Dim xmlSecurityPath As String
            Dim aspxSecurityPath As String
            Dim migrated As Boolean = False

            signInPagePath = StringUtils.InvariantLCase(ApplicationFunctions.GetSignInPage(GalvaVik.Designer.Cdf.Constants.DeviceSizeEnum.Large)).Replace("/", "\").Replace(".aspx", ".html")
            appName = ApplicationFunctions.GetApplicationName()
            signInPagePath = signInPagePath.Replace("\" & appName, "")
            webConfigFilePath = _appPath & "\" & "Web.Config"
            ' Only pages whose path contains "shared\" are moved. Pages stored anywhere else are
            ' left where they are.
            If (StringUtils.InvariantLCase(signInPagePath).IndexOf(StringUtils.InvariantLCase("shared\"), StringComparison.InvariantCulture) > -1) Then
                Dim upgradeFileInfo As FileInfo
                Dim sharedFilePath As String
                Dim fileName As String
                Dim def As ComponentDefinition
                ' The path is only used for its file name. The real source and target are rebuilt
                ' from _appPath, so the shared folder is always the one directly under the
                ' application.
                upgradeFileInfo = New FileInfo(signInPagePath)
                fileName = upgradeFileInfo.Name()
                securityFilePath = _appPath & "\Security\" & fileName
                sharedFilePath = _appPath + "\shared\" + fileName
                If (System.IO.File.Exists(sharedFilePath)) Then
                    MigratePagesAndControls(New IO.FileInfo(sharedFilePath))
                End If
                secDirPath = _appPath + "\Security"
                If (Not System.IO.Directory.Exists(secDirPath)) Then
                    System.IO.Directory.CreateDirectory(secDirPath)
                End If

                ' Sign-in page: the page is migrated first and then moved; the Security folder is
                ' created if needed so the move has a target.
                MoveFileNoBack(sharedFilePath, securityFilePath, True)
                webConfigXMLFilePath = _appPath & "\Security\" & fileName.Replace(".html", ".xml")
                xmlSecurityPath = _appPath + "\shared\" + fileName.Replace(".html", ".xml")
                MoveFileNoBack(xmlSecurityPath, webConfigXMLFilePath, True)
                aspxSecurityPath = _appPath + "\Security\" & fileName.Replace(".html", ".aspx")
                ' An .aspx already in Security is renamed with a .back suffix, so only the copy
                ' generated from the moved definition stays active.
                securityASPXFilePath = _appPath & "\Security\" & fileName.Replace(".html", ".aspx") + ".back"
                If (System.IO.File.Exists(aspxSecurityPath)) Then
                    MoveFileNoBack(aspxSecurityPath, securityASPXFilePath, True)
                End If

                ' In TestMode only write access to the moved definition is checked. The definition
                ' and the stored sign-in path stay unchanged and the result stays False for this
                ' page.
                If (TestMode) Then
                    If (Not GalvaVik.DesignerUI.PageBuilder.PageUtils.IsWriteAllowed(webConfigXMLFilePath, False, False, "saved", False)) Then
                        ReadOnlyFiles.Add(webConfigXMLFilePath)
                    End If
                Else
                    ' set GenerateDirectory=Security in the page definition
                    Dim xmlContent As System.Text.StringBuilder
                    ' This is the page's .xml definition in Security, despite its variable name.
                    xmlContent = New System.Text.StringBuilder(CommonUtils.ReadTextFile(webConfigXMLFilePath))
                    def = New ComponentDefinition
                    def.FromStrXml(xmlContent.ToString())
                    def.UpdateSelfAttribute("GenerateDirectory", "Security")
                    def.PrintToFile(webConfigXMLFilePath)
                    ' update the sign in page path
                    Dim signInPage As New FileInfo(ApplicationFunctions.GetSignInPage(GalvaVik.Designer.Cdf.Constants.DeviceSizeEnum.Large))
                    Dim newPath As String = "Security/" & signInPage.Name
                    ' The stored sign-in path becomes "Security/" plus the page's file name, so
                    ' signin.aspx becomes Security/signin.aspx.
                    ApplicationFunctions.SetSignInPage(GalvaVik.Designer.Cdf.Constants.DeviceSizeEnum.Large, newPath)

                    migrated = True
                End If
            End If
            signedOutPagePath = StringUtils.InvariantLCase(ApplicationFunctions.GetSignedOutPage(GalvaVik.Designer.Cdf.Constants.DeviceSizeEnum.Large)).Replace("/", "\").Replace(".aspx", ".html")
            ' The signed-out page follows the same steps as the sign-in page, but its path is not
            ' stripped of the application name and no existing .aspx is renamed.
            If (StringUtils.InvariantLCase(signedOutPagePath).IndexOf(StringUtils.InvariantLCase("shared\"), StringComparison.InvariantCulture) > -1) Then
                Dim upgradeFileInfo As FileInfo
                Dim sharedFilePath As String
                Dim fileName As String
                Dim def As ComponentDefinition
                upgradeFileInfo = New FileInfo(signedOutPagePath)
                fileName = upgradeFileInfo.Name()
                securityFilePath = _appPath & "\Security\" & fileName
                sharedFilePath = _appPath + "\shared\" + fileName
                If (System.IO.File.Exists(sharedFilePath)) Then
                    MigratePagesAndControls(New IO.FileInfo(sharedFilePath))
                End If
                secDirPath = _appPath + "\Security"
                If (Not System.IO.Directory.Exists(secDirPath)) Then
                    System.IO.Directory.CreateDirectory(secDirPath)
                End If

                MoveFileNoBack(sharedFilePath, securityFilePath, True)
                webConfigXMLFilePath = _appPath & "\Security\" & fileName.Replace(".html", ".xml")
                xmlSecurityPath = _appPath + "\shared\" + fileName.Replace(".html", ".xml")
                MoveFileNoBack(xmlSecurityPath, webConfigXMLFilePath, True)
                If (TestMode) Then
                    If (Not GalvaVik.DesignerUI.PageBuilder.PageUtils.IsWriteAllowed(webConfigXMLFilePath, False, False, "saved", False)) Then
                        ReadOnlyFiles.Add(webConfigXMLFilePath)
                    End If
                    ' In TestMode this branch returns True straight away after the write check,
                    ' without touching the definition.
                    Return True
                Else
                    ' set GenerateDirectory=Security in the page definition
                    Dim xmlContent As System.Text.StringBuilder
                    xmlContent = New System.Text.StringBuilder(CommonUtils.ReadTextFile(webConfigXMLFilePath))
                    def = New ComponentDefinition
                    def.FromStrXml(xmlContent.ToString())
                    def.UpdateSelfAttribute("GenerateDirectory", "Security")
                    def.PrintToFile(webConfigXMLFilePath)

                    Dim signedOutPage As New FileInfo(ApplicationFunctions.GetSignedOutPage(GalvaVik.Designer.Cdf.Constants.DeviceSizeEnum.Large))
                    Dim newPath As String = "Security/" & signedOutPage.Name
                    ApplicationFunctions.SetSignedOutPage(GalvaVik.Designer.Cdf.Constants.DeviceSizeEnum.Large, newPath)

                    migrated = True
                End If
            End If
            Return migrated
        End Function

        ''' <summary>
        ''' Copies Global.asax, its .resx and its code-behind from the project template into the
        ''' application. After each copy, ReplaceProjectTemplate is run on the copied file.
        ''' </summary>
        Friend Sub MigrateGlobalAsaxFiles()
            Dim projectTemplatePath As String = ApplicationFunctions.GetApplicationProjectTemplatePath() & "\"
            Dim appLanguage As CodeLanguage = AppInfoSettings.[Current].GetCodeLanguageFromString()
            Dim LinqOrEfString As String = "vb"
            If (appLanguage = CodeLanguage.CSharp) Then
                LinqOrEfString = "cs"
            End If
            Dim SrcSharedArtifactPath As String = projectTemplatePath & "Shared\"
            Dim SrcAppCodeArtifactPath As String = projectTemplatePath & "App_Code\" & "Shared\"
            Dim DestSharedArtifactPath As String = SharedUtils.GetApplicationDirectory() & "\Shared\"
            Dim DestAppCodeArtifactPath As String = SharedUtils.GetApplicationDirectory() & "\App_Code\Shared\"
            Dim updateResx As String
            Dim resxFileName As String

            Dim srcGlobal As String = projectTemplatePath & "Global.asax"
            Dim destGlobal As String = SharedUtils.GetApplicationDirectory() & "\Global.asax"
            CopyFileEx(srcGlobal, destGlobal)
            ReplaceProjectTemplate(destGlobal)

            Dim srcGlobalResx As String = projectTemplatePath & "Global.asax.resx"
            updateResx = SharedUtils.GetApplicationDirectory() & "\Global.asax.resx"
            CopyFileEx(srcGlobalResx, updateResx)
            ReplaceProjectTemplate(updateResx)

            ' Outside .NET 2.0 and 3.5 the code-behind sits next to Global.asax, as Global.asax.vb
            ' or Global.asax.cs. On those two frameworks it goes into App_Code instead.
            If (Not ApplicationFunctions.IsFrameWork20() And Not ApplicationFunctions.IsFrameWork35()) Then
                Dim srcGlobalResx2 As String = srcGlobal + "." + LinqOrEfString
                resxFileName = destGlobal + "." + LinqOrEfString
                CopyFileEx(srcGlobalResx2, resxFileName)
                ReplaceProjectTemplate(resxFileName)
            Else
                Dim srcGlobalResx2 As String = projectTemplatePath & "App_Code\Global.asax." + LinqOrEfString
                Dim destGlobalAsax As String = SharedUtils.GetApplicationDirectory() & "\App_Code\Global.asax." + LinqOrEfString
                CopyFileEx(srcGlobalResx2, destGlobalAsax)
                ReplaceProjectTemplate(destGlobalAsax)
            End If

        End Sub

        ''' <summary>
        ''' Copies Shared\ExportFieldValue.aspx and its .vb or .cs code-behind from the project
        ''' template. After each copy, ReplaceProjectTemplate is run on the copied file.
        ''' </summary>
        Friend Sub MigrateExportFieldValue()
            Dim projectTemplatePath As String = ApplicationFunctions.GetApplicationProjectTemplatePath() & "\"
            Dim appLanguage As CodeLanguage = AppInfoSettings.[Current].GetCodeLanguageFromString()
            Dim LinqOrEfString As String = "vb"
            If (appLanguage = CodeLanguage.CSharp) Then
                LinqOrEfString = "cs"
            End If
            Dim SrcSharedArtifactPath As String = projectTemplatePath & "Shared\"
            Dim SrcAppCodeArtifactPath As String = projectTemplatePath & "App_Code\" & "Shared\"
            Dim DestSharedArtifactPath As String = SharedUtils.GetApplicationDirectory() & "\Shared\"
            Dim DestAppCodeArtifactPath As String = SharedUtils.GetApplicationDirectory() & "\App_Code\Shared\"
            Dim resxFileName As String

            Dim srcGlobal As String = SrcSharedArtifactPath & "ExportFieldValue.aspx"
            Dim destGlobal As String = DestSharedArtifactPath & "ExportFieldValue.aspx"
            CopyFileEx(srcGlobal, destGlobal)
            ReplaceProjectTemplate(destGlobal)

            Dim srcGlobalResx2 As String = srcGlobal + "." + LinqOrEfString
            resxFileName = destGlobal + "." + LinqOrEfString
            CopyFileEx(srcGlobalResx2, resxFileName)
            ReplaceProjectTemplate(resxFileName)

        End Sub

        ''' <summary>
        ''' Deletes the old project file and rebuilds the project. It first moves Web.Config aside
        ''' to Web.Config.back, then copies the old appSettings section and the globalization
        ''' culture settings back into the Web.Config now in place.
        ''' </summary>
        Friend Sub DeleteProjectFiles()
            Dim aspxWebConfigBackFile As String
            Dim applicationName As String
            Dim namespasceStr As String
            Dim appRelativePath As String
            Dim webConfigFile As String
            Dim webConfigBackFile As String
            Dim webConfigSetting As WebConfigSettings
            Dim defaultCultureValue As String
            Dim defaultUICultureValue As String
            Dim s As String
            Dim projectFilePath As String
            Dim webConfigStr As String
            Dim webConfigBackStr As String
            Dim ArtifactsTemplatePath As String
            Dim appProjectType As SharedUtils.ApplicationProjectType
            Dim visualStudioVersionForSolution As String
            Dim seperator As String = ".vbproj"
            Dim appLanguage As CodeLanguage = AppInfoSettings.[Current].GetCodeLanguageFromString()
            If (appLanguage = CodeLanguage.CSharp) Then
                seperator = ".csproj"
            End If
            Dim LinqOrEfString As String = "vb"
            If (appLanguage = CodeLanguage.CSharp) Then
                LinqOrEfString = "cs"
            End If
            projectFilePath = _appPath & "\" & ApplicationFunctions.GetApplicationName() & seperator
            Dim webInfoProjFilePath As String = _appPath & "\" & ApplicationFunctions.GetApplicationName() & seperator + ".webinfo"
            ' The .webinfo file is only deleted when the project file itself exists.
            If (System.IO.File.Exists(projectFilePath)) Then
                DeleteFile(projectFilePath, True)
                ' delete webinfo file
                DeleteFile(webInfoProjFilePath, True)
            End If
            webConfigFile = _appPath & "\Web.Config"
            defaultCultureValue = ""
            defaultUICultureValue = ""
            webConfigSetting = New WebConfigSettings(False)
            Dim oException As Exception
            ' Culture values are read before Web.Config is moved aside, so they can be written
            ' back later. A read failure is ignored and leaves them empty, which skips the
            ' restore.
            Try
                defaultCultureValue = webConfigSetting.GetSystemSetting("globalization", "culture")
                defaultUICultureValue = webConfigSetting.GetSystemSetting("globalization", "uiCulture")
            Catch oException
            End Try
            webConfigBackFile = _appPath & "\Web.Config.back"
            If (System.IO.File.Exists(webConfigFile)) Then
                ' Web.Config is only renamed when it exists. Without it there is no .back file and
                ' the appSettings copy below is skipped.
                MoveFileNoBack(webConfigFile, webConfigBackFile, True)
                ShowDeletedMessage("Web.Config")
            End If
            applicationName = ApplicationFunctions.GetApplicationName()
            namespasceStr = ApplicationFunctions.GetApplicationNamespace()
            appRelativePath = SharedUtils.GetApplicationDirectory()
            ArtifactsTemplatePath = CommonUtils.GetProjectTemplatePath(appLanguage, ProjectUtils.GetVisualStudioVersion())
            Dim enableLinqValue As Boolean = AppInfoSettings.Current.GetOptionValue("GenerateEntityFramework", Nothing, GalvaVik.Designer.Cdf.Constants.DeviceSizeEnum.Large)
            appProjectType = AppInfoSettings.Current.GetAppType()
            Dim spType As SharedUtils.SharePointType
            spType = AppInfoSettings.[Current].GetSPType()
            visualStudioVersionForSolution = AppInfoSettings.[Current].GetVSForSolutionFileSetting()
            ' In TestMode the project is not recreated, so the files below are whatever is already
            ' on disk.
            If (Not TestMode) Then
                ProjectUtils.CreateProject(applicationName, namespasceStr, appLanguage, spType, appProjectType, ProjectUtils.GetVisualStudioVersion(), enableLinqValue, appRelativePath, ArtifactsTemplatePath, visualStudioVersionForSolution, Nothing)

            End If

            webConfigStr = ""
            If (System.IO.File.Exists(webConfigFile)) Then
                webConfigStr = CommonUtils.ReadTextFile(webConfigFile)
            End If

            webConfigBackStr = ""
            If (System.IO.File.Exists(webConfigBackFile)) Then
                webConfigBackStr = CommonUtils.ReadTextFile(webConfigBackFile)
            End If

            ' The old <appSettings>...</appSettings> block replaces the first such block in the
            ' current Web.Config. Only the first occurrence of each tag is used, so the section
            ' must be present in both files.
            Dim index As Integer = webConfigBackStr.IndexOf("<appSettings>", StringComparison.InvariantCulture)
            Dim endIndex As Integer
            Dim length As Integer
            If (index > -1) Then
                endIndex = webConfigBackStr.IndexOf("</appSettings>", StringComparison.InvariantCulture)
                ' The length covers the closing tag. For <appSettings> at 40 and </appSettings> at
                ' 200, the length is 200 - 40 + 14 = 174 characters.
                length = endIndex - index + "</appSettings>".Length
                aspxWebConfigBackFile = webConfigBackStr.Substring(index, length)
                Dim startIndex As Integer = webConfigStr.IndexOf("<appSettings>", StringComparison.InvariantCulture)
                endIndex = webConfigStr.IndexOf("</appSettings>", StringComparison.InvariantCulture)
                length = endIndex - startIndex + "</appSettings>".Length
                Dim aspxWebConfig As String
                aspxWebConfig = webConfigStr.Substring(startIndex, length)
                s = webConfigStr.Replace(aspxWebConfig, aspxWebConfigBackFile)
                WriteFile(webConfigFile, s, False)
            End If

            'Restore culture back
            webConfigSetting = New WebConfigSettings(False)
            ' A new WebConfigSettings is created so the settings are read from the rewritten
            ' Web.Config. Only culture values that were non-empty before are set again.
            Dim restoreCulture As Boolean = False
            If (defaultCultureValue <> "") Then
                webConfigSetting.SetSystemSetting("globalization", "culture", defaultCultureValue)
                restoreCulture = True
            End If
            If (defaultUICultureValue <> "") Then
                webConfigSetting.SetSystemSetting("globalization", "uiCulture", defaultUICultureValue)
                restoreCulture = True
            End If
            'Write the culture back to web.config only when it's configed in web.config before
            If (restoreCulture) Then
                ' In TestMode nothing is saved and only write access to the config file is
                ' recorded.
                If (TestMode) Then
                    If (Not GalvaVik.DesignerUI.PageBuilder.PageUtils.IsWriteAllowed(webConfigSetting.FilePath, False, False, "saved", False)) Then
                        ReadOnlyFiles.Add(webConfigSetting.FilePath)
                    End If
                    restoreCulture = False
                Else
                    webConfigSetting.Save(True)
                End If
            End If

        End Sub

    End Class
End Namespace
