Imports System.IO
Imports System.Text
Imports System.Management
Imports BaseClasses.Utils
Imports GalvaVik.Designer.Cdf

Namespace Designer

    Partial Friend Class MigrationUtils

        ''' <summary>
        ''' Edits the page markup in htmlContent in two passes. The first pass, for each table named
        ''' in tableControlsList that has a "Table" compositor in def, swaps the three-column spacer
        ''' header cell for a spacer cell plus a select-all selection cell, and registers a matching
        ''' Selection compositor. The second pass adds a moveToThisTableRow onclick to every icon
        ''' cell that starts with a selection control.
        ''' </summary>
        Private Sub AddSelectAllCheckBox(ByVal htmlContent As StringBuilder, ByVal tableControlsList As ArrayList, ByVal def As ComponentDefinition)
            'Find table control - get name of table control
            Dim subStartIndex As Integer = 0
            ' Searches run on this lowercased copy, and the positions found are then applied to
            ' htmlContent itself. This relies on lowercasing leaving every character at the same
            ' position.
            Dim contentLower As String
            contentLower = StringUtils.InvariantLCase(htmlContent.ToString())
            Dim tbStart As String = "<gen:table"
            Dim tbEnd As String = "</gen:table>"
            Dim tbItemStart As String = "<gen:itemtemplate"
            Dim tbItemEnd As String = "</gen:itemtemplate>"
            Dim tbSelectStart As String = "<gen:selection"
            Dim tbSelectEnd As String = "</gen:selection>"

            Dim tableName As String

            ' Each search starts at subStartIndex, which advances past the closing tag of the
            ' previous table. The names therefore have to be listed in the order the tables appear
            ' in the markup, or a later-listed earlier table is not found.
            For Each tableName In tableControlsList

                ' Obtain + check table element
                Dim tblIndex As Integer = contentLower.IndexOf(tbStart & " name=""" & StringUtils.InvariantLCase(tableName) & """", subStartIndex, StringComparison.InvariantCulture)

                ' Get start search index of item template
                Dim tblItemSearchIndex As Integer = subStartIndex
                ' When the table tag is missing, tblIndex stays -1, so the guard below skips the
                ' edit. The closing-tag search still moves on from the previous position.
                If tblIndex > -1 Then tblItemSearchIndex = tblIndex

                ' Obtain end of table element
                Dim tblEndIndex As Integer = contentLower.IndexOf(tbEnd, tblItemSearchIndex, StringComparison.InvariantCulture)

                ' Obtain length
                Dim tblLength As Integer = tblEndIndex - tblIndex

                ' Only tables whose compositor exists in def and carries a "Table" attribute are
                ' changed. Other names only advance the search position.
                If def.IsCompositorExisting(tableName) Then
                    Dim comp As ComponentAttributeGroup = def.GetCompositor(tableName, False)
                    If comp.IsAttributePresent("Table") Then
                        Dim tableMode As String = comp.GetAttribute("Table", Nothing)
                        Dim toggleName As String = tableName & "ToggleAll"
                        Dim oldHeaderCell As String = ""
                        Dim newHeaderCells As String = ""

                        If tblIndex > -1 AndAlso tblEndIndex > -1 Then

                            ' The new markup keeps the total header width at three columns: a
                            ' two-column spacer plus one cell holding a GEN:SELECTION named
                            ' tableName & "ToggleAll". For a table named Orders, the new cell is
                            ' named OrdersToggleAll.
                            oldHeaderCell = "<th class=""header_cell"" colspan=""3""><img src=""../Images/space.gif"" height=""1"" width=""1"" alt="""" /></th>"
                            newHeaderCells = "<th class=""header_cell"" colspan=""2""><img src=""../Images/space.gif"" height=""1"" width=""1"" alt=""""/></th>" & vbCrLf & _
                            "<th class=""header_cell"" style=""padding:0px;vertical-align:middle;""><GEN:SELECTION NAME=""" & toggleName & """></GEN:SELECTION></th>"

                            ' This is a case-sensitive check over the whole page, not just this
                            ' table. If the plain spacer cell appears nowhere, the variant with
                            ' scope="col" is the one replaced.
                            If htmlContent.ToString.IndexOf(oldHeaderCell, StringComparison.InvariantCulture) = -1 Then
                                oldHeaderCell = "<th class=""header_cell"" scope=""col"" colspan=""3""><img src=""../Images/space.gif"" height=""1"" width=""1"" alt="""" /></th>"
                            End If

                            ' This overload replaces every oldHeaderCell only inside
                            ' tblIndex..tblIndex+tblLength, so header cells of other tables stay
                            ' untouched. For example, with tblIndex 100 and tblEndIndex 400, only
                            ' characters 100 to 399 are searched, and the closing table tag is
                            ' excluded.
                            htmlContent.Replace(oldHeaderCell, newHeaderCells, tblIndex, tblLength)
                            ' The replacement lengthens the text, so both the lowercase copy and
                            ' the closing-tag position have to be recomputed. Otherwise the next
                            ' table's search would start at a stale, too-early offset.
                            contentLower = StringUtils.InvariantLCase(htmlContent.ToString())
                            tblEndIndex = contentLower.IndexOf(tbEnd, tblIndex, StringComparison.InvariantCulture)

                            ' Create new checkbox compositor
                            Dim comp1 As New ComponentAttributeGroup(toggleName, "Selection")
                            comp1.CreateOrUpdatePassthroughAttribute("onclick", "toggleAllCheckboxes(this);")
                            comp1.CreateOrUpdateAttribute("InsideControl", tableName)
                            ' The compositor is added only when no compositor of that name exists
                            ' yet, so running the migration twice does not add a duplicate.
                            If Not def.IsCompositorExisting(toggleName) Then
                                def.AddCompositor(toggleName, comp1)
                            End If
                        End If
                    End If
                End If

                ' Refresh search index
                subStartIndex = tblEndIndex + tbEnd.Length
            Next

            ' <td class="icon_cell" ><GEN:SELECTION ...> becomes
            ' <td class="icon_cell" onclick="moveToThisTableRow(this);"><GEN:SELECTION ...>

            Dim lowerCased As String = StringUtils.InvariantLCase(htmlContent.ToString())
            ' The loop runs only if at least one icon cell, in any letter case, opens with a
            ' selection control.
            Dim bKeepGoing As Boolean = False

            ' Based on that, find next position
            Dim suspectedStart As String = StringUtils.InvariantLCase("<td class=""icon_cell"" ><GEN:SELECTION")
            If lowerCased.IndexOf(suspectedStart, StringComparison.InvariantCulture) > -1 Then
                bKeepGoing = True
            End If

            Dim index As Integer = 0

            ' Each pass rewrites every occurrence that has the same exact casing as the first
            ' match. The loop then repeats for other casings. It ends because the rewritten text
            ' no longer contains the `" ><gen:selection` sequence, so a later lowercase search
            ' cannot find it again.
            While bKeepGoing

                ' Refresh content
                lowerCased = StringUtils.InvariantLCase(htmlContent.ToString())

                ' There was a selection box
                Dim startIndex As Integer = lowerCased.IndexOf(suspectedStart, StringComparison.InvariantCulture)

                ' Position found
                If startIndex > -1 Then

                    ' Found
                    Dim length As Integer = "<td class=""icon_cell"" ><GEN:SELECTION".Length
                    ' The pattern is cut from the original text rather than the lowercase copy.
                    ' StringBuilder.Replace is case-sensitive and must match the markup as it is
                    ' actually written.
                    Dim foundPattern As String = htmlContent.ToString.Substring(startIndex, length)
                    Dim newPattern As String = "<td class=""icon_cell"" onclick=""moveToThisTableRow(this);""><GEN:SELECTION"

                    ' Go adding onclick="moveToThisTableRow(this);" to each occurance
                    htmlContent.Replace(foundPattern, newPattern)
                Else

                    ' No more replacements found
                    bKeepGoing = False
                End If
            End While

        End Sub

        ' Migration for 4.0
        Private Sub Migrate40Bindings(ByVal bindingFile As String, ByVal signInPagesMoved As Boolean)

            ' Rewrites one binding file. It first applies the text edits for moved sign-in pages,
            ' then parses the XML into a ComponentDefinition and strips or rewrites compositor
            ' properties by compositor Type. The result is written back to the same path.
            Dim content As New StringBuilder(CommonUtils.ReadTextFile(bindingFile))

            ' The text edits run before parsing, so the compositors parsed below already see the
            ' new paths.
            If signInPagesMoved Then
                Dim contentLower As String = StringUtils.InvariantLCase(content.ToString())

                Dim signInPage As String = ApplicationFunctions.GetSignInPage(Cdf.Constants.DeviceSizeEnum.Large)
                Dim signOutPage As String = ApplicationFunctions.GetSignedOutPage(Cdf.Constants.DeviceSizeEnum.Large)

                ' The old location is the configured page path with "Security/" changed to
                ' "Shared/". For example, a configured "Security/SignIn.aspx" turns every
                ' "Shared/SignIn.aspx" in the file into "Security/SignIn.aspx".
                Dim baseNameSignIn As String = signInPage.Replace("Security/", "Shared/")
                Dim baseNameSignOut As String = signOutPage.Replace("Security/", "Shared/")

                Dim preserveNav As Boolean = False

                content.Replace(baseNameSignIn, signInPage)
                content.Replace(baseNameSignOut, signOutPage)

                Dim fiSingIn As New FileInfo(signInPage)
                Dim fiSingOut As New FileInfo(signOutPage)

                ' The page file name is given an .html extension so that the backslash-separated
                ' layout references can also be moved. For example, SignIn.aspx gives
                ' "Shared\SignIn.html", which becomes "Security\SignIn.html".
                Dim signInHtml As String = fiSingIn.Name.Replace(fiSingIn.Extension, ".html")
                Dim signOutHtml As String = fiSingOut.Name.Replace(fiSingOut.Extension, ".html")

                content.Replace("Shared\" & signInHtml, "Security\" & signInHtml)
                content.Replace("Shared\" & signOutHtml, "Security\" & signOutHtml)

            End If

            Dim def As New ComponentDefinition()
            def.FromStrXml(content.ToString())

            Dim compositors As ComponentAttributeGroup() = def.GetCompositors("")

            For Each compositor As ComponentAttributeGroup In compositors

                Dim type As String = compositor.GetAttribute("Type", Nothing)

                ' On Pagination compositors, the three consumer properties are removed whenever
                ' they are present. Compositors lacking them are left as they are.
                If type.Equals("Pagination") Then
                    If compositor.IsPropertyExists("CurrentPage-Consumers", False) Then
                        compositor.RemoveProperty("CurrentPage-Consumers", False)
                    End If
                    If compositor.IsPropertyExists("TotalItems-Consumers", False) Then
                        compositor.RemoveProperty("TotalItems-Consumers", False)
                    End If
                    If compositor.IsPropertyExists("TotalPages-Consumers", False) Then
                        compositor.RemoveProperty("TotalPages-Consumers", False)
                    End If
                End If

                If type.Equals("Table") Then
                    'we don't use this property any more
                    'the table field values are assigned directly in case
                    'else branches

                    If compositor.IsPropertyExists("Consumers", False) Then
                        compositor.RemoveProperty("Consumers", False)
                    End If
                End If

                ' For a FieldValue whose Text calls FormatFvcValue, Text is reduced to that call's
                ' third argument, taken from after the second comma up to the last ")" in the
                ' text. For example, "...FormatFvcValue(a, b, Request.QueryString(""id""))" yields
                ' " Request.QueryString(""id"")".
                If type.Equals("FieldValue") Then
                    If compositor.IsPropertyExists("Text", False) Then
                        Dim textValue As String = compositor.GetPropertyString("Text", False, Nothing)
                        Dim lowerText As String = StringUtils.InvariantLCase(textValue)

                        Dim formatFVCValueString As String = "BaseClasses.Utils.MiscUtils.FormatFvcValue"

                        If lowerText.IndexOf(StringUtils.InvariantLCase(formatFVCValueString), StringComparison.InvariantCulture) > -1 Then
                            ' The position is found case-insensitively in lowerText and then used
                            ' on textValue. The comma searches therefore begin just after the
                            ' method name in the original text.
                            Dim startIndex As Integer = lowerText.IndexOf(StringUtils.InvariantLCase(formatFVCValueString), StringComparison.InvariantCulture) + formatFVCValueString.Length
                            Dim firstCommaIndex As Integer = textValue.IndexOf(",", startIndex, StringComparison.InvariantCulture)

                            If firstCommaIndex > -1 Then
                                Dim secondCommaIndex As Integer = textValue.IndexOf(",", firstCommaIndex + 1, StringComparison.InvariantCulture)
                                If secondCommaIndex > -1 Then
                                    Dim lastBraceIndex As Integer = textValue.LastIndexOf(")", StringComparison.InvariantCulture)

                                    Dim thirdParamStartIndex As Integer = secondCommaIndex + 1
                                    If lastBraceIndex > -1 Then
                                        Dim thirdParamEndIndex As Integer = lastBraceIndex - thirdParamStartIndex
                                        Dim firstParamExpr As String = textValue.Substring(thirdParamStartIndex, thirdParamEndIndex)
                                        ' Only an argument starting with request.querystring,
                                        ' after trimming, is prefixed with "Me.Page." or, for C#
                                        ' applications, "this.Page.". Any other argument is stored
                                        ' untrimmed, exactly as cut.
                                        If firstParamExpr.Trim().StartsWith("request.querystring", StringComparison.InvariantCultureIgnoreCase) Then
                                            'unify vb and c# coding
                                            Dim tmpStr As String = "Me.Page."
                                            Dim appLanguage As CodeLanguage = AppInfoSettings.Current.GetCodeLanguageFromString()
                                            If appLanguage = CodeLanguage.CSharp Then
                                                tmpStr = "this.Page."
                                            End If
                                            'change "request.querystring" to this.Page.request....
                                            firstParamExpr = tmpStr & firstParamExpr.Trim()

                                        End If

                                        ' The extracted expression replaces the Text value as a
                                        ' passthrough attribute, whether or not the prefix was
                                        ' added.
                                        compositor.CreateOrUpdatePassthroughAttribute("Text", firstParamExpr)
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If

            Next

            ' In TestMode nothing is written. A binding file that would not be writable is
            ' recorded in ReadOnlyFiles, and the method returns.
            If TestMode Then
                If Not DesignerUI.PageBuilder.PageUtils.IsWriteAllowed(bindingFile, False, False, "saved", False) Then
                    ReadOnlyFiles.Add(bindingFile)
                    Exit Sub
                End If
            Else
                def.PrintToFile(bindingFile)
            End If

        End Sub

        ''' <summary>
        ''' Puts a single asp:ValidationSummary named ValidationSummary1 into a page's HTML, but
        ''' only for pages that have a same-named .xml file beside them. Pages without that file are
        ''' left untouched.
        ''' </summary>
        Private Sub AddOrReplaceSummaryControlsToEndOfForm(ByVal htmlFileToMigrate As FileInfo)
            'Find out if the page is not a cbf page.
            'Cbf pages will have "ValidationSummary" already in them via "ServerFiles" property.
            Dim cbfFile As String = htmlFileToMigrate.DirectoryName & "\" & Path.GetFileNameWithoutExtension(htmlFileToMigrate.FullName) & ".xml"
            If Not File.Exists(cbfFile) Then
                Exit Sub
            End If

            Dim content As New StringBuilder(CommonUtils.ReadTextFile(htmlFileToMigrate.FullName))

            ' The page text is uppercased, not lowercased, for the searches. Every search string
            ' is uppercased the same way, and the positions found are applied to content.
            Dim contentLower As String = StringUtils.InvariantUCase(content.ToString())

            Dim endFormIndex As Integer = contentLower.IndexOf(StringUtils.InvariantUCase("</form"), StringComparison.InvariantCulture)

            Dim validationSummaryIndex As Integer = contentLower.IndexOf(StringUtils.InvariantUCase("ValidationSummary1"), StringComparison.InvariantCulture)

            Dim validationSummary As String = "<asp:ValidationSummary id=""ValidationSummary1"" ShowMessageBox=""true"" ShowSummary=""false"" runat=""server"">" & _
                                              "</asp:ValidationSummary>"

            'Add the validation summary to the end of the </form if...
            'Do it only if not already added and if it is not inside <BaseClasses:Table...
            'Some old pages may have it inside <BaseClasses: Table>.
            If endFormIndex > -1 AndAlso validationSummaryIndex = -1 Then
                content.Insert(endFormIndex, vbTab & validationSummary & vbCrLf)

                WriteFile(htmlFileToMigrate.FullName, content.ToString, False)
            Else
                'If it is already there, with the name "ValidationSummary1", but inside <BaseClasses:Table.. tag
                'Then remove that and replace it with the one that needs to be added.
                Dim replaceHappened As Boolean = False
                ' Otherwise, the code checks whether ValidationSummary1 sits inside a
                ' BaseClasses:ValidationSummary element. The "> 0" tests mean an element starting
                ' at the very first character is not treated as found.
                Dim table_startIndex As Integer = contentLower.IndexOf(StringUtils.InvariantUCase("<BaseClasses:ValidationSummary"), StringComparison.InvariantCulture)
                Dim table_endIndex As Integer = contentLower.IndexOf(StringUtils.InvariantUCase("</BaseClasses:ValidationSummary>"), StringComparison.InvariantCulture)
                Dim table_end As String = "</BaseClasses:ValidationSummary>"

                ' If the summary exists but is outside that element, or if the page has neither a
                ' summary nor a form end, nothing is written.
                If table_startIndex > 0 AndAlso table_endIndex > 0 AndAlso _
                    validationSummaryIndex > table_startIndex AndAlso validationSummaryIndex < table_endIndex Then
                    'it is inside the Table. and validation summary tag.
                    Dim length As Integer = table_endIndex + table_end.Length - table_startIndex
                    ' The cut runs from the opening tag through the closing tag. For example, a
                    ' start at 200 and a closing tag at 500 give 500 + 32 - 200 = 332 characters.
                    ' Replace then swaps every identical copy of that block for the asp markup.
                    Dim foundPattern As String = content.ToString.Substring(table_startIndex, length)
                    content.Replace(foundPattern, validationSummary)

                    WriteFile(htmlFileToMigrate.FullName, content.ToString, False)
                End If
            End If

        End Sub


        ''' <summary>
        ''' Cleans up the generated files around a page or user control that has a same-named .xml
        ''' file. It deletes the generated class file and the .aspx and .ascx files named by
        ''' NamingPolicy.GetSafeCodeBehindClassName, and renames the .aspx and .ascx code-behind
        ''' files to a .back suffix. Each action happens only if the file exists and is reported
        ''' through ShowDeletedMessage.
        ''' </summary>
        Private Sub MigratePagesAndControls(ByVal htmlFile As FileInfo)
            Dim basePageClassName As String = "BaseApplicationPage"
            Dim baseControlClassName As String = "BaseApplicationUserControl"
            Dim language As String = "vb"
            Dim appLanguage As CodeLanguage = AppInfoSettings.Current.GetCodeLanguageFromString()
            If appLanguage = CodeLanguage.CSharp Then
                language = "cs"
            End If

            ' For a page file Orders.html, the checked .xml is Orders.xml in the same folder. All
            ' other names come from NamingPolicy applied to "Orders".
            Dim pageNameWithOutExt As String = Path.GetFileNameWithoutExtension(htmlFile.Name)
            Dim cbf As String = htmlFile.DirectoryName & "\" & pageNameWithOutExt & ".xml"
            If Not File.Exists(cbf) Then
                Exit Sub
            End If

            'Delete the generated code behind class
            Dim genCodeBehindFileName As String = NamingPolicy.GetGenCodeBehindClassName(pageNameWithOutExt) & "." & language
            Dim genCodeBehindFilePath As String = htmlFile.DirectoryName & "\" & genCodeBehindFileName
            If File.Exists(genCodeBehindFilePath) Then
                DeleteFile(genCodeBehindFilePath, True)
                ShowDeletedMessage(genCodeBehindFilePath)
            End If

            'Delete the designer files
            Dim pageDesignerFileName As String = NamingPolicy.GetSafeCodeBehindClassName(pageNameWithOutExt) & ".aspx"
            Dim pageDesignerFilePath As String = htmlFile.DirectoryName & "\" & pageDesignerFileName
            If File.Exists(pageDesignerFilePath) Then
                DeleteFile(pageDesignerFilePath, True)
                ShowDeletedMessage(pageDesignerFilePath)
            End If

            Dim controlDesignerFileName As String = NamingPolicy.GetSafeCodeBehindClassName(pageNameWithOutExt) & ".ascx"
            Dim controlDesignerFilePath As String = htmlFile.DirectoryName & "\" & controlDesignerFileName
            If File.Exists(controlDesignerFilePath) Then
                DeleteFile(controlDesignerFilePath, True)
                ShowDeletedMessage(controlDesignerFilePath)
            End If

            'Rename the code behind classes into .back
            Dim pageCodeBehindFileName As String = NamingPolicy.GetSafeCodeBehindClassName(pageNameWithOutExt) & ".aspx." & language
            ' The backup name simply appends ".back". For example, with a safe name S in a VB
            ' application, S.aspx.vb becomes S.aspx.vb.back.
            Dim pageCodeBehindFilePath As String = htmlFile.DirectoryName & "\" & pageCodeBehindFileName
            Dim pageBackupFilePath As String = htmlFile.DirectoryName & "\" & pageCodeBehindFileName & ".back"
            If File.Exists(pageCodeBehindFilePath) Then
                MoveFileNoBack(pageCodeBehindFilePath, pageBackupFilePath, True)
                ShowDeletedMessage(pageCodeBehindFilePath)
            End If

            Dim controlCodeBehindFileName As String = NamingPolicy.GetSafeCodeBehindClassName(pageNameWithOutExt) & ".ascx." & language
            Dim controlCodeBehindFilePath As String = htmlFile.DirectoryName & "\" & controlCodeBehindFileName
            Dim controlBackupFilePath As String = htmlFile.DirectoryName & "\" & controlCodeBehindFileName & ".back"
            If File.Exists(controlCodeBehindFilePath) Then
                MoveFileNoBack(controlCodeBehindFilePath, controlBackupFilePath, True)
                ShowDeletedMessage(controlCodeBehindFilePath)
            End If

        End Sub

        ''' <summary>
        ''' The delete step runs before the copy step. Reversing them would let the deletions remove
        ''' any newly copied file that shares one of the old Shared file names.
        ''' </summary>
        Private Sub MigrateSignInControl()
            'Delete the code behind class
            DeleteSignInControlCodeBehind()

            'Create the new SignInControl
            CopyNewSignInControl()
        End Sub


        ''' <summary>
        ''' Removes up to five files of the old sign-in control from the application's Shared
        ''' folder. Each file is deleted and reported only if it exists; the language extension only
        ''' affects the three code files.
        ''' </summary>
        Private Sub DeleteSignInControlCodeBehind()

            Dim language As String = "vb"
            Dim appLanguage As CodeLanguage = AppInfoSettings.Current.GetCodeLanguageFromString()
            If appLanguage = CodeLanguage.CSharp Then
                language = "cs"
            End If

            '1. Delete the designer file
            Dim designerFilePath As String = _appPath & "\Shared\" & "SignIn_Control.ascx" & "." & language
            If File.Exists(designerFilePath) Then
                DeleteFile(designerFilePath, True)
                ShowDeletedMessage(designerFilePath)
            End If


            '2. Delete the base code behind class
            Dim baseCodeBehindClass As String = _appPath & "\Shared\" & "BaseSignIn_Control." & language
            If File.Exists(baseCodeBehindClass) Then
                DeleteFile(baseCodeBehindClass, True)
                ShowDeletedMessage(baseCodeBehindClass)
            End If

            '3. Delete cbf
            Dim cbf As String = _appPath & "\Shared\" & "SignIn_Control.xml"
            If File.Exists(cbf) Then
                DeleteFile(cbf, True)
                ShowDeletedMessage(cbf)
            End If

            '4. Delete html
            Dim html As String = _appPath & "\Shared\" & "SignIn_Control.html"
            If File.Exists(html) Then
                DeleteFile(html, True)
                ShowDeletedMessage(html)
            End If

            '5. Delete addons
            Dim addOns As String = _appPath & "\Shared\" & "SignIn_Control.Controls." & language
            If File.Exists(addOns) Then
                DeleteFile(addOns, True)
                ShowDeletedMessage(addOns)
            End If

        End Sub

        ''' <summary>
        ''' Runs only for applications whose version is below 4.0.2. For example, 4.0.1 qualifies,
        ''' while 4.0.2 and later return at once.
        ''' </summary>
        Private Sub Migrate_4_0_2()
            Dim version As New Version(4, 0, 2)

            If Not (_appVersion < version) Then
                Exit Sub
            End If

            '1. Copy BaseApplicationTableControl from project template to app directory
            Dim projectPath As String = ApplicationFunctions.GetApplicationProjectTemplatePath & "\"
            Dim language As String = "vb"
            Dim appLanguage As CodeLanguage = AppInfoSettings.Current.GetCodeLanguageFromString()
            If appLanguage = CodeLanguage.CSharp Then
                language = "cs"
            End If

            ' For .NET Framework 2.0 and 3.5 applications, both the template and the application
            ' keep shared classes under App_Code\Shared rather than Shared.
            Dim projectSharedDir As String = projectPath & "Shared\"
            Dim appSharedDir As String = SharedUtils.GetApplicationDirectory & "\Shared\"
            If ApplicationFunctions.IsFrameWork20() OrElse ApplicationFunctions.IsFrameWork35() Then
                projectSharedDir = projectPath & "App_Code\Shared\"
                appSharedDir = SharedUtils.GetApplicationDirectory & "\App_Code\Shared\"
            End If

            Dim sourceTC As String = projectSharedDir & "BaseApplicationTableControl." & language
            Dim destTC As String = appSharedDir & "BaseApplicationTableControl." & language

            ' The template copy overwrites the application's file at the same relative location.
            ' ReplaceProjectTemplate is then applied to the copied file, not to the template.
            CopyFileEx(sourceTC, destTC)
            ReplaceProjectTemplate(destTC)

        End Sub

        ''' <summary>
        ''' Unlike MigrateSignInControl, this gate copies the new sign-in control without first
        ''' deleting the old Shared files.
        ''' </summary>
        Private Sub Migrate_4_0_3()
            Dim version As New Version(4, 0, 3)

            If Not (_appVersion < version) Then
                Exit Sub
            End If

            'Create the new sign in control
            CopyNewSignInControl()

        End Sub
        ''' <summary>
        ''' For applications older than 4.0.4, the gate processes all CBF files first, then updates
        ''' web.config, and finally removes the two old JavaScript files from the application root.
        ''' </summary>
        Private Sub Migrate_4_0_4()
            Dim version As New Version(4, 0, 4)

            If Not (_appVersion < version) Then
                Exit Sub
            End If

            'Process the CBF files
            'remove the compositors pointing to a file that does not exist, as MENUs pointing to such files
            ProcessCbfFiles()

            'update web.config
            UpdateWebConfigAppSettings()

            'remove unwanted javascript files
            DeleteJavaScriptFilesFor4_0_4()

        End Sub

        ''' <summary>
        ''' Removes ApplicationWebForm.js and ApplicationWebUIValidation.js from the application
        ''' root directory.
        ''' </summary>
        Private Sub DeleteJavaScriptFilesFor4_0_4()
            '1. delete ApplicationWebForm.js
            Dim javascriptFilePath As String = _appPath & "\" & "ApplicationWebForm.js"
            DeleteFile(javascriptFilePath, True)

            '2. delete ApplicationWebUIValidation.js
            javascriptFilePath = _appPath & "\" & "ApplicationWebUIValidation.js"
            DeleteFile(javascriptFilePath, True)
        End Sub

        ''' <summary>
        ''' Outside TestMode, the gate sets the ApplicationName app setting to the current
        ''' application name and saves the web configuration. In TestMode it only records Web.Config
        ''' in ReadOnlyFiles when the file would not be writable.
        ''' </summary>
        Private Sub UpdateWebConfigAppSettings()
            Dim fileFullPath As String = _appPath & "\" & "Web.Config"
            If TestMode Then
                If Not DesignerUI.PageBuilder.PageUtils.IsWriteAllowed(fileFullPath, False, False, "saved", False) Then
                    ReadOnlyFiles.Add(fileFullPath)
                End If
            Else
                Dim content As String = CommonUtils.ReadTextFile(fileFullPath)

                Dim webCfgSettings As New WebConfigSettings(False)
                webCfgSettings.SetAppSetting(BaseClasses.Configuration.ApplicationSettings.ConfigurationKey.ApplicationName, ApplicationFunctions.GetApplicationName())
                webCfgSettings.Save(True)
            End If
        End Sub

        ''' <summary>
        ''' Loads every CBF file found by GetCbfFileNames and applies four compositor fixes to each.
        ''' A file is written once, and only when at least one fix reports a change.
        ''' </summary>
        Private Sub ProcessCbfFiles()
            Dim cbfFiles As ArrayList = New ArrayList(100)
            GetCbfFileNames(cbfFiles)

            'process the menu 
            Dim menuQuery As New ArrayList(1) 'select Type= Menu
            ' Queries are lists of name/value pairs handed to SelectCompositors. The dropdown
            ' query carries two pairs, Type=FieldValue and FieldDisplayStyle=DropDownList.
            menuQuery.Add(New ComponentDefinitionTypes.NameValuePair("Type", "Menu"))

            Dim dropdownQuery As New ArrayList(2) 'select  Type=FieldValue & Style=DropDowList
            dropdownQuery.Add(New ComponentDefinitionTypes.NameValuePair("Type", "FieldValue"))
            dropdownQuery.Add(New ComponentDefinitionTypes.NameValuePair("FieldDisplayStyle", "DropDownList"))

            Dim cbfFile As String
            For Each cbfFile In cbfFiles

                If File.Exists(cbfFile) Then
                    Dim def As ComponentDefinition
                    Dim somethingChanged As Boolean = False

                    Try
                        ' Any exception while loading or fixing a file is caught below and
                        ' ignored. That file is left unwritten, and processing continues with the
                        ' next file.
                        def = New ComponentDefinition(cbfFile)
                        Dim changed As Boolean = False

                        'remove the menu from the cbf file if the menu xml file is missing
                        changed = RemoveCBFMenuMissing(def, menuQuery)
                        'if any, changed, then we have somethingChanged
                        somethingChanged = somethingChanged OrElse changed

                        'add error message "please select" for Lookups and Radio Buttons
                        changed = AddPTAtoDropdown(def, dropdownQuery)
                        ' Each fix is called on its own line before the OrElse. Because of this,
                        ' the short-circuit never skips a fix once an earlier one has changed
                        ' something.
                        somethingChanged = somethingChanged OrElse changed

                        ' update the redirect urls for every button compositor
                        changed = UpdateButtonRedirectURLs(def)
                        somethingChanged = somethingChanged OrElse changed

                        ' update the Print RDU button properties
                        changed = UpdatePrintButtonOnClick(def)
                        somethingChanged = somethingChanged OrElse changed

                        If somethingChanged Then
                            'write to the file system
                            If TestMode Then
                                If Not DesignerUI.PageBuilder.PageUtils.IsWriteAllowed(cbfFile, False, False, "saved", False) Then
                                    ReadOnlyFiles.Add(cbfFile)
                                End If
                            Else
                                def.PrintToFile(cbfFile)
                            End If
                        End If

                    Catch ex As Exception

                    End Try

                End If

            Next cbfFile

        End Sub

        ''' <summary>
        ''' Removes each Menu compositor whose Layout file does not exist on disk, and returns True
        ''' if any compositor was removed. Menu compositors without a Layout attribute are kept.
        ''' </summary>
        Private Function RemoveCBFMenuMissing(ByVal cbf As ComponentDefinition, ByVal query As ArrayList) As Boolean
            Dim changed As Boolean = False

            'select compositors for the Menu type
            Dim compGroups As IList = cbf.SelectCompositors(query)
            Dim comp As ComponentAttributeGroup
            For Each comp In compGroups
                'only those with "Layout attribute present"
                If comp.IsAttributePresent("Layout") Then
                    Dim menuLayOutFile As String = comp.GetAttribute("Layout", Nothing)
                    If menuLayOutFile.StartsWith("..\") Then
                        ' A layout such as "..\Menus\Main.xml" becomes the application directory
                        ' followed by "\Menus\Main.xml". Paths without that prefix are checked as
                        ' written, so File.Exists resolves a relative one against the current
                        ' directory.
                        menuLayOutFile = menuLayOutFile.Replace("..", SharedUtils.GetApplicationDirectory)
                    End If
                    If Not File.Exists(menuLayOutFile) Then
                        'remove the compositor and mark "changed"
                        cbf.RemoveCompositor(comp.GetAttribute("Name", Nothing), False)
                        changed = True
                    End If

                End If
            Next comp

            Return changed
        End Function

        ' 4.0.4
        ' if a dropdwon has "Enabled=true" but there is no "XYZRequiredFieldValidator:InitialValue" PTA
        ' we will add that PTA
        Private Function AddPTAtoDropdown(ByVal cbf As ComponentDefinition, ByVal query As ArrayList) As Boolean
            ' For each dropdown compositor, a "--PLEASE_SELECT--" initial value is added to its
            ' required-field validator when the validator is enabled and has no initial value yet.
            ' The function returns True if any value was added.
            Dim changed As Boolean = False
            Dim comp As ComponentAttributeGroup
            Dim compGroups As IList = cbf.SelectCompositors(query)
            Dim strObject As String
            Dim NameRequiredFieldValidatorEnabled As String
            Dim isEnabled As String
            Dim NameRequiredFieldValidatorInitialValue As String

            For Each comp In compGroups
                strObject = comp.GetAttribute("Name", Nothing)
                ' The property names are built from the compositor name. For example, a compositor
                ' named Country is checked for "CountryRequiredFieldValidator:Enabled" and
                ' "CountryRequiredFieldValidator:InitialValue".
                NameRequiredFieldValidatorEnabled = strObject & "RequiredFieldValidator" & ":Enabled"

                If comp.IsPropertyExists(NameRequiredFieldValidatorEnabled, False) Then
                    isEnabled = comp.GetPropertyString(NameRequiredFieldValidatorEnabled, False, Nothing)
                    ' The enabled value is compared case-insensitively with Boolean.TrueString, so
                    ' "true", "True" and "TRUE" all count. Any other value leaves the compositor
                    ' unchanged.
                    If StringUtils.InvariantUCase(isEnabled).Equals(StringUtils.InvariantUCase(Boolean.TrueString)) Then
                        NameRequiredFieldValidatorInitialValue = strObject & "RequiredFieldValidator" & ":InitialValue"
                        If Not comp.IsPropertyExists(NameRequiredFieldValidatorInitialValue, False) Then
                            comp.CreateOrUpdatePassthroughAttribute(NameRequiredFieldValidatorInitialValue, "--PLEASE_SELECT--")
                            changed = True
                        End If
                    End If
                End If

            Next comp

            Return changed

        End Function

        'for all bindings with compositors like Button, ImageButton, LinkButton, 
        'We need to change the GotoPage value so that the string TableControlRecordControl is change to TableControlRow
        '
        'example: 
        '        "GotoPage=UserTableControlRecordControl.aspx?..."   becomes
        '        "GotoPage=UserTableControlRow.aspx?..."
        'Same is done for RedirectURL or RedirectURL readonly
        Private Function UpdateButtonRedirectURLs(ByVal cbf As ComponentDefinition) As Boolean
            ' The redirect fix collects the compositors of the four button types, then rewrites
            ' the first "TableControlRecordControl" found in each redirect property. The function
            ' returns True if any property was rewritten.
            Dim changed As Boolean = False
            Dim comp As ComponentAttributeGroup
            Dim compGroups As IList
            Dim listOfLists As New ArrayList
            Dim listOfRedirectQueries As New ArrayList
            Dim buttonQuery As New ArrayList
            Dim linkButtonQuery As New ArrayList
            Dim PushButtonQuery As New ArrayList
            Dim ImageButtonQuery As New ArrayList

            buttonQuery.Add(New ComponentDefinitionTypes.NameValuePair("Type", "Button"))
            linkButtonQuery.Add(New ComponentDefinitionTypes.NameValuePair("Type", "LinkButton"))
            PushButtonQuery.Add(New ComponentDefinitionTypes.NameValuePair("Type", "PushButton"))
            ImageButtonQuery.Add(New ComponentDefinitionTypes.NameValuePair("Type", "ImageButton"))
            listOfRedirectQueries.Add(buttonQuery)
            listOfRedirectQueries.Add(linkButtonQuery)
            listOfRedirectQueries.Add(PushButtonQuery)
            listOfRedirectQueries.Add(ImageButtonQuery)

            'querying by "query" is like probing by a predicate
            'query example: list of all attributes where "Type" = "Button"

            For Each redirectQuery As ArrayList In listOfRedirectQueries
                compGroups = cbf.SelectCompositors(redirectQuery)

                ' Types with no matching compositors, or a Nothing result, are left out of
                ' listOfLists, so the loop below only sees non-empty groups.
                If Not IsNothing(compGroups) AndAlso compGroups.Count > 0 Then 'if compositor exists
                    listOfLists.Add(compGroups)
                End If
            Next

            Dim searchString As String
            Dim lvalue As String
            Dim lowerStr As String
            For Each compGroups In listOfLists
                For Each comp In compGroups
                    lvalue = ""
                    If comp.IsPropertyExists("RedirectURL", False) OrElse _
                       comp.IsPropertyExists("Button-RedirectURL", False) Then

                        ' Compositors of Type Button, in any case, use the "Button-RedirectURL"
                        ' property. LinkButton, PushButton and ImageButton compositors use
                        ' "RedirectURL".
                        If comp.IsAttributePresent("Type") AndAlso _
                            StringUtils.InvariantUCase(comp.GetAttribute("Type", Nothing)).Equals(StringUtils.InvariantUCase("Button")) Then
                            lvalue = "Button-RedirectURL"
                        Else
                            lvalue = "RedirectURL"
                        End If

                        Dim redirectURL As String = comp.GetPropertyString(lvalue, False, Nothing)
                        lowerStr = StringUtils.InvariantUCase("TableControlRecordControl")
                        searchString = "TableControlRow"

                        'Set changed to true if there is a match
                        Dim searchStringIndex As Integer = StringUtils.InvariantUCase(redirectURL).IndexOf(lowerStr, StringComparison.InvariantCulture)
                        If searchStringIndex >= 0 Then
                            'remove and insert
                            redirectURL = redirectURL.Remove(searchStringIndex, lowerStr.Length).Insert(searchStringIndex, searchString)
                            comp.CreateOrUpdatePassthroughAttribute(lvalue, redirectURL)
                            changed = True
                        End If
                    End If
                Next comp
            Next compGroups

            Return changed
        End Function

        'The code spits confusing behavior in http.net 1.1/2.0.
        'So we remove the onClientClick definiton and add a new HtmlAttribue with the same definition
        'HTML CODE = <input type="submit" name="Submit_Command" value="PRINT" onClick="javascript:window.print()" 
        'property...                  "Button-OnClientClick=javascript:window.print()"
        '               is changed to "Button-HtmlAttributes-onClick=javascript:window.print()"
        Private Function UpdatePrintButtonOnClick(ByVal cbf As ComponentDefinition) As Boolean
            ' On .NET Framework 2.0 and 3.5 nothing is changed and False is returned. Other
            ' frameworks go on to move the print handler.
            If ApplicationFunctions.IsFrameWork20() OrElse ApplicationFunctions.IsFrameWork35() Then
                'In 2.0, the above mentioned problem is resolved.
                'Here we have entries in "Button-OnClientClick".
                'So do not change anything.
                'So exit from here.
                Return False
            End If

            Dim changed As Boolean = False
            Dim comp As ComponentAttributeGroup
            Dim compGroups As IList
            Dim listOfLists As New ArrayList
            Dim listOfRedirectQueries As New ArrayList
            Dim buttonQuery As New ArrayList
            Dim linkButtonQuery As New ArrayList
            Dim PushButtonQuery As New ArrayList
            Dim ImageButtonQuery As New ArrayList

            buttonQuery.Add(New ComponentDefinitionTypes.NameValuePair("Type", "Button"))
            linkButtonQuery.Add(New ComponentDefinitionTypes.NameValuePair("Type", "LinkButton"))
            PushButtonQuery.Add(New ComponentDefinitionTypes.NameValuePair("Type", "PushButton"))
            ImageButtonQuery.Add(New ComponentDefinitionTypes.NameValuePair("Type", "ImageButton"))
            listOfRedirectQueries.Add(buttonQuery)
            listOfRedirectQueries.Add(linkButtonQuery)
            listOfRedirectQueries.Add(PushButtonQuery)
            listOfRedirectQueries.Add(ImageButtonQuery)

            'querying by "query" is like probing by a predicate
            'query example: list of all attributes where "Type" = "Button"
            'and "Button-CommandName" = "PRINT"

            For Each redirectQuery As ArrayList In listOfRedirectQueries
                ' The queries select by Type only. The PRINT check described above is applied in
                ' the loop below, through the Button-CommandName property.
                compGroups = cbf.SelectCompositors(redirectQuery)

                If Not IsNothing(compGroups) AndAlso compGroups.Count > 0 Then 'if compositor exists
                    listOfLists.Add(compGroups)
                End If
            Next

            Dim onClientClickPTA As String
            Dim onClickPTA As String
            Dim onClientValue As String
            For Each compGroups In listOfLists
                For Each comp In compGroups
                    If comp.IsPropertyExists("Button-CommandName", False) Then

                        Dim commandname As String = comp.GetPropertyString("Button-CommandName", False, Nothing)
                        ' The command name is matched case-insensitively against PRINT. Other
                        ' commands keep their properties unchanged.
                        If StringUtils.InvariantUCase(commandname).Equals(StringUtils.InvariantUCase("PRINT")) Then

                            onClientClickPTA = "Button-OnClientClick"
                            onClickPTA = "Button-HtmlAttributes-onClick"
                            onClientValue = ""

                            ' The value moves from Button-OnClientClick to
                            ' Button-HtmlAttributes-onClick, and the old property is removed.
                            ' Compositors without an OnClientClick property are not changed.
                            If comp.IsPropertyExists(onClientClickPTA, False) Then
                                onClientValue = comp.GetPropertyString(onClientClickPTA, False, Nothing)
                                comp.RemoveProperty(onClientClickPTA, False)
                                comp.CreateOrUpdatePassthroughAttribute(onClickPTA, onClientValue)
                                changed = True
                            End If


                        End If 'Command Name = PRINT

                    End If 'property exists "Button-CommandName"

                Next comp

            Next compGroups

            Return changed
        End Function

        ''' <summary>
        ''' Runs only for applications below 4.1.0. It migrates the HTML files, recopies the
        ''' configured theme's files, and then deletes the old JavaScript files and the old base
        ''' page class.
        ''' </summary>
        Private Sub Migrate_4_1_0()
            Dim version As New Version(4, 1, 0)

            If Not (_appVersion < version) Then
                Exit Sub
            End If

            '1. convert all html files
            MigrateHtmlFiles()


            '2. Copy stylesheet.css
            'Copy the old stylesheet
            Dim theme As String = CStr(AppInfoSettings.Current.GetOptionValue("Theme", Nothing, Cdf.Constants.DeviceSizeEnum.Large))
            ' The theme name is read from the Theme option for the Large device size. Every entry
            ' in the returned list is appended to ReadOnlyFiles; a Nothing or empty list adds
            ' nothing.
            Dim reason As List(Of String) = AppWizardUtils.CopyThemeFiles(_appPath, theme, True, True, True, False, _appVersion, False, TestMode, "", True)

            If Not reason Is Nothing AndAlso reason.Count > 0 Then
                ReadOnlyFiles.AddRange(reason)
            End If

            '3. delete old js files ApplicationWebForm.js and ApplicationWebUIValidation.js
            DeleteOldJSfiles()

            '4. delete deprecated BaseApplcationPage.vb or .cs
            DeleteBaseApplicationPage()

        End Sub

        ''' <summary>
        ''' Deletes BaseApplicationPage.vb or .cs if it exists. The folder depends on the framework
        ''' and the project type.
        ''' </summary>
        Private Sub DeleteBaseApplicationPage()
            'Delete BaseApplicationPage
            'The path is App_Directory\App_code\Shared\BaseApplicationPage.vb/cs
            Dim appTypePath As String = ""

            Dim AppType As String = AppInfoSettings.Current.GetOptionString("ApplicationType", Nothing, "", Cdf.Constants.DeviceSizeEnum.Large)
            ' Under .NET Framework 2.0 and 3.5, web application projects (the DotNet and
            ' SharePoint types) keep the class under Shared, and every other type keeps it under
            ' App_Code\Shared. Other framework versions always use Shared.
            If ApplicationFunctions.IsFrameWork20() OrElse ApplicationFunctions.IsFrameWork35() Then
                If AppType = SharedUtils.GetAppTypeString(SharedUtils.ApplicationProjectType.WebApplicationForDotNet) OrElse _
                   AppType = SharedUtils.GetAppTypeString(SharedUtils.ApplicationProjectType.WebApplicationForSharePoint) Then
                    appTypePath = SharedUtils.GetApplicationDirectory & "\" & "Shared\"
                Else
                    appTypePath = SharedUtils.GetApplicationDirectory & "\" & "App_Code\Shared\"
                End If

            Else
                appTypePath = SharedUtils.GetApplicationDirectory & "\" & "Shared\"
            End If

            Dim language As String = "vb"
            Dim appLanguage As CodeLanguage = AppInfoSettings.Current.GetCodeLanguageFromString()
            If appLanguage = CodeLanguage.CSharp Then
                language = "cs"
            End If

            Dim BAPagepath As String = appTypePath & "BaseApplicationPage." & language
            If File.Exists(BAPagepath) Then
                DeleteFile(BAPagepath, True)

            End If


        End Sub


        ''' <summary>
        ''' Deletes the ImportData.aspx and SelectFileToImport.aspx code-behind files from Shared,
        ''' in the application's language. This happens only when the application type is the web
        ''' application for .NET; any other type returns at once.
        ''' </summary>
        Private Sub DeleteSPFilesFor701()
            Dim appTypePath As String
            Dim AppType As String = AppInfoSettings.Current.GetOptionString("ApplicationType", Nothing, "", Cdf.Constants.DeviceSizeEnum.Large)
            If Not AppType = SharedUtils.GetAppTypeString(SharedUtils.ApplicationProjectType.WebApplicationForDotNet) Then

                Exit Sub

            Else
                appTypePath = ""
                appTypePath = SharedUtils.GetApplicationDirectory & "\" & "Shared\"

            End If

            Dim language As String = "vb"
            Dim appLanguage As CodeLanguage = AppInfoSettings.Current.GetCodeLanguageFromString()
            If appLanguage = CodeLanguage.CSharp Then
                language = "cs"
            End If

            Dim ImportDataFilePath As String = appTypePath & "ImportData.aspx." & language
            Dim SelectFiletoImportFilePath As String = appTypePath & "SelectFileToImport.aspx." & language

            If File.Exists(ImportDataFilePath) Then
                DeleteFile(ImportDataFilePath, True)

            End If
            If File.Exists(SelectFiletoImportFilePath) Then
                DeleteFile(SelectFiletoImportFilePath, True)

            End If

        End Sub
        ''' <summary>
        ''' Deletes ApplicationWebUIValidation.js and ApplicationWebForm.js from the application
        ''' root. Each file is deleted only if it exists.
        ''' </summary>
        Private Sub DeleteOldJSfiles()
            Dim ApplicationWebUIValidationfilePath As String
            Dim ApplicationWebFormfilePath As String
            ApplicationWebUIValidationfilePath = _appPath & "\" & "ApplicationWebUIValidation.js"

            If File.Exists(ApplicationWebUIValidationfilePath) Then
                DeleteFile(ApplicationWebUIValidationfilePath, True)
            End If

            ApplicationWebFormfilePath = _appPath & "\" & "ApplicationWebForm.js"

            If File.Exists(ApplicationWebFormfilePath) Then
                DeleteFile(ApplicationWebFormfilePath, True)
            End If

        End Sub


    End Class

End Namespace
