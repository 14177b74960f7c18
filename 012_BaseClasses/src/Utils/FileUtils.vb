Option Explicit On
Option Strict On

Imports System.IO
Imports System.Text
Imports System.Threading
Imports System.Web
Imports BaseClasses.IO.FileSystemInfoComparators

Namespace Utils

    Public Module FileUtils

#Region "Finding files"
        ''' <summary>
        ''' Collects files matching fileSearchPattern directly inside every subdirectory, at any
        ''' depth, whose name matches subdirSearchPattern. rootDir's own files are included when
        ''' bSearchRootDir is set. Files in non-matching folders are left out, even when a matching
        ''' folder lies below them.
        ''' </summary>
        Public Function FindFiles(ByVal rootDir As DirectoryInfo, ByVal subdirSearchPattern As String, ByVal fileSearchPattern As String, ByVal bSearchRootDir As Boolean) As FileInfo()

            If IsNothing(rootDir) Then
                Throw New ArgumentNullException("rootDir")
            End If

            Dim al As New ArrayList

            If bSearchRootDir Then
                Dim rootfiles() As FileInfo = FindFiles(rootDir, fileSearchPattern, False)
                ' FindFiles returns Nothing when the pattern is rejected.
                If Not IsNothing(rootfiles) AndAlso rootfiles.Length >= 1 Then
                    al.AddRange(rootfiles)
                End If
            End If

            Dim subdirs() As DirectoryInfo = FindSubDirectories(rootDir, subdirSearchPattern, True)
            For Each dirInfo As DirectoryInfo In subdirs
                Dim subdirFiles() As FileInfo = FindFiles(dirInfo, fileSearchPattern, False)
                If Not IsNothing(subdirFiles) AndAlso subdirFiles.Length >= 1 Then
                    al.AddRange(subdirFiles)
                End If
            Next

            Dim retList() As FileInfo
            ' Empty when nothing matched; this overload never returns Nothing.
            retList = CType(al.ToArray(GetType(FileInfo)), FileInfo())
            Return retList
        End Function

        ''' <summary>
        ''' Each directory appears once, however many of its files match: rootDir first, then in
        ''' FindSubDirectories order.
        ''' </summary>
        Public Function FindDirectoriesContainingFile(ByVal rootDir As DirectoryInfo, ByVal subdirSearchPattern As String, ByVal fileSearchPattern As String, ByVal bSearchRootDir As Boolean) As DirectoryInfo()

            If IsNothing(rootDir) Then
                Throw New ArgumentNullException("rootDir")
            End If

            Dim al As ArrayList = New ArrayList

            If bSearchRootDir Then
                Dim rootfiles() As FileInfo = FindFiles(rootDir, fileSearchPattern, False)
                If Not IsNothing(rootfiles) AndAlso rootfiles.Length >= 1 Then
                    al.Add(rootDir)
                End If
            End If

            Dim subdirs() As DirectoryInfo = FindSubDirectories(rootDir, subdirSearchPattern, True)
            For Each dirInfo As DirectoryInfo In subdirs
                Dim subdirFiles() As FileInfo = FindFiles(dirInfo, fileSearchPattern, False)
                If Not IsNothing(subdirFiles) AndAlso subdirFiles.Length >= 1 Then
                    al.Add(dirInfo)
                End If
            Next

            Dim retList() As DirectoryInfo
            retList = CType(al.ToArray(GetType(DirectoryInfo)), DirectoryInfo())
            Return retList
        End Function

        Public Function FindFiles(ByVal rootDir As DirectoryInfo, ByVal fileSearchPattern As String, ByVal bRecursive As Boolean) As FileInfo()

            If IsNothing(rootDir) Then
                Throw New ArgumentNullException("rootDir")
            End If

            Dim files() As FileInfo = Nothing

            If IsNothing(fileSearchPattern) Then
                files = rootDir.GetFiles()
            Else
                ' A pattern GetFiles rejects is swallowed and the method returns Nothing, skipping
                ' subdirectories too. Without a pattern, errors from GetFiles propagate.
                Try
                    files = rootDir.GetFiles(fileSearchPattern)
                Catch ex As Exception
                    ' ignore
                End Try
            End If


            If bRecursive AndAlso Not IsNothing(files) Then
                ' If bRecursive is true, do subdirectories
                ' First, convert the files array into an ArrayList to
                ' accomodate any files found in subsequent directories.
                Dim fileList As New ArrayList(files)

                ' Subdirectories are walked whatever their names, and an error from GetDirectories
                ' here is not caught.
                For Each dirInfo As DirectoryInfo In rootDir.GetDirectories()
                    Dim subFiles() As FileInfo = FindFiles(dirInfo, fileSearchPattern, True)
                    If Not IsNothing(subFiles) AndAlso subFiles.Length >= 1 Then
                        fileList.AddRange(subFiles)
                    End If
                Next dirInfo

                ' Check that we retrieved any subdirectory files before
                ' overwriting the files array.
                If fileList.Count > files.Length Then
                    files = CType(fileList.ToArray(GetType(FileInfo)), FileInfo())
                End If
            End If

            Return files
        End Function

        Public Function FindSubDirectories(ByVal rootDir As DirectoryInfo, _
                                           ByVal dirSearchPattern As String, _
                                           ByVal bRecursive As Boolean) As DirectoryInfo()
            ' Sanity check
            If IsNothing(rootDir) Then
                Throw New ArgumentNullException("rootDir")
            End If
            Dim subdirs() As DirectoryInfo
            If IsNothing(dirSearchPattern) Then
                subdirs = rootDir.GetDirectories()
            Else
                ' Unlike FindFiles, a pattern GetDirectories rejects throws here.
                subdirs = rootDir.GetDirectories(dirSearchPattern)
            End If

            If bRecursive Then
                ' If bRecursive is true, do subdirectories
                ' First, convert the subdirs array into an ArrayList to
                ' accomodate any directories found in subsequent directories.
                Dim subdirList As New ArrayList(subdirs)


                Dim d As DirectoryInfo
                Dim dirs() As DirectoryInfo

                If IsNothing(dirSearchPattern) Then
                    dirs = subdirs
                Else
                    ' With a pattern, recursion goes through every child, not just matches, so
                    ' matches nested under non-matching folders are found. Without a pattern,
                    ' subdirs already holds every child. Direct matches come first, then deeper
                    ' ones.
                    dirs = rootDir.GetDirectories()
                End If

                For Each d In dirs
                    Dim subsubdirs As DirectoryInfo() = FindSubDirectories(d, dirSearchPattern, True)
                    If Not IsNothing(subsubdirs) AndAlso subsubdirs.Length >= 1 Then
                        subdirList.AddRange(subsubdirs)
                    End If
                Next

                ' Check that we retrieved any more directories before
                ' overwriting the subdirs array.
                If subdirList.Count > subdirs.Length Then
                    subdirs = CType(subdirList.ToArray(GetType(DirectoryInfo)), DirectoryInfo())
                End If
            End If

            Return subdirs
        End Function
