' Migrates a generated web application's files on disk to a newer layout and framework. It deletes
' obsolete assemblies, project and solution files, renames old generated code files with a
' ".Backup2005" suffix, rewrites key-capture markup in page files, and updates project references
' and the stored AppInfo settings. Nearly every file change goes through the helpers CopyFile,
' DeleteFile, MoveFileNoBack, WriteFile and the directory helpers, which all branch on TestMode.
' In TestMode they only probe whether a path may be written and add blocked paths to
' ReadOnlyFiles; otherwise they clear read-only attributes and act. The migration routines share
' _appPath as the application root and read the code language, application type and options from
' AppInfoSettings.Current.
Imports System.IO
Imports BaseClasses.Utils
Imports GalvaVik.Designer.SchemaManagement
Imports System.Management
Imports BaseClasses
Imports System.ComponentModel
Imports GalvaVik.Designer.Cdf
Imports System.Text
Imports GalvaVik.DesignerUI
Imports GalvaVik.DesignerUI.CodeParser
Imports GalvaVik.DesignerUI.PageBuilder
Imports GalvaVik.DesignerUI.DesignerTreeView
Imports GalvaVik.Designer
Imports System.Web.UI

Namespace Designer

Partial Friend Class MigrationUtils

#Region "Private Methods"
#Region "Private, executing methods"

