' Shows one source file picked from the designer's tree view in a syntax-highlighting editor, lets
' the user edit it, and writes it back to disk. The constructor builds the editor and the shortcut
' panel. RefreshContents loads the selected node's file: its LayoutFile when ShowLayoutSource is
' set, otherwise the path in its Tag. It also picks a language by extension and restores the caret
' and outlining. Edits are tracked through the shared ShortcutToWebPagePage.IsEdited flag against
' _originalSourceCode, which Save and Discard consult through HasFileBeenModified before writing
' or reverting. RefreshContentsForEditorReload compares the file's write time with
' _currFileWriteTime, which RefreshContents and DoNotReloadCodeEditor keep current, to detect
' outside changes.
Imports ActiproSoftware.SyntaxEditor
Imports ActiproSoftware.SyntaxEditor.Addons.Xml
Imports System.IO
Imports GalvaVik.Designer
Imports GalvaVik.Designer.AppInfoSettings
Imports GalvaVik.Designer.Cdf
Imports GalvaVik.DesignerUI.Main
Imports GalvaVik.DesignerUI.PageBuilder
Imports GalvaVik.DesignerUI.TableProperties
Imports BaseClasses.Utils

Imports Genghis
Imports System.Collections.Generic
Imports ActiproSoftware.SyntaxEditor.Addons.DotNet.Dom


Namespace DesignerUI
Partial Friend Class PagePropertiesSourcePage
    Inherits System.Windows.Forms.UserControl

#Region "Global Variables"
    ''' <summary>
    ''' Held per panel. RefreshContents on this panel sets it, and
    ''' HasFileBeenModified on this panel reads that value.
    ''' </summary>
    Private _isReadOnly As Boolean
    ''' <summary>
    ''' Text as last read from disk or saved. The "No" branch of Save and Discard put the editor
    ''' back to it, and RefreshContentsForEditorReload compares the reloaded file with it to skip a
    ''' needless refresh.
    ''' </summary>
    Private _originalSourceCode As String
    'When the document is first loaded (not refreshed) make sure the tooltip
    'doesn't flash when the mouse enters or the tooltip tries to pop up
    Private _documentLoaded As Boolean
    'Set of lines that cannot be modified - part of the generated code region
    Private nonModifyRegions As New ArrayList
    ''' <summary>
    ''' RefreshContents compares this node's Text case-insensitively with the node it last showed,
    ''' to decide whether a call merely refreshes the same file.
    ''' </summary>
    Friend Property TreeNode As DesignerTreeNode
    ''' <summary>
    ''' Holds an inclusive range of line numbers. Both ends default to -1 until set.
    ''' </summary>
    Friend Class ClassRegion
        Private _beginLineNumber As Integer = -1
        Private _endLineNumber As Integer = -1
        Friend Property BeginLineNumber() As Integer
            Get
                Return _beginLineNumber
            End Get
            Set(ByVal Value As Integer)
                _beginLineNumber = Value
            End Set
        End Property
        Friend Property EndLineNumber() As Integer
            Get
                Return _endLineNumber
            End Get
            Set(ByVal Value As Integer)
                _endLineNumber = Value
            End Set
        End Property
        Friend Sub New(ByVal beginNum As Integer, ByVal endNum As Integer)
            MyBase.New()
            _beginLineNumber = beginNum
            _endLineNumber = endNum
        End Sub

        Friend Function IsInRegion(ByVal line As Integer) As Boolean
            If line >= BeginLineNumber AndAlso line <= EndLineNumber Then
                Return True
            End If
            Return False
        End Function
    End Class

    Private _isFramework20CodeBehind As Boolean = False
    Private _errMesg As String = _
    "The Generated Code section contains code inserted by GalvaVik Designer.  This section will be overwritten if there are any changes to the page or during a Rebuild All." + ControlChars.CrLf + ControlChars.CrLf + _
    " You can modify any code outside of this section and it will never be overwritten."
    Private _ShowLayoutSource As Boolean
    ''' <summary>
    ''' Chooses which file of the node is shown: LayoutFile when True, the Tag path otherwise. When
    ''' True, the page is always editable, the shortcut panel shows layout mode and Save raises a
    ''' page-layout change event.
    ''' </summary>
    Friend Property ShowLayoutSource() As Boolean
        Get
            Return _ShowLayoutSource
        End Get
        Set(ByVal Value As Boolean)
            _ShowLayoutSource = Value
        End Set
    End Property

    Private _currentTreeNode As DesignerTreeNode
    ''' <summary>
    ''' One-shot flag: the next HasFileBeenModified call returns True and clears it.
    ''' </summary>
    Friend Property TextModifiedFromCCWizard() As Boolean
        Get
            Return _textModifiedFromCCWizard
        End Get
        Set(ByVal value As Boolean)
            _textModifiedFromCCWizard = value
        End Set
    End Property

    Private _textModifiedFromCCWizard As Boolean
    ''' <summary>
    ''' Swapping the document replaces the whole text buffer. RefreshContents later overwrites the
    ''' text, language and filename of whatever document is set here.
    ''' </summary>
    Friend Property SourceDocument() As ActiproSoftware.SyntaxEditor.Document

        Get
            Return codeBehindSyntaxEditor.Document
        End Get

        Set(ByVal value As ActiproSoftware.SyntaxEditor.Document)

            codeBehindSyntaxEditor.Document = value
        End Set
    End Property

    Friend ReadOnly Property SourceControl() As ActiproSoftware.SyntaxEditor.SyntaxEditor

        Get
            Return codeBehindSyntaxEditor
        End Get

    End Property

    Private _sourceFileExists As Boolean
    ''' <summary>
    ''' RefreshContents sets this to whether the chosen file existed. When it did not, the editor is
    ''' filled with empty text.
    ''' </summary>
    Friend Property SourceFileExists() As Boolean
        Get
            Return _sourceFileExists
        End Get
        Set(ByVal value As Boolean)
            _sourceFileExists = value
        End Set
    End Property

    Private _sourceFilePath As String
    ''' <summary>
    ''' RefreshContents updates this only when the file exists, so a missing file leaves the
    ''' previous path in place. The reload check and DoNotReloadCodeEditor read it.
    ''' </summary>
    Friend Property SourceFilepath() As String
        Get
            Return _sourceFilePath
        End Get
        Set(ByVal value As String)
            _sourceFilePath = value
        End Set
    End Property

    Private _sourceFileAttr As FileAttribute
    Friend ReadOnly Property SourceFileAttr() As System.IO.FileAttributes
        Get
            Return _sourceFileAttr
        End Get
    End Property
