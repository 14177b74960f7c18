' Collects layout and CDF files from the application directory into a shared queue of paths, then
' builds each one by generating its page or component code. BuildComponentTable fills
' FilesToProcess in one of two ways: with only the page open in the designer, or by walking every
' top-level entry, where GetFilesToBuild recurses into valid page folders. It then drains the
' queue through ProcessFile. ProcessFile finds the CDF for each layout, checks IsBuildNeeded and
' hands off to ProcessComponentsFromCDF, which creates the page and then recurses into
' sub-components through ProcessLocalComponentRefs. Generation runs only inside
' ProcessPageCreation, which reports status through the message delegate and turns collected error
' strings into an exception.
Imports System.IO
Imports System.Collections.Generic
Imports GalvaVik.Designer.CodeGenerator
Imports GalvaVik.Designer.Cdf
Imports GalvaVik.DesignerUI

Namespace Designer
    Friend Class BuildProcessor
        Friend Const IDColumnName As String = "ID"
        Friend Const TypeColumnName As String = "Type"
        Friend Const ParentColumnName As String = "Parent"
        Friend Const TemplatePathColumnName As String = "TemplatePath"
        Friend Const CDFPathColumnName As String = "CDFPath"
        Friend Const DescriptionColumnName As String = "Description"
        Friend Const ComponentNameColumnName As String = "Name"

        ''' <summary>
        ''' Holds the last status text seen by any call. A message equal to the previous one is
        ''' suppressed, even when it came from an earlier file or an earlier build, except the
        ''' first error of a call.
        ''' </summary>
        Private Shared prevMsg As String
        ''' <summary>
        ''' Shared queue of full paths waiting to be built, kept across calls. AddPageToBuild keeps
        ''' exact duplicates out of it, BuildComponentTable drains it, and a failed build clears it
        ''' outright.
        ''' </summary>
        Friend Shared FilesToProcess As New Queue(Of String)

        ''' <summary>
        ''' Duplicates are found by ordinal comparison of the path string, so a path is held at most
        ''' once while it waits. Once it has been dequeued it can be added again.
        ''' </summary>
        Friend Shared Sub AddPageToBuild(ByVal fileToAdded As String)
            If Not FilesToProcess.Contains(fileToAdded) Then
                FilesToProcess.Enqueue(fileToAdded)
            End If
        End Sub

        ''' <summary>
        ''' Entry point of a build. With buildCurrentPage set, only the layout file of the page open
        ''' in the designer is queued. Otherwise every top-level file is queued as is, and every
        ''' top-level folder adds the XML files that GetFilesToBuild finds in it. The queue is then
        ''' drained in order, with one ProcessFile call per path.
        ''' </summary>
        Friend Shared Sub BuildComponentTable(ByRef codeBehindGenerator As XSLTGenerator, ByRef regenerateFilesOlderThan As Date, ByRef messageDelegate As StatusMessageEventHandler, ByRef incrementDelegate As BuildStatusDialog.IncrementCounterDelegate, Optional ByVal buildCurrentPage As Boolean = False)
            Try
                If buildCurrentPage Then
                    ' When no page is open nothing is queued, and the loop below processes
                    ' whatever paths were already waiting.
                    If GalvaVik.DesignerUI.Main.MainForm.Instance.CurrentDesignAndPreviewPage IsNot Nothing Then
                        Dim fInfo As FileInfo = New FileInfo(GalvaVik.DesignerUI.Main.MainForm.Instance.CurrentDesignAndPreviewPage.LayoutFileURL)
                        If fInfo IsNot Nothing Then
                            AddPageToBuild(fInfo.FullName)
                        End If
                    End If
                Else
                    Dim parent As DirectoryInfo = New DirectoryInfo(SharedUtils.GetApplicationDirectory)
                    Dim fileList() As FileSystemInfo = parent.GetFileSystemInfos

                    For Each f As FileSystemInfo In fileList
                        If TypeOf f Is DirectoryInfo Then
                            Dim filesInDirectory As Queue(Of FileSystemInfo) = New Queue(Of FileSystemInfo)
                            ' The folder's files come back as a queue and are moved into
                            ' FilesToProcess one at a time, so their order is kept and paths
                            ' already waiting are dropped.
                            filesInDirectory = GetFilesToBuild(DirectCast(f, DirectoryInfo), "root", codeBehindGenerator, regenerateFilesOlderThan, messageDelegate, incrementDelegate)
                            While filesInDirectory.Count > 0
                                AddPageToBuild(filesInDirectory.Dequeue.FullName)
                            End While
                        Else
                            ' Top-level files of any extension are queued here; ProcessFile later
                            ' ignores everything except .html and .xml.
                            AddPageToBuild(f.FullName)
                        End If
                    Next
                End If

                While FilesToProcess.Count > 0
                    ' Cancellation is checked before each file, so a file that has already started
                    ' finishes before the build stops.
                    If BuildMenuHandler.StopBuild Then
                        BuildMenuHandler.ProcessCancelCleanup()
                        Exit Sub
                    End If
                    ProcessFile(New FileInfo(FilesToProcess.Dequeue), codeBehindGenerator, regenerateFilesOlderThan, messageDelegate, incrementDelegate)
                End While


            Catch ex As Exception
                ' Emptying the shared queue stops paths from a failed build being picked up by the
                ' next call; the exception is then passed on to the caller.
                FilesToProcess.Clear()
                Throw ex
            End Try
        End Sub

        ''' <summary>
        ''' Builds one queued file. Hidden, system, temporary and offline files are skipped, and so
        ''' is any extension other than .html or .xml. When a CDF exists for the file, it is built
        ''' only if IsBuildNeeded agrees and ComponentDefinition.IsFileOK accepts it. Without a CDF
        ''' the file goes to ProcessPageCreation with an empty CDF path, which only flushes
        ''' CodeManager.
        ''' </summary>
        Private Shared Sub ProcessFile(ByVal HTMLFile As FileInfo, ByRef codeBehindGenerator As XSLTGenerator, ByRef regenerateFilesOlderThan As Date, ByRef messageDelegate As StatusMessageEventHandler, ByRef incrementDelegate As BuildStatusDialog.IncrementCounterDelegate)

            If BuildMenuHandler.StopBuild Then
                BuildMenuHandler.ProcessCancelCleanup()
                Exit Sub
            End If


            If Not IsNothing(HTMLFile) Then
                ' Any of the four attribute bits makes the masked value non-zero, which converts
                ' to True. For example, a file marked Hidden and ReadOnly is skipped because of
                ' Hidden, while a file marked only ReadOnly is processed.
                If (CInt(HTMLFile.Attributes) And (CInt(FileAttributes.Hidden Or FileAttributes.System Or FileAttributes.Temporary Or FileAttributes.Offline))) Then
                    Exit Sub
                End If
            End If
            If HTMLFile.Extension.ToLower(System.Globalization.CultureInfo.InvariantCulture) = ".html" OrElse HTMLFile.Extension.ToLower(System.Globalization.CultureInfo.InvariantCulture) = ".xml" Then

                Dim regExp As New System.Text.RegularExpressions.Regex("^[a-zA-Z0-9_-]+$")
                Dim strName As String = HTMLFile.Name.Substring(0, HTMLFile.Name.IndexOf("."))

                ' CommonUtils derives the CDF path from the layout path, and whether that file
                ' exists decides which branch runs below.
                Dim cdfFile As FileInfo = New FileInfo(CommonUtils.GetCDFNameFromTemplateName(HTMLFile.FullName))
                ' The last-build date and the force flag come from application settings, with
                ' defaults of Date.MinValue and True, so without stored settings every file is
                ' rebuilt.
                Dim lastBuild As Date = AppInfoSettings.Current.GetOptionDate("RegenerateFilesOlderThan", Nothing, Date.MinValue)

                Dim forceBuild As Boolean = AppInfoSettings.Current.GetOptionBoolean("RegenerateAll", Nothing, True)

                If cdfFile.Exists Then
                    If IsBuildNeeded(regenerateFilesOlderThan, cdfFile, lastBuild, forceBuild) Then
                        If ComponentDefinition.IsFileOK(cdfFile) Then
                            Try
                                ProcessComponentsFromCDF(HTMLFile, cdfFile, codeBehindGenerator, regenerateFilesOlderThan, messageDelegate, incrementDelegate)
                            Catch ex As Exception
                                ' The error is rethrown as an InvalidOperationException carrying
                                ' only the message text. A message that mentions xml gets the CDF
                                ' path appended, and one that mentions html gets the layout path;
                                ' when both words appear, the xml test wins.
                                Dim errorMessage As String = ex.Message
                                If BaseClasses.Utils.StringUtils.InvariantLCase(errorMessage).IndexOf("xml") >= 0 Then
                                    errorMessage &= vbCrLf & "File URL: " + cdfFile.FullName
                                ElseIf BaseClasses.Utils.StringUtils.InvariantLCase(errorMessage).IndexOf("html") >= 0 Then
                                    errorMessage &= vbCrLf & "File URL: " & HTMLFile.FullName
                                End If
                                Throw New InvalidOperationException(errorMessage)
                            End Try
                        End If
                    End If
                Else
                    ' With no CDF there is nothing to generate, so ProcessPageCreation skips
                    ' generation and only flushes CodeManager.
                    ProcessPageCreation("", HTMLFile.FullName, "", "", "", codeBehindGenerator, regenerateFilesOlderThan, messageDelegate, incrementDelegate)
                End If
            End If
        End Sub

        ''' <summary>
        ''' Collects the .xml files of a page folder and of all its valid subfolders, depth first,
        ''' into one queue. A folder is passed over when it has the hidden, system, temporary or
        ''' offline attribute, when it is named _vti_cnf in any letter case, or when
        ''' CommonUtils.IsValidPageDirectory rejects its name. In each of those cases, and on
        ''' cancellation, the queue built so far is returned.
        ''' </summary>
        Private Shared Function GetFilesToBuild(ByVal folder As DirectoryInfo, ByVal parent As String, ByRef codeBehindGenerator As XSLTGenerator, ByRef regenerateFilesOlderThan As Date, ByRef messageDelegate As StatusMessageEventHandler, ByRef incrementDelegate As BuildStatusDialog.IncrementCounterDelegate) As Queue(Of FileSystemInfo)
            Dim filesInFolder As New Queue(Of FileSystemInfo)

            If BuildMenuHandler.StopBuild Then
                BuildMenuHandler.ProcessCancelCleanup()
                Return filesInFolder
            End If

            If Not IsNothing(folder) Then
                If CBool(CInt(folder.Attributes) And (CInt(FileAttributes.Hidden Or FileAttributes.System Or FileAttributes.Temporary Or FileAttributes.Offline))) Then
                    Return filesInFolder
                End If

                If BaseClasses.Utils.StringUtils.InvariantLCase(folder.Name) = BaseClasses.Utils.StringUtils.InvariantLCase("_vti_cnf") Then
                    Return filesInFolder
                End If
            End If
            If CommonUtils.IsValidPageDirectory(folder.Name) Then

                ' The "(folder)" type makes ProcessPageCreation skip generation, so this call only
                ' flushes CodeManager.
                ProcessPageCreation("(folder)", folder.Name, "", "", "", codeBehindGenerator, regenerateFilesOlderThan, messageDelegate, incrementDelegate)

                Dim files() As FileSystemInfo = folder.GetFileSystemInfos
                For Each fileOrFolder As FileSystemInfo In files
                    If BuildMenuHandler.StopBuild Then
                        BuildMenuHandler.ProcessCancelCleanup()
                        Return filesInFolder
                    End If
                    ' Results from a subfolder are appended after the files already collected,
                    ' which keeps the order of the directory listing.
                    If TypeOf (fileOrFolder) Is DirectoryInfo Then
                        Dim filesInDirectory As Queue(Of FileSystemInfo)
                        filesInDirectory = GetFilesToBuild(DirectCast(fileOrFolder, DirectoryInfo), folder.FullName, codeBehindGenerator, regenerateFilesOlderThan, messageDelegate, incrementDelegate)
                        While filesInDirectory.Count > 0
                            filesInFolder.Enqueue(filesInDirectory.Dequeue)
                        End While
                    ElseIf fileOrFolder.Extension.ToLower(System.Globalization.CultureInfo.InvariantCulture) = ".xml" Then
                        filesInFolder.Enqueue(fileOrFolder)
                    End If
                Next
            End If
            Return filesInFolder
        End Function

        'ensure that the file should be built or rebuilt
        Friend Shared Function IsBuildNeeded(ByVal regenerateOlderThan As Date, ByVal myFileInfo As FileInfo, ByVal lastBuild As Date, ByVal forceBuild As Boolean) As Boolean
            ' Returns True when forceBuild is set, when regenerateOlderThan is exactly
            ' Date.MaxValue, or when lastBuild is earlier than the file's last write time. For
            ' example, with forceBuild False, a lastBuild one hour before the file was written
            ' gives True, while equal times give False. If the write time comes back as
            ' Date.MinValue, the date test can never pass.
            Dim currentDate As Date = BaseClasses.Utils.FileUtils.GetLastWriteTime(myFileInfo.FullName, Date.MinValue)
            If forceBuild OrElse regenerateOlderThan.Equals(Date.MaxValue) OrElse (Date.Compare(lastBuild, currentDate) < 0) Then
                Return True
            End If
            Return False
        End Function

        ''' <summary>
        ''' Builds the page for a layout and its CDF, then walks its sub-components. It repeats the
        ''' IsBuildNeeded check with the same settings ProcessFile reads, which matters when
        ''' ProcessLocalComponentRefs reaches it without that check. When the layout file is
        ''' missing, it stops only if the definition has no layout definition either.
        ''' </summary>
        Private Shared Sub ProcessComponentsFromCDF(ByVal layoutFile As FileInfo, ByVal CDF As FileInfo, ByRef codeBehindGenerator As XSLTGenerator, ByRef regenerateFilesOlderThan As Date, ByRef messageDelegate As StatusMessageEventHandler, ByRef incrementDelegate As BuildStatusDialog.IncrementCounterDelegate)
            'ensure that the CDF does not build again
            Dim CDFBuild As Date = AppInfoSettings.Current.GetOptionDate("RegenerateFilesOlderThan", Nothing, Date.MinValue)
            Dim forceBuildCDF As Boolean = AppInfoSettings.Current.GetOptionBoolean("RegenerateAll", Nothing, True)
            If IsBuildNeeded(regenerateFilesOlderThan, CDF, CDFBuild, forceBuildCDF) = False Then
                Exit Sub
            End If

            Dim compDef As ComponentDefinition = CacheUtils.GetComponentDefinition(CDF.FullName)
            If layoutFile Is Nothing OrElse System.IO.File.Exists(layoutFile.FullName) = False Then
                If IsNothing(compDef.GetLayoutDefinition) Then
                    Exit Sub
                End If
            End If

            Dim typeName As String = compDef.GetSelfAttribute(ComponentTable.TypeColumnName, Nothing)
            Dim name As String = compDef.GetSelfAttribute(ComponentTable.ComponentNameColumnName, Nothing)
            Dim description As String
            ' The description lookup has its own Try, so a failure there leaves an empty
            ' description instead of ending the build. Type and name are read without that guard.
            Try
                description = compDef.GetSelfAttribute(ComponentTable.DescriptionColumnName, Nothing)
            Catch
                description = ""
            End Try
            Dim parentPath As String = layoutFile.Directory.FullName

            ' Page creation and the sub-component walk run only when the layout path has a file
            ' name; a path that ends in a directory separator has an empty Name.
            If layoutFile.Name <> "" Then
                'here is where the code behind file will be built/rebuilt only if that file should be built

                ProcessPageCreation(typeName, layoutFile.[FullName], CDF.FullName, description, name, codeBehindGenerator, regenerateFilesOlderThan, messageDelegate, incrementDelegate)

                ' Sub-components are handled after the page itself, so an exception from
                ' ProcessPageCreation stops the walk before any of them run.
                ProcessLocalComponentRefs(layoutFile, CDF, compDef, codeBehindGenerator, regenerateFilesOlderThan, messageDelegate, incrementDelegate)
            End If

        End Sub

        'sub components in the main layout
        Private Shared Sub ProcessLocalComponentRefs(ByVal layoutFile As FileInfo, ByVal CDF As FileInfo, ByVal componentDef As ComponentDefinition, ByRef codeBehindGenerator As XSLTGenerator, ByRef regenerateFilesOlderThan As Date, ByRef messageDelegate As StatusMessageEventHandler, ByRef incrementDelegate As BuildStatusDialog.IncrementCounterDelegate)

            ' Visits each attribute group of the definition. Each group whose compositor type has
            ' a matching .xml file gets its sub-component page created. The full CDF path is then
            ' run for that sub-component, which also descends into that component's own groups.
            Dim attrGroups As IDictionary = componentDef.GetAttributeGroups()
            Dim attrGroup As ComponentAttributeGroup
            Dim attrGroupEnumerator As IDictionaryEnumerator = attrGroups.GetEnumerator()

            While attrGroupEnumerator.MoveNext
                Dim element As DictionaryEntry = CType(attrGroupEnumerator.Current, DictionaryEntry)
                attrGroup = CType(element.Value, ComponentAttributeGroup)

                ' The group's Name attribute serves both as the key for looking up the compositor
                ' Type and as the sub-component name that is passed on.
                Dim instanceName As String = attrGroup.GetAttribute(ComponentTable.ComponentNameColumnName, Nothing)
                Dim subComponentType As String = componentDef.GetCompositorAttribute(instanceName, ComponentTable.TypeColumnName)
                Dim subComponentName As String = attrGroup.GetAttribute(ComponentTable.ComponentNameColumnName, Nothing)

                ' The path joins only the short name of the layout's folder with the type, so
                ' FileInfo resolves it against the process's current directory. For a layout in a
                ' folder named Pages with a type of Grid, the file checked is Pages\Grid.xml under
                ' that directory.
                Dim cdfFileName As FileInfo = New FileInfo(layoutFile.Directory.Name & "\" & subComponentType & ".xml")
                If cdfFileName.Exists Then
                    Dim SubcomponentDefinition As Object = New ComponentDefinition(cdfFileName.FullName)
                    ' Declared As Object, so the .fullname call below is late-bound; this file
                    ' does not set Option Strict On. The layout name comes from the group's Layout
                    ' attribute and is joined to the folder name in the same way.
                    Dim subLayoutFile As Object = New FileInfo(layoutFile.Directory.Name & "\" & attrGroup.GetAttribute("Layout", Nothing))
                    ProcessPageCreation(subComponentType, subLayoutFile.fullname, cdfFileName.FullName, "subCompDesc", subComponentName, codeBehindGenerator, regenerateFilesOlderThan, messageDelegate, incrementDelegate)
                    ProcessComponentsFromCDF(subLayoutFile, cdfFileName, codeBehindGenerator, regenerateFilesOlderThan, messageDelegate, incrementDelegate)
                End If
            End While
        End Sub

        ''' <summary>
        ''' Generates code for one page or component and reports the outcome. Folders and entries
        ''' with no CDF path skip generation. Otherwise each result item is either a plain string,
        ''' which is gathered as an error, or an Object() pair of level and text, which is forwarded
        ''' to the status delegate. Gathered errors are thrown together as one Exception; a run with
        ''' no errors removes the CDF's definition from CacheUtils. CodeManager.FlushAll runs
        ''' afterwards whenever nothing was thrown.
        ''' </summary>
        Private Shared Sub ProcessPageCreation(ByVal type As String, ByVal templatePath As String, ByVal CDFPath As String, ByVal Description As String, ByVal Name As String, ByRef codeBehindGenerator As XSLTGenerator, ByRef regenerateFilesOlderThan As Date, ByRef messageDelegate As StatusMessageEventHandler, ByRef incrementDelegate As BuildStatusDialog.IncrementCounterDelegate)
            ' CDFPath must not be Nothing, because its Length is read; callers pass an empty
            ' string when there is no CDF.
            If type = "(folder)" OrElse CDFPath.Length = 0 Then
            Else
                Dim result As System.Collections.IList
                result = UIGenerator.GeneratePageOrComponent(CDFPath, regenerateFilesOlderThan, codeBehindGenerator, messageDelegate, incrementDelegate)
                Dim msg As String = ""
                Dim singleMsg As String = ""
                'Display status messages
                For Each item As Object In result
                    ' Worked example: a status pair with text X, then a plain string X, then
                    ' another plain X. The first plain X is still recorded because msg is empty at
                    ' that point. The second is dropped because prevMsg equals X and msg is no
                    ' longer empty.
                    If TypeOf item Is String Then
                        singleMsg = CType(item, String)
                        If prevMsg <> singleMsg OrElse msg.Length = 0 Then
                            msg &= singleMsg & vbCrLf
                        End If
                    ElseIf TypeOf item Is Object() Then
                        Dim statusArray() As Object = CType(item, Object())
                        ' Element 0 must be the level and element 1 the text; a shorter array or
                        ' other element types throw here.
                        Dim level As StatusMessage.MessageLevel = CType(statusArray(0), StatusMessage.MessageLevel)
                        singleMsg = CType(statusArray(1), String)
                        If prevMsg <> singleMsg Then
                            ShowMessage(messageDelegate, singleMsg, level, StatusMessage.MessagePriority.Normal)
                        End If
                    End If
                    ' prevMsg is updated for every item, including suppressed ones. Items of any
                    ' other type leave singleMsg, and so prevMsg, at the previous text.
                    prevMsg = singleMsg
                Next
                ' Throwing here skips both the cache removal and FlushAll. In
                ' ProcessComponentsFromCDF it also stops the sub-component walk, and ProcessFile
                ' rethrows it as an InvalidOperationException.
                If msg.Length > 0 Then
                    'should only be for errors
                    Throw New Exception(msg)
                Else
                    CacheUtils.RemoveComponentDefinition(CDFPath)
                End If
            End If
            CodeManager.FlushAll()

        End Sub

        ''' <summary>
        ''' Does nothing when no delegate is given; the event is raised with no sender.
        ''' </summary>
        Private Shared Sub ShowMessage(ByRef messageDelegate As StatusMessageEventHandler, ByVal message As String, ByVal level As StatusMessage.MessageLevel, ByVal priority As StatusMessage.MessagePriority)
            If messageDelegate IsNot Nothing Then
                messageDelegate.Invoke(Nothing, New StatusMessageEventArgs(message, level, priority))
            End If
        End Sub

    End Class

End Namespace
