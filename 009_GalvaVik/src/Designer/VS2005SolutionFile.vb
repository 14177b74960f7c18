Imports System.IO

Namespace Designer
''' <summary> Represents the overall VS2005 Solution file </summary>
Friend Class VS2005SolutionFile
    Private _AppPath As String
    Private _fileContent As String
    Private _solutionFilePath As String
    Private _ProjectFiles As List(Of VS2005ProjectFile)
    Private _DataChanged As Boolean
    Private inCheck As Boolean = False

#Region "Public Interface"

    ' Only allow one solution file per invocation.
    Private Shared _instance As VS2005SolutionFile = Nothing
    ''' <summary>
    ''' Builds the shared instance on first use, and only for WebApp and Website application types.
    ''' It returns Nothing when no settings are loaded or ApplicationType is empty. If construction
    ''' throws, the error is swallowed and Nothing is returned, so the next call tries again.
    ''' appDirPath only matters for the call that creates the instance; later calls return the
    ''' cached one and ignore it.
    ''' </summary>
    Friend Shared ReadOnly Property Instance(Optional ByVal appDirPath As String = "") As VS2005SolutionFile
        Get
            If IsNothing(_instance) Then
                If IsNothing(AppInfoSettings.Current) Then Return Nothing
                If String.IsNullOrEmpty(AppInfoSettings.Current.GetOptionString("ApplicationType", Nothing, "", GalvaVik.Designer.Cdf.Constants.DeviceSizeEnum.Large)) Then Return Nothing
                Dim appType As SharedUtils.ApplicationProjectType = AppInfoSettings.Current.GetAppType
                If appType = SharedUtils.ApplicationProjectType.WebApplicationForDotNet OrElse appType = SharedUtils.ApplicationProjectType.Website Then
                    Try
                        If String.IsNullOrEmpty(appDirPath) Then
                            _instance = New VS2005SolutionFile
                        Else
                            _instance = New VS2005SolutionFile(appDirPath)
                        End If
                    Catch ex As Exception
                        _instance = Nothing
                    End Try
                End If
            End If
            Return _instance
        End Get
    End Property

    ''' <summary>
    ''' Clearing the instance makes the next Instance call re-read the .sln file and every project
    ''' from disk.
    ''' </summary>
    Friend Shared Sub ResetInstance()
        _instance = Nothing
    End Sub

    Friend Property FileContent() As String
        Get
            Return _fileContent
        End Get
        Set(ByVal Value As String)
            _fileContent = Value
        End Set
    End Property

    Friend Property SolutionFilePath() As String
        Get
            Return _solutionFilePath
        End Get
        Set(ByVal Value As String)
            _solutionFilePath = Value
        End Set
    End Property

    Friend Property ProjectFiles() As List(Of VS2005ProjectFile)
        Get
            Return _ProjectFiles
        End Get
        Set(ByVal Value As List(Of VS2005ProjectFile))
            _ProjectFiles = Value
        End Set
    End Property

    Friend ReadOnly Property MainProject() As VS2005ProjectFile
        Get
            Dim temp As VS2005ProjectFile
            ' Returns the first project flagged IsMain, or Nothing if none is.
            For Each temp In ProjectFiles
                If temp.IsMain Then Return temp
            Next
            Return Nothing
        End Get
    End Property

    ' If any of the ASPX or project files have been changed, set this flag to true
    ' The SaveProjectFile can use this flag to decide whether to save the data in the commandline mode
    Friend Property DataChanged() As Boolean
        Get
            Return _DataChanged
        End Get

        Set(ByVal Value As Boolean)
            _DataChanged = Value
        End Set
    End Property

    Private Sub New()
        Me._AppPath = SharedUtils.GetApplicationPath("", "")
        SolutionFilePath = SharedUtils.GetApplicationPath("", ApplicationFunctions.GetApplicationName() & ".sln")
        FileContent = CacheUtils.GetFile(SolutionFilePath)
        ' The list must exist before GetProjectsFromSolution runs, because that method adds each
        ' parsed project straight to ProjectFiles.
        ProjectFiles = New List(Of VS2005ProjectFile)
        GetProjectsFromSolution(FileContent)
        ' Start clean, so that loading the files is not counted as a change to save.
        DataChanged = False
    End Sub

    Private Sub New(ByVal appDirPath As String)
        ' Same as the parameterless constructor, but the solution path and every project path are
        ' resolved under appDirPath.
        Me._AppPath = SharedUtils.GetApplicationPath("", "", appDirPath)
        SolutionFilePath = SharedUtils.GetApplicationPath("", ApplicationFunctions.GetApplicationName() & ".sln", appDirPath)
        FileContent = CacheUtils.GetFile(SolutionFilePath)
        ProjectFiles = New List(Of VS2005ProjectFile)
        GetProjectsFromSolution(FileContent, appDirPath)

        DataChanged = False
    End Sub

    ''' <summary> Called when FileChangeService says something in the solution tree has changed
    ''' Check all projects for out-of-designer changes -- if any, ask to reload them all. </summary>
    ''' <remarks></remarks>
    Friend Sub CheckForOutOfDesignerChanges()
        ' Guards against re-entry: a second change notification arriving while the reload prompt
        ' is open returns here instead of starting another check.
        If inCheck Then Return

        If Not IsNothing(ProjectFiles) Then
            If ProjectFiles.Count = 0 Then Return
            Try
                inCheck = True
                Dim reloadProjs As New List(Of VS2005ProjectFile)
                For Each projFile As VS2005ProjectFile In ProjectFiles
                    If projFile.CheckForOutOfDesignerChanges(False) Then reloadProjs.Add(projFile)
                Next

                If reloadProjs.Count > 0 Then
                    Dim message As String
                    message = ""
                    For Each projFile As VS2005ProjectFile In reloadProjs
                        ' The message lists one project file name per line, then a blank line,
                        ' then the singular or plural question.
                        message = message & projFile.ProjectFileName & ControlChars.CrLf
                    Next
                    message = message & ControlChars.CrLf
                    If reloadProjs.Count = 1 Then
                        message = message & "This file has been modified outside of GalvaVik Designer."
                        message = message & ControlChars.CrLf
                        message = message & "Do you want to reload it?"
                    Else
                        message = message & "These files have been modified outside of GalvaVik Designer."
                        message = message & ControlChars.CrLf
                        message = message & "Do you want to reload them?"
                    End If

                    If MessageBox.Show(GalvaVik.DesignerUI.Main.MainForm.Instance, message, _
                                       "GalvaVik Designer", _
                                       MessageBoxButtons.YesNo) = DialogResult.Yes Then
                        For Each projFile As VS2005ProjectFile In reloadProjs
                            Dim projFileName As String = projFile.ProjectFileName
                            ' Slots are chosen by name: "Business Layer" goes to index 2, "Data
                            ' Access Layer" to index 1, and anything else to index 0. The list
                            ' order must match this; a shorter list throws, and the Catch below
                            ' swallows it. Reloaded objects are built with an empty appDirPath.
                            If projFileName.Contains("Business Layer") Then
                                Me.ProjectFiles(2) = New VS2005ProjectFile(projFileName, "")

                            ElseIf projFileName.Contains("Data Access Layer") Then
                                Me.ProjectFiles(1) = New VS2005ProjectFile(projFileName, "")

                            Else
                                Me.ProjectFiles(0) = New VS2005ProjectFile(projFileName, "")

                            End If

                        Next
                    Else
                        For Each projFile As VS2005ProjectFile In reloadProjs
                            Dim projFileName As String = projFile.ProjectFileName
                            If projFileName.Contains("Business Layer") Then
                                ' Declining keeps the loaded objects and only moves their ReadTime
                                ' to now, using the same name-to-slot mapping.
                                Me.ProjectFiles(2).ReadTime = Date.Now

                            ElseIf projFileName.Contains("Data Access Layer") Then
                                Me.ProjectFiles(1).ReadTime = Date.Now

                            Else
                                Me.ProjectFiles(0).ReadTime = Date.Now

                            End If
                        Next
                    End If
                End If

            Catch ex As Exception
            Finally
                ' Always cleared, even when an exception was swallowed, so later notifications are
                ' checked again.
                inCheck = False
            End Try
        End If
    End Sub
#End Region

    ''' <summary> Read the solution file, return list of associated projects </summary>
    Private Function GetProjectsFromSolution(ByVal fileText As String, Optional ByVal appDirPath As String = "") As List(Of VS2005ProjectFile)
        ' Parsed projects go into ProjectFiles; the returned list is never filled.
        Dim answer As New List(Of VS2005ProjectFile)
        Dim start As Integer = 0
        Dim locn As Integer = 0
        Dim endlocn As Integer = 0
        Dim projectString As String
        ' For each section of text defining a project ...
        Do
            ' ... find the first ocurrence of the word Project in the solution file text ...
            locn = fileText.IndexOf("Project", start, StringComparison.InvariantCulture)
            ' The loop ends only when no further "Project" or "EndProject" is found.
            If locn < 0 Then Return answer              ' ... no more projects.
            ' Skips the 7 characters of "Project". For a line starting Project("{...}") = ..., the
            ' block begins at "(".
            locn = locn + 7
            ' ... find the first ocurrence of the word EndProject in the solution file text ...
            endlocn = fileText.IndexOf("EndProject", locn, StringComparison.InvariantCulture)
            If endlocn < 0 Then Return answer          ' ... no more projects.
            ' ... project text starts after locn and continues to endlocn:
            projectString = fileText.Substring(locn, endlocn - locn)
            ' ... the end of this project is also the start of next project:
            start = endlocn + 10
            ' ... turn the project text into a foundation object ...
            Dim projectFile As VS2005ProjectFile = GetProjectFromString(projectString, appDirPath)
            ' ... if successful, add interior project to list of project files
            If Not IsNothing(projectFile) Then ProjectFiles.Add(projectFile)
        Loop

    End Function

    ' Return VS version that solution file was generated by (most recently opened)
    ' Code based on workstation\framework\sln_rename.cpp in VSSLN project
    '   sln file refers to project files by GUID; overwriting VS2005 solution file with VS2008 project file
    '   means that VS2008 does not search to find new solution file created by VS2008-based designer,
    '   since it sees GUIDs in solution file and thinks it already knows about the projects named there.
    Friend Shared Function GetVSVersion() As String
        Dim filecontent As String = ""
        Dim solutionFilePath As String = ""
        ' Uses the cached content when an instance exists. Otherwise it reads the .sln file, or
        ' falls back to the stored VS setting when the file is missing.
        If IsNothing(_instance) Then
            solutionFilePath = SharedUtils.GetApplicationPath("", ApplicationFunctions.GetApplicationName() & ".sln")
            If Not String.IsNullOrEmpty(solutionFilePath) AndAlso File.Exists(solutionFilePath) Then
                filecontent = CacheUtils.GetFile(solutionFilePath)
            Else
                Return AppInfoSettings.Current.GetVSForSolutionFileSetting
            End If
        Else
            filecontent = _instance.FileContent
        End If

        If String.IsNullOrEmpty(filecontent) Then Return ""
        Dim index1 As Integer = filecontent.IndexOf("Solution", StringComparison.InvariantCultureIgnoreCase)
        ' Each word must start within 10 characters of the previous match, so that "Solution File
        ' Format Version" is found as one phrase. Each index is left on the last letter of its
        ' word.
        If index1 > 0 Then index1 = index1 + "Solution".Length - 1
        Dim index2 As Integer = filecontent.IndexOf("File", index1, StringComparison.InvariantCultureIgnoreCase)
        If index2 > 0 AndAlso index2 - index1 < 10 Then
            index2 = index2 + "File".Length - 1
            index1 = filecontent.IndexOf("Format", index2, StringComparison.InvariantCultureIgnoreCase)
        End If
        If index1 > 0 AndAlso index1 - index2 < 10 Then
            index1 = index1 + "Format".Length - 1
            index2 = filecontent.IndexOf("Version", index1, StringComparison.InvariantCultureIgnoreCase)
        End If
        If index2 > 0 AndAlso index2 - index1 < 10 Then
            ' Id likely version; next string must be "12.xx"
            Dim chars As Char() = {"1"c, "2"c, "3"c, "4"c, "5"c, "6"c, "7"c, "8"c, "9"c, "0"c, "."c}
            ' Takes the run of digits and dots after "Version". For example, "Format Version
            ' 12.00" gives "12.00".
            Dim locn As Integer = filecontent.IndexOfAny(chars, index2 + "Version".Length)
            Dim locn2 As Integer = locn + 1
            While filecontent.IndexOfAny(chars, locn2) = locn2
                locn2 = locn2 + 1
            End While
            Dim versionString As String = filecontent.Substring(locn, locn2 - locn).Trim
            Dim versionNumber As Decimal
            If Decimal.TryParse(versionString, versionNumber) Then
                ' Format 12.00 is shared by two releases, so the "# Visual Studio" comment line
                ' decides: "2012" maps to VS2012 and anything else to VS2013.
                If CDbl(versionNumber) = 12.0 Then
                    Dim crLoc As Integer = filecontent.IndexOf("#", StringComparison.InvariantCultureIgnoreCase)
                    ' Skips 13 characters past the "#". With "# Visual Studio 2013" this lands
                    ' inside "Studio", so the next digit run is "2013".
                    Dim vStudio As Integer = filecontent.IndexOfAny(chars, crLoc + "Visual Studio".Length)
                    Dim vStudio2 As Integer = vStudio + 1
                    While filecontent.IndexOfAny(chars, vStudio2) = vStudio2
                        vStudio2 = vStudio2 + 1
                    End While
                    Dim vsString As String = filecontent.Substring(vStudio, vStudio2 - vStudio).Trim
                    If vsString = "2012" Then
                        Return "VS2012"
                    End If
                    Return "VS2013"
                ElseIf CDbl(versionNumber) = 11.0 Then
                    Return "VS2010"
                ElseIf CDbl(versionNumber) = 10.0 Then
                    Return "VS2008"
                ElseIf CDbl(versionNumber) = 9.0 OrElse versionNumber < 9 Then
                    Return "VS2005"
                End If
            End If
        End If
        ' Still here, VS2012 solution files may not have "Format Version" line so we'll look instead for
        ' # Visual Studio 2012
        index2 = filecontent.IndexOf("#", StringComparison.InvariantCultureIgnoreCase)
        Dim VisualLoc As Integer = filecontent.IndexOf("Visual", index2, StringComparison.InvariantCultureIgnoreCase)
        If VisualLoc > 0 AndAlso VisualLoc - index2 < 10 Then
            VisualLoc = VisualLoc + "Visual".Length - 1
            index2 = filecontent.IndexOf("Studio", VisualLoc, StringComparison.InvariantCultureIgnoreCase)
        End If
        If VisualLoc > 0 AndAlso VisualLoc - index2 < 10 Then
            ' Id likely version; next string must be "12.xx"
            Dim chars As Char() = {"1"c, "2"c, "3"c, "4"c, "5"c, "6"c, "7"c, "8"c, "9"c, "0"c, "."c}
            Dim locn As Integer = filecontent.IndexOfAny(chars, index2 + "Studio".Length)
            Dim locn2 As Integer = locn + 1
            While filecontent.IndexOfAny(chars, locn2) = locn2
                locn2 = locn2 + 1
            End While
            Dim versionString As String = filecontent.Substring(locn, locn2 - locn).Trim
            Dim versionNumber As Decimal
            If Decimal.TryParse(versionString, versionNumber) Then
                If versionNumber = 2013 Then
                    Return "VS2013"
                ElseIf versionNumber = 2012 Then
                    Return "VS2012"
                ElseIf versionNumber = 2010 Then
                    Return "VS2010"
                ElseIf versionNumber = 2008 Then
                    Return "VS2008"
                ElseIf versionNumber = 2005 OrElse versionNumber < 2005 Then
                    Return "VS2005"
                End If
            End If

        End If
        Dim locSolution As String = AppInfoSettings.Current.GetOptionValue("SolutionFileValue", Nothing, GalvaVik.Designer.Cdf.Constants.DeviceSizeEnum.Large).ToString
        If Not IsNothing(locSolution) AndAlso Not String.IsNullOrEmpty(locSolution) Then Return locSolution
        Return ""
    End Function

    ''' <summary> Convert block of items from the solution file into a project foundation object,
    ''' foundation object will fill itself in from the file content on its own time </summary>
    Private Function GetProjectFromString(ByVal projDescription As String, Optional ByVal appDirPath As String = "") As VS2005ProjectFile
        Dim index As Integer = 0
        ' Expects the .sln project line shape: Project("{type}") = "Name", "Path", "{guid}". The
        ' first quoted value is stored as SolutionGUID.
        Dim solutionGUIDString As String = GetEmbeddedString(projDescription, index)
        If solutionGUIDString = "" Then Return Nothing
        ' Moves past the value just read plus its closing quote, so the next GetEmbeddedString
        ' call finds the following quoted value.
        index = projDescription.IndexOf(solutionGUIDString, index, StringComparison.InvariantCultureIgnoreCase)
        index = index + solutionGUIDString.Length + 1
        Dim assemblyNameString As String = GetEmbeddedString(projDescription, index)
        If assemblyNameString = "" Then Return Nothing
        index = projDescription.IndexOf(assemblyNameString, index, StringComparison.InvariantCultureIgnoreCase)
        index = index + assemblyNameString.Length + 1
        Dim relativePathString As String = GetEmbeddedString(projDescription, index)
        ' An empty value or a missing quote at any step drops the whole project.
        If relativePathString = "" Then Return Nothing
        index = projDescription.IndexOf(relativePathString, index, StringComparison.InvariantCultureIgnoreCase)
        index = index + relativePathString.Length + 1
        ' At this point only, the guid for the project is given in second slot
        ' (actually, there is no second slot, so the GUID is in the third slot).
        Dim projectGUIDString As String = GetEmbeddedString(projDescription, index)
        If projectGUIDString = "" Then Return Nothing
        Dim projectFilePath As String = SharedUtils.GetApplicationPath("", relativePathString, appDirPath)
        ' Projects whose file is not on disk are dropped from the list without notice.
        If Not File.Exists(projectFilePath) Then Return Nothing
        ' All the information is located and not empty.
        Dim answer As New VS2005ProjectFile(projectFilePath, appDirPath)
        answer.AssemblyName = assemblyNameString
        answer.RelativePath = relativePathString
        answer.ProjectGUID = projectGUIDString
        answer.SolutionGUID = solutionGUIDString
        ' Mark each Layer Project accordingly
        answer.IsBusinessLayer = answer.RelativePath.StartsWith("Business Layer", StringComparison.InvariantCulture)
        answer.IsDataLayer = answer.RelativePath.StartsWith("Data Access Layer", StringComparison.InvariantCulture)
        Return answer
    End Function

    Private Function GetEmbeddedString(ByVal txt As String, ByVal locn As Integer) As String
        ' Returns the text between the next pair of double quotes at or after locn. It returns ""
        ' if either quote is missing, and also for "" in the file, which callers treat as failure.
        Dim loc1 As Integer = txt.IndexOf("""", locn, StringComparison.InvariantCultureIgnoreCase)
        If loc1 < 0 Then Return ""
        loc1 = loc1 + 1
        Dim loc2 As Integer = txt.IndexOf("""", loc1, StringComparison.InvariantCultureIgnoreCase)
        If loc2 < 0 Then Return ""
        Return txt.Substring(loc1, loc2 - loc1)
    End Function

    ''' <summary> Find the project that contains this relative-path file name </summary>
    Public Function GetProjectContaining(ByVal fileName As String) As VS2005ProjectFile
        ' NOTE:  fileName must be relative path name, not absolute name
        Dim answer As VS2005ProjectFile
        ' Returns the first project holding the reference, or Nothing.
        For Each answer In ProjectFiles
            If answer.FileReferenceExists(fileName) Then Return answer
        Next
        Return Nothing
    End Function

    Friend Function SelectProjectForFile(ByVal fullName As String) As VS2005ProjectFile
        '-- The order of the project files determines this choice: << must match order in AppInfo settings >>.
        If fullName.Contains("Business Layer") Then
            Return Me.ProjectFiles(2)
        ElseIf fullName.Contains("Data Access Layer") Then
            Return Me.ProjectFiles(1)
        Else
            Return Me.ProjectFiles(0)
        End If
    End Function

    Friend Function SaveAllProjectsChanged(Optional ByVal roList As List(Of String) = Nothing) As Boolean
        Dim answer As Boolean = True
        For Each testProj As VS2005ProjectFile In ProjectFiles
            If testProj.DataChanged Then
                ' A failed save leaves DataChanged set, so a later call tries again. The project's
                ' name is added to roList when one is given.
                Dim ok As Boolean = testProj.Save(False, False)
                If ok Then
                    testProj.DataChanged = False
                Else
                    If roList IsNot Nothing Then roList.Add(testProj.ProjectFileName) ' List project files not saved due to ReadOnly
                    answer = False
                End If
            End If
        Next

        ' The solution file is saved regardless of project results. Its own result does not affect
        ' the returned value.
        Me.Save()
        Return answer
    End Function

    Friend Function Save(Optional ByVal force As Boolean = True, Optional ByVal prompt As Boolean = False) As Boolean
        ' Returns False both when nothing changed and when writing is not allowed. Only a
        ' completed write returns True.
        If DataChanged Then
            ' Make sure the file is not ReadOnly; if it is, set allowed status (prompt user if option is set)
            If (File.GetAttributes(SolutionFilePath) And FileAttributes.ReadOnly) = FileAttributes.ReadOnly Then
                ' IsWriteAllowed decides, and may prompt, whether the read-only file can be
                ' written. The warning is shown only when writing goes ahead.
                If Not GalvaVik.DesignerUI.PageBuilder.PageUtils.IsWriteAllowed(SolutionFilePath, force, prompt, "saved", False) Then Return False
                Dim roMsg As String = "GalvaVik Designer has unset the read-only flag of solution file " & SolutionFilePath & " ."
                StatusMessage.Show(StatusMessage.MessageLevel.Warning, roMsg, StatusMessage.MessagePriority.Normal, False)
            End If

            ' Writes the whole cached content back as UTF-8, then clears the flag.
            SharedUtils.WriteTextFile(SolutionFilePath, FileContent, False, True, "UTF8")
            DataChanged = False
            Return True
        End If

        Return False
    End Function

    ''' <summary> Called when solution is closing, to make sure changes properly saved </summary>
    Friend Shared Sub CloseSolution(Optional ByVal saveFlg As Boolean = True)
        If IsNothing(_instance) Then Return
        If saveFlg Then
            Try
                ' Errors while saving are swallowed, so closing always completes and clears the
                ' instance.
                Instance().SaveAllProjectsChanged()
            Catch ex As Exception
            End Try
        End If
        _instance = Nothing
    End Sub

    ''' <summary> Remove a file reference from the Project in the given Solution. </summary>
    ''' <remarks> Solution is updated directly to disk; change takes place immediately. </remarks>
    Friend Shared Function RemoveFileFromSolution(ByVal filePath As String) As Boolean
        Dim appType As SharedUtils.ApplicationProjectType = AppInfoSettings.Current.GetAppType
        ' Only web application types have a solution file here. filePath must be relative; True
        ' means a containing project was found and the reference removed from it.
        If appType = SharedUtils.ApplicationProjectType.WebApplicationForDotNet OrElse appType = SharedUtils.ApplicationProjectType.Website Then
            Dim solutionFile As VS2005SolutionFile = VS2005SolutionFile.Instance
            Dim projectFile As VS2005ProjectFile = solutionFile.GetProjectContaining(filePath)
            If Not IsNothing(projectFile) Then
                projectFile.RemoveFileReference(filePath, False)
                Return True
            End If
        End If
        Return False
    End Function
End Class
End Namespace
