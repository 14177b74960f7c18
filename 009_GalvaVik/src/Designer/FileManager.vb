Imports GalvaVik.DesignerUI
Imports GalvaVik.DesignerUI.Main
Imports GalvaVik.DesignerUI.PageBuilder.PageUtils
Imports GalvaVik.Designer.Cdf
Imports System.IO
Imports BaseClasses.Resources
Imports System.Web
Imports BaseClasses.Utils
Imports BaseClasses.Utils.StringUtils
Imports BaseClasses.Utils.FileUtils
Imports System.Windows.Forms
Imports System.Text
Imports GalvaVik.ApplicationSettings

Namespace Designer

    ''' <summary>
    ''' Holds only shared members, constants and an enum, with no instance state. Every method works
    ''' from the paths it is given and from the project and application settings it reads at the
    ''' time of the call.
    ''' </summary>
    Friend Class FileManager

#Region "Constants"

        ''' <summary>
        ''' Matches the whole string against one or more ASCII letters, digits, underscores or
        ''' hyphens. For example, Order_Edit-2 matches, while Order Edit (space), Edit.html (dot)
        ''' and an empty string do not.
        ''' </summary>
        Friend Const VALID_LAYOUT_FILE_NAME_PATTERN As String = "^[a-zA-Z0-9_-]+$"
        ''' <summary>
        ''' Upper bound on the numeric suffix that RenameFileToOld tries. Its counter starts at 0
        ''' and the loop runs while the counter is at most this value, so it makes 51 attempts:
        ''' name.old, then name1.old up to name50.old.
        ''' </summary>
        Friend Const MAX_RENAME_ATTEMPTS As Integer = 50

#End Region

#Region "Pages"

        ''' <summary>
        ''' Copy the existing File with another name
        ''' </summary>
        ''' <param name="fileName">Layout File Name</param>
        ''' <returns>Copy file name</returns>
        ''' <remarks></remarks>
        Friend Shared Function CopyPage(ByVal fileName As String) As String
            ' Only Nothing is rejected here. Any other string goes on to the existence test below,
            ' which raises the same ArgumentException when no definition file is found.
            If IsNothing(fileName) Then
                Throw New ArgumentException("Invalid file name passed to page operation: " & fileName)
            End If
            Dim fi As FileInfo = Nothing
            ' Copy needs the .xml definition to exist. With nothingIfNotExists False the helper
            ' returns the root plus .xml whether or not the file is there, so a page that has only
            ' a layout file is rejected just below. fi is used only for its Name, the bare file
            ' name that the copy name is built around.
            Dim fileCBF As String = GetCBFFilePath(fileName, False)
            If Not File.Exists(fileCBF) Then
                Throw New ArgumentException("Invalid file name passed to page operation: " & fileName)
            Else
                fi = New FileInfo(fileCBF)
            End If

            Dim count As String
            Dim seperateCharacter As String
            ' Copy names follow the application's original version. Below 10.0.0 the parts run
            ' together (CopyofEdit.xml, Copy2ofEdit.xml); from 10.0.0 on they are joined by
            ' hyphens (Copy-of-Edit.xml, Copy-2-of-Edit.xml).
            If (AppInfoSettings.Current.GetOriginalVersionAsVersion < New Version(10, 0, 0)) Then
                seperateCharacter = ""
            Else
                seperateCharacter = "-"
            End If
            ' The bare file name is swapped inside the full path, so the candidate copy sits in
            ' the same folder as the source definition.
            Dim copyFileName As String = fileCBF.Replace(fi.Name, "Copy" & seperateCharacter & "of" & seperateCharacter & fi.Name)
            ' Only the .xml path is probed for a clash. Trace for C:\App\Orders\Edit.xml on
            ' version 10 or later: Copy-of-Edit.xml is tried first; if it exists, start becomes 2
            ' and Copy-2-of-Edit.xml is tried, then Copy-3-of-Edit.xml, until a free name is
            ' found. The number is never 1, because the unnumbered name counts as the first copy.
            Dim start As Integer = 1 ' The numbering for the next available file should start with 1.
            While (File.Exists(copyFileName))
                start = start + 1
                If start > 1 Then
                    count = start.ToString & seperateCharacter
                Else
                    count = ""
                End If
                copyFileName = fileCBF.Replace(fi.Name, "Copy" & seperateCharacter & count & "of" & seperateCharacter & fi.Name)
            End While

            ' The candidate still ends in .xml because it was built from the definition path. When
            ' the caller named a generated file, that extension is put back, so Orders\Edit.aspx
            ' yields Orders\Copy-of-Edit.aspx. PageOperation strips extensions again, so this
            ' changes only the returned name, not which files are written.
            If fileName.EndsWith(".aspx") Then
                copyFileName = copyFileName.Replace(".html", ".aspx").Replace(".xml", ".aspx")
            ElseIf fileName.EndsWith(".ascx") Then
                copyFileName = copyFileName.Replace(".html", ".ascx").Replace(".xml", ".ascx")
            ElseIf fileName.EndsWith(".master") Then
                copyFileName = copyFileName.Replace(".html", ".master").Replace(".xml", ".master")
            End If

            ' Returns the copy path only when PageOperation reports True. A cancelled prompt gives
            ' the empty result on the next line, and any files written before the cancel stay on
            ' disk.
            If (PageOperation(fileName, copyFileName, PageOperationType.Copy, False)) Then
                Return copyFileName
            End If
            Return ""
        End Function

        ''' <summary>
        ''' Deletes the File
        ''' </summary>
        ''' <param name="fileName">Layout File Name</param>
        ''' <param name="force"></param>
        ''' <returns>True if delete was successful. False if the Permission was denied.</returns>
        ''' <remarks></remarks>
        Friend Shared Function DeletePage(ByVal fileName As String, ByVal force As Boolean) As Boolean
            ' A Nothing name throws; any other name goes straight to PageOperation.
            If IsNothing(fileName) Then
                Throw New ArgumentException("Invalid file name passed to page operation: " & fileName)
            End If

            ' force is passed through to every delete, move and write check in PageOperation and
            ' PageOperationGeneratedFiles. The result is False only when one of their prompts is
            ' cancelled.
            Return PageOperation(fileName, Nothing, PageOperationType.Delete, force)
        End Function

        ''' <summary>
        ''' Rename Page to new name
        ''' </summary>
        ''' <param name="fileName">Layout File Name</param>
        ''' <param name="newFileName">new Rename Name File Name</param>
        ''' <returns>true when Rename Page Successful. False when Permission was Denied</returns>
        ''' <remarks></remarks>
        Friend Shared Function RenamePage(ByVal fileName As String, ByVal newFileName As String) As Boolean
            ' With no source name there is nothing to rename, so the user is told and True is
            ' returned without touching any file. The message has no text where the name would be.
            If IsNothing(fileName) Then
                MessageBox.Show("Rename is not allowed on " & fileName & " because it has no associated layout file.", "Rename Not Allowed", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Return True
            End If
            ' The new name must stay in the same folder.
            If IsNothing(newFileName) OrElse Path.GetDirectoryName(newFileName) <> Path.GetDirectoryName(fileName) Then
                ' The target must name the same folder as the source, because the new layout,
                ' definition, sitemap and generated paths are all derived from it as siblings of
                ' the old ones.
                Throw New ArgumentException("Invalid newFileName passed to RenamePage: " & newFileName)
            End If

            ' Rename never forces. Every prompt in PageOperation can be cancelled, and a cancel
            ' returns False.
            Return PageOperation(fileName, newFileName, PageOperationType.Rename, False)
        End Function

        ''' <summary>
        ''' Sets the layout's title tag to the new file name without folder or extension; for
        ''' example, C:\App\Orders\EditOrder.html gives EditOrder. The text is read from and written
        ''' back to currentLayoutFileName. It is written as UTF-8, and only when it differs from the
        ''' file on disk and the write check passes.
        ''' </summary>
        Private Shared Sub UpdateTitle(ByVal currentLayoutFileName As String, ByVal newLayoutFileName As String)
            Dim contents As String = CommonUtils.ReadTextFile(currentLayoutFileName)
            Dim newContents As String = PanelTemplateManager.AddTagContents(contents, "title", Path.GetFileNameWithoutExtension(newLayoutFileName), -1)
            If Not AreFileAndStringIdentical(currentLayoutFileName, newContents) AndAlso IsWriteAllowed(currentLayoutFileName, False, True, "saved", False) Then
                SharedUtils.WriteTextFile(currentLayoutFileName, newContents, False, True, "UTF8")
            End If
        End Sub

        Private Shared Function PageOperation(ByVal fileName As String, ByVal newFileName As String, ByVal operation As PageOperationType, Optional ByVal force As Boolean = False) As Boolean

            ' Both paths come from the same root. For fileName C:\App\Orders\Edit.aspx the root is
            ' C:\App\Orders\Edit, which gives Edit.html and Edit.xml side by side. Neither call
            ' checks existence, so every later step tests File.Exists itself.
            Dim fileLayout As String = GetLayoutFilePath(fileName, False)
            Dim fileCBF As String = GetCBFFilePath(fileLayout, False)
            Dim newFileLayout As String = ""
            Dim newFileCBF As String = ""

            Dim fiLayout As New FileInfo(fileLayout)
            Dim diLayout As DirectoryInfo = fiLayout.Directory

            ' The page's sitemap sits beside the layout (Edit.html pairs with Edit.sitemap). It is
            ' handled after the definition, under EndOfCBF.
            Dim previewFileLayoutSiteMap As String = fileLayout.Replace(".html", ".sitemap")
            Dim newFileLayoutSiteMap As String = ""
            ' Delete passes Nothing, so the three new paths stay empty. The page-name step below
            ' later turns the empty newFileCBF into an empty newPageName.
            If Not IsNothing(newFileName) Then
                newFileLayout = GetLayoutFilePath(newFileName, False)
                newFileCBF = GetCBFFilePath(newFileName, False)
                newFileLayoutSiteMap = newFileLayout.Replace(".html", ".sitemap")
            End If

            Select Case operation
                Case PageOperationType.Copy
                    'copy the layout file
                    If IsWriteAllowed(newFileLayout, force, True, "saved", False) AndAlso File.Exists(fileLayout) Then
                        ' The layout is copied only when the target may be written and the source
                        ' exists, and File.Copy is called without overwrite. Dropping the cache
                        ' entry and clearing the read-only flag on the new path keeps the copy
                        ' editable even when the source was read-only.
                        File.Copy(fileLayout, newFileLayout)
                        CacheUtils.RemoveFile(newFileLayout)
                        FileUtils.SetFileReadOnly(newFileLayout, False)
                    End If

                Case PageOperationType.Delete
                    'delete the layout file
                    If File.Exists(fileLayout) Then
                        ' Prompt results: Cancel ends the whole page operation with False; No
                        ' leaves this file and carries on with the rest; Yes means the file is
                        ' gone, so its cache entry is dropped.
                        Select Case DeleteFileConditionallyWithCancel(fileLayout, force, True)
                            Case DialogResult.Cancel
                                Return False
                            Case DialogResult.No
                                Exit Select ' Nothing else happens.
                            Case DialogResult.Yes
                                CacheUtils.RemoveFile(fileLayout)
                        End Select
                    End If

                    Dim diLayoutFiles() As FileInfo = Directory.GetParent(fileLayout).GetFiles
                    ' Runs when no layout is left (deleted just now or never present) and the
                    ' definition still exists. The prefix is the layout path with .html replaced
                    ' by a dot. For Edit.html, files such as Edit.Summary.report or
                    ' Edit.Letter.word are offered for deletion, but EditOrder.report is not,
                    ' because it lacks the dot after Edit. The listing assigned on the line above
                    ' is replaced here by the definition's folder.
                    If Not File.Exists(fileLayout) AndAlso File.Exists(fileCBF) Then
                        diLayoutFiles = Directory.GetParent(fileCBF).GetFiles
                        Dim fileLayoutSuffix As String = fileLayout.Replace(".html", ".")
                        For Each fiLayoutFile As FileInfo In diLayoutFiles
                            If fiLayoutFile.FullName.StartsWith(fileLayoutSuffix) Then
                                If fiLayoutFile.FullName.EndsWith(".word") OrElse fiLayoutFile.FullName.EndsWith(".report") Then
                                    ' Same three-way answer as for the layout, except that No
                                    ' moves on to the next matching file.
                                    Select Case DeleteFileConditionallyWithCancel(fiLayoutFile.FullName, force, True)
                                        Case DialogResult.Cancel
                                            Return False
                                        Case DialogResult.No
                                            Continue For ' Nothing else happens.
                                        Case DialogResult.Yes
                                            CacheUtils.RemoveFile(fiLayoutFile.FullName)
                                    End Select
                                End If
                            End If
                        Next
                    End If

                Case PageOperationType.Rename
                    'rename the layout file
                    If File.Exists(fileLayout) Then
                        ' Moves the layout to the new name. Cancel ends the operation. No keeps
                        ' the old layout but still continues with the definition, sitemap and
                        ' generated files. Yes drops the cache entry for the destination.
                        Select Case MoveFileConditionallyWithCancel(fileLayout, newFileLayout, force, True)
                            Case DialogResult.Cancel
                                Return False
                            Case DialogResult.No
                                Exit Select ' Nothing else happens
                            Case DialogResult.Yes
                                CacheUtils.RemoveFile(newFileLayout)
                        End Select
                    End If
            End Select

            ' Delete the corresponding Foo.preview.html if it exists.
            Dim previewFileAspx As String = fileLayout.Replace(".html", ".preview.html")
            ' The Edit.preview.html sibling of Edit.html is deleted without a prompt on every
            ' operation, including Copy, where it belongs to the source page.
            If File.Exists(previewFileAspx) Then
                File.Delete(previewFileAspx)
            End If

            'Now take care of it's other related files, the generated files
            If Not IsNothing(fileCBF) AndAlso File.Exists(fileCBF) Then

                ' Page names come from the definition file name, cut at its first dot:
                ' C:\App\Orders\Edit.xml gives Edit, and Edit.v2.xml also gives Edit. For Delete,
                ' newFileCBF is empty, LastIndexOfAny returns -1, Substring(0) keeps the empty
                ' string, and the Contains test leaves it empty.
                Dim oldPageName As String = fileCBF.Substring(fileCBF.LastIndexOfAny({"\"c, Path.DirectorySeparatorChar}) + 1)
                Dim newPageName As String = newFileCBF.Substring(newFileCBF.LastIndexOfAny({"\"c, Path.DirectorySeparatorChar}) + 1)
                oldPageName = oldPageName.Substring(0, oldPageName.IndexOf(".", StringComparison.InvariantCulture))
                If newPageName.Contains(".") Then
                    newPageName = newPageName.Substring(0, newPageName.IndexOf(".", StringComparison.InvariantCulture))
                End If

                If operation = PageOperationType.Copy Then
                    'make the contents
                    Dim fileCBFCDF As New ComponentDefinition(fileCBF)
                    SelfNodeReplace(fileCBFCDF, oldPageName, newPageName)
                    If Not AreFileAndStringIdentical(newFileCBF, fileCBFCDF.ToStrXml) AndAlso IsWriteAllowed(newFileCBF, force, True, "saved", False) Then
                        fileCBFCDF.PrintToFile(newFileCBF)
                    End If
                End If

                If operation <> PageOperationType.Copy Then

                    ' Generated files are handled before the definition is touched. A False result
                    ' means a prompt was cancelled, and nothing more is done. For Rename this call
                    ' also moves the definition to newFileCBF, which the rename block below relies
                    ' on.
                    If Not PageOperationGeneratedFiles(force, fileCBF, newFileCBF, operation, oldPageName, newPageName) Then
                        Return False
                    End If

                    ' Delete the corresponding Foo.cbf if it exists (since Copy leaves the cbf alone).
                    If File.Exists(fileCBF) Then
                        ' For a Rename whose move succeeded, the definition is no longer at the
                        ' old path, so the existence test above is false and this prompt is
                        ' reached for Delete. Answers follow the same Cancel, No and Yes pattern
                        ' as the layout delete.
                        Select Case DeleteFileConditionallyWithCancel(fileCBF, force, True)
                            Case DialogResult.Cancel
                                Return False
                            Case DialogResult.No
                                Exit Select ' Nothing else happens.
                            Case DialogResult.Yes
                                CacheUtils.RemoveFile(fileCBF)
                        End Select
                    End If
                End If


                'make the new contents
                If operation = PageOperationType.Rename Then
                    ' Rename rewrites the moved definition in two passes. The first works on the
                    ' text, so name references anywhere in it (title, layout, class names) change.
                    ' The second works on the parsed definition and sets the Name, DisplayName and
                    ' Layout attributes. Cancel on the write prompt returns False after the
                    ' generated files and definition have already moved. No jumps to EndOfCBF and
                    ' leaves the moved file with its old contents.
                    Dim fileCBFContents As String = CommonUtils.ReadTextFile(newFileCBF)
                    fileCBFContents = StringContentsReplace(fileCBFContents, oldPageName, newPageName)
                    Dim fileCBFCDF As New ComponentDefinition()
                    fileCBFCDF.FromStrXml(fileCBFContents)
                    SelfNodeReplace(fileCBFCDF, oldPageName, newPageName)
                    Select Case IsWriteAllowedWithCancel(newFileCBF, force, True, "saved")
                        Case DialogResult.Cancel
                            Return False
                        Case DialogResult.No
                            GoTo EndOfCBF
                        Case DialogResult.Yes
                            fileCBFCDF.PrintToFile(newFileCBF)
                    End Select
                End If

            End If

' Sitemap handling for all three operations starts here. siteMapFileExists records whether the
' page had a sitemap before anything below moves or deletes it, and the project-reference step at
' the end relies on that flag.
EndOfCBF:
            Dim siteMapFileExists As Boolean = False

            If File.Exists(previewFileLayoutSiteMap) Then
                siteMapFileExists = True
                If operation = PageOperationType.Rename Then
                    ' Rename the corresponding foo.sitemap file
                    If MoveFileConditionallyWithCancel(previewFileLayoutSiteMap, newFileLayoutSiteMap, force, True) = DialogResult.Cancel Then
                        Return False
                    End If
                    ' Section paths are app-relative, with a ~\ prefix and backslashes. Forward
                    ' slashes become backslashes before the relative path is taken.
                    Dim oldRelativePath As String = "~\" & GetRelativePathFromFullPath(SharedUtils.GetApplicationDirectory, previewFileLayoutSiteMap.Replace("/", "\"))
                    Dim newRelativePath As String = "~\" & GetRelativePathFromFullPath(SharedUtils.GetApplicationDirectory, newFileLayoutSiteMap.Replace("/", "\"))
                    WebConfigSettings.UpdateSiteMapSection(oldRelativePath, newRelativePath)
                    ' Now update the cbf file if required.
                    Try
                        ' If there is no cbf file, then this block will not execute.
                        If newFileCBF IsNot Nothing AndAlso newFileCBF.Trim() <> "" AndAlso File.Exists(newFileCBF) Then
                            ' Renames any sitemap provider named after the old sitemap in the
                            ' definition's layout text, and saves the definition only when
                            ' something changed. Any exception raised in this block is swallowed,
                            ' so a failure here never stops the rename.
                            Dim cdfContents As String = CommonUtils.ReadTextFile(newFileCBF)
                            Dim currentCdfObj As New ComponentDefinition()
                            currentCdfObj.FromStrXml(cdfContents)
                            Dim layoutDefContents As String = currentCdfObj.GetLayoutDefinition()
                            Dim layoutDefChanged As Boolean = False

                            Dim newProviderName As String = ""
                            Dim currentProviderName As String = ""

                            ' Example: for application Shop and sitemap Menu.sitemap, a SharePoint
                            ' project uses ShopMenuElementsProvider and other project
                            ' types use MenuElementsProvider.
                            If (AppInfoSettings.Current.GetAppType() = SharedUtils.ApplicationProjectType.WebApplicationForSharePoint) Then ' SharePoint projects show the app name as a prefix (as MenuTransformCodeGen names the provider) 
                                newProviderName = ApplicationFunctions.GetApplicationName() + Path.GetFileNameWithoutExtension(FileUtils.GetFileName(newFileLayoutSiteMap)) + "ElementsProvider"
                                currentProviderName = ApplicationFunctions.GetApplicationName() + Path.GetFileNameWithoutExtension(FileUtils.GetFileName(previewFileLayoutSiteMap)) + "ElementsProvider"
                            Else ' Web apps do not show the app name as a prefix 
                                newProviderName = Path.GetFileNameWithoutExtension(FileUtils.GetFileName(newFileLayoutSiteMap)) + "ElementsProvider"
                                currentProviderName = Path.GetFileNameWithoutExtension(FileUtils.GetFileName(previewFileLayoutSiteMap)) + "ElementsProvider"
                            End If

                            ' Work happens only when the two provider names differ and the quoted
                            ' old name appears somewhere, matched without regard to case. Example
                            ' for a project type without the application prefix: renaming
                            ' Menu.sitemap to TopMenu.sitemap turns
                            ' SiteMapProvider="MenuElementsProvider" into
                            ' SiteMapProvider="TopMenuElementsProvider".
                            If currentProviderName <> newProviderName AndAlso layoutDefContents.ToLowerInvariant.Contains("""" & currentProviderName.ToLowerInvariant & """") Then
                                Dim sitemapProviderIndex As Integer = 0
                                While sitemapProviderIndex >= 0 AndAlso sitemapProviderIndex < layoutDefContents.Length
                                    ' Searches run on a lower-case copy while cuts are made in the
                                    ' original text, so the indexes line up as long as lowering
                                    ' keeps the length. The loop ends once IndexOf returns -1
                                    ' because no further sitemapprovider follows.
                                    sitemapProviderIndex = layoutDefContents.ToLowerInvariant.IndexOf("sitemapprovider", sitemapProviderIndex)
                                    If sitemapProviderIndex >= 0 Then
                                        Dim currentProviderIndex As Integer = layoutDefContents.ToLowerInvariant.IndexOf("""" & currentProviderName.ToLowerInvariant & """", sitemapProviderIndex)
                                        If currentProviderIndex < 0 Then
                                            Exit While ' Leave all such occurrences of the current provider name intact.
                                        End If
                                        ' Once spaces are removed, the text between the keyword
                                        ' and the quoted name must be just an equals sign.
                                        ' sitemapprovider = "MenuElementsProvider" qualifies;
                                        ' sitemapprovider="Other" Text="MenuElementsProvider" does
                                        ' not, and that quoted name stays as it is.
                                        Dim betweenQuestion As String = layoutDefContents.Substring(sitemapProviderIndex + "sitemapprovider".Length, currentProviderIndex - sitemapProviderIndex - "sitemapprovider".Length)
                                        If betweenQuestion.Replace(" ", "").Trim <> "=" Then
                                            ' This occurance of sitemapprovider was followed by something other than  = so it is probably not going to be used to update the sitemap name.
                                            sitemapProviderIndex = sitemapProviderIndex + ("sitemapprovider".Length - 1)
                                            Continue While ' Leave all such occurrences of the current provider name intact.
                                        End If
                                        ' The cut drops the old name together with its two quote
                                        ' marks, hence the + 2. For the 20-character
                                        ' MenuElementsProvider whose opening quote is at index 40,
                                        ' the kept tail starts at index 62.
                                        Dim beforeProviderName As String = layoutDefContents.Substring(0, currentProviderIndex)
                                        Dim afterProviderName As String = layoutDefContents.Substring(currentProviderIndex + currentProviderName.Length + 2)
                                        layoutDefContents = beforeProviderName & """" & newProviderName & """" & afterProviderName
                                        ' The search resumes inside the quoted new name just
                                        ' inserted, which is past every occurrence already
                                        ' handled. layoutDefChanged records that the definition
                                        ' must be saved.
                                        sitemapProviderIndex = currentProviderIndex + newProviderName.Length
                                        layoutDefChanged = True
                                    End If
                                End While
                            End If
                            If layoutDefChanged Then
                                currentCdfObj.SetLayoutDefinition(layoutDefContents, True)
                                currentCdfObj.PrintToFile(newFileCBF)
                            End If
                        End If
                    Catch ex As Exception
                        ' Do nothing for now.
                    End Try
                    ' Despite its name, this is the old definition's path relative to the
                    ' application folder. It is compared with the DefaultMenuLocation option,
                    ' ignoring case, surrounding spaces and slash direction. On a match, the tree
                    ' view's large default menu is pointed at the new definition. The next test
                    ' does the same for DefaultMobileMenuLocation and the small menu; both options
                    ' are read with the Large size argument.
                    Dim newRelativeLayoutPath As String = GetRelativePathFromFullPath(SharedUtils.GetApplicationDirectory, fileCBF)
                    If newRelativeLayoutPath IsNot Nothing AndAlso newRelativeLayoutPath.ToLowerInvariant.Trim.Replace("/", "\") = AppInfoSettings.Current.GetOptionString("DefaultMenuLocation", Nothing, "", Constants.DeviceSizeEnum.Large).ToLowerInvariant.Trim.Replace("/", "\") Then
                        MainForm.Instance.objTreeView.UpdateDefaultMenu(newFileCBF, False, Constants.DeviceSizeEnum.Large)
                    End If
                    If newRelativeLayoutPath IsNot Nothing AndAlso newRelativeLayoutPath.ToLowerInvariant.Trim.Replace("/", "\") = AppInfoSettings.Current.GetOptionString("DefaultMobileMenuLocation", Nothing, "", Constants.DeviceSizeEnum.Large).ToLowerInvariant.Trim.Replace("/", "\") Then
                        MainForm.Instance.objTreeView.UpdateDefaultMenu(newFileCBF, False, Constants.DeviceSizeEnum.Small)
                    End If
                ElseIf operation = PageOperationType.Delete Then
                    ' Delete the corresponding foo.sitemap file
                    If DeleteFileConditionallyWithCancel(previewFileLayoutSiteMap, force, True) = DialogResult.Cancel Then
                        Return False
                    End If
                    Dim oldRelativePath As String = GetRelativePathFromFullPath(SharedUtils.GetApplicationDirectory, previewFileLayoutSiteMap.Replace("/", "\"))
                    ' Unlike the rename branch, ~\ is added only when the relative path does not
                    ' already start with ~.
                    If Not oldRelativePath.StartsWith("~") Then
                        oldRelativePath = "~\" & oldRelativePath
                    End If
                    WebConfigSettings.RemoveSiteMapSection(oldRelativePath)

                    MainForm.Instance.objTreeView.SetDefaultMenuImage(Constants.DeviceSizeEnum.Large)
                    MainForm.Instance.objTreeView.SetDefaultMenuImage(Constants.DeviceSizeEnum.Small)

                ElseIf operation = PageOperationType.Copy Then
                    ' Copy the corresponding foo.sitemap file
                    Select Case IsWriteAllowedWithCancel(newFileLayoutSiteMap, force, True, "saved")
                        Case DialogResult.Cancel
                            Return False
                        Case DialogResult.No
                            Exit Select ' Nothing else happens
                        Case DialogResult.Yes
                            File.Copy(previewFileLayoutSiteMap, newFileLayoutSiteMap)
                            Dim newRelativePath As String = GetRelativePathFromFullPath(SharedUtils.GetApplicationDirectory, newFileLayoutSiteMap.Replace("/", "\"))
                            WebConfigSettings.UpdateSiteMapSection(newRelativePath, False, newFileCBF)
                    End Select
                End If
            End If

            ' Every project type except WebApplicationForDotNet marks the designer dirty and
            ' requests a full build. Sitemap references in the main project follow the flag saved
            ' earlier: Copy adds the new one, Rename adds the new and removes the old, and Delete
            ' removes the old. Changed projects are then saved.
            Dim appType As SharedUtils.ApplicationProjectType = AppInfoSettings.Current.GetAppType()
            If appType <> SharedUtils.ApplicationProjectType.WebApplicationForDotNet Then
                DesignAndPreviewPage.IsDirty = True
                DesignAndPreviewPage.BuildAll = True

                If siteMapFileExists Then
                    ' sitemap stuff
                    ' Add or Remove the corresponding foo.sitemap file to project object on renaming/copying or deleting the page
                    Dim mainSolutionFile As VS2005SolutionFile = VS2005SolutionFile.Instance("")
                    If Not IsNothing(mainSolutionFile) Then
                        Dim projectFile As VS2005ProjectFile = mainSolutionFile.MainProject
                        If operation = PageOperationType.Copy Then
                            projectFile.AddFileReference(newFileLayoutSiteMap, Nothing)
                        ElseIf operation = PageOperationType.Rename Then
                            projectFile.AddFileReference(newFileLayoutSiteMap, Nothing)
                            projectFile.RemoveFileReference(previewFileLayoutSiteMap, False)
                        ElseIf operation = PageOperationType.Delete Then
                            projectFile.RemoveFileReference(previewFileLayoutSiteMap, False)
                        End If
                        ' In all cases save the changed projects.
                        mainSolutionFile.SaveAllProjectsChanged(Nothing)
                    End If
                    ' end of sitemap stuff
                End If
            End If
            ' True also covers runs where some prompts were answered No and those files were left
            ' unchanged.
            Return True
        End Function

        'makes generated files
        Private Shared Function PageOperationGeneratedFiles(ByVal force As Boolean, ByVal cbfFile As String, ByVal destCbfFile As String, ByVal operation As PageOperationType, ByVal pageName As String, ByVal destPageName As String) As Boolean
            ' Works on the files generated from one page definition. GenerateDirectory and Type
            ' are read from the source definition, and every generated path is built from them,
            ' the application path and the page names passed in by PageOperation. Returns False
            ' only when a prompt is cancelled. For Copy, the only work here is saving project
            ' changes.
            Dim cdfCBF As New ComponentDefinition(cbfFile)
            Dim generateDirectory As String = cdfCBF.GetSelfAttribute("GenerateDirectory", Nothing)
            Dim pageType As String = cdfCBF.GetSelfAttribute("Type", Nothing)
            Dim appPath As String = SharedUtils.GetApplicationPath("", "", "")
            Dim aspExtension As String
            ' Type Page maps to .aspx and Master to .master. Any other value, including a missing
            ' one, maps to .ascx.
            If pageType = "Page" Then
                aspExtension = ".aspx"
            ElseIf pageType = "Master" Then
                aspExtension = ".master"
            Else
                aspExtension = ".ascx"
            End If
            Dim codeExtension As String = CommonUtils.GetCodeFileExtension(ApplicationFunctions.GetApplicationCodeLanguage())
            Dim codeGenDir As String = ""

            ' The project type here comes from the ApplicationType option text, not from the
            ' GetAppType call used in PageOperation. It decides both whether App_Code is inserted
            ' and whether project references are edited.
            Dim appType As String = AppInfoSettings.Current.GetOptionString("ApplicationType", Nothing, "", Constants.DeviceSizeEnum.Large)
            Dim projectTypeNum As SharedUtils.ApplicationProjectType = SharedUtils.GetAppTypeNum(appType)
            ' Only the two class files (.Controls and the I-prefixed file) move under App_Code,
            ' and only for Web Site projects, where the build writes them.
            If projectTypeNum = SharedUtils.ApplicationProjectType.WebSite Then
                codeGenDir = "App_Code\"
            End If


            ' Worked example with application path C:\App, GenerateDirectory Orders, page Edit,
            ' Type Page, code extension vb and a Web Site project: Edit.aspx, Edit.vb and
            ' Edit.aspx.vb go under C:\App\Orders, while Edit.Controls.vb and IEdit.vb go under
            ' C:\App\App_Code\Orders. In other project types those last two also sit under
            ' C:\App\Orders.
            Dim afterFile As String = appPath & "\" & generateDirectory & "\" & pageName & aspExtension
            Dim afterLogic As String = appPath & "\" & generateDirectory & "\" & pageName & "." & codeExtension
            Dim afterLogicASPX As String = appPath & "\" & generateDirectory & "\" & pageName & aspExtension & "." & codeExtension
            Dim afterClassFile As String = appPath & "\" & codeGenDir & generateDirectory & "\" & pageName & ".Controls." & codeExtension
            Dim afterClassNameFile As String = appPath & "\" & codeGenDir & generateDirectory & "\I" & pageName & "." & codeExtension

            'destination
            Dim destsFile As String = ""
            Dim destsFileLogic As String = ""
            Dim destsFileLogicASPX As String = ""
            Dim destsFileClassFile As String = ""
            Dim destsFileClassNameFile As String = ""
            ' Destination paths are filled in only for Rename, using the same layout with
            ' destPageName. For Delete they stay empty, and the empty destsFile passed to
            ' PageOperationWebConfig produces no new URL.
            If operation = PageOperationType.Rename AndAlso Not IsNothing(cbfFile) Then
                Dim cdfCBFDest As New ComponentDefinition(cbfFile)
                destsFile = appPath & "\" & generateDirectory & "\" & destPageName & aspExtension
                destsFileLogic = appPath & "\" & generateDirectory & "\" & destPageName & "." & codeExtension
                destsFileLogicASPX = appPath & "\" & generateDirectory & "\" & destPageName & aspExtension & "." & codeExtension
                destsFileClassFile = appPath & "\" & codeGenDir & generateDirectory & "\" & destPageName & ".Controls." & codeExtension
                destsFileClassNameFile = appPath & "\" & codeGenDir & generateDirectory & "\I" & destPageName & "." & codeExtension
            End If

            Dim sMainSolutionFile As VS2005SolutionFile = Nothing
            ' Project file references are edited only for web sites and SharePoint projects. For
            ' other types the files change on disk only.
            If projectTypeNum = SharedUtils.ApplicationProjectType.WebSite OrElse projectTypeNum = SharedUtils.ApplicationProjectType.WebApplicationForSharePoint Then
                sMainSolutionFile = VS2005SolutionFile.Instance("")
            End If

            'make changes to project file
            If operation = PageOperationType.Copy Then
                'Nothing to do here

            ElseIf operation = PageOperationType.Delete Then
                ' Give a prompt if any of the files involved are modified but not under source code management.
                Dim fileList As New List(Of String)
                ' Without force, each of the five generated paths is checked, and those that may
                ' not be written are gathered into one combined warning. Only Cancel in that
                ' dialog aborts, before any file is deleted; any other answer goes ahead.
                If Not force Then
                    If (Not IsWriteAllowed(afterFile, False, False, "saved", False)) Then
                        fileList.Add(afterFile)
                    End If
                    If (Not IsWriteAllowed(afterLogic, False, False, "saved", False)) Then
                        fileList.Add(afterLogic)
                    End If
                    If (Not IsWriteAllowed(afterLogicASPX, False, False, "saved", False)) Then
                        fileList.Add(afterLogicASPX)
                    End If
                    If (Not IsWriteAllowed(afterClassFile, False, False, "saved", False)) Then
                        fileList.Add(afterClassFile)
                    End If
                    If (Not IsWriteAllowed(afterClassNameFile, False, False, "saved", False)) Then
                        fileList.Add(afterClassNameFile)
                    End If
                    If fileList IsNot Nothing AndAlso fileList.Count > 0 Then
                        EliminateDuplicatesAndSort(fileList)
                        Dim readOnlyWarningFragments As String() = GetTextForReadOnlyWarningMultipleFilesOverwriteOption("modify")
                        ' The dialog shows Overwrite and Cancel, with an empty middle label, and
                        ' lists the paths after duplicates are removed and the list is sorted.
                        Dim dr As DialogResult = (New OverwriteMessageBox(readOnlyWarningFragments(0), readOnlyWarningFragments(1), fileList, "Save Changes?", New ButtonsForOverwriteMessageBox(New String() {"Overwrite", "", "Cancel"}))).ShowDialog
                        If dr = DialogResult.Cancel Then
                            Return False
                        End If
                    End If
                End If
                'Now make the actual changes
                IsWriteAllowed(afterFile, True, False, "saved", False)
                ' These checks with force set run for every path, whether or not the dialog was
                ' shown, and their results are not used.
                IsWriteAllowed(afterLogic, True, False, "saved", False)
                IsWriteAllowed(afterLogicASPX, True, False, "saved", False)
                IsWriteAllowed(afterClassFile, True, False, "saved", False)
                IsWriteAllowed(afterClassNameFile, True, False, "saved", False)
                'delete previous file
                If (File.Exists(afterFile)) Then
                    ' Each generated file that is present is deleted. Where the solution was
                    ' loaded, its reference is also removed from whichever project holds it.
                    ' Absent files are skipped without notice.
                    File.Delete(afterFile)

                    ' Delete file reference as well.
                    If Not IsNothing(sMainSolutionFile) Then
                        Dim projectContainingfile As VS2005ProjectFile = sMainSolutionFile.GetProjectContaining(afterFile)
                        If Not IsNothing(projectContainingfile) Then
                            projectContainingfile.RemoveFileReference(afterFile, False)
                        End If
                    End If
                End If
                If (File.Exists(afterLogic)) Then
                    File.Delete(afterLogic)

                    ' Delete file reference as well.
                    If Not IsNothing(sMainSolutionFile) Then
                        Dim projectContainingfile As VS2005ProjectFile = sMainSolutionFile.GetProjectContaining(afterLogic)
                        If Not IsNothing(projectContainingfile) Then
                            projectContainingfile.RemoveFileReference(afterLogic, False)
                        End If
                    End If
                End If
                If (File.Exists(afterLogicASPX)) Then
                    File.Delete(afterLogicASPX)

                    ' Delete file reference as well.
                    If Not IsNothing(sMainSolutionFile) Then
                        Dim projectContainingfile As VS2005ProjectFile = sMainSolutionFile.GetProjectContaining(afterLogicASPX)
                        If Not IsNothing(projectContainingfile) Then
                            projectContainingfile.RemoveFileReference(afterLogicASPX, False)
                        End If
                    End If

                End If
                If (File.Exists(afterClassFile)) Then
                    File.Delete(afterClassFile)

                    ' Delete file reference as well.
                    If Not IsNothing(sMainSolutionFile) Then
                        Dim projectContainingfile As VS2005ProjectFile = sMainSolutionFile.GetProjectContaining(afterClassFile)
                        If Not IsNothing(projectContainingfile) Then
                            projectContainingfile.RemoveFileReference(afterClassFile, False)
                        End If
                    End If
                End If
                If (File.Exists(afterClassNameFile)) Then
                    File.Delete(afterClassNameFile)

                    ' Delete file reference as well.
                    If Not IsNothing(sMainSolutionFile) Then
                        Dim projectContainingfile As VS2005ProjectFile = sMainSolutionFile.GetProjectContaining(afterClassNameFile)
                        If Not IsNothing(projectContainingfile) Then
                            projectContainingfile.RemoveFileReference(afterClassNameFile, False)
                        End If
                    End If
                End If

            ElseIf operation = PageOperationType.Rename Then
                ' Give a prompt if any of the files involved are modified but not under source code management.
                Dim fileList As New List(Of String)
                ' Rename checks twelve paths: old and new for each of the five generated files,
                ' plus both definitions. Those that may not be written are gathered into one
                ' dialog, and Cancel aborts before anything moves.
                If Not force Then
                    If (Not IsWriteAllowed(afterFile, False, False, "saved", False)) Then
                        fileList.Add(afterFile)
                    End If
                    If (Not IsWriteAllowed(destsFile, False, False, "saved", False)) Then
                        fileList.Add(destsFile)
                    End If
                    If (Not IsWriteAllowed(afterLogic, False, False, "saved", False)) Then
                        fileList.Add(afterLogic)
                    End If
                    If (Not IsWriteAllowed(destsFileLogic, False, False, "saved", False)) Then
                        fileList.Add(destsFileLogic)
                    End If
                    If (Not IsWriteAllowed(afterLogicASPX, False, False, "saved", False)) Then
                        fileList.Add(afterLogicASPX)
                    End If
                    If (Not IsWriteAllowed(destsFileLogicASPX, False, False, "saved", False)) Then
                        fileList.Add(destsFileLogicASPX)
                    End If
                    If (Not IsWriteAllowed(afterClassFile, False, False, "saved", False)) Then
                        fileList.Add(afterClassFile)
                    End If
                    If (Not IsWriteAllowed(destsFileClassFile, False, False, "saved", False)) Then
                        fileList.Add(destsFileClassFile)
                    End If
                    If (Not IsWriteAllowed(afterClassNameFile, False, False, "saved", False)) Then
                        fileList.Add(afterClassNameFile)
                    End If
                    If (Not IsWriteAllowed(destsFileClassNameFile, False, False, "saved", False)) Then
                        fileList.Add(destsFileClassNameFile)
                    End If
                    If (Not IsWriteAllowed(cbfFile, False, False, "saved", False)) Then
                        fileList.Add(cbfFile)
                    End If
                    If (Not IsWriteAllowed(destCbfFile, False, False, "saved", False)) Then
                        fileList.Add(destCbfFile)
                    End If
                    If fileList IsNot Nothing AndAlso fileList.Count > 0 Then
                        EliminateDuplicatesAndSort(fileList)
                        Dim readOnlyWarningFragments As String() = GetTextForReadOnlyWarningMultipleFilesOverwriteOption("modify")
                        Dim dr As DialogResult = (New OverwriteMessageBox(readOnlyWarningFragments(0), readOnlyWarningFragments(1), fileList, "Save Changes?", New ButtonsForOverwriteMessageBox(New String() {"Overwrite", "", "Cancel"}))).ShowDialog
                        If dr = DialogResult.Cancel Then
                            Return False
                        End If
                    End If
                End If
                'Now make the actual changes
                IsWriteAllowed(afterFile, True, False, "saved", False)
                IsWriteAllowed(destsFile, True, False, "saved", False)
                IsWriteAllowed(afterLogic, True, False, "saved", False)
                IsWriteAllowed(destsFileLogic, True, False, "saved", False)
                IsWriteAllowed(afterLogicASPX, True, False, "saved", False)
                IsWriteAllowed(destsFileLogicASPX, True, False, "saved", False)
                IsWriteAllowed(afterClassFile, True, False, "saved", False)
                IsWriteAllowed(destsFileClassFile, True, False, "saved", False)
                IsWriteAllowed(afterClassNameFile, True, False, "saved", False)
                IsWriteAllowed(destsFileClassNameFile, True, False, "saved", False)
                IsWriteAllowed(cbfFile, True, False, "saved", False)
                IsWriteAllowed(destCbfFile, True, False, "saved", False)
                ' The definition moves first, without a File.Exists test, because the caller gets
                ' here only when the old definition exists. File.Move throws if destCbfFile
                ' already exists. Because of this move, PageOperation later reads the definition
                ' from destCbfFile.
                File.Move(cbfFile, destCbfFile)
                If (File.Exists(afterFile)) Then
                    ' Each generated file that is present is moved, its text is rewritten for the
                    ' new name, and its project reference is swapped. The project is looked up by
                    ' the old path before that path's reference is removed.
                    File.Move(afterFile, destsFile)
                    'make string changes
                    FileContentsStringReplace(destsFile, pageName, destPageName)

                    ' Update file references
                    If Not IsNothing(sMainSolutionFile) Then
                        Dim projectContainingfile As VS2005ProjectFile = sMainSolutionFile.GetProjectContaining(afterFile)
                        If Not IsNothing(projectContainingfile) Then
                            projectContainingfile.RemoveFileReference(afterFile, False)
                            projectContainingfile.AddFileReference(destsFile, Nothing)
                        End If
                    End If
                End If
                If (File.Exists(afterLogic)) Then
                    File.Move(afterLogic, destsFileLogic)
                    'make string changes
                    FileContentsStringReplace(destsFileLogic, pageName, destPageName)

                    ' Update file references
                    If Not IsNothing(sMainSolutionFile) Then
                        Dim projectContainingfile As VS2005ProjectFile = sMainSolutionFile.GetProjectContaining(afterLogic)
                        If Not IsNothing(projectContainingfile) Then
                            projectContainingfile.RemoveFileReference(afterLogic, False)
                            projectContainingfile.AddFileReference(destsFileLogic, Nothing)
                        End If
                    End If
                End If
                If (File.Exists(afterLogicASPX)) Then
                    File.Move(afterLogicASPX, destsFileLogicASPX)
                    'make string changes
                    FileContentsStringReplace(destsFileLogicASPX, pageName, destPageName)

                    ' Update file references
                    If Not IsNothing(sMainSolutionFile) Then
                        Dim projectContainingfile As VS2005ProjectFile = sMainSolutionFile.GetProjectContaining(afterLogicASPX)
                        If Not IsNothing(projectContainingfile) Then
                            projectContainingfile.RemoveFileReference(afterLogicASPX, False)
                            projectContainingfile.AddFileReference(destsFileLogicASPX, Nothing)
                        End If
                    End If
                End If
                If (File.Exists(afterClassFile)) Then
                    File.Move(afterClassFile, destsFileClassFile)
                    'make string changes
                    FileContentsStringReplace(destsFileClassFile, pageName, destPageName)

                    ' Update file references
                    If Not IsNothing(sMainSolutionFile) Then
                        Dim projectContainingfile As VS2005ProjectFile = sMainSolutionFile.GetProjectContaining(afterClassFile)
                        If Not IsNothing(projectContainingfile) Then
                            projectContainingfile.RemoveFileReference(afterClassFile, False)
                            projectContainingfile.AddFileReference(destsFileClassFile, Nothing)
                        End If
                    End If
                End If
                If (File.Exists(afterClassNameFile)) Then
                    File.Move(afterClassNameFile, destsFileClassNameFile)
                    'make string changes
                    FileContentsStringReplace(destsFileClassNameFile, pageName, destPageName)

                    ' Update file references
                    If Not IsNothing(sMainSolutionFile) Then
                        Dim projectContainingfile As VS2005ProjectFile = sMainSolutionFile.GetProjectContaining(afterClassNameFile)
                        If Not IsNothing(projectContainingfile) Then
                            projectContainingfile.RemoveFileReference(afterClassNameFile, False)
                            projectContainingfile.AddFileReference(destsFileClassNameFile, Nothing)
                        End If
                    End If
                End If

                ' changes to *.report file on Rename.
                ' Renames all *.report files named like the layout file - for multiple reports per form.
                Dim srcFullPath As String = appPath & "\" & generateDirectory
                ' Report files named after the page are renamed too, keeping any middle part. With
                ' pageName Edit and destPageName EditOrder, Edit.Summary.report becomes
                ' EditOrder.Summary.report, while EditSummary.report is skipped because the name
                ' must be followed by a dot. These moves always prompt (force False), and only
                ' Cancel aborts.
                Dim allReportFiles As String() = Directory.GetFiles(srcFullPath)
                For Each reportFile As String In allReportFiles
                    ' convert full path to relative
                    Dim relativePath As String = reportFile.Substring(srcFullPath.Length + 1)

                    If relativePath.StartsWith(pageName & ".") And relativePath.EndsWith(".report") Then
                        Dim suffixOfFile As String = relativePath.Substring(pageName.Length)
                        Dim newReportFile As String = appPath & "\" & generateDirectory & "\" & destPageName & suffixOfFile
                        Select Case MoveFileConditionallyWithCancel(reportFile, newReportFile, False, True)
                            Case DialogResult.Abort, DialogResult.Retry, DialogResult.Ignore, DialogResult.Yes, DialogResult.No
                                Exit Select
                            Case DialogResult.Cancel
                                Return False
                        End Select

                    End If
                Next

                ' changes to *.word file on Rename.
                ' Renames all *.word files named like the layout file - for multiple reports per form.
                allReportFiles = Directory.GetFiles(srcFullPath)
                ' Same rule for .word files. The folder is listed again so the listing reflects
                ' the report moves above.
                For Each reportFile As String In allReportFiles
                    ' convert full path to relative
                    Dim relativePath As String = reportFile.Substring(srcFullPath.Length + 1)

                    If relativePath.StartsWith(pageName & ".") And relativePath.EndsWith(".word") Then
                        Dim suffixOfFile As String = relativePath.Substring(pageName.Length)
                        Dim newWordFile As String = appPath & "\" & generateDirectory & "\" & destPageName & suffixOfFile
                        Select Case MoveFileConditionallyWithCancel(reportFile, newWordFile, False, True)
                            Case DialogResult.Abort, DialogResult.Retry, DialogResult.Ignore, DialogResult.Yes, DialogResult.No
                                Exit Select
                            Case DialogResult.Cancel
                                Return False
                        End Select
                    End If
                Next

            End If

            'commit the file references if changed
            If Not IsNothing(sMainSolutionFile) Then
                ' Project reference edits from either branch are saved once, here.
                sMainSolutionFile.SaveAllProjectsChanged(Nothing)
            End If

            ' Settings are checked only for Delete and Rename, and only when the generated file is
            ' an .aspx page. User controls and master pages skip this step.
            If (operation = PageOperationType.Delete Or operation = PageOperationType.Rename) AndAlso afterFile.EndsWith(".aspx") Then
                ' Check if this file was referenced in the web.config file (for error or start pages).
                PageOperationWebConfig(afterFile, destsFile, operation)
            End If

            Return True
        End Function

        ' Check if this file was referenced in the web.config file (for error or start pages).
        Private Shared Sub PageOperationWebConfig(ByVal fileName As String, ByVal newFileName As String, ByVal operation As PageOperationType)
            ' Matches the page against the application's special-page settings for both device
            ' sizes. The URL is built from the file's immediate folder name and its file name, so
            ' C:\App\Orders\Edit.aspx gives the arguments Orders and Edit.aspx. A Delete passes an
            ' empty new name, which leaves newPathForUrl empty.
            Dim fi As New FileInfo(fileName)
            Dim newFi As FileInfo = Nothing
            If Not IsNothing(newFileName) AndAlso newFileName <> "" Then
                newFi = New FileInfo(newFileName)
            End If
            Dim currentPathForUrl As String = CommonUtils.GetApplicationPathURL(fi.Directory.Name, fi.Name)
            Dim newPathForUrl As String = ""
            If Not IsNothing(newFi) Then
                newPathForUrl = CommonUtils.GetApplicationPathURL(newFi.Directory.Name, newFi.Name)
            End If

            Dim configChangeNeeded As Boolean = False
            ' The start page is never left empty: a Rename points it at the new page, and a Delete
            ' falls back to Shared/Default.aspx.
            If currentPathForUrl = ApplicationFunctions.GetStartPage(Constants.DeviceSizeEnum.Large) Then
                If (operation = PageOperationType.Rename) Then
                    ApplicationFunctions.SetStartPage(Constants.DeviceSizeEnum.Large, newPathForUrl)
                Else
                    ApplicationFunctions.SetStartPage(Constants.DeviceSizeEnum.Large, "Shared/Default.aspx")
                End If
            End If

            ' A matching error page is first cleared, which returns the application to its default
            ' handling, and is then set to the new URL only on Rename. The pages below follow the
            ' same pattern.
            Dim strErrorPage As String = ApplicationFunctions.GetErrorPage(Constants.DeviceSizeEnum.Large)
            If Not IsNothing(strErrorPage) AndAlso strErrorPage = currentPathForUrl Then
                ApplicationFunctions.SetErrorPage(Constants.DeviceSizeEnum.Large, "") ' This will run the default Galvavik error handling.
                If (operation = PageOperationType.Rename) Then ' reset the page if it is a rename operation, keep the default handling for a delete.
                    ApplicationFunctions.SetErrorPage(Constants.DeviceSizeEnum.Large, newPathForUrl)
                End If
                configChangeNeeded = True
            End If

            Dim strForbiddenPage As String = ApplicationFunctions.GetForbiddenPage(Constants.DeviceSizeEnum.Large)
            If Not IsNothing(strForbiddenPage) AndAlso strForbiddenPage = currentPathForUrl Then
                ApplicationFunctions.SetForbiddenPage(Constants.DeviceSizeEnum.Large, "")  ' This will run the default Galvavik error handling.
                If (operation = PageOperationType.Rename) Then ' reset the page if it is a rename operation, keep the default handling for a delete.
                    ApplicationFunctions.SetForbiddenPage(Constants.DeviceSizeEnum.Large, newPathForUrl)
                End If
                configChangeNeeded = True
            End If

            Dim strSignInPage As String = ApplicationFunctions.GetSignInPage(Constants.DeviceSizeEnum.Large)
            If Not IsNothing(strSignInPage) AndAlso strSignInPage = currentPathForUrl Then
                ApplicationFunctions.SetSignInPage(Constants.DeviceSizeEnum.Large, "")
                If (operation = PageOperationType.Rename) Then ' reset the page if it is a rename operation, keep the default handling for a delete.
                    ApplicationFunctions.SetSignInPage(Constants.DeviceSizeEnum.Large, newPathForUrl)
                End If
                configChangeNeeded = True
            End If

            Dim strForgotUserPage As String = ApplicationFunctions.GetForgotUserPage(Constants.DeviceSizeEnum.Large)
            If Not IsNothing(strForgotUserPage) AndAlso strForgotUserPage = currentPathForUrl Then
                ApplicationFunctions.SetForgotUserPage(Constants.DeviceSizeEnum.Large, "")
                If (operation = PageOperationType.Rename) Then ' reset the page if it is a rename operation, keep the default handling for a delete.
                    ApplicationFunctions.SetForgotUserPage(Constants.DeviceSizeEnum.Large, newPathForUrl)
                End If
                configChangeNeeded = True
            End If

            ' The send-user-info page is checked here for the large size only. The small-size
            ' block below covers the start, error, forbidden, sign-in, forgot-user and signed-out
            ' pages.
            Dim strSendUserInfoPage As String = ApplicationFunctions.GetSendUserInfoPage(Constants.DeviceSizeEnum.Large)
            If Not IsNothing(strSendUserInfoPage) AndAlso strSendUserInfoPage = currentPathForUrl Then
                ApplicationFunctions.SetSendUserInfoPage(Constants.DeviceSizeEnum.Large, "")
                If (operation = PageOperationType.Rename) Then ' reset the page if it is a rename operation, keep the default handling for a delete.
                    ApplicationFunctions.SetSendUserInfoPage(Constants.DeviceSizeEnum.Large, newPathForUrl)
                End If
                configChangeNeeded = True
            End If

            Dim strSignedOutPage As String = ApplicationFunctions.GetSignedOutPage(Constants.DeviceSizeEnum.Large)
            If Not IsNothing(strSignedOutPage) AndAlso strSignedOutPage = currentPathForUrl Then
                ApplicationFunctions.SetSignedOutPage(Constants.DeviceSizeEnum.Large, "")
                If (operation = PageOperationType.Rename) Then ' reset the page if it is a rename operation, keep the default handling for a delete.
                    ApplicationFunctions.SetSignedOutPage(Constants.DeviceSizeEnum.Large, newPathForUrl)
                End If
                configChangeNeeded = True
            End If

            ' Same checks for the small device size, again falling back to Shared/Default.aspx as
            ' the start page on Delete.
            If currentPathForUrl = ApplicationFunctions.GetStartPage(Constants.DeviceSizeEnum.Small) Then
                If (operation = PageOperationType.Rename) Then
                    ApplicationFunctions.SetStartPage(Constants.DeviceSizeEnum.Small, newPathForUrl)
                Else
                    ApplicationFunctions.SetStartPage(Constants.DeviceSizeEnum.Small, "Shared/Default.aspx")
                End If
            End If

            strErrorPage = ApplicationFunctions.GetErrorPage(Constants.DeviceSizeEnum.Small)
            If Not IsNothing(strErrorPage) AndAlso strErrorPage = currentPathForUrl Then
                ApplicationFunctions.SetErrorPage(Constants.DeviceSizeEnum.Small, "") ' This will run the Mobile default Galvavik error handling.
                If (operation = PageOperationType.Rename) Then ' reset the page if it is a rename operation, keep the default handling for a delete.
                    ApplicationFunctions.SetErrorPage(Constants.DeviceSizeEnum.Small, newPathForUrl)
                End If
                configChangeNeeded = True
            End If

            strForbiddenPage = ApplicationFunctions.GetForbiddenPage(Constants.DeviceSizeEnum.Small)
            If Not IsNothing(strForbiddenPage) AndAlso strForbiddenPage = currentPathForUrl Then
                ApplicationFunctions.SetForbiddenPage(Constants.DeviceSizeEnum.Small, "")  ' This will run the Mobile default Galvavik error handling.
                If (operation = PageOperationType.Rename) Then ' reset the page if it is a rename operation, keep the default handling for a delete.
                    ApplicationFunctions.SetForbiddenPage(Constants.DeviceSizeEnum.Small, newPathForUrl)
                End If
                configChangeNeeded = True
            End If

            strSignInPage = ApplicationFunctions.GetSignInPage(Constants.DeviceSizeEnum.Small)
            If Not IsNothing(strSignInPage) AndAlso strSignInPage = currentPathForUrl Then
                ApplicationFunctions.SetSignInPage(Constants.DeviceSizeEnum.Small, "")
                If (operation = PageOperationType.Rename) Then ' reset the page if it is a rename operation, keep the default handling for a delete.
                    ApplicationFunctions.SetSignInPage(Constants.DeviceSizeEnum.Small, newPathForUrl)
                End If
                configChangeNeeded = True
            End If

            strForgotUserPage = ApplicationFunctions.GetForgotUserPage(Constants.DeviceSizeEnum.Small)
            If Not IsNothing(strForgotUserPage) AndAlso strForgotUserPage = currentPathForUrl Then
                ApplicationFunctions.SetForgotUserPage(Constants.DeviceSizeEnum.Small, "")
                If (operation = PageOperationType.Rename) Then ' reset the page if it is a rename operation, keep the default handling for a delete.
                    ApplicationFunctions.SetForgotUserPage(Constants.DeviceSizeEnum.Small, newPathForUrl)
                End If
                configChangeNeeded = True
            End If

            strSignedOutPage = ApplicationFunctions.GetSignedOutPage(Constants.DeviceSizeEnum.Small)
            If Not IsNothing(strSignedOutPage) AndAlso strSignedOutPage = currentPathForUrl Then
                ApplicationFunctions.SetSignedOutPage(Constants.DeviceSizeEnum.Small, "")
                If (operation = PageOperationType.Rename) Then ' reset the page if it is a rename operation, keep the default handling for a delete.
                    ApplicationFunctions.SetSignedOutPage(Constants.DeviceSizeEnum.Small, newPathForUrl)
                End If
                configChangeNeeded = True
            End If

        End Sub

        'changes the strings in the file with checks
        Private Shared Sub FileContentsStringReplace(ByVal fileName As String, ByVal oldString As String, ByVal newString As String)
            'read the contents of the file
            Dim fileContents As String = CommonUtils.ReadTextFile(fileName)

            ' Rewrites a moved generated file for the new page name in three kinds: the .aspx file
            ' name, the .ascx file name and the class name. Class names use underscores where the
            ' page name has hyphens, so Order-Edit becomes Order_Edit for that kind.
            Dim newFileContents As String = fileContents

            'aspx
            Dim oldStringAspx As String = oldString & ".aspx"
            Dim newStringAspx As String = newString & ".aspx"
            Dim tempStringAspx As String = "<Aspx Filename PlaceHolder>"
            'ascx
            Dim oldStringAscx As String = oldString & ".ascx"
            Dim newStringAscx As String = newString & ".ascx"
            Dim tempStringAscx As String = "<Ascx Filename PlaceHolder>"
            'normal
            Dim oldStringClass As String = oldString.Replace("-", "_")
            Dim newStringClass As String = newString.Replace("-", "_")
            ' Each kind is first swapped for its placeholder and only then for the new text, so no
            ' pass can match text an earlier pass wrote. For instance, the class pass for Edit no
            ' longer sees the "Edit. inside a quoted "Edit.aspx", because by then that text reads
            ' as the aspx placeholder.
            Dim tempStringClass As String = "<Class Name PlaceHolder>"

            'make changes
            newFileContents = StringContentsReplace(newFileContents, oldStringAspx, tempStringAspx)
            newFileContents = StringContentsReplace(newFileContents, oldStringAscx, tempStringAscx)
            newFileContents = StringContentsReplace(newFileContents, oldStringClass, tempStringClass)
            newFileContents = StringContentsReplace(newFileContents, tempStringAspx, newStringAspx)
            newFileContents = StringContentsReplace(newFileContents, tempStringAscx, newStringAscx)
            newFileContents = StringContentsReplace(newFileContents, tempStringClass, newStringClass)

            'write new contents to the file with checks
            If String.CompareOrdinal(newFileContents, fileContents) <> 0 Then
                SharedUtils.WriteTextFile(fileName, newFileContents, False, True, "UTF8")
            End If

        End Sub

        'changes the strings in the file contents
        Friend Shared Function StringContentsReplace(ByVal fileContents As String, ByVal oldString As String, ByVal newString As String) As String
            ' Exact-text replacements cover the Self Name element (on one line, or split by CRLF
            ' with four spaces of indent), a Layout value ending in .html or .xml, DisplayName,
            ' and title in three letter cases. The same markup is then replaced in escaped form
            ' (&lt; and &gt;). Other spacing or casing is not matched. With Edit to EditOrder,
            ' <title>Edit</title> becomes <title>EditOrder</title>.
            Dim oldStringClass As String = oldString
            Dim newStringClass As String = newString
            Dim oldStringInterface As String = "I" & oldStringClass
            Dim newStringInterface As String = "I" & newStringClass

            fileContents = fileContents.Replace("<Self>" & vbCrLf & "    <Name>" & oldString & "</Name>", "<Self>" & vbCrLf & "    <Name>" & newString & "</Name>")
            fileContents = fileContents.Replace("<Self><Name>" & oldString & "</Name>", "<Self><Name>" & newString & "</Name>")
            fileContents = fileContents.Replace(oldString & ".html</Layout>", newString & ".html</Layout>")
            fileContents = fileContents.Replace(oldString & ".xml</Layout>", newString & ".xml</Layout>")
            fileContents = fileContents.Replace("<DisplayName>" & oldString & "</DisplayName>", "<DisplayName>" & newString & "</DisplayName>")
            fileContents = fileContents.Replace("<title>" & oldString & "</title>", "<title>" & newString & "</title>")
            fileContents = fileContents.Replace("<Title>" & oldString & "</Title>", "<Title>" & newString & "</Title>")
            fileContents = fileContents.Replace("<TITLE>" & oldString & "</TITLE>", "<TITLE>" & newString & "</TITLE>")

            fileContents = fileContents.Replace("&lt;Self&gt;" & vbCrLf & "    &lt;Name&gt;" & oldString & "&lt;/Name&gt;", "&lt;Self&gt;" & vbCrLf & "    &lt;Name&gt;" & newString & "&lt;/Name&gt;")
            fileContents = fileContents.Replace("&lt;Self&gt;&lt;Name&gt;" & oldString & "&lt;/Name&gt;", "&lt;Self&gt;&lt;Name&gt;" & newString & "&lt;/Name&gt;")
            fileContents = fileContents.Replace(oldString & ".html&lt;/Layout&gt;", newString & ".html&lt;/Layout&gt;")
            fileContents = fileContents.Replace("&lt;DisplayName&gt;" & oldString & "&lt;/DisplayName&gt;", "&lt;DisplayName&gt;" & newString & "&lt;/DisplayName&gt;")
            fileContents = fileContents.Replace("&lt;title&gt;" & oldString & "&lt;/title&gt;", "&lt;title&gt;" & newString & "&lt;/title&gt;")
            fileContents = fileContents.Replace("&lt;Title&gt;" & oldString & "&lt;/Title&gt;", "&lt;Title&gt;" & newString & "&lt;/Title&gt;")
            fileContents = fileContents.Replace("&lt;TITLE&gt;" & oldString & "&lt;/TITLE&gt;", "&lt;TITLE&gt;" & newString & "&lt;/TITLE&gt;")

            ' Code references are then renamed for the class, the I-prefixed interface and the
            ' Base-prefixed class (for example Edit, IEdit and BaseEdit), each only where
            ' ReplaceSourceFileClass finds an accepted character on both sides.
            fileContents = ReplaceSourceFileClass(fileContents, oldStringClass, newStringClass)
            fileContents = ReplaceSourceFileClass(fileContents, oldStringInterface, newStringInterface)
            fileContents = ReplaceSourceFileClass(fileContents, "Base" & oldStringClass, "Base" & newStringClass)

            Return fileContents

        End Function

        ' Rename the self node in component definition.
        Friend Shared Function SelfNodeReplace(ByVal cbfContents As ComponentDefinition, ByVal oldString As String, ByVal newString As String) As ComponentDefinition
            Dim oldStringClass As String = oldString
            Dim newStringClass As String = newString
            Dim oldStringInterface As String = "I" & oldStringClass
            Dim newStringInterface As String = "I" & newStringClass

            ' Name and DisplayName are set to the new name outright. Layout is changed only when
            ' it already exists, and only in its file-name part, so a folder that contains the old
            ' name keeps it: Orders/Edit/Edit.html with Edit to EditOrder gives
            ' Orders/Edit/EditOrder.html. The object passed in is changed in place and also
            ' returned.
            cbfContents.CreateOrUpdateSelfAttribute("Name", newString)
            If cbfContents.IsSelfAttributeExisting("Layout") Then
                Dim layout As String = cbfContents.GetSelfAttribute("Layout", Nothing)
                Dim lastBackSlash As Integer = -1
                ' A forward slash is used first; a backslash is used only when no forward slash
                ' appears past index 0. A separator at index 0 counts as none, and in that case
                ' every occurrence of the old name in the whole value is replaced.
                If layout.LastIndexOf("/") > 0 Then
                    lastBackSlash = layout.LastIndexOf("/")
                ElseIf layout.LastIndexOf("\") > 0 Then
                    lastBackSlash = layout.LastIndexOf("\")
                End If
                If lastBackSlash < 0 Then
                    layout = layout.Replace(oldString, newString)
                Else
                    Dim fileName As String = layout.Substring(lastBackSlash + 1)
                    fileName = fileName.Replace(oldString, newString)
                    layout = layout.Substring(0, lastBackSlash + 1) + fileName
                End If
                cbfContents.CreateOrUpdateSelfAttribute("Layout", layout)
            End If

            cbfContents.CreateOrUpdateSelfAttribute("DisplayName", newString)

            Return cbfContents
        End Function

        ''' <summary>
        ''' The name is replaced only when a listed character sits directly before it ('.', '"' or a
        ''' space) and another directly after it. A longer identifier such as EditHelper is
        ''' therefore left alone when the name is Edit. Line ends match as the host writes them.
        ''' </summary>
        Private Shared Function ReplaceSourceFileClass(ByVal fileContents As String, ByVal oldStringClass As String, ByVal newStringClass As String) As String

            ' The accepted characters after the name depend on the one before it. After a dot:
            ' space, dot, ), comma, quote or a line end. After a quote: space, dot, quote or a
            ' line end. After a space: space, dot, (, : or a line end. So .Edit) and " Edit("
            ' change, while (Edit) and /Edit.aspx do not, because ( and / are not accepted in
            ' front.
            fileContents = fileContents.Replace("." & oldStringClass & " ", "." & newStringClass & " ")
            fileContents = fileContents.Replace("." & oldStringClass & ".", "." & newStringClass & ".")
            fileContents = fileContents.Replace("." & oldStringClass & ")", "." & newStringClass & ")")
            fileContents = fileContents.Replace("." & oldStringClass & ",", "." & newStringClass & ",")
            fileContents = fileContents.Replace("." & oldStringClass & """", "." & newStringClass & """")
            fileContents = fileContents.Replace("." & oldStringClass & Environment.NewLine, "." & newStringClass & Environment.NewLine)

            fileContents = fileContents.Replace("""" & oldStringClass & " ", """" & newStringClass & " ")
            fileContents = fileContents.Replace("""" & oldStringClass & ".", """" & newStringClass & ".")
            fileContents = fileContents.Replace("""" & oldStringClass & """", """" & newStringClass & """")
            fileContents = fileContents.Replace("""" & oldStringClass & Environment.NewLine, """" & newStringClass & Environment.NewLine)

            fileContents = fileContents.Replace(" " & oldStringClass & " ", " " & newStringClass & " ")
            fileContents = fileContents.Replace(" " & oldStringClass & ".", " " & newStringClass & ".")
            fileContents = fileContents.Replace(" " & oldStringClass & "(", " " & newStringClass & "(")
            fileContents = fileContents.Replace(" " & oldStringClass & ":", " " & newStringClass & ":")
            fileContents = fileContents.Replace(" " & oldStringClass & Environment.NewLine, " " & newStringClass & Environment.NewLine)

            Return fileContents
        End Function

        Friend Shared Function RenameFileToOld(ByVal fileName As String) As String
            ' Moves a file aside to the first free backup name: web.config becomes web.config.old,
            ' or web.config1.old if that exists, and so on, with the number placed after the full
            ' name, extension included. A move that throws is ignored and the next number is
            ' tried. After the last attempt, an error is logged and Nothing is returned, leaving
            ' the file where it was.
            Dim i As Integer = 0
            Do
                Dim oldFileName As String
                If (i = 0) Then
                    oldFileName = fileName & ".old"
                Else
                    oldFileName = fileName & i.ToString() & ".old"
                End If
                Try
                    If Not File.Exists(oldFileName) Then
                        File.Move(fileName, oldFileName)
                        Return oldFileName
                    End If
                Catch ex As Exception
                    ' Do Nothing
                End Try
                i = i + 1
            Loop While i <= MAX_RENAME_ATTEMPTS

            CommonUtils.LogEvent("DeploymentTools.vb:RenameSafeClass: backup count for " & fileName & " exceeded; file not renamed", "", "DeploymentTools:RenameFileToOld()", Nothing, EventLogEntryType.Error)
            Return Nothing
        End Function

#End Region

#Region "File Paths"

        ''' <summary>
        ''' Gets Layout File either from the .cbf or .vb File
        ''' </summary>
        ''' <param name="path">File Path in String format</param>
        ''' <param name="nothingIfNotExists">false by default</param>
        ''' <returns>Layout File Path</returns>
        ''' <remarks></remarks>
        Friend Shared Function GetLayoutFilePath(ByVal path As String, Optional ByVal nothingIfNotExists As Boolean = False) As String
            ' Class files ending in .Controls.vb or .Controls.cs, in any letter case, are resolved
            ' by ApplicationFunctions; stripping extensions would otherwise leave Edit.Controls.
            ' Every other path has its known extensions removed and .html added, so
            ' Orders\Edit.aspx.vb gives Orders\Edit.html. A Nothing path skips this test and then
            ' raises ArgumentException in GetLayoutFileRoot.
            If Not IsNothing(path) Then
                If InvariantUCase(path).EndsWith(InvariantUCase(".Controls.vb")) OrElse InvariantUCase(path).EndsWith(InvariantUCase(".Controls.cs")) Then
                    Dim layoutFile As String = ApplicationFunctions.GetLayoutFileFromClassClassPath(path)
                    ' With nothingIfNotExists set, the result is Nothing when the resolved file is
                    ' missing. Otherwise the path is returned whether or not it exists.
                    If nothingIfNotExists Then
                        If ((layoutFile Is Nothing) OrElse (Not File.Exists(layoutFile))) Then
                            layoutFile = Nothing
                        End If
                    End If
                    Return layoutFile
                End If
            End If

            Dim fileLayoutRoot As String = GetLayoutFileRoot(path)
            If Not IsNothing(fileLayoutRoot) Then
                fileLayoutRoot = fileLayoutRoot & ".html"
            End If
            If nothingIfNotExists Then
                If ((fileLayoutRoot Is Nothing) OrElse (Not File.Exists(fileLayoutRoot))) Then
                    fileLayoutRoot = Nothing
                End If
            End If

            Return fileLayoutRoot
        End Function

        ''' <summary>
        ''' Gets .cbf File either from the .vb File
        ''' </summary>
        ''' <param name="path">File Path in String formate</param>
        ''' <param name="nothingIfNotExists">false by default</param>
        ''' <returns>CBF File Path</returns>
        ''' <remarks></remarks>
        Friend Shared Function GetCBFFilePath(ByVal path As String, Optional ByVal nothingIfNotExists As Boolean = False) As String
            If Not IsNothing(path) Then
                If InvariantUCase(path).EndsWith(InvariantUCase(".Controls.vb")) OrElse InvariantUCase(path).EndsWith(InvariantUCase(".Controls.cs")) Then
                    Dim fileCBF As String = ApplicationFunctions.GetCBFFileFromClassClassPath(path)
                    If nothingIfNotExists Then
                        If ((fileCBF Is Nothing) OrElse (Not File.Exists(fileCBF))) Then
                            fileCBF = Nothing
                        End If
                    End If
                    Return fileCBF
                End If
            End If

            Dim fileCBFRoot As String = GetLayoutFileRoot(path)
            If Not IsNothing(fileCBFRoot) Then
                fileCBFRoot = fileCBFRoot & ".xml"
            End If
            If nothingIfNotExists Then
                If ((fileCBFRoot Is Nothing) OrElse (Not File.Exists(fileCBFRoot))) Then
                    fileCBFRoot = Nothing
                End If
            End If
            Return fileCBFRoot
        End Function

        ''' <summary>
        ''' Gets .aspx, .ascx or .master File Path
        ''' </summary>
        ''' <param name="path">File Path in String formate</param>
        ''' <returns>Generated File Path</returns>
        ''' <remarks></remarks>
        Friend Shared Function GetGenFilePath(ByVal path As String) As String

            ' An existing generated file wins, probed in the order .aspx, .ascx, .master, so when
            ' two exist the earlier one is returned. With none on disk, the definition's Type
            ' element picks the extension to expect; the tag must read exactly <Type>Page</Type>
            ' or <Type>Master</Type>, and anything else gives .ascx. Nothing is returned only when
            ' there is no definition either.
            Dim fileGenRoot As String = GetLayoutFileRoot(path)

            If File.Exists(fileGenRoot & ".aspx") Then
                Return fileGenRoot & ".aspx"
            End If

            If File.Exists(fileGenRoot & ".ascx") Then
                Return fileGenRoot & ".ascx"
            End If

            If File.Exists(fileGenRoot & ".master") Then
                Return fileGenRoot & ".master"
            End If

            Dim fileCBF As String = GetCBFFilePath(path, False)
            If File.Exists(fileCBF) Then
                Dim cbfContents As String = CommonUtils.ReadTextFile(fileCBF)
                If cbfContents.IndexOf("<Type>Page</Type>", StringComparison.InvariantCulture) >= 0 Then
                    Return fileGenRoot & ".aspx"
                ElseIf cbfContents.IndexOf("<Type>Master</Type>", StringComparison.InvariantCulture) >= 0 Then
                    Return fileGenRoot & ".master"
                Else
                    Return fileGenRoot & ".ascx"
                End If
            End If

            Return Nothing
        End Function

        ''' <summary>
        ''' Removes the known file extensions from the path
        ''' </summary>
        ''' <param name="path">File Path in String formate</param>
        ''' <returns>Path without the file extensions</returns>
        ''' <remarks></remarks>
        Public Shared Function GetLayoutFileRoot(ByVal path As String) As String
            If IsNothing(path) Then
                Throw New ArgumentException("Invalid path passed to GetLayoutFileRoot: " & path)
            End If

            Dim layoutRoot As String = path

            ' Every occurrence of each known extension is removed, in the order .vb, .cs, .aspx,
            ' .ascx, .html, .xml, .master, anywhere in the string and not only at its end.
            ' Edit.aspx.vb gives Edit, and Orders\Edit.Controls.vb gives Orders\Edit.Controls. The
            ' match is case sensitive, so Edit.HTML is returned unchanged.
            layoutRoot = layoutRoot.Replace(".vb", "").Replace(".cs", "").Replace(".aspx", "").Replace(".ascx", "").Replace(".html", "").Replace(".xml", "").Replace(".master", "")

            Return layoutRoot
        End Function


        ''' <summary>
        ''' Calculates the MD5 checksum of a file
        ''' </summary>
        ''' <param name="filename">filename with path</param>
        ''' <returns>MD5 checksum of the file if the filename is valid string</returns>
        ''' <remarks></remarks>
        Friend Shared Function GetFileChecksum(ByVal filename As String) As String
            ' Produces the MD5 digest as 32 upper-case hex characters, two per byte of the 16-byte
            ' hash; a byte of 10 becomes 0A. The file is opened for reading only, with other
            ' readers allowed and an 8192-byte buffer. Any error, such as a missing or locked
            ' file, is swallowed, nothing is appended, and the text built so far is returned.
            Dim fileSystemInfo As New StringBuilder
            Try
                Dim hashFileStream As New FileStream(filename, FileMode.Open, FileAccess.Read, FileShare.Read, 8192)
                Dim MD5HashCalculatorService As New System.Security.Cryptography.MD5CryptoServiceProvider
                MD5HashCalculatorService.ComputeHash(hashFileStream)
                Dim fileHash() As Byte = MD5HashCalculatorService.Hash()
                hashFileStream.Close()

                Dim hashBytes As Byte
                For Each hashBytes In fileHash
                    fileSystemInfo.Append(String.Format("{0:X2}", hashBytes))
                Next
            Catch ex As Exception
            End Try
            Return fileSystemInfo.ToString
        End Function

#End Region

#Region "PageOperationType"
        ''' <summary>
        ''' Selects the branch that PageOperation runs. Copy leaves generated files alone, while
        ''' Delete and Rename also go through PageOperationGeneratedFiles and, for .aspx pages,
        ''' PageOperationWebConfig.
        ''' </summary>
        Private Enum PageOperationType
            Copy
            Delete
            Rename
        End Enum
#End Region


    End Class
End Namespace
