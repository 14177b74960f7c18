' Migration steps that bring an older generated web application up to a newer release's layout, by
' deleting, moving or rewriting files under _appPath. File work goes through DeleteFile, CopyFile
' and the Show…Message helpers, and most deletions are guarded by File.Exists so only files
' actually present are reported. The web.config and CBF saves are gated on TestMode: in test mode
' the file is only checked for writability and, if read-only, added to ReadOnlyFiles. The CBF
' passes load each component definition listed by GetCbfFileNames, edit the panels and attribute
' groups of its page definition, serialize the page definition back and print the file.
' Migrate_6_1_0 is gated on _appVersion; the other methods here run whenever they are called.
Imports System.IO
Imports System.Xml
Imports System.Management
Imports BaseClasses.Utils
Imports BaseClasses.Configuration
Imports GalvaVik.Designer
Imports GalvaVik.Designer.Cdf
Imports GalvaVik.Designer.Cdf.Constants
Imports GalvaVik.Designer.SchemaManagement
Imports GalvaVik.DesignerUI
Imports GalvaVik.DesignerUI.PageBuilder

Namespace Designer
Partial Class MigrationUtils

#Region " Method: 5_5_1 Release" '---------------------------------------------------------------

#Region " Method: Migrate to 5_5_1 " ' Calling method: Migrate_5_5_1
    ''' <summary>
    ''' Removes the old sign-in user control and its support code, then deletes the generated
    ''' large-device sign-in and signed-out pages. A deletion message is shown only for a control
    ''' file that existed and was deleted.
    ''' </summary>
    Private Sub MigrateSignInAndOut()
        Dim msg As String = " is replaced with new file. If any code customization is added then, copy it manually to the new file."

        ' Time to remove the old Dot Net code SignIn_Control.ascx 
        ' and replace with one SignIn_Control.ascx
        Dim codeExt As String = "vb"
        ' codeExt defaults to "vb" and switches only for C#, so any other language value removes
        ' the .vb variants.
        Dim language As CodeLanguage = AppInfoSettings.Current.GetCodeLanguageFromString()
        If language = CodeLanguage.CSharp Then codeExt = "cs" 'cs

        Dim signInFileName As String = _appPath & "\Shared\SignIn_Control.ascx"
        If File.Exists(signInFileName) Then
            DeleteFile(signInFileName, True)

            ShowDeletedMessage(signInFileName & msg)
        End If
        signInFileName = _appPath & "\Shared\SignIn_Control.ascx." & codeExt
        If File.Exists(signInFileName) Then
            DeleteFile(signInFileName, True)

            ShowDeletedMessage(signInFileName & msg)
        End If
        signInFileName = _appPath & "\App_Code\Shared\SignIn_Control.Controls." & codeExt
        If File.Exists(signInFileName) Then
            DeleteFile(signInFileName, True)

            ShowDeletedMessage(signInFileName & msg)
        End If
        signInFileName = _appPath & "\App_Code\Shared\SignInState." & codeExt
        If File.Exists(signInFileName) Then
            DeleteFile(signInFileName, True)

            ShowDeletedMessage(signInFileName & msg)
        End If
        signInFileName = _appPath & "\App_Code\Shared\Crypto." & codeExt
        If File.Exists(signInFileName) Then
            DeleteFile(signInFileName, True)

            ShowDeletedMessage(signInFileName & msg)
        End If

        Try
            ' Builds the physical path from the large-device sign-in URL: it is lowercased,
            ' slashes become backslashes, and the result is appended to _appPath. For example, a
            ' URL of "Security/SignIn.aspx" gives "<appPath>\security\signin.aspx", and the .html
            ' and .xml siblings come from replacing ".aspx". If the name has no ".aspx", those two
            ' names equal the page path itself.
            Dim signInPageName As String = _appPath & "\" & StringUtils.InvariantLCase(ApplicationFunctions.GetSignInPage(DeviceSizeEnum.Large)).Replace("/", "\")
            Dim signInHtmlName As String = signInPageName.Replace(".aspx", ".html")
            Dim signInXmlName As String = signInPageName.Replace(".aspx", ".xml")
            Dim signInVbFileName As String = signInPageName & ".vb"
            Dim signInCsFileName As String = signInPageName & ".cs"

            ' A matching .xml file marks the page as customized. It is captured before the deletes
            ' below remove that file, and it decides whether the pages are regenerated.
            Dim signInPageHasBeenCustomized As Boolean = File.Exists(signInXmlName)

            If (File.Exists(signInHtmlName)) Then DeleteFile(signInHtmlName, True)
            ' Each remaining delete is tested against its own path.
            If (File.Exists(signInPageName)) Then DeleteFile(signInPageName, True)
            If (File.Exists(signInXmlName)) Then DeleteFile(signInXmlName, True)
            If (File.Exists(signInVbFileName)) Then DeleteFile(signInVbFileName, True)
            If (File.Exists(signInCsFileName)) Then DeleteFile(signInCsFileName, True)

            ' Regeneration is skipped in TestMode. Any exception in this block is swallowed, so
            ' the signed-out pass below still runs.
            If signInPageHasBeenCustomized AndAlso Not TestMode Then
                SecurityWizard.CreateSignInPages(DeviceSizeEnum.Large)
            End If
        Catch
        End Try

        Try
            ' Same steps as the sign-in block, for the large-device signed-out page, with its own
            ' Try so that a failure in either block does not stop the other.
            Dim signedOutPageName As String = _appPath & "\" & StringUtils.InvariantLCase(ApplicationFunctions.GetSignedOutPage(DeviceSizeEnum.Large)).Replace("/", "\")
            Dim signedOutHtmlName As String = signedOutPageName.Replace(".aspx", ".html")
            Dim signedOutXmlName As String = signedOutPageName.Replace(".aspx", ".xml")
            Dim signedOutVbFileName As String = signedOutPageName & ".vb"
            Dim signedOutCsFileName As String = signedOutPageName & ".cs"

            Dim signedOutPageHasBeenCustomized As Boolean = File.Exists(signedOutXmlName)

            If (File.Exists(signedOutHtmlName)) Then DeleteFile(signedOutHtmlName, True)
            If (File.Exists(signedOutPageName)) Then DeleteFile(signedOutPageName, True)
            If (File.Exists(signedOutXmlName)) Then DeleteFile(signedOutXmlName, True)
            If (File.Exists(signedOutVbFileName)) Then DeleteFile(signedOutVbFileName, True)
            If (File.Exists(signedOutCsFileName)) Then DeleteFile(signedOutCsFileName, True)

            If signedOutPageHasBeenCustomized AndAlso Not TestMode Then
                SecurityWizard.CreateSignOutPages(DeviceSizeEnum.Large)
            End If
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Rewrites app-root-relative image URLs in each top-level *.sitemap under "Menu Panels" into
    ''' parent-relative paths, then saves the file. Exits quietly if the folder is missing.
    ''' </summary>
    Private Sub UpdateSitemap()
        Dim templateImagePath As String = _appPath & "\Menu Panels"
        If Not Directory.Exists(templateImagePath) Then Exit Sub

        Dim files As String() = Directory.GetFiles(templateImagePath, "*.sitemap", SearchOption.TopDirectoryOnly)
        For Each sitemapFile As String In files
            Dim menus As MenuElements
            Try
                ' Load failures are swallowed here, and the Save below is wrapped too, so one
                ' unreadable sitemap does not stop the loop.
                menus = New MenuElements(sitemapFile, False)
            Catch ex As Exception
            End Try

            If menus IsNot Nothing Then
                If menus.Doc IsNot Nothing Then
                    Dim nodes As XmlNodeList = menus.Doc.SelectNodes("//siteMapNode")
                    Dim node As XmlNode
                    For Each node In nodes
                        Try
                            ' A node without an imageUrl attribute throws here and is passed over
                            ' by the empty Catch. Replace changes every "~/" in the value; for
                            ' example, "~/Images/home.gif" becomes "../Images/home.gif".
                            If node.Attributes("imageUrl").Value.StartsWith("~/") Then
                                node.Attributes("imageUrl").Value = node.Attributes("imageUrl").Value.Replace("~/", "../")
                            End If
                        Catch
                        End Try
                    Next
                End If
            End If

            ' Save is attempted for every file, whether or not any node changed, and failures are
            ' ignored. This save is not gated on TestMode.
            Try
                menus.Save()
            Catch ex As Exception
            End Try
        Next
    End Sub

#End Region

#Region " Method: Migrate to 5_6_0 " ' Calling method: Migrate_5_6_0

    ''' <summary>
    ''' Deletes the SetLanguagePage user control, its code-behind, and its .html and .xml companions
    ''' from the Language folder, reporting each file removed.
    ''' </summary>
    Private Sub DeleteLanguageFiles()
        Dim msg As String = " is replaced with new file. If any code customization is added then, copy it manually to the new file."

        ' This option is not supported in 5.6
        ' Set Language Page
        Dim codeExt As String = "vb"
        Dim language As CodeLanguage = AppInfoSettings.Current.GetCodeLanguageFromString()
        If language = CodeLanguage.CSharp Then codeExt = "cs" 'cs
        Dim SetLanguageUserControlName As String = "SetLanguagePage"
        Dim tempName As String = _appPath & "\Language\" & SetLanguageUserControlName & ".ascx"
        If File.Exists(tempName) Then
            DeleteFile(tempName, True)

            ShowDeletedMessage(tempName & msg)
        End If

        tempName = _appPath & "\Language\" & SetLanguageUserControlName & ".ascx." & codeExt
        If File.Exists(tempName) Then
            DeleteFile(tempName, True)

            ShowDeletedMessage(tempName & msg)
        End If

        tempName = _appPath & "\Language\" & SetLanguageUserControlName & ".html"
        If File.Exists(tempName) Then
            DeleteFile(tempName, True)

            ShowDeletedMessage(tempName & msg)
        End If

        tempName = _appPath & "\Language\" & SetLanguageUserControlName & ".xml"
        If File.Exists(tempName) Then
            DeleteFile(tempName, True)

            ShowDeletedMessage(tempName & msg)
        End If
    End Sub

    ''' <summary>
    ''' Moves each .resx file from Bin into App_GlobalResources. An existing destination file is
    ''' kept rather than overwritten, yet the Bin copy is deleted either way. Directory.GetFiles
    ''' throws if Bin is missing, and nothing here catches that.
    ''' </summary>
    Private Sub CopyResxFiles()
        Dim sourcePath As String
        Dim destPath As String

        Dim files As String() = Directory.GetFiles(_appPath & "\Bin\", "*.resx")
        For Each sourcePath In files
            If File.Exists(sourcePath) Then
                ' Takes the file name after the last backslash, so "…\Bin\Strings.resx" maps to
                ' "…\App_GlobalResources\Strings.resx".
                destPath = _appPath & "\App_GlobalResources\" & sourcePath.Remove(0, sourcePath.LastIndexOf("\") + 1)

                If Not File.Exists(destPath) Then
                    CopyFile(sourcePath, destPath, True)
                End If

                DeleteFile(sourcePath, True)
                ShowDeletedMessage(sourcePath)
            End If
        Next
    End Sub

    ''' <summary>
    ''' This and the next two methods each delete one fixed DLL from Bin if it is present, and
    ''' report it.
    ''' </summary>
    Private Sub DeleteAjaxControlToolkitDll()
        Dim dllPath As String = _appPath & "\Bin\AjaxControlToolkit.dll"
        If File.Exists(dllPath) Then
            DeleteFile(dllPath, True)

            ShowDeletedMessage(dllPath)
        End If
    End Sub

    Private Sub DeleteFleeDll()
        Dim dllPath As String = _appPath & "\Bin\Ciloci.Flee.dll"
        If File.Exists(dllPath) Then
            DeleteFile(dllPath, True)

            ShowDeletedMessage(dllPath)
        End If
    End Sub

    Private Sub DeleteMySqlDataDll()
        Dim dllPath As String = _appPath & "\Bin\MySql.Data.dll"
        If File.Exists(dllPath) Then
            DeleteFile(dllPath, True)

            ShowDeletedMessage(dllPath)
        End If
    End Sub

    ''' <summary>
    ''' Sets the LogAllExceptions app setting to "false". In TestMode nothing is saved and only the
    ''' writability check runs. The migration message is shown in both modes.
    ''' </summary>
    Private Sub UpdateWebConfigLogevents()
        Dim configPath As String = _appPath & "\Web.Config"

        Dim settings As New WebConfigSettings(False)
        settings.SetAppSetting("LogAllExceptions", "false")
        If TestMode Then
            If Not PageUtils.IsWriteAllowed(settings.FilePath, False, False, "saved", False) Then
                ReadOnlyFiles.Add(settings.FilePath)
            End If
        Else
            settings.Save(False)
        End If

        ShowMigrationMessage(configPath)
    End Sub

    ''' <summary>
    ''' Moves the EmailFrom and EmailServer app settings into the smtp mail-settings element. The
    ''' sender becomes smtp's from attribute, the server becomes the host attribute of a network
    ''' child, and each old app setting is deleted once copied. Without an smtp element, the method
    ''' exits with no change and no message.
    ''' </summary>
    Private Sub MigrateWebConfigForEmailServerSettings()
        Dim configPath As String = _appPath & "\Web.Config"

        Dim settings As New WebConfigSettings(False)
        Dim newEmailSection As XmlElement = settings.GetMailSettingsElement("smtp")
        If IsNothing(newEmailSection) Then Exit Sub

        Dim emailFromSetting As AppSettingsItem = settings.GetAppSetting(ApplicationSettings.ConfigurationKey.EmailFrom)
        ' When the app setting is absent, a fixed default sender is written. When it is present,
        ' its value is copied and the setting removed, so it lives in one place only.
        If IsNothing(emailFromSetting) Then
            newEmailSection.SetAttribute("from", "user@company.example")
        Else
            newEmailSection.SetAttribute("from", emailFromSetting.Value)
            settings.DeleteAppSetting("EmailFrom")
        End If

        Dim networkSection As XmlElement = newEmailSection.Item("network")
        ' Creates the network child when it is absent, so the host and port attributes have an
        ' element to go on.
        If IsNothing(networkSection) Then
            networkSection = settings.CreateNewXmlElement("network")
            newEmailSection.AppendChild(networkSection)
        End If

        Dim emailServerSetting As AppSettingsItem = settings.GetAppSetting(ApplicationSettings.ConfigurationKey.EmailServer)
        If IsNothing(emailServerSetting) Then
            networkSection.SetAttribute("host", "localhost")
        Else
            networkSection.SetAttribute("host", emailServerSetting.Value)
            settings.DeleteAppSetting("EmailServer")
        End If

        ' The port is always set to 25, overwriting any existing port attribute.
        networkSection.SetAttribute("port", "25")

        If TestMode Then
            If Not PageUtils.IsWriteAllowed(settings.FilePath, False, False, "saved", False) Then
                ReadOnlyFiles.Add(settings.FilePath)
            End If
        Else
            settings.Save(False)
        End If

        ShowMigrationMessage(configPath)
    End Sub

    ''' <summary>
    ''' Deletes the five BaseApplication* code files from App_Code\Shared. Here the extension
    ''' defaults to "cs" and switches only for VB, the reverse of the default used in
    ''' MigrateSignInAndOut.
    ''' </summary>
    Private Sub DeleteBaseApplicationFiles()
        Dim fileNames As String() = {"BaseApplicationMenuControl.", "BaseApplicationPage.", "BaseApplicationRecordControl.", _
                                 "BaseApplicationTableControl.", "BaseApplicationUserControl."}

        Dim codeExt As String = "cs"
        Dim language As CodeLanguage = AppInfoSettings.Current.GetCodeLanguageFromString()
        If language = CodeLanguage.VB Then codeExt = "vb"
        For Each fileName As String In fileNames
            fileName = _appPath & "\App_Code\Shared\" & fileName & codeExt

            If File.Exists(fileName) Then
                DeleteFile(fileName, True)

                ShowDeletedMessage(fileName)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Deletes seven fixed import-data files: the two pages and their code-behind under Shared, and
    ''' three parser and item classes under App_Code\Shared.
    ''' </summary>
    Private Sub DeleteImportDataFiles()
        Dim prefix1 As String = _appPath & "\Shared\"
        Dim prefix2 As String = _appPath & "\App_Code\Shared\"

        Dim defaultCodeExt As String = "cs"
        Dim language As CodeLanguage = AppInfoSettings.Current.GetCodeLanguageFromString()
        If language = CodeLanguage.VB Then defaultCodeExt = "vb"

        Dim fileArrays As String() = {prefix1 & "SelectFileToImport.aspx." & defaultCodeExt, _
                                    prefix1 & "ImportData.aspx." & defaultCodeExt, _
                                    prefix1 & "SelectFileToImport.aspx", _
                                    prefix1 & "ImportData.aspx", _
                                    prefix2 & "CsvParser." & defaultCodeExt, _
                                    prefix2 & "Parser." & defaultCodeExt, _
                                    prefix2 & "ImportDataItems." & defaultCodeExt}

        For Each filePath As String In fileArrays
            If File.Exists(filePath) Then
                DeleteFile(filePath, True)

                ShowDeletedMessage(filePath)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Deletes every PaginationShort.* file directly in Shared, whatever its extension.
    ''' Directory.GetFiles throws if Shared does not exist.
    ''' </summary>
    Private Sub DeletePaginationShortFiles()
        Dim prefix1 As String = _appPath & "\Shared\"
        Dim prefix2 As String = _appPath & "\App_Code\Shared\"

        Dim files As String() = Directory.GetFiles(prefix1, "PaginationShort.*")
        For Each filePath As String In files
            If File.Exists(filePath) Then
                DeleteFile(filePath, True)

                ShowDeletedMessage(filePath)
            End If
        Next
    End Sub

#Region " Method: Migrate panel parent settings to attribute group queries "  ' Calling method: Migrate_5_6_0
    ''' <summary>
    ''' Runs the 6.0 page-definition migration over every CBF file from GetCbfFileNames. A file is
    ''' written back only when ProcessOneCbf_6_0_0 returns True. Any exception for a file, whether
    ''' from loading, key lookup or printing, skips that file silently.
    ''' </summary>
    Private Sub ProcessCbfFiles_6_0_0()

        ' getting a list of cbf files
        Dim pageNames As New ArrayList
        GetCbfFileNames(pageNames)

        For Each pageName As String In pageNames
            If File.Exists(pageName) Then
                Dim cbf As ComponentDefinition
                Dim hasBeenChanged As Boolean = False

                Try
                    cbf = New ComponentDefinition(pageName)

                    ' process each cbf
                    If ProcessOneCbf_6_0_0(cbf) Then hasBeenChanged = True

                    If hasBeenChanged Then
                        If TestMode Then
                            If Not PageUtils.IsWriteAllowed(pageName, False, False, "saved", False) Then
                                ReadOnlyFiles.Add(pageName)
                            End If
                        Else
                            cbf.PrintToFile(pageName)
                        End If
                    End If
                Catch ex As Exception
                End Try
            End If
        Next
    End Sub

    ''' <summary>
    ''' Makes two passes over one component definition. First, each panel's parent control and id
    ''' field are handed to SetParent and blanked on Parent, ChildDefaultLocation is set by panel
    ''' type, and the page definition is serialized back into cbf. Second, each attribute group
    ''' holding both ParentControlName and ParentIdField gets one query per foreign-key column and
    ''' loses those two properties. Only the second pass sets the return value, so the caller prints
    ''' the file only when an attribute group changed.
    ''' </summary>
    Private Function ProcessOneCbf_6_0_0(ByVal cbf As ComponentDefinition) As Boolean
        Dim layoutType As String
        Dim defType As String

        layoutType = cbf.GetSelfAttribute("Layout", Nothing)

        Dim isPageDefChanged As Boolean = False

        ' processing page definition
        Dim pageDef As PageDefinition = PageUtils.GetCurrentpageDefinition(cbf)

        If Not IsNothing(pageDef) Then

            For Each panel As PanelControl In pageDef.Panels

                ' page definition panel level change
                'Replace   Panel.Parent.ParentControlName and Panel.Parent.ParentIdField with
                'AttributeGroup level Query property.
                'Instead of storing all the information in Panel.Parent, we are going to store the
                'same information at the Attribute Group level.

                ' page definition panel level change
                If (NOT IsNothing(panel.Parent)) AndAlso _
                   (panel.Parent.ParentControlName <> "") AndAlso (panel.Parent.ParentIdField <> "") Then
                    ' Blanking both fields afterwards makes the condition above false on a later
                    ' run, so the move happens once.
                    panel.SetParent(Nothing, panel.Parent.ParentControlName, panel.Parent.ParentIdField)

                    panel.Parent.ParentControlName = ""
                    panel.Parent.ParentIdField = ""
                End If

                ' 6.0 Columnar and Flow desktop described
                ' On search panel, single attribute group panel, no related even 
                ' though ChildDefaultLocation is set to same row, but the search's children is always below
                ' Therefore, next line is good enough for searching panel at least now

                If PanelTemplateManager.IsTablePanel(panel.PanelType) Then
                    ' Table panels place children on the same row; every other panel type places
                    ' them below.
                    panel.ChildDefaultLocation = PanelsLocationType.SameRow
                Else
                    panel.ChildDefaultLocation = PanelsLocationType.Below
                End If
            Next

            ' The page definition is written back into cbf whenever one exists, even if no panel
            ' changed.
            cbf.SetPageDefinition(PageDefinition.SaveToXMLstring(pageDef), True)
        End If

        ' Attribute Group level change

        ' If Panel.Parent.ParentControlName <> "" AndAlso Panel.Parent.ParentIdField <> "" exist
        '  put it into attribute group level query.
        Dim attribgroup As ComponentAttributeGroup
        Dim atagEntry As DictionaryEntry
        Dim queryColName As String
        Dim queryParentTableName As String
        Dim queryTableName As String
        Dim queryParentCtrlName As String
        Dim queryParentColName As String
        Dim parentIDfield As String
        Dim foreignKeys As ArrayList
        Dim fk As ForeignKey
        Dim tableName As String
        Dim tableDef As XmlTableDefinition
        Dim schema As SchemaManager
        Dim fkColumn As ForeignKeyColumn

        For Each atagEntry In cbf.GetAttributeGroups()
            attribgroup = CType(atagEntry.Value, ComponentAttributeGroup)

            If attribgroup.IsPropertyExists("ParentControlName", False) _
                AndAlso attribgroup.IsPropertyExists("ParentIdField", False) Then
                ' Has both properties in the attribute group

                parentIDfield = attribgroup.GetProperty("ParentIdField", False).Value

                ' Resolves the foreign key named by ParentIdField on the group's Table attribute.
                ' A missing table or key gives a null reference that propagates to
                ' ProcessCbfFiles_6_0_0's Catch, so that whole file is skipped.
                schema = SchemaManagement.Common.SchemaMgr
                tableName = attribgroup.GetAttribute("Table", Nothing)
                tableDef = schema.GetCurrentlyLinkedTableDefinition(tableName)
                foreignKeys = tableDef.GetForeignKeys(False, ForeignKey.ForeignKeyType.Explicit)
                fk = tableDef.GetForeignKey(parentIDfield)
                queryTableName = fk.ChildTableName
                queryParentCtrlName = attribgroup.GetProperty("ParentControlName", False).Value

                ' Adds one query per key column. A two-column key adds two queries that share the
                ' id field, child table and parent control, each pairing one column with its
                ' parent column.
                For Each fkColumn In fk.Columns
                    queryColName = fkColumn.Name
                    queryParentColName = fkColumn.ParentName

                    attribgroup.AddQuery(parentIDfield, queryTableName, queryColName, queryParentCtrlName, queryParentColName)
                Next

                ' Removing both properties means the group no longer matches the test above on a
                ' later run.
                attribgroup.RemoveProperty("ParentControlName", False)
                attribgroup.RemoveProperty("ParentIdField", False)
                isPageDefChanged = True
            End If
        Next

        Return isPageDefChanged
    End Function

#End Region

#End Region

#Region " Method: Migrate to 6.1.0 " ' Calling method: Migrate_6_1_0

    ''' <summary>
    ''' Runs only when the app version is below 6.1.0; for example, 6.0.2 migrates, while 6.1.0 and
    ''' later exit at once. Each app file below is deleted only when the project template folder
    ''' holds a file at the same relative path. The CBF pass runs before the temporary page is
    ''' removed.
    ''' </summary>
    Private Sub Migrate_6_1_0()
        Dim dummyVersion As New Version(6, 1, 0)
        If Not (_appVersion < dummyVersion) Then Exit Sub

        ' Version is less then 6.1.0 - migrate it

        Dim jscriptPath As String = ApplicationFunctions.GetApplicationProjectTemplatePath() & "\ApplicationWebForm.js"
        If System.IO.File.Exists(jscriptPath) Then
            DeleteFile(_appPath & "\ApplicationWebForm.js", True)
        End If

        Dim setLanguageUserControlUDFPath As String = ApplicationFunctions.GetApplicationProjectTemplatePath() & "\Language\SetLanguagePage.xml"
        If System.IO.File.Exists(setLanguageUserControlUDFPath) Then
            DeleteFile(_appPath & "\Language\SetLanguagePage.xml", True)
        End If

        Dim codeExt As String = "cs"
        Dim language As CodeLanguage = AppInfoSettings.Current.GetCodeLanguageFromString()
        If language = CodeLanguage.VB Then codeExt = "vb"

        ' Migrate the base application user control
        Dim baseAppUserControlPath As String = ApplicationFunctions.GetApplicationProjectTemplatePath() & "\App_Code\Shared\BaseApplicationUserControl." & codeExt
        If System.IO.File.Exists(baseAppUserControlPath) Then
            DeleteFile(_appPath & "\App_Code\Shared\BaseApplicationUserControl." & codeExt, True)
        End If

        Dim baseAppPagePath As String = ApplicationFunctions.GetApplicationProjectTemplatePath() & "\App_Code\Shared\BaseApplicationPage." & codeExt
        If System.IO.File.Exists(baseAppPagePath) Then
            DeleteFile(_appPath & "\App_Code\Shared\BaseApplicationPage." & codeExt, True)
        End If

        ' migrate page def files associated to the CBF
        ProcessCbfFiles_6_1_0()

        ' This file goes through PageUtils.DeleteFileConditionally rather than DeleteFile.
        Dim tempPageFile As String = _appPath & "\Temp\_temp_1.aspx"
        If System.IO.File.Exists(tempPageFile) Then
            PageUtils.DeleteFileConditionally(tempPageFile, True, False)
        End If
    End Sub

#Region " Method: Migrate to reflect 6.1.0 page definition format changes " ' Calling method: Migrate_61_0
    ''' <summary>
    ''' Applies the 6.1 layout changes to every non-null panel that has a layout definition. Table
    ''' panels get row-button and selection cells, panels with a button pagination bar get
    ''' pagination, and every such panel goes through AddRowAttribute. Each helper sets
    ''' hasBeenChanged by reference.
    ''' </summary>
    Private Sub ProcessCbfFiles_6_1_0()
        Dim pageNames As New ArrayList(100)
        GetCbfFileNames(pageNames)

        For Each pageName As String In pageNames
            If System.IO.File.Exists(pageName) Then
                Dim cbf As ComponentDefinition
                Dim hasBeenChanged As Boolean = False

                Try
                    cbf = New ComponentDefinition(pageName)

                    ' process page definition
                    Dim pageDef As PageDefinition = PageUtils.GetCurrentpageDefinition(cbf)

                    If (pageDef IsNot Nothing) AndAlso (pageDef.Panels IsNot Nothing) Then
                        For Each panel As PanelControl In pageDef.Panels
                            If panel IsNot Nothing Then
                                Dim pnlLayoutDef As LayoutDefinition = panel.LayoutDef
                                If pnlLayoutDef IsNot Nothing Then
                                    If PanelTemplateManager.IsTablePanel(panel.PanelType) Then
                                        AddRowButtons(panel, pnlLayoutDef, hasBeenChanged)
                                    End If

                                    If panel.HasButtonPaginationBar Then
                                        AddPagination(panel, pnlLayoutDef, hasBeenChanged)
                                    End If

                                    AddRowAttribute(panel, pnlLayoutDef, hasBeenChanged)
                                End If
                            End If
                        Next
                    End If

                    ' Unlike the 6.0 pass, the page definition is serialized back only when a
                    ' helper reported a change. TestMode again replaces the write with a
                    ' writability check.
                    If hasBeenChanged Then
                        cbf.SetPageDefinition(PageDefinition.SaveToXMLstring(pageDef), True)

                        If TestMode Then
                            If Not PageUtils.IsWriteAllowed(pageName, False, False, "saved", False) Then
                                ReadOnlyFiles.Add(pageName)
                            End If
                        Else
                            cbf.PrintToFile(pageName)
                        End If
                    End If
                Catch ex As Exception
                End Try
            End If
        Next
    End Sub

    ''' <summary>
    ''' Updates the column-header, repeater and calculated-values sections in that order, each only
    ''' when it exists and has rows. Any exception is rethrown, so ProcessCbfFiles_6_1_0 skips the
    ''' whole file rather than saving a partly edited layout.
    ''' </summary>
    Private Sub AddRowButtons(ByVal pnl As PanelControl, ByRef pnlLayoutDef As LayoutDefinition, ByRef isChanged As Boolean)
        If pnl Is Nothing OrElse pnlLayoutDef Is Nothing Then
            Exit Sub
        End If

        Try
            ' Add row buttons to columnheader
            Dim dataLayOut As DataLayout
            dataLayOut = pnlLayoutDef.GetLayoutSection(SectionNameType.ColumnHeader)
            If dataLayOut IsNot Nothing AndAlso dataLayOut.Row IsNot Nothing Then
                AddRBtoColHeader(pnl, dataLayOut, isChanged)
            End If

            ' Add row buttons to repeater
            dataLayOut = pnlLayoutDef.GetLayoutSection(SectionNameType.Repeater)
            If dataLayOut IsNot Nothing AndAlso dataLayOut.Row IsNot Nothing Then
                AddRBtoRepeater(pnl, dataLayOut, isChanged)
            End If

            ' Add row buttons to totals
            dataLayOut = pnlLayoutDef.GetLayoutSection(SectionNameType.CalcValues)
            If dataLayOut IsNot Nothing AndAlso dataLayOut.Row IsNot Nothing Then
                AddRBtoTotals(pnl, dataLayOut, isChanged)
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Prepends cells to the header so it lines up with the cells AddRBtoRepeater prepends to data
    ''' rows. Each added cell gets a rowspan equal to the number of blocks in a row, so it covers
    ''' every header row of a block.
    ''' </summary>
    Private Sub AddRBtoColHeader(ByVal pnl As PanelControl, ByRef curAbvNonRepeater As DataLayout, ByRef isChanged As Boolean)
        Dim blankCell As ColumnControl
        Dim newAdjustedBlockCount As Integer = curAbvNonRepeater.GetNumOfBlockInRow()
        Dim rowCtr As Integer = 0

        ' Only Row(0) is rewritten. rowCtr is 0 throughout this block, so the selection cell
        ' always carries the toggle-all control.
        If curAbvNonRepeater.Row.Length > 0 Then
            Dim curRow As RowControl = curAbvNonRepeater.Row(rowCtr)
            Dim newCellList As New ArrayList
            ' A ColumnSpan of 0 gives one "&nbsp;" cell with colspan 1, and only when totals
            ' exist. A positive value gives a spacer image with that colspan. A negative value
            ' adds nothing.
            Dim numOfEmptyHeadCell As Integer = pnl.ColumnSpan
            If numOfEmptyHeadCell = 0 Then
                ' if the panel has PageTotals or GrandTotals, add 1 blank header cell
                ' Otherwise, add nothing
                If (pnl.HasPageTotals OrElse pnl.HasGrandTotals) Then
                    numOfEmptyHeadCell = 1
                    blankCell = LayoutDefinition.CreateCell("&nbsp;")
                    blankCell.AddAttribute("class", "thcnb")
                    blankCell.AddAttribute("colspan", CStr(numOfEmptyHeadCell))
                    blankCell.AddAttribute("rowspan", CStr(newAdjustedBlockCount))
                    newCellList.Add(blankCell)
                End If
            ElseIf numOfEmptyHeadCell > 0 Then
                ' columnspan is greater than 0
                blankCell = LayoutDefinition.CreateCell("<img src=""../Images/space.gif"" height=""1"" width=""1"" alt=""""/>")
                blankCell.AddAttribute("class", "thcnb")
                blankCell.AddAttribute("colspan", CStr(numOfEmptyHeadCell))
                blankCell.AddAttribute("rowspan", CStr(newAdjustedBlockCount))
                newCellList.Add(blankCell)
            End If

            ' blankCell is still Nothing when no spacer was made (a negative ColumnSpan, or 0
            ' without totals). Otherwise the spacer's class changes from thcnb to thc when no
            ' selection cell follows it.
            If (blankCell IsNot Nothing) AndAlso (Not pnl.HasRowSelectionCheckbox) Then
                blankCell.UpdateAttribute("class", "thc")
            End If

            If pnl.HasRowSelectionCheckbox Then
                ' Add empty cell, but only on 2nd or later rows of the header wrt the number of block in a row
                If rowCtr = 0 Then
                    blankCell = LayoutDefinition.CreateCell("<GEN:SELECTION NAME=""" & pnl.ToggleAllName & """></GEN:SELECTION>")
                    blankCell.AddAttribute("style", "padding:0px;vertical-align:middle;")
                Else
                    blankCell = LayoutDefinition.CreateCell("&nbsp;")
                End If
                blankCell.AddAttribute("class", "thcwb")
                blankCell.AddAttribute("rowspan", CStr(newAdjustedBlockCount))
                newCellList.Add(blankCell)
            End If

            ' New cells go in front of the existing ones; for example, a spacer and a selection
            ' cell added to existing cells [A, B] give [spacer, selection, A, B]. The row is
            ' marked changed only when something was added.
            If newCellList.Count > 0 Then
                Dim existingCell As ColumnControl
                For Each existingCell In curRow.Cell
                    newCellList.Add(existingCell)
                Next
                curRow.Cell = CType(newCellList.ToArray(GetType(ColumnControl)), ColumnControl())
                isChanged = True
            End If
            rowCtr = rowCtr + 1
        End If
    End Sub

    ''' <summary>
    ''' Prepends row-button and selection cells to each repeater row. With a block count of 3, row 0
    ''' gets one image-button cell per shown row button, row 1 gets one blank cell per such button
    ''' with rowspan 2 to cover rows 1 and 2, and later rows get no button cells.
    ''' </summary>
    Private Sub AddRBtoRepeater(ByVal pnl As PanelControl, ByRef curRepeater As DataLayout, ByRef isChanged As Boolean)
        Dim firstButton As ButtonControl, blankButtonCell As ColumnControl
        Dim newAdjustedBlockCount As Integer = curRepeater.GetNumOfBlockInRow()
        Dim rowCtr As Integer

        For rowCtr = 0 To curRepeater.Row.Length - 1
            Dim curRow As RowControl = curRepeater.Row(rowCtr)
            Dim newCellList As New ArrayList

            If pnl.HasRowButtons AndAlso (pnl.Buttons IsNot Nothing) Then
                For Each firstButton In pnl.Buttons
                    If firstButton.IsShown AndAlso PageDefinitionPopulator.IsRowButton(firstButton.ButtonActionType.ToString) Then

                        If rowCtr = 0 Then
                            blankButtonCell = LayoutDefinition.CreateCell("<GEN:IMAGEBUTTON NAME=""" & firstButton.Name & """></GEN:IMAGEBUTTON>")
                        ElseIf rowCtr = 1 Then
                            blankButtonCell = LayoutDefinition.CreateCell("&nbsp;")
                            If newAdjustedBlockCount > 2 Then
                                ' need to be adjusted only if header blockcount has been adjuected
                                blankButtonCell.AddAttribute("rowspan", CStr(newAdjustedBlockCount - 1))
                            End If
                        Else
                            ' On rows 2 and up, Exit For leaves the button loop at the first row
                            ' button, so those rows get no button cells.
                            Exit For
                        End If
                        blankButtonCell.AddAttribute("class", "ticnb")
                        blankButtonCell.AddAttribute("scope", "row")
                        newCellList.Add(blankButtonCell)
                    End If
                Next

                ' Only the most recently created cell is switched from ticnb to tichb, and only
                ' when the panel has no selection checkbox.
                If (blankButtonCell IsNot Nothing) AndAlso (Not pnl.HasRowSelectionCheckbox) Then
                    blankButtonCell.UpdateAttribute("class", "tichb")
                End If

            ElseIf (pnl.HasPageTotals OrElse pnl.HasGrandTotals) Then
                ' This row also need to have an empty 'icn cell because panel totals exists
                If rowCtr = 0 Then
                    ' Without row buttons but with totals, row 0 gets one blank cell spanning
                    ' every block row. This matches the header spacer that AddRBtoColHeader adds
                    ' when totals exist.
                    blankButtonCell = LayoutDefinition.CreateCell("&nbsp;")
                    blankButtonCell.AddAttribute("class", "ticnb")
                    If blankButtonCell IsNot Nothing AndAlso (Not pnl.HasRowSelectionCheckbox) Then
                        blankButtonCell.UpdateAttribute("class", "tichb")
                    End If
                    blankButtonCell.AddAttribute("scope", "row")
                    blankButtonCell.AddAttribute("rowspan", newAdjustedBlockCount.ToString)
                    newCellList.Add(blankButtonCell)
                End If
            End If


            ' Selection cells follow the button cells. Row 0 gets the single-row selection
            ' control, and row 1 gets a blank spacer that spans the remaining block rows when the
            ' count exceeds 2.
            If pnl.HasRowSelectionCheckbox Then
                If rowCtr = 0 Then
                    blankButtonCell = LayoutDefinition.CreateCell("<GEN:SELECTION NAME=""" & pnl.SelectRowCheckBoxName & """  TYPE=""Single"" ></GEN:SELECTION>")
                    blankButtonCell.AddAttribute("class", "ticwb")
                    newCellList.Add(blankButtonCell)
                ElseIf rowCtr = 1 Then
                    blankButtonCell = LayoutDefinition.CreateCell("&nbsp;")
                    If newAdjustedBlockCount > 2 Then
                        ' need to be adjusted only if header blockcount has been adjuected
                        blankButtonCell.AddAttribute("rowspan", CStr(newAdjustedBlockCount - 1))
                    End If
                    blankButtonCell.AddAttribute("class", "ticwb")
                    newCellList.Add(blankButtonCell)
                End If
            End If

            ' Same prepend as in the header: the new cells come first, then the row's existing
            ' cells. isChanged is set only if something was added.
            If newCellList.Count > 0 Then
                Dim existingCell As ColumnControl
                For Each existingCell In curRow.Cell
                    newCellList.Add(existingCell)
                Next
                curRow.Cell = CType(newCellList.ToArray(GetType(ColumnControl)), ColumnControl())
                isChanged = True
            End If
        Next
    End Sub

#End Region

#End Region

#End Region

End Class
End Namespace