#Region "Miscellaneous functions"


    Private Sub MigrateApplicationStructureToNewFramework(ByVal newFW As DesignerSettings.WhichFrameworkVersion)
        '*** Application Framework modifications - compilation related
        Dim appTypeLibFileLibFullName As String
        Dim projFile As String
        Dim codeLang As CodeLanguage
        Dim codeExt As String
        Dim projExt As String
        codeExt = ".vb"
        ' The code extension is later joined with "proj" to form the project file name, so a C#
        ' application named Shop maps to "Shop.csproj" and a VB one to "Shop.vbproj".
        codeLang = AppInfoSettings.Current.GetCodeLanguageFromString
        If codeLang = CodeLanguage.CSharp Then
            codeExt = ".cs"
        End If

        '-----------------------------
        'Delete the TypeLibrary file from ..\bin folder
        appTypeLibFileLibFullName = _appPath & "\bin\" & "System.Web.DataVisualization.Design.dll"
        ' Both data visualization assemblies are removed before the application type is examined,
        ' so every type loses them; DeleteFile ignores paths that do not exist.
        DeleteFile(appTypeLibFileLibFullName)

        '-----------------------------
        'Delete the DataVisualization dll file from ..\bin folder
        Dim reportLibFileLibFullName As String = ""
        reportLibFileLibFullName = _appPath & "\bin\" & "System.Web.DataVisualization.dll"
        DeleteFile(reportLibFileLibFullName)

        ' The application type picks one of two cleanup branches; any other type gets only the two
        ' deletions above.
        Dim appType As SharedUtils.ApplicationProjectType = AppInfoSettings.Current.GetAppType

        ' This branch is for web application projects. Besides the shared cleanup it also rewrites
        ' the compiler and framework settings and rescans the project files.
        If appType = SharedUtils.ApplicationProjectType.WebApplicationForDotNet OrElse appType = SharedUtils.ApplicationProjectType.WebApplicationForDotNet Then
            '-----------------------------
            'Delete very out-dated project files
            'NOTE: We must ensure that files are not broken before working on them in the designer
            'So this is a temporary measure that can go away when the tool is in stable state and there is no 
            'one working with the old obsolete projects or solutions

            'Close the solution file to release the Projects which will be deleted
            VS2005SolutionFile.CloseSolution(False)

            ' The solution was closed just above so that the project and solution files it
            ' references are not held open while they are deleted here.
            projFile = _appPath & "\" & ApplicationFunctions.GetApplicationName & codeExt & "proj"
            DeleteFile(projFile)

            'Delete the solution file from ..\ (app root) folder
            Dim solutionFileFullName As String = _appPath & "\" & ApplicationFunctions.GetApplicationName & ".sln"
            DeleteFile(solutionFileFullName)

            'Delete the DAL project file if it is in root of application
            projFile = Path.Combine(_appPath, "Data Access Layer") & "\" & ApplicationFunctions.GetApplicationName & ".Data" & codeExt & "proj"
            ' The layer project files live in their own subfolders, e.g. "<app>\Data Access
            ' Layer\Shop.Data.csproj" and "<app>\Business Layer\Shop.Business.csproj" for a C#
            ' application named Shop.
            If File.Exists(projFile) Then
                'Delete file even if it is read-only
                DeleteFile(projFile)
            End If

            projFile = Path.Combine(_appPath, "Business Layer") & "\" & ApplicationFunctions.GetApplicationName & ".Business" & codeExt & "proj"
            If File.Exists(projFile) Then
                'Delete file even if it is read-only
                DeleteFile(projFile)
            End If

            '--------------------------------------------------
            'Delete AjaxControlToolkit.dll from \bin folder
            Dim ajaxControlToolkitFileLibFullName As String = _appPath & "\bin\" & "AjaxControlToolkit.dll"
            ' The toolkit and extensions assemblies are removed from bin, presumably to be
            ' supplied again by CopyMissingProjectFiles further down.
            DeleteFile(ajaxControlToolkitFileLibFullName)

            Dim installedAjaxControlToolkitFileLibFullName As String = _appPath & "\bin\" & "System.Web.Extensions.dll"
            DeleteFile(installedAjaxControlToolkitFileLibFullName)

            '--------------------------------------------------
            'Delete BaseClasses dll file from \bin folder
            Dim baseClassesFileLibFullName As String = _appPath & "\bin\" & "BaseClasses.dll"
            DeleteFile(baseClassesFileLibFullName)


            If AppInfoSettings.Current.GetAppType() = SharedUtils.ApplicationProjectType.WebSite Then
                Dim baseAppPageFileFullName As String = _appPath & "\Shared\" & "BaseApplicationPage" & codeExt
                DeleteFile(baseAppPageFileFullName)
            End If

            'Remove possible lingering AjaxControlToolkit.resources.dll in ..\bin folders
            Try
                ' Directory.GetDirectories throws when the bin folder is missing. The empty Catch
                ' below then ends the whole sweep silently and the migration continues.
                Dim binDirs() As String = Directory.GetDirectories(_appPath & "\bin")
                Dim binDirPath As String
                Dim binFilePaths() As String
                Dim binFilePath As String

                For Each binDirPath In binDirs
                    binFilePaths = Directory.GetFiles(binDirPath)

                    For Each binFilePath In binFilePaths
                        ' Both sides are lower-cased with the invariant culture, so the match
                        ' ignores case. This finds satellite resource assemblies in culture
                        ' subfolders such as bin\fr.
                        If StringUtils.InvariantLCase(binFilePath).EndsWith(StringUtils.InvariantLCase("AjaxControlToolkit.resources.dll")) Then
                            DeleteFile(binFilePath)
                        End If
                    Next

                    'Delete the directory if is empty
                    binFilePaths = Directory.GetFiles(binDirPath)
                    ' The file list is read again after the deletions, so a culture folder emptied
                    ' by them is removed. DeleteDirectory is called non-recursively, so a folder
                    ' that still holds subfolders would throw into the Catch.
                    If binFilePaths.Length = 0 Then
                        DeleteDirectory(binDirPath)
                    End If
                Next
            Catch ex As System.Exception
            End Try

            Dim compileBatFile As String = Path.Combine(_appPath, "CompileApplication.bat")
            Dim compileRspFile As String = Path.Combine(_appPath, "CompileApplication.rsp")
            ' The compile batch and response files are deleted in both modes. In TestMode the
            ' method returns right after, so a dry run never changes settings or project files.
            DeleteFile(compileBatFile)
            DeleteFile(compileRspFile)
            If TestMode Then Return
            Dim newCompiler As String
            Dim compilerValueDC As DesignerSettings.WhichCompilerValue
            Dim codeLanguage2 As CodeLanguage
            Dim newFramework As String

            codeLanguage2 = AppInfoSettings.Current.GetCodeLanguageFromString()

            ' Both VB and C# select the Framework compiler value. Any other language leaves
            ' compilerValueDC at its default enum value.
            If codeLanguage2 = CodeLanguage.VB Then
                compilerValueDC = DesignerSettings.WhichCompilerValue.Framework
            ElseIf codeLanguage2 = CodeLanguage.CSharp Then
                compilerValueDC = DesignerSettings.WhichCompilerValue.Framework
            End If

            newCompiler = DesignerSettings.GetCompilerString(compilerValueDC)

            newFramework = DesignerSettings.GetFrameworkString(newFW)

            ' The compiler and framework strings are stored only for the Large device size.
            ' Together they switch the application to the framework passed in as newFW.
            AppInfoSettings.Current.SetOptionValue("CompilerValue", newCompiler, Nothing, Cdf.Constants.DeviceSizeEnum.Large)
            AppInfoSettings.Current.SetOptionValue("FrameworkVersion", newFramework, Nothing, Cdf.Constants.DeviceSizeEnum.Large)

            ' Project files missing after the deletions are copied back for the Large layout, and
            ' for the Small layout only when the designer tree has a mobile part.
            ProjectUtils.CopyMissingProjectFiles(Cdf.Constants.DeviceSizeEnum.Large)
            If DesignerTreeView.HasMobile() Then
                ProjectUtils.CopyMissingProjectFiles(Cdf.Constants.DeviceSizeEnum.Small)
            End If

            Dim solFile As VS2005SolutionFile = VS2005SolutionFile.Instance()
            Dim codeExtList As String() = New String() {".xml", ".pdf", ".word", ".report", ".rsp", ".scc"}

            'HTML/mobile
            Dim fileExtList As List(Of String) = New List(Of String)
            fileExtList.AddRange(codeExtList)

            Dim projFileExtList As List(Of String) = New List(Of String)
            ' Files with these extensions (the code extension, .aspx and .ascx) are the ones the
            ' scan below treats as project items.
            projFileExtList.Add(codeExt)
            projFileExtList.Add(".aspx")
            projFileExtList.Add(".ascx")

            Dim sourceFilesToBeRemoved As String() = New String() {"DynamicLibrary.vb", "EntityUtils.vb", "IEntityExtended.vb"}
            Dim transientSourceFilesToBeRemoved As List(Of String) = Nothing

            ' When Entity Framework generation is off, the three helper source files are handed to
            ' the scan as files to remove. When it is on, Nothing is passed and they are kept.
            Dim generateEfv2 As Boolean = CBool(AppInfoSettings.Current.GetOptionValue("GenerateEntityFramework", Nothing, Cdf.Constants.DeviceSizeEnum.Large))
            If Not generateEfv2 Then
                transientSourceFilesToBeRemoved = New List(Of String)
                transientSourceFilesToBeRemoved.AddRange(sourceFilesToBeRemoved)
            End If

            ' Only the top-level folders of the application root are listed here;
            ' IsDirectoryExcluded decides which of them are skipped, and ScanForProjectFiles
            ' handles each remaining one.
            Dim scanDirs As String() = Directory.GetDirectories(_appPath, "*", SearchOption.TopDirectoryOnly)

            Dim projFilePaths As List(Of String) = New List(Of String)
            For Each dir As String In scanDirs
                If Not ConvertApplications.IsDirectoryExcluded(dir, _appPath) Then
                    ConvertApplications.ScanForProjectFiles(dir, projFilePaths, projFileExtList, transientSourceFilesToBeRemoved)
                End If
            Next
            ' Project file changes made during the scan are written once, after every folder has
            ' been scanned.
            solFile.SaveAllProjectsChanged()
        ElseIf appType = SharedUtils.ApplicationProjectType.WebSite Then
            ' Website applications repeat the same deletions, but their shared page class lives
            ' under App_Code\Shared, and no settings or project rescan follow.
            projFile = _appPath & "\" & ApplicationFunctions.GetApplicationName & codeExt & "proj"
            DeleteFile(projFile)

            'Delete the solution file from ..\ (app root) folder
            Dim solutionFileFullName As String = _appPath & "\" & ApplicationFunctions.GetApplicationName & ".sln"
            DeleteFile(solutionFileFullName)

            '--------------------------------------------------
            'Delete AjaxControlToolkit.dll from \bin folder
            Dim ajaxControlToolkitFileLibFullName As String = _appPath & "\bin\" & "AjaxControlToolkit.dll"
            DeleteFile(ajaxControlToolkitFileLibFullName)

            Dim installedAjaxControlToolkitFileLibFullName As String = _appPath & "\bin\" & "System.Web.Extensions.dll"
            DeleteFile(installedAjaxControlToolkitFileLibFullName)

            '--------------------------------------------------
            'Delete BaseClasses dll file from \bin folder
            Dim baseClassesFileLibFullName As String = _appPath & "\bin\" & "BaseClasses.dll"
            DeleteFile(baseClassesFileLibFullName)


            If AppInfoSettings.Current.GetAppType() = SharedUtils.ApplicationProjectType.WebSite Then
                Dim baseAppPageFileFullName As String = _appPath & "\App_Code\Shared\" & "BaseApplicationPage" & codeExt
                DeleteFile(baseAppPageFileFullName)
            End If

            'Remove possible lingering AjaxControlToolkit.resources.dll in ..\bin folders
            Try
                ' This is the same culture-folder sweep as in the other branch, with the same
                ' silent handling of any exception.
                Dim binDirs() As String = Directory.GetDirectories(_appPath & "\bin")
                Dim binDirPath As String
                Dim binFilePaths() As String
                Dim binFilePath As String

                For Each binDirPath In binDirs
                    binFilePaths = Directory.GetFiles(binDirPath)

                    For Each binFilePath In binFilePaths
                        If StringUtils.InvariantLCase(binFilePath).EndsWith(StringUtils.InvariantLCase("AjaxControlToolkit.resources.dll")) Then
                            DeleteFile(binFilePath)
                        End If
                    Next

                    'Delete the directory if is empty
                    binFilePaths = Directory.GetFiles(binDirPath)
                    If binFilePaths.Length = 0 Then
                        DeleteDirectory(binDirPath)
                    End If
                Next
            Catch ex As System.Exception
            End Try
        End If

    End Sub
    Private Sub MigrateApplicationStructureFrom2003To2005()

        'Create the App_Code folder
        Dim sharedDirectory As String = _appPath & "\App_Code"
        ' The folders are created with Directory.CreateDirectory directly rather than through a
        ' TestMode-aware helper, so they are created in both modes. CreateDirectory does nothing
        ' when a folder already exists.
        Directory.CreateDirectory(sharedDirectory)
        ShowCreatedMessage(sharedDirectory)

        'Move content of DataAccess folder to App_Code
        Dim sourceDirectory As String = _appPath & "\DataAccess"
        Dim destinationDirectory As String = sharedDirectory & "\Data Access Layer"
        ' The old DataAccess folder becomes App_Code\Data Access Layer, overwriting existing
        ' files. MoveDirectory returns quietly when DataAccess is absent, yet the moved message
        ' below is still shown.
        MoveDirectory(sourceDirectory, destinationDirectory, True)
        ShowMovedFileMessage(sourceDirectory, destinationDirectory)

        'Create the new Business Logic layer folder under the App_Code folder
        Dim blDirectory As String = sharedDirectory & "\Business Layer"
        Directory.CreateDirectory(blDirectory)
        ShowCreatedMessage(blDirectory)

        'Create the new Shared layer folder under the App_Code folder
        Dim sharedPath As String = sharedDirectory & "\Shared"
        Directory.CreateDirectory(sharedPath)
        ShowCreatedMessage(sharedPath)

        'Temporarily delete the project files
        Dim codeLang As CodeLanguage
        Dim codeExtension As String = ".vb"
        codeLang = AppInfoSettings.Current.GetCodeLanguageFromString
        If codeLang = CodeLanguage.CSharp Then
            codeExtension = ".cs"
        End If

        ' The project file name follows the language, e.g. "Shop.vbproj" for VB. The .webinfo
        ' companion below is built by appending to this full path, giving "Shop.vbproj.webinfo".
        Dim csprojFile As String = _appPath & "\" & ApplicationFunctions.GetApplicationName & codeExtension & "proj"
        DeleteFile(csprojFile)

        'Also delete the solution file
        Dim solutionFile As String = _appPath & "\" & ApplicationFunctions.GetApplicationName & ".sln"
        DeleteFile(solutionFile)

        'Also delete project file info item (will be generated when the project file is generated, if this is VSWD project; it works for VWDs)
        Dim projWebInfoFile As String = csprojFile & ".webinfo"
        DeleteFile(projWebInfoFile)

        Dim vsdiscoFile As String = _appPath & "\" & ApplicationFunctions.GetApplicationName & ".vsdisco"
        DeleteFile(vsdiscoFile)

        'Create app_GlobalResources folder and copy *.resx file to it
        Dim globalResourcesDirectory As String = _appPath & "\App_GlobalResources"
        Directory.CreateDirectory(globalResourcesDirectory)
        ShowCreatedMessage(globalResourcesDirectory)

        'Copy resx file to App_GlobalResources
        Dim resxFiles() As System.IO.FileInfo = FileUtils.FindFiles(New DirectoryInfo(_appPath & "\Bin"), ApplicationFunctions.GetApplicationName & "*.resx", False)
        Dim resxFile As System.IO.FileInfo
        Dim sourceResxFile As String
        Dim destResxFile As String

        For Each resxFile In resxFiles
            sourceResxFile = resxFile.FullName
            destResxFile = globalResourcesDirectory & "\" & resxFile.Name
            CopyFile(sourceResxFile, destResxFile)
            ShowCopiedFileMessage(sourceResxFile, destResxFile)
        Next

        '----------------------------
        'Temporarily delete the application dll from the bin folder

        Dim appDllFileFullPath = _appPath & "\Bin\" & ApplicationFunctions.GetApplicationName & ".dll"
        ' The compiled application assembly is deleted last, after the folder layout and resources
        ' have been moved.
        DeleteFile(appDllFileFullPath)

    End Sub