#End Region

#Region "Copy, move and delete directories"


        ' Copies all the files under one directory to another
        Public Sub CopyDirectory(ByVal sourceDirectory As String, ByVal destinationDirectory As String)
            CopyDirectory(sourceDirectory, destinationDirectory, False)
        End Sub ' CopyDirectory

        ' Copies all the files under one directory to another
        Public Sub CopyDirectory(ByVal sourceDirectory As String, ByVal destinationDirectory As String, ByVal overwriteExistingFiles As Boolean)
            DirectoryOperation(sourceDirectory, destinationDirectory, overwriteExistingFiles, False, FileOperation.Copy)
        End Sub ' CopyDirectory


        ''' <summary>
        ''' Check that the directory exists, or else that it can be physically created (then deleted)
        ''' </summary>
        ''' <param name="directoryPath">The path to check</param>
        ''' <returns>The path is valid or not</returns>
        Public Function IsDirectoryPathValid(directoryPath As String) As Boolean
            If Directory.Exists(directoryPath) Then
                Return True
            Else
                If String.IsNullOrEmpty(directoryPath) Then
                    Return False
                Else
                    ' A path that cannot be created makes CreateDirectory throw to the caller;
                    ' False comes only from a failed delete. Directory.Delete removes only the
                    ' last folder, so missing parents created on the way stay on disk.
                    Directory.CreateDirectory(directoryPath)
                    Try
                        Directory.Delete(directoryPath)
                        Return True
                    Catch ex As Exception
                        Return False
                    End Try
                End If
            End If
        End Function

        ''' <summary>
        ''' Copies all the files under one directory to another
        ''' Keep the not overwriting list
        ''' </summary>
        ''' <param name="sourceDirectory">The directory to copy files from</param>
        ''' <param name="destinationDirectory">The directory to copy files to</param>
        ''' <param name="overwriteExistingFiles">Overwrite the existing file or keep them as there</param>
        ''' <param name="forceWritable">Force the created file to be writable</param>
        ''' <param name="notOverwriteList">List of files to not overwrite (either if overwrite option is set to true)</param>
        Public Sub CopyDirectory(ByVal sourceDirectory As String, _
                                 ByVal destinationDirectory As String, _
                                 ByVal overwriteExistingFiles As Boolean, _
                                 ByVal forceWritable As Boolean, _
                                 Optional ByVal notOverwriteList As List(Of String) = Nothing)

            DirectoryOperation(sourceDirectory, destinationDirectory, overwriteExistingFiles, forceWritable, FileOperation.Copy, notOverwriteList)

        End Sub ' CopyDirectory

        ' Moves all the files under one directory to another
        Public Sub MoveDirectory(ByVal sourceDirectory As String, ByVal destinationDirectory As String, ByVal overwriteExistingFiles As Boolean)

            DirectoryOperation(sourceDirectory, destinationDirectory, overwriteExistingFiles, False, FileOperation.Move)

        End Sub ' MoveDirectory

        ' Deletes all files under the specified directory and its 
        ' subdirectories
        Public Sub DeleteDirectory(ByVal sourceDirectory As String, ByVal recursive As Boolean, Optional ByVal deleteNotEmptyToo As Boolean = True)

            ' Sanity checks
            If sourceDirectory Is Nothing OrElse sourceDirectory.Trim() = "" Then
                Throw New ArgumentNullException("sourceDirectory")
            End If

            If Not Directory.Exists(sourceDirectory) Then
                Return
            End If

            If deleteNotEmptyToo Then
                Dim fileList() As String = Directory.GetFiles(sourceDirectory)

                For Each f As String In fileList
                    ' delete each file 
                    SetFileReadOnly(f, False)
                    ' Read-only is cleared first because File.Delete throws
                    ' UnauthorizedAccessException on a read-only file.
                    File.Delete(f)
                Next f

                Dim dirList() As String = Directory.GetDirectories(sourceDirectory)

                For Each d As String In dirList
                    ' Subdirectories are always deleted recursively, with the same
                    ' deleteNotEmptyToo setting.
                    DeleteDirectory(d, True, deleteNotEmptyToo)
                Next d

                ' fileList and dirList were read before any deletion, so attrib runs only for a
                ' directory that was empty from the start.
                If fileList.Length = 0 AndAlso dirList.Length = 0 Then
                    SetDirectoryReadOnly(sourceDirectory, False)
                End If

                ' and finally, the directory itself
                Try
                    ' Failures of both deletes are swallowed, so the directory can remain without
                    ' any error reaching the caller.
                    Directory.Delete(sourceDirectory, True)
                Catch ex As Exception
                    Try
                        Directory.Delete(sourceDirectory, False)
                    Catch ex2 As Exception
                    End Try
                End Try
            Else
                ' Non-recursive delete: throws if anything is left inside.
                Directory.Delete(sourceDirectory, False)
            End If

        End Sub ' DeleteDirectory

        ' Performs the specified file operation on all the files under 
        ' one directory to another
        Private Sub DirectoryOperation(ByVal sourceDirectory As String, _
                                       ByVal destinationDirectory As String, _
                                       ByVal overwriteExistingFiles As Boolean, _
                                       ByVal forceWritable As Boolean, _
                                       ByVal operation As FileOperation, _
                                       Optional ByVal notOverwriteList As List(Of String) = Nothing)

            ' Sanity checks
            If sourceDirectory Is Nothing OrElse sourceDirectory.Trim() = "" Then
                Throw New ArgumentNullException("sourceDirectory")
            End If

            If destinationDirectory Is Nothing OrElse destinationDirectory.Trim() = "" Then
                Throw New ArgumentNullException("destinationDirectory")
            End If

            ' Get the files in the source directory and copy to the 
            ' destination directory
            If Not Directory.Exists(sourceDirectory) Then
                Throw New DirectoryNotFoundException(sourceDirectory)
            End If

            If Not Directory.Exists(destinationDirectory) Then
                ' the entire directory structure can be moved without
                ' moving the individual files
                If operation = FileOperation.Move Then
                    ' A missing destination under Move takes the whole tree in one Directory.Move,
                    ' so the read-only and system skip below does not apply. Directory.Move throws
                    ' when the two paths are on different volumes.
                    Directory.Move(sourceDirectory, destinationDirectory)
                    Return
                ElseIf operation = FileOperation.Copy Then
                    Directory.CreateDirectory(destinationDirectory)
                End If
            End If

            Dim files() As String = Directory.GetFiles(sourceDirectory)
            For Each currFile As String In files

                Dim fileAttribute As FileAttributes = File.GetAttributes(currFile)
                Dim iReadOnly As Integer = CInt(fileAttribute) And CInt(FileAttributes.ReadOnly)
                Dim iSystem As Integer = CInt(fileAttribute) And CInt(FileAttributes.System)

                ' do not move or copy any file marked as readonly and/or system
                If iReadOnly > 0 OrElse iSystem > 0 Then
                    ' Skipped files stay in the source. Under Move, the final non-recursive
                    ' Directory.Delete then throws because the folder is not empty.
                    Continue For
                End If

                ' copy or move the file to the destination directory
                Dim sourceFilename As String = Path.GetFileName(currFile)
                Dim sDestinationFileName As String = destinationDirectory & "\" & sourceFilename
                Dim deleted As Boolean = False

                If File.Exists(sDestinationFileName) Then
                    If overwriteExistingFiles Then
                        ' Read-only is cleared so that File.Copy with overwrite, or File.Delete
                        ' for a move, can replace the file.
                        SetFileReadOnly(sDestinationFileName, False)
                        ' we need to delete the destination file only when moving it
                        If operation = FileOperation.Move Then
                            ' File.Move cannot replace an existing file, so the target is removed
                            ' first.
                            File.Delete(sDestinationFileName)
                        End If
                    ElseIf operation = FileOperation.Move Then
                        ' if we're dealing with a move operation, but we should
                        ' not overwrite existing files, delete the source
                        ' file and keep the existing one
                        SetFileReadOnly(currFile, False)
                        ' The existing destination wins. deleted stops the Select below from
                        ' moving the now-missing source.
                        File.Delete(currFile)
                        deleted = True
                    End If
                End If

                Select Case operation
                    Case FileOperation.Copy
                        'SC(15725): check file to be used for not overwrite
                        'This file may not be present in the designed folder structure but was included in the designed project, it was
                        'required to copy the designed project to create a new project from it.
                        If Not notOverwriteList Is Nothing AndAlso notOverwriteList.Contains(sDestinationFileName) Then
                            ' Listed files are copied only when the destination lacks them, even
                            ' with overwrite on. The list is matched by exact, case-sensitive
                            ' string against destinationDirectory & "\" & name, so entries must be
                            ' built the same way.
                            If Not File.Exists(sDestinationFileName) Then
                                File.Copy(currFile, sDestinationFileName, True)
                            End If
                        Else
                            ' With overwrite off, an existing destination makes File.Copy throw
                            ' IOException, and the rest of the tree is not processed.
                            File.Copy(currFile, sDestinationFileName, overwriteExistingFiles)
                        End If

                        If forceWritable Then
                            ' let's set it to allow writing
                            SetFileReadOnly(destinationDirectory & "\" & sourceFilename, False)
                        End If
                    Case FileOperation.Move
                        If Not deleted Then
                            File.Move(currFile, sDestinationFileName)
                        End If
                End Select
            Next currFile

            ' recursively make the same calls on the subdirectory
            Dim dirs() As String = Directory.GetDirectories(sourceDirectory)
            For Each dir As String In dirs
                Dim sNewFolderName As String = Path.GetFileName(dir)
                ' The same options and list go down every level, so the list must hold full
                ' destination paths at every depth.
                DirectoryOperation(dir, destinationDirectory & "\" & sNewFolderName, overwriteExistingFiles, forceWritable, operation, notOverwriteList)

                ' forceWritable also clears read-only on each created subfolder, after its
                ' contents are done.
                If operation = FileOperation.Copy Then
                    If forceWritable Then
                        ' let's set it to allow writing
                        SetFileReadOnly(destinationDirectory & "\" & sNewFolderName, False)
                    End If
                End If
            Next dir

            If operation = FileOperation.Move Then
                ' The source is unlocked and removed only after its files and subfolders are gone,
                ' and this delete is non-recursive.
                SetFileReadOnly(sourceDirectory, False)
                Directory.Delete(sourceDirectory)
            End If

        End Sub ' DirectoryOperation

#End Region


#Region "Set file readonly"
        Public Sub SetFileReadOnly(ByVal fileName As String, ByVal bReadOnly As Boolean)

            ' Nothing, empty names and paths that do not exist are ignored; folders are handled as
            ' well as files.
            If Len(fileName) < 1 Then
                Return
            End If

            If File.Exists(fileName) OrElse Directory.Exists(fileName) Then
                Dim attr As FileAttributes = File.GetAttributes(fileName)
                If bReadOnly Then
                    ' Adds ReadOnly attribute
                    If (attr And FileAttributes.ReadOnly) = 0 Then
                        File.SetAttributes(fileName, attr Or FileAttributes.ReadOnly)
                    End If
                Else
                    ' Remove ReadOnly attribute
                    If (CInt(attr) And CInt(FileAttributes.ReadOnly)) > 0 Then
                        ' Xor clears the flag only because the check above proves it is set; on a
                        ' clear flag it would set it.
                        File.SetAttributes(fileName, attr Xor FileAttributes.ReadOnly)
                    End If
                End If
            End If
        End Sub

        Public Sub SetDirectoryReadOnly(ByVal dirName As String, ByVal bReadOnly As Boolean)

            ' -r option sets file to read only (and +r sets it to read/write)
            ' /d option causes attrib to be applied to directory as well as files
            ' "dirname\*.*" should denote every file in the directory
            ' /s option performs action recursively

            ' a quote in the name would break out of the quoted argument
            If dirName IsNot Nothing AndAlso dirName.IndexOf(""""c) >= 0 Then
                Return
            End If

            ' For bReadOnly False and dirName C:\x the command is attrib -r "C:\x\*.*" /S /D.
            Dim cmd As String = String.Format("attrib {0}r ""{1}\*.*"" /S /D", IIf(bReadOnly, "+", "-"), dirName)
            ' Shell blocks until attrib exits, with no time limit, and runs it hidden.
            Shell(cmd, AppWinStyle.Hide, True)

        End Sub
#End Region ' Set read-only

#Region "Reading and writing files"

        ' Reads and returns the contents of the file, retrying up to 5 times
        Public Function ReadTextFile(ByVal fileName As String, Optional ByVal throughException As Boolean = False) As String
            ' Try to get this file/directory 5 times
            Dim retryCount As Integer = 0
            ' Up to 5 attempts with a 500 ms pause after each failure, so a file that never opens
            ' costs about 2.5 seconds.
            While retryCount < 5
                Dim sr As StreamReader = Nothing
                Try
                    sr = File.OpenText(fileName)
                    Return sr.ReadToEnd()
                Catch ex As Exception
                    ' retry
                    Thread.Sleep(500)
                    retryCount += 1
                Finally
                    If Not IsNothing(sr) Then
                        Try
                            sr.Close()
                        Catch ex As Exception
                            ' do nothing
                        End Try
                    End If
                End Try
            End While
            If throughException Then
                Throw New Exception("Fail to read file " & fileName)
            End If
            ' An empty result means either an empty file or a failed read; throughException tells
            ' them apart.
            Return ""
        End Function

        Public Function ReadBinaryFile(ByVal fileName As String) As Byte()
            Dim fs As FileStream = Nothing
            Try
                fs = File.OpenRead(fileName)
                ' The length must fit an Int32, so CInt throws OverflowException above about 2 GB.
                ' A zero-length file gives an empty array, since the upper bound is -1. Errors
                ' from opening the file propagate.
                Dim result(CInt(fs.Length) - 1) As Byte
                fs.Read(result, 0, result.Length)
                Return result
            Finally
                If Not IsNothing(fs) Then
                    Try
                        fs.Close()
                    Catch ex As Exception
                        ' do nothing
                    End Try
                End If
            End Try
        End Function

#End Region

#Region "Miscellaneous"

        ''' <summary>
        ''' Get the file extension from the given filename specified as plain text
        ''' </summary>
        ''' <param name="filename">The filename from which the extension has to be extracted</param>
        ''' <returns>The extension of the file</returns>
        Public Function GetFileExtension(ByVal filename As String) As String
            If IsNothing(filename) Then
                Throw New ArgumentNullException("filename")
            End If

            ' The text after the last dot: "a.b.txt" gives "txt", "name." gives "", and no dot
            ' gives "".
            Dim index As Integer = filename.LastIndexOf("."c)
            If index < 0 Then
                Return ""
            End If
            Return filename.Substring(index + 1)
        End Function


        ''' <summary>
        ''' Get the type of a file from the header (signature) of its content
        ''' The known file types are: pdf, gif, jpg, bmp, doc, tif, xls, ico
        ''' </summary>
        ''' <param name="bytes">The content fo the file in bytes</param>
        ''' <returns>A string containing the file type (which is not the extension in all cases)</returns>
        Public Function GetFileExtension(ByVal bytes() As Byte) As String
            ' Check fixed-contents files
            Dim enc As Encoding = Encoding.UTF8
            ' The text checks decode up to the first 100 and the last 500 bytes as UTF-8. An empty
            ' array throws here because the count becomes -1, and Nothing throws before any check.
            Dim fileStartSignature As String = New String(enc.GetChars(bytes, 0, Math.Min(bytes.Length - 1, 100)))
            Dim fileWindowEndSignature As String = New String(enc.GetChars(bytes, Math.Max(bytes.Length - 500, 0), Math.Min(bytes.Length - 1, 500)))

            If fileStartSignature.StartsWith("%PDF", StringComparison.InvariantCulture) Then
                Return "pdf"
            ElseIf fileStartSignature.StartsWith("GIF", StringComparison.InvariantCulture) Then
                Return "gif"
            ElseIf fileStartSignature.IndexOf("JFIF", StringComparison.InvariantCulture) >= 0 Then
                Return "jpg"
            ElseIf fileStartSignature.StartsWith("BM", StringComparison.InvariantCulture) Then
                Return "bmp"
            ElseIf fileWindowEndSignature.IndexOf("MSWordDoc", StringComparison.InvariantCulture) > 0 Then
                Return "doc"
            ElseIf fileStartSignature.StartsWith("II*", StringComparison.InvariantCulture) Or fileStartSignature.StartsWith("MM*", StringComparison.InvariantCulture) Then
                Return "tif"
            Else
                ' Check specific bytes anywhere in file, such as a dword offset
                Dim loPart As Int16
                Dim hiPart As Int16
                Dim idx As Integer
                ' Reads a little-endian 16-bit word at every offset, so bytes 09 08 give 2057.
                ' Stopping at Length - 7 keeps the second word, read up to idx + 5, inside the
                ' array.
                For idx = 0 To (bytes.Length - 7)
                    loPart = CType(bytes(idx), Int16)
                    hiPart = CType(bytes(idx + 1), Int16)
                    hiPart = CType(hiPart << 8, Int16)
                    Dim signature As Int16 = CType(hiPart Or loPart, Int16)
                    If signature = 2057 Then
                        ' After a 2057 word, idx stays four bytes further on. When no version word
                        ' follows, the scan resumes five bytes later rather than one.
                        idx += 2
                        idx += 2
                        loPart = CType(bytes(idx), Int16)
                        hiPart = CType(bytes(idx + 1), Int16)
                        hiPart = CType(hiPart << 8, Int16)
                        signature = CType(hiPart Or loPart, Int16)
                        If signature = 1280 Or signature = 1536 Then
                            '2057   0819		Excel files (.xlc .xls .xlt .xlw) (Composite Document Format (CDF)
                            ' 0500		Excel 2.0 Worksheet
                            ' 1280		Excel 3.0 Worksheet
                            ' 1536		Excel 4.0 Worksheet
                            ' 2048		Excel 5.0/7.0 Worksheet
                            Return "xls"
                        End If
                    End If
                Next idx
            End If

            ' Check variable-contents files
            If (bytes(0) = 0) AndAlso (bytes(1) = 0) AndAlso (bytes(2) = 1) AndAlso (bytes(3) = 0) _
            AndAlso (bytes(4) > 0) AndAlso (bytes(4) < 32) AndAlso (bytes(9) = 0) Then
                ' Reached when bytes 0-5 form an icon directory header: reserved zero, type 1, and
                ' an image count whose low byte is 1 to 31. Byte 9 is the first entry's reserved
                ' byte. Arrays shorter than 10 bytes throw IndexOutOfRangeException in that test
                ' unless an earlier check matched.
                Return "ico"
            End If

            ' Unknown type
            Return Nothing
        End Function

        ''' <summary>
        ''' "/" and "\" are treated alike. A Nothing argument returns the other one unchanged.
        ''' </summary>
        Public Function GetFullPathFromRelativePath(ByVal basePath As String, ByVal path As String) As String
            If IsNothing(basePath) Then
                Return path
            ElseIf IsNothing(path) Then
                Return basePath
            End If

            Dim realBasePath As String = basePath.Replace("/", "\")
            Dim baseSplit() As String = realBasePath.Split("\"c)
            Dim baseLastDir As Integer = baseSplit.Length - 1

            Dim realPath As String = path.Replace("/", "\")
            Dim pathSplit() As String = realPath.Split("\"c)
            Dim pathNumSteps As Integer = pathSplit.Length

            ' Determine the relative base directory level
            Dim relBaseStep As Integer = 0
            ' This reads the disk: a base that is a file or does not exist loses its last segment.
            ' For example, base C:\x\a\b as an existing folder with path ..\c\d.txt gives
            ' C:\x\a\c\d.txt. If C:\x\a\b does not exist, the same call gives C:\x\c\d.txt.
            If File.Exists(basePath) OrElse (Not Directory.Exists(basePath)) Then
                ' The base is given as a file, not directory, so we need to remove one
                ' more directory level
                baseLastDir -= 1
            End If

            ' Each ".." anywhere in path removes one base level, and the first relBaseStep
            ' segments of path are skipped whatever they hold. The result is right only when all
            ' ".." segments lead.
            For Each s As String In pathSplit
                If s = ".." Then
                    baseLastDir -= 1
                    relBaseStep += 1
                End If
            Next s

            Dim newPath As String = ""
            If baseLastDir > 0 Then
                For i As Integer = 0 To baseLastDir
                    If i > 0 Then
                        newPath &= "\"
                    End If
                    newPath &= baseSplit(i)
                Next i
            End If

            If relBaseStep <= (pathNumSteps - 1) Then
                For i As Integer = relBaseStep To (pathNumSteps - 1)
                    newPath &= "\"
                    newPath &= pathSplit(i)
                Next i
            End If

            ' Reached when no base segments were kept, or the base is rooted at "/". Path.GetFullPath
            ' resolves a relative basePath against the process's current directory; a base that is a
            ' file is resolved from its folder.
            If newPath.StartsWith("\", StringComparison.InvariantCulture) Then
                If File.Exists(basePath) Then basePath = System.IO.Path.GetDirectoryName(basePath)
                Return System.IO.Path.GetFullPath(System.IO.Path.Combine(basePath, path))
            Else
                Return newPath
            End If
        End Function

        ''' <summary>
        ''' Segments are compared case-insensitively from the root. A Nothing argument returns the
        ''' other one unchanged.
        ''' </summary>
        Public Function GetRelativePathFromFullPath(ByVal basePath As String, ByVal path As String) As String
            If IsNothing(basePath) Then
                Return path
            ElseIf IsNothing(path) Then
                Return basePath
            End If

            ' Split the base path
            Dim realBasePath As String = basePath.Replace("/", "\")
            Dim baseSplit() As String = realBasePath.Split("\"c)
            Dim numDirsInBase As Integer = baseSplit.Length

            ' Split the full path to the file/dir
            Dim realPath As String = path.Replace("/", "\")
            Dim pathSplit() As String = realPath.Split("\"c)
            Dim numDirsInPath As Integer = pathSplit.Length

            ' As in GetFullPathFromRelativePath, a base that is a file or does not exist drops its
            ' last segment. For example, base C:\a\b\page.aspx as a file with path C:\a\c\x.txt
            ' gives ..\c\x.txt.
            If File.Exists(basePath) OrElse (Not Directory.Exists(basePath)) Then
                ' The base is given as a file, not directory, so we need to remove one more directory level
                numDirsInBase -= 1
            End If

            ' Count how many directories of the base match those of the path,
            ' starting from the same root.
            Dim i As Integer = 0
            While i <= numDirsInBase - 1 AndAlso i <= numDirsInPath - 1 AndAlso _
                StringUtils.InvariantLCase(baseSplit(i)) = StringUtils.InvariantLCase(pathSplit(i))
                i += 1
            End While

            ' Create the relative path that goes back from the base one up to 
            ' the point at which it intersects the required path; then
            ' from there down the rest of the required path.
            Dim newPath As String = ""
            ' One ".." is written per unmatched base segment. Identical paths under an existing
            ' base folder leave both loops empty and return "".
            For iBase As Integer = i To numDirsInBase - 1
                If iBase > i Then
                    newPath &= "\" & ""
                End If
                newPath &= ".."
            Next iBase

            ' Add the remainder of the path
            For iPath As Integer = i To numDirsInPath - 1
                If Not IsNothing(newPath) AndAlso newPath.Length > 0 Then
                    newPath &= "\" & ""
                End If
                newPath &= pathSplit(iPath)
            Next iPath

            Return newPath
        End Function
#End Region ' Misc

#Region "Sorting files"
        Public Function GetMostRecentlyModifiedFile(ByVal fileInfos() As FileInfo) As FileInfo
            If IsNothing(fileInfos) Then
                Throw New ArgumentNullException("fileInfos")
            End If

            If fileInfos.Length > 0 Then
                ' Set up comparer
                Dim comparer As LastWriteTimeComparator = New LastWriteTimeComparator(False, Nothing)
                ' Array.Sort reorders the caller's array in place, and element 0 is taken from
                ' that order.
                Array.Sort(fileInfos, comparer)
                Return fileInfos(0)
            End If

            Return Nothing
        End Function

        Public Function GetLeastRecentlyModifiedFile(ByVal fileInfos() As FileInfo) As FileInfo
            If IsNothing(fileInfos) Then
                Throw New ArgumentNullException("fileInfos")
            End If

            If fileInfos.Length > 0 Then
                ' Set up comparer
                Dim comparer As LastWriteTimeComparator = New LastWriteTimeComparator(True, Nothing)
                ' Also reorders the caller's array in place.
                Array.Sort(fileInfos, comparer)
                Return fileInfos(0)
            End If

            Return Nothing
        End Function

        Public Function GetLastWriteTime(ByVal path As String, ByVal defaultValue As DateTime) As DateTime
            If IsNothing(path) Then
                Throw New ArgumentNullException("path")
            End If

            If File.Exists(path) Then
                ' A timestamp in the future is pulled back to now, which writes to the file. A
                ' read-only file is unlocked for the write and locked again.
                If DateTime.Now < File.GetLastWriteTime(path) Then
                    If (FileUtils.IsFileHasAttributes(path, FileAttributes.ReadOnly)) Then
                        SetFileReadOnly(path, False)
                        File.SetLastWriteTime(path, DateTime.Now)
                        SetFileReadOnly(path, True)
                    Else
                        File.SetLastWriteTime(path, DateTime.Now)
                    End If
                End If
                Return File.GetLastWriteTime(path)
            Else
                Return defaultValue
            End If
        End Function

        Public Function IsFileHasAttributes(ByVal filepath As String, ByVal requiredAttributes As FileAttributes) As Boolean
            ' Directories return False, since File.Exists is false for them.
            If String.IsNullOrEmpty(filepath) OrElse Not File.Exists(filepath) Then
                Return False
            Else
                Dim attributes As FileAttributes = File.GetAttributes(filepath)
                ' True when any one of the requested flags is set, not all: asking for ReadOnly Or
                ' Hidden on a file that is only Hidden returns True.
                If (attributes And requiredAttributes) = 0 Then
                    Return False
                End If
                Return True
            End If
        End Function
#End Region

#Region "File extension"
        ''' <summary>
        ''' Endings are matched case-insensitively, and the first hit in this order wins. .master
        ''' reuses the aspx icon, .xml and .sitemap share one, and any other ending returns Nothing.
        ''' </summary>
        Public Function GetWindowsFileIcon(ByVal path As String) As String
            ' Sanity check
            If IsNothing(path) OrElse path.Equals("") Then
                Return Nothing
            End If

            ' Check if we have an icon available
            If StringUtils.InvariantUCase(path).EndsWith( _
                StringUtils.InvariantUCase(".html"), StringComparison.InvariantCulture) Then

                Return "html.gif"
            ElseIf StringUtils.InvariantUCase(path).EndsWith( _
                StringUtils.InvariantUCase(".xml"), StringComparison.InvariantCulture) Then

                Return "sitemap.gif"
            ElseIf StringUtils.InvariantUCase(path).EndsWith( _
                StringUtils.InvariantUCase(".aspx"), StringComparison.InvariantCulture) Then

                Return "aspx.gif"
            ElseIf StringUtils.InvariantUCase(path).EndsWith( _
                StringUtils.InvariantUCase(".ascx"), StringComparison.InvariantCulture) Then

                Return "ascx.gif"
            ElseIf StringUtils.InvariantUCase(path).EndsWith( _
                StringUtils.InvariantUCase(".vb"), StringComparison.InvariantCulture) Then

                Return "vb.gif"
            ElseIf StringUtils.InvariantUCase(path).EndsWith( _
                StringUtils.InvariantUCase(".cs"), StringComparison.InvariantCulture) Then

                Return "cs.gif"
            ElseIf StringUtils.InvariantUCase(path).EndsWith( _
                StringUtils.InvariantUCase(".sql"), StringComparison.InvariantCulture) Then

                Return "sql.gif"
            ElseIf StringUtils.InvariantUCase(path).EndsWith( _
                StringUtils.InvariantUCase(".jpg"), StringComparison.InvariantCulture) OrElse _
                StringUtils.InvariantUCase(path).EndsWith( _
                StringUtils.InvariantUCase(".gif")) OrElse _
                StringUtils.InvariantUCase(path).EndsWith( _
                StringUtils.InvariantUCase(".bmp")) OrElse _
                StringUtils.InvariantUCase(path).EndsWith( _
                StringUtils.InvariantUCase(".png")) Then

                Return "image.gif"
            ElseIf StringUtils.InvariantUCase(path).EndsWith( _
                StringUtils.InvariantUCase(".config"), StringComparison.InvariantCulture) Then

                Return "config.gif"
            ElseIf StringUtils.InvariantUCase(path).EndsWith( _
                StringUtils.InvariantUCase(".css"), StringComparison.InvariantCulture) Then

                Return "css.gif"
            ElseIf StringUtils.InvariantUCase(path).EndsWith( _
                StringUtils.InvariantUCase(".report"), StringComparison.InvariantCulture) Then

                Return "report.gif"
            ElseIf StringUtils.InvariantUCase(path).EndsWith( _
                StringUtils.InvariantUCase(".word"), StringComparison.InvariantCulture) Then

                Return "word.gif"
            ElseIf StringUtils.InvariantUCase(path).EndsWith( _
                StringUtils.InvariantUCase(".sitemap"), StringComparison.InvariantCulture) Then

                Return "sitemap.gif"
            ElseIf StringUtils.InvariantUCase(path).EndsWith( _
                StringUtils.InvariantUCase(".master"), StringComparison.InvariantCulture) Then

                Return "aspx.gif"
            End If

            Return Nothing
        End Function
#End Region

#Region "Temp folder"
        ''' <summary>
        ''' Get the temporary folder of the Windows system running the software
        ''' Create it if it is no existing
        ''' </summary>
        ''' <returns>The path of the directory to be used as temp one</returns>
        Public Function GetWindowsTempFolder() As String
            ' Default BaseClasses behavior: return the Windows' Temp directory
            ' (SC(14369): The directory may not exists any longer; checked and create it if it does not exists)
            Dim tempDir As String = System.IO.Path.GetTempPath()
            If Not Directory.Exists(tempDir) Then
                Directory.CreateDirectory(tempDir) 'Create temp if not already done
            End If

            Return tempDir
        End Function

#End Region

#Region "Normalize directories/file path"

        ''' <summary>
        ''' Returns the first segment: "a/b/c.txt" gives "a", a path starting with a separator gives
        ''' "", and Nothing throws.
        ''' </summary>
        Public Function GetSubDirectory(ByVal filepath As String) As String
            Dim filepathCorrect As String = filepath.Replace("/", "\")

            Dim subdirs() As String = filepathCorrect.Split(New Char() {"\"c})
            Return subdirs(0)
        End Function

        ''' <summary>
        ''' Returns the last segment; a trailing separator yields "".
        ''' </summary>
        Public Function GetFileName(ByVal filepath As String) As String
            Dim filepathCorrect As String = filepath.Replace("/", "\")

            Dim subdirs() As String = filepathCorrect.Split(New Char() {"\"c})
            Return subdirs(CType(subdirs.Length - 1, Integer))
        End Function

        ''' <summary>
        ''' Every ".aspx" is replaced, not only the ending, then the first three characters are
        ''' dropped whatever they are: "../Pages/Home.aspx" gives "Pages\Home.xml". Inputs shorter
        ''' than three characters throw.
        ''' </summary>
        Public Function GetFilePath(ByVal relativeFilePath As String) As String
            Dim filepath As String = relativeFilePath.Replace("/", "\").Replace(".aspx", ".xml")
            filepath = filepath.Substring(3)
            Return filepath
        End Function

        ''' <summary>
        ''' Compares whole segments case-sensitively, so the file name counts too. Only the platform
        ''' separator is turned into "/".
        ''' </summary>
        Public Function HasSubDirectory(ByVal filepath As String, ByVal subdir As String) As Boolean
            Dim filepathCorrect As String = filepath.Replace(System.IO.Path.DirectorySeparatorChar, "/")

            Dim subdirs() As String = filepathCorrect.Split(New Char() {"/"c})
            For Each s As String In subdirs
                If s = subdir Then
                    Return True
                End If
            Next
            Return False
        End Function
#End Region ' Normalize directories/file path

#Region "File casing corrector"
        ''' <summary>
        ''' SC(12243): Fixes directory name's character casing recursively at all levels 
        ''' that are not specified at website's web.config custom_config_settings path
        ''' </summary>
        ''' <param name="dirInfo">Directory to correct character casing</param>
        ''' <returns>Corrected directory path</returns>
        Public Function GetProperDirectoryCapitalization(ByVal dirInfo As DirectoryInfo) As String
            ' Rebuilds the path from the root down, taking each name as stored in its parent's
            ' listing; the root is upper-cased, so c:\ becomes C:\. A folder that does not exist
            ' leaves the listing empty, and index 0 throws.
            Dim parentDirInfo As DirectoryInfo = dirInfo.Parent
            If parentDirInfo Is Nothing Then
                Return dirInfo.Name.ToUpper()
            End If
            Return Path.Combine( _
                GetProperDirectoryCapitalization(parentDirInfo), _
                parentDirInfo.GetDirectories(dirInfo.Name)(0).Name)
        End Function


        ''' <summary>
        ''' SC(12243): Fixes file name's character casing at the specified level
        ''' </summary>
        ''' <param name="filename">Full path to file which character casing is to be fixed</param>
        ''' <returns>Corrected filepath</returns>
        Public Function GetProperFilePathCapitalization(ByVal filename As String) As String
            ' The file must exist; its name is likewise taken from the folder listing.
            Dim fileInfo As New System.IO.FileInfo(filename)
            Dim dirInfo As System.IO.DirectoryInfo = fileInfo.Directory
            Return Path.Combine(GetProperDirectoryCapitalization(dirInfo), dirInfo.GetFiles(fileInfo.Name)(0).Name)
        End Function
#End Region

#Region "Private members"

        Private Enum FileOperation
            Copy
            Move
        End Enum

#End Region

    End Module

    ''' <summary>
    ''' One interval per Start/Stop pair. Start while running, or Stop while stopped, throws
    ''' InvalidOperationException, and the timer can be started again after Stop.
    ''' </summary>
    Public Class IntervalTimer

#Region "Constructors"
        Public Sub New()
        End Sub
#End Region 'Constructors

#Region "Properties"

        Private _IsRunning As Boolean = False
        Private _StartTime As DateTime
        Private _StopTime As DateTime
        Private _StartTickCount As Integer
        Private _StopTickCount As Integer
#End Region 'Properties

#Region "Operations"
        Public Sub Start()
            ' Both clocks are read before the running check, and fields are written only after it,
            ' so a Start that throws leaves the previous measurement intact.
            Dim startTime As DateTime = DateTime.Now
            Dim startTickCount As Integer = Environment.TickCount
            If _IsRunning Then
                Throw New InvalidOperationException("The timer is already running.")
            End If
            _IsRunning = True
            _StartTime = startTime
            _StartTickCount = startTickCount
        End Sub

        Public Sub [Stop]()
            Dim stopTime As DateTime = DateTime.Now
            Dim stopTickCount As Integer = Environment.TickCount
            If Not _IsRunning Then
                Throw New InvalidOperationException("The timer is not running.")
            End If
            _IsRunning = False
            _StopTickCount = stopTickCount
            _StopTime = stopTime
        End Sub

        Public Function GetStartTime() As DateTime
            ' DateTime.MinValue before the first Start.
            Return _StartTime
        End Function

        Public Function GetStopTime() As DateTime
            ' Built from the start time plus GetTimeSpan rather than the stored stop time, so it
            ' agrees with the tick-based span and throws while the timer runs.
            Return GetStartTime().Add(GetTimeSpan())
        End Function

        Public Function GetTimeSpan() As TimeSpan
            If (_IsRunning) Then
                Throw New InvalidOperationException("The timer is still running.")
            End If
            Dim timeSpan As TimeSpan = _StopTime.Subtract(_StartTime)
            ' Environment.TickCount is a millisecond Int32 that wraps after Int32.MaxValue ms,
            ' about 24.86 days, so spans of 24.9 days or more come from the DateTime difference.
            ' Shorter spans use the tick counts, which do not follow changes to the system clock.
            If (timeSpan.TotalDays >= 24.9) Then
                Return timeSpan
            Else
                Dim measuredTimeMs As Long
                If (_StartTickCount <= _StopTickCount) Then
                    measuredTimeMs = CType(_StopTickCount - _StartTickCount, Long)
                Else
                    ' A start count above the stop count means the counter wrapped between Start
                    ' and Stop.
                    measuredTimeMs = CLng(UInt32.MaxValue) + 1L
                    measuredTimeMs += _StopTickCount
                    measuredTimeMs -= _StartTickCount
                End If
                ' One millisecond is 10,000 TimeSpan ticks of 100 ns, so 1,500 ms becomes
                ' 15,000,000 ticks, or 1.5 seconds.
                Dim timeSpanForTIcks As New TimeSpan(measuredTimeMs * 10000)
                Return timeSpanForTIcks
            End If
        End Function
#End Region 'Operations
    End Class

End Namespace
