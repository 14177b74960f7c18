' Hosts the HTML source editor for one page item inside the designer's main window. The
' parameterised constructor registers the panel as the main form's current page builder panel,
' loads the HTML syntax definition, restores the saved source panel height and takes its
' HTMLEditor from the shared StateManager, creating a StateManager when none exists. Edits mark
' the editor as having unsaved snippet changes. SaveSyntaxBoxContents writes the text back through
' the HTMLEditor when it differs from OriginalText, then resets OriginalText so the item is clean
' again. Mouse handlers move focus back to the syntax editor while shouldKeepFocus is set.
Imports ActiproSoftware.SyntaxEditor
Imports ActiproSoftware.SyntaxEditor.Addons.DotNet.Dom
Imports Crownwood.DotNetMagic.Common
Imports Crownwood.DotNetMagic.Controls
Imports System.Runtime.InteropServices
Imports EO.WebEngine
Imports GalvaVik.Designer
Imports GalvaVik.DesignerUI.PageBuilder
Imports System.ComponentModel

Namespace DesignerUI
Partial Friend Class PageBuilderPanel

#Region "Member Variables"
	Private dotNetProjectResolver As DotNetProjectResolver = New DotNetProjectResolver
	Friend WithEvents objButtonPanelDockingManager As Crownwood.DotNetMagic.Docking.DockingManager
	Friend WithEvents objButtonPanelContent As Crownwood.DotNetMagic.Docking.Content
	Private _editor As PageBuilder.HTMLEditor = Nothing
    Private _parentControl As Object
    Private _itemID As String
    ''' <summary>
    ''' Shared by all panels; DisposeHTMLSyntaxEditor walks this list and disposes every non-null
    ''' editor it holds.
    ''' </summary>
    Private Shared htmlSyntaxEditorInstances As New ArrayList
    Private _originalText As String
    Private shouldKeepFocus As Boolean = True
#End Region

#Region "Properties"
	Friend Property Editor() As PageBuilder.HTMLEditor
		Get
			Return _editor
		End Get
		Set(ByVal Value As PageBuilder.HTMLEditor)
			_editor = Value
		End Set
	End Property

    Friend ReadOnly Property IsShowing() As Boolean
        Get
            Return PanelIsShowing()
        End Get
    End Property

    Friend ReadOnly Property ParentControl() As Object
        Get
            Return _parentControl
        End Get
    End Property

    Friend Property ItemID() As String
        Get
            Return _itemID
        End Get
        Set(ByVal Value As String)
            _itemID = Value
        End Set
    End Property

    ''' <summary>
    ''' True whenever the live document text differs from the OriginalText snapshot, which
    ''' SaveSyntaxBoxContents refreshes after each save.
    ''' </summary>
    Friend ReadOnly Property ItemIsDirty() As Boolean
        Get
            Return (OriginalText <> SourceText)
        End Get
    End Property

    Friend Property OriginalText() As String
        Get
            Return _originalText
        End Get
        Set(ByVal Value As String)
            _originalText = Value
        End Set
    End Property

    Friend Property SourceText() As String
        Get
            Return htmlSyntaxEditor.Document.Text
        End Get
        Set(ByVal Value As String)
            ' Assigns only when the text actually changes, so setting the same text leaves the
            ' document untouched.
            If htmlSyntaxEditor.Document.Text <> Value Then
                htmlSyntaxEditor.Document.Text = Value
            End If
        End Set
    End Property
#End Region

#Region "Constructor"
	Friend Sub New()
		MyBase.New()

		' This call is required by the Windows Form Designer.
		InitializeComponent()

		' Add any initialization after the InitializeComponent() call

	End Sub
#End Region

    Friend Shared Sub DisposeHTMLSyntaxEditor()
        If IsNothing(htmlSyntaxEditorInstances) Then
            Exit Sub
        End If
        For Each instance As SyntaxEditor In htmlSyntaxEditorInstances
            If Not IsNothing(instance) Then
                instance.Dispose()
            End If
        Next
    End Sub