#End Region

#Region "File/Directory modifications"

    Private Sub CopyFileEx(ByVal source As String, ByVal dest As String)
        ' A missing source is skipped silently, whereas calling CopyFile directly would let
        ' File.Copy throw. In TestMode only the destination is checked, because the source is
        ' never altered.
        If File.Exists(source) Then
            'Copy just makes the destination file as if it was just created and might end up with
            'read-only as false regardless of the source file, no need to record it in the status files

            If TestMode Then
                'Included only destination file (dest) as read-only, because source file is not altered
                If Not PageUtils.IsWriteAllowed(dest, False, False, "saved", False) Then ReadOnlyFiles.Add(dest)
            End If

            CopyFile(source, dest)
            ShowCopiedFileMessage(source, dest)
        End If
    End Sub
    Private Sub DeleteDirectory(ByVal directoryPath As String, Optional ByVal recursive As Boolean = False)
        ' A Nothing or blank path is ignored. In TestMode every unwritable entry reported by
        ' IsDirectoryWritable for the folder is collected.
        If directoryPath Is Nothing OrElse directoryPath.Trim() = "" Then Return

        If TestMode Then
            ReadOnlyFiles.AddRange(PageUtils.IsDirectoryWritable(directoryPath, True, False, False, "save", False))
        Else
            ' The read-only flag is cleared first so Directory.Delete can proceed. With the
            ' default recursive = False, Delete throws IOException when the folder is not empty.
            FileUtils.SetDirectoryReadOnly(directoryPath, False)
            Directory.Delete(directoryPath, recursive)
        End If
    End Sub

    Private Sub CopyDirectory(ByVal sourceDirectory As String, ByVal targetDirectory As String, ByVal overwrite As Boolean)
        ' A missing or blank source is ignored. In TestMode only the source tree is probed, not
        ' the target.
        If sourceDirectory Is Nothing OrElse sourceDirectory.Trim() = "" OrElse Not Directory.Exists(sourceDirectory) Then Return
        If TestMode Then
            ReadOnlyFiles.AddRange(PageUtils.IsDirectoryWritable(sourceDirectory, True, False, False, "save", False))
        Else
            FileUtils.CopyDirectory(sourceDirectory, targetDirectory, overwrite)
        End If
    End Sub

    Private Sub MoveDirectory(ByVal sourceDirectory As String, ByVal targetDirectory As String, ByVal overwrite As Boolean)
        ' Unlike CopyDirectory, both the source and the target trees are probed in TestMode,
        ' because a move changes both.
        If sourceDirectory Is Nothing OrElse sourceDirectory.Trim() = "" OrElse Not Directory.Exists(sourceDirectory) Then Return
        If TestMode Then
            ReadOnlyFiles.AddRange(PageUtils.IsDirectoryWritable(sourceDirectory, True, False, False, "save", False))
            ReadOnlyFiles.AddRange(PageUtils.IsDirectoryWritable(targetDirectory, True, False, False, "save", False))
        Else
            FileUtils.MoveDirectory(sourceDirectory, targetDirectory, overwrite)
        End If
    End Sub
    'Copy deletes the destination file first and recreates it as if it is newly
    'created file. Hence there is no need to record it for backup
    Private Sub CopyFile(ByVal sourceFile As String, ByVal destFile As String, Optional ByVal overwrite As Boolean = True)
        ' In TestMode only the destination's writability is checked. Otherwise its read-only flag
        ' is cleared so File.Copy can replace it. When overwrite is False and the destination
        ' exists, File.Copy throws IOException.
        If TestMode Then
            If Not PageUtils.IsWriteAllowed(destFile, False, False, "saved", False) Then ReadOnlyFiles.Add(destFile)
        Else
            FileUtils.SetFileReadOnly(destFile, False)
            If overwrite Then
                If File.Exists(destFile) Then
                    File.Copy(sourceFile, destFile, True)
                Else
                    File.Copy(sourceFile, destFile, False)
                End If
            Else
                File.Copy(sourceFile, destFile, False)
            End If
        End If
    End Sub

    'This one does not create a backup of the file which is being overwritten
    Private Sub MoveFileNoBack(ByVal sourceFile As String, ByVal destFile As String, Optional ByVal recordStatus As Boolean = True)
        ' The move is done as delete, copy, delete rather than File.Move. A deleted existing
        ' destination is always reported, while reporting the source deletion depends on
        ' recordStatus. In TestMode both ends are checked for writability.
        If TestMode Then
            If Not PageUtils.IsWriteAllowed(destFile, False, False, "saved", False) Then ReadOnlyFiles.Add(destFile)
            If Not PageUtils.IsWriteAllowed(sourceFile, False, False, "saved", False) Then ReadOnlyFiles.Add(sourceFile)
        Else
            If File.Exists(destFile) Then
                DeleteFile(destFile, True)
            End If
            CopyFile(sourceFile, destFile)
            DeleteFile(sourceFile, recordStatus)
        End If
    End Sub

    Private Sub DeleteFile(ByVal fileToDelete As String, Optional ByVal recordStatus As Boolean = True)
        ' A missing file is ignored in both modes, so callers may call this without checking
        ' first. The deleted message appears only when recordStatus is True.
        If File.Exists(fileToDelete) Then
            If TestMode Then
                If Not PageUtils.IsWriteAllowed(fileToDelete, False, False, "saved", False) Then ReadOnlyFiles.Add(fileToDelete)
            Else
                'Delete file even if it is read-only
                FileUtils.SetFileReadOnly(fileToDelete, False)
                File.Delete(fileToDelete)
                If recordStatus Then
                    ShowDeletedMessage(fileToDelete)
                End If
            End If
        End If
    End Sub

    Private Sub WriteFile(ByVal filename As String, ByVal text As String, Optional ByVal append As Boolean = False)
        ' The write is skipped when the file already holds exactly this text, and in TestMode an
        ' unwritable file is reported only when its content would really change. Real writes use
        ' UTF-8.
        If TestMode Then
            If Not PageUtils.IsWriteAllowed(filename, False, False, "saved", False) Then
                If Not PageUtils.AreFileAndStringIdentical(filename, text) Then
                    ReadOnlyFiles.Add(filename)
                End If
            End If
        Else
            If Not PageUtils.AreFileAndStringIdentical(filename, text) Then
                SharedUtils.WriteTextFile(filename, text, append, True, "UTF8")
            End If
        End If
    End Sub
