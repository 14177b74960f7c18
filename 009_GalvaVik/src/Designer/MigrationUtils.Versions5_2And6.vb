' Upgrades an existing generated application's files and settings to the layout used by later
' designer versions. Migrate_5_2_0, Migrate_5_2_1 and Migrate_6_0_0 each return at once unless
' _appVersion is below their threshold; otherwise they run a fixed sequence of text rewrites, file
' copies, deletions and settings conversions under _appPath. Page and layout files are read as
' text, edited by index or pattern searches, and written back with WriteFile. Component definition
' XML is loaded into ComponentDefinition, edited, and saved with PrintToFile, except in TestMode,
' where files that may not be written are collected in ReadOnlyFiles. Settings conversion reads
' mapping XML from the designer's Xml folder and moves old option names and paths onto
' AppInfoSettings.
Imports System.IO
Imports System.Text
Imports GalvaVik.Licensing
Imports GalvaVik.ProjectGeneratorLib
Imports System.Xml

Imports ASPXParser
Imports IML.Text
Imports BaseClasses.Utils
Imports BaseClasses.Utils.StringUtils
Imports BaseClasses
Imports GalvaVik.Designer.Cdf
Imports GalvaVik.Designer.Cdf.Constants
Imports GalvaVik.Designer.Cdf.Util

Namespace Designer
    Partial Friend Class MigrationUtils