#End Region
#Region "Constructor and Destructor"
    ''' <summary>
    ''' Order matters. ShowLayoutSource must be set before LoadSourceCodeEditor, because
    ''' InitializeSourceCodeEditor chooses the file path from it. SetTabIndexes runs last because it
    ''' touches both the shortcut panel and the editor created by the calls before it.
    ''' </summary>
    Friend Sub New(ByVal showLayout As Boolean, Optional ByVal needShortCuttoWebPagePanel As Boolean = True)
        MyBase.New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
        Me.ShowLayoutSource = showLayout
        LoadSourceCodeEditor()
        LoadShortcutPanel(needShortCuttoWebPagePanel)
        SetTabIndexes()
    End Sub

#End Region

    Private Sub LoadShortcutPanel(ByVal needShortCutPanelButtons As Boolean)
        ' The flag goes straight to the panel's constructor. SetTabIndexes later replaces the tab
        ' index set here with 20.
        pnlShortcutToWebPage = New ShortcutToWebPagePage(needShortCutPanelButtons)
        pnlShortcutToWebPage.Dock = DockStyle.Top
        pnlShortcutToWebPage.TabIndex = 2
        pnlPagePropertiesSourceArea.Controls.Add(pnlShortcutToWebPage)
    End Sub

    ''' <summary>
    ''' Resetting _documentLoaded makes the next RefreshContents treat the editor as freshly loaded
    ''' instead of unloading a previous document.
    ''' </summary>
    Private Sub LoadSourceCodeEditor()
        pnlCodeBehindEditor = New Panel
        pnlCodeBehindEditor.Dock = DockStyle.Fill
        pnlPagePropertiesSourceArea.Controls.Add(pnlCodeBehindEditor)
        InitializeSourceCodeEditor()
        _documentLoaded = False
    End Sub

    ''' <summary>
    ''' Shared across every instance of this control, so DisposeCodeBehindSyntaxEditor can dispose
    ''' editors that belong to any page.
    ''' </summary>
    Private Shared codeBehindSyntaxEditorInstances As New ArrayList

    ''' <summary>
    ''' Picks the node the same way RefreshContents does: the current tree selection, or the
    ''' previous selection when the current node is of a type the tree view ignores. It then removes
    ''' and disposes any earlier editor and member drop-down, builds a new editor and adds the
    ''' drop-down for code files only.
    ''' </summary>
    Private Sub InitializeSourceCodeEditor()
        Dim filePath As String

        Dim currentMainForm As MainForm = MainForm.Instance

        Dim selectedNode As DesignerTreeNode
        Dim parent As DesignerTreeNode
        selectedNode = Nothing : parent = Nothing
        If Not IsNothing(currentMainForm.objTreeView.CurrentSelectedNode) Then
            selectedNode = CType(currentMainForm.objTreeView.CurrentSelectedNode, DesignerTreeNode)

            If DesignerTreeView.IgnoreNodeSelectionType(selectedNode) AndAlso Not IsNothing(currentMainForm.objTreeView.PreviousSelectedNode) Then
                selectedNode = currentMainForm.objTreeView.PreviousSelectedNode
            End If

            If Not IsNothing(selectedNode.Parent) Then
                parent = CType(selectedNode.Parent, DesignerTreeNode)
            End If
        End If

        If ShowLayoutSource Then
            filePath = selectedNode.LayoutFile
        Else
            filePath = CStr(selectedNode.Tag)
        End If

        If Not IsNothing(typeMemberDropDownList) Then
            pnlCodeBehindEditor.Controls.Remove(typeMemberDropDownList)
            codeBehindSyntaxEditorInstances.Remove(typeMemberDropDownList)
            typeMemberDropDownList.Dispose()
        End If

        ' The old editor is detached from the panel and the shared list and its text emptied
        ' before disposal, so only the new editor remains docked in the panel.
        If Not IsNothing(codeBehindSyntaxEditor) Then
            pnlCodeBehindEditor.Controls.Remove(codeBehindSyntaxEditor)
            codeBehindSyntaxEditorInstances.Remove(codeBehindSyntaxEditor)
            codeBehindSyntaxEditor.Document.Text = ""
            codeBehindSyntaxEditor.Dispose()
        End If

        codeBehindSyntaxEditor = New ActiproSoftware.SyntaxEditor.SyntaxEditor
        codeBehindSyntaxEditorInstances.Add(codeBehindSyntaxEditor)
        ' Automatic outlining gives the collapsible regions that RefreshContents toggles when it
        ' restores a refreshed page.
        codeBehindSyntaxEditor.Document.Outlining.Mode = OutliningMode.Automatic
        codeBehindSyntaxEditor.Document.Filename = ""
        codeBehindSyntaxEditor.LineNumberMarginVisible = GalvaVik.Designer.DesignerSettings.Current.ShowLineNumbers

        codeBehindSyntaxEditor.Dock = DockStyle.Fill

        codeBehindSyntaxEditor.IntelliPrompt.DropShadowEnabled = True

        pnlCodeBehindEditor.Controls.Add(codeBehindSyntaxEditor)

        ' The test ignores case, so "Orders.aspx.VB" gets the type and member drop-down while
        ' "Orders.aspx" does not.
        If filePath.EndsWith(".cs", StringComparison.InvariantCultureIgnoreCase) _
            OrElse filePath.EndsWith(".vb", StringComparison.InvariantCultureIgnoreCase) Then
            typeMemberDropDownList = New Addons.DotNet.Dom.TypeMemberDropDownList()
            typeMemberDropDownList.Dock = DockStyle.Top
            typeMemberDropDownList.SyntaxEditor = codeBehindSyntaxEditor
            pnlCodeBehindEditor.Controls.Add(typeMemberDropDownList)
        End If

        'This is to free the resources held by previous code editors.
        GC.Collect()
    End Sub

    ''' <summary>
    ''' Tab order runs container 10, shortcut panel 20, editor 30, overriding the index 2 given in
    ''' LoadShortcutPanel.
    ''' </summary>
    Friend Sub SetTabIndexes()
        pnlPagePropertiesSourceArea.TabIndex = 10

        pnlShortcutToWebPage.TabIndex = 20
        codeBehindSyntaxEditor.TabIndex = 30
    End Sub


    ''' <summary>
    ''' Disposes every editor ever added to the shared list, including those of other instances. The
    ''' list itself is not emptied.
    ''' </summary>
    Friend Shared Sub DisposeCodeBehindSyntaxEditor()
        Dim syntaxEditor As ActiproSoftware.SyntaxEditor.SyntaxEditor
        For Each syntaxEditor In codeBehindSyntaxEditorInstances
            syntaxEditor.Dispose()
        Next
    End Sub

    ''' <summary>
    ''' Accepts the file's current write time as known, so the next RefreshContentsForEditorReload
    ''' finds nothing newer and does not prompt. It runs only while this control sits inside the
    ''' main form, and any error is ignored.
    ''' </summary>
    Friend Sub DoNotReloadCodeEditor()
        Try
            If SharedUtils.IsParentAndChild(MainForm.Instance, Me) Then
                _currFileWriteTime = SharedUtils.UpdateDateIfInFuture(SourceFilepath)
            End If
        Catch
        End Try
    End Sub