#Region "Constructor"
	''' <summary>
	''' ParentControl is typed Object, so Visible is resolved by late binding at run time.
	''' </summary>
	Private Function PanelIsShowing() As Boolean
		Return ParentControl.Visible
	End Function

    Friend Sub New(ByVal fileName As String, ByVal editable As Boolean, ByRef parentCtrl As Object)
		Me.New()
		Main.MainForm.Instance.CurrentPageBuilderPanel = Me

		_parentControl = parentCtrl


    	SyntaxEditorUtils.LoadLanguageDefinition(SyntaxEditorUtils.Language.Html, SharedUtils.GetCombinedPath("LanguageSyntax", "", ""), htmlSyntaxEditor)

    	' Only a stored height of zero or more is applied; otherwise the height set by
    	' InitializeComponent stays. Splitter1_SplitterMoved records the value read here.
    	If Main.MainForm.Instance.CurrentSourcePanelHeight > -1 Then
    		pnlSourcePanel.Height = Main.MainForm.Instance.CurrentSourcePanelHeight
    	End If

		' Reuses an existing StateManager and starts a new page only when it has no CurrentPageID.
		' Otherwise it creates a StateManager and starts the page. Both branches then take
		' currentHTMLEditor from the StateManager.
		If Not (Main.MainForm.Instance.CurrentStateManager Is Nothing) Then
			If Main.MainForm.Instance.CurrentStateManager.CurrentPageID Is Nothing Then
				Main.MainForm.Instance.CurrentStateManager.SetNewPage(fileName)
			End If
			_editor = Main.MainForm.Instance.CurrentStateManager.currentHTMLEditor
        Else
            Main.MainForm.Instance.CurrentStateManager = New StateManager
            Main.MainForm.Instance.CurrentStateManager.SetNewPage(fileName)
            _editor = Main.MainForm.Instance.CurrentStateManager.currentHTMLEditor
        End If
    End Sub
#End Region

#Region "Grid Commands"

	Friend Sub Properties()
		If IsNothing(_editor) Then
			Exit Sub
        End If
    End Sub
#End Region

#Region "Source Control"
    Private Sub Splitter1_SplitterMoved(ByVal sender As Object, ByVal e As System.Windows.Forms.SplitterEventArgs) Handles Splitter1.SplitterMoved
        Main.MainForm.Instance.CurrentSourcePanelHeight = pnlSourcePanel.Height
    End Sub

    Private _savingInProgress As Boolean = False
    ''' <summary>
    ''' The _savingInProgress flag turns a nested call during the save into a no-op, and the Finally
    ''' block clears it even when SaveHTMLForItemID throws. Nothing is written unless ItemIsDirty is
    ''' True. After a save, OriginalText is set to the current text so ItemIsDirty becomes False.
    ''' </summary>
    Friend Sub SaveSyntaxBoxContents()
        If _savingInProgress Then Exit Sub

        Try
            _savingInProgress = True
            If Me.ItemIsDirty Then
                _editor.SaveHTMLForItemID(ItemID, htmlSyntaxEditor.Document.Text)
                OriginalText = SourceText
            End If
        Finally
            _savingInProgress = False
        End Try
    End Sub

    Private Sub htmlSyntaxEditor_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles htmlSyntaxEditor.LostFocus
    End Sub

    Private Sub SyntaxBoxControl1_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles htmlSyntaxEditor.TextChanged
        ' Any text change flags the HTMLEditor as having unsaved snippet changes;
        ' SaveSyntaxBoxContents does not clear this flag.
        If Not IsNothing(_editor) Then _editor.UnsavedSnippetChanges = True
    End Sub

    Friend Sub SetCursorPosition(ByVal cursorStartPosition As Integer)
        ' Offset is a character position into the document text.
        htmlSyntaxEditor.Caret.Offset = cursorStartPosition
    End Sub
    Friend Sub BringTransparencyPanelToBack()
    End Sub

    Private Sub htmlSyntaxEditor_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles htmlSyntaxEditor.MouseLeave
        ' While shouldKeepFocus is True, leaving the editor or moving the mouse over it pulls
        ' keyboard focus back into it.
        If shouldKeepFocus Then
            Me.htmlSyntaxEditor.Focus()
        End If

    End Sub

    Private Sub htmlSyntaxEditor_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles htmlSyntaxEditor.MouseMove
    End Sub

    Private Sub PageBuilderPanel_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles htmlSyntaxEditor.MouseMove
        If shouldKeepFocus Then
            Me.htmlSyntaxEditor.Focus()
        End If

    End Sub
#End Region

End Class

End Namespace