#End Region

#Region "Files/directories manipulation"

    Private Sub MigrateDataAccessClassFiles(ByVal linkedTables As List(Of XmlTableDefinition))
        'Remove some redundant classes from DAL
        Dim dalFolder As String = SharedUtils.GetApplicationDirectory() & "\DataAccess\"
        Dim codeLang As CodeLanguage = AppInfoSettings.Current.GetCodeLanguageFromString

        Dim tableBaseClassFileName As String
        Dim recordBaseClassFileName As String
        Dim sqlBaseClassFileName As String
        Dim tableClassFileName As String
        Dim recordClassFileName As String
        Dim sqlClassFileName As String

        Dim tableClassFileNameBkp As String
        Dim recordClassFileNameBkp As String
        Dim sqlClassFileNameBkp As String

        For Each t As XmlTableDefinition In linkedTables
            'Remove actually vestigial base classes from earliest WDs 
            tableBaseClassFileName = dalFolder & NamingPolicy.GetTableAccessBaseClassFileName(t.TableName, codeLang)
            If File.Exists(tableBaseClassFileName) Then
                DeleteFile(tableBaseClassFileName)
                ShowDeletedMessage(tableBaseClassFileName)
            End If

            'BaseRecord
            recordBaseClassFileName = dalFolder & NamingPolicy.GetRecordBaseClassFileName(t.TableName, codeLang)
            If File.Exists(recordBaseClassFileName) Then
                DeleteFile(recordBaseClassFileName)
                ShowDeletedMessage(recordBaseClassFileName)
            End If

            'base sql
            sqlBaseClassFileName = dalFolder & NamingPolicy.GetTableSqlAccessBaseClassFileName(t.TableName, codeLang)
            If File.Exists(sqlBaseClassFileName) Then
                DeleteFile(sqlBaseClassFileName)
                ShowDeletedMessage(sqlBaseClassFileName)
            End If

            'access Class
            tableClassFileName = dalFolder & NamingPolicy.GetTableAccessClassFileName(t.TableName, codeLang)
            ' For a table access file named "X.vb", this yields "X.vb.Backup2005" in the same
            ' DataAccess folder. MoveFileNoBack deletes any earlier backup of that name first.
            tableClassFileNameBkp = tableClassFileName & ".Backup2005"

            'If the file exists use a quiet rename with the suffix
            If File.Exists(tableClassFileName) Then
                MoveFileNoBack(tableClassFileName, tableClassFileNameBkp)
                ShowMovedFileMessage(tableClassFileName, tableClassFileNameBkp)
            End If

            'BaseRecord
            recordClassFileName = dalFolder & NamingPolicy.GetRecordClassFileName(t.TableName, codeLang)
            recordClassFileNameBkp = recordClassFileName & ".Backup2005"

            'If the file exists use a quiet rename with the suffix
            If File.Exists(recordClassFileName) Then
                MoveFileNoBack(recordClassFileName, recordClassFileNameBkp)
                ShowMovedFileMessage(recordClassFileName, recordClassFileNameBkp)
            End If

            'base sql
            sqlClassFileName = dalFolder & NamingPolicy.GetTableSqlAccessClassFileName(t.TableName, codeLang)
            sqlClassFileNameBkp = sqlClassFileName & ".Backup2005"

            'If the file exists use a quiet rename with the suffix
            If File.Exists(sqlClassFileName) Then
                MoveFileNoBack(sqlClassFileName, sqlClassFileNameBkp)
                ShowMovedFileMessage(sqlClassFileName, sqlClassFileNameBkp)
            End If
        Next
    End Sub

    Private Sub MigrateLayoutClassFiles(ByVal htmlFilesToMigrate As System.IO.FileInfo())
        Dim expectedCodeExt As String = "vb"
        Dim codeLang As CodeLanguage = AppInfoSettings.Current.GetCodeLanguageFromString
        ' The extension is written without a leading dot, because it is joined after ".controls.",
        ' ".aspx." or ".ascx.".
        If codeLang = CodeLanguage.CSharp Then expectedCodeExt = "cs"

        Dim fi As System.IO.FileInfo
        Dim controlsFileName As String
        Dim controlsFilePath As String
        Dim controlsFileBkpPath As String
        Dim fileName As String
        Dim aspxFileName As String
        Dim aspxFilePath As String
        Dim aspxFileBkpPath As String
        Dim ascxFileName As String
        Dim ascxFilePath As String
        Dim ascxFileBkpPath As String

        For Each fi In htmlFilesToMigrate
            ' For a page file "Orders.aspx" in a VB application, fileName is "Orders", so
            ' "Orders.controls.vb" becomes "Orders.controls.vb.Backup2005" in the same folder.
            fileName = Path.GetFileNameWithoutExtension(fi.Name)

            'Move the .controls.vb file into a backup
            controlsFileName = fileName & ".controls." & expectedCodeExt
            controlsFilePath = fi.DirectoryName & "\" & controlsFileName
            controlsFileBkpPath = fi.DirectoryName & "\" & controlsFileName & ".Backup2005"

            If File.Exists(controlsFilePath) Then
                MoveFileNoBack(controlsFilePath, controlsFileBkpPath)
                ShowDeletedMessage(controlsFileName)
            End If

            'Move the.aspx.vb file into a backup
            aspxFileName = NamingPolicy.GetSafeCodeBehindClassName(fileName) & ".aspx." & expectedCodeExt
            aspxFilePath = fi.DirectoryName & "\" & aspxFileName
            aspxFileBkpPath = fi.DirectoryName & "\" & aspxFileName & ".Backup2005"

            If File.Exists(aspxFilePath) Then
                MoveFileNoBack(aspxFilePath, aspxFileBkpPath)
                ShowRenamedMessage(aspxFilePath, aspxFileBkpPath)
            End If

            'Move the.ascx.vb file into a backup
            ascxFileName = NamingPolicy.GetSafeCodeBehindClassName(fileName) & ".ascx." & expectedCodeExt
            ascxFilePath = fi.DirectoryName & "\" & ascxFileName
            ascxFileBkpPath = fi.DirectoryName & "\" & ascxFileName & ".Backup2005"

            If File.Exists(ascxFilePath) Then
                MoveFileNoBack(ascxFilePath, ascxFileBkpPath)
                ShowRenamedMessage(ascxFilePath, ascxFileBkpPath)
            End If
        Next
    End Sub