#Region "Refresh Source Code Editor"
    ''' <summary>
    ''' Does nothing unless the control is hosted in the main form. Otherwise it enables the save
    ''' button, selects the node, unloads any previous document, loads the file text and language,
    ''' and restores the caret position.
    ''' </summary>
    Friend Sub RefreshContents()
        If Not SharedUtils.IsParentAndChild(MainForm.Instance, Me) Then
            Return
        End If
        Dim currentMainForm As MainForm = MainForm.Instance
        currentMainForm.EnableOrDisableSaveButton(True)
        Dim selectedNode As DesignerTreeNode
        Dim parent As DesignerTreeNode

        selectedNode = Nothing : parent = Nothing
        If Not IsNothing(currentMainForm.objTreeView.CurrentSelectedNode) Then
            selectedNode = CType(currentMainForm.objTreeView.CurrentSelectedNode, DesignerTreeNode)

            If DesignerTreeView.IgnoreNodeSelectionType(selectedNode) AndAlso Not IsNothing(currentMainForm.objTreeView.PreviousSelectedNode) Then
                selectedNode = currentMainForm.objTreeView.PreviousSelectedNode
            End If

            If Not IsNothing(selectedNode.Parent) Then
                parent = CType(selectedNode.Parent, DesignerTreeNode)
            End If
        End If

        ' A refresh means the last shown node has the same text, ignoring case, as TreeNode or as
        ' the current selection. For example, "Orders" and "ORDERS" match. A refresh keeps the
        ' existing editor and restores outlining instead of jumping to the top.
        Dim isRefresh As Boolean = False
        If Not IsNothing(_currentTreeNode) Then
            If Not IsNothing(TreeNode) AndAlso StringUtils.InvariantUCase(_currentTreeNode.Text).Equals(StringUtils.InvariantUCase(TreeNode.Text)) Then
                isRefresh = True
            ElseIf Not IsNothing(selectedNode) AndAlso StringUtils.InvariantUCase(_currentTreeNode.Text).Equals(StringUtils.InvariantUCase(selectedNode.Text)) Then
                isRefresh = True
            End If
        End If

        codeBehindSyntaxEditor.SelectedView.Delete()

        ' When a document is already loaded, its visit is closed first. For a different node, a
        ' fresh editor is built. After a rebuild, the new editor's Filename is empty, so
        ' File.Exists fails and nothing below is reloaded.
        If _documentLoaded AndAlso Not IsNothing(codeBehindSyntaxEditor.Document) Then
            VisitingTracker.GetInstance().ExitVisitedFile(codeBehindSyntaxEditor)
            If Not isRefresh Then
                InitializeSourceCodeEditor()
            End If

            Dim oldFileName As String = codeBehindSyntaxEditor.Document.Filename
            codeBehindSyntaxEditor.Document.Filename = Nothing

            Try
                ' The old file is handed back to the project resolver only when it exists under
                ' the configured Directory option. Its language comes from its ending, and any
                ' failure is ignored.
                If Not IsNothing(oldFileName) AndAlso File.Exists(oldFileName) AndAlso oldFileName.StartsWith(CStr(AppInfoSettings.Current.GetOptionValue("Directory", Nothing, GalvaVik.Designer.Cdf.Constants.DeviceSizeEnum.Large))) Then
                    If oldFileName.EndsWith("vb") Then
                        MainForm.Instance.DotNetProjectResolver.SourceProjectContent.LoadForFile(New ActiproSoftware.SyntaxEditor.AdvanceVBSyntaxLanguage, oldFileName)
                    ElseIf oldFileName.EndsWith("cs") Then
                        MainForm.Instance.DotNetProjectResolver.SourceProjectContent.LoadForFile(New ActiproSoftware.SyntaxEditor.AdvanceCSharpSyntaxLanguage, oldFileName)
                    End If
                End If
            Catch
            End Try

            _documentLoaded = False
        End If

        ' The shortcut panel follows the node now shown.
        _currentTreeNode = selectedNode
        pnlShortcutToWebPage.TreeNode = _currentTreeNode
        ' Layout files are always editable. For other files, PagePropertiesPageUtils decides, and
        ' the result drives the panel, the document and HasFileBeenModified.
        If ShowLayoutSource Then
            _isReadOnly = False
        Else
            _isReadOnly = Not PagePropertiesPageUtils.IsEditAllowedOnFile(_currentTreeNode)
        End If

        pnlShortcutToWebPage.IsReadOnly = _isReadOnly

        codeBehindSyntaxEditor.Document.ReadOnly = _isReadOnly

        Dim sourceContent As String
        Dim sourceFile As String

        If ShowLayoutSource Then
            sourceFile = _currentTreeNode.LayoutFile
        Else
            sourceFile = CStr(_currentTreeNode.Tag)
        End If

        sourceContent = ""

        ' When the file is missing, the editor gets empty text and SourceFilepath keeps its
        ' earlier value.
        If File.Exists(sourceFile) Then
            sourceContent = SharedUtils.GetFileContent(sourceFile)
            SourceFilepath = sourceFile

            Dim projectContent As String
            Dim fileInfo As FileInfo
            projectContent = ""
            fileInfo = New FileInfo(sourceFile)
            ' For a Controls.cs file, the companion page file is built by dropping 11 characters,
            ' the length of "Controls.cs". For example, "Orders.Controls.cs" in folder "Pages"
            ' gives Directory + "\Pages\Orders.aspx.cs". It is loaded into the resolver as C# when
            ' it exists.
            If sourceFile.EndsWith(".cs") Then
                If sourceFile.EndsWith("Controls.cs") Then
                    projectContent = CStr(AppInfoSettings.Current.GetOptionValue("Directory", Nothing, GalvaVik.Designer.Cdf.Constants.DeviceSizeEnum.Large)) + "\" + fileInfo.Directory.Name + "\" + fileInfo.Name.Substring(0, fileInfo.Name.Length - 11) + "aspx.cs"

                    If File.Exists(projectContent) Then
                        MainForm.Instance.DotNetProjectResolver.SourceProjectContent.LoadForFile(New ActiproSoftware.SyntaxEditor.AdvanceCSharpSyntaxLanguage, projectContent)
                    End If
                End If
            ElseIf sourceFile.EndsWith("Controls.vb") Then
                ' Same derivation for VB: "Controls.vb" is also 11 characters, so
                ' "Orders.Controls.vb" maps to "Orders.aspx.vb".
                projectContent = CStr(AppInfoSettings.Current.GetOptionValue("Directory", Nothing, GalvaVik.Designer.Cdf.Constants.DeviceSizeEnum.Large)) + "\" + fileInfo.Directory.Name + "\" + fileInfo.Name.Substring(0, fileInfo.Name.Length - 11) + "aspx.vb"

                If File.Exists(projectContent) Then
                    MainForm.Instance.DotNetProjectResolver.SourceProjectContent.LoadForFile(New ActiproSoftware.SyntaxEditor.AdvanceVBSyntaxLanguage, projectContent)
                End If
            End If

            SourceFileExists = True
        Else
            SourceFileExists = False
        End If

        ' The resolver is attached as language data before the text is set, then the file text
        ' replaces the document contents.
        codeBehindSyntaxEditor.Document.LanguageData = MainForm.Instance.DotNetProjectResolver
        codeBehindSyntaxEditor.Document.Text = sourceContent

        ' Closes any visit on the editor before its Filename changes to the new file. The name it
        ' held before is reloaded into the resolver only when it names an existing file, with
        ' errors ignored.
        VisitingTracker.GetInstance().ExitVisitedFile(codeBehindSyntaxEditor)
        Dim oldFileName2 As String = codeBehindSyntaxEditor.Document.Filename
        codeBehindSyntaxEditor.Document.Filename = sourceFile
        Try
            If Not IsNothing(oldFileName2) AndAlso File.Exists(oldFileName2) Then
                If oldFileName2.EndsWith("vb") Then
                    MainForm.Instance.DotNetProjectResolver.SourceProjectContent.LoadForFile(New ActiproSoftware.SyntaxEditor.AdvanceVBSyntaxLanguage, oldFileName2)
                ElseIf oldFileName2.EndsWith("cs") Then
                    MainForm.Instance.DotNetProjectResolver.SourceProjectContent.LoadForFile(New ActiproSoftware.SyntaxEditor.AdvanceCSharpSyntaxLanguage, oldFileName2)
                End If
            End If
        Catch
        End Try

        'load the syntax files for partiuclar file extensions

        Dim genericPath As String = SharedUtils.GetCombinedPath("LanguageSyntax", "", "")
        ' Lowercasing makes this extension match ignore case. Extensions not listed keep whatever
        ' language the document already has.
        Dim fileName As String = sourceFile.ToLowerInvariant
        If fileName.EndsWith(".vb") Then
            codeBehindSyntaxEditor.Document.Language = New AdvanceVBSyntaxLanguage
        ElseIf fileName.EndsWith(".cs") Then
            codeBehindSyntaxEditor.Document.Language = New AdvanceCSharpSyntaxLanguage
        ElseIf fileName.EndsWith(".html") Then
            ' .html, .aspx and .ascx all use the ASP.NET definition loaded from the LanguageSyntax
            ' folder.
            SyntaxEditorUtils.LoadLanguageDefinition(SyntaxEditorUtils.Language.ASPNET, genericPath, codeBehindSyntaxEditor)
        ElseIf fileName.EndsWith(".aspx") Then
            SyntaxEditorUtils.LoadLanguageDefinition(SyntaxEditorUtils.Language.ASPNET, genericPath, codeBehindSyntaxEditor)
        ElseIf fileName.EndsWith(".ascx") Then
            SyntaxEditorUtils.LoadLanguageDefinition(SyntaxEditorUtils.Language.ASPNET, genericPath, codeBehindSyntaxEditor)
        ElseIf fileName.EndsWith(".sql") Then
            SyntaxEditorUtils.LoadLanguageDefinition(SyntaxEditorUtils.Language.SQL, genericPath, codeBehindSyntaxEditor)
        ElseIf fileName.EndsWith(".css") Then
            SyntaxEditorUtils.LoadLanguageDefinition(SyntaxEditorUtils.Language.CSS, genericPath, codeBehindSyntaxEditor)
        ElseIf fileName.EndsWith(".config") Then
            ' .config, .xml, .report, .word and .sitemap files all get XML highlighting.
            codeBehindSyntaxEditor.Document.Language = New XmlSyntaxLanguage
        ElseIf fileName.EndsWith(".xml") Then
            codeBehindSyntaxEditor.Document.Language = New XmlSyntaxLanguage
        ElseIf fileName.EndsWith(".report") Then
            codeBehindSyntaxEditor.Document.Language = New XmlSyntaxLanguage
        ElseIf fileName.EndsWith(".word") Then
            codeBehindSyntaxEditor.Document.Language = New XmlSyntaxLanguage
        ElseIf fileName.EndsWith(".sitemap") Then
            codeBehindSyntaxEditor.Document.Language = New XmlSyntaxLanguage
        End If

        ' Marks the document as loaded, so HasFileBeenModified starts reporting edits. The loaded
        ' text becomes the baseline for reverting.
        _documentLoaded = True
        codeBehindSyntaxEditor.LineNumberMarginVisible = GalvaVik.Designer.DesignerSettings.Current.ShowLineNumbers
        _originalSourceCode = sourceContent

        If ShowLayoutSource Then
            pnlShortcutToWebPage.ShowLayout = True
        Else
            pnlShortcutToWebPage.ShowLayout = False
        End If
        pnlShortcutToWebPage.RefreshContents()
#Region "Toggle Outline Region"
        ' A newly shown file starts at the top. On a refresh, the outlining node at the caret is
        ' toggled. When there is none there, the node one character before is tried, for a caret
        ' sitting just past a node.
        If Not isRefresh Then
            codeBehindSyntaxEditor.SelectedView.GoToLine(0)
        Else
            'If we've already set a line before, remember where you are on the page; 
            'if you've already expanded a region, expand it; otherwise, collapse it.
            'Also set focus on where you were on the page.
            Try
                Dim node As ActiproSoftware.SyntaxEditor.OutliningNode = codeBehindSyntaxEditor.Document.Outlining.RootNode.FindNodeRecursive(codeBehindSyntaxEditor.Caret.Offset)
                If node IsNot Nothing Then
                    node.ToggleExpansion()
                Else
                    If codeBehindSyntaxEditor.Caret.Offset > 0 Then
                        node = codeBehindSyntaxEditor.Document.Outlining.RootNode.FindNodeRecursive(codeBehindSyntaxEditor.Caret.Offset - 1)
                        If node IsNot Nothing Then
                            node.ToggleExpansion()
                        End If
                    End If
                End If
            Catch ex As Exception
                ' If the outlining lookup fails, the caret goes back to the first line instead.
                codeBehindSyntaxEditor.SelectedView.GoToLine(0)
            Finally
                sourceContent = Nothing
                ' On every refresh path through this block, a save without a prompt follows, which
                ' writes only when HasFileBeenModified reports a change.
                Save(False)
            End Try
        End If
#End Region

        ' The caret goes to the position VisitingTracker remembers for this file when it lies
        ' inside the document, otherwise to the end. For example, a stored 500 in a 300-character
        ' document puts the caret at 300 and scrolls to it.
        Dim caret As Integer = VisitingTracker.GetInstance().CaretForFile(codeBehindSyntaxEditor.Document.Filename)
        'Now, set the caret at the end of the file if we don't have a caret position
        'from VisitingTracker.
        If codeBehindSyntaxEditor.Document.Length > caret Then
            codeBehindSyntaxEditor.Caret.Offset = caret
        Else
            codeBehindSyntaxEditor.Caret.Offset = codeBehindSyntaxEditor.Document.Length
            codeBehindSyntaxEditor.SelectedView.ScrollToCaret()
        End If
        ' Records the baseline write time for external-change checks. When there is no file,
        ' Date.MinValue is used.
        If Not SourceFilepath Is Nothing AndAlso File.Exists(SourceFilepath) Then
            _currFileWriteTime = SharedUtils.UpdateDateIfInFuture(SourceFilepath)
        Else
            _currFileWriteTime = Date.MinValue
        End If
    End Sub


#End Region

    Private Sub ShowFind()
        codeBehindSyntaxEditor.FindForm()
    End Sub

    Private Sub ShowReplace()
        codeBehindSyntaxEditor.FindForm()
    End Sub

    ''' <summary>
    ''' This lasts only until the next RefreshContents, which applies the DesignerSettings value
    ''' again.
    ''' </summary>
    Friend Sub ShowLineNumbers(ByVal show As Boolean)
        codeBehindSyntaxEditor.LineNumberMarginVisible = show
    End Sub

#Region "Save changes"

    ''' <summary>
    ''' Returns a DialogResult as an Integer. When the file is read-only and the main form may not
    ''' overwrite read-only files, PageUtils.IsWriteAllowed decides instead of a Yes/No box: True
    ''' maps to Yes and False to No.
    ''' </summary>
    Friend Shared Function PromptToSaveChanges(ByVal sourceFilePath As String) As Integer
        Dim ret As DialogResult = System.Windows.Forms.DialogResult.Yes
        If Not MainForm.Instance.CanOverwriteReadOnlyFiles _
            AndAlso (CInt(File.GetAttributes(sourceFilePath)) And CInt(FileAttributes.ReadOnly)) > 0 Then

            If PageUtils.IsWriteAllowed(sourceFilePath, False, True, "saved", False) Then
                ret = System.Windows.Forms.DialogResult.Yes
            Else
                ret = System.Windows.Forms.DialogResult.No
            End If
        Else
            ret = System.Windows.Forms.MessageBox.Show _
                ("Do you want to save the changes you made to " + sourceFilePath + "?", _
                 "Save Changes?", _
                 MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1)
        End If
        Return CInt(ret)
    End Function

    ''' <summary>
    ''' Returns True when nothing was modified or when the save or revert finished. It returns False
    ''' after a layout parse error or any exception, each reported in a message box. The target is
    ''' the layout file, or the tooltip of the selected main tab rather than the node's Tag.
    ''' </summary>
    Friend Function Save(ByVal ask As Boolean) As Boolean
        Dim sourceFile As String
        If HasFileBeenModified() Then
            Dim origCursor As Cursor = Cursor.Current
            Cursor.Current = Cursors.WaitCursor
            Try
                If ShowLayoutSource Then
                    sourceFile = _currentTreeNode.LayoutFile
                Else
                    Dim objTabPage As Crownwood.DotNetMagic.Controls.TabPage
                    objTabPage = MainForm.Instance.objMainTabControl.GetSelectedTab
                    If Not IsNothing(objTabPage) Then
                        sourceFile = objTabPage.ToolTip
                    End If
                End If
                Dim saveResult As DialogResult
                ' Asking is forced for a read-only file that may not be overwritten, so that case
                ' always goes through PromptToSaveChanges.
                ask = (ask OrElse (Not MainForm.Instance.CanOverwriteReadOnlyFiles _
                       AndAlso (CInt(File.GetAttributes(sourceFile)) And CInt(FileAttributes.ReadOnly)) > 0))
                If ask Then
                    saveResult = CType(PromptToSaveChanges(sourceFile), DialogResult)
                Else
                    saveResult = System.Windows.Forms.DialogResult.Yes
                End If
                If saveResult = System.Windows.Forms.DialogResult.Yes Then
#Region "Save layout"
                    Dim textToSave As String = codeBehindSyntaxEditor.Document.Text

                    ' Running both conversions in this order normalizes the line endings to the
                    ' form ConvertUnixStringToDosString produces before comparing and writing.
                    textToSave = PagePropertiesPageUtils.ConvertDosStringToUnixString(textToSave)
                    textToSave = PagePropertiesPageUtils.ConvertUnixStringToDosString(textToSave)

#End Region
                    ' For an .html layout, a companion .xml at the same path is updated too.
                    ' Replace swaps every ".html" in the path, so "Orders.html" pairs with
                    ' "Orders.xml".
                    If sourceFile.EndsWith(".html") Then
                        Dim cdfFile As String = sourceFile.Replace(".html", ".xml")
                        If File.Exists(cdfFile) Then
                            Dim cdf3 As New ComponentDefinition
                            cdf3.FromStrXml(CommonUtils.ReadTextFile(cdfFile))
                            Dim parser As New ImlParser.FastImlParser
                            Dim imlRootElem As ImlParser.LanrodexRootElement
                            Try
                                ' A parse failure lists every error or warning on its own line and
                                ' returns False before anything is written, so neither file is
                                ' saved.
                                imlRootElem = parser.Parse(textToSave, ".html")
                            Catch parseException As ImlParser.ImlParseException
                                'error found... update the UI.
                                Dim errs As String = ""
                                For Each currErr As String In parseException.GetErrorOrWarnMessages()
                                    errs = errs + currErr + ControlChars.CrLf
                                Next
                                MessageBox.Show("Unable to save file: """ + sourceFile + """ due to the following error:" + ControlChars.CrLf + errs, "Could not save file", MessageBoxButtons.OK, MessageBoxIcon.Error)
                                Return False
                            End Try

                            Dim lanrodexXmlSerializer As New ImlParser.LanrodexXmlSerializer
                            ' The parsed layout is serialized to XML, and the GEN prefix is bound
                            ' to the serializer's namespace so DeleteUneededBindings can query the
                            ' result against the definition.
                            Dim resultNode As Xml.XmlElement = CType(lanrodexXmlSerializer.Visit(imlRootElem), Xml.XmlElement)

                            Dim mgr2 As New Xml.XmlNamespaceManager(resultNode.OwnerDocument.NameTable)
                            mgr2.AddNamespace("GEN", ImlParser.LanrodexXmlSerializer.NameSpaceUri)

                            MigrationUtils.DeleteUneededBindings(resultNode, cdf3, mgr2)

                            ' The definition file is written only when its XML differs from what
                            ' is on disk and PageUtils allows the write.
                            If Not PageUtils.AreFileAndStringIdentical(cdfFile, cdf3.ToStrXml()) AndAlso PageUtils.IsWriteAllowed(cdfFile, False, True, "saved", False) Then
                                cdf3.PrintToFile(cdfFile)
                            End If
                        End If
                    End If

#Region "Save all the changes except for the changes to class definitions and remove the markers"
                    ' The source is rewritten as UTF-8 only when its text differs from the file
                    ' and the write is allowed, so an unchanged file keeps its timestamp.
                    If Not PageUtils.AreFileAndStringIdentical(sourceFile, textToSave) AndAlso PageUtils.IsWriteAllowed(sourceFile, False, True, "saved", False) Then
                        SharedUtils.WriteTextFile(sourceFile, textToSave, False, True, "UTF8")
                    End If

                    Dim theMainForm As MainForm = MainForm.Instance
                    If Not IsNothing(theMainForm) Then
                        Dim tabTitle As String = sourceFile
                        ' The status text uses the part after the last backslash, so
                        ' "C:\App\Pages\Orders.html" shows as "Orders.html".
                        If tabTitle.LastIndexOf("\") >= 0 Then tabTitle = tabTitle.Substring(tabTitle.LastIndexOf("\") + 1)
                        theMainForm.objMainStatusBar.Text = tabTitle + " has been saved."
                        If Not theMainForm.CurrentStateManager Is Nothing Then
                            'if the state manager exists, re-retrieve the states to match the saved data
                            theMainForm.CurrentStateManager.RetrieveStateFromFiles(False, True)
                        Else
                            'if this was a newly created page and so there is no state manager, 
                            '   create a new state manager object associated with the current page
                            theMainForm.CurrentStateManager = New StateManager()
                            ' Without a state manager, a new one is created for this file instead
                            ' of re-reading states.
                            theMainForm.CurrentStateManager.SetNewPage(sourceFile)
                        End If
                        ' Saving HTML marks the design page dirty, first creating one titled with
                        ' the file name when none exists.
                        If sourceFile.EndsWith(".html") Then
                            If theMainForm.CurrentDesignAndPreviewPage Is Nothing Then
                                theMainForm.CurrentDesignAndPreviewPage = New DesignAndPreviewPage(tabTitle)
                            End If
                            DesignAndPreviewPage.IsDirty = True
                        End If
                    End If

                    ' The baseline becomes the editor text rather than textToSave, then the shared
                    ' edited flag, panel, undo/redo buttons and Edit menu are brought back in
                    ' step.
                    _originalSourceCode = codeBehindSyntaxEditor.Document.Text
                    ShortcutToWebPagePage.IsEdited = False
                    RefreshIsTextEdited()
                    EditMenuHandler.Edit_Popup(Nothing, Nothing)
                    If ShowLayoutSource Then
                        TabUtils.RaiseEntityChangeEvent(EntityChangeEventArgs.EntityType.PageLayout, _
                                                    EntityChangeEventArgs.EntityAction.Changed, sourceFile, False)
                    End If
                    codeBehindSyntaxEditor.Focus()
                    ' Unless the application type is DBWiz, an open design page is flagged to need
                    ' compiling after the save.
                    If Not theMainForm.CurrentDesignAndPreviewPage Is Nothing Then
                        If AppInfoSettings.Current.GetAppType() <> SharedUtils.ApplicationProjectType.DBWiz Then
                            DesignAndPreviewPage.CompileRequired = True
                        End If
                    End If
                    textToSave = Nothing
#End Region

                Else
#Region "No Save"
                    ' Answering No throws the edits away by restoring the baseline text, then
                    ' clears the edited state the same way a save does.
                    codeBehindSyntaxEditor.Document.Text = _originalSourceCode
                    ShortcutToWebPagePage.IsEdited = False
                    RefreshIsTextEdited()
                    EditMenuHandler.Edit_Popup(Nothing, Nothing)
#End Region
                End If
                Return True
            Catch ex As Exception
                MessageBox.Show("Unable to save file: """ + sourceFile + """ due to the following error:" + ControlChars.CrLf + ex.ToString, "Could not save file", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return False
            Finally
                Cursor.Current = origCursor
            End Try
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' Puts the editor back to the baseline text without touching disk. The file path is worked out
    ''' only for the error message. It returns True when nothing was modified.
    ''' </summary>
    Friend Function Discard() As Boolean
        Dim sourceFile As String
        If HasFileBeenModified() Then
            Dim origCursor As Cursor = Cursor.Current
            Cursor.Current = Cursors.WaitCursor
            Try
                If ShowLayoutSource Then
                    sourceFile = _currentTreeNode.LayoutFile
                Else
                    sourceFile = CStr(_currentTreeNode.Tag)
                End If
                'revert the layout tab to original
                codeBehindSyntaxEditor.Document.Text = _originalSourceCode

                Return True
            Catch ex As Exception
                MessageBox.Show("Unable to discard file: """ + sourceFile + """ due to the following error:" + ControlChars.CrLf + ex.ToString, "Could not save file", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return False
            Finally
                Cursor.Current = origCursor
            End Try
        Else
            Return True
        End If
    End Function

#End Region

    ''' <summary>
    ''' The checks run in order: not loaded, then read-only, each returning False; then the one-shot
    ''' wizard flag, which this call clears; then the edited flag shared by all
    ''' ShortcutToWebPagePage instances.
    ''' </summary>
    Friend Function HasFileBeenModified() As Boolean
        If Not _documentLoaded Then
            Return False
        End If

        If _isReadOnly Then
            Return False
        End If

        If TextModifiedFromCCWizard Then
            TextModifiedFromCCWizard = False
            Return True
        Else
            Return ShortcutToWebPagePage.IsEdited
        End If
    End Function

    ''' <summary>
    ''' Reads the shared flag directly and skips the loaded, read-only and wizard checks that
    ''' HasFileBeenModified applies.
    ''' </summary>
    Friend ReadOnly Property IsEdited() As Boolean
        Get
            Return ShortcutToWebPagePage.IsEdited
        End Get
    End Property

    ''' <summary>
    ''' Brings the panel's edited mark, the save context and the undo/redo buttons in step with the
    ''' document. Because it calls HasFileBeenModified, it also uses up a pending wizard flag.
    ''' </summary>
    Private Sub RefreshIsTextEdited()
        If HasFileBeenModified() Then
            pnlShortcutToWebPage.FlagAsEdited(True)
            ContextManager.SaveContext = ContextManager.SaveState.FileEditInProgress
        Else
            pnlShortcutToWebPage.FlagAsEdited(False)
            ContextManager.SaveContext = ContextManager.SaveState.Disabled
        End If
        MainForm.Instance.EnableOrDisableRedoButton(Me.codeBehindSyntaxEditor.Document.UndoRedo.CanRedo)
        MainForm.Instance.EnableOrDisableUndoButton(Me.codeBehindSyntaxEditor.Document.UndoRedo.CanUndo)
    End Sub

    Private _discardCodeEditorFocus As Integer = 0
    ''' <summary>
    ''' Set while the reload prompt is open, so any nested call returns at once instead of prompting
    ''' again.
    ''' </summary>
    Private _reloadingCodeEditor As Boolean = False
    ''' <summary>
    ''' The last write time this control accepts as known for SourceFilepath. A later time on disk
    ''' counts as an outside change.
    ''' </summary>
    Private _currFileWriteTime As Date

    ''' <summary>
    ''' Returns early when the control is not hosted, a reload prompt is already open, a file save
    ''' is running, or the file is missing or unreadable. Otherwise it offers a reload when the file
    ''' is newer than the baseline.
    ''' </summary>
    Friend Sub RefreshContentsForEditorReload()
        If Not SharedUtils.IsParentAndChild(MainForm.Instance, Me) Then
            Return
        End If
        If _reloadingCodeEditor Then Return
        If FileMenuHandler.IsFileSaving Then Return

        Dim writeTime As Date

        Try
            If Not File.Exists(SourceFilepath) Then Return
            writeTime = SharedUtils.UpdateDateIfInFuture(SourceFilepath)
        Catch
            Return
        End Try

        ' The second test catches any later write time. For example, a file written 1.5 seconds
        ' after the baseline gives a difference whose Milliseconds part is 500, and is also simply
        ' later.
        If writeTime.Subtract(_currFileWriteTime).Milliseconds > 0 _
            OrElse writeTime > _currFileWriteTime Then

            Dim message As String = SourceFilepath
            message += ControlChars.CrLf
            message += ControlChars.CrLf
            message += "This file has been modified outside of GalvaVik Designer."
            message += ControlChars.CrLf
            message += "Do you want to reload it?"
            _reloadingCodeEditor = True

            If MessageBox.Show(MainForm.Instance, message, "GalvaVik Designer", MessageBoxButtons.YesNo) = DialogResult.Yes Then
                Dim sourceContent As String = BaseClasses.Utils.FileUtils.ReadTextFile(SourceFilepath, False)
                ' Even after Yes, the page reloads only when the disk text differs from the
                ' baseline, so a file that was only touched keeps the editor as it is.
                If Not sourceContent.Equals(_originalSourceCode) Then
                    RefreshContents()
                End If
            End If
        End If
        ' Whatever the answer, the baseline moves to the time just read, so the same outside
        ' change is not offered twice.
        _reloadingCodeEditor = False
        _currFileWriteTime = writeTime
    End Sub


    ''' <summary>
    ''' Focusing right after attaching the handler means the handler runs immediately when the
    ''' editor was not already focused.
    ''' </summary>
    Friend Sub RegisterGotFocusEventToCodeEditor()
        AddHandler codeBehindSyntaxEditor.GotFocus, AddressOf Me.codeBehindSyntaxEditor_GotFocus
        codeBehindSyntaxEditor.Focus()
    End Sub
    Friend Sub UnregisterGotFocusEventToCodeEditor()
        RemoveHandler codeBehindSyntaxEditor.GotFocus, AddressOf Me.codeBehindSyntaxEditor_GotFocus
    End Sub
    ''' <summary>
    ''' Each time the editor gains focus, the main form is asked to refresh the code editor.
    ''' </summary>
    Private Sub codeBehindSyntaxEditor_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs)
        MainForm.Instance.RefreshCodeEditor(True)
    End Sub

    ''' <summary>
    ''' Every text change marks the panel edited, including text set by RefreshContents, Save and
    ''' Discard. RefreshIsTextEdited then recomputes the real state through HasFileBeenModified.
    ''' </summary>
    Private Sub tbxSourceCode_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles codeBehindSyntaxEditor.TextChanged
        pnlShortcutToWebPage.FlagAsEdited(True)
        RefreshIsTextEdited()
    End Sub


    ''' <summary>
    ''' Hiding the page saves with a prompt when it is modified. The result is ignored, so answering
    ''' No reverts the editor to the baseline.
    ''' </summary>
    Private Sub PagePropertiesSourcePage_VisibleChanged(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.VisibleChanged
        If Not Me.Visible() Then
            Me.Save(True)
        End If
    End Sub
End Class
End Namespace
