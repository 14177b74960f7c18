Imports GalvaVik.Designer
Imports GalvaVik.Designer.Cdf
Imports GalvaVik.Designer.CustomDataGrid
Imports GalvaVik.DesignerUI.Main
Imports GalvaVik.DesignerUI.PageBuilder
Imports System.IO

Namespace DesignerUI
''' <summary>
''' The designer's state of the page being edited, kept by MainForm.CurrentStateManager: the page's
''' component definition (CDF) with its layout definition (LD), its page class (SourceCode) and its
''' controls class (ControlFile), read from and written to the page's files (Orders.xml,
''' Orders.aspx.vb, Orders.Controls.vb), and one undo buffer for each page visited.
''' </summary>
Friend Class StateManager

    ''' <summary>
    ''' What a build needs: None, a full build; JustBuilt, nothing changed since the last build;
    ''' CurrentPageChanges, only the current page changed since then.
    ''' </summary>
    Friend Enum BuildStatus
        None
        JustBuilt
        CurrentPageChanges
    End Enum

    ''' <summary>Shared, so every page's state reads the same build status.</summary>
    Friend Shared ChangeType As BuildStatus = BuildStatus.None

    ''' <summary>Set when the code files were rewritten (code language change): every undo buffer
    ''' is dropped the next time a page is viewed.</summary>
    Friend Shared ToFlush As Boolean

    Private Const MAX_STATES As Integer = 25

    ''' <summary>One undo step: the page's state after a change.</summary>
    Private Class PageState
        Friend Description As String
        Friend Position As Position
        Friend CdfXml As String
        Friend SourceCode As String
        Friend ControlFile As String
    End Class

    ''' <summary>The steps of one page and the step now shown.</summary>
    Private Class UndoBuffer
        Friend States As New List(Of PageState)
        Friend Index As Integer = -1
    End Class

    Private _buffers As New Dictionary(Of String, UndoBuffer)(StringComparer.OrdinalIgnoreCase)
    Private _currentPageID As String
    Private _cdf As ComponentDefinition
    Private _ld As LayoutDefinition
    Private _sourceCode As String = ""
    Private _controlFile As String = ""
    Private _fileTimes As New Dictionary(Of String, Date)(StringComparer.OrdinalIgnoreCase)

    Friend IsProforma As Boolean
    Friend Position As Position
    Friend FilesToBuildList As New ArrayList
    ''' <summary>The layout editor open on the current page, where one is open.</summary>
    Friend currentHTMLEditor As HTMLEditor

    ''' <summary>The page's path without extension, e.g. "C:\App\Pages\Orders"; Nothing before
    ''' SetNewPage.</summary>
    Friend ReadOnly Property CurrentPageID() As String
        Get
            Return _currentPageID
        End Get
    End Property

    Friend Property CDF() As ComponentDefinition
        Get
            Return _cdf
        End Get
        Set(ByVal value As ComponentDefinition)
            _cdf = value
        End Set
    End Property

    Friend Property LD() As LayoutDefinition
        Get
            Return _ld
        End Get
        Set(ByVal value As LayoutDefinition)
            _ld = value
        End Set
    End Property

    ''' <summary>Set by the designer's edits of the page class (and ControlFile of the controls class): the edit counts as newer than the file as it stands (WriteFile).</summary>
    Friend Property SourceCode() As String
        Get
            Return _sourceCode
        End Get
        Set(ByVal value As String)
            _sourceCode = value
            NoteTime(SourceFilePath)
        End Set
    End Property

    Friend Property ControlFile() As String
        Get
            Return _controlFile
        End Get
        Set(ByVal value As String)
            _controlFile = value
            NoteTime(ControlFilePath)
        End Set
    End Property

    Friend ReadOnly Property XMLFilePath() As String
        Get
            If _currentPageID Is Nothing Then Return ""
            Return _currentPageID & ".xml"
        End Get
    End Property

    ''' <summary>The page class beside the page (.aspx or .ascx, in VB or C#); "" when none is.</summary>
    Friend ReadOnly Property SourceFilePath() As String
        Get
            If _currentPageID Is Nothing Then Return ""
            For Each ext As String In New String() {".aspx.vb", ".aspx.cs", ".ascx.vb", ".ascx.cs", ".master.vb", ".master.cs"}
                If File.Exists(_currentPageID & ext) Then Return _currentPageID & ext
            Next
            Return ""
        End Get
    End Property

    ''' <summary>The page's controls class, e.g. App_Code\Pages\Orders.Controls.vb; "" with no page.</summary>
    Friend ReadOnly Property ControlFilePath() As String
        Get
            If _currentPageID Is Nothing OrElse Not File.Exists(XMLFilePath) Then Return ""
            Return CommonUtils.GetCodeBehindControlPath(XMLFilePath)
        End Get
    End Property

    ''' <summary>The page's layout file (Orders.html); "" when it has none.</summary>
    Friend Function GetHTMLFilePath() As String
        If _currentPageID Is Nothing OrElse Not File.Exists(_currentPageID & ".html") Then Return ""
        Return _currentPageID & ".html"
    End Function

    ''' <summary>
    ''' Makes the page of the given file (its .xml, .html or code file, or a tree tag such as
    ''' "Databases") the current one and reads its state; its undo buffer is kept for a return.
    ''' </summary>
    Friend Sub SetNewPage(ByVal pageFile As String)
        If ToFlush Then
            _buffers.Clear()
            ToFlush = False
        End If
        If pageFile Is Nothing Then pageFile = ""
        Dim id As String = PageIDOf(pageFile)
        _currentPageID = id
        IsProforma = False
        Position = Nothing
        currentHTMLEditor = Nothing
        _fileTimes.Clear()
        RetrieveStateFromFiles(True, True)
        ' A page's undo steps begin with the page as read, the state the first change's undo returns to.
        If Not _buffers.ContainsKey(id) Then
            _buffers(id) = New UndoBuffer
            UpdateUndoBuffer("", Nothing, False, False, True)
        End If
        UpdateButtons(False)
    End Sub

    ''' <summary>
    ''' Reads the page's files into the state: all of them where forceAll is set, else only those
    ''' written since they were last read, stored or edited. The definition (.xml) is read only where
    ''' includeXml is set, so a migrated (proforma) definition in memory is kept.
    ''' </summary>
    Friend Sub RetrieveStateFromFiles(ByVal forceAll As Boolean, ByVal includeXml As Boolean)
        If _currentPageID Is Nothing Then Return
        If includeXml AndAlso (forceAll OrElse _ld Is Nothing OrElse IsChanged(XMLFilePath)) Then
            If File.Exists(XMLFilePath) Then
                _cdf = New ComponentDefinition(XMLFilePath)
                _ld = LayoutDefinition.GetLayoutFromString(_cdf.GetLayoutDefinition())
            Else
                _cdf = Nothing
                _ld = Nothing
            End If
            NoteTime(XMLFilePath)
        End If
        Dim source As String = SourceFilePath
        If forceAll OrElse IsChanged(source) Then
            _sourceCode = ReadFile(source)
            NoteTime(source)
        End If
        Dim control As String = ControlFilePath
        If forceAll OrElse IsChanged(control) Then
            _controlFile = ReadFile(control)
            NoteTime(control)
        End If
    End Sub

    ''' <summary>
    ''' Writes the state to the page's files, each only where it differs. A file that may not be
    ''' written (read-only, refused at the prompt) ends the store with False.
    ''' </summary>
    Friend Function StoreStateToFiles(ByVal prompt As Boolean, ByVal action As String) As Boolean
        If _currentPageID Is Nothing Then Return True
        If action = "" Then action = "saved"
        If Not _cdf Is Nothing Then
            If Not _ld Is Nothing Then _cdf.SetLayoutDefinition(_ld.GetXMLstring())
            Dim xml As String = _cdf.ToStrXml()
            If Not PageUtils.AreFileAndStringIdentical(XMLFilePath, xml) Then
                If Not PageUtils.IsWriteAllowed(XMLFilePath, False, prompt, action, False) Then Return False
                _cdf.PrintToFile(XMLFilePath)
            End If
            NoteTime(XMLFilePath)
        End If
        If Not WriteFile(SourceFilePath, _sourceCode, prompt, action) Then Return False
        Return WriteFile(ControlFilePath, _controlFile, prompt, action)
    End Function

    ''' <summary>True when the page's definition was written outside the designer since it was read.</summary>
    Friend Function CheckIfXMLChanged() As Boolean
        Return _currentPageID IsNot Nothing AndAlso IsChanged(XMLFilePath)
    End Function

    ''' <summary>
    ''' Takes in the page's files changed outside the designer (an editor, a build) and records
    ''' them as an undo step.
    ''' </summary>
    Friend Sub CheckForOutOfDesignerChanges()
        If _currentPageID Is Nothing Then Return
        If CheckIfXMLChanged() OrElse IsChanged(SourceFilePath) OrElse IsChanged(ControlFilePath) Then
            RetrieveStateFromFiles(False, Not IsProforma)
            UpdateUndoBuffer("External file change", Position, False, False, False)
            If MainForm.Instance.CurrentDesignAndPreviewPage IsNot Nothing Then
                MainForm.Instance.CurrentDesignAndPreviewPage.RefreshTree(False, True)
            End If
        End If
    End Sub

#Region "Undo buffer"

    ''' <summary>
    ''' Records the page's state as a new undo step (dropping the steps undone before it).
    ''' fromFiles: the change was written to the files, which are read first. buildChanges: the
    ''' step is a build's, which leaves the build status to the build. noButtons: the toolbar is
    ''' left as it is. Any other change after a build makes it a current-page change.
    ''' </summary>
    Friend Sub UpdateUndoBuffer(ByVal description As String, ByVal pos As Position, ByVal fromFiles As Boolean, ByVal buildChanges As Boolean, ByVal noButtons As Boolean)
        If _currentPageID Is Nothing Then Return
        If fromFiles Then RetrieveStateFromFiles(False, Not IsProforma)
        Dim buffer As UndoBuffer = CurrentBuffer()
        If buffer.Index < buffer.States.Count - 1 Then
            buffer.States.RemoveRange(buffer.Index + 1, buffer.States.Count - buffer.Index - 1)
        End If
        Dim state As New PageState
        state.Description = description
        If Not pos Is Nothing Then
            state.Position = New Position(pos)
            Position = pos
        End If
        If Not _cdf Is Nothing Then
            If Not _ld Is Nothing Then _cdf.SetLayoutDefinition(_ld.GetXMLstring())
            state.CdfXml = _cdf.ToStrXml()
        End If
        state.SourceCode = _sourceCode
        state.ControlFile = _controlFile
        buffer.States.Add(state)
        If buffer.States.Count > MAX_STATES Then buffer.States.RemoveAt(0)
        buffer.Index = buffer.States.Count - 1
        If Not buildChanges AndAlso description <> "" AndAlso buffer.States.Count > 1 AndAlso ChangeType = BuildStatus.JustBuilt Then
            ChangeType = BuildStatus.CurrentPageChanges
        End If
        If Not noButtons Then UpdateButtons(False)
    End Sub

    Friend Function CanUndo() As Boolean
        Return _currentPageID IsNot Nothing AndAlso CurrentBuffer().Index > 0
    End Function

    Friend Function CanRedo() As Boolean
        If _currentPageID Is Nothing Then Return False
        Dim buffer As UndoBuffer = CurrentBuffer()
        Return buffer.Index < buffer.States.Count - 1
    End Function

    Friend Sub Undo()
        If Not CanUndo() Then Return
        GoToState(CurrentBuffer().Index - 1)
    End Sub

    Friend Sub Redo()
        If Not CanRedo() Then Return
        GoToState(CurrentBuffer().Index + 1)
    End Sub

    ''' <summary>Puts back the page's state of the given step, in memory and in the files.</summary>
    Private Sub GoToState(ByVal index As Integer)
        Dim buffer As UndoBuffer = CurrentBuffer()
        Dim state As PageState = buffer.States(index)
        If Not state.CdfXml Is Nothing Then
            _cdf = ComponentDefinition.GetCompDefFromXMLStr(state.CdfXml)
            _ld = LayoutDefinition.GetLayoutFromString(_cdf.GetLayoutDefinition())
        End If
        _sourceCode = state.SourceCode
        _controlFile = state.ControlFile
        If Not StoreStateToFiles(True, "") Then Return
        buffer.Index = index
        If Not state.Position Is Nothing Then Position = New Position(state.Position)
        If ChangeType = BuildStatus.JustBuilt Then ChangeType = BuildStatus.CurrentPageChanges
        If MainForm.Instance.CurrentDesignAndPreviewPage IsNot Nothing Then
            DesignAndPreviewPage.IsDirty = True
            MainForm.Instance.CurrentDesignAndPreviewPage.RefreshTree(False, True)
        End If
        UpdateButtons(False)
    End Sub

    ''' <summary>Drops the undo buffer of the page of the given file (deleted or rewritten).</summary>
    Friend Sub ClearBuffer(ByVal pageFile As String)
        pageFile = PageIDOf(pageFile)
        _buffers.Remove(pageFile)
        If String.Equals(pageFile, _currentPageID, StringComparison.OrdinalIgnoreCase) Then _buffers(pageFile) = New UndoBuffer
    End Sub

    Friend Sub ClearBufferForCurrentPage()
        If _currentPageID Is Nothing Then Return
        _buffers(_currentPageID) = New UndoBuffer
        UpdateButtons(False)
    End Sub

    ''' <summary>The current page was renamed to the given file: its undo steps go with it.</summary>
    Friend Sub RenameFramesID(ByVal newPageFile As String)
        If _currentPageID Is Nothing Then Return
        Dim buffer As UndoBuffer = CurrentBuffer()
        _buffers.Remove(_currentPageID)
        newPageFile = PageIDOf(newPageFile)
        _currentPageID = newPageFile
        _buffers(newPageFile) = buffer
        _fileTimes.Clear()
    End Sub

    ''' <summary>The page of a file: its path up to the first dot of its name ("C:\App\Pages\Orders.aspx.vb" gives "C:\App\Pages\Orders").</summary>
    Private Shared Function PageIDOf(ByVal pageFile As String) As String
        Dim name As String = Path.GetFileName(pageFile)
        If name.Contains(".") Then Return pageFile.Substring(0, pageFile.Length - name.Length + name.IndexOf("."))
        Return pageFile
    End Function

    Private Function CurrentBuffer() As UndoBuffer
        Dim buffer As UndoBuffer = Nothing
        If Not _buffers.TryGetValue(_currentPageID, buffer) Then
            buffer = New UndoBuffer
            _buffers(_currentPageID) = buffer
        End If
        Return buffer
    End Function

#End Region

#Region "Toolbar"

    ''' <summary>Enables Undo and Redo as the page's buffer allows; after a save, Save is disabled.</summary>
    Friend Sub UpdateButtons(ByVal afterSave As Boolean)
        Dim mf As MainForm = MainForm.Instance
        If mf Is Nothing Then Return
        mf.EnableOrDisableUndoButton(CanUndo())
        mf.EnableOrDisableRedoButton(CanRedo())
        If afterSave Then mf.EnableOrDisableSaveButton(False)
    End Sub

    ''' <summary>Disables Undo and Redo while the page's editor is not shown.</summary>
    Friend Sub DisableToolbarEnableState()
        Dim mf As MainForm = MainForm.Instance
        If mf Is Nothing Then Return
        mf.EnableOrDisableUndoButton(False)
        mf.EnableOrDisableRedoButton(False)
    End Sub

#End Region

#Region "Files"

    Private Function IsChanged(ByVal filePath As String) As Boolean
        If filePath = "" Then Return False
        Dim seen As Date
        If Not _fileTimes.TryGetValue(filePath, seen) Then Return File.Exists(filePath)
        Return File.Exists(filePath) AndAlso File.GetLastWriteTimeUtc(filePath) <> seen
    End Function

    Private Sub NoteTime(ByVal filePath As String)
        If filePath = "" Then Return
        If File.Exists(filePath) Then
            _fileTimes(filePath) = File.GetLastWriteTimeUtc(filePath)
        Else
            _fileTimes.Remove(filePath)
        End If
    End Sub

    Private Shared Function ReadFile(ByVal filePath As String) As String
        If filePath = "" OrElse Not File.Exists(filePath) Then Return ""
        Return File.ReadAllText(filePath)
    End Function

    Private Function WriteFile(ByVal filePath As String, ByVal content As String, ByVal prompt As Boolean, ByVal action As String) As Boolean
        ' A file written since the state read it or the designer edited it (by the build, or in another editor) is left as it is.
        If filePath = "" OrElse content Is Nothing OrElse (content = "" AndAlso Not File.Exists(filePath)) OrElse IsChanged(filePath) Then Return True
        If Not PageUtils.AreFileAndStringIdentical(filePath, content) Then
            If Not PageUtils.IsWriteAllowed(filePath, False, prompt, action, False) Then Return False
            SharedUtils.WriteTextFile(filePath, content, False, True, "UTF8")
        End If
        NoteTime(filePath)
        Return True
    End Function

#End Region

End Class
End Namespace