#End Region

#Region "Files/directories content modifications"

    'replacement for ":" should not occur in xmlfiles, and shouldn't occur in cs file because that is done by cdf. 
    Private Sub MigrateHTMLFilesToVS2005(ByVal htmlFilesToMigrate() As System.IO.FileInfo)
        Dim fi As System.IO.FileInfo
        Dim xmlFilePath As String
        Dim changed As Boolean
        Dim fileContentBldr As System.Text.StringBuilder
        Dim fileContentStr As String
        Dim isComponent As Boolean
        Dim xmlStr As String

        For Each fi In htmlFilesToMigrate
            changed = False
            isComponent = False

            ' The companion "<name>.xml" next to the markup file decides the kind of file. When it
            ' is missing, isComponent stays False and the file is handled as a page.
            xmlFilePath = fi.DirectoryName & "\" & Path.GetFileNameWithoutExtension(fi.FullName) & ".xml"
            If File.Exists(xmlFilePath) Then
                xmlStr = CommonUtils.ReadTextFile(xmlFilePath)
                isComponent = Not IsType("Page", xmlStr)
            End If

            fileContentStr = CommonUtils.ReadTextFile(fi.FullName)
            fileContentBldr = New System.Text.StringBuilder(fileContentStr)

            ' The begin and end key-capture tags are fixed in two separate passes over the same
            ' builder. isComponent travels as the string "True" or "False" and is turned back into
            ' a Boolean with CBool.
            If FixKeyCapture(fileContentStr, fileContentBldr, "<%= SystemUtils.GenerateEnterKeyCaptureBeginTag(FindControl(""", "%>", CStr(isComponent)) Then
                changed = True
            End If
            If FixKeyCapture(fileContentStr, fileContentBldr, "<%= SystemUtils.GenerateEnterKeyCaptureEndTag(FindControl(""", "%>", CStr(isComponent)) Then
                changed = True
            End If

            ' The file is rewritten only when a pass reports a change, and WriteFile again skips
            ' the write if the text turns out identical.
            If changed Then
                WriteFile(fi.FullName, fileContentBldr.ToString, False)
                ShowChangedMessage(fi.FullName)
            End If
        Next
    End Sub

    'replacement for ":" should not occur in xmlfiles, and shouldn't occur in cs file because that is done by cdf. 
    Private Function FixKeyCapture(ByVal fileContentStr As String, ByVal fileContentBldr As System.Text.StringBuilder, ByVal startOfKeyCaptureStr As String, ByVal endOfKeyCaptureStr As String, ByVal isComponent As String) As Boolean
        ' Start markers are searched in the unmodified fileContentStr, while every edit goes into
        ' the builder. Index arithmetic therefore stays valid even as replacements change the
        ' builder's length.
        Dim isFileChanged As Boolean = False

        Dim startOfKeyCaptureIndex As Integer = fileContentStr.IndexOf(startOfKeyCaptureStr, StringComparison.InvariantCulture)
        Dim endOfKeyCaptureIndex As Integer
        Dim colonIndex As Integer
        Dim nonConvertedName As String
        Dim convertedName As String

        While startOfKeyCaptureIndex <> -1
            ' Both the end marker "%>" and the first colon are searched from the current start
            ' marker. A missing end marker or no colon anywhere after it ends the whole scan.
            endOfKeyCaptureIndex = fileContentStr.IndexOf(endOfKeyCaptureStr, startOfKeyCaptureIndex, StringComparison.InvariantCulture)
            If endOfKeyCaptureIndex = -1 Then Exit While 'just in case the first case is broken
            colonIndex = fileContentStr.IndexOf(":", startOfKeyCaptureIndex, StringComparison.InvariantCulture)
            If colonIndex = -1 Then Exit While
            ' Only a colon before "%>" belongs to this tag. For FindControl("Panel:Grid")) %>, the
            ' text from the colon up to %> is `:Grid")) `, which becomes `$Grid")) `.
            ' StringBuilder.Replace changes every occurrence of that text in the file, not just
            ' this one.
            If endOfKeyCaptureIndex > colonIndex Then
                nonConvertedName = fileContentStr.Substring(colonIndex, endOfKeyCaptureIndex - colonIndex)
                convertedName = nonConvertedName.Replace(":", "$")
                fileContentBldr.Replace(nonConvertedName, convertedName)
                isFileChanged = True
            End If

            ' The next search begins at this tag's end marker. When the colon lay beyond it,
            ' nothing was changed for this tag and scanning simply moves on.
            startOfKeyCaptureIndex = fileContentStr.IndexOf(startOfKeyCaptureStr, endOfKeyCaptureIndex, StringComparison.InvariantCulture)
        End While

        ' For user controls, every remaining start marker gets "_" appended, so `FindControl("`
        ' becomes `FindControl("_`, and the file counts as changed.
        If CBool(isComponent) AndAlso fileContentBldr.ToString().IndexOf(startOfKeyCaptureStr, StringComparison.InvariantCulture) >= 0 Then
            fileContentBldr.Replace(startOfKeyCaptureStr, startOfKeyCaptureStr & "_")
            isFileChanged = True
        End If

        ' The "$Button" to "$_Button" rewrite does not set isFileChanged. It reaches disk only
        ' when some other change in the file was made.
        If fileContentBldr.ToString().IndexOf("$Button", StringComparison.InvariantCulture) >= 0 Then
            fileContentBldr.Replace("$Button", "$_Button")
        End If

        Return isFileChanged
    End Function


    Private Sub CommentOutWebMethod(ByVal pageClassPath As String, ByVal classname As String, ByVal methodName As String)
        Dim code As String
        Dim parsedContent As CodeParser

        ' The class file is parsed, the named method in the named class is commented out, and the
        ' result is written back through WriteFile, which honours TestMode and skips identical
        ' content.
        code = CommonUtils.ReadTextFile(pageClassPath)
        parsedContent = CodeManager.GetParsedString(code)
        parsedContent.CommentOutMethod(classname, methodName, False, False, False, True)
        code = parsedContent.Contents
        WriteFile(pageClassPath, code)
    End Sub