#Region "Versions after 5.1.8"
        ''' <summary>
        ''' Handles each compositor whose Type is ImageButton. Each "Button-" prefixed property is
        ''' moved to its unprefixed passthrough name, and the prefixed entry is then removed by the
        ''' compositor's Name. A property is moved only when the unprefixed name is absent, so an
        ''' existing value is never overwritten. Returns True if any group changed, so the caller
        ''' knows to save.
        ''' </summary>
        Private Function ModifyButtonsPassThroughAttributes(ByVal cbf As ComponentDefinition) As Boolean
            Dim attrGroup As ComponentAttributeGroup
            Dim attrGroups As ComponentAttributeGroup() = cbf.GetCompositors("")
            Dim updated As Boolean = False

            For Each attrGroup In attrGroups
                ' Both sides are upper-cased with InvariantUCase, so "imagebutton" and
                ' "ImageButton" both match.
                If attrGroup.IsAttributePresent("Type") AndAlso InvariantUCase(attrGroup.GetAttribute("Type", Nothing)).Equals(InvariantUCase("ImageButton")) Then

                    ' Example: Button-CommandName="Save" with no CommandName gives
                    ' CommandName="Save" and removes Button-CommandName. If both names already
                    ' exist, nothing changes and the prefixed one stays.
                    If attrGroup.IsPropertyExists("Button-CommandName", False) AndAlso Not attrGroup.IsPropertyExists("CommandName", False) Then
                        attrGroup.CreateOrUpdatePassthroughAttribute("CommandName", attrGroup.GetPropertyString("Button-CommandName", False, Nothing))
                        cbf.RemoveCompositorPassthroughAttribute(attrGroup.GetAttribute("Name", Nothing), "Button-CommandName", True)
                        updated = True
                    End If
                    If attrGroup.IsPropertyExists("Button-Consumers", False) AndAlso Not attrGroup.IsPropertyExists("Consumers", False) Then
                        attrGroup.CreateOrUpdatePassthroughAttribute("Consumers", attrGroup.GetPropertyString("Button-Consumers", False, Nothing))
                        cbf.RemoveCompositorPassthroughAttribute(attrGroup.GetAttribute("Name", Nothing), "Button-Consumers", True)
                        updated = True
                    End If
                    If attrGroup.IsPropertyExists("Button-CausesValidation", False) AndAlso Not attrGroup.IsPropertyExists("CausesValidation", False) Then
                        attrGroup.CreateOrUpdatePassthroughAttribute("CausesValidation", attrGroup.GetPropertyString("Button-CausesValidation", False, Nothing))
                        cbf.RemoveCompositorPassthroughAttribute(attrGroup.GetAttribute("Name", Nothing), "Button-CausesValidation", True)
                        updated = True
                    End If

                    If attrGroup.IsPropertyExists("Button-RedirectURL", False) AndAlso Not attrGroup.IsPropertyExists("RedirectURL", False) Then
                        attrGroup.CreateOrUpdatePassthroughAttribute("RedirectURL", attrGroup.GetPropertyString("Button-RedirectURL", False, Nothing))
                        cbf.RemoveCompositorPassthroughAttribute(attrGroup.GetAttribute("Name", Nothing), "Button-RedirectURL", True)
                        updated = True
                    End If
                    If attrGroup.IsPropertyExists("Button-CommandArgument", False) AndAlso Not attrGroup.IsPropertyExists("CommandArgument", False) Then
                        attrGroup.CreateOrUpdatePassthroughAttribute("CommandArgument", attrGroup.GetPropertyString("Button-CommandArgument", False, Nothing))
                        cbf.RemoveCompositorPassthroughAttribute(attrGroup.GetAttribute("Name", Nothing), "Button-CommandArgument", True)
                        updated = True
                    End If
                    ' Button-Text has no unprefixed counterpart here, so it is removed without
                    ' copying its value anywhere.
                    If attrGroup.IsPropertyExists("Button-Text", False) Then
                        cbf.RemoveCompositorPassthroughAttribute(attrGroup.GetAttribute("Name", Nothing), "Button-Text", True)
                        updated = True
                    End If

                End If
            Next
            Return updated
        End Function

        ''' <summary>
        ''' For all html files in the Menu Panels folder, remove the width attribute
        ''' from the table tag inside the menus td tag.
        ''' </summary>
        Private Function MigrateMenuLayoutFiles() As Boolean


            Dim layoutfiles As FileInfo()
            Dim updated As Boolean
            Dim layoutFile As FileInfo
            updated = False

            Dim content As String = ""
            Dim menuTdIndex As Integer
            Dim tableIndex As Integer
            Dim endTdLength As Integer
            Dim tableLength As Integer
            Dim endTableIndex As Integer
            Dim widthAttribIndex As Integer
            Dim widtAttributeLength As Integer
            ' The search under Menu Panels is recursive, so html files in subfolders are included.
            layoutfiles = FileUtils.FindFiles(New DirectoryInfo(_appPath + "\Menu Panels"), "*.html", True)
            For Each layoutFile In layoutfiles
                Try
                    content = CommonUtils.ReadTextFile(layoutFile.FullName)
                    ' Searches for an opening td with class "menus". Its match length is added to
                    ' the index so the following table search starts after that td's opening text.
                    menuTdIndex = GetIndex(content, "<td\s*class\s*=\s*""menus""\s*", 0, False)
                    If menuTdIndex > -1 Then
                        endTdLength = GetLength(content, "<td\s*class\s*=\s*""menus""\s*", 0, False)
                        tableIndex = GetIndex(content, "<table", menuTdIndex + endTdLength, False)
                        If tableIndex > -1 Then
                            tableLength = GetLength(content, "<table", menuTdIndex + endTdLength, False)
                            endTableIndex = GetIndex(content, ">", tableIndex + tableLength, False)
                            ' The width attribute is removed only if it lies before the first '>'
                            ' after "<table", that is, inside the table's own start tag. For
                            ' example, in <td class="menus"><table width="100%" border="0">,
                            ' width="100%" is cut out, while a width on a later element is left
                            ' alone.
                            widthAttribIndex = GetIndex(content, "width\s*=\s*""\S*""", tableIndex + tableLength, False)
                            If widthAttribIndex > -1 AndAlso endTableIndex > -1 AndAlso widthAttribIndex < endTableIndex Then
                                widtAttributeLength = GetLength(content, "width\s*=\s*""\S*""", tableIndex + tableLength, False)
                                content = content.Remove(widthAttribIndex, widtAttributeLength)
                                updated = True
                            End If

                        End If
                    End If
                    ' The updated flag is shared across the loop, so it is reset after each write
                    ' and the next file starts clean.
                    If updated Then
                        WriteFile(layoutFile.FullName, content, False)
                        updated = False
                    End If
                    ' The checksum is refreshed for every file that was read, whether or not its
                    ' content changed.
                    UpdateCheckSum(layoutFile.FullName, content)

                Catch ex As Exception
                    ' An error in one file is swallowed and the loop continues with the next file.
                    updated = False
                End Try
            Next

        End Function
        ''' <summary>
        ''' Builds the path of the XML definition beside the layout file, with the same folder, the
        ''' same base name and an .xml extension (for example Menu Panels\Top.html gives Menu
        ''' Panels\Top.xml). It then stores a checksum of the given content there. The value is
        ''' written only when the definition already has a CheckSum self attribute; otherwise
        ''' nothing is saved.
        ''' </summary>
        Private Sub UpdateCheckSum(ByVal filePath As String, ByRef layoutFileContent As String)
            'lets first save the Cdf file Path
            If filePath Is Nothing Or filePath.Trim = "" Then
                Exit Sub
            End If
            Dim cdfFile As String = System.IO.Path.GetDirectoryName(filePath) + "\" + System.IO.Path.GetFileNameWithoutExtension(filePath) + ".xml"
            Dim cbf As New ComponentDefinition(cdfFile)
            ' The checksum joins the content's hash code and its character count with a dash, so
            ' 1200 characters of text give "<hash>-1200".
            Dim cSum As String = layoutFileContent.GetHashCode & "-" & layoutFileContent.Length
            If cbf.IsSelfAttributeExisting("CheckSum") Then
                cbf.CreateOrUpdateSelfAttribute("CheckSum", cSum)
                ' In TestMode nothing is written. The file is only checked for writability and, if
                ' writing is refused, recorded in ReadOnlyFiles.
                If TestMode Then
                    If Not GalvaVik.DesignerUI.PageBuilder.PageUtils.IsWriteAllowed(cdfFile, False, False, "saved", False) Then
                        ReadOnlyFiles.Add(cdfFile)
                    End If
                Else
                    cbf.PrintToFile(cdfFile)
                End If

            End If
        End Sub

        ''' <summary>
        ''' Runs only for apps older than 5.2.0: 5.1.8 proceeds, while 5.2.0 returns at once. The
        ''' html files are restyled first. The aspx pass then receives the list of files already
        ''' handled, so a root name done in html is not redone. Component definitions are updated
        ''' before the date selector files are deleted.
        ''' </summary>
        Private Sub Migrate_5_2_0()
            If Not (_appVersion < New System.Version(5, 2, 0)) Then
                Exit Sub
            End If

            RemoveSignInOutTemplates()
            Dim completedFiles As ArrayList
            ' Passing Nothing makes ReplaceStylesInHtml start its own list of handled files.
            completedFiles = ReplaceStylesInHtml(Nothing)
            ReplaceStylesInAspx(completedFiles)

            'copy theme files
            Dim theme As String
            theme = AppInfoSettings.Current.GetOptionString("Theme", Nothing, "", DeviceSizeEnum.Large)
            Dim retileAllList As List(Of String)
            ' Any paths returned by the theme copy are added to ReadOnlyFiles for reporting.
            retileAllList = AppWizardUtils.CopyThemeFiles(_appPath, theme, True, True, True, True, _appVersion, False, TestMode, "", True)
            If retileAllList IsNot Nothing AndAlso retileAllList.Count > 0 Then
                ReadOnlyFiles.AddRange(retileAllList)
            End If
            'copy resource files
            CopyResourceFiles()
            'update date selector settings in cbf files
            ProcessCbfFiles_5_2_0()
            'remove old style files
            DeleteStyleFiles()
            'remove DS related files
            DeleteDateSelectorFiles()
            'Delete base application page
            DeleteBaseApplicationPage()
        End Sub

        ''' <summary>
        ''' Deletes every file in the Styles folder whose name begins with "Style.", with any
        ''' extension, and reports each deletion.
        ''' </summary>
        Private Sub DeleteStyleFiles()
            Dim styleFiles() As String
            styleFiles = System.IO.Directory.GetFiles(_appPath + "\Styles\", "Style.*")
            For Each styleFile As String In styleFiles
                ' Each path is checked again before deletion, because the list was taken earlier
                ' with Directory.GetFiles.
                If System.IO.File.Exists(styleFile) Then
                    DeleteFile(styleFile, True)
                    ShowDeletedMessage(styleFile)
                End If
            Next
        End Sub

        ''' <summary>
        ''' Removes DateSelector.* from Shared and FvDsHyperlink.* from App_Code\Shared, reporting
        ''' each deleted file.
        ''' </summary>
        Private Sub DeleteDateSelectorFiles()

            Dim dsFiles() As String
            Dim fvDsHyperLinkFiles() As String
            dsFiles = System.IO.Directory.GetFiles(_appPath + "\Shared\", "DateSelector.*")
            fvDsHyperLinkFiles = System.IO.Directory.GetFiles(_appPath + "\App_Code\Shared\", "FvDsHyperlink.*")

            For Each dsFile As String In dsFiles
                If System.IO.File.Exists(dsFile) Then
                    DeleteFile(dsFile, True)
                    ShowDeletedMessage(dsFile)
                End If
            Next
            For Each fvDsHyperLinkFile As String In fvDsHyperLinkFiles
                If System.IO.File.Exists(fvDsHyperLinkFile) Then
                    DeleteFile(fvDsHyperLinkFile, True)
                    ShowDeletedMessage(fvDsHyperLinkFile)
                End If
            Next
        End Sub
        ''' <summary>
        ''' Builds new settings from the pre-5.2 settings. Each Convert element in the conversion
        ''' XML is keyed by its oldname. For each non-empty old option, a matching conversion
        ''' supplies the new name and path and may map the value. Options the new settings do not
        ''' define are still stored under their old name with no path, and the list of their names
        ''' is handed to the main form.
        ''' </summary>
        Private Function MigrateAppinfo_5_2_0() As AppInfoSettings
            Dim fpath As String = SharedUtils.GetDesignerPath("Xml", OptionConversionFile)
            Dim convertData As New XmlDocument
            convertData.Load(fpath)
            Dim conversions As New Hashtable
            For Each xn As XmlNode In convertData.GetElementsByTagName("Convert")
                ' Hashtable.Add throws on a repeated key, so two Convert elements with the same
                ' oldname make this load fail before any settings are touched.
                conversions.Add(xn.Attributes("oldname").Value, xn)
            Next
            Dim oldSettings As AppInfoSettingsPre52 = AppInfoSettingsPre52.GetApplicationSettings()
            Dim undefOptions As New ArrayList
            Dim newSettings As AppInfoSettings = AppInfoSettings.CreateApplicationSettings()
            If Not IsNothing(oldSettings) AndAlso Not IsNothing(oldSettings.GetNodes()) Then
                Dim fname As String = Path.Combine(SharedUtils.GetApplicationDirectory(), "appinfo.xml")
                Dim backupFName As String = fname + ".back"
                ' The old appinfo.xml is moved to appinfo.xml.back, and any failure of that move
                ' is ignored.
                Try
                    MoveFileNoBack(fname, backupFName, False)
                Catch ex As Exception
                End Try


                For Each node As XmlNode In oldSettings.GetNodes()
                    Dim optName As String = node.Name
                    Dim optValue As String = node.InnerText
                    ' Empty options are skipped entirely, so they are not reported as undefined
                    ' either.
                    If IsNothing(optValue) OrElse optValue = "" Then
                        Continue For
                    End If
                    ' The Hashtable indexer gives Nothing for a missing key, and newnode is only
                    ' used inside the Contains check below.
                    Dim newnode As XmlNode = conversions(optName)
                    Dim newName As String = optName
                    Dim newPath As String = Nothing
                    ' String values "true" and "false" become Booleans; all other values pass
                    ' through unchanged.
                    Dim newval As Object = ConvertObjectType(optValue)
                    If (conversions.Contains(optName)) Then
                        'if there is a key defined, modify accordingly
                        newPath = newnode.Attributes("newpath").Value
                        newName = newnode.Attributes("newname").Value
                        For Each valConverter As XmlNode In newnode.ChildNodes
                            Dim oldval As String = valConverter.Attributes("oldvalue").Value
                            Dim newvValue As Object
                            newvValue = valConverter.Attributes("newvalue").Value
                            ' The value mapping is case-insensitive and the first match wins, and
                            ' a mapping with an empty newvalue is ignored. Example: old value
                            ' "Yes" with oldvalue="yes" and newvalue="true" gives Boolean True.
                            If InvariantLCase(optValue) = InvariantLCase(oldval) AndAlso CType(newvValue, String) <> "" Then
                                newval = ConvertObjectType(newvValue)
                                Exit For
                            End If
                        Next
                    End If
                    ' If the converted name and path are unknown to the new settings, the old name
                    ' is kept and recorded as undefined.
                    If newSettings.HasOption(newName, newPath) Then
                        newSettings.SetOptionValue(newName, newval, newPath, DeviceSizeEnum.Large)
                    Else
                        undefOptions.Add(optName)
                        newSettings.SetOptionValue(optName, newval, Nothing, DeviceSizeEnum.Large)
                    End If
                Next

                Dim mainFrm As DesignerUI.Main.MainForm = DesignerUI.Main.MainForm.Instance()
                mainFrm.UndefinedAppinfoMigration = undefOptions
            End If
            Return newSettings
        End Function

        ''' <summary>
        ''' Only String inputs whose text is "true" or "false", in any letter case, become Booleans,
        ''' so "10" or "yes" come back as the same string. A Nothing argument throws on GetType.
        ''' </summary>
        Private Function ConvertObjectType(ByVal obj As Object) As Object
            If obj.GetType().Name.ToLower = "string" Then
                Dim str As String = obj
                Select Case str.ToLower()
                    Case "true" : Return True
                    Case "false" : Return False
                End Select
            End If
            Return obj
        End Function

        ''' <summary>
        ''' Strips the extension by replacing its text everywhere in the name, so "List.aspx" gives
        ''' "List". A name such as "a.aspx.aspx" loses both occurrences and gives "a".
        ''' </summary>
        Private Function RootFileName(ByVal fi As FileInfo) As String
            Dim fname As String = fi.Name
            Dim extn As String = fi.Extension
            Dim retval As String = fname.Replace(extn, "")
            Return retval
        End Function

        ''' <summary>
        ''' Among .aspx files anywhere under Shared, only a file whose root name is
        ''' LargeListSelector is migrated, and only if that root was not handled before. Because
        ''' roots ignore extensions, an already handled LargeListSelector.html prevents the aspx
        ''' pass. Handled files are added to the list that is passed in, and that same list is
        ''' returned.
        ''' </summary>
        Private Function ReplaceStylesInAspx(ByVal completedFiles As ArrayList) As ArrayList
            If IsNothing(completedFiles) Then
                completedFiles = New ArrayList
            End If

            Dim completedRoots As New ArrayList
            Dim aspxFiles As FileInfo()
            Dim aspxFile As FileInfo
            Dim fileRoot As String
            For Each fi As FileInfo In completedFiles
                completedRoots.Add(RootFileName(fi))
            Next

            aspxFiles = FileUtils.FindFiles(New DirectoryInfo(_appPath + "\Shared"), "*.aspx", True)
            For Each aspxFile In aspxFiles
                fileRoot = RootFileName(aspxFile)
                If Not completedRoots.Contains(fileRoot) AndAlso fileRoot = "LargeListSelector" Then
                    MigrateHtmlStyles(aspxFile.FullName)
                    completedFiles.Add(aspxFile)
                End If
            Next
            Return (completedFiles)
        End Function

        ''' <summary>
        ''' Restyles every html file under the application folder, searching recursively, that
        ''' isUpdatableHtmlFile accepts, unless its root name is already in the incoming list.
        ''' Handled files are appended to the list, which is returned for the aspx pass.
        ''' </summary>
        Private Function ReplaceStylesInHtml(ByVal completedFiles As ArrayList) As ArrayList

            If IsNothing(completedFiles) Then
                completedFiles = New ArrayList
            End If

            Dim completedRoots As New ArrayList
            Dim htmlFiles As FileInfo()
            Dim htmlFile As FileInfo
            Dim fileRoot As String
            For Each fi As FileInfo In completedFiles
                completedRoots.Add(RootFileName(fi))
            Next

            htmlFiles = FileUtils.FindFiles(New DirectoryInfo(_appPath), "*.html", True)
            For Each htmlFile In htmlFiles
                fileRoot = RootFileName(htmlFile)
                ' Only roots from the incoming list are skipped. Files added during this loop are
                ' not added to completedRoots, so html files with the same name in different
                ' folders are each processed.
                If Not completedRoots.Contains(fileRoot) Then
                    If isUpdatableHtmlFile(htmlFile.FullName(), True) Then
                        MigrateHtmlStyles(htmlFile.FullName)
                        completedFiles.Add(htmlFile)
                    End If
                End If
            Next

            Return completedFiles
        End Function


        ''' <summary>
        ''' Replaces the first stylesheet link tag with styleTagsHtml. The tag is found
        ''' case-insensitively by searching an upper-cased copy of the text.
        ''' </summary>
        Private Sub MigrateHtmlStyles(ByVal filePath As String)
            Try

                Dim beginPattern As String = "<LINK REL=""STYLESHEET"
                Dim endPattern As String = "/>"

                Dim contentBuilder As StringBuilder
                Dim newFileText As String, fileText As String
                Dim startIdx As Integer, endIdx As Integer, themeIdx As Integer


                fileText = CommonUtils.ReadTextFile(filePath)
                Dim fileTextUpper As String = InvariantUCase(fileText)
                startIdx = fileTextUpper.IndexOf(beginPattern, StringComparison.InvariantCulture)
                If startIdx < 0 Then
                    Exit Sub
                End If
                ' The search for "/>" starts 20 characters after the match start, which is still
                ' inside the matched link prefix, so it finds the end of this tag.
                endIdx = fileTextUpper.IndexOf(endPattern, startIdx + 20, StringComparison.InvariantCulture)
                If endIdx < 0 Then
                    Exit Sub
                End If
                ' The method leaves the file alone only when "STYLE.CSS" first appears after the
                ' tag end. If it does not appear at all, IndexOf gives -1 and the replacement
                ' still happens.
                themeIdx = fileTextUpper.IndexOf("STYLE.CSS", startIdx + 20, StringComparison.InvariantCulture)
                If themeIdx > endIdx Then
                    Exit Sub
                End If

                ' Indexes found in the upper-cased copy are applied to the original text, which
                ' relies on both having the same length.
                contentBuilder = New StringBuilder(fileText.Substring(0, startIdx))
                contentBuilder.Append(styleTagsHtml)
                ' The +2 skips the "/>" itself. For example, A<link rel="stylesheet"
                ' href="Style.css" />B becomes A followed by styleTagsHtml and then B.
                contentBuilder.Append(fileText.Substring(endIdx + 2))

                newFileText = contentBuilder.ToString()

                'write it to file
                WriteFile(filePath, newFileText, False)


            Catch ex As Exception
            End Try
        End Sub

        ''' <summary>
        ''' For each listed definition file, drops attribute groups with an empty key and then
        ''' checks every compositor for date fields. A compositor bound to a table date column, or
        ''' one of Type DateFilter, gets DateSelectorType=Default when its style is TextBox. The
        ''' file is saved only when a date rule fired, so removing empty-key groups alone does not
        ''' trigger a save.
        ''' </summary>
        Private Sub ProcessCbfFiles_5_2_0()
            Dim cbfFiles As New ArrayList(100)
            GetCbfFileNames(cbfFiles)
            Dim attributevalue As String
            For Each cbfFile As String In cbfFiles
                If Not File.Exists(cbfFile) Then
                    Continue For
                End If
                Dim modified As Boolean = False
                Try
                    Dim cbf As New ComponentDefinition(cbfFile)

                    'remove attribute groups that have no name
                    Dim entry As DictionaryEntry
                    Dim groups As New ArrayList
                    Dim groupKey As String
                    ' The groups to keep are collected first and the dictionary is rebuilt
                    ' afterwards, because changing a dictionary while it is being enumerated makes
                    ' the enumerator fail.
                    Dim groupEnum As IDictionaryEnumerator = cbf.GetAttributeGroups().GetEnumerator()
                    While groupEnum.MoveNext()
                        entry = CType(groupEnum.Current, DictionaryEntry)
                        groupKey = CStr(entry.Key)
                        If groupKey <> "" Then
                            groups.Add(entry)
                        End If
                    End While
                    cbf.GetAttributeGroups().Clear()
                    For Each entry In groups
                        cbf.GetAttributeGroups().Add(entry.Key, entry.Value)
                    Next

                    Dim attr As String
                    Dim tabledef As SchemaManagement.XmlTableDefinition
                    Dim tablename As String
                    'modify any date cbf of type datefilter
                    'update any textbox date to have datepicker as value

                    Dim objCol As SchemaManagement.ColumnDefinition

                    Dim attrGroups As ComponentAttributeGroup() = cbf.GetCompositors("")
                    For Each attrGroup As ComponentAttributeGroup In attrGroups
                        'get table name
                        If attrGroup.IsAttributePresent("Table") Then
                            tablename = attrGroup.GetAttribute("Table", Nothing)
                            tabledef = SchemaManagement.Common.SchemaMgr.GetCurrentlyLinkedTableDefinition(tablename)
                            If attrGroup.IsAttributePresent("Field") Then
                                attr = attrGroup.GetAttribute("Field", Nothing)
                                If attr <> "" AndAlso attr <> Nothing Then
                                    objCol = tabledef.GetColumnByAnyName(attr)
                                    If AppWizardUtils.isDate(objCol.Type) Then
                                        attributevalue = ""
                                        ' FieldValueStyle takes precedence over FieldDisplayStyle,
                                        ' and when neither is present the value stays empty and no
                                        ' change is made.
                                        If attrGroup.IsAttributePresent("FieldValueStyle") Then
                                            attributevalue = attrGroup.GetAttribute("FieldValueStyle", Nothing)
                                        ElseIf attrGroup.IsAttributePresent("FieldDisplayStyle") Then
                                            attributevalue = attrGroup.GetAttribute("FieldDisplayStyle", Nothing)
                                        End If
                                        If attributevalue <> "" AndAlso attributevalue <> Nothing AndAlso attributevalue = "TextBox" Then
                                            ' The property name is the field name with a fixed
                                            ' suffix, so the field OrderDate gives
                                            ' "OrderDateFvDsHyperLink:Visible".
                                            If attrGroup.IsPropertyExists(attr & "FvDsHyperLink:Visible", False) Then
                                                attrGroup.RemoveProperty(attr & "FvDsHyperLink:Visible", False)
                                            End If
                                            attrGroup.CreateOrUpdatePassthroughAttribute("DateSelectorType", "Default")
                                            modified = True
                                        End If
                                    End If
                                End If
                            End If
                        End If
                        If attrGroup.IsAttributePresent("Type") Then
                            attributevalue = attrGroup.GetAttribute("Type", Nothing)
                            If attributevalue <> "" AndAlso attributevalue <> Nothing AndAlso attributevalue = "DateFilter" Then
                                ' If neither style attribute exists, attributevalue still holds
                                ' "DateFilter", which is not "TextBox", so the compositor is left
                                ' unchanged.
                                If attrGroup.IsAttributePresent("FieldValueStyle") Then
                                    attributevalue = attrGroup.GetAttribute("FieldValueStyle", Nothing)
                                ElseIf attrGroup.IsAttributePresent("FieldDisplayStyle") Then
                                    attributevalue = attrGroup.GetAttribute("FieldDisplayStyle", Nothing)
                                End If
                                If attributevalue <> "" AndAlso attributevalue <> Nothing AndAlso attributevalue = "TextBox" Then
                                    attrGroup.CreateOrUpdatePassthroughAttribute("DateSelectorType", "Default")
                                    modified = True
                                End If
                            End If
                        End If
                    Next
                    If modified Then
                        'save the cbf
                        If TestMode Then
                            If Not GalvaVik.DesignerUI.PageBuilder.PageUtils.IsWriteAllowed(cbfFile, False, False, "saved", False) Then
                                ReadOnlyFiles.Add(cbfFile)
                            End If
                        Else
                            cbf.PrintToFile(cbfFile)
                        End If
                    End If
                Catch ex As Exception
                    'go to other files
                End Try

            Next
        End Sub
#End Region

        Private Sub Migrate_5_2_1()
            If Not (_appVersion < New System.Version(5, 2, 1)) Then
                Exit Sub
            End If
        End Sub

        ''' <summary>
        ''' Runs only for apps older than 6.0.0. The current settings are passed through GetClone
        ''' and ReplaceWith before conversion, so the later AppInfoSettings.Current calls act on
        ''' whatever ReplaceWith installed. Option conversion runs before the file copies and
        ''' deletions, and component definitions are processed last.
        ''' </summary>
        Private Sub Migrate_6_0_0()
            Dim oldSettings As AppInfoSettings
            Dim newSettings As AppInfoSettings
            If Not (_appVersion < New System.Version(6, 0, 0)) Then
                Exit Sub
            End If

            newSettings = AppInfoSettings.Current()
            oldSettings = AppInfoSettings.GetClone(newSettings)
            AppInfoSettings.ReplaceWith(oldSettings)

            Dim nametbl As New ArrayList
            Dim pathtbl As New ArrayList
            ' ReadConversionData fills the two lists from the conversion file, and
            ' MigrateAppinfoOptions then applies them to the current settings.
            ReadConversionData(Migration6_0_File, nametbl, pathtbl)
            MigrateAppinfoOptions(nametbl, pathtbl)

            CopyResxFiles()
            MigrateWebConfigForEmailServerSettings()
            UpdateWebConfigLogevents()
            DeleteAjaxControlToolkitDll()
            DeleteMySqlDataDll()
            DeleteBaseApplicationFiles()

            DeleteImportDataFiles()
            DeleteLanguageFiles()
            DeletePaginationShortFiles()
            DeleteFile(_appPath + "\ApplicationWebForm.js", True)
            DeleteFile(_appPath + "\Bin\report.dll", True)

            Dim theme As String
            ' The theme is read after option migration, so it comes from the migrated settings.
            theme = AppInfoSettings.Current.GetOptionValue("Theme", Nothing, DeviceSizeEnum.Large)
            AddEmailAndPrintHeaderFiles(theme)

            ProcessCbfFiles_6_0_0()
        End Sub

        ''' <summary>
        ''' Copies EmailHeader and PrintHeader html from the theme's Header and Footer folder, and
        ''' their XML definitions from the project template, into the app's Header and Footer
        ''' folder. The first failure stops the remaining copies and is reported through
        ''' ShowDeletedMessage, prefixed with "Header.xml".
        ''' </summary>
        Private Sub AddEmailAndPrintHeaderFiles(ByVal theme As String)
            Try

                Dim sourcefile As String
                Dim destfile As String
                sourcefile = SharedUtils.GetDesignThemesPath(theme & "\Header and Footer", "") & "\EmailHeader.html"
                destfile = _appPath & "\Header and Footer\EmailHeader.html"
                CopyFile(sourcefile, destfile, True)
                sourcefile = SharedUtils.GetDesignThemesPath(theme & "\Header and Footer", "") & "\PrintHeader.html"
                destfile = _appPath & "\Header and Footer\PrintHeader.html"
                CopyFile(sourcefile, destfile, True)


                sourcefile = ApplicationFunctions.GetApplicationProjectTemplatePath() & "\Header and Footer\EmailHeader.xml"
                destfile = _appPath & "\Header and Footer\EmailHeader.xml"
                CopyFile(sourcefile, destfile, True)
                sourcefile = ApplicationFunctions.GetApplicationProjectTemplatePath() & "\Header and Footer\PrintHeader.xml"
                destfile = _appPath & "\Header and Footer\PrintHeader.xml"
                CopyFile(sourcefile, destfile, True)

            Catch ex As Exception
                ShowDeletedMessage("Header.xml" + ex.Message)
            End Try
        End Sub

        ''' <summary>
        ''' Reads the children of the MigrationData root, but only OptionConversions elements are
        ''' used. Their ConvertOption children are appended to nametbl and their ConvertPath
        ''' children to pathtbl, and all other elements are ignored. The lists are filled in place,
        ''' so the caller must create them first.
        ''' </summary>
        Private Sub ReadConversionData(ByVal fname As String, ByRef nametbl As ArrayList, ByRef pathtbl As ArrayList)
            Dim fpath As String = SharedUtils.GetDesignerPath("Xml", fname)
            Dim convertData As New XmlDocument
            convertData.Load(fpath)
            Dim root As XmlNode = convertData.SelectSingleNode("MigrationData")
            For Each convertinfo As XmlNode In root.ChildNodes
                Dim optionname As String = convertinfo.LocalName

                Select Case optionname
                    Case "OptionConversions"
                        Dim newnode As XmlNode
                        For Each newnode In convertinfo.ChildNodes
                            Select Case newnode.LocalName
                                Case "ConvertOption"
                                    nametbl.Add(newnode)
                                Case "ConvertPath"
                                    pathtbl.Add(newnode)
                            End Select
                        Next

                    Case Else
                End Select
            Next

        End Sub


        ''' <summary>
        ''' For each ConvertOption, reads the value at oldname and oldpath from the current settings
        ''' and writes it to newname and newpath. Options with no old value are recorded as
        ''' undefined and skipped. Each ConvertPath then copies a whole option path to its new
        ''' location. Old entries are left in place.
        ''' </summary>
        Private Function MigrateAppinfoOptions(ByVal nametbl As ArrayList, ByVal pathtbl As ArrayList)

            Dim undefOptions As New ArrayList
            Dim newOptions As New ArrayList

            Dim attrs As XmlAttributeCollection
            Dim val, existing As Object
            Dim oldname, newname, oldpath, newpath As String
            Dim convertitem As XmlNode

            For Each convertitem In nametbl
                attrs = convertitem.Attributes
                oldname = attrs("oldname").Value
                newname = attrs("newname").Value
                oldpath = attrs("oldpath").Value
                newpath = attrs("newpath").Value
                'We need to get the old path option if it is exists, but do not add if path is undefined
                val = AppInfoSettings.Current.GetOptionValue(oldname, oldpath, DeviceSizeEnum.Large)

                'if item with old name path pair is not defined, continue then next item
                If IsNothing(val) Then
                    undefOptions.Add(oldname)
                    Continue For
                End If

                existing = AppInfoSettings.Current.GetOptionValue(newname, newpath, DeviceSizeEnum.Large)

                'if item with new name path pair is not yet defined, add it.

                If IsNothing(existing) Then
                    newOptions.Add(newname)
                End If
                ' When existing is Nothing, Equals returns False for a non-null val, so the value
                ' is set. For example, val "Blue" with no existing value is written, while an
                ' equal existing value is kept.
                If val.Equals(existing) Then
                    'the new value is the same as the already defined value
                    'so don't reset it. 
                    Continue For
                End If
                ' A failed write is recorded in newOptions as well.
                If AppInfoSettings.Current.SetOptionValue(newname, val, newpath, DeviceSizeEnum.Large) = False Then
                    'setting had problem
                    newOptions.Add(newname)
                End If
            Next

            For Each convertpath As XmlNode In pathtbl
                attrs = convertpath.Attributes
                oldpath = attrs("oldpath").Value
                newpath = attrs("newpath").Value
                ' Names returned by CopyOptionsToNewPath are appended to newOptions, and a Nothing
                ' result adds none.
                Dim coppied As ArrayList = AppInfoSettings.Current.CopyOptionsToNewPath(oldpath, newpath)
                If IsNothing(coppied) = False Then
                    newOptions.AddRange(coppied)
                End If
            Next

        End Function

    End Class
End Namespace
