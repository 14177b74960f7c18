' Upgrades a generated application's project file, data access sources, page definitions and
' folder layout to the conventions of designer releases 1.6.6 through 2.1.0. Each Migrate_ method
' compares the shared _appVersion field with its own Version thresholds and skips its work when
' the application is already at or past them, so running a method on a newer application changes
' nothing. The steps edit the VS project file, rename or rewrite data access files, patch
' LargeListSelector.xml, move Source, theme and ExportFieldValue content into the application root
' or Shared folder, rewrite text in every migratable file, and finally rebuild the standard pages.
' Progress and per-file outcomes are reported through migration and status messages.
Imports System.Collections.Generic
Imports System.Text
Imports System.IO
Imports System.IO.Path
Imports System.ComponentModel
Imports GalvaVik.Designer.SchemaManagement
Imports GalvaVik.Designer.Cdf
Imports BaseClasses.Utils

Namespace Designer

Partial Friend Class MigrationUtils

    ''' <summary>
    ''' Points the BaseClasses build reference at the application's bin folder for applications
    ''' built before 1.6.6.
    ''' </summary>
    Private Sub Migrate_1_6_6()
        Dim changedAssemblyBuildVersion As New Version(1, 6, 6)
        If _appVersion < changedAssemblyBuildVersion Then
            Dim projFile As VSProjectFile
            Dim origValue As String

            projFile = New VSProjectFile()

            ' Holds the current BaseClasses reference path; when the project has no such reference
            ' this is Nothing and the project is left untouched.
            origValue = projFile.GetBuildReference("BaseClasses")
            If Not IsNothing(origValue) Then
                ' A path that already contains .\bin is kept; any other path, for example one into
                ' a separate library folder, is replaced with .\bin\BaseClasses.dll.
                If origValue.IndexOf(".\bin", StringComparison.InvariantCulture) < 0 Then
                    ' The old reference is removed first so the project ends with a single
                    ' BaseClasses entry rather than two.
                    projFile.RemoveBuildReference("BaseClasses")
                    projFile.AddBuildReference("BaseClasses", "BaseClasses", ".\bin\BaseClasses.dll", False)
                End If
            End If

            ' The project file is written only when one of the calls above reported a change, so
            ' an already-correct project is not rewritten.
            If projFile.DataChanged Then
                projFile.Save(True, False)
            End If

            ' This message is shown for every application below 1.6.6, whether or not the
            ' reference actually needed changing.
            ShowMigrationMessage("Fixed the project file build references to have .\bin\... in the hintpath")
        End If
    End Sub

    Private Sub Migrate_1_6_5()
        Dim changedAssemblyBuildVersion As New Version(1, 6, 5)
    End Sub

    ''' <summary>
    ''' Runs three independent blocks: data access file cleanup and temp file cleanup for
    ''' applications below 2.0.1, and a LargeListSelector.xml patch for applications from 2.0.0 up
    ''' to, but not including, 2.0.2; an application at exactly 2.0.0 gets all three.
    ''' </summary>
    Private Sub Migrate_2_0_1()
        Dim changedAssemblyBuildVersion As New Version(2, 0, 0)
        Dim migratedAssemblyBuildVersion As New Version(2, 0, 1)
        Dim nextMigratedAssemblyBuildVersion As New Version(2, 0, 2)

        If _appVersion < migratedAssemblyBuildVersion Then
            Dim projFile As VSProjectFile
            projFile = New VSProjectFile()

            'move safe.vb files

            Dim buildPath As String
            ' Every file directly in the application's DataAccess folder is examined; subfolders
            ' are not searched.
            buildPath = SharedUtils.GetApplicationDirectory() + "\DataAccess"
            Dim dataAccessFiles As String() = System.IO.Directory.GetFiles(buildPath)


            Dim renamedDataAccessFiles As Boolean = False
            Dim firstTime As Boolean = True
            ' Each file falls into at most one branch because the checks are an ElseIf chain, so
            ' order matters: a file named 1CustomerRecord.safe.vb matches the digit test and is
            ' renamed, never rewritten by the Record.safe.vb branch.
            For Each f As String In dataAccessFiles

                ' Generated .gen.vb files are deleted and dropped from the project only for
                ' applications older than 2.0.0; for 2.0.0 up to 2.0.1 they are left as they are.
                If f.EndsWith(".gen.vb", StringComparison.InvariantCulture) Then
                    If _appVersion < changedAssemblyBuildVersion Then
                        DeleteFile(f, True)
                        projFile.RemoveFileReference(f, False)
                    End If
                ElseIf Char.IsDigit(GetFileName(f)(0)) Or GetFileName(f)(0) = "_" Then
                    renamedDataAccessFiles = True
                ElseIf f.EndsWith("Record.safe.vb", StringComparison.InvariantCulture) Then
                    Dim content As String
                    Dim sourceStr As String
                    Dim targetString As String
                    content = SharedUtils.GetFileContent(f)
                    ' Below 2.0.0 the protected constructor taking SqlTableAccess is removed
                    ' outright by replacing it with an empty string.
                    If _appVersion < changedAssemblyBuildVersion Then
                        sourceStr = "    Protected Friend Sub New(ByVal dbUtils As SqlTableAccess)" & Environment.NewLine & _
                        "        MyBase.New(dbUtils)" & Environment.NewLine & _
                        "    End Sub" & Environment.NewLine
                        targetString = ""

                        content = content.Replace(sourceStr, targetString)
                    End If

                    ' The match is on exact text, four-space indentation and Environment.NewLine
                    ' line endings included; a constructor formatted differently is left
                    ' unchanged.
                    sourceStr = "    Public Sub New(ByVal record As VirtualRecord)" & Environment.NewLine & _
                    "        MyBase.New(record)" & Environment.NewLine & _
                    "    End Sub" & Environment.NewLine

                    targetString = "    Public Sub New()" & Environment.NewLine & _
                    "        MyBase.New()" & Environment.NewLine & _
                    "    End Sub" & Environment.NewLine

                    content = content.Replace(sourceStr, targetString)

                    ' The file is written back even when neither Replace found anything, because
                    ' no comparison with the original content is made.
                    WriteFile(f, content, False)
                ElseIf f.EndsWith("SqlAccess.safe.vb", StringComparison.InvariantCulture) Then
                    If _appVersion < changedAssemblyBuildVersion Then
                        renamedDataAccessFiles = True
                    End If
                End If

                ' The flag is set per file by the branches above and cleared at the end of this
                ' block, so one renamed file does not cause the following files to be renamed as
                ' well.
                If renamedDataAccessFiles Then
                    Dim renamedFile As String
                    ' A Nothing result means the rename did not happen; the project reference is
                    ' still removed in that case, since removal does not depend on the result.
                    renamedFile = FileManager.RenameFileToOld(f)
                    ' remove from project too
                    projFile.RemoveFileReference(f, False)

                    If Not IsNothing(renamedFile) Then
                        ' The explanatory warning and a blank spacer line are shown once, before
                        ' the first successfully renamed file; firstTime only becomes False on a
                        ' successful rename.
                        If firstTime Then
                            Dim msg As String
                            msg = "The following ""safe"" data access files have been renamed in the " & buildPath & _
                              "   directory. If you have made any code customizations in these files, you will need to migrate those customizations by hand to the new versions of the files after building your application.  If you don't have any custom code to migrate, you may delete these files."

                            StatusMessage.Show(StatusMessage.MessageLevel.Warning, msg, StatusMessage.MessagePriority.High, True)
                            StatusMessage.Show(StatusMessage.MessageLevel.Success, " ", StatusMessage.MessagePriority.Normal, False)
                            firstTime = False
                        End If
                        StatusMessage.Show(StatusMessage.MessageLevel.Success, GetFileName(f) & "   renamed to   " & GetFileName(renamedFile), StatusMessage.MessagePriority.Normal, False)
                    Else
                        ' On failure the message names the .old target the rename would have
                        ' produced.
                        StatusMessage.Show(StatusMessage.MessageLevel.Warning, "Unable to rename   " & GetFileName(f) & "   to   " & GetFileName(f) & ".old", StatusMessage.MessagePriority.Normal, False)
                    End If
                    renamedDataAccessFiles = False
                End If
            Next

            ' The project file is saved here unconditionally, carrying both the .gen.vb removals
            ' and the removals of renamed files.
            projFile.Save(True, False)

            ' A closing blank line is added only if the header was shown, framing the list of
            ' renamed files.
            If Not firstTime Then
                StatusMessage.Show(StatusMessage.MessageLevel.Success, " ", StatusMessage.MessagePriority.Normal, False)
            End If
        End If


        ' Temporary files from pre-2.0 designer sessions are cleaned up for the same version range
        ' as the file migration above.
        If _appVersion < migratedAssemblyBuildVersion Then
            GalvaVik.DesignerUI.WebBrowserControl.CleanupPre20TempFiles()
        End If

        ' Runs only for versions from 2.0.0 up to but not including 2.0.2. The check for
        ' SenderButton_GalvaVikEvent below keeps a second run from inserting the code twice.
        If _appVersion >= changedAssemblyBuildVersion AndAlso _appVersion < nextMigratedAssemblyBuildVersion Then
            Dim newGenClassCustomCodeVb As String
            Dim newGenClassCustomCodeCs As String
            Dim largeListSelectorFile As String
            Dim newAttribute As String
            Dim anchorString As String
            Dim pageContent As String
            Dim language As System.Management.CodeLanguage


            ' The inserted VB code ends with the same ]]></GenClassCustomCode> marker it replaces,
            ' so the Replace below effectively injects the new members just before the end of the
            ' custom code section and keeps the section closed.
            newGenClassCustomCodeVb = "    Private Function GetRecordComponent(ByVal c As System.Web.UI.Control) As BaseClasses.IRecordComponent" + ControlChars.CrLf + _
                "        While (Not IsNothing(c))" + ControlChars.CrLf + _
                "            If (TypeOf (c) Is BaseClasses.IRecordComponent) Then" + ControlChars.CrLf + _
                "                Return CType(c, BaseClasses.IRecordComponent)" + ControlChars.CrLf + _
                "            End If" + ControlChars.CrLf + _
                "            c = c.Parent" + ControlChars.CrLf + _
                "        End While" + ControlChars.CrLf + _
                "" + ControlChars.CrLf + _
                "        Return Nothing" + ControlChars.CrLf + _
                "    End Function" + ControlChars.CrLf + _
                "" + ControlChars.CrLf + _
                "    Protected Overridable Sub SenderButton_GalvaVikEvent(ByVal args As BaseClasses.GalvaVikEventArgs)" + ControlChars.CrLf + _
                "        Select Case (BaseClasses.Utils.StringUtils.InvariantLCase(args.CustomEventName))" + ControlChars.CrLf + _
                "            Case ""selectvalue""" + ControlChars.CrLf + _
                "                Dim c As System.Web.UI.Control = CType(args.EventSource, System.Web.UI.Control)" + ControlChars.CrLf + _
                "                Dim rc As BaseClasses.IRecordComponent = Me.GetRecordComponent(c)" + ControlChars.CrLf + _
                "                Dim r As BaseClasses.IRecord = rc.GetRecord(False)" + ControlChars.CrLf + _
                "                Me.SelectRecord(r)" + ControlChars.CrLf + _
                "        End Select" + ControlChars.CrLf + _
                "    End Sub" + ControlChars.CrLf + _
                "" + ControlChars.CrLf + _
                "]]></GenClassCustomCode>"

            ' The C# text mirrors the VB members and likewise ends with the end marker, so the
            ' same Replace call works for either language.
            newGenClassCustomCodeCs = "    private BaseClasses.IRecordComponent GetRecordComponent(System.Web.UI.Control c)" + ControlChars.CrLf + _
                "    {" + ControlChars.CrLf + _
                "        while (c != null)" + ControlChars.CrLf + _
                "        {" + ControlChars.CrLf + _
                "            if (c is BaseClasses.IRecordComponent)" + ControlChars.CrLf + _
                "            {" + ControlChars.CrLf + _
                "                return (BaseClasses.IRecordComponent)c;" + ControlChars.CrLf + _
                "            }" + ControlChars.CrLf + _
                "            c = c.Parent;" + ControlChars.CrLf + _
                "        }" + ControlChars.CrLf + _
                "" + ControlChars.CrLf + _
                "        return null;" + ControlChars.CrLf + _
                "    }" + ControlChars.CrLf + _
                "" + ControlChars.CrLf + _
                "    protected virtual void SenderButton_GalvaVikEvent(BaseClasses.GalvaVikEventArgs args)" + ControlChars.CrLf + _
                "    {" + ControlChars.CrLf + _
                "        switch (BaseClasses.Utils.StringUtils.InvariantLCase(args.CustomEventName))" + ControlChars.CrLf + _
                "        {" + ControlChars.CrLf + _
                "            case ""selectvalue"" :" + ControlChars.CrLf + _
                "                System.Web.UI.Control c = (System.Web.UI.Control)args.EventSource;" + ControlChars.CrLf + _
                "                BaseClasses.IRecordComponent rc = this.GetRecordComponent(c);" + ControlChars.CrLf + _
                "                BaseClasses.IRecord r = rc.GetRecord(false);" + ControlChars.CrLf + _
                "                this.SelectRecord(r);" + ControlChars.CrLf + _
                "                break;" + ControlChars.CrLf + _
                "        }" + ControlChars.CrLf + _
                "    }" + ControlChars.CrLf + _
                "" + ControlChars.CrLf + _
                "]]></GenClassCustomCode>"

            ' The new attribute wires the OnGalvaVikEvent of the Select button to the injected
            ' SenderButton_GalvaVikEvent handler.
            newAttribute = "        <Attribute>" + ControlChars.CrLf + _
                "          <Name>OnGalvaVikEvent</Name>" + ControlChars.CrLf + _
                "          <Value>SenderButton_GalvaVikEvent</Value>" + ControlChars.CrLf + _
                "        </Attribute>" + ControlChars.CrLf

            ' The button's Text=Select attribute is used as the anchor; the new attribute is
            ' placed immediately before it.
            anchorString = "        <Attribute>" + ControlChars.CrLf + _
                "          <Name>Text</Name>" + ControlChars.CrLf + _
                "          <Value>Select</Value>" + ControlChars.CrLf + _
                "        </Attribute>"

            ' If the page does not exist the patch is skipped with no message.
            largeListSelectorFile = SharedUtils.GetApplicationPath("OtherPages", "LargeListSelector.xml", "")
            If System.IO.File.Exists(largeListSelectorFile) Then
                pageContent = SharedUtils.GetFileContent(largeListSelectorFile)
                ' The page is patched only when it has a custom code section to extend and does
                ' not yet contain the handler.
                If pageContent.IndexOf("]]></GenClassCustomCode>", StringComparison.InvariantCulture) >= 0 AndAlso pageContent.IndexOf("SenderButton_GalvaVikEvent", StringComparison.InvariantCulture) < 0 Then
                    ' The application's code language chooses which member text goes into the
                    ' custom code section, so it matches the language the page is generated in.
                    language = AppInfoSettings.Current.GetCodeLanguageFromString()
                    If language = System.Management.CodeLanguage.VB Then
                        ' String.Replace changes every occurrence of the marker, so a page with
                        ' two custom code sections would receive the members in both.
                        pageContent = pageContent.Replace("]]></GenClassCustomCode>", newGenClassCustomCodeVb)
                    ElseIf language = System.Management.CodeLanguage.CSharp Then
                        pageContent = pageContent.Replace("]]></GenClassCustomCode>", newGenClassCustomCodeCs)
                    End If
                    ' Every occurrence of the Select text attribute gains the event attribute in
                    ' front of it.
                    pageContent = pageContent.Replace(anchorString, newAttribute + anchorString)
                    WriteFile(largeListSelectorFile, pageContent, False)
                End If
            End If
        End If ' updating LargeListSelectorControl
    End Sub


    ''' <summary>
    ''' Moves the application from the Source subfolder layout to a root layout with a Shared
    ''' folder, renames theme-specific styles and images, rewrites references inside every
    ''' migratable file, switches the stored theme, and rebuilds the standard pages.
    ''' </summary>
    Private Sub Migrate_2_1_0()
        Dim changedAssemblyBuildVersion As New Version(2, 1, 0)
        ' This uses <= rather than <, so an application at exactly 2.1.0 still has a stray
        ' Source\Web.config moved to the root, while the rest of the method needs an older
        ' version.
        If _appVersion <= changedAssemblyBuildVersion Then
            Dim webConfigFileInSource As String
            Dim webConfigFileInApp As String
            webConfigFileInSource = SharedUtils.GetApplicationPath("Source", "Web.config", "")
            webConfigFileInApp = SharedUtils.GetApplicationPath("", "Web.config", "")

            ' The Web.config in Source is moved over the root copy, the True argument being passed
            ' for overwriting.
            If System.IO.File.Exists(webConfigFileInSource) Then
                MoveFileNoBack(webConfigFileInSource, webConfigFileInApp, True)
                ShowMovedFileMessage(webConfigFileInSource, webConfigFileInApp)
            End If
        End If

        If _appVersion < changedAssemblyBuildVersion Then
            Dim SourcePath As String
            Dim appInfoFileInSource As String
            SourcePath = Path.Combine(_appPath, "Source")
            appInfoFileInSource = Path.Combine(SourcePath, "AppInfo.xml")

            Dim theme As String
            Dim themeName As String
            Dim themeDestPath As String
            Dim shouldWrapMenuComponentWithTableCell As Boolean

            ' Source is treated as an old application source folder only when it also contains
            ' AppInfo.xml, so an unrelated folder named Source is not flattened into the root.
            If Directory.Exists(SourcePath) AndAlso File.Exists(appInfoFileInSource) Then
                MoveDirectory(SourcePath, _appPath, True)
                ShowMigrationMessage("Moved the content of " & SourcePath & " to " & _appPath)
            End If

            ' The theme stored for the large device size is read before any change; it is written
            ' back at the end of the method.
            theme = CType(AppInfoSettings.Current.GetOptionValue("Theme", Nothing, Cdf.Constants.DeviceSizeEnum.Large), String)
            themeName = theme
            ' themeName keeps the original name for locating files and text, while theme is what
            ' gets copied and saved; for K2 the Everest theme files are copied and Everest is
            ' saved, but StyleK2.css, K2.css and Images\K2 are still the ones looked for.
            Select Case themeName
                Case "K2"
                    theme = "Everest"
            End Select

            ' Themes that are not horizontal get their menu identifiers renamed to the MenuV forms
            ' in the file loop below.
            Dim isVertMenu As Boolean = Not IsHorizontalMenuTheme(themeName)
            shouldWrapMenuComponentWithTableCell = Me.ShouldWrapMenuComponentWithTableCell(themeName)

            ' copy any other component and any other page
            Dim otherComponents As ArrayList
            ' otherComponents is a list of DictionaryEntry pairs whose Key is old text and Value
            ' is its replacement; the steps below append more pairs for renamed styles and images,
            ' and the file loop applies all of them.
            otherComponents = CopyOtherComponents()

            CopyOtherPages()

            themeDestPath = Path.Combine(_appPath, "Styles")
            ' Whichever theme stylesheet exists is copied over Styles\Style.css and then deleted,
            ' so pages end up referring to the single root stylesheet.
            If Directory.Exists(themeDestPath) Then
                ' always use the root Style.css
                Dim styleCssFile As String
                Dim styleCssFileInTheme As String
                styleCssFile = themeDestPath + "\Style.css"
                styleCssFileInTheme = themeDestPath + "\Style" + themeName + ".css"
                If File.Exists(styleCssFileInTheme) Then
                    ' For theme K2 this records the pair \StyleK2.css to \Style.css, so page
                    ' references to the old file name are rewritten later.
                    otherComponents.Add(New DictionaryEntry("\Style" + themeName + ".css", "\Style.css"))
                    CopyFile(styleCssFileInTheme, styleCssFile, True)
                    DeleteFile(styleCssFileInTheme, True)
                End If

                ' The second naming form, such as K2.css, is handled the same way; if both files
                ' exist, this one is copied last and wins.
                styleCssFileInTheme = themeDestPath + "\" + themeName + ".css"
                If File.Exists(styleCssFileInTheme) Then
                    otherComponents.Add(New DictionaryEntry("\" + themeName + ".css", "\Style.css"))
                    CopyFile(styleCssFileInTheme, styleCssFile, True)
                    DeleteFile(styleCssFileInTheme, True)
                End If
                CommonUtils.ReadTextFile(styleCssFile)
                CommonUtils.ReadTextFile(styleCssFile)
                CommonUtils.ReadTextFile(styleCssFile)
                CommonUtils.ReadTextFile(styleCssFile)
            End If

            Dim copiedReadOnlyFiles As List(Of String)
            ' Theme files copied as read-only are collected in ReadOnlyFiles alongside any other
            ' read-only files found during the migration.
            copiedReadOnlyFiles = AppWizardUtils.CopyThemeFiles(_appPath, theme, True, True, True, False, _appVersion, False, TestMode, "", True)
            If copiedReadOnlyFiles IsNot Nothing AndAlso copiedReadOnlyFiles.Count > 0 Then
                ReadOnlyFiles.AddRange(copiedReadOnlyFiles)
            End If
            ShowMigrationMessage("Copied " + theme + " page style files")

            Dim imagesDestPath As String
            Dim imagesSourcePath As String

            imagesDestPath = Path.Combine(_appPath, "Images")
            imagesSourcePath = imagesDestPath + "\" + themeName
            If Directory.Exists(imagesSourcePath) Then
                ' When both the theme folder and the root have a logo.gif, the theme copy is
                ' deleted before the move so the root logo is kept.
                If File.Exists(Path.Combine(imagesSourcePath, "logo.gif")) AndAlso File.Exists(Path.Combine(imagesDestPath, "logo.gif")) Then
                    DeleteFile(Path.Combine(imagesSourcePath, "logo.gif"), True)
                End If
                MoveDirectory(imagesSourcePath, imagesDestPath, True)
                ShowMigrationMessage("Copied the content of " & imagesSourcePath & " to " & imagesDestPath)
                ' Records the mapping \K2\ to \ for theme K2, turning paths such as
                ' Images\K2\x.gif into Images\x.gif in the file loop.
                otherComponents.Add(New DictionaryEntry("\" + themeName + "\", "\"))
            End If

            Dim exportFieldValueAspx As String
            Dim exportFieldValueAspxInShared As String
            ' The ExportFieldValue page and its resource and code-behind files are each copied
            ' into Shared and then deleted from the root, one extension at a time and only where
            ' the file exists; references to the page are rewritten in the file loop.
            exportFieldValueAspx = _appPath & "\ExportFieldValue.aspx"
            If File.Exists(exportFieldValueAspx) Then
                exportFieldValueAspxInShared = _appPath & "\Shared\ExportFieldValue.aspx"
                CopyFile(exportFieldValueAspx, exportFieldValueAspxInShared, True)
                ShowMovedFileMessage(exportFieldValueAspx, exportFieldValueAspxInShared)
                DeleteFile(exportFieldValueAspx, True)
            End If

            Dim exportFieldValueAspxResx As String
            Dim exportFieldValueAspxInSharedResx As String
            exportFieldValueAspxResx = _appPath & "\ExportFieldValue.aspx.resx"
            If File.Exists(exportFieldValueAspxResx) Then
                exportFieldValueAspxInSharedResx = _appPath & "\Shared\ExportFieldValue.aspx.resx"
                CopyFile(exportFieldValueAspxResx, exportFieldValueAspxInSharedResx, True)
                ShowMovedFileMessage(exportFieldValueAspxResx, exportFieldValueAspxInSharedResx)
                DeleteFile(exportFieldValueAspxResx, True)
            End If

            Dim exportFieldValueAspxCs As String
            Dim exportFieldValueAspxInSharedCs As String
            exportFieldValueAspxCs = _appPath & "\ExportFieldValue.aspx.cs"
            If File.Exists(exportFieldValueAspxCs) Then
                exportFieldValueAspxInSharedCs = _appPath & "\Shared\ExportFieldValue.aspx.cs"
                CopyFile(exportFieldValueAspxCs, exportFieldValueAspxInSharedCs, True)
                ShowMovedFileMessage(exportFieldValueAspxCs, exportFieldValueAspxInSharedCs)
                DeleteFile(exportFieldValueAspxCs, True)
            End If

            Dim exportFieldValueAspxVb As String
            Dim exportFieldValueAspxInSharedVb As String
            exportFieldValueAspxVb = _appPath & "\ExportFieldValue.aspx.vb"
            If File.Exists(exportFieldValueAspxVb) Then
                exportFieldValueAspxInSharedVb = _appPath & "\Shared\ExportFieldValue.aspx.vb"
                CopyFile(exportFieldValueAspxVb, exportFieldValueAspxInSharedVb, True)
                ShowMovedFileMessage(exportFieldValueAspxVb, exportFieldValueAspxInSharedVb)
                DeleteFile(exportFieldValueAspxVb, True)
            End If

            Dim fileFromTemplateFolder As String
            Dim fileInSharedFolder As String
            Dim codeExtension As String
            Dim srcFile As String
            Dim destFile As String

            ' Each Configure page is copied from the project template only when Shared does not
            ' already hold one, so an existing, possibly customised page is never overwritten.
            fileFromTemplateFolder = ApplicationFunctions.GetApplicationProjectTemplatePath() & "\Shared\ConfigureAddRecord.aspx"
            fileInSharedFolder = SharedUtils.GetApplicationPath("Shared", "ConfigureAddRecord.aspx", "")
            If Not File.Exists(fileInSharedFolder) Then
                CopyFile(fileFromTemplateFolder, fileInSharedFolder, True)
                ShowMovedFileMessage(fileFromTemplateFolder, fileInSharedFolder)
            End If

            fileFromTemplateFolder = ApplicationFunctions.GetApplicationProjectTemplatePath() & "\Shared\ConfigureEditRecord.aspx"
            fileInSharedFolder = SharedUtils.GetApplicationPath("Shared", "ConfigureEditRecord.aspx", "")
            If Not File.Exists(fileInSharedFolder) Then
                CopyFile(fileFromTemplateFolder, fileInSharedFolder, True)
                ShowMovedFileMessage(fileFromTemplateFolder, fileInSharedFolder)
            End If

            fileFromTemplateFolder = ApplicationFunctions.GetApplicationProjectTemplatePath() & "\Shared\ConfigureSpecialEditRecord.aspx"
            fileInSharedFolder = SharedUtils.GetApplicationPath("Shared", "ConfigureSpecialEditRecord.aspx", "")
            If Not File.Exists(fileInSharedFolder) Then
                CopyFile(fileFromTemplateFolder, fileInSharedFolder, True)
                ShowMovedFileMessage(fileFromTemplateFolder, fileInSharedFolder)
            End If

            fileFromTemplateFolder = ApplicationFunctions.GetApplicationProjectTemplatePath() & "\Shared\ConfigureSpecialViewRecord.aspx"
            fileInSharedFolder = SharedUtils.GetApplicationPath("Shared", "ConfigureSpecialViewRecord.aspx", "")
            If Not File.Exists(fileInSharedFolder) Then
                CopyFile(fileFromTemplateFolder, fileInSharedFolder, True)
                ShowMovedFileMessage(fileFromTemplateFolder, fileInSharedFolder)
            End If

            fileFromTemplateFolder = ApplicationFunctions.GetApplicationProjectTemplatePath() & "\Shared\ConfigureViewRecord.aspx"
            fileInSharedFolder = SharedUtils.GetApplicationPath("Shared", "ConfigureViewRecord.aspx", "")
            If Not File.Exists(fileInSharedFolder) Then
                CopyFile(fileFromTemplateFolder, fileInSharedFolder, True)
                ShowMovedFileMessage(fileFromTemplateFolder, fileInSharedFolder)
            End If

            ' Here srcFile is the target inside the application and destFile is the template copy;
            ' the copy goes from destFile to srcFile, only when the application lacks the file and
            ' the template has it.
            codeExtension = CommonUtils.GetCodeFileExtension(ApplicationFunctions.GetApplicationCodeLanguage())
            srcFile = _appPath & "\Shared\CustomBasePage.safe.aspx." + codeExtension
            If Not File.Exists(srcFile) Then
                destFile = ApplicationFunctions.GetApplicationProjectTemplatePath() & "\Shared\CustomBasePage.safe.aspx." + codeExtension
                If File.Exists(destFile) Then
                    CopyFile(destFile, srcFile, True)
                    ShowMovedFileMessage(destFile, srcFile)
                End If
            End If

            srcFile = _appPath & "\Shared\FvLlsHyperLink.safe." + codeExtension
            If Not File.Exists(srcFile) Then
                destFile = ApplicationFunctions.GetApplicationProjectTemplatePath() & "\Shared\FvLlsHyperLink.safe." + codeExtension
                If File.Exists(destFile) Then
                    CopyFile(destFile, srcFile, True)
                    ShowMovedFileMessage(destFile, srcFile)
                End If
            End If

            srcFile = _appPath & "\Shared\FvDsHyperLink.safe." + codeExtension
            If Not File.Exists(srcFile) Then
                destFile = ApplicationFunctions.GetApplicationProjectTemplatePath() & "\Shared\FvDsHyperLink.safe." + codeExtension
                If File.Exists(destFile) Then
                    CopyFile(destFile, srcFile, True)
                    ShowMovedFileMessage(destFile, srcFile)
                End If
            End If

            ' The rebuildable pages are chosen from the file list before any file is rewritten,
            ' and this list drives checksum handling and rebuilding after the loop.
            Dim standardPages As ArrayList 'of standard page names e.g. Table1View.aspx
            Dim allFiles As ArrayList
            standardPages = New ArrayList(100)
            allFiles = New ArrayList(100)
            Me.GetMigratableFileNames(allFiles)

            For Each page As String In allFiles
                If PredefinedPageManger.CanRebuildPage(page) Then
                    standardPages.Add(page)
                End If
            Next

            ' Each file's text is edited in a StringBuilder, and normalized records whether
            ' anything changed so untouched files are neither written nor reported.
            For Each file As String In allFiles
                Dim fileContent As String
                Dim sb As StringBuilder
                Dim normalized As Boolean

                fileContent = CommonUtils.ReadTextFile(file)
                sb = New StringBuilder(fileContent)
                normalized = False

                ' Each Fix helper edits sb in place and returns True when it changed it; every
                ' helper runs, as the results are combined through separate If statements.
                If FixFileTemplates(file, sb) Then
                    normalized = True
                End If

                If FixGenerateDirectory(file, sb) Then
                    normalized = True
                End If

                'fix Pagination control binding
                If FixPaginationBindings(file, sb) Then
                    normalized = True
                End If

                'Fix recordPages grid buttons
                If FixRecordPagesButtons(file, sb) Then
                    normalized = True
                End If

                ' The shorthand right- and centre-aligned cell classes become the plain table_cell
                ' class with an inline text-align style.
                If sb.ToString().IndexOf("class=table_cellr", StringComparison.InvariantCulture) >= 0 Then
                    sb.Replace("class=table_cellr", "class=table_cell style=""text-align:right""")
                    normalized = True
                End If

                If sb.ToString().IndexOf("class=table_cellc", StringComparison.InvariantCulture) >= 0 Then
                    sb.Replace("class=table_cellc", "class=table_cell style=""text-align:center""")
                    normalized = True
                End If

                ' For vertical menu themes every Menu identifier form is renamed to its MenuV
                ' form; checking V_Menu. after the other replacements is safe because V_MenuV. no
                ' longer contains V_Menu.
                If isVertMenu Then
                    If sb.ToString().IndexOf("""Menu""", StringComparison.InvariantCulture) >= 0 Then
                        sb.Replace("""Menu""", """MenuV""")
                        normalized = True
                    End If
                    If sb.ToString().IndexOf("<Name>Menu</Name>", StringComparison.InvariantCulture) >= 0 Then
                        sb.Replace("<Name>Menu</Name>", "<Name>MenuV</Name>")
                        normalized = True
                    End If
                    If sb.ToString().IndexOf("""V_Menu""", StringComparison.InvariantCulture) >= 0 Then
                        sb.Replace("""V_Menu""", """V_MenuV""")
                        normalized = True
                    End If
                    If sb.ToString().IndexOf("V_Menu ", StringComparison.InvariantCulture) >= 0 Then
                        sb.Replace("V_Menu ", "V_MenuV ")
                        normalized = True
                    End If
                    ' The .V_Menu form is renamed only in files that also reference P_Menu().
                    If sb.ToString().IndexOf("P_Menu()", StringComparison.InvariantCulture) >= 0 Then
                        sb.Replace("P_Menu()", "P_MenuV()")
                        If sb.ToString().IndexOf(".V_Menu", StringComparison.InvariantCulture) >= 0 Then
                            sb.Replace(".V_Menu", ".V_MenuV")
                        End If
                        normalized = True
                    End If
                    If sb.ToString().IndexOf("V_Menu.", StringComparison.InvariantCulture) >= 0 Then
                        sb.Replace("V_Menu.", "V_MenuV.")
                        normalized = True
                    End If
                End If

                Dim item As DictionaryEntry
                ' Each pair is applied twice: once as stored with backslashes and once with every
                ' backslash turned into a forward slash, so for example both \StyleK2.css and
                ' /StyleK2.css are rewritten to the matching form of \Style.css.
                For Each item In otherComponents
                    Dim theNiceChanger As String
                    Dim newValue As String
                    Dim newValue2 As String

                    theNiceChanger = CStr(item.Key)
                    newValue = CStr(item.Value)
                    If sb.ToString().IndexOf(theNiceChanger, StringComparison.InvariantCulture) >= 0 Then
                        newValue2 = newValue
                        ' In XML files the replacement is HTML-encoded unless ShouldEncode finds
                        ' markup or a quote in it, which keeps inserted text valid inside element
                        ' content.
                        If file.EndsWith(".xml", StringComparison.InvariantCulture) Then
                            If ShouldEncode(newValue2) Then
                                newValue2 = System.Web.HttpUtility.HtmlEncode(newValue2)
                            End If
                        End If
                        sb.Replace(theNiceChanger, newValue2)
                        normalized = True
                    End If

                    theNiceChanger = theNiceChanger.Replace("\", "/")

                    If sb.ToString().IndexOf(theNiceChanger, StringComparison.InvariantCulture) >= 0 Then
                        newValue2 = newValue.Replace("\", "/")
                        If file.EndsWith(".xml", StringComparison.InvariantCulture) Then
                            If ShouldEncode(newValue2) Then
                                newValue2 = System.Web.HttpUtility.HtmlEncode(newValue2)
                            End If
                        End If
                        sb.Replace(theNiceChanger, newValue2)
                        normalized = True
                    End If
                Next

                ' The menu element is wrapped in a table cell only when the theme calls for it;
                ' every GEN:MENU opening and closing tag in the file is wrapped.
                If shouldWrapMenuComponentWithTableCell = True Then
                    If sb.ToString.IndexOf("<GEN:MENU", StringComparison.InvariantCulture) > 0 Then
                        sb.Replace("<GEN:MENU", "<td><GEN:MENU")
                        sb.Replace("</GEN:MENU>", "</GEN:MENU></td>")
                        normalized = True
                    End If
                End If

                Dim currentTheme As String
                Dim theSearch As String
                ' The setting still holds the old theme here, because the new value is only saved
                ' after this loop; for K2 this strips the suffixes -K2 and _K2 from every place
                ' they appear in the file.
                currentTheme = CType(AppInfoSettings.Current.GetOptionValue("Theme", Nothing, Cdf.Constants.DeviceSizeEnum.Large), String)
                theSearch = "-" + currentTheme
                If sb.ToString.IndexOf(theSearch, StringComparison.InvariantCulture) > 0 Then
                    sb.Replace(theSearch, "")
                    normalized = True
                End If

                theSearch = "_" + currentTheme
                If sb.ToString.IndexOf(theSearch, StringComparison.InvariantCulture) > 0 Then
                    sb.Replace(theSearch, "")
                    normalized = True
                End If

                Dim addlLayoutIndex As Integer
                ' Layout paths are rewritten differently for the page's own Self section and for
                ' the text after it, since the later layouts are relative to a different folder
                ' and need a ..\ prefix.
                If (sb.ToString.IndexOf("</Self>", StringComparison.InvariantCulture) > 0) Then
                    Dim self As StringBuilder
                    Dim addl As StringBuilder
                    ' The split falls one character into the first </Self> tag; if the tag starts
                    ' at index 40, self holds characters 0 to 40 and addl starts with the slash.
                    addlLayoutIndex = sb.ToString.IndexOf("</Self>", StringComparison.InvariantCulture) + 1
                    self = New StringBuilder(sb.ToString.Substring(0, addlLayoutIndex))
                    addl = New StringBuilder(sb.ToString.Substring(addlLayoutIndex))

                    ' In the Self part, Source prefixes are dropped and OtherPages or
                    ' OtherComponents layouts move to Shared.
                    If self.ToString.IndexOf("<Layout>Source\", StringComparison.InvariantCulture) > 0 Then
                        self.Replace("<Layout>Source\", "<Layout>")
                        normalized = True
                    End If

                    If self.ToString.IndexOf("<Layout>\Source\", StringComparison.InvariantCulture) > 0 Then
                        self.Replace("<Layout>\Source\", "<Layout>")
                        normalized = True
                    End If

                    If self.ToString.IndexOf("<Layout>OtherPages", StringComparison.InvariantCulture) > 0 Then
                        self.Replace("<Layout>OtherPages", "<Layout>Shared")
                        normalized = True
                    End If

                    If self.ToString.IndexOf("<Layout>OtherComponents", StringComparison.InvariantCulture) > 0 Then
                        self.Replace("<Layout>OtherComponents", "<Layout>Shared")
                        normalized = True
                    End If

                    ' After Self, the same layouts become relative to the parent folder, for
                    ' example <Layout>OtherPages becomes <Layout>..\Shared.
                    If addl.ToString.IndexOf("<Layout>Source\", StringComparison.InvariantCulture) > 0 Then
                        addl.Replace("<Layout>Source\", "<Layout>..\")
                        normalized = True
                    End If

                    If addl.ToString.IndexOf("<Layout>\Source\", StringComparison.InvariantCulture) > 0 Then
                        addl.Replace("<Layout>\Source\", "<Layout>..\")
                        normalized = True
                    End If

                    If addl.ToString.IndexOf("<Layout>OtherPages", StringComparison.InvariantCulture) > 0 Then
                        addl.Replace("<Layout>OtherPages", "<Layout>..\Shared")
                        normalized = True
                    End If

                    If addl.ToString.IndexOf("<Layout>OtherComponents", StringComparison.InvariantCulture) > 0 Then
                        addl.Replace("<Layout>OtherComponents", "<Layout>..\Shared")
                        normalized = True
                    End If

                    ' The two edited parts are joined back in order, replacing the whole buffer.
                    sb.Remove(0, sb.Length)
                    sb.Append(self)
                    sb.Append(addl)
                End If

                ' These general renames run after the layout split so that layout entries already
                ' rewritten with their ..\ prefix are not turned into plain Shared paths first.
                If sb.ToString.IndexOf("OtherPages", StringComparison.InvariantCulture) > 0 Then
                    sb.Replace("OtherPages", "Shared")
                    normalized = True
                End If

                If sb.ToString.IndexOf("OtherComponents", StringComparison.InvariantCulture) > 0 Then
                    sb.Replace("OtherComponents", "Shared")
                    normalized = True
                End If

                ' References to ExportFieldValue.aspx are redirected into Shared, matching the
                ' files moved earlier.
                If sb.ToString.IndexOf("ExportFieldValue.aspx", StringComparison.InvariantCulture) > 0 Then
                    sb.Replace("ExportFieldValue.aspx", "Shared\ExportFieldValue.aspx")
                    normalized = True
                End If

                ' Only changed files are written and reported, so unchanged files keep their
                ' timestamps.
                If normalized Then
                    WriteFile(file, sb.ToString(), False)
                End If

                If normalized Then
                    ShowMigrationMessage("Migrated file " & file)
                End If
            Next

            ' The theme option is switched only after every file has been rewritten, since the
            ' loop relied on the old name.
            AppInfoSettings.Current.SetOptionValue("Theme", theme, Nothing, Cdf.Constants.DeviceSizeEnum.Large)

            ShowMigrationMessage("Preparing to rebuild standard pages...")

            ' In test mode, pages that cannot be written are collected in ReadOnlyFiles; otherwise
            ' each standard page's checksum is set before the rebuild.
            For Each pageName As String In standardPages
                If TestMode Then
                    If Not GalvaVik.DesignerUI.PageBuilder.PageUtils.IsWriteAllowed(pageName, False, False, "saved", False) Then
                        ReadOnlyFiles.Add(pageName)
                    End If
                Else
                    PredefinedPageManger.SetCheckSum(pageName)
                End If
            Next

            ' rebuild selected pages
            Dim scanner As PreDefinedPageScanner
            Dim pageManager As PredefinedPageManger
            scanner = New PreDefinedPageScanner()
            ' The page manager is built over every predefined page the scanner finds and reports
            ' progress through this class's status callback.
            pageManager = New PredefinedPageManger(_appPath, scanner.GetAllPages())
            pageManager.ReportStatusProc = New SchemaManagement.StatusMessage.ReportStatusCallBack(AddressOf ReportStatusCallBack)
            Dim sm As SchemaManager
            sm = New SchemaManager()

            ' Pages are rebuilt for the tables the schema manager reports as selected, using the
            ' files as rewritten above.
            pageManager.RebuildPages(pageManager.GetSelectedTableDefinitions(sm), sm)

            pageManager.MenuBuilder(Cdf.Constants.DeviceSizeEnum.Large).OverwriteReadonly = True
            pageManager.MenuBuilder(Cdf.Constants.DeviceSizeEnum.Large).OverwriteReadonly = True
        End If
    End Sub

    ''' <summary>
    ''' Returns False when the text contains a &lt;Layout&gt; or &lt;Name&gt; tag, in any letter
    ''' case, or a double quote, and True otherwise; both sides are upper-cased with the invariant
    ''' culture before searching.
    ''' </summary>
    Private Function ShouldEncode(ByVal str As String) As Boolean
        If StringUtils.InvariantUCase(str).IndexOf(StringUtils.InvariantUCase("<Layout>"), StringComparison.InvariantCulture) >= 0 Then
            Return False
        End If
        If StringUtils.InvariantUCase(str).IndexOf(StringUtils.InvariantUCase("<Name>"), StringComparison.InvariantCulture) >= 0 Then
            Return False
        End If
        If StringUtils.InvariantUCase(str).IndexOf(StringUtils.InvariantUCase(""""), StringComparison.InvariantCulture) >= 0 Then
            Return False
        End If
        Return True
    End Function
End Class 'MigrationUtils


End Namespace
