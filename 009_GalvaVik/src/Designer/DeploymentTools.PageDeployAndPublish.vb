' Generates the application's user-interface files through an XSLT generator, gathers warnings
' raised during that build into a shared dictionary and posts them to the main window as one
' status message, and can request page URLs one by one on a low-priority background thread. It
' also holds a publish hierarchy. BasePublish lists the source tree when it is constructed, and
' Start copies that tree recursively through abstract directory, copy and path operations.
' NetworkPublish implements those operations with the file system and FTPPublish over an FTP
' connection. For FTP, OpenConnection must run before Start and CloseConnection after it. A
' factory base for native mobile apps closes the file.
Imports System.ComponentModel
Imports System.Data.OleDb
Imports System.Threading
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports GalvaVik.Designer.CodeGenerator
Imports GalvaVik.Designer.LayoutBuilder
Imports GalvaVik.DesignerUI
Imports GalvaVik.DesignerUI.ToolWindow
Imports GalvaVik.DesignerUI.Main
Imports BaseClasses.Utils
Imports System.IO
Imports GalvaVik.Designer.DeviceDetector
Imports GalvaVik.Designer.Cdf
Imports GalvaVik.VaultSupport
Imports ComponentFactory.Krypton.Toolkit

Imports System.Web.Mail
Imports EnterpriseDT.Net.Ftp


