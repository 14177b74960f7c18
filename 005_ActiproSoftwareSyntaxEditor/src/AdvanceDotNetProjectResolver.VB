Imports System.Text.RegularExpressions
Imports System.IO
Imports System.Windows.Forms
Imports BaseClasses.Utils.FileUtils
Imports System.Threading
Imports ActiproSoftware.SyntaxEditor.Addons.DotNet.Dom
Imports ActiproSoftware.SyntaxEditor.Addons.CSharp
Imports ActiproSoftware.SyntaxEditor.Addons.VB


Public Class AdvanceDotNetProjectResolver
    Inherits DotNetProjectResolver

    Dim _appDir As String
    Dim _mf As Form
    Dim _prevWebConfigContent As ArrayList
    Dim _statusBar As StatusBar
    Dim _frameworkDir As String
    Private _fwatcher As FileSystemWatcher
    Private _trackingEditorReload As Boolean = True
    Private _editor As SyntaxEditor
    Private _processChangeOrCreatedEvent As Boolean = True
    Private _stopIntellisenseLoading As Boolean = False
    Private _enableSemanticParser As Boolean
    Private _fileInDataAccessOrBusiness As Hashtable
    Private _fileRemoveList As Hashtable
    Private _fileNotDataAccessOrBusiness As Hashtable
    Private _delay As Integer
    Private _tableSize As Integer
    Private _disposing As Boolean

    Public Sub New(ByRef mf As Form, ByRef statusBar As StatusBar, ByVal frameworkDir As String, ByVal enableSemanticParser As Boolean)

        MyBase.new()
        'initialize the cache
        Dim cachePathIndex As Integer = 0
        Dim location As String = System.Reflection.Assembly.GetExecutingAssembly().Location
        Dim appDirInfo As DirectoryInfo = Directory.GetParent(location)
        appDirInfo = appDirInfo.Parent
        appDirInfo = appDirInfo.Parent
        Dim root As String = appDirInfo.FullName
        Dim cacheRootDirInfo As DirectoryInfo
        Dim cacheDirInfo As DirectoryInfo

        If (Directory.Exists(root + "/~Cache") = True) Then
            cacheRootDirInfo = New DirectoryInfo(root + "/~Cache")
        Else
            cacheRootDirInfo = Directory.CreateDirectory(root + "/~Cache")
        End If
        cacheRootDirInfo.Attributes = FileAttributes.Hidden
        While True
            If (Directory.Exists(cacheRootDirInfo.FullName + "/~" + cachePathIndex.ToString()) = True) Then
                cachePathIndex += 1
            Else
                Me.CachePath = cacheRootDirInfo.FullName
                cacheDirInfo = Directory.CreateDirectory(Me.CachePath)
                cacheDirInfo.Attributes = FileAttributes.Hidden
                Exit While
            End If
        End While

        If (enableSemanticParser = True) Then
            SemanticParserService.Start()
            AddExternalReferenceForMSCorLib()
        End If
        _mf = mf
        _statusBar = statusBar
        _frameworkDir = frameworkDir
        _enableSemanticParser = enableSemanticParser
        _fwatcher = New FileSystemWatcher
        _fileInDataAccessOrBusiness = New Hashtable
        _fileNotDataAccessOrBusiness = New Hashtable
        _fileRemoveList = New Hashtable
        AddHandler _fwatcher.Changed, AddressOf Me.ChangedOrCreated
        AddHandler _fwatcher.Created, AddressOf Me.ChangedOrCreated
        AddHandler _fwatcher.Deleted, AddressOf Me.Deleted
        AddHandler _fwatcher.Renamed, AddressOf Me.Renamed
        System.Threading.ThreadPool.SetMaxThreads(1, 1)
    End Sub

    Private Sub UnloadDeletedFile()
        Dim statusbarText(0) As Object
        statusbarText(0) = "Updating intellisense..."
        Try
            If _disposing = True Then Exit Sub
            _mf.Invoke(ResetMainStatusBar, statusbarText)
        Catch
        End Try
        SyncLock _fileRemoveList
            Dim toBeRemove As Hashtable = New Hashtable
            Dim fileEnumerator As IDictionaryEnumerator = _fileRemoveList.GetEnumerator
            While fileEnumerator.MoveNext
                If _stopIntellisenseLoading = True Then
                    Exit While
                End If
                Try
                    Me.SourceProjectContent.Clear(CStr(fileEnumerator.Key))
                    toBeRemove.Add(fileEnumerator.Key, fileEnumerator.Value)
                Catch
                End Try
            End While
            Dim removedEnumerator As IDictionaryEnumerator = toBeRemove.GetEnumerator
            While removedEnumerator.MoveNext
                _fileRemoveList.Remove(removedEnumerator.Key)
            End While
        End SyncLock
        statusbarText(0) = ""
        Try
            If _disposing = True Then Exit Try
            _mf.Invoke(ResetMainStatusBar, statusbarText)
        Catch
        End Try
    End Sub


    Private Sub LoadExternalReference()
        If _stopIntellisenseLoading Then Exit Sub
        Dim namespaceRegex As Regex = New Regex("<\s*add\s*namespace\s*=\s*\""\s*[\w|\d|\.]*\s*\""\s*/>")
        Dim webConfigPath As String = _appDir + "\Web.config"
        Dim hash As Hashtable = New Hashtable
        If File.Exists(webConfigPath) = True Then
            Dim webconfigContent As String = Nothing
            Dim retryCount As Integer = 0
            Dim done As Boolean = False
            While _stopIntellisenseLoading = False AndAlso done = False AndAlso retryCount < 3
                Try
                    webconfigContent = ReadTextFile(webConfigPath, True)
                    done = True
                Catch ex As Exception
                    Thread.Sleep(1000)
                    retryCount += 1
                End Try
            End While
            If IsNothing(webconfigContent) Then Exit Sub
            Dim matches As MatchCollection = namespaceRegex.Matches(webconfigContent)
            Dim newAdd As ArrayList = New ArrayList
            Dim m As Match
            For Each m In matches
                If IsNothing(_prevWebConfigContent) Then
                    If Not HasItem(newAdd, m.Value) Then
                        newAdd.Add(m.Value)
                    End If

                Else
                    Dim mstr As String
                    For Each mstr In _prevWebConfigContent
                        If mstr.Equals(m.Value) AndAlso Not HasItem(newAdd, m.Value) Then
                            newAdd.Add(m.Value)
                        End If
                    Next
                End If
            Next
            If Not IsNothing(_prevWebConfigContent) AndAlso newAdd.Count = _prevWebConfigContent.Count Then
                Exit Sub
            Else
                _prevWebConfigContent = newAdd
            End If
            'remove all external reference.
            'Load all external referrence
            Dim list As ArrayList = New ArrayList(Me.ExternalReferences)
            list.RemoveAt(0)
            Dim obj As Object
            For Each obj In list
                Try
                    Me.RemoveExternalReference(CStr(obj))
                Catch ex As Exception
                End Try
            Next

            retryCount = 0
            done = False
            While done = False AndAlso retryCount < 10
                Try
                    SourceProjectContent.Clear()
                    done = True
                Catch ex As Exception
                    Thread.Sleep(1000)
                    retryCount = retryCount + 1
                End Try
            End While

            Dim statusbarText(0) As Object
            Dim mResult As Match
            For Each mResult In matches
                Dim subStr As String = mResult.Value.Substring(mResult.Value.IndexOf("""") + 1, mResult.Value.LastIndexOf("""") - mResult.Value.IndexOf("""") - 1)
                Dim fileToLoad As String = _frameworkDir + "\" + subStr + ".dll"
                If Not _stopIntellisenseLoading AndAlso File.Exists(fileToLoad) Then
                    statusbarText(0) = "Updating intellisense..."
                    Try
                        If _disposing = True Then Exit Sub
                        _mf.Invoke(ResetMainStatusBar, statusbarText)
                    Catch
                    End Try
                    Try
                        Dim assem As System.Reflection.Assembly = System.Reflection.Assembly.LoadFrom(fileToLoad)
                        Me.AddExternalReference(assem)
                    Catch ex As Exception
                        Try
                            Thread.Sleep(2000)
                            Dim assem As System.Reflection.Assembly = System.Reflection.Assembly.LoadFrom(fileToLoad)
                            Me.AddExternalReference(assem)
                        Catch ex1 As Exception

                        End Try
                    End Try
                End If
            Next
            statusbarText(0) = ""
            Try
                If _disposing = True Then Exit Try
                _mf.Invoke(ResetMainStatusBar, statusbarText)
            Catch
            End Try
        End If

    End Sub

    Private Function HasItem(ByVal array As ArrayList, ByVal str As String) As Boolean
        If IsNothing(array) OrElse IsNothing(str) Then Return False

        For Each item As String In array
            If (str.Equals(item, StringComparison.InvariantCultureIgnoreCase)) Then
                Return True
            End If
        Next
        Return False
    End Function

    Private Sub LoadDllReference()
        If _stopIntellisenseLoading Then Exit Sub
        Dim files() As String = Directory.GetFiles(_appDir + "\Bin", "*.*", SearchOption.AllDirectories)
        Dim statusbarText(0) As Object
        statusbarText(0) = "Updating intellisense..."
        Try
            If _disposing = True Then Exit Sub
            _mf.Invoke(ResetMainStatusBar, statusbarText)
        Catch
        End Try
        Dim file As String
        For Each file In files
            If Not _stopIntellisenseLoading AndAlso file.EndsWith(".dll") Then
                Try
                    Me.AddExternalReference(file)
                Catch ex As Exception
                    Thread.Sleep(4000)
                    Try
                        Me.AddExternalReference(file)
                    Catch ex1 As Exception

                    End Try
                End Try
            End If
        Next
        statusbarText(0) = ""
        Try
            If _disposing = True Then Exit Try
            _mf.Invoke(ResetMainStatusBar, statusbarText)
        Catch
        End Try
    End Sub

    Private Sub LoadSourceDirectory(ByVal folderPath As String)
        Dim statusbarText(0) As Object
        statusbarText(0) = "Updating intellisense..."
        Try
            If _disposing = True Then Exit Sub
            _mf.Invoke(ResetMainStatusBar, statusbarText)
        Catch
        End Try
        Dim isvalide As Boolean = False
        Dim j As Integer = 0
        Dim files() As String = Directory.GetFiles(folderPath, "*.*", SearchOption.AllDirectories)
        Dim file As String
        For Each file In files
            If file.EndsWith(".cs", StringComparison.InvariantCultureIgnoreCase) Then
                isvalide = False
                While _stopIntellisenseLoading = False AndAlso isvalide = False AndAlso j < 10
                    Try
                        SourceProjectContent.LoadForFile(New CSharpSyntaxLanguage, file)
                        isvalide = True
                    Catch ex As Exception
                        Thread.Sleep(1000)
                        j = j + 1
                    End Try
                End While
                isvalide = False
                j = 0
            End If
        Next
        For Each file In files
            If file.EndsWith(".vb", StringComparison.InvariantCultureIgnoreCase) Then
                isvalide = False
                While _stopIntellisenseLoading = False AndAlso isvalide = False AndAlso j < 10
                    Try
                        SourceProjectContent.LoadForFile(New VBSyntaxLanguage, file)
                        isvalide = True
                    Catch ex As Exception
                        Thread.Sleep(1000)
                        j = j + 1
                    End Try
                End While
                isvalide = False
                j = 0
            End If
        Next
        statusbarText(0) = ""
        Try
            If _disposing = True Then Exit Try
            _mf.Invoke(ResetMainStatusBar, statusbarText)
        Catch
        End Try
    End Sub

    Public Sub LoadSourceFile(ByRef filePaths As Hashtable)
        SyncLock (filePaths)
            Dim fileEnumerator As IDictionaryEnumerator = filePaths.GetEnumerator
            Dim toBeRemove As Hashtable = New Hashtable
            While fileEnumerator.MoveNext
                If _stopIntellisenseLoading = True Then
                    Exit While
                End If
                Me.LoadSourceFile(fileEnumerator.Key)
                Try
                    If Not toBeRemove.ContainsKey(fileEnumerator.Key) Then
                        toBeRemove.Add(fileEnumerator.Key, fileEnumerator.Value)
                    End If
                Catch
                End Try
            End While
            Dim removedEnumerator As IDictionaryEnumerator = toBeRemove.GetEnumerator
            While removedEnumerator.MoveNext
                filePaths.Remove(removedEnumerator.Key)
            End While
        End SyncLock
    End Sub

    Public Sub LoadSourceFile(ByVal filePath As String)
        If Not File.Exists(filePath) Then
            Exit Sub
        End If

        Dim statusbarText(0) As Object
        statusbarText(0) = "Updating intellisense..."
        Try
            If _disposing = True Then Exit Sub
            _mf.Invoke(ResetMainStatusBar, statusbarText)
        Catch
        End Try
        Dim isvalide As Boolean = False
        Dim j As Integer = 0
        If filePath.EndsWith("cs", StringComparison.InvariantCultureIgnoreCase) Then
            isvalide = False

            While _stopIntellisenseLoading = False AndAlso isvalide = False AndAlso j < 10
                Try
                    SourceProjectContent.LoadForFile(New CSharpSyntaxLanguage, filePath)
                    isvalide = True
                Catch ex As Exception
                    Thread.Sleep(1000)
                    j = j + 1
                End Try

            End While
        ElseIf filePath.EndsWith("vb", StringComparison.InvariantCultureIgnoreCase) Then
            isvalide = False

            While _stopIntellisenseLoading = False AndAlso isvalide = False AndAlso j < 10
                Try
                    SourceProjectContent.LoadForFile(New VBSyntaxLanguage, filePath)
                    isvalide = True
                Catch ex As Exception
                    Thread.Sleep(1000)
                    j = j + 1
                End Try
            End While
        End If

        statusbarText(0) = ""
        Try
            If _disposing = True Then Exit Try
            _mf.Invoke(ResetMainStatusBar, statusbarText)
        Catch
        End Try
    End Sub

    Public Delegate Sub ReloadCodeEditorDelegate(ByVal filename As String)
    Public Delegate Sub ResetMainStatusBarDelegate(ByVal text As Object)
    Private ReadOnly Property ResetMainStatusBar() As ResetMainStatusBarDelegate
        Get
            Return New ResetMainStatusBarDelegate(AddressOf ResetMainStatusBarSub)
        End Get
    End Property

    Private Sub ResetMainStatusBarSub(ByVal text As Object)
        If Not _statusBar.Text.Equals(text.ToString(), StringComparison.InvariantCultureIgnoreCase) Then
            _statusBar.Text = CStr(text)
        End If

    End Sub

    Private Sub ChangedOrCreated(ByVal sender As Object, ByVal e As System.IO.FileSystemEventArgs)
        If e.FullPath.EndsWith(".tmp", StringComparison.InvariantCultureIgnoreCase) Then
            Exit Sub
        End If
        If _processChangeOrCreatedEvent Then
            _processChangeOrCreatedEvent = False
        Else
            _processChangeOrCreatedEvent = True
            Exit Sub

        End If

        If Not _stopIntellisenseLoading Then
            LoadSourceFile(e.FullPath)

        Else
            If e.FullPath.EndsWith(".cs", StringComparison.InvariantCultureIgnoreCase) OrElse e.FullPath.EndsWith(".vb", StringComparison.InvariantCultureIgnoreCase) Then
                If e.FullPath.StartsWith(_appDir + "\App_Code\Business Layer", StringComparison.InvariantCultureIgnoreCase) OrElse e.FullPath.StartsWith(_appDir + "\App_Code\Data Access Layer", StringComparison.InvariantCultureIgnoreCase) Then
                    Dim add As New AddFileClass(_fileInDataAccessOrBusiness, e.FullPath)
                    Dim addThread As New Thread(AddressOf add.Start)
                    addThread.Start()
                ElseIf _tableSize <= 20 Then
                    Dim add As New AddFileClass(_fileNotDataAccessOrBusiness, e.FullPath)
                    Dim addThread As New Thread(AddressOf add.Start)
                    addThread.Start()
                End If
            End If
        End If

    End Sub

    Public Sub LoadChangedFileInDataAccessAndBussiness()
        Thread.Sleep(_delay)
        _delay = 0
        LoadSourceFile(_fileInDataAccessOrBusiness)
        UnloadDeletedFile()
    End Sub

    Public Sub LoadAllChangedFile()
        Thread.Sleep(_delay)
        _delay = 0
        LoadSourceFile(_fileInDataAccessOrBusiness)
        LoadSourceFile(_fileNotDataAccessOrBusiness)
        UnloadDeletedFile()
    End Sub

    Private Sub InitializeIntellisenseWithAllSource()
        AddFiles(_fileInDataAccessOrBusiness, _appDir + "\App_Code\Data Access Layer")
        AddFiles(_fileInDataAccessOrBusiness, _appDir + "\App_Code\Business Layer")
        Thread.Sleep(_delay)
        _delay = 0
        Dim files() As String = Directory.GetFiles(_appDir, "*.*", SearchOption.AllDirectories)
        Dim file As String
        For Each file In files
            If (file.EndsWith(".cs") OrElse file.EndsWith(".vb")) AndAlso Not (file.StartsWith(_appDir + "\App_Code\Business Layer") OrElse file.StartsWith(_appDir + "\App_Code\Data Access Layer")) Then
                SyncLock (_fileNotDataAccessOrBusiness)
                    Try

                        If Not _fileNotDataAccessOrBusiness.ContainsKey(file) Then
                            _fileNotDataAccessOrBusiness.Add(file, file)
                        End If
                    Catch ex As Exception
                    End Try
                End SyncLock
            End If
        Next

        LoadExternalReference()
        LoadDllReference()
        LoadAllChangedFile()
    End Sub

    Private Sub InitializeIntellisenseWithDataAccessBusinessLayer()
        Thread.Sleep(_delay)
        _delay = 0
        AddFiles(_fileInDataAccessOrBusiness, _appDir + "\App_Code\Data Access Layer")
        AddFiles(_fileInDataAccessOrBusiness, _appDir + "\App_Code\Business Layer")
        LoadExternalReference()
        LoadDllReference()
        LoadChangedFileInDataAccessAndBussiness()
    End Sub

    Private Sub AddFiles(ByRef filelist As Hashtable, ByVal dir As String)
        If Not Directory.Exists(dir) Then Exit Sub
        Dim files() As String = Directory.GetFiles(dir, "*.*", SearchOption.AllDirectories)
        Dim file As String
        For Each file In files
            If (file.EndsWith(".cs") OrElse file.EndsWith(".vb")) Then
                SyncLock (filelist)
                    Try

                        If Not filelist.Contains(file) Then
                            filelist.Add(file, file)
                        End If
                    Catch ex As Exception
                    End Try

                End SyncLock
            End If
        Next
    End Sub

    Private Sub Renamed(ByVal sender As Object, ByVal e As RenamedEventArgs)
        Try
            SourceProjectContent.Clear(e.OldFullPath)
        Catch
        End Try
        LoadSourceFile(e.FullPath)
    End Sub

    Private Sub Deleted(ByVal sender As Object, ByVal e As System.IO.FileSystemEventArgs)
        Try
            If _stopIntellisenseLoading Then
                If Not _fileRemoveList.ContainsKey(e.FullPath) Then
                    Dim add As New AddFileClass(_fileRemoveList, e.FullPath)
                    Dim addThread As New Thread(AddressOf add.Start)
                    addThread.Start()
                End If
            Else
                Try
                    If e.FullPath.EndsWith(".cs", StringComparison.InvariantCultureIgnoreCase) Then
                        SourceProjectContent.Clear(e.FullPath)
                    ElseIf e.FullPath.EndsWith(".vb", StringComparison.InvariantCultureIgnoreCase) Then
                        SourceProjectContent.Clear(e.FullPath)
                    End If
                    VisitingTracker.GetInstance.RemoveVisitedFile(e.FullPath)
                Catch
                End Try
            End If
        Catch
        End Try
    End Sub

    Public Sub InitializeIntellisense(ByVal appDir As String, ByVal delay As Integer, ByVal tableSize As Integer)
        Dim reloadDirectory As Boolean = False
        If _appDir = appDir Then
            reloadDirectory = True
        Else
            SyncLock (_fileInDataAccessOrBusiness)
                _fileInDataAccessOrBusiness.Clear()
            End SyncLock
            SyncLock (_fileNotDataAccessOrBusiness)
                _fileNotDataAccessOrBusiness.Clear()
            End SyncLock
            SyncLock (_fileRemoveList)
                _fileRemoveList.Clear()
            End SyncLock

        End If
        _appDir = appDir
        _prevWebConfigContent = Nothing
        _stopIntellisenseLoading = False
        _fwatcher.Path = _appDir
        _fwatcher.IncludeSubdirectories = True
        _fwatcher.NotifyFilter = IO.NotifyFilters.FileName Or IO.NotifyFilters.LastWrite
        _fwatcher.Filter = "*.*"
        _fwatcher.EnableRaisingEvents = True
        _delay = delay
        _tableSize = tableSize
        If tableSize > 20 Then
            SyncLock (_fileNotDataAccessOrBusiness)
                _fileNotDataAccessOrBusiness.Clear()
            End SyncLock
        End If
        If Me._enableSemanticParser Then
            Dim loaderThread As Thread
            If reloadDirectory Then
                If tableSize > 20 Then
                    loaderThread = New Thread(AddressOf Me.LoadChangedFileInDataAccessAndBussiness)
                Else
                    loaderThread = New Thread(AddressOf Me.LoadAllChangedFile)
                End If
            Else
                If tableSize > 20 Then
                    loaderThread = New Thread(AddressOf Me.InitializeIntellisenseWithDataAccessBusinessLayer)
                Else
                    loaderThread = New Thread(AddressOf Me.InitializeIntellisenseWithAllSource)
                End If
            End If
            loaderThread.Start()
        End If
    End Sub

    Public Sub StopIntellisenseLoading()
        _stopIntellisenseLoading = True
    End Sub

    Public Overloads Sub Dispose()
        If Me._enableSemanticParser Then
            _disposing = True
            SemanticParserService.Stop()
            Thread.Sleep(1000)
            If Directory.Exists(Me.CachePath) Then
                Try
                    Dim i As Integer = 0
                    While True
                        Try
                            PruneCache()
                            Exit While
                        Catch ex As Exception
                            If (i < 10) Then

                                Thread.Sleep(1000)
                                i = i + 1
                            Else
                                Throw ex
                            End If
                        End Try
                    End While

                    i = 0
                    Try
                        MyBase.Dispose()
                    Catch
                    End Try
                Catch ex As Exception
                End Try
            End If
        Else
            Try
                MyBase.Dispose()
            Catch
            End Try
        End If

    End Sub

    Private Class FileToBeProcess
        Private _filePath As String
        Private _fileAction As FileAction

        Public Sub New(ByVal filePath As String, ByVal fileAction As FileAction)
            _filePath = filePath
            _fileAction = fileAction
        End Sub

        Private ReadOnly Property FilePath() As String
            Get
                Return _filePath
            End Get
        End Property

        Private ReadOnly Property FileAction() As FileAction
            Get
                Return _fileAction
            End Get
        End Property
    End Class

    Private Enum FileAction
        ChangeOrCreate
        Delete
    End Enum

    Private Class AddFileClass
        Private _filelist As Hashtable
        Private _file As String
        Public Sub New(ByRef filelist As Hashtable, ByVal file As String)
            _filelist = filelist
            _file = file
        End Sub

        Public Sub Start()
            SyncLock (_filelist)
                Try

                    If Not _filelist.ContainsKey(_file) Then
                        _filelist.Add(_file, _file)
                    End If
                Catch ex As Exception
                End Try

            End SyncLock
        End Sub
    End Class

End Class
