' Converts a designer application from one project kind to the next by rewriting its files on
' disk: an application of type WebSite becomes WebApplicationForDotNet, that type becomes
' WebApplicationForSharePoint, and a SharePoint application marked SP2007 is marked SP2010. Each
' entry point reads the current type from AppInfoSettings.Current and returns silently on a
' mismatch, so the chained entry points run only the steps that apply. A conversion stores the new
' type, deletes and rebuilds solution and project files through VS2005SolutionFile and
' ScanForProjectFiles, and saves the settings. The SharePoint conversions then hand every file
' under the application directory to a per-file converter that rewrites page, master and menu
' layout XML or .sitemap URLs, catching and ignoring exceptions in its main body. The WebSite
' conversion instead throws when App_Code holds files it cannot place.
Imports System.IO
Imports BaseClasses.Utils
Imports GalvaVik.Designer.Cdf
Imports GalvaVik.DesignerUI
Imports GalvaVik.DesignerUI.PageBuilder

Namespace Designer
''' <summary>
''' All members are Shared, so callers use the conversions without an instance; the application
''' being converted is found through ApplicationFunctions, SharedUtils and AppInfoSettings.Current
''' rather than through parameters, and the shared fields below carry state from one call to the
''' next.
''' </summary>
Friend Class ConvertApplications
    ''' <summary>
    ''' Lower-cased full paths of the top-level folders that IsDirectoryExcluded keeps out of
    ''' projects; built lazily for the folder held in appF and rebuilt when a call passes another
    ''' folder.
    ''' </summary>
    Private Shared listOfExcluded As List(Of String)
    ''' <summary>
    ''' Filled by ConvertWStoWAP with the top-level App_Code files that block the conversion. It is
    ''' cleared at the start of each such call and stays filled after the exception is thrown, so a
    ''' caller that catches it can still list the files.
    ''' </summary>
    Friend Shared ListofUnconvertedFiles As List(Of String) = New List(Of String)
    ''' <summary>
    ''' Receives the same text as the exception ConvertWStoWAP throws when App_Code holds files that
    ''' cannot be converted.
    ''' </summary>
    Friend Shared WebSiteConversionErrorMsg As String = ""
    ''' <summary>
    ''' The application folder for which listOfExcluded was last built; the empty string means the
    ''' list has not been built yet.
    ''' </summary>
    Private Shared appF As String = ""

    ''' <summary>
    ''' Runs the two steps in this order. ConvertWStoWAP changes the type to
    ''' WebApplicationForDotNet, which is the type ConvertWAPToWAPSP requires, so a WebSite
    ''' application goes through both; a WebApplicationForDotNet application skips the first and
    ''' converts in the second; any other type passes through both unchanged. If the first step
    ''' throws over App_Code files, the second does not run.
    ''' </summary>
    Friend Shared Sub ConvertWSToWAPSP()
        ConvertWStoWAP()
        ConvertWAPToWAPSP()
    End Sub

    ''' <summary>
    ''' Moves a WebApplicationForSharePoint application from SP2007 to SP2010: marks the settings,
    ''' deletes the obsolete SP2007 files and rebuilds project files, rewrites every definition file
    ''' found under the application directory, then saves settings and reloads designer state.
    ''' </summary>
    Friend Shared Sub ConvertWAPSP2007ToWAPSP2010()
        ' Get the solution name
        Dim ApplicationName As String = ApplicationFunctions.GetApplicationName()

        ' Check the project type and exit if not SharePoint 2007
        Dim ProjectType As SharedUtils.ApplicationProjectType = AppInfoSettings.Current.GetAppType()
        ' Both checks must pass; an application of any other type, or a SharePoint one not marked
        ' SP2007, leaves this method before any setting or file is touched.
        If ProjectType <> SharedUtils.ApplicationProjectType.WebApplicationForSharePoint Then Exit Sub
        If AppInfoSettings.Current.GetSPType() <> SharedUtils.SharePointType.SP2007 Then Exit Sub

        ' Get the code file extension (either "CS" or "VB")
        Dim CodeFileExtension As String = "." & ApplicationFunctions.GetApplicationCodeExtension()

        ' Get the folder where the project files belong in
        Dim SolutionRoot As String = SharedUtils.GetApplicationDirectory()

        ' Mark the app as 2010
        Dim SPTypeName As String = SharedUtils.GetSPTypeString(SharedUtils.SharePointType.SP2010)
        ' The SharePoint type is set before any file work starts, while SaveAppSettings runs only
        ' after all files have been processed at the end of the method.
        AppInfoSettings.Current.SetOptionValue("SharePointType", SPTypeName, Nothing, Cdf.Constants.DeviceSizeEnum.Large)

        ' Get the path to the Templates\Inherited2010\Master Pages folder
        Dim MasterPagesTemplateFolder As String = SharedUtils.GetDesignThemesPath("Inherited2010", "Master Pages")

        ' Update solution, project and obsolete SharePoint 2007 files
        UpdateFilesFromSP2007ToSP2010(SolutionRoot, ApplicationName, CodeFileExtension)

        ' Update files
        Dim FilePaths As String() = Directory.GetFiles(SolutionRoot, "*", SearchOption.AllDirectories)
        ' The file list is read after UpdateFilesFromSP2007ToSP2010 has deleted the obsolete
        ' files, so those are not visited. Every file, whatever its extension, is passed on; the
        ' converter itself acts only on .xml definition files and returns for the rest.
        For Each FilePath As String In FilePaths
            ConvertPageFromWAPSP2007ToWAPSP2010(FilePath, MasterPagesTemplateFolder)
        Next

        ' Settings are saved first, then the main form's state manager rereads the application
        ' from the rewritten files.
        AppInfoSettings.Current.SaveAppSettings()
        GalvaVik.DesignerUI.Main.MainForm.Instance.CurrentStateManager.RetrieveStateFromFiles(True, True)
    End Sub

    ''' <summary>
    ''' Chains the two conversions. ConvertWAPToWAPSP sets ApplicationType to
    ''' WebApplicationForSharePoint, which satisfies the type check of ConvertWAPSP2007ToWAPSP2010;
    ''' that second step then proceeds only if GetSPType reports SP2007.
    ''' </summary>
    Friend Shared Sub ConvertWAPToWAPSP2010()
        ConvertWAPToWAPSP()
        ConvertWAPSP2007ToWAPSP2010()
    End Sub

    ''' <summary>
    ''' Turns a WebApplicationForDotNet application into WebApplicationForSharePoint: records the
    ''' new type, rebuilds solution and project files, rewrites every definition and .sitemap file
    ''' against the Inherited master page templates, updates web.config, then saves settings and
    ''' reloads designer state.
    ''' </summary>
    Friend Shared Sub ConvertWAPToWAPSP()
        ' Get the solution name
        Dim ApplicationName As String = ApplicationFunctions.GetApplicationName()

        ' Check the project type and exit if not web
        Dim ProjectType As SharedUtils.ApplicationProjectType = AppInfoSettings.Current.GetAppType()
        If ProjectType <> SharedUtils.ApplicationProjectType.WebApplicationForDotNet Then Exit Sub

        ' Get the code file extension (either "CS" or "VB")
        Dim CodeFileExtension As String = "." & ApplicationFunctions.GetApplicationCodeExtension()

        ' Get the folder where the project files belong in
        Dim SolutionRoot As String = SharedUtils.GetApplicationDirectory()

        ' The new application type is recorded before UpdateProjectAndSolutionFiles and the page
        ' conversions run; the value is an application type string obtained from GetAppTypeString.
        Dim SPTypeName As String = SharedUtils.GetAppTypeString(SharedUtils.ApplicationProjectType.WebApplicationForSharePoint)
        AppInfoSettings.Current.SetOptionValue("ApplicationType", SPTypeName, Nothing, Cdf.Constants.DeviceSizeEnum.Large)

        ' Get the path to the Templates\Inherited\Master Pages folder
        Dim MasterPagesTemplateFolder As String = SharedUtils.GetDesignThemesPath("Inherited", "Master Pages")
        ' The mobile template folder is derived by substitution. Example: ...\Inherited\Master
        ' Pages becomes ...\Inherited\Mobile Master Pages. String.Replace changes every occurrence
        ' of "Master Pages" in the path, not only the last folder name.
        Dim MasterPagesMobileTemplateFolder As String = MasterPagesTemplateFolder.Replace("Master Pages", "Mobile Master Pages")

        ' Update solution and project files, of all folders
        UpdateProjectAndSolutionFiles(SolutionRoot, ApplicationName, CodeFileExtension)

        ' then update all web and design pages
        Dim FilePaths As String() = Directory.GetFiles(SolutionRoot, "*", SearchOption.AllDirectories)

        ' Each file is handed to ConvertPageToWAPSP, which changes nothing for files other than
        ' existing .xml or .sitemap files, so images, code and scripts pass through unchanged.
        For Each FilePath As String In FilePaths
            ConvertPageToWAPSP(FilePath, MasterPagesTemplateFolder, MasterPagesMobileTemplateFolder)
        Next

        ' update Web.config
        UpdateWebConfigAndSPDefault(SolutionRoot)

        ' Settings, including the new ApplicationType, are saved only after web.config has been
        ' rewritten; the designer state is then reloaded from the files.
        AppInfoSettings.Current.SaveAppSettings()
        GalvaVik.DesignerUI.Main.MainForm.Instance.CurrentStateManager.RetrieveStateFromFiles(True, True)
    End Sub

    ''' <summary>
    ''' Turns a WebSite application into WebApplicationForDotNet by moving the App_Code subfolders
    ''' up to the solution root and rebuilding project files around them. It refuses, by throwing,
    ''' when App_Code has top-level files other than assembly info and global.asax files, and it
    ''' makes this check before changing any setting or file.
    ''' </summary>
    Friend Shared Sub ConvertWStoWAP()
        Dim ApplicationName As String = ApplicationFunctions.GetApplicationName()
        'Check the project type and exit if not a web site
        Dim ProjectType As SharedUtils.ApplicationProjectType = AppInfoSettings.Current.GetAppType()
        If ProjectType <> SharedUtils.ApplicationProjectType.WebSite Then Exit Sub
        Dim CodeFileExtension As String = String.Concat(".", ApplicationFunctions.GetApplicationCodeExtension())
        Dim SolutionRoot As String = SharedUtils.GetApplicationDirectory()
        ' Directory.GetFiles below throws DirectoryNotFoundException when App_Code is missing, and
        ' nothing catches it in this method, so a WebSite application without App_Code stops at
        ' that point.
        Dim CodeDir As String = Path.Combine(SolutionRoot, "App_Code")

        'check if all files in code directory are assembly info or global.asax
        ListofUnconvertedFiles.Clear()
        ' Only the top level of App_Code is checked here; files inside its subfolders are handled
        ' by the folder moves further down.
        For Each filePath As String In Directory.GetFiles(CodeDir, "*", SearchOption.TopDirectoryOnly)
            Dim lowerCasePath = filePath.ToLowerInvariant()
            ' The test is a substring match on the lower-cased full path. Example:
            ' App_Code\AssemblyInfo.vb and App_Code\Global.asax.vb pass, while App_Code\Helpers.vb
            ' is recorded as unconvertible.
            If Not lowerCasePath.Contains("assemblyinfo") AndAlso Not lowerCasePath.Contains("global.asax") Then
                ListofUnconvertedFiles.Add(filePath)
            End If
        Next

        ' When any file was recorded, the message lists each full path, is kept in
        ' WebSiteConversionErrorMsg and is thrown; at this point neither settings nor files have
        ' been changed.
        If ListofUnconvertedFiles.Count > 0 Then
            Dim strbuil As String = "Your web site could not be converted to a web application " & vbCrLf
            strbuil += "because these files could not be converted to a project: " & vbCrLf & vbCrLf
            For Each fileEntry As String In ListofUnconvertedFiles
                strbuil = strbuil + fileEntry + vbCrLf
            Next
            strbuil += vbCrLf & "If these files are needed in the application, please " & vbCrLf
            strbuil += "move them to an appropriate folder before converting. " & vbCrLf & vbCrLf
            strbuil += "If they are not needed, then delete them."
            WebSiteConversionErrorMsg = strbuil
            Throw New Exception(strbuil)
        End If

        ' Check if we need to generate the wire-up EF class
        Dim bGenerateEntityFramework As Boolean = CBool(AppInfoSettings.Current.GetOptionValue("GenerateEntityFramework", Nothing, Cdf.Constants.DeviceSizeEnum.Large))

        ' The type change is made only after the App_Code check passed; it reaches the stored
        ' settings through SaveAppSettings at the end of the method.
        Dim AppTypeName As String = SharedUtils.GetAppTypeString(SharedUtils.ApplicationProjectType.WebApplicationForDotNet)
        AppInfoSettings.Current.SetOptionValue("ApplicationType", AppTypeName, Nothing, Cdf.Constants.DeviceSizeEnum.Large)

        ' delete the solution file from the solution directory
        Dim solutionfilepathPrev As String = Path.Combine(SolutionRoot, ApplicationName & ".sln")

        ' The old solution file is removed before project files are deleted and recopied and
        ' before the solution object is set up below.
        If (File.Exists(solutionfilepathPrev)) Then
            PageUtils.DeleteFileConditionally(solutionfilepathPrev, True, False)
        End If

        ' delete project files (but leave .xml and reports files alone)
        DeletSelectedProjectFiles(SolutionRoot)
        ' Project files for the large device size are copied first and the small ones only when
        ' the tree has mobile content; the copy follows the deletions above, so the deletions
        ' cannot remove freshly copied files.
        ProjectUtils.CopyMissingProjectFiles(Cdf.Constants.DeviceSizeEnum.Large)

        If DesignerTreeView.HasMobile() Then
            ProjectUtils.CopyMissingProjectFiles(Cdf.Constants.DeviceSizeEnum.Small)
        End If

        'set up solutionfile and project file object
        Dim solutionFile As VS2005SolutionFile = VS2005SolutionFile.Instance("")

        ' collect all folders of the project template in the solution root
        Dim includeOnly As New List(Of String)
        ' Every top-level folder of the project template is mapped to the same-named folder in the
        ' solution root and added to includeOnly, which the final sweep uses to skip folders.
        ' Example: <template>\Images becomes <SolutionRoot>\Images. Replace substitutes every
        ' occurrence of the template path in the string.
        Dim sourceTemplateDirectory As String = CommonUtils.GetProjectTemplatePath()
        Dim sourceTemplateSubDirectories = Directory.GetDirectories(sourceTemplateDirectory)
        Dim folder As String
        For Each sourceSubDirectory In sourceTemplateSubDirectories
            folder = sourceSubDirectory.Replace(sourceTemplateDirectory, SolutionRoot)
            includeOnly.Add(folder)
        Next

        'master project = Web folder (excluding Shared dir)
        Dim excludeExt As New List(Of String)(New String() {".xml", ".pdf", ".word", ".report", ".rsp", ".scc", ".css"})
        ' This list holds only the code extension and is passed as the includeOnly argument of
        ' ScanForProjectFiles for the Business Layer and Data Access Layer folders, so only files
        ' with that extension enter those projects.
        Dim excludeFile As New List(Of String)
        excludeFile.Add(CodeFileExtension)

        'BL project = Code folder
        Dim excludeFileList As String() = New String() {"DynamicLibrary.vb", "EntityUtils.vb", "IEntityExtended.vb"}
        ' Stays Nothing when Entity Framework generation is on, which switches off the file-name
        ' filter in ScanForProjectFiles. When generation is off, the listed names are skipped by
        ' exact, case-sensitive comparison with each file name.
        Dim excludeFileTable As List(Of String) = Nothing
        'Only exclude the Entity Framework support files if Entity Framework generation is off.
        If (bGenerateEntityFramework = False) Then
            excludeFileTable = New List(Of String)(excludeFileList)
        End If

        'figure out all directories to be converted
        Dim directorySeparatorChar As Char = System.IO.Path.DirectorySeparatorChar
        ' Only the direct subfolders of App_Code are visited; each one is moved as a whole,
        ' together with its own subfolders.
        Dim directories As String() = System.IO.Directory.GetDirectories(CodeDir, "*", System.IO.SearchOption.TopDirectoryOnly)

        ' scan for master directory
        Dim masterDir As String
        Dim folderName As String
        For Each dir As String In directories
            ' The folder name is the text after the last separator. Example: ...\App_Code\Business
            ' Layer yields "Business Layer", moved to <SolutionRoot>\Business Layer; that target
            ' is added to includeOnly so the final sweep does not scan it a second time.
            folderName = dir.Substring(dir.LastIndexOf(directorySeparatorChar) + 1)
            masterDir = Path.Combine(SolutionRoot, folderName)
            includeOnly.Add(masterDir)

            Select Case folderName

                ' These folders are moved but not scanned here, and because their targets are in
                ' includeOnly the final sweep skips them too, so this method adds none of their
                ' files to a project.
                Case "Header and Footer", "Menu Panels", "Shared"
                    FileUtils.MoveDirectory(dir, masterDir, True)

                Case "Business Layer"
                    ' Generated base table classes are deleted before the move. Example: in a .vb
                    ' application the filter Base*Table.vb matches BaseCustomersTable.vb; only the
                    ' top level of the folder is searched. The rest of the folder is then moved
                    ' and its code files added to the project chosen for each file's new location.
                    Dim filter As String = "Base*Table" & CodeFileExtension
                    Dim filePathList As String() = System.IO.Directory.GetFiles(dir, filter, System.IO.SearchOption.TopDirectoryOnly)
                    For Each fp As String In filePathList
                        PageUtils.DeleteFileConditionally(fp, True, False)
                    Next
                    FileUtils.MoveDirectory(dir, masterDir, True)

                    'move BL project files here
                    ScanForProjectFiles(masterDir, excludeFile, Nothing, excludeFileTable)

                Case "Data Access Layer"
                    ' Same pattern for the data access folder: top-level files ending in
                    ' Definition plus the code extension, such as CustomersDefinition.vb, are
                    ' deleted before the move and scan.
                    Dim filter As String = "*Definition" & CodeFileExtension
                    Dim filePathList As String() = System.IO.Directory.GetFiles(dir, filter, System.IO.SearchOption.TopDirectoryOnly)
                    For Each fp As String In filePathList
                        PageUtils.DeleteFileConditionally(fp, True, False)
                    Next
                    FileUtils.MoveDirectory(dir, masterDir, True)

                    'move DAL project files here
                    ScanForProjectFiles(masterDir, excludeFile, Nothing, excludeFileTable)
                ' Any other App_Code folder is moved and all of its files are added except those
                ' whose extension is in excludeExt.
                Case Else
                    FileUtils.MoveDirectory(dir, masterDir, True)
                    ScanForProjectFiles(masterDir, Nothing, excludeExt, Nothing)
            End Select

        Next

        ' delete all other files at app_code level
        Dim fileEntries As String() = Directory.GetFiles(CodeDir, "*", SearchOption.TopDirectoryOnly)
        ' By the check at the top, only assembly info and global.asax files can remain at this
        ' level, and they are deleted here.
        For Each fileEntry As String In fileEntries
            PageUtils.DeleteFileConditionally(fileEntry, True, False)
        Next

        'delete the actual global.asax file
        Dim globalFile As String = Path.Combine(SolutionRoot, "Global.asax")
        PageUtils.DeleteFileConditionally(globalFile, True, False)

        ' delete Code dir
        PageUtils.IsDirectoryWritable(CodeDir, True, True, False, "save", False) ' also changes all files to attrib -r
        ' Directory.Delete without the recursive flag throws IOException if anything is still
        ' inside App_Code; that exception is not caught here and ends the conversion before the
        ' settings are saved.
        Directory.Delete(CodeDir)

        ' Called with the main project of the solution obtained above, after all App_Code folders
        ' have been moved.
        ProjectUtils.AddRemoveAssemblyReferenceforRestful(solutionFile.MainProject)

        'move other folders that were not converted into other projects
        For Each dir As String In Directory.GetDirectories(SolutionRoot)
            ' Solution-root folders that neither came from the template nor were moved out of
            ' App_Code are scanned with the extension filter only; the lookup in includeOnly is an
            ' exact string match on full paths.
            If Not includeOnly.Contains(dir) Then
                ScanForProjectFiles(dir, Nothing, excludeExt, Nothing)
            End If
        Next

        ' add connectivity files to solution (SiteMap)
        AddSiteMapToProject()

        ' save project(s) and solution(s)
        solutionFile.SaveAllProjectsChanged(Nothing)

        ' The new ApplicationType is saved last, after the solution and projects. This method does
        ' not call RetrieveStateFromFiles; in ConvertWSToWAPSP the following ConvertWAPToWAPSP
        ' does.
        AppInfoSettings.Current.SaveAppSettings()
    End Sub

    ''' <summary>
    ''' Adds every .sitemap file found directly in &lt;root&gt;\Menu Panels to the main project of
    ''' the current solution. Directory.GetFiles throws when the folder is missing; when Instance
    ''' returns Nothing the file is skipped. The solution is looked up again for each file.
    ''' </summary>
    Public Shared Sub AddSiteMapToProject()
        Dim sln As VS2005SolutionFile
        Dim proj As VS2005ProjectFile
        Dim solutionRoot As String = SharedUtils.GetApplicationDirectory()
        Dim menuPanels As String = Path.Combine(solutionRoot, "Menu Panels")
        Dim siteMapFile As String
        Dim siteMapFiles As String() = Directory.GetFiles(menuPanels, "*.sitemap")
        For Each siteMapFile In siteMapFiles
            sln = VS2005SolutionFile.Instance("")

            If Not IsNothing(sln) Then
                proj = sln.MainProject
                proj.AddFileReference(siteMapFile, Nothing)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Merges SharePoint entries into the existing web.config: one app setting, the customErrors
    ''' mode and 404 redirect, and site map provider names prefixed with the application name. Each
    ''' section is changed only when it is present, and the file is saved once at the end.
    ''' </summary>
    Private Shared Sub UpdateWebConfigAndSPDefault(ByVal appFolder As String)
        ' take the existing web.config and merge required entries
        Dim wc As WebConfigSettings = New WebConfigSettings(False)
        ' Set on every call, whether or not the setting already exists.
        wc.SetAppSetting("FCKeditor:BasePath", "../FCKeditor/")

        ' web.config
        Dim root As System.Xml.XmlNode = wc.GetSystemElement("customErrors")
        ' customErrors is edited only when the element exists; mode is overwritten only when the
        ' attribute is already there and is never added.
        If root IsNot Nothing Then
            ' customErrors tag
            If root.Attributes("mode") IsNot Nothing Then
                root.Attributes("mode").Value = "On"
            End If

            If root.HasChildNodes Then
                For Each childNode As System.Xml.XmlNode In root.ChildNodes
                    ' Only the first error child with statusCode 404 that also has a redirect
                    ' attribute is changed; Exit For leaves any later 404 entries as they were.
                    ' Node names are lower-cased before comparison.
                    If childNode.Name.ToLowerInvariant() = "error" Then
                        If childNode.Attributes("statusCode") IsNot Nothing AndAlso childNode.Attributes("redirect") IsNot Nothing Then
                            If childNode.Attributes("statusCode").Value = "404" Then
                                childNode.Attributes("redirect").Value = "Shared/SharePointMenuRedirect.aspx"
                                Exit For
                            End If
                        End If
                    End If
                Next
            End If

            ' The edited node is handed back to WebConfigSettings, and the same variable is then
            ' reused for the siteMap element.
            wc.SetSystemElement("customErrors", root)
        End If

        root = wc.GetSystemElement("siteMap")

        ' siteMap tag
        If root IsNot Nothing Then
            ' Starts as the current default provider name, or "" when none is set; it follows the
            ' rename below so the default keeps naming an existing provider.
            Dim NewDefaultProvider As String = ""
            If root.Attributes("defaultProvider") IsNot Nothing Then
                NewDefaultProvider = root.Attributes("defaultProvider").Value
            End If

            If root.HasChildNodes Then
                For Each childNode As System.Xml.XmlNode In root.ChildNodes
                    If childNode.Name.ToLowerInvariant() = "providers" Then
                        If childNode.HasChildNodes Then
                            For Each grandChildNode As System.Xml.XmlNode In childNode.ChildNodes
                                If grandChildNode.Name.ToLowerInvariant() = "add" Then
                                    'Change the add name to start with the application name
                                    If grandChildNode.Attributes("name") IsNot Nothing Then
                                        Dim AddValue As String = grandChildNode.Attributes("name").Value
                                        ' The prefix test ignores case, so names already starting
                                        ' with the application name are left alone. Example: for
                                        ' application Sales, provider MenuProvider becomes
                                        ' SalesMenuProvider, while salesMenu stays as it is.
                                        If Not AddValue.ToLowerInvariant().StartsWith(ApplicationFunctions.GetApplicationName().ToLowerInvariant()) Then
                                            grandChildNode.Attributes("name").Value = ApplicationFunctions.GetApplicationName() & AddValue
                                            ' The old name is compared with the recorded default.
                                            ' Example: defaultProvider MenuProvider and an add
                                            ' node named MenuProvider set NewDefaultProvider to
                                            ' SalesMenuProvider.
                                            If NewDefaultProvider = AddValue Then
                                                NewDefaultProvider = grandChildNode.Attributes("name").Value
                                            End If
                                        End If
                                        ' Called for every add node that has a name, with its
                                        ' final name, whether or not it was just renamed.
                                        MenuElements.AddNewMenuNodeToDefaultSP(grandChildNode.Attributes("name").Value)
                                    End If
                                End If
                            Next
                        End If
                    End If
                Next
            End If

            ' The default is written back only when the attribute exists and a name was recorded;
            ' ProcessMenuValue prefixes SiteMapDataSource provider names the same way, so menus
            ' keep pointing at the renamed providers.
            If root.Attributes("defaultProvider") IsNot Nothing AndAlso NewDefaultProvider <> "" Then
                root.Attributes("defaultProvider").Value = NewDefaultProvider
            End If

            ' The siteMap node is handed back before web.config is saved once, after both sections
            ' have been processed.
            wc.SetSystemElement("siteMap", root)
        End If

        'save the file
        wc.Save(False)

    End Sub

    ''' <summary>
    ''' Collects every top-level file of Shared and Master Pages plus one assembly under bin, then
    ''' deletes them; a missing folder or assembly is skipped. Subfolders of Shared and Master Pages
    ''' are not touched.
    ''' </summary>
    Private Shared Sub DeleteSPSpecificFiles(ByVal appFolder As String)
        'Delete the shared and master page files
        Dim FileList As New List(Of String)

        ' Shared folder
        Dim SharedFolder As String = Path.Combine(appFolder, "Shared")
        If Directory.Exists(SharedFolder) Then
            Dim shFiles As String() = Directory.GetFiles(SharedFolder, "*", SearchOption.TopDirectoryOnly)
            FileList.AddRange(shFiles)
        End If

        Dim SharedCodeFolder As String = Path.Combine(appFolder, "Master Pages")
        If Directory.Exists(SharedCodeFolder) Then
            Dim shmFiles As String() = Directory.GetFiles(SharedCodeFolder, "*", SearchOption.TopDirectoryOnly)
            FileList.AddRange(shmFiles)
        End If

        'delete the AJAX Control Toolkit assembly
        Dim ajaxCtlToolkit_filepath As String = System.IO.Path.Combine(appFolder, "bin\AjaxControlToolkit.dll")
        If System.IO.File.Exists(ajaxCtlToolkit_filepath) Then
            FileList.Add(ajaxCtlToolkit_filepath)
        End If

        ' Deletion waits until the list is complete; each path then goes through
        ' PageUtils.DeleteFileConditionally with the same flags used elsewhere in this class.
        For Each FilePath As String In FileList
            PageUtils.DeleteFileConditionally(FilePath, True, False)
        Next
    End Sub

    ''' <summary>
    ''' Prepares project files for SP2010: deletes the old solution and project file, SP2007 master
    ''' pages, menu redirect files and wss resources, recopies missing project files, then rescans
    ''' every non-excluded top-level folder into the projects and saves. Master Pages, Shared and
    ''' App_GlobalResources must exist, since Directory.GetFiles throws for a missing folder and
    ''' nothing here catches it.
    ''' </summary>
    Private Shared Sub UpdateFilesFromSP2007ToSP2010(ByVal appFolder As String, ByVal appName As String, ByVal codeExt As String)
        ' The open solution is closed before its .sln and project file are deleted below; a
        ' solution object is obtained again with Instance("") once missing project files have been
        ' recopied.
        VS2005SolutionFile.CloseSolution(False)

        ' Delete sln files if they were left over
        Dim SolutionFilePath As String = Path.Combine(appFolder, appName & ".sln")
        If File.Exists(SolutionFilePath) Then
            PageUtils.DeleteFileConditionally(SolutionFilePath, True, False)
        End If

        ' The project file name is the application name, the code extension and "proj". Example:
        ' Sales with ".vb" gives Sales.vbproj.
        Dim ProjectFilePath As String = Path.Combine(appFolder, appName & codeExt & "proj")
        If File.Exists(ProjectFilePath) Then
            PageUtils.DeleteFileConditionally(ProjectFilePath, True, False)
        End If

        ' ---------------------------------
        ' Delete the top-level sp pages
        Dim FileList As New List(Of String)

        ' Master Pages folder
        Dim SharedCodeFolder As String = Path.Combine(appFolder, "Master Pages")
        For Each masterFilePath As String In Directory.GetFiles(SharedCodeFolder)
            ' A master is deleted when its definition marks it as a SharePointDefault master, or
            ' when its file name is SharePointMaster.master or SharePointMobile.master in any
            ' casing. Both the .master file and its .xml definition pass the first test, since
            ' IsTopLevelSP2007Master accepts either path.
            If IsTopLevelSP2007Master(masterFilePath) OrElse String.Compare(Path.GetFileName(masterFilePath), "SharePointMaster.master", True) = 0 OrElse String.Compare(Path.GetFileName(masterFilePath), "SharePointMobile.master", True) = 0 Then
                FileList.Add(masterFilePath)
            End If
        Next

        ' Shared folder
        Dim SharedFolder As String = Path.Combine(appFolder, "Shared")
        For Each sharedFilePath As String In Directory.GetFiles(SharedFolder)
            ' File names are lower-cased before the prefix test. Example: Menu_Item1.aspx and
            ' SharePointMenuRedirect.aspx.vb are deleted; MenuItems.aspx is kept.
            If Path.GetFileName(sharedFilePath).ToLowerInvariant().StartsWith("menu_item") Then
                'Add all menu_item* files
                FileList.Add(sharedFilePath)
            ElseIf Path.GetFileName(sharedFilePath).ToLowerInvariant().StartsWith("sharepointmenuredirect") Then
                'Add all sharepointmenuredirect* files
                FileList.Add(sharedFilePath)
            End If
        Next

        ' Add all wss.* files in App_GlobalResources
        Dim ResourcesFolder As String = Path.Combine(appFolder, "App_GlobalResources")
        ' Only names starting with "wss." are deleted. Example: wss.resx and wss.de.resx match,
        ' wssettings.resx does not.
        For Each resFilePath As String In Directory.GetFiles(ResourcesFolder)
            'Add all wss* files
            If Path.GetFileName(resFilePath).ToLowerInvariant().StartsWith("wss.") Then
                FileList.Add(resFilePath)
            End If
        Next

        'Delete the old ApplicationWebForm.js
        Dim sp2007_js As String = Path.Combine(appFolder, "ApplicationWebForm.js")
        ' This script is deleted at once instead of being added to the list; the effect is the
        ' same.
        If File.Exists(sp2007_js) Then
            PageUtils.DeleteFileConditionally(sp2007_js, True, False)
        End If


        ' Delete all files in filelist (-r, if necessary)
        For Each FilePath As String In FileList
            PageUtils.DeleteFileConditionally(FilePath, True, False)
        Next

        ' ---------------------------------


        ' Need to do this after changing the AppType
        ProjectUtils.CopyMissingProjectFiles(Cdf.Constants.DeviceSizeEnum.Large)

        ' Large device files are copied first, small ones only when the tree has mobile content.
        If DesignerTreeView.HasMobile() Then
            ProjectUtils.CopyMissingProjectFiles(Cdf.Constants.DeviceSizeEnum.Small)
        End If

        'set up solutionfile and project file object
        Dim solutionFile As VS2005SolutionFile = VS2005SolutionFile.Instance("")

        'master project = Web folder (excluding Shared dir)
        Dim excludeExt As New List(Of String)(New String() {".xml", ".pdf", ".word", ".report", ".rsp", ".scc"})
        ' The scan below uses only this include list: a file enters a project when
        ' Path.GetExtension returns exactly the code extension, ".aspx" or ".ascx". Example:
        ' Default.aspx.designer.vb has extension ".vb" and is included; Site.master and Styles.css
        ' are not.
        Dim includeNecessary As New List(Of String)
        includeNecessary.Add(codeExt)
        includeNecessary.Add(".aspx")
        includeNecessary.Add(".ascx")

        'BL project = Code folder
        Dim excludeFileList As String() = New String() {"DynamicLibrary.vb", "EntityUtils.vb", "IEntityExtended.vb"}
        ' Same Entity Framework rule as in ConvertWStoWAP: Nothing when generation is on,
        ' otherwise the listed file names are skipped.
        Dim excludeFileTable As List(Of String) = Nothing
        ' Only exclude the Entity Framework support files if Entity Framework generation is off.
        Dim bGenerateEntityFramework As Boolean = CBool(AppInfoSettings.Current.GetOptionValue("GenerateEntityFramework", Nothing, Cdf.Constants.DeviceSizeEnum.Large))
        If (bGenerateEntityFramework = False) Then
            excludeFileTable = New List(Of String)(excludeFileList)
        End If

        'figure out all top level directories
        Dim directories As String() = System.IO.Directory.GetDirectories(appFolder, "*", System.IO.SearchOption.TopDirectoryOnly)
        Dim includeOnly As New List(Of String)

        ' scan for files
        For Each dir As String In directories
            ' don't include folders that need to be ignored
            If Not IsDirectoryExcluded(dir, appFolder) Then
                ' Each top-level folder that IsDirectoryExcluded does not reject is scanned with
                ' all its subfolders; files lying directly in the application folder are not
                ' scanned.
                ScanForProjectFiles(dir, includeNecessary, Nothing, excludeFileTable)
            End If
        Next

        ' save project(s) and solution(s)
        solutionFile.SaveAllProjectsChanged(Nothing)
    End Sub

    ''' <summary>
    ''' Rebuilds the solution and projects of an application being moved to SharePoint. Old solution
    ''' and project files, selected shared pages, App_Data, and the Shared and Master Pages contents
    ''' are deleted before missing project files are copied, so the deletions cannot undo the copy;
    ''' then every non-excluded top-level folder is rescanned, site maps are added and all changed
    ''' projects are saved.
    ''' </summary>
    Private Shared Sub UpdateProjectAndSolutionFiles(ByVal appFolder As String, ByVal appName As String, ByVal codeExt As String)
        ' The open solution is closed before the .sln and project file are deleted below.
        VS2005SolutionFile.CloseSolution(False)

        ' Delete sln files if they were left over
        Dim SolutionFilePath As String = Path.Combine(appFolder, appName & ".sln")
        If File.Exists(SolutionFilePath) Then
            PageUtils.DeleteFileConditionally(SolutionFilePath, True, False)
        End If

        ' Same naming as the SP2010 path, e.g. Sales.csproj for a C# application named Sales.
        Dim ProjectFilePath As String = Path.Combine(appFolder, appName & codeExt & "proj")
        If File.Exists(ProjectFilePath) Then
            PageUtils.DeleteFileConditionally(ProjectFilePath, True, False)
        End If

        ' delete project files (but leave .xml and reports files alone)
        DeletSelectedProjectFiles(appFolder)
        DeleteSPSpecificFiles(appFolder)

        ProjectUtils.CopyMissingProjectFiles(Cdf.Constants.DeviceSizeEnum.Large)

        If DesignerTreeView.HasMobile() Then
            ProjectUtils.CopyMissingProjectFiles(Cdf.Constants.DeviceSizeEnum.Small)
        End If

        'set up solutionfile and project file object
        Dim solutionFile As VS2005SolutionFile = VS2005SolutionFile.Instance("")

        'master project = Web folder (excluding Shared dir)
        Dim excludeExt As New List(Of String)(New String() {".xml", ".pdf", ".word", ".report", ".rsp", ".scc"})
        Dim includeNecessary As New List(Of String)
        includeNecessary.Add(codeExt)
        includeNecessary.Add(".aspx")
        includeNecessary.Add(".ascx")

        'BL project = Code folder
        Dim excludeFileList As String() = New String() {"DynamicLibrary.vb", "EntityUtils.vb", "IEntityExtended.vb"}
        Dim excludeFileTable As List(Of String) = Nothing
        ' Only exclude the Entity Framework support files if Entity Framework generation is off.
        Dim bGenerateEntityFramework As Boolean = CBool(AppInfoSettings.Current.GetOptionValue("GenerateEntityFramework", Nothing, Cdf.Constants.DeviceSizeEnum.Large))
        If (bGenerateEntityFramework = False) Then
            excludeFileTable = New List(Of String)(excludeFileList)
        End If

        'figure out all top level directories
        Dim directories As String() = System.IO.Directory.GetDirectories(appFolder, "*", System.IO.SearchOption.TopDirectoryOnly)
        Dim includeOnly As New List(Of String)

        ' scan for files
        For Each dir As String In directories
            ' don't include folders that need to be ignored
            If Not IsDirectoryExcluded(dir, appFolder) Then
                ' Same scan rules as in UpdateFilesFromSP2007ToSP2010: code extension, .aspx and
                ' .ascx only, across the whole subtree of each non-excluded top-level folder.
                ScanForProjectFiles(dir, includeNecessary, Nothing, excludeFileTable)
            End If
        Next

        ' add connectivity files to solution (SiteMap)
        AddSiteMapToProject()

        ' save project(s) and solution(s)
        solutionFile.SaveAllProjectsChanged(Nothing)
    End Sub

    ' checks if a directory needs to be excluded from the projects
    Friend Shared Function IsDirectoryExcluded(ByVal dir As String, ByVal appFolder As String) As Boolean

        'recreate list if this call has changed app folders
        If appF = "" OrElse appF <> appFolder OrElse listOfExcluded Is Nothing OrElse listOfExcluded.Count = 0 Then
            ' The list is rebuilt when no folder is cached, when the folder differs from appF, or
            ' when the list is empty. Example: repeated calls for C:\Apps\Sales reuse one list; a
            ' call for C:\Apps\Hr rebuilds it for that folder.
            listOfExcluded = New List(Of String)

            listOfExcluded.Add(System.IO.Path.Combine(appFolder, "Shared").ToLowerInvariant())
            listOfExcluded.Add(System.IO.Path.Combine(appFolder, "FCKeditor").ToLowerInvariant())
            listOfExcluded.Add(System.IO.Path.Combine(appFolder, "CKEditor").ToLowerInvariant())
            listOfExcluded.Add(System.IO.Path.Combine(appFolder, "CuteSoft_Client").ToLowerInvariant())
            listOfExcluded.Add(System.IO.Path.Combine(appFolder, "AzManDemoStore").ToLowerInvariant())
            listOfExcluded.Add(System.IO.Path.Combine(appFolder, "Temp").ToLowerInvariant())
            listOfExcluded.Add(System.IO.Path.Combine(appFolder, "Troubleshooting").ToLowerInvariant())
            ' appF is set last, once the list for this folder is complete.
            appF = appFolder
        End If

        ' Both sides are lower-cased, so the match ignores case but needs the whole path to be
        ' equal. Example: with appFolder C:\Apps\Sales, C:\apps\sales\SHARED is excluded, while
        ' C:\Apps\Sales\Shared\Images is not, since only direct children are listed.
        If listOfExcluded.Contains(dir.ToLowerInvariant()) Then
            Return True
        End If

        Return False
    End Function

    ''' <summary>
    ''' Gathers files to delete from the application folder, its Shared folder and the App_Code
    ''' shared folders, deletes App_Data outright, then deletes the gathered files. Each folder is
    ''' checked with Directory.Exists first, so missing folders are skipped.
    ''' </summary>
    Private Shared Sub DeletSelectedProjectFiles(ByVal appFolder As String)
        Dim allfiles As New List(Of String)
        ' delete top files if they exist
        Dim CompileBatFile As String = Path.Combine(appFolder, "CompileApplication.bat")
        Dim CompileRspFile As String = Path.Combine(appFolder, "CompileApplication.rsp")
        ' These two paths are added whether or not the files exist; all other entries come from
        ' Directory.GetFiles and existed when listed.
        allfiles.Add(CompileBatFile)
        allfiles.Add(CompileRspFile)

        'delete LargeListSelector.ascx, LargeListSelector.ascx.designer.cs[vb], LargeListSelector.ascx.cs[vb]
        'delete SelectFileToImport.aspx, SelectFileToImport.aspx.designer.cs[vb], SelectFileToImport.aspx.cs[vb]
        'delete ImportData.aspx, ImportData.aspx.designer.cs[vb], ImportData.aspx.cs[vb]
        'delete Show_Error.aspx, Show_Error.aspx.designer.cs[vb], Show_Error.aspx.cs[vb]
        'delete ExportFieldValue.aspx, ExportFieldValue.aspx.designer.cs[vb], ExportFieldValue.aspx.cs[vb]
        'delete Forbidden.aspx Forbidden.aspx.designer.cs[vb], Forbidden.aspx.cs[vb]
        Dim basePath As String = Path.Combine(appFolder, "Shared")
        If Directory.Exists(basePath) Then
            Dim fileList As String()
            ' Each pattern matches the base name followed by a dot and any extension chain.
            ' Example: ImportData.* matches ImportData.aspx, ImportData.aspx.vb and
            ' ImportData.aspx.designer.vb, but not ImportDataHelper.vb.
            fileList = Directory.GetFiles(basePath, "ExportFieldValue.*", SearchOption.TopDirectoryOnly)
            allfiles.AddRange(fileList)
            fileList = Directory.GetFiles(basePath, "Forbidden.*", SearchOption.TopDirectoryOnly)
            allfiles.AddRange(fileList)
            fileList = Directory.GetFiles(basePath, "ImportData.*", SearchOption.TopDirectoryOnly)
            allfiles.AddRange(fileList)
            fileList = Directory.GetFiles(basePath, "LargeListSelector.*", SearchOption.TopDirectoryOnly)
            allfiles.AddRange(fileList)
            fileList = Directory.GetFiles(basePath, "SelectFileToImport.*", SearchOption.TopDirectoryOnly)
            allfiles.AddRange(fileList)
            fileList = Directory.GetFiles(basePath, "Show_Error.*", SearchOption.TopDirectoryOnly)
            allfiles.AddRange(fileList)
        End If


        'delete everything in App_data
        Dim AppDataPath As String = Path.Combine(appFolder, "App_Data")
        If Directory.Exists(AppDataPath) AndAlso Directory.Exists(AppDataPath) Then
            ' Called for its side effect of clearing read-only flags, so the recursive
            ' Directory.Delete below can remove every file and subfolder of App_Data.
            PageUtils.IsDirectoryWritable(AppDataPath, True, True, False, "save", False) ' also changes all files to attrib -r
            Directory.Delete(AppDataPath, True)
        End If

        'delete LargeListSelector.ascx, LargeListSelector.ascx.designer.cs[vb], LargeListSelector.ascx.cs[vb]
        'delete SignInState*.cs[vb]
        Dim CodeDir As String = Path.Combine(appFolder, "App_Code")
        Dim SharedCodeFolder As String = Path.Combine(CodeDir, "Shared")
        If Directory.Exists(CodeDir) AndAlso Directory.Exists(SharedCodeFolder) Then
            Dim fileList As String()
            fileList = Directory.GetFiles(SharedCodeFolder, "LargeListSelector.*", SearchOption.TopDirectoryOnly)
            allfiles.AddRange(fileList)
            ' The pattern needs a dot right after the name: SignInState.vb matches,
            ' SignInStateHelper.vb does not.
            fileList = Directory.GetFiles(SharedCodeFolder, "SignInState.*", SearchOption.TopDirectoryOnly)
            allfiles.AddRange(fileList)
        End If

        'delete DatabaseObjects.[vb/cs] in DAL shared folder
        Dim DALSharedCodeFolder As String = Path.Combine( _
                                        Path.Combine(CodeDir, "Data Access Layer"), "Shared")
        ' This folder is looked up under App_Code, so it is found only while App_Code still
        ' exists, as in ConvertWStoWAP, which calls this method before moving the App_Code
        ' folders.
        If Directory.Exists(DALSharedCodeFolder) Then
            Dim fileList As String()
            fileList = Directory.GetFiles(DALSharedCodeFolder, "DatabaseObjects.*", SearchOption.TopDirectoryOnly)
            allfiles.AddRange(fileList)
        End If

        ' Delete all files in filelist (-r, if necessary)
        For Each FilePath As String In allfiles
            ' All collected files are deleted in the order they were gathered, after App_Data has
            ' already gone.
            PageUtils.DeleteFileConditionally(FilePath, True, False)
        Next
    End Sub

    ''' <summary>
    ''' Copies srcFile to destFile. It returns without error when the source is missing, leaves an
    ''' existing destination alone when overwriteExistingFiles is False, and otherwise clears the
    ''' destination's read-only flag and deletes it before copying.
    ''' </summary>
    Private Shared Sub CopyFile(ByVal srcFile As String, ByVal destFile As String, Optional ByVal overwriteExistingFiles As Boolean = True, Optional ByVal forceWritable As Boolean = True)
        ' Check if srcFile exists, if not return
        If Not File.Exists(srcFile) Then Exit Sub

        ' If the destFile exists, and overwriteExistingFiles is false then return
        If File.Exists(destFile) Then
            If Not overwriteExistingFiles Then Exit Sub

            ' make sure that destFile is not read-only
            FileUtils.SetFileReadOnly(destFile, False)

            ' Delete the destination file
            File.Delete(destFile)
        End If

        ' File.Copy is called without its overwrite flag, so the delete above is what lets it
        ' replace an existing file; the copy can carry the source's read-only flag, which
        ' forceWritable clears afterwards.
        File.Copy(srcFile, destFile)

        ' Turn off readonly in case this new file needs to be written to
        If forceWritable Then FileUtils.SetFileReadOnly(destFile, False)
    End Sub

    ''' <summary>
    ''' Adds every file under dir, including subfolders, to the project that SelectProjectForFile
    ''' picks for its path. Filters run in order: extension in excludeExt, extension missing from
    ''' includeOnly, file name in excludeFile; a Nothing or empty list switches its filter off. The
    ''' list lookups are exact and case-sensitive.
    ''' </summary>
    Friend Shared Sub ScanForProjectFiles(ByVal dir As String, ByVal includeOnly As List(Of String), ByVal excludeExt As List(Of String), ByVal excludeFile As List(Of String))
        ' here we need to check if the file is in the solution directory anywhere, including sub-folders
        ' the files we find need to be added to respective projects. Remove all files in exclude list. ExcludeExt is a file extention
        ' includeonly is a list of file extentions to be included into project

        Dim sln As VS2005SolutionFile = VS2005SolutionFile.Instance("")
        ' cycle through all files of the directory
        Dim fileList As String() = System.IO.Directory.GetFiles(dir, "*", SearchOption.AllDirectories)

        ' foreach file, find the file extension, and check if in excludeExt
        ' insert each file into the project
        Dim fileExt As String
        Dim filePath As String
        Dim fileName As String

        ' Example with includeOnly {".vb", ".aspx", ".ascx"}: Orders.aspx and Orders.aspx.vb are
        ' added, Logo.gif and a file with no extension are skipped, and ORDERS.ASPX is skipped
        ' because ".ASPX" differs from ".aspx".
        For Each filePath In fileList
            fileExt = System.IO.Path.GetExtension(filePath)
            fileName = System.IO.Path.GetFileName(filePath)

            'skip if this file's extension is one of the ones to exclude
            If Not IsNothing(excludeExt) AndAlso excludeExt.Count > 0 Then
                If excludeExt.Contains(fileExt) Then
                    Continue For
                End If
            End If

            'include ONLY if this file's extension is one of the ones in the includeOnly list
            If Not IsNothing(includeOnly) AndAlso includeOnly.Count > 0 Then
                If Not includeOnly.Contains(fileExt) Then
                    Continue For
                End If
            End If

            'exclude specific file names listed
            If Not IsNothing(excludeFile) AndAlso excludeFile.Count > 0 Then
                If excludeFile.Contains(fileName) Then
                    Continue For
                End If
            End If

            'add file reference into a project that has the matching dir
            Dim proj As VS2005ProjectFile = sln.SelectProjectForFile(filePath)
            proj.AddFileReference(filePath, Nothing)
        Next
    End Sub

    ''' <summary>
    ''' Tells whether a path belongs to a SharePointDefault master definition. A .master path is
    ''' mapped to the .xml beside it, an .xml path is used as given, and any other extension, a
    ''' blank path, a missing file or an unreadable definition gives False. Example: Master
    ''' Pages\Top.master is checked through Master Pages\Top.xml.
    ''' </summary>
    Private Shared Function IsTopLevelSP2007Master(ByVal path As String) As Boolean
        If path Is Nothing OrElse path.Trim() = "" Then Return False

        If Not File.Exists(path) Then Return False

        Dim componentPath As String = path

        ' The extension is tested on the lower-cased path, so .MASTER and .Xml are accepted; only
        ' the last ".master".Length characters are cut, and the rest keeps its original casing.
        If Not componentPath.ToLowerInvariant().EndsWith(".xml") Then
            If Not componentPath.ToLowerInvariant().EndsWith(".master") Then Return False
            ' Convert path from .master to .xml
            componentPath = componentPath.Substring(0, componentPath.Length() - ".master".Length()) & ".xml"
        End If

        If Not File.Exists(componentPath) Then Return False

        Try
            If componentPath.ToLowerInvariant().EndsWith(".xml") Then
                If Not Cdf.ComponentDefinition.IsFileOK(New System.IO.FileInfo(componentPath)) Then
                    'error in the cdf file
                    Return False
                End If
                ' The definition is loaded only after IsFileOK passes, and a Nothing result ends
                ' the check with False.
                Dim cdefLocal As ComponentDefinition = CacheUtils.CreateComponentDefinition(componentPath)
                If cdefLocal Is Nothing Then
                    Return False
                End If

                ' check if Type is Master
                If cdefLocal.GetSelfAttribute("Type", Nothing) <> "Master" Then
                    ' Type must be Master and SubType must exist and equal SharePointDefault;
                    ' masters with SubType SharePointNested or DotNet give False.
                    Return False
                End If

                If Not cdefLocal.IsSelfAttributeExisting("SubType") Then
                    Return False
                End If

                If cdefLocal.GetSelfAttribute("SubType", Nothing) = "SharePointDefault" Then
                    Return True
                End If

            End If
            Return False

        Catch ex As Exception
            ' Any exception while loading or reading the definition counts as not a top-level
            ' master, so the caller keeps the file.
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Converts one file for the SharePoint application. An .xml definition is dispatched on its
    ''' Type attribute: Page gets a default top master and SharePoint cell classes, Master with
    ''' SubType missing or DotNet becomes SharePointNested with its prolog taken from a template
    ''' master, and Menu has its table and asp:Menu markup reshaped. A .sitemap file gets its URLs
    ''' moved under _layouts.
    ''' </summary>
    Private Shared Sub ConvertPageToWAPSP(ByVal xmlPath As String, ByVal templateFolder As String, ByVal templateMobileFolder As String)
        ' Computed before the null and extension checks and outside the Try, so an exception
        ' thrown here reaches the loop in ConvertWAPToWAPSP. The value selects the mobile branches
        ' below.
        Dim DeviceSize As Cdf.Constants.DeviceSizeEnum = PageUtils.GetMasterPageDeviceSize(xmlPath, True)
        ' Serves as the change flag for pages: it is set whenever a prolog or a styled cell is
        ' rewritten, and the page is written back only when it is set.
        Dim DotNetScriptMgr As Boolean = False

        If xmlPath IsNot Nothing Then

            ' Blank and missing paths return before any parsing; a Nothing path skips the whole
            ' body.
            If xmlPath.Trim() = "" Then Exit Sub

            If Not File.Exists(xmlPath) Then Exit Sub

            Try

                ' Files that are neither .xml nor .sitemap fall through both branches without
                ' change.
                If (xmlPath.ToLowerInvariant().EndsWith(".xml")) Then

                    If Not Cdf.ComponentDefinition.IsFileOK(New System.IO.FileInfo(xmlPath)) Then
                        'error in the cdf file
                        Exit Sub
                    End If
                    Dim cdefLocal As ComponentDefinition = CacheUtils.CreateComponentDefinition(xmlPath)
                    If cdefLocal Is Nothing Then
                        Exit Sub
                    End If
                    ' check if Type is Page
                    If cdefLocal.GetSelfAttribute("Type", Nothing) = "Page" Then
                        Dim layoutname As String = ""
                        If cdefLocal.IsSelfAttributeExisting("MasterLayout") Then
                            layoutname = cdefLocal.GetSelfAttribute("MasterLayout", Nothing)
                            layoutname = layoutname.ToLowerInvariant()
                            ' MasterLayout is lower-cased before the test, so PopupMaster and
                            ' myPOPUPlayout both leave the page unchanged.
                            If layoutname.Contains("popup") Then Exit Sub
                        End If
                        ' Check if the page requires a master page.
                        ' If this is a top level page then set a default master page if want to use one

                        If DeviceSize = Cdf.Constants.DeviceSizeEnum.Small Then
                            ' Mobile pages only get the mobile default top master: when
                            ' TopMasterLayout is absent and the option is not empty, it is set,
                            ' the file is written and the method ends. Otherwise nothing is
                            ' written for a mobile page and the Exit Sub after this block is
                            ' reached.
                            Dim DefaultTopLevelMobileMasterPage As String = AppInfoSettings.Current.GetOptionString("DefaultTopLevelMasterPageMobile", "NewPageOptions/MasterPages", "", Cdf.Constants.DeviceSizeEnum.Large)
                            If (Not cdefLocal.IsSelfAttributeExisting("TopMasterLayout")) AndAlso DefaultTopLevelMobileMasterPage <> "" Then
                                cdefLocal.CreateOrUpdateSelfAttribute("TopMasterLayout", DefaultTopLevelMobileMasterPage)
                                cdefLocal.PrintToFile(xmlPath)
                                Exit Sub
                            End If
                        Else
                            Dim DefaultTopLevelMasterPage As String = AppInfoSettings.Current.GetOptionString("DefaultTopLevelMasterPage", "NewPageOptions/MasterPages", "", Cdf.Constants.DeviceSizeEnum.Large)
                            ' The TopMasterLayout set here reaches the file only together with the
                            ' layout at the end of this branch, which is written when
                            ' DotNetScriptMgr has been set by a prolog or a styled cell.
                            If (Not cdefLocal.IsSelfAttributeExisting("TopMasterLayout")) AndAlso DefaultTopLevelMasterPage <> "" Then
                                cdefLocal.CreateOrUpdateSelfAttribute("TopMasterLayout", DefaultTopLevelMasterPage)
                            End If

                            'Get DefinitionInterface type object so that it can be init
                            Dim layoutxml As String = cdefLocal.GetLayoutDefinition()
                            If layoutxml Is Nothing Or layoutxml.Trim() = "" Then Exit Sub
                            Dim layout As LayoutDefinition = LayoutDefinition.GetLayoutFromString(layoutxml)
                            If layout Is Nothing Then Exit Sub

                            ' initialize each layout object
                            For Each datalayoutObject As DataLayout In layout.Layout

                                If datalayoutObject.Type = LayoutType.Prolog Then
                                    ' make the shared folder paths in the prolog relative
                                    If datalayoutObject.Prolog IsNot Nothing Then
                                        ' Only the two casings ~/Shared/ and ~/shared/ are made
                                        ' relative; the flag is set for any prolog, even when
                                        ' neither appears.
                                        datalayoutObject.Prolog.Value = datalayoutObject.Prolog.Value.Replace("~/Shared/", "../Shared/").Replace("~/shared/", "../shared/")
                                        DotNetScriptMgr = True
                                    End If
                                End If

                                For Each RowControl As RowControl In datalayoutObject.Row

                                    For Each ColCntrl As ColumnControl In RowControl.Cell
                                        ' remove specific attributes or change specific attributes
                                        Dim colspanValue As String = ColCntrl.GetAttributeValue("colspan")
                                        Dim rowspanValue As String = ColCntrl.GetAttributeValue("rowspan")
                                        Dim classID As String = ColCntrl.GetAttributeValue("class")
                                        ' Cells with an empty or unlisted class keep their
                                        ' attributes, and only the span normalisation below
                                        ' applies to them.
                                        Select Case classID
                                            Case ""

                                            ' Each styled case below first clears every cell
                                            ' attribute, then adds the replacement SharePoint
                                            ' class and any inline style or alignment, and marks
                                            ' the page as changed.
                                            Case "dh"
                                                ColCntrl.CellAttributes = Nothing
                                                ColCntrl.AddAttribute("class", "ms-pagebottommargin")
                                                ColCntrl.AddAttribute("style", "height:30px;")
                                                DotNetScriptMgr = True

                                            Case "dheci"
                                                ColCntrl.CellAttributes = Nothing
                                                ColCntrl.AddAttribute("width", "20px")
                                                ColCntrl.AddAttribute("valign", "middle")
                                                DotNetScriptMgr = True

                                            Case "dhb"
                                                ColCntrl.CellAttributes = Nothing
                                                ColCntrl.AddAttribute("class", "ms-pagebottommargin")
                                                ColCntrl.AddAttribute("align", "left")
                                                DotNetScriptMgr = True

                                            Case "dht"
                                                ColCntrl.CellAttributes = Nothing
                                                ColCntrl.AddAttribute("class", "ms-pagebottommargin")
                                                ColCntrl.AddAttribute("style", "font-family:Verdana,Geneva,ms sans serif;font-size:11px;font-weight:bold;padding-bottom:0px;text-align:left;text-transform:uppercase;vertical-align:middle;")
                                                DotNetScriptMgr = True

                                            Case "dher"
                                                ColCntrl.CellAttributes = Nothing
                                                DotNetScriptMgr = True

                                            Case "dhel"
                                                ColCntrl.CellAttributes = Nothing
                                                DotNetScriptMgr = True

                                            Case "pr"
                                                ColCntrl.CellAttributes = Nothing
                                                ColCntrl.AddAttribute("class", "ms-mwstitlearealine")
                                                DotNetScriptMgr = True

                                            Case "thcnb"
                                                ColCntrl.CellAttributes = Nothing
                                                ColCntrl.AddAttribute("class", "ms-mwstitlearealine")
                                                ColCntrl.AddAttribute("style", "border-bottom:1px solid #CCCCCC; border-right:1px solid #CCCCCC; border-top:1px solid #CCCCCC;padding:3px;font-size:10px;font-weight:bold;vertical-align:top;")
                                                DotNetScriptMgr = True

                                            Case "thcwb"
                                                ColCntrl.CellAttributes = Nothing
                                                ColCntrl.AddAttribute("class", "ms-mwstitlearealine")
                                                ColCntrl.AddAttribute("style", "border-bottom:1px solid #CCCCCC; border-right:1px solid #CCCCCC; border-top:1px solid #CCCCCC;padding:3px;font-size:10px;font-weight:bold;vertical-align:top;")
                                                DotNetScriptMgr = True

                                            Case "thc"
                                                ColCntrl.CellAttributes = Nothing
                                                ColCntrl.AddAttribute("class", "ms-mwstitlearealine")
                                                ColCntrl.AddAttribute("style", "border-bottom:1px solid #CCCCCC; border-right:1px solid #CCCCCC; border-top:1px solid #CCCCCC;padding:3px;font-size:10px;font-weight:bold;vertical-align:top;")
                                                ColCntrl.AddAttribute("scope", "col")
                                                DotNetScriptMgr = True

                                            ' Panel corner cells lose their content as well as
                                            ' their attributes.
                                            Case "panelTL", "panelTR"
                                                ColCntrl.CellAttributes = Nothing
                                                ColCntrl.Value = Nothing
                                                DotNetScriptMgr = True

                                        End Select

                                        ' An empty span value counts as 1. Example: a cell with no
                                        ' colspan and rowspan "2" ends with no colspan attribute
                                        ' and rowspan="2"; a cell with colspan="1" loses that
                                        ' attribute even when its class matched no case.
                                        If colspanValue = "" Then colspanValue = "1"
                                        If rowspanValue = "" Then rowspanValue = "1"

                                        If colspanValue = "1" Then
                                            ColCntrl.RemoveAttribute("colspan")
                                        Else
                                            ColCntrl.AddOrUpdateAttribute("colspan", colspanValue)
                                        End If

                                        If rowspanValue = "1" Then
                                            ColCntrl.RemoveAttribute("rowspan")
                                        Else
                                            ColCntrl.AddOrUpdateAttribute("rowspan", rowspanValue)
                                        End If
                                    Next
                                Next

                            Next

                            ' The layout is serialised back into the definition and the file
                            ' rewritten only when something above set DotNetScriptMgr.
                            If DotNetScriptMgr AndAlso layout IsNot Nothing Then
                                layoutxml = layout.GetXMLstring()
                                cdefLocal.SetLayoutDefinition(layoutxml, True)
                                cdefLocal.PrintToFile(xmlPath)
                            End If
                        End If

                        ' Pages end here whether or not anything was written.
                        Exit Sub

                    ElseIf cdefLocal.GetSelfAttribute("Type", Nothing) = "Master" Then
                        ' do not convert popup pages
                        If Not String.IsNullOrEmpty(cdefLocal.GetSelfAttribute("Name", Nothing)) AndAlso cdefLocal.GetSelfAttribute("Name", Nothing).ToLowerInvariant().Contains("popup") Then
                            ' Master names containing popup in any casing are skipped.
                            Exit Sub
                        End If

                        ' Only masters without SubType or with SubType DotNet are converted;
                        ' masters already marked SharePointNested or SharePointDefault are left
                        ' untouched and nothing is written.
                        Dim setSubTypeToSPNested As Boolean = False
                        If Not cdefLocal.IsSelfAttributeExisting("SubType") OrElse cdefLocal.GetSelfAttribute("SubType", Nothing) = "DotNet" Then
                            setSubTypeToSPNested = True
                        End If

                        'Need to set this for some old master pages which were not set correctly
                        'Need to set the subtype
                        If setSubTypeToSPNested Then
                            ' The new SubType reaches the file only with the layout write below;
                            ' if the layout definition is empty or cannot be parsed, nothing is
                            ' saved.
                            cdefLocal.CreateOrUpdateSelfAttribute("SubType", "SharePointNested")

                            ' find the template master layout that matches this master page
                            Dim delimiter As Char() = New Char() {"/"c, "\"c}
                            ' The template is matched by the master's own file name. Example: a
                            ' master stored as HorizontalMenu.xml looks for a template path ending
                            ' in HorizontalMenu.xml, compared after lower-casing both.
                            Dim filename As String = Path.GetFileName(xmlPath)
                            'Get DefinitionInterface type object so that it can be init
                            Dim layoutxml As String = cdefLocal.GetLayoutDefinition()
                            If Not layoutxml Is Nothing AndAlso layoutxml.Trim() <> "" Then
                                'get layout
                                Dim layout As LayoutDefinition = LayoutDefinition.GetLayoutFromString(layoutxml)
                                If Not layout Is Nothing Then
                                    'now get template cdef
                                    Dim DeviceSizeAttr As String = cdefLocal.GetSelfAttribute("DeviceSize", Nothing)
                                    Dim templateCdef As Cdf.ComponentDefinition = Nothing
                                    Dim templateFile As String
                                    ' A DeviceSize attribute matching Small, as tested here,
                                    ' selects the mobile template folder; anything else uses the
                                    ' standard one. EndsWith is a plain suffix test, so
                                    ' OtherHorizontalMenu.xml also matches HorizontalMenu.xml, and
                                    ' the first match in Directory.GetFiles order wins.
                                    If Not String.IsNullOrEmpty(DeviceSizeAttr) AndAlso DeviceSizeAttr.ToLowerInvariant.Equals(StringUtils.InvariantLCase("Small")) Then
                                        For Each templateFile In System.IO.Directory.GetFiles(templateMobileFolder)
                                            If templateFile.ToLowerInvariant.EndsWith(filename.ToLowerInvariant) Then
                                                templateCdef = CacheUtils.GetComponentDefinition(templateFile)
                                                Exit For
                                            End If
                                        Next
                                    Else
                                        For Each templateFile In System.IO.Directory.GetFiles(templateFolder)
                                            If templateFile.ToLowerInvariant.EndsWith(filename.ToLowerInvariant) Then
                                                templateCdef = CacheUtils.GetComponentDefinition(templateFile)
                                                Exit For
                                            End If
                                        Next
                                    End If

                                    'assume the horizontal menu master is the top level template
                                    If templateCdef Is Nothing Then
                                        ' When no template has the same name, the
                                        ' HorizontalMenu.xml template of the standard folder is
                                        ' used, for mobile masters too.
                                        For Each templateFile In System.IO.Directory.GetFiles(templateFolder)
                                            If templateFile.ToLowerInvariant.EndsWith("HorizontalMenu.xml".ToLowerInvariant) Then
                                                templateCdef = CacheUtils.GetComponentDefinition(templateFile)
                                                Exit For
                                            End If
                                        Next
                                    End If

                                    'now assume any .xml file will be the template scheme
                                    If templateCdef Is Nothing Then
                                        ' Last fallback: the first .xml file in the standard
                                        ' folder. If that folder has none, templateCdef stays
                                        ' Nothing and the layout is saved without a new prolog.
                                        For Each templateFile In System.IO.Directory.GetFiles(templateFolder)
                                            If templateFile.ToLowerInvariant.EndsWith(".xml".ToLowerInvariant) Then
                                                templateCdef = CacheUtils.GetComponentDefinition(templateFile)
                                                Exit For
                                            End If
                                        Next
                                    End If

                                    If Not templateCdef Is Nothing Then
                                        Dim templatelayoutxml As String = templateCdef.GetLayoutDefinition()
                                        If Not templatelayoutxml Is Nothing AndAlso templatelayoutxml.Trim() <> "" Then
                                            ' Tokens in the template layout that are replaced
                                            ' below before the template is parsed.
                                            Dim targetID As String = "{ContentPlaceHolderId_PlaceHolderMain}"
                                            Dim targetID_Title As String = "{ContentPlaceHolderId_PlaceHolderPageTitle}"
                                            'if contentplaceholderid found in the template, insert that into the SP version

                                            Dim plId As String = "PlaceHolderMain"
                                            'check if this entry is found in template (it hopefully will be)
                                            Dim sid As String = AppInfoSettings.Current.GetOptionString("ContentPlaceHolderId_PlaceHolderMain", "NewPageOptions/MasterPages", "", Cdf.Constants.DeviceSizeEnum.Large)
                                            ' The placeholder IDs default to PlaceHolderMain and
                                            ' PlaceHolderPageTitle and take the configured option
                                            ' values only when those are not blank.
                                            If Not IsNothing(sid) AndAlso sid.Trim() <> "" Then
                                                plId = AppInfoSettings.Current.GetOptionString("ContentPlaceHolderId_PlaceHolderMain", "NewPageOptions/MasterPages", "", Cdf.Constants.DeviceSizeEnum.Large)
                                            End If

                                            Dim ajaxscriptmgr As String = ""
                                            Dim targetID_ScriptMgr As String = ""
                                            targetID_ScriptMgr = "{PlaceHolderScriptManager}"
                                            ajaxscriptmgr = "&amp;lt;asp:ScriptManager ID=""scriptManager1"" runat=""server"" EnablePartialRendering=""True"" EnablePageMethods=""True"" EnableScriptGlobalization=""True"" EnableScriptLocalization=""True"" /&amp;gt;"
                                            ' The text is kept one entity level deep because it
                                            ' goes into layout XML. &amp;lt;asp:ScriptManager
                                            ' becomes &lt;asp:ScriptManager, and /&amp;gt; becomes
                                            ' /&gt;.
                                            ajaxscriptmgr = ajaxscriptmgr.Replace("&amp;", "&")

                                            Dim addScriptManager As Boolean = AppInfoSettings.Current.GetOptionBoolean("AddScriptManager", "NewPageOptions/MasterPages", True)

                                            ' The ScriptManager text is dropped only when the
                                            ' AddScriptManager option is off and the application
                                            ' is already marked SP2010; in every other case the
                                            ' template receives it.
                                            If Not addScriptManager AndAlso AppInfoSettings.Current.GetSPType() = SharedUtils.SharePointType.SP2010 Then
                                                ajaxscriptmgr = ""
                                            End If

                                            Dim plId_Title As String = "PlaceHolderPageTitle"
                                            sid = AppInfoSettings.Current.GetOptionString("ContentPlaceHolderId_PlaceHolderPageTitle", "NewPageOptions/MasterPages", "", Cdf.Constants.DeviceSizeEnum.Large)
                                            If Not IsNothing(sid) AndAlso sid.Trim() <> "" Then
                                                plId_Title = AppInfoSettings.Current.GetOptionString("ContentPlaceHolderId_PlaceHolderPageTitle", "NewPageOptions/MasterPages", "", Cdf.Constants.DeviceSizeEnum.Large)
                                            End If

                                            ' {ProjectTemplate} takes the application's Name
                                            ' option and {IE_Compatibility} the string from
                                            ' ApplicationFunctions; all replacements work on the
                                            ' raw template text before it is parsed.
                                            templatelayoutxml = templatelayoutxml.Replace("{ProjectTemplate}", AppInfoSettings.Current.GetOptionString("Name", Nothing, "", Cdf.Constants.DeviceSizeEnum.Large)).Replace("{IE_Compatibility}", ApplicationFunctions.GetIECompatibilityString())
                                            templatelayoutxml = templatelayoutxml.Replace(targetID, plId).Replace(targetID_Title, plId_Title)
                                            templatelayoutxml = templatelayoutxml.Replace(targetID_ScriptMgr, ajaxscriptmgr)
                                            ' The mobile script placeholder is removed without
                                            ' replacement.
                                            templatelayoutxml = templatelayoutxml.Replace("{PlaceHolderScriptMobile}", "")
                                            ' Unlike the script manager text, this text goes in
                                            ' with its &amp; sequences as written.
                                            templatelayoutxml = templatelayoutxml.Replace("{PlaceHolderBrowserLocation}", "&amp;lt;input type=""hidden"" name=""lanrodex_geo_location"" id=""lanrodex_geo_location"" value=""&amp;lt;%= BaseFormulaUtils.GetBrowserLocationForHiddenField() %&amp;gt;"" /&amp;gt;" & vbCrLf & _
                                                                         "&amp;lt;script type=""text/javascript""&amp;gt;" & vbCrLf & _
                                                                         "&amp;lt;!--" & vbCrLf & _
                                                                         "LANRODEX_GeolocationInit();" & vbCrLf & _
                                                                         "//--&amp;gt;" & vbCrLf & _
                                                                         "&amp;lt;/script&amp;gt;")

                                            ' only replace prolog
                                            Dim templatelayout As LayoutDefinition = LayoutDefinition.GetLayoutFromString(templatelayoutxml)
                                            ' Only the prolog and epilog are copied from the
                                            ' template; the master's other layouts stay as they
                                            ' were.
                                            If Not templatelayout Is Nothing Then
                                                Dim templatedatalayout As DataLayout = templatelayout.GetLayoutByType(LayoutType.Prolog)
                                                If Not templatedatalayout Is Nothing Then
                                                    ' If the master itself has no prolog layout, this
                                                    ' access throws and the outer Catch leaves the file
                                                    ' unwritten.
                                                    layout.GetLayoutByType(LayoutType.Prolog).Prolog.Value = templatedatalayout.Prolog.Value
                                                    layout.GetLayoutByType(LayoutType.Prolog).Epilog.Value = templatedatalayout.Epilog.Value
                                                End If
                                            End If
                                        End If

                                    End If

                                    'Write the new definition to the XML file.
                                    layoutxml = layout.GetXMLstring()
                                    ' The master is written even when no template was found,
                                    ' carrying at least the SubType change.
                                    cdefLocal.SetLayoutDefinition(layoutxml, True)
                                    cdefLocal.PrintToFile(xmlPath)
                                End If
                            End If
                        End If

                    ElseIf cdefLocal.GetSelfAttribute("Type", Nothing) = "Menu" Then
                        ' Menus are rewritten according to MenuType and MenuOrientation; the
                        ' layout is written back whenever it parses, even when neither type
                        ' matched.
                        Dim layoutxml As String = cdefLocal.GetLayoutDefinition()
                        If Not layoutxml Is Nothing AndAlso layoutxml.Trim() <> "" Then
                            'get layout
                            Dim layout As LayoutDefinition = LayoutDefinition.GetLayoutFromString(layoutxml)
                            If Not layout Is Nothing Then
                                ' Multi-level menus are reshaped by orientation; an orientation
                                ' other than Horizontal or Vertical leaves the layout unchanged
                                ' before it is written.
                                If cdefLocal.IsSelfAttributeExisting("MenuType") AndAlso cdefLocal.GetSelfAttribute("MenuType", Nothing) = "MultiLevelMenu" Then
                                    Dim menuOrientation As String = cdefLocal.GetSelfAttribute("MenuOrientation", Nothing)
                                    If menuOrientation = "Horizontal" Then
                                        For Each datalayout As DataLayout In layout.Layout
                                            Dim hasmenus As Boolean = False
                                            ' DeletedRowAbove remembers the index of a spacer row
                                            ' to drop, -1 meaning none; a single value holds it,
                                            ' so only the last matching row in the table is
                                            ' dropped.
                                            Dim DeletedRowAbove As Integer = -1
                                            Dim CurrentRow As Integer = -1

                                            For Each rowObject As RowControl In datalayout.Row
                                                CurrentRow += 1

                                                ' Per-row list of cell indexes to drop, and the
                                                ' index of the cell holding asp:Menu, -1 until one
                                                ' is seen in this row.
                                                Dim columnsToRemoveInThisRow As New List(Of Integer)
                                                Dim CurrentCol As Integer = -1
                                                Dim MenuColumnToRemove As Integer = -1

                                                For Each colObject As ColumnControl In rowObject.Cell
                                                    CurrentCol += 1

                                                    ' Drops the cell right after the menu cell when it
                                                    ' shows the right menu edge image; this needs the
                                                    ' menu cell at a positive index. Example: cells
                                                    ' [left edge, menu, right edge] give the menu at 1,
                                                    ' cell 2 is marked here and cell 0 at the menu step,
                                                    ' leaving the menu cell alone with colspan 3.
                                                    If MenuColumnToRemove > 0 AndAlso MenuColumnToRemove = CurrentCol - 1 Then
                                                        If colObject.Value.ToLowerInvariant().Contains("MLMmenuEdgeR.gif".ToLowerInvariant()) Then
                                                            columnsToRemoveInThisRow.Add(CurrentCol)
                                                        End If
                                                    End If

                                                    ' The cell markup is parsed, each top-level tag goes
                                                    ' through ProcessMenuValue, and the result replaces
                                                    ' the cell value; a Nothing document makes ToString
                                                    ' throw and the Catch skips the whole file.
                                                    If colObject.Value.ToLowerInvariant().Contains("asp:menu") Then
                                                        Dim aspxParser As Parser.ASPXParser
                                                        Dim aspxDocument As Parser.Document

                                                        aspxParser = New Parser.ASPXParser
                                                        aspxParser.Parse(colObject.Value)
                                                        aspxDocument = aspxParser.GetRoot()

                                                        If Not aspxDocument Is Nothing AndAlso Not aspxDocument.ChildTags Is Nothing AndAlso aspxDocument.ChildTags.Count > 0 Then
                                                            For Each tag As Parser.Tag In aspxDocument.ChildTags
                                                                ProcessMenuValue(tag, DeviceSize)
                                                            Next
                                                        End If

                                                        colObject.Value = aspxDocument.ToString()
                                                        ' The cell attributes are replaced so the menu cell
                                                        ' spans the three columns the edge cells took and
                                                        ' carries the SharePoint navigation container class.
                                                        colObject.CellAttributes = Nothing
                                                        colObject.AddAttribute("colspan", "3")
                                                        colObject.AddAttribute("class", "ms-topnavContainer")
                                                        hasmenus = True
                                                        ' The left edge is dropped only when the menu sits
                                                        ' in column 1 and column 0 shows the left edge
                                                        ' image.
                                                        If CurrentCol = 1 AndAlso rowObject.Cell(0).Value.ToLowerInvariant().Contains("MLMmenuEdgeL.gif".ToLowerInvariant()) Then
                                                            columnsToRemoveInThisRow.Add(0)
                                                        End If
                                                        MenuColumnToRemove = CurrentCol
                                                    ElseIf colObject.Value.ToLowerInvariant().Contains("../Images/space.gif".ToLowerInvariant()) AndAlso colObject.GetAttributeValue("class") = "menu_bot_bg" AndAlso CurrentRow > 0 Then
                                                        DeletedRowAbove = CurrentRow
                                                    End If

                                                    'Fix the classes
                                                    If colObject.GetAttributeValue("class") = "MLMmenuAlign" Then
                                                        'remove cell level align
                                                        colObject.CellAttributes = Nothing
                                                    End If
                                                Next

                                                'Remove columns here
                                                If columnsToRemoveInThisRow.Count > 0 Then
                                                    ' The row is rebuilt without the marked cells; if
                                                    ' every cell were marked, the row is left unchanged
                                                    ' instead of being emptied.
                                                    Dim afterColumnList As New List(Of ColumnControl)
                                                    For iterator As Integer = 0 To rowObject.Cell.Length - 1
                                                        If Not columnsToRemoveInThisRow.Contains(iterator) Then
                                                            afterColumnList.Add(rowObject.Cell(iterator))
                                                        End If
                                                    Next
                                                    If afterColumnList.Count > 0 Then
                                                        rowObject.Cell = afterColumnList.ToArray()
                                                    End If
                                                End If
                                            Next

                                            ' Tables with at least one asp:Menu cell get the menu
                                            ' class on the table itself.
                                            If hasmenus Then
                                                datalayout.AddAttribute("class", "LANRODEXMenu")
                                            End If

                                            'remove table level align attribute
                                            If Not datalayout.TableAttributes Is Nothing AndAlso datalayout.TableAttributes.Length > 0 Then
                                                ' Tried only when the table has attributes, to take
                                                ' the MLMmenuAlign class off the table.
                                                datalayout.RemoveAttribute("class", "MLMmenuAlign")
                                            End If

                                            ' Index 0 cannot be marked, since the test required a
                                            ' row after the first; if dropping would leave no
                                            ' rows, the table keeps all of them.
                                            If DeletedRowAbove > 0 Then
                                                Dim afterRowsList As New List(Of RowControl)
                                                For iterator As Integer = 0 To datalayout.Row.Length - 1
                                                    If iterator <> DeletedRowAbove Then
                                                        afterRowsList.Add(datalayout.Row(iterator))
                                                    End If
                                                Next
                                                If afterRowsList.Count > 0 Then
                                                    datalayout.Row = afterRowsList.ToArray()
                                                End If
                                            End If
                                        Next

                                    ElseIf menuOrientation = "Vertical" Then
                                        For Each datalayout As DataLayout In layout.Layout
                                            Dim hasmenus As Boolean = False
                                            ' This list holds row indexes: each row containing a
                                            ' vertical menu edge cell is dropped after the loop.
                                            Dim columnsToRemoveList As New List(Of Integer)
                                            Dim currentRow As Integer = -1
                                            For Each rowObject As RowControl In datalayout.Row
                                                currentRow += 1

                                                For Each colObject As ColumnControl In rowObject.Cell
                                                    ' The class-based cleanup applies only to non-mobile
                                                    ' menus; mobile menus get just the markup rewrite
                                                    ' below.
                                                    If DeviceSize <> Cdf.Constants.DeviceSizeEnum.Small Then
                                                        Select Case colObject.GetAttributeValue("class")
                                                            Case "MLMmenuVAlign"
                                                                'remove cell level align
                                                                colObject.CellAttributes = Nothing
                                                            ' A row is recorded once, however many edge cells it
                                                            ' holds.
                                                            Case "MLMmveTL", "MLMmveT", "MLMmveTR", "MLMmveBL", "MLMmveB", "MLMmveBR"
                                                                'record the row that contains these menu edge classes
                                                                If Not columnsToRemoveList.Contains(currentRow) Then
                                                                    columnsToRemoveList.Add(currentRow)
                                                                End If
                                                        End Select
                                                    End If

                                                    If colObject.Value.ToLowerInvariant().Contains("asp:menu") Then
                                                        Dim aspxParser As Parser.ASPXParser
                                                        Dim aspxDocument As Parser.Document

                                                        aspxParser = New Parser.ASPXParser
                                                        aspxParser.Parse(colObject.Value)
                                                        aspxDocument = aspxParser.GetRoot()

                                                        If Not aspxDocument Is Nothing AndAlso Not aspxDocument.ChildTags Is Nothing AndAlso aspxDocument.ChildTags.Count > 0 Then
                                                            For Each tag As Parser.Tag In aspxDocument.ChildTags
                                                                ProcessMenuValue(tag, DeviceSize)
                                                            Next
                                                        End If

                                                        colObject.Value = aspxDocument.ToString()
                                                        If DeviceSize <> Cdf.Constants.DeviceSizeEnum.Small Then
                                                            colObject.AddAttribute("class", "ms-topnavContainer")
                                                        End If
                                                        hasmenus = True
                                                    End If
                                                Next
                                            Next

                                            ' Non-mobile only: the table is marked and the edge
                                            ' rows dropped; a table whose rows are all edge rows
                                            ' keeps them.
                                            If DeviceSize <> Cdf.Constants.DeviceSizeEnum.Small Then
                                                If hasmenus Then
                                                    datalayout.AddAttribute("class", "LANRODEXMenu")
                                                End If
                                                If columnsToRemoveList.Count > 0 Then
                                                    Dim afterList As New List(Of RowControl)
                                                    For i As Integer = 0 To datalayout.Row.Length - 1
                                                        If Not columnsToRemoveList.Contains(i) Then
                                                            afterList.Add(datalayout.Row(i))
                                                        End If
                                                    Next
                                                    If afterList.Count > 0 Then
                                                        datalayout.Row = afterList.ToArray()
                                                    End If
                                                End If
                                            End If
                                        Next
                                    End If
                                ElseIf cdefLocal.IsSelfAttributeExisting("MenuType") AndAlso cdefLocal.GetSelfAttribute("MenuType", Nothing) = "Menu" Then
                                    For Each datalayout As DataLayout In layout.Layout

                                        'delete the left and right menu edge columns
                                        Dim menuRowsToRemoveList As New List(Of Integer)
                                        Dim menuRowPositionY As Integer = -1
                                        For Each rowObject As RowControl In datalayout.Row
                                            menuRowPositionY += 1
                                            Dim menuColPositionX As Integer = -1
                                            Dim menuDefinedPosition As New List(Of Integer)
                                            For Each colObject As ColumnControl In rowObject.Cell
                                                menuColPositionX += 1

                                                ' Cells showing the left or right edge image, in any
                                                ' casing, or with class mveL are collected for
                                                ' removal from this row.
                                                If colObject.Value.ToLowerInvariant().Contains("menuedgel.gif") OrElse colObject.Value.ToLowerInvariant().Contains("menuedger.gif") OrElse colObject.GetAttributeValue("class") = "mveL" Then
                                                    menuDefinedPosition.Add(menuColPositionX)
                                                End If

                                                ' Rows holding a corner edge class are recorded once
                                                ' each for removal; Continue For moves on to the
                                                ' next cell.
                                                Select Case colObject.GetAttributeValue("class")
                                                    Case "mveTL", "mveTR", "mveBL", "mveBR"
                                                        'record the row that contains these menu edge classes
                                                        If menuRowsToRemoveList.Contains(menuRowPositionY) Then
                                                            Continue For
                                                        End If
                                                        menuRowsToRemoveList.Add(menuRowPositionY)
                                                        Continue For

                                                    ' The background cell is stretched to full width and
                                                    ' emptied.
                                                    Case "mbbg"
                                                        ' change the left and right menu bg columns to take the entire screen
                                                        colObject.CellAttributes = Nothing
                                                        colObject.AddAttribute("style", "width: 100%;")
                                                        colObject.Value = ""

                                                    Case "menus"
                                                        colObject.CellAttributes = Nothing
                                                        colObject.AddAttribute("class", "ms-topnavContainer")

                                                    Case "menusV"
                                                        colObject.CellAttributes = Nothing
                                                        colObject.AddAttribute("class", "ms-topnavContainer")
                                                End Select
                                            Next
                                            ' Removes the edge cells of this row; if that would
                                            ' empty the row it stays as it was.
                                            If menuDefinedPosition.Count > 0 Then
                                                'Remove all columns with positions in menuPositions
                                                Dim filteredList As New List(Of ColumnControl)
                                                For i As Integer = 0 To rowObject.Cell.Length - 1
                                                    If Not menuDefinedPosition.Contains(i) Then
                                                        filteredList.Add(rowObject.Cell(i))
                                                    End If
                                                Next
                                                If filteredList.Count > 0 Then
                                                    rowObject.Cell = filteredList.ToArray()
                                                End If
                                            End If

                                        Next

                                        'delete the rows with the menu edges
                                        If menuRowsToRemoveList.Count > 0 Then
                                            'Remove all rows defined in menuRows
                                            Dim filteredList As New List(Of RowControl)
                                            ' Drops the recorded corner rows, keeping all rows if
                                            ' none would remain.
                                            For i As Integer = 0 To datalayout.Row.Length - 1
                                                If Not menuRowsToRemoveList.Contains(i) Then
                                                    filteredList.Add(datalayout.Row(i))
                                                End If
                                            Next
                                            If filteredList.Count > 0 Then
                                                datalayout.Row = filteredList.ToArray()
                                            End If
                                        End If

                                    Next

                                End If

                                'Write the new definition to the XML file.
                                layoutxml = layout.GetXMLstring()
                                ' Written back even when neither menu type matched, with the
                                ' layout as parsed.
                                cdefLocal.SetLayoutDefinition(layoutxml, True)
                                cdefLocal.PrintToFile(xmlPath)

                            End If
                        End If
                    End If
                ElseIf xmlPath.ToLowerInvariant().EndsWith(".sitemap") Then
                    'change this page's url. it should go to the nested layouts folder
                    Dim aspxParser As Parser.ASPXParser
                    Dim aspxDocument As Parser.Document

                    ' The .sitemap file is parsed as markup, and each top-level tag with its
                    ' descendants goes through ProcessSiteMapNode.
                    aspxParser = New Parser.ASPXParser
                    aspxParser.ParseFile(xmlPath)
                    aspxDocument = aspxParser.GetRoot()

                    For Each tag As Parser.Tag In aspxDocument.ChildTags
                        ProcessSiteMapNode(tag)
                    Next
                    ' The file is written as UTF-8 only when the text differs from what is on
                    ' disk, so unchanged site maps are not rewritten.
                    If Not PageUtils.AreFileAndStringIdentical(xmlPath, aspxDocument.ToString()) Then
                        SharedUtils.WriteTextFile(xmlPath, aspxDocument.ToString(), False, True, "UTF8")
                    End If
                End If
            Catch ex As Exception
                'ignore
            End Try
        End If
    End Sub


    ''' <summary>
    ''' Adjusts files already converted for SP2007 to SP2010 styles. Non-mobile pages get theme
    ''' classes on header and title cells, SharePointNested masters lose their ScriptManager tag
    ''' when AddScriptManager is off, and non-mobile menus get new static style classes or lose
    ''' container classes. Blank and missing paths, non-.xml files and definitions failing IsFileOK
    ''' are skipped, and exceptions are swallowed.
    ''' </summary>
    Private Shared Sub ConvertPageFromWAPSP2007ToWAPSP2010(ByVal xmlPath As String, ByVal templateFolder As String)
        ' Set when a page cell or master prolog changes; it gates the write for pages and masters,
        ' while menus are written regardless.
        Dim MenuChanged As Boolean = False
        If xmlPath IsNot Nothing Then
            If xmlPath.Trim() = "" Then Exit Sub
            If Not File.Exists(xmlPath) Then Exit Sub

            Try
                If (xmlPath.ToLowerInvariant().EndsWith(".xml")) Then
                    If Not Cdf.ComponentDefinition.IsFileOK(New System.IO.FileInfo(xmlPath)) Then
                        'error in the cdf file
                        Exit Sub
                    End If
                    Dim cdefLocal As ComponentDefinition = CacheUtils.CreateComponentDefinition(xmlPath)
                    If cdefLocal Is Nothing Then
                        Exit Sub
                    End If

                    ' check if Type is Page
                    If cdefLocal.GetSelfAttribute("Type", Nothing) = "Page" Then
                        'Do not update mobile pages
                        Dim DeviceSize As Cdf.Constants.DeviceSizeEnum = PageUtils.GetMasterPageDeviceSize(xmlPath, True)
                        ' Mobile pages are skipped entirely.
                        If DeviceSize = Cdf.Constants.DeviceSizeEnum.Small Then
                            Exit Sub
                        End If

                        Dim layoutname As String = ""
                        If cdefLocal.IsSelfAttributeExisting("MasterLayout") Then
                            layoutname = cdefLocal.GetSelfAttribute("MasterLayout", Nothing)
                            layoutname = layoutname.ToLowerInvariant()
                            If layoutname.Contains("popup") Then Exit Sub
                        End If

                        'Get DefinitionInterface type object so that it can be init
                        Dim layoutxml As String = cdefLocal.GetLayoutDefinition()
                        If layoutxml Is Nothing Or layoutxml.Trim() = "" Then Exit Sub
                        Dim layout As LayoutDefinition = LayoutDefinition.GetLayoutFromString(layoutxml)
                        If layout Is Nothing Then Exit Sub

                        ' initialize each layout object
                        For Each datalayoutObject As DataLayout In layout.Layout
                            For Each RowControl As RowControl In datalayoutObject.Row
                                For Each ColCntrl As ColumnControl In RowControl.Cell
                                    ' remove specific attributes or change specific attributes
                                    Dim classID As String = ColCntrl.GetAttributeValue("class")
                                    Select Case classID
                                        ' Cells with either bottom margin class: when the value
                                        ' contains "header" in any casing they get the theme class
                                        ' plus dh and lose their inline style, otherwise the class
                                        ' is removed. Example: a cell showing "Header Text" ends
                                        ' with class "ms-rteThemeBackColor-3-0 dh".
                                        Case "ms-pagebottommargin", "ms-pagebottommargin dh"
                                            If ColCntrl.Value.ToLowerInvariant().Contains("Header".ToLowerInvariant()) Then
                                                ColCntrl.UpdateAttribute("class", "ms-rteThemeBackColor-3-0 dh")
                                                ColCntrl.RemoveAttribute("style")
                                            Else
                                                ColCntrl.RemoveAttribute("class")
                                            End If
                                            MenuChanged = True

                                        Case ""
                                        ' The empty case above does nothing; title line cells get
                                        ' the theme class unless they hold a GEN:PANEL tag,
                                        ' matched without case.
                                        Case "ms-mwstitlearealine"
                                            If Not ColCntrl.Value.ToLowerInvariant().Contains("GEN:PANEL".ToLowerInvariant()) Then
                                                ColCntrl.UpdateAttribute("class", "ms-rteThemeBackColor-3-0")
                                                MenuChanged = True
                                            End If
                                    End Select

                                Next
                            Next
                        Next

                        If MenuChanged Then
                            If Not layout Is Nothing Then
                                layoutxml = layout.GetXMLstring()
                                cdefLocal.SetLayoutDefinition(layoutxml, True)
                                cdefLocal.PrintToFile(xmlPath)
                            End If
                        End If


                        ' Pages end here whether or not anything was written.
                        Exit Sub
                    ElseIf cdefLocal.GetSelfAttribute("Type", Nothing) = "Master" Then
                        ' do not convert popup pages
                        If Not String.IsNullOrEmpty(cdefLocal.GetSelfAttribute("Name", Nothing)) AndAlso cdefLocal.GetSelfAttribute("Name", Nothing).ToLowerInvariant().Contains("popup") Then
                            Exit Sub
                        End If

                        ' Masters are changed only when the AddScriptManager option is off and
                        ' SubType is SharePointNested; with the option on, or SubType missing,
                        ' DotNet or SharePointDefault, the master is left as it is.
                        Dim AddScriptManager As Boolean = AppInfoSettings.Current.GetOptionBoolean("AddScriptManager", "NewPageOptions/MasterPages", True)

                        If AddScriptManager Then
                            Exit Sub
                        End If

                        If Not cdefLocal.IsSelfAttributeExisting("SubType") Then
                            Exit Sub
                        End If

                        Dim SubTypeValue As String = cdefLocal.GetSelfAttribute("SubType", Nothing)
                        If SubTypeValue = "DotNet" Then
                            Exit Sub
                        ElseIf SubTypeValue = "SharePointDefault" Then
                            Exit Sub
                        ElseIf SubTypeValue = "SharePointNested" Then

                            ' Remove the script manager tag if it exists
                            Dim LayoutDef As String = cdefLocal.GetLayoutDefinition()
                            If Not LayoutDef Is Nothing AndAlso LayoutDef.Trim() <> "" Then
                                'Generate a LayoutDefinition object based on the XML
                                Dim layout As LayoutDefinition = LayoutDefinition.GetLayoutFromString(LayoutDef)

                                If Not layout Is Nothing Then
                                    ' If the master has no prolog layout this access throws and
                                    ' the Catch leaves the file unchanged.
                                    Dim Prolog As String = layout.GetLayoutByType(LayoutType.Prolog).Prolog.Value
                                    Dim aspxParser As New Parser.ASPXParser
                                    aspxParser.Parse(Prolog)

                                    Dim aspxDocument As Parser.Document = aspxParser.GetRoot()
                                    If Not aspxDocument Is Nothing AndAlso Not aspxDocument.ChildTags Is Nothing AndAlso aspxDocument.ChildTags.Count > 0 Then
                                        ' At most one ScriptManager tag is removed, the first one
                                        ' found depth-first.
                                        If RemoveScriptManagerFromTag(aspxDocument.ChildTags) Then
                                            MenuChanged = True
                                        End If
                                    End If

                                    ' The prolog is replaced by the reserialised markup and the
                                    ' file written only when a tag was removed.
                                    If MenuChanged Then
                                        layout.GetLayoutByType(LayoutType.Prolog).Prolog.Value = aspxDocument.ToString()
                                        LayoutDef = layout.GetXMLstring()
                                        cdefLocal.SetLayoutDefinition(LayoutDef, True)
                                        cdefLocal.PrintToFile(xmlPath)
                                    End If
                                End If
                            End If

                            Exit Sub
                        End If
                    ElseIf cdefLocal.GetSelfAttribute("Type", Nothing) = "Menu" Then
                        'Do not update mobile menus
                        Dim DeviceSize As Cdf.Constants.DeviceSizeEnum = PageUtils.GetMasterPageDeviceSize(xmlPath, True)
                        ' Mobile menus are skipped.
                        If DeviceSize = Cdf.Constants.DeviceSizeEnum.Small Then
                            Exit Sub
                        End If

                        Dim layoutxml As String = cdefLocal.GetLayoutDefinition()
                        If Not layoutxml Is Nothing AndAlso layoutxml.Trim() <> "" Then
                            'Generate a LayoutDefinition object based on the XML
                            Dim layout As LayoutDefinition = LayoutDefinition.GetLayoutFromString(layoutxml)

                            If Not layout Is Nothing Then
                                If cdefLocal.IsSelfAttributeExisting("MenuType") AndAlso cdefLocal.GetSelfAttribute("MenuType", Nothing) = "MultiLevelMenu" Then

                                    'Get the menu orientation and update script values
                                    Dim menuOrientation As String = cdefLocal.GetSelfAttribute("MenuOrientation", Nothing)
                                    ' Horizontal menus: each asp:Menu cell gets new static style
                                    ' classes and is reset to a plain cell spanning three columns.
                                    If menuOrientation = "Horizontal" Then
                                        'conversion is needed for "Simple Horizontal Menu"
                                        For Each datalayout As DataLayout In layout.Layout
                                            For Each rowObject As RowControl In datalayout.Row
                                                For Each colObject As ColumnControl In rowObject.Cell
                                                    'Look for "asp:Menu" and change the styles
                                                    If colObject.Value.ToLowerInvariant().Contains("asp:menu") Then
                                                        Dim aspxParser As Parser.ASPXParser
                                                        Dim aspxDocument As Parser.Document

                                                        aspxParser = New Parser.ASPXParser
                                                        aspxParser.Parse(colObject.Value)
                                                        aspxDocument = aspxParser.GetRoot()

                                                        If Not aspxDocument Is Nothing AndAlso Not aspxDocument.ChildTags Is Nothing AndAlso aspxDocument.ChildTags.Count > 0 Then
                                                            For Each tag As Parser.Tag In aspxDocument.ChildTags
                                                                ProcessMenuValueFromSP2007ToSP2010(tag)
                                                            Next
                                                        End If

                                                        colObject.Value = aspxDocument.ToString()
                                                        colObject.CellAttributes = Nothing
                                                        colObject.AddAttribute("colspan", "3")
                                                    End If
                                                Next
                                            Next
                                        Next
                                    ElseIf menuOrientation = "Vertical" Then
                                        'conversion is needed for "Simple Vertical Menu"
                                        For Each datalayout As DataLayout In layout.Layout

                                            For Each rowObject As RowControl In datalayout.Row
                                                ' Vertical menus: asp:Menu cells lose all attributes
                                                ' and get the same style update, without a colspan.
                                                For Each colObject As ColumnControl In rowObject.Cell
                                                    'Look for "asp:Menu" and change the styles
                                                    If colObject.Value.ToLowerInvariant().Contains("asp:menu") Then
                                                        'remove cell level align
                                                        colObject.CellAttributes = Nothing
                                                        Dim aspxParser As Parser.ASPXParser
                                                        Dim aspxDocument As Parser.Document

                                                        aspxParser = New Parser.ASPXParser
                                                        aspxParser.Parse(colObject.Value)
                                                        aspxDocument = aspxParser.GetRoot()

                                                        If Not aspxDocument Is Nothing AndAlso Not aspxDocument.ChildTags Is Nothing AndAlso aspxDocument.ChildTags.Count > 0 Then
                                                            For Each tag As Parser.Tag In aspxDocument.ChildTags
                                                                ProcessMenuValueFromSP2007ToSP2010(tag)
                                                            Next
                                                        End If

                                                        colObject.Value = aspxDocument.ToString()
                                                    End If
                                                Next
                                            Next
                                        Next
                                    End If
                                ElseIf cdefLocal.IsSelfAttributeExisting("MenuType") AndAlso cdefLocal.GetSelfAttribute("MenuType", Nothing) = "Menu" Then
                                    For Each datalayout As DataLayout In layout.Layout
                                        For Each rowObject As RowControl In datalayout.Row
                                            For Each colObject As ColumnControl In rowObject.Cell
                                                'remove the menu container classes
                                                Select Case colObject.GetAttributeValue("class")
                                                    ' Container cells with any of these three classes
                                                    ' lose all attributes.
                                                    Case "ms-topnavContainer"
                                                        colObject.CellAttributes = Nothing
                                                    Case "menus"
                                                        colObject.CellAttributes = Nothing
                                                    Case "menusV"
                                                        colObject.CellAttributes = Nothing
                                                End Select
                                            Next
                                        Next
                                    Next
                                End If
                                'Write the new definition to the XML file.
                                layoutxml = layout.GetXMLstring()
                                ' Menu definitions are written whenever their layout parses, even
                                ' when no cell matched.
                                cdefLocal.SetLayoutDefinition(layoutxml, True)
                                cdefLocal.PrintToFile(xmlPath)
                            End If
                        End If
                    End If
                End If
            Catch ex As Exception
                'Ignore
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Searches the tag tree depth-first and removes the first start tag whose prefix is asp and
    ''' local name scriptmanager, both compared without case. It returns True right after the
    ''' removal, so the loop does not continue over the changed collection; children are searched
    ''' only under start tags.
    ''' </summary>
    Private Shared Function RemoveScriptManagerFromTag(ByRef tags As Parser.TagCollection) As Boolean
        For Each tag As Parser.Tag In tags
            If tag.TagType = Parser.TagType.StartTag Then
                If Not String.IsNullOrEmpty(tag.Prefix) AndAlso tag.Prefix.ToLower(System.Globalization.CultureInfo.InvariantCulture) = "asp" AndAlso tag.LocalName.ToLowerInvariant() = "scriptmanager" Then
                    tags.Remove(tag)
                    Return True
                End If
                ' The recursive call works on the child collection, so a match deeper down is
                ' removed from its own parent's collection.
                If tag.ChildTags.Count > 0 AndAlso RemoveScriptManagerFromTag(tag.ChildTags) Then
                    Return True
                End If
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Rewrites site map URLs for the _layouts location of the application, for this tag and every
    ''' descendant. Tags that are not siteMapNode start tags are left as they are and only their
    ''' children are visited.
    ''' </summary>
    Public Shared Sub ProcessSiteMapNode(ByRef tag As Parser.Tag)
        If tag Is Nothing Then
            Return
        End If
        If tag.TagType = Parser.TagType.StartTag AndAlso tag.LocalName.ToLowerInvariant() = "siteMapNode".ToLowerInvariant() Then
            If Not tag.Attributes("url") Is Nothing Then
                'Process the url
                Dim NewUrl As String = tag.Attributes("url").Value.Replace("\", "/")
                ' Backslashes become slashes first. URLs already containing ~/_layouts/ in any
                ' casing are kept; app-relative and parent-relative URLs get the prefix. Example:
                ' for application Sales, ~/Orders/List.aspx and ../Orders/List.aspx both become
                ' ~/_layouts/Sales/Orders/List.aspx; an absolute http URL only has its slashes
                ' normalised.
                If Not NewUrl.ToLowerInvariant.Contains("~/_layouts/") Then
                    ' fix this url if it is a URL to a file in the App itself.
                    If NewUrl.StartsWith("~/") Then
                        NewUrl = NewUrl.Replace("~/", "~/_layouts/" & ApplicationFunctions.GetApplicationName() & "/")
                    ElseIf NewUrl.StartsWith("../") Then
                        NewUrl = NewUrl.Replace("../", "~/_layouts/" & ApplicationFunctions.GetApplicationName() & "/")
                    End If
                End If
                ' The value is written back even when nothing changed.
                tag.Attributes("url").Value = NewUrl
            End If

            'Process the imageURL
            If Not tag.Attributes("imageUrl") Is Nothing Then
                Dim NewBullet = tag.Attributes("imageUrl").Value
                ' The MLMBullet1.gif bullet is removed; other images under ../Images move under
                ' _layouts. Example: ../Images/Arrow.gif becomes
                ' ~/_layouts/Sales/Images/Arrow.gif.
                If NewBullet.ToLowerInvariant().Contains("MLMBullet1.gif".ToLowerInvariant()) Then
                    'Remove the default bullet
                    tag.Attributes.Remove("imageUrl")
                ElseIf NewBullet.ToLowerInvariant().StartsWith("../Images".ToLowerInvariant()) Then
                    'Change the path
                    NewBullet = NewBullet.Replace("..", "~/_layouts/" & ApplicationFunctions.GetApplicationName())
                    tag.Attributes("imageUrl").Value = NewBullet
                End If
            End If
        End If

        ' Children are visited for every tag, so nested siteMapNode elements are reached at any
        ' depth.
        If tag.HasChildTags Then
            For Each sub_tag As Parser.Tag In tag.ChildTags
                ProcessSiteMapNode(sub_tag)
            Next
        End If
    End Sub

    ''' <summary>
    ''' For each asp:Menu start tag in the tree, sets CssClass to ms-rteImage-4 on the
    ''' StaticHoverStyle, StaticMenuItemStyle and StaticSelectedStyle child tags that exist; missing
    ''' style tags are not created. An exception ends the walk of the current tag's subtree only,
    ''' since each recursive call has its own Try.
    ''' </summary>
    Private Shared Sub ProcessMenuValueFromSP2007ToSP2010(ByRef tag As Parser.Tag)
        Try
            If tag.TagType = Parser.TagType.StartTag Then
                If Not tag.Prefix Is Nothing AndAlso tag.Prefix.Trim() <> "" AndAlso tag.Prefix.ToLower(System.Globalization.CultureInfo.InvariantCulture) = "asp" AndAlso tag.LocalName.ToLowerInvariant() = "menu" Then
                    If tag.HasChildTags AndAlso Not tag.ChildTags.Item("StaticHoverStyle") Is Nothing Then
                        Dim tag_StaticHoverStyle As Parser.Tag = tag.ChildTags.Item("StaticHoverStyle")
                        UpdateAttribute(tag_StaticHoverStyle, "CssClass", "ms-rteImage-4")
                    End If

                    If tag.HasChildTags AndAlso Not tag.ChildTags.Item("StaticMenuItemStyle") Is Nothing Then
                        Dim tag_StaticMenuItemStyle As Parser.Tag = tag.ChildTags.Item("StaticMenuItemStyle")
                        UpdateAttribute(tag_StaticMenuItemStyle, "CssClass", "ms-rteImage-4")
                    End If

                    If tag.HasChildTags AndAlso Not tag.ChildTags.Item("StaticSelectedStyle") Is Nothing Then
                        Dim tag_StaticSelectedStyle As Parser.Tag = tag.ChildTags.Item("StaticSelectedStyle")
                        UpdateAttribute(tag_StaticSelectedStyle, "CssClass", "ms-rteImage-4")
                    End If
                End If
            End If

            ' Children are visited for every tag, so menus nested anywhere in the cell markup are
            ' reached.
            If tag.HasChildTags Then
                For Each sub_tag As Parser.Tag In tag.ChildTags
                    ProcessMenuValueFromSP2007ToSP2010(sub_tag)
                Next
            End If
        Catch ex As Exception
            Return
        End Try
    End Sub

    'This should be called just for the xmls. Not for .aspx and .ascx pages.
    Private Shared Sub ProcessMenuValue(ByRef tag As Parser.Tag, ByVal deviceSize As Cdf.Constants.DeviceSizeEnum)
        ' Rewrites asp:Menu tags in this tree for SharePoint navigation styles and prefixes
        ' SiteMapDataSource providers with the application name, then recurses into children. An
        ' exception silently ends the walk of the current subtree only.
        Try
            If tag.TagType = Parser.TagType.StartTag Then
                ' The asp prefix is compared without case; tags with other or no prefixes are only
                ' descended into.
                If Not tag.Prefix Is Nothing AndAlso tag.Prefix.Trim() <> "" AndAlso tag.Prefix.ToLower(System.Globalization.CultureInfo.InvariantCulture) = "asp" Then

                    If tag.LocalName.ToLowerInvariant() = "menu" Then
                        'Look for a style with the id of the style and then update attribute
                        If deviceSize <> Cdf.Constants.DeviceSizeEnum.Small Then
                            ' For non-mobile menus the attributes DynamicHorizontalOffset,
                            ' staticdisplaylevels, StaticSubMenuIndent and CssClass are removed,
                            ' each only when the lookup finds it.
                            If Not tag.Attributes.Item("DynamicHorizontalOffset") Is Nothing Then
                                Dim DynamicHorizontalOffset As Parser.Attribute = tag.Attributes.Item("DynamicHorizontalOffset")
                                tag.Attributes.Remove(DynamicHorizontalOffset.Key)
                            End If

                            If Not tag.Attributes.Item("staticdisplaylevels") Is Nothing Then
                                Dim StaticDisplayLevels As Parser.Attribute = tag.Attributes.Item("staticdisplaylevels")
                                tag.Attributes.Remove(StaticDisplayLevels.Key)
                            End If

                            If Not tag.Attributes.Item("StaticSubMenuIndent") Is Nothing Then
                                Dim StaticSubMenuIndent As Parser.Attribute = tag.Attributes.Item("StaticSubMenuIndent")
                                tag.Attributes.Remove(StaticSubMenuIndent.Key)
                            End If

                            If Not tag.Attributes.Item("CssClass") Is Nothing Then
                                Dim cssClass As Parser.Attribute = tag.Attributes.Item("CssClass")
                                tag.Attributes.Remove(cssClass.Key)
                            End If

                            ' Style children are handled only when the menu already has child
                            ' tags; a menu written without any gets no style tags from this block.
                            If tag.HasChildTags Then
                                Dim newTag As Parser.Tag
                                Dim endScript As Parser.Tag
                                ' Each of the seven style tags follows one pattern: an existing
                                ' child gets its CssClass set through UpdateAttribute; otherwise a
                                ' start and end tag of that name are built with the menu tag as
                                ' parent and the start tag gets the class. The classes are
                                ' ms-topNavHover, ms-topnav, ms-topNavHover, ms-topNavFlyOuts,
                                ' ms-topNavFlyOutsHover, ms-topNavFlyOutsSelected and
                                ' ms-topnavselected, in block order.
                                If tag.ChildTags.Item("StaticHoverStyle") Is Nothing Then
                                    newTag = New Parser.Tag(tag, Parser.TagType.StartTag)
                                    newTag.Name = "StaticHoverStyle"
                                    endScript = New Parser.Tag(tag, Parser.TagType.EndTag)
                                    endScript.Name = newTag.Name

                                    UpdateAttribute(newTag, "CssClass", "ms-topNavHover")
                                Else
                                    Dim tag_toupdate As Parser.Tag = tag.ChildTags.Item("StaticHoverStyle")
                                    UpdateAttribute(tag_toupdate, "CssClass", "ms-topNavHover")
                                End If

                                ' StaticMenuItemStyle also gets ItemSpacing 0px; the existing tag
                                ' is fetched again before the second update.
                                If tag.ChildTags.Item("StaticMenuItemStyle") Is Nothing Then
                                    newTag = New Parser.Tag(tag, Parser.TagType.StartTag)
                                    newTag.Name = "StaticMenuItemStyle"
                                    endScript = New Parser.Tag(tag, Parser.TagType.EndTag)
                                    endScript.Name = newTag.Name

                                    UpdateAttribute(newTag, "CssClass", "ms-topnav")
                                    UpdateAttribute(newTag, "ItemSpacing", "0px")
                                Else
                                    Dim tag_toupdate As Parser.Tag = tag.ChildTags.Item("StaticMenuItemStyle")
                                    UpdateAttribute(tag_toupdate, "CssClass", "ms-topnav")
                                    tag_toupdate = tag.ChildTags.Item("StaticMenuItemStyle")
                                    UpdateAttribute(tag_toupdate, "ItemSpacing", "0px")
                                End If

                                ' DynamicMenuStyle also gets BorderWidth 1px, with the same second
                                ' lookup before the extra update.
                                If tag.ChildTags.Item("DynamicMenuStyle") Is Nothing Then
                                    newTag = New Parser.Tag(tag, Parser.TagType.StartTag)
                                    newTag.Name = "DynamicMenuStyle"
                                    endScript = New Parser.Tag(tag, Parser.TagType.EndTag)
                                    endScript.Name = newTag.Name

                                    UpdateAttribute(newTag, "CssClass", "ms-topNavHover")
                                    UpdateAttribute(newTag, "BorderWidth", "1px")
                                Else
                                    Dim tag_toupdate As Parser.Tag = tag.ChildTags.Item("DynamicMenuStyle")
                                    UpdateAttribute(tag_toupdate, "CssClass", "ms-topNavHover")
                                    tag_toupdate = tag.ChildTags.Item("DynamicMenuStyle")
                                    UpdateAttribute(tag_toupdate, "BorderWidth", "1px")
                                End If

                                If tag.ChildTags.Item("DynamicMenuItemStyle") Is Nothing Then
                                    newTag = New Parser.Tag(tag, Parser.TagType.StartTag)
                                    newTag.Name = "DynamicMenuItemStyle"
                                    endScript = New Parser.Tag(tag, Parser.TagType.EndTag)
                                    endScript.Name = newTag.Name

                                    UpdateAttribute(newTag, "CssClass", "ms-topNavFlyOuts")
                                Else
                                    Dim tag_toupdate As Parser.Tag = tag.ChildTags.Item("DynamicMenuItemStyle")
                                    UpdateAttribute(tag_toupdate, "CssClass", "ms-topNavFlyOuts")
                                End If

                                If tag.ChildTags.Item("DynamicHoverStyle") Is Nothing Then
                                    newTag = New Parser.Tag(tag, Parser.TagType.StartTag)
                                    newTag.Name = "DynamicHoverStyle"
                                    endScript = New Parser.Tag(tag, Parser.TagType.EndTag)
                                    endScript.Name = newTag.Name

                                    UpdateAttribute(newTag, "CssClass", "ms-topNavFlyOutsHover")
                                Else
                                    Dim tag_toupdate As Parser.Tag = tag.ChildTags.Item("DynamicHoverStyle")
                                    UpdateAttribute(tag_toupdate, "CssClass", "ms-topNavFlyOutsHover")
                                End If

                                If tag.ChildTags.Item("DynamicSelectedStyle") Is Nothing Then
                                    newTag = New Parser.Tag(tag, Parser.TagType.StartTag)
                                    newTag.Name = "DynamicSelectedStyle"
                                    endScript = New Parser.Tag(tag, Parser.TagType.EndTag)
                                    endScript.Name = newTag.Name
                                    UpdateAttribute(newTag, "CssClass", "ms-topNavFlyOutsSelected")
                                Else
                                    Dim tag_toupdate As Parser.Tag = tag.ChildTags.Item("DynamicSelectedStyle")
                                    UpdateAttribute(tag_toupdate, "CssClass", "ms-topNavFlyOutsSelected")
                                End If

                                If tag.ChildTags.Item("StaticSelectedStyle") Is Nothing Then
                                    newTag = New Parser.Tag(tag, Parser.TagType.StartTag)
                                    newTag.Name = "StaticSelectedStyle"
                                    endScript = New Parser.Tag(tag, Parser.TagType.EndTag)
                                    endScript.Name = newTag.Name
                                    UpdateAttribute(newTag, "CssClass", "ms-topnavselected")
                                Else
                                    Dim tag_toupdate As Parser.Tag = tag.ChildTags.Item("StaticSelectedStyle")
                                    UpdateAttribute(tag_toupdate, "CssClass", "ms-topnavselected")
                                End If
                            End If
                        End If
                    ElseIf tag.LocalName.ToLowerInvariant() = "SiteMapDataSource".ToLowerInvariant() Then
                        'In case of the datasource control prepend the app name to the SiteMapProvider
                        If Not tag.Attributes.Item("SiteMapProvider") Is Nothing Then
                            ' Runs for any device size. The prefix test ignores case and mirrors
                            ' the provider renaming in UpdateWebConfigAndSPDefault. Example: for
                            ' application Sales, SiteMapProvider MenuProvider becomes
                            ' SalesMenuProvider.
                            If Not tag.Attributes.Item("SiteMapProvider").Value.ToLowerInvariant().StartsWith(ApplicationFunctions.GetApplicationName().ToLowerInvariant()) Then
                                tag.Attributes.Item("SiteMapProvider").Value = ApplicationFunctions.GetApplicationName() & tag.Attributes.Item("SiteMapProvider").Value
                            End If
                        End If
                    End If
                End If
            End If

            ' Children are processed with the same device size, so nested menus and data sources
            ' are reached.
            If tag.HasChildTags Then
                For Each sub_tag As Parser.Tag In tag.ChildTags
                    ProcessMenuValue(sub_tag, deviceSize)
                Next
            End If
        Catch ex As Exception
            Return
        End Try
    End Sub

    ''' <summary>
    ''' Sets, adds or removes one attribute on a parser tag. A Nothing tag or blank name does
    ''' nothing, and a blank or Nothing value removes the attribute. Otherwise an existing attribute
    ''' is overwritten, or a new Parser.Attribute bound to t is built with this key and value.
    ''' Example: UpdateAttribute(t, "CssClass", "") removes CssClass; with "ms-topnav" it sets it.
    ''' </summary>
    Private Shared Sub UpdateAttribute(ByRef t As Parser.Tag, ByVal AttributeName As String, ByVal AttributeValue As String)
        If Not t Is Nothing AndAlso Not AttributeName Is Nothing AndAlso AttributeName.Trim() <> "" Then
            If t.Attributes.Item(AttributeName) Is Nothing AndAlso AttributeValue IsNot Nothing AndAlso AttributeValue.Trim() <> "" Then
                Dim newAttribute As New Parser.Attribute(t)
                newAttribute.Key = AttributeName
                newAttribute.Value = AttributeValue
            ElseIf AttributeValue Is Nothing OrElse AttributeValue.Trim() = "" Then
                t.RemoveAttribute(AttributeName)
            Else
                t.Attributes.Item(AttributeName).Value = AttributeValue
            End If
        End If
    End Sub

End Class
End Namespace