Namespace Designer
    Partial Friend Class DeploymentTools

        ''' <summary>
        ''' Delegate type taking the cutoff time and the status and progress callbacks; unlike
        ''' LoadXSL it has no buildCurrentPage parameter.
        ''' </summary>
        Public Delegate Sub LoadXSLDelegate(ByVal regenerateFilesOlderThan As DateTime, ByVal messageDelegate As StatusMessageEventHandler, ByVal incrementDelegate As BuildStatusDialog.IncrementCounterDelegate)

        ''' <summary>
        ''' Picks the template set from the application's code language; a language that is neither
        ''' C# nor VB initializes no templates. IsLoadingXSL stays raised while the templates load.
        ''' </summary>
        Private Shared Sub LoadXSL(ByVal regenerateFilesOlderThan As DateTime, ByVal messageDelegate As StatusMessageEventHandler, ByVal incrementDelegate As BuildStatusDialog.IncrementCounterDelegate, ByVal buildCurrentPage As Boolean)
            ShowMessage(messageDelegate, "Loading application generation templates.", StatusMessage.MessageLevel.Information, StatusMessage.MessagePriority.Trace)
            IsLoadingXSL = True
            Select Case ApplicationFunctions.GetApplicationCodeLanguage
                Case Management.CodeLanguage.CSharp
                    XSLTGenerator.InitializeCSXSL()

                Case Management.CodeLanguage.VB
                    XSLTGenerator.InitializeVBXSL()

            End Select
            IsLoadingXSL = False
        End Sub

        ''' <summary>
        ''' Has the same parameters as StartPagesDeploy, so that method can be called through this
        ''' delegate.
        ''' </summary>
        Public Delegate Sub StartPagesDeployDelegate(ByVal regenerateFilesOlderThan As DateTime, ByVal messageDelegate As StatusMessageEventHandler, ByVal incrementDelegate As BuildStatusDialog.IncrementCounterDelegate, ByVal buildCurrentPage As Boolean)

        ''' <summary>
        ''' Clears the warning store and generator cache, configures a generator from the license
        ''' level and application settings, counts the pages needing regeneration, runs
        ''' BuildProcessor, then reports the count and time. Warnings are cleared first and shown
        ''' last, so the final message holds only what InsertErrorMessage collected during this run.
        ''' </summary>
        Private Shared Sub StartPagesDeploy(ByVal regenerateFilesOlderThan As DateTime, ByVal messageDelegate As StatusMessageEventHandler, ByVal incrementDelegate As BuildStatusDialog.IncrementCounterDelegate, ByVal buildCurrentPage As Boolean)

            Dim numPageFiles As Integer = 0

            Dim start As DateTime
            Dim [end] As DateTime
            Dim duration As TimeSpan
            Dim secs As Double
            start = DateTime.Now
            [end] = DateTime.Now
            duration = [end].Subtract(start)
            secs = duration.TotalSeconds

            'delete the errorMsg
            _errorMsg.Clear()

            XSLTCodeGenFunctions.ClearCache()

            Dim productLevel As String = LicenseFeatures.GetProductLevel()
            Dim lanrodexEdition As XSLTGenerator.LANRODEXEditionEnum
            ' Only the Enterprise level maps to the Enterprise edition; every other product level,
            ' including unrecognised ones, generates as Trial.
            If productLevel = LicenseFeatures.Levels.Enterprise Then
                lanrodexEdition = XSLTGenerator.LANRODEXEditionEnum.Enterprise
            Else
                lanrodexEdition = XSLTGenerator.LANRODEXEditionEnum.Trial
            End If
            Dim dataAccel As XSLTGenerator.DataAccessTypeEnum
            ' The option is read for the Large device size; a true value selects stored-procedure
            ' data access, anything else inline SQL.
            If CBool(AppInfoSettings.Current.GetOptionValue("GenerateStoredProcedures", Nothing, Cdf.Constants.DeviceSizeEnum.Large)) Then
                dataAccel = XSLTGenerator.DataAccessTypeEnum.StoredProcedure
            Else
                dataAccel = XSLTGenerator.DataAccessTypeEnum.Inline
            End If

            Dim frameworkVersion As DesignerSettings.WhichFrameworkVersion = AppInfoSettings.Current.GetFrameworkFromString
            Dim myCodeLanguage As Management.CodeLanguage = AppInfoSettings.Current.GetCodeLanguageFromString

            Dim generator As New XSLTGenerator(SharedUtils.GetApplicationDirectory, ApplicationFunctions.GetApplicationName, ApplicationFunctions.GetApplicationNamespace, myCodeLanguage, frameworkVersion, lanrodexEdition, dataAccel, CommonUtils.GetCodeBehindTemplatePath())

            Dim compTable As DataTable = Nothing
            ' The count is found by a separate pass over the component table before the build and
            ' is used only in the final message.
            numPageFiles = NumberOfPagesToDeploy(compTable, regenerateFilesOlderThan)

            ' Timing starts after the counting pass, so the reported seconds cover only
            ' BuildComponentTable.
            Dim uiGenStarted As DateTime = DateTime.Now

            ' Build everything. 
            MyFilesBuilt.Clear()
            ' Both the built-file list and the processor's queue are emptied so entries from an
            ' earlier build are not processed or reported again.
            BuildProcessor.FilesToProcess.Clear()
            BuildProcessor.BuildComponentTable(generator, regenerateFilesOlderThan, messageDelegate, incrementDelegate, buildCurrentPage)

            [end] = DateTime.Now
            duration = [end].Subtract(uiGenStarted)
            secs = duration.TotalSeconds

            ' For example, 12 files taking exactly 1 second gives "Finished building 12 User
            ' Interface files in 1 second."; a zero count reports nothing to rebuild although the
            ' build still ran.
            If numPageFiles > 0 Then
                ShowMessage(messageDelegate, "Finished building " & CStr(numPageFiles) & " User Interface files in " & CStr(secs) & " " & GetSecondsString(secs) & ".", StatusMessage.MessageLevel.Information, StatusMessage.MessagePriority.Trace)
            Else
                ShowMessage(messageDelegate, "There are no user interface files that require re-build.", StatusMessage.MessageLevel.Information, StatusMessage.MessagePriority.Trace)
            End If
            ShowWarningMessage()
        End Sub

        ''' <summary>
        ''' Flattens the warning dictionary into one text: each heading on its own line, then its
        ''' bullets numbered from 1. A heading with bullets A and B becomes the heading line, " 1.
        ''' A" and " 2. B". The message is posted with BeginInvoke, so AddStatusMessage runs on the
        ''' form's UI thread and this method does not wait for it.
        ''' </summary>
        Private Shared Sub ShowWarningMessage()
            Dim iter As IDictionaryEnumerator = _errorMsg.GetEnumerator
            Dim mainWindow As MainForm = MainForm.Instance
            Dim warningMsg As String = ""
            Dim bulletList As ArrayList
            While iter.MoveNext()
                warningMsg = warningMsg & iter.Key.ToString & vbCrLf
                ' Values are the ArrayLists made by InsertErrorMessage; a null value produces only
                ' the heading line.
                If (Not iter.Value Is Nothing) Then
                    bulletList = CType(iter.Value, ArrayList)
                    For i As Integer = 0 To bulletList.Count - 1
                        warningMsg = warningMsg & " " & (i + 1).ToString & ". " & bulletList(i).ToString & vbCrLf
                    Next
                End If
            End While
            ' With no collected warnings the text stays empty and nothing is posted.
            If warningMsg <> "" Then
                Dim statArgs As New StatusMessageEventArgs(warningMsg, StatusMessage.MessageLevel.Warning, StatusMessage.MessagePriority.Normal)
                Try
                    ' The event-args array is wrapped in an Object array so it reaches
                    ' AddStatusMessage as one argument instead of being spread into separate
                    ' parameters.
                    mainWindow.BeginInvoke(mainWindow.AddStatusMessage, New Object() {New StatusMessageEventArgs() {statArgs}})
                Catch ex As Exception
                    'Can ignore because we can lose one message in an obvious case
                End Try
            End If
        End Sub

        ''' <summary>
        ''' Groups bullet points under a heading. A heading gets its list on first use, and a bullet
        ''' equal to one already in that list is skipped, so a problem reported many times appears
        ''' once.
        ''' </summary>
        Friend Shared Sub InsertErrorMessage(ByVal mainMsg As String, ByVal bulletPt As String)
            If Not _errorMsg.ContainsKey(mainMsg) Then
                _errorMsg.Add(mainMsg, New ArrayList)
            End If
            Dim bulletArray As ArrayList = CType(_errorMsg.Item(mainMsg), ArrayList)
            If Not bulletArray.Contains(bulletPt) Then
                bulletArray.Add(bulletPt)
            End If
        End Sub

        ''' <summary>
        ''' Sums the per-component file counts from UIGenerator over rows that are not folders and
        ''' have a non-empty CDFPath, and returns the built table through compTable. An empty table
        ''' returns 0 at once.
        ''' </summary>
        Private Shared Function NumberOfPagesToDeploy(ByRef compTable As DataTable, ByVal regenerateFilesOlderThan As DateTime) As Integer
            Dim componentRows() As DataRow
            Dim row As DataRow
            Dim relPath As String
            Dim numFiles As Integer = 0

            compTable = ComponentTable.BuildComponentTable
            If compTable.Rows.Count <> 0 Then
                componentRows = compTable.Select
            Else
                Return 0
            End If

            Dim start As DateTime = DateTime.Now

            For Each row In componentRows
                If CStr(row("Type")) <> "(folder)" Then
                    ' Get the path to the CDF. For subforms, this is of the form
                    ' (componentFolder)>(subformName).
                    relPath = CStr(row("CDFPath"))
                    ' Only some rows in the ComponentTable are for actual components. The others are for non-component cdfs.
                    If relPath.Length <> 0 Then
                        ' A component whose count throws adds nothing instead of ending the count;
                        ' rows returning 2, 0 and an exception give a total of 2.
                        Try
                            numFiles = numFiles + UIGenerator.NumberOfFilesToGenerateForComponent(relPath, regenerateFilesOlderThan)
                        Catch ex As Exception
                        End Try
                    End If
                End If
            Next
            Return numFiles
        End Function

        Private Shared Function GetSecondsString(ByVal secs As Double) As String
            ' Only exactly 1.0 is singular; 0 or 1.5 both give "seconds".
            If secs = 1 Then
                Return "second"
            Else
                Return "seconds"
            End If
        End Function

        ' Helper for compiling pages asynchronously. Runs in its own thread.
        Private Class AspxPageAsynchronousCompiler
            ''' <summary>
            ''' Base against which the relative page URLs are resolved in CompilePage.
            ''' </summary>
            Private baseUri As Uri
            ''' <summary>
            ''' Timeout passed to NetUtils.TestUrl for every page request.
            ''' </summary>
            Private pageCompileTimeout As Integer = 3600000
            ''' <summary>
            ''' URLs added by AddPage or AddPages, requested in insertion order by CompileAll.
            ''' </summary>
            Private pageUrls As New ArrayList

            Friend Sub New(ByVal baseUri As Uri)
                Me.baseUri = baseUri
            End Sub

            ''' <summary>
            ''' Thread entry point. Exceptions are swallowed because an unhandled exception on a
            ''' worker thread ends the whole process.
            ''' </summary>
            Friend Sub Main()
                Try
                    CompileAll()
                Catch ex As Exception
                    ' swallow exceptions.
                End Try
            End Sub

            ' NOTE: the threading support here assumes that no new pages are added once CompileAll() has been called
            ' (i.e. that all pages are added before d.CompileAll() is called).
            Friend Sub AddPage(ByVal pageUrl As String)
                ' Takes the same instance lock that CompileAll holds, so an add made during
                ' compiling waits until every queued page has been requested.
                SyncLock Me
                    pageUrls.Add(pageUrl)
                End SyncLock
            End Sub

            Friend Sub AddPages(ByVal pageUrls As String())
                SyncLock Me
                    Me.pageUrls.AddRange(pageUrls)
                End SyncLock
            End Sub

            ''' <summary>
            ''' Holds the lock across all requests, so pages are requested one at a time. The
            ''' Boolean from each CompilePage is discarded, so a page that returns False does not
            ''' stop the rest.
            ''' </summary>
            Friend Sub CompileAll()
                SyncLock Me
                    Dim pageUrl As String
                    For Each pageUrl In pageUrls
                        CompilePage(pageUrl)
                    Next
                End SyncLock
            End Sub

            Private Function CompilePage(ByVal pageUrl As String) As Boolean
                ' Uri(base, relative) resolution: if the base ends in a slash the page path goes
                ' under it; otherwise the base's last segment is replaced.
                Dim u As String = New Uri(baseUri, pageUrl).ToString
                Return NetUtils.TestUrl(u, True, pageCompileTimeout, "", Nothing)
            End Function

            ''' <summary>
            ''' Returns the started thread so the caller can wait on or inspect it.
            ''' </summary>
            Friend Function createAndStartThread() As Thread
                Dim t As Thread = createThread(Me)
                t.Start()
                Return t
            End Function

            ''' <summary>
            ''' Builds but does not start the thread. It runs obj.Main, is named with the log ID so
            ''' it can be told apart, and runs at lowest priority so requesting pages competes
            ''' little with the designer.
            ''' </summary>
            Friend Shared Function createThread(ByVal obj As AspxPageAsynchronousCompiler) As Thread
                Dim cb As New ThreadStart(AddressOf obj.Main)
                Dim t As New Thread(cb)
                t.Name = "DeploymentTools" & CommonUtils.LogID()
                t.Priority = ThreadPriority.Lowest
                Return t
            End Function

        End Class


    End Class

    ''' <summary>
    ''' Publishes through the file system. Destinations are full paths, there is no connection to
    ''' manage, and existing files are overwritten after their read-only flag is cleared.
    ''' </summary>
    Public Class NetworkPublish
        Inherits BasePublish

        Protected Overrides ReadOnly Property DirectorySeparator() As String
            Get
                Return "\"
            End Get
        End Property

        Public Sub New(ByVal strFromPath As String, ByVal strToPath As String)
            MyBase.New(strFromPath, strToPath)

        End Sub

        ''' <summary>
        ''' No connection is needed for file-system copying, so Start can run without OpenConnection
        ''' or CloseConnection.
        ''' </summary>
        Public Overrides Sub OpenConnection()

        End Sub

        Public Overrides Sub CloseConnection()

        End Sub


        Public Overrides Sub Copy(ByVal strFromPath As String, ByVal destDirectory As String, ByVal destFileName As String)
            ' destDirectory is the full destination path supplied by DirectoryCopy, so the file
            ' lands in it directly.
            Dim strDestPath As String = destDirectory + "\" + destFileName
            ' An existing read-only target is made writable first, because File.Copy with
            ' overwrite fails on a read-only destination.
            SetFileReadOnly(strDestPath, False)
            File.Copy(strFromPath, strDestPath, True)
        End Sub

        Public Overrides Sub CreateDirectory(ByVal dirName As String)
            ' Directory.CreateDirectory also creates missing parent directories and does nothing
            ' when the directory exists.
            Directory.CreateDirectory(dirName)
        End Sub

        ''' <summary>
        ''' Every directory is addressed by its full path, so there is no current directory to
        ''' track.
        ''' </summary>
        Public Overrides Sub ChangeDirectory(ByVal dirName As String)
            'just ignore this
        End Sub

        Public Overrides Function ExistsDirectory(ByVal dirName As String) As Boolean
            Return Directory.Exists(dirName)
        End Function

        Public Overrides Function BuildDestinationPath(ByVal directoryPath As String, ByVal addlDirectory As String) As String
            Return directoryPath & "\" & addlDirectory
        End Function

        'from the (dark) archives... a way to set the read only attribute
        Private Sub SetFileReadOnly(ByVal fileName As String, ByVal bReadOnly As Boolean)
            Dim attrs As FileAttributes
            ' Empty names and paths that exist as neither file nor directory return unchanged, so
            ' Copy can call this for a destination not yet created.
            If Len(fileName) < 1 Then
                Exit Sub
            End If
            If File.Exists(fileName) = False AndAlso Directory.Exists(fileName) = False Then
                Exit Sub
            End If
            attrs = File.GetAttributes(fileName)
            ' Attributes are written only when the flag must change. Xor removes just the ReadOnly
            ' bit, so ReadOnly with Archive becomes Archive.
            If bReadOnly Then
                If (attrs And FileAttributes.ReadOnly) = 0 Then
                    File.SetAttributes(fileName, (attrs Or FileAttributes.ReadOnly))
                End If
            ElseIf (CInt(attrs) And FileAttributes.ReadOnly) > 0 Then
                File.SetAttributes(fileName, attrs Xor FileAttributes.ReadOnly)
            End If
        End Sub
    End Class

    ''' <summary>
    ''' Copies a source directory tree to a destination. DirectoryCopy drives the walk, and
    ''' subclasses supply how directories are checked, created and entered, how files are copied,
    ''' and how child paths are joined.
    ''' </summary>
    Public MustInherit Class BasePublish
        Private _FromPath As String = String.Empty
        Private _ToPath As String = String.Empty
        ''' <summary>
        ''' Filled once by the constructor from the source tree; DirectoryCopy does its own listing
        ''' and never reads this list.
        ''' </summary>
        Private _filesList As FileInfo()
        ''' <summary>
        ''' Total bytes of the files found by the constructor's scan.
        ''' </summary>
        Private _totalSize As Long = 0

        Protected MustOverride ReadOnly Property DirectorySeparator() As String

        'opens and connects a connection
        Public MustOverride Sub OpenConnection()

        'closes a connection that is opened
        Public MustOverride Sub CloseConnection()

        'Copies a source file to destination
        Public MustOverride Sub Copy(ByVal strFromPath As String, ByVal destDirectory As String, ByVal destFileName As String)

        'Checks for the existence of a given directory
        Public MustOverride Function ExistsDirectory(ByVal dirName As String) As Boolean

        'Creates Directory dirname
        Public MustOverride Sub CreateDirectory(ByVal dirName As String)

        ' Change current directory to dirName
        Public MustOverride Sub ChangeDirectory(ByVal dirName As String)

        ' Build the complete destination path of an item
        Public MustOverride Function BuildDestinationPath(ByVal directoryPath As String, ByVal addlDirectory As String) As String

        Protected Property FromPath() As String
            Get
                Return _FromPath
            End Get
            Set(ByVal value As String)
                _FromPath = value
            End Set
        End Property

        Protected Property ToPath() As String
            Get
                Return _ToPath
            End Get
            Set(ByVal value As String)
                _ToPath = value
            End Set
        End Property

        Public Property FilesList() As FileInfo()
            Get
                Return _filesList
            End Get
            Set(ByVal value As FileInfo())
                _filesList = value
            End Set
        End Property

        Protected Property TotalSize() As Long
            Get
                Return _totalSize
            End Get
            Set(ByVal value As Long)
                _totalSize = value
            End Set
        End Property

        ''' <summary>
        ''' The whole source tree is scanned here, so a missing FromPath already fails on
        ''' construction. _totalSize is passed ByRef, so the recursive scan adds directly into the
        ''' field.
        ''' </summary>
        Public Sub New(ByVal strFromPath As String, ByVal strToPath As String)
            _FromPath = strFromPath
            _ToPath = strToPath

            ' Get the files in the application directory.
            Dim rootDir As New DirectoryInfo(FromPath)
            FilesList = FindFiles(rootDir, Nothing, True, _totalSize)

        End Sub

        ''' <summary>
        ''' Returns rootDir's own files first, then each subdirectory's files depth-first, and adds
        ''' every file's length to totalSize. A null pattern lists all files. With a pattern, a
        ''' GetFiles failure is caught and leaves files as Nothing.
        ''' </summary>
        Private Function FindFiles(ByVal rootDir As DirectoryInfo, ByVal fileSearchPattern As String, ByVal bRecursive As Boolean, ByRef totalSize As Long) As FileInfo()
            If IsNothing(rootDir) Then
                Throw New ArgumentNullException("rootDir")
            End If

            Dim files As FileInfo()
            Dim file As FileInfo
            files = Nothing

            If IsNothing(fileSearchPattern) Then
                files = rootDir.GetFiles()
            Else
                Try
                    files = rootDir.GetFiles(fileSearchPattern)
                Catch ex As Exception
                    ' "file open" problems from GetFiles() should not abort the whole operation.
                End Try
            End If

            ' Maintain the sum of all the file sizes. It will provide us with a total.
            For Each file In files
                totalSize = totalSize + file.Length
            Next

            ' The walk goes deeper only when this level's listing succeeded.
            If bRecursive AndAlso Not IsNothing(files) Then
                Dim fileList As New ArrayList(files)
                Dim subDirs As DirectoryInfo() = rootDir.GetDirectories()

                Dim myFiles As FileInfo()
                For Each dirInfo As DirectoryInfo In subDirs
                    myFiles = FindFiles(dirInfo, fileSearchPattern, True, totalSize)
                    If Not IsNothing(myFiles) AndAlso myFiles.Length >= 1 Then
                        fileList.AddRange(myFiles)
                    End If
                Next
                ' A new array is built only when subdirectories added files. A root with 3 files
                ' and a subfolder with 2 gives 5 > 3, so a 5-element array is returned with the
                ' root's files first.
                If fileList.Count > files.Length Then
                    ' A convoluted way to make a copy of the ArrayList as a FileInfo() object.
                    files = DirectCast(fileList.ToArray(GetType(FileInfo)), FileInfo())
                End If
            End If
            Return files

        End Function

        ''' <summary>
        ''' Copies FromPath into ToPath. The worker and event args are passed down so cancellation
        ''' is seen during the copy. FTPPublish needs OpenConnection first because its Connection
        ''' exists only after that call.
        ''' </summary>
        Public Sub Start(ByVal worker As BackgroundWorker, ByVal e As DoWorkEventArgs)

            DirectoryCopy(FromPath, ToPath, worker, e)
        End Sub

        Private Sub DirectoryCopy(ByVal sourceDirectory As String, ByVal destinationDirectory As String, ByVal worker As BackgroundWorker, ByVal e As DoWorkEventArgs)

            ' Cancellation is checked on entry, before each file and before each subdirectory.
            ' Exit Sub leaves only the current recursion level, and the parent's loop sees the
            ' flag and exits too. Files already copied stay in place.
            If worker IsNot Nothing AndAlso worker.CancellationPending Then
                e.Cancel = True
                Exit Sub
            End If

            ' A whitespace-only path counts as missing.
            If sourceDirectory Is Nothing OrElse _
           sourceDirectory.Trim.Length = 0 Then Throw New System.ArgumentNullException("sourceDirectory")

            If destinationDirectory Is Nothing OrElse _
           destinationDirectory.Trim.Length = 0 Then Throw New System.ArgumentNullException("destinationDirectory")

            If Not Directory.Exists(sourceDirectory) Then
                Throw New System.IO.DirectoryNotFoundException(sourceDirectory)
            End If

            ' Existence and creation go through the overridable members, so for FTP the path is
            ' taken relative to the server's base directory.
            If Not ExistsDirectory(destinationDirectory) Then
                CreateDirectory(destinationDirectory)
            End If

            ' The current directory is set here because FTPPublish.Copy uploads by file name only
            ' into the working directory.
            ChangeDirectory(destinationDirectory)

            'copy files and skip any files with hidden or system attributes
            Dim files As String() = Directory.GetFiles(sourceDirectory)
            Dim sourceFile As String
            Dim attrRead As FileAttributes
            Dim attrHidden As Integer
            Dim attrSystem As Integer
            Dim sourceFileName As String
            For Each sourceFile In files
                If worker IsNot Nothing AndAlso worker.CancellationPending Then
                    e.Cancel = True
                    Exit Sub
                End If
                attrRead = File.GetAttributes(sourceFile)
                attrHidden = CInt(attrRead) And FileAttributes.Hidden
                attrSystem = CInt(attrRead) And FileAttributes.System
                ' Hidden or System files are skipped. Every copied file reports the same value 50,
                ' so a handler can count reports but gets no fraction done.
                If attrHidden <= 0 AndAlso attrSystem <= 0 Then
                    sourceFileName = Path.GetFileName(sourceFile)
                    Copy(sourceFile, destinationDirectory, sourceFileName)
                    If worker IsNot Nothing Then
                        worker.ReportProgress(50)
                    End If
                End If
            Next

            ' Copy each subdirectory using recursion. 
            Dim directoryName As String
            Dim directories As String() = Directory.GetDirectories(sourceDirectory)
            For Each directoryName In directories
                If worker IsNot Nothing AndAlso worker.CancellationPending Then
                    e.Cancel = True
                    Exit Sub
                End If
                Dim dirtoCopyName As String = Path.GetFileName(directoryName)
                ' The child path is joined with the subclass separator. Files at this level are
                ' all copied before any recursion, so the working-directory change made in the
                ' child does not redirect them.
                DirectoryCopy(directoryName, BuildDestinationPath(destinationDirectory, dirtoCopyName), worker, e)
            Next
        End Sub
    End Class

    ''' <summary>
    ''' Publishes over FTP. Destination paths are relative to the server directory found at login,
    ''' and files are uploaded into the working directory that DirectoryCopy selects.
    ''' </summary>
    Public Class FTPPublish
        Inherits BasePublish

        ''' <summary>
        ''' Created by OpenConnection and set to Nothing by CloseConnection; Copy, ChangeDirectory,
        ''' CreateDirectory and ExistsDirectory dereference it without a null check, so it must be
        ''' open.
        ''' </summary>
        Private _connection As FTPConnection = Nothing
        Private _serverAddress As String
        Private _userName As String
        Private _password As String

        Protected Overrides ReadOnly Property DirectorySeparator() As String
            Get
                Return "/"
            End Get
        End Property

        Public Property Connection() As FTPConnection
            Get
                Return _connection
            End Get
            Set(ByVal value As FTPConnection)
                _connection = value
            End Set
        End Property

        ''' <summary>
        ''' Server directory at login followed by "/"; prefixed to the relative names given to
        ''' ChangeDirectory and ExistsDirectory.
        ''' </summary>
        Private _baseDir As String ' the base directory on the ftp server

        ''' <summary>
        ''' The local source tree is scanned by the base constructor; no network activity happens
        ''' until OpenConnection.
        ''' </summary>
        Public Sub New(ByVal strFromPath As String, ByVal server As String, ByVal strToPath As String, ByVal userName As String, ByVal password As String)
            MyBase.New(strFromPath, strToPath)
            _serverAddress = server
            _userName = userName
            _password = password
        End Sub

        ''' <summary>
        ''' Joins with "/", so "site" and "images" give "site/images".
        ''' </summary>
        Public Overrides Function BuildDestinationPath(ByVal directoryPath As String, ByVal addlDirectory As String) As String
            Return directoryPath & DirectorySeparator & addlDirectory
        End Function

        ''' <summary>
        ''' Calling this again, or before OpenConnection, only sets Connection to Nothing.
        ''' </summary>
        Public Overrides Sub CloseConnection()
            If Not IsNothing(Connection) Then
                Connection.Close()
            End If
            Connection = Nothing
        End Sub

        Public Overrides Sub Copy(ByVal strFromPath As String, ByVal destDirectory As String, ByVal destFileName As String)
            ' destDirectory is not used; the upload goes to the server's working directory, which
            ' DirectoryCopy sets before copying each level.
            Connection.UploadFile(strFromPath, destFileName)
        End Sub

        ' Change current directory to dirName, where dirName is relative to the base dir.
        Public Overrides Sub ChangeDirectory(ByVal dirName As String)
            ' dirName is appended straight after _baseDir, so it must be relative with no leading
            ' separator.
            Connection.ChangeWorkingDirectory(_baseDir + dirName)
        End Sub

        ' Create dirName, where dirName is relative to the base dir. Also creates intermediate directories in the chain.
        Public Overrides Sub CreateDirectory(ByVal dirName As String)
            ' Nothing and blank names do nothing.
            If Not IsNothing(dirName) Then

                If dirName.Trim.Length = 0 Then
                    Exit Sub
                End If
                ' Splitting on backslash, slash or the null character turns "a/b\c" into "a", "b",
                ' "c"; a name with no separator gives one part and is created directly under the
                ' base directory.
                Dim dirParts As String() = GetPathDirectories(dirName)

                ' The working directory before the walk is restored in the Finally block once the
                ' chain is built.
                Dim prevWorkDir As String = Connection.ServerDirectory
                Connection.ServerDirectory = _baseDir
                If IsNothing(dirParts) OrElse dirParts.Length = 1 Then
                    Connection.CreateDirectory(dirName)
                    Exit Sub
                End If
                Dim currDir As String = String.Empty
                Try
                    ' navigate into the directory chain, creating intermediate dirs as needed
                    For Each dir As String In dirParts
                        ' currDir grows "", "a/", "a/b/", so each check covers the chain so far
                        ' from the base. For "a/b": check "a", create it if missing, enter it;
                        ' then check "a/b", create "b" if missing, enter it.
                        If Not ExistsDirectory(currDir + dir) Then
                            Connection.CreateDirectory(dir)
                        End If
                        Connection.ChangeWorkingDirectory(dir)
                        currDir = currDir & dir & DirectorySeparator
                    Next
                Finally
                    Connection.ChangeWorkingDirectory(prevWorkDir)
                End Try
            End If

        End Sub

        Private Function GetPathDirectories(ByVal dirName As String) As String()

            ' Both separator styles are accepted so local-style and FTP-style paths split the same
            ' way.
            Dim separators() As Char = {"\"c, "/"c, ControlChars.NullChar}
            Return dirName.Split(separators)
        End Function

        ' Determine whether a directory exists. If dirName specifies a chain of directories, the entire chain
        ' must be present. dirName is relative to the base dir.
        Public Overrides Function ExistsDirectory(ByVal dirName As String) As Boolean
            ' A missing or blank name counts as existing.
            If IsNothing(dirName) OrElse dirName.Trim.Length = 0 Then
                Return True
            End If

            ' When implementing this method, it appears that the underlying FTP implementation returns bad
            ' results when you call the combined ChangeWorkingDirectory(path) call while the server is not
            ' in the base dir. Therefore, record the ServerDirectory now and ensure that we immediately reset
            ' the ServerDirectory after we mess with changing the directory (for throwing the exception).

            Dim prevWorkDir As String = Connection.ServerDirectory
            ' A directory is taken to exist when entering _baseDir plus dirName succeeds; any
            ' exception counts as not existing.
            Try
                Connection.ChangeWorkingDirectory(_baseDir + dirName)
            Catch ex As Exception
                Return False
            End Try
            ' After a successful check the previous working directory is restored, so callers keep
            ' their position.
            Connection.ChangeWorkingDirectory(prevWorkDir)
            Return True
        End Function

        Public Overrides Sub OpenConnection()
            ' Each open builds a new connection with the stored credentials. Binary transfer
            ' copies files byte for byte, and passive mode has the client open the data
            ' connections.
            Connection = New EnterpriseDT.Net.Ftp.FTPConnection()
            Connection.ServerAddress = _serverAddress
            Connection.UserName = _userName
            Connection.Password = _password
            Connection.TransferType = EnterpriseDT.Net.Ftp.FTPTransferType.BINARY
            Connection.ConnectMode = EnterpriseDT.Net.Ftp.FTPConnectMode.PASV
            Connection.Connect()
            ' The base directory is recorded right after login, with the trailing separator the
            ' relative names rely on.
            _baseDir = Connection.ServerDirectory & DirectorySeparator

        End Sub


    End Class

End Namespace

' Factory method pattern for creating a platform specific object
Namespace DesignerUI
    ''' <summary>
    ''' Subclasses decide which concrete NativeMobileApp CreateApp returns.
    ''' </summary>
    Public MustInherit Class NativeAppFactory
        Public MustOverride Function CreateApp() As NativeMobileApp
    End Class
End Namespace