#End Region

#Region "Projects files modifications"
    Private Sub MigrateBaseClassesReference()
        Dim solFile As VS2005SolutionFile = VS2005SolutionFile.Instance()
        ' Every project of the open solution is visited; in TestMode only the writability of each
        ' project file is recorded.
        If solFile IsNot Nothing AndAlso solFile.ProjectFiles IsNot Nothing Then
            Dim projFiles As VS2005ProjectFile() = solFile.ProjectFiles.ToArray()
            For Each projFile As VS2005ProjectFile In projFiles
                If TestMode Then
                    If Not PageUtils.IsWriteAllowed(projFile.ProjectFileName, False, False, "saved", False) Then
                        ReadOnlyFiles.Add(projFile.ProjectFileName)
                    End If
                ElseIf projFile.IsDllReferenceExist("BaseClasses", Nothing) Then
                    projFile.RemoveDllReference("BaseClasses", Nothing)
                    ' The last AddBuildReference argument is True only when the application's
                    ' framework is v4_5, and False for every other version.
                    If AppInfoSettings.Current.GetFrameworkFromString = DesignerSettings.WhichFrameworkVersion.v4_5 Then
                        projFile.AddBuildReference("BaseClasses, Version=7.0.2.1000, Culture=neutral, processorArchitecture=MSIL", "", False, "..\Bin\BaseClasses.dll", True)
                    Else
                        projFile.AddBuildReference("BaseClasses, Version=7.0.2.1000, Culture=neutral, processorArchitecture=MSIL", "", False, "..\Bin\BaseClasses.dll", False)
                    End If
                    projFile.Save(True, False)
                End If
            Next
        End If
    End Sub
    Private Function AddToFileReferenceAndSave(ByVal fileName As String, ByVal tag As String) As Boolean
        Dim fldrName As String
        Dim type As SharedUtils.ApplicationProjectType
        ' The application type is read from the "ApplicationType" option string and converted to
        ' the enum before it is compared.
        fldrName = AppInfoSettings.Current.GetOptionString("ApplicationType", Nothing, "", Cdf.Constants.DeviceSizeEnum.Large)
        type = SharedUtils.GetAppTypeNum(fldrName)
        Dim appCode As String = ""
        If type = SharedUtils.ApplicationProjectType.WebSite Then
            appCode = "App_Code\"
        End If
        Dim result As Boolean = False

        ' Only web application projects are edited, and the project is chosen as the one that
        ' SelectProjectForFile associates with fileName. For other types, for no matching project,
        ' or in TestMode, the result stays False.
        If (type = SharedUtils.ApplicationProjectType.WebApplicationForDotNet OrElse type = SharedUtils.ApplicationProjectType.WebApplicationForDotNet) Then
            Dim projFile As VS2005ProjectFile
            Dim solFile As VS2005SolutionFile = VS2005SolutionFile.Instance()
            projFile = solFile.SelectProjectForFile(fileName)
            If Not IsNothing(projFile) Then
                If TestMode Then
                    If Not PageUtils.IsWriteAllowed(projFile.ProjectFileName, False, False, "saved", False) Then ReadOnlyFiles.Add(projFile.ProjectFileName)
                Else
                    ' A node named by tag is added under the project's build reference node.
                    ' Because And does not short-circuit, Save runs even when the add failed, and
                    ' the result is True only if both succeed.
                    result = projFile.CreateAndAddNode(tag, projFile.BuildReferenceNode, "")
                    result = result And projFile.Save(True, False)
                End If
            End If
        End If
        Return result
    End Function

    Private Function AddToProjectFileAndSave(ByVal projFilePath As String, ByVal fileName As String, ByVal hintPath As String, ByVal isPrivate As Boolean) As Boolean
        Dim fldrName As String
        Dim type As SharedUtils.ApplicationProjectType
        fldrName = AppInfoSettings.Current.GetOptionString("ApplicationType", Nothing, "", Cdf.Constants.DeviceSizeEnum.Large)
        type = SharedUtils.GetAppTypeNum(fldrName)
        Dim appCode As String = ""
        If type = SharedUtils.ApplicationProjectType.WebSite Then
            appCode = "App_Code\"
        End If
        Dim result As Boolean = False

        If (type = SharedUtils.ApplicationProjectType.WebApplicationForDotNet OrElse type = SharedUtils.ApplicationProjectType.WebApplicationForDotNet) Then
            Dim projFile As VS2005ProjectFile
            Dim solFile As VS2005SolutionFile = VS2005SolutionFile.Instance()
            projFile = solFile.SelectProjectForFile(projFilePath)
            If Not IsNothing(projFile) Then
                If TestMode Then
                    If Not PageUtils.IsWriteAllowed(projFile.ProjectFileName, False, False, "saved", False) Then ReadOnlyFiles.Add(projFile.ProjectFileName)
                Else
                    ' An existing reference with this name is removed first, so the add below
                    ' leaves a single entry carrying the new hint path.
                    If projFile.BuildReferenceExists(fileName) Then projFile.RemoveBuildReference(fileName)
                    result = projFile.AddBuildReference(fileName, "", hintPath, True)
                    result = result And projFile.Save(True, False)
                End If
            End If
        End If
        Return result
    End Function
#End Region

#Region "Register application in the configuration file"

    Private Sub MigrateAppInfoDisplayNameDescription()
        ' Nothing is read or saved in TestMode. Otherwise the current settings are saved first, so
        ' the AppInfo.xml loaded next holds them.
        If TestMode Then Return

        AppInfoSettings.Current.SaveAppSettings()
        Dim appInfoFileName As String = SharedUtils.GetApplicationPath("", "AppInfo.xml", "")
        Dim appInfoOptions As AppwizardOptions = AppwizardOptions.GetFromXML(New System.IO.FileInfo(appInfoFileName))
        ' The options loaded without a file stand as the template, and every template group is
        ' paired with every application group for MigrateAppGroupAndOptionValue.
        Dim templateOptions As AppwizardOptions = AppwizardOptions.GetFromXML()

        For Each oGroup As OptionGroup In templateOptions.optiongroup
            For Each appInfoGroup As OptionGroup In appInfoOptions.optiongroup
                MigrateAppGroupAndOptionValue(oGroup, appInfoGroup)
            Next
        Next

        ' The migrated options are saved into _appPath. The cached settings are then reset and
        ' rebuilt from AppInfo.xml, so later reads through AppInfoSettings.Current come from the
        ' file.
        Dim appSettings As AppInfoSettings = AppInfoSettings.GetApplicationSettings(appInfoOptions)
        appSettings.SaveAppSettings(_appPath)
        AppInfoSettings.Reset()
        AppInfoSettings.CreateApplicationSettings(appInfoFileName, True)
    End Sub
#End Region

#End Region
#End Region


End Class
End Namespace
