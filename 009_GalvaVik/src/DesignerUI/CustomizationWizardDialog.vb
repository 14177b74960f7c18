' Hosts the code customization wizard in a modal form, and through the shared
' InvokeCodeCustomizationWizard decides whether it may open for the current page. That routine
' works out the component definition (cbf) path and the class or code-behind path, either from the
' selected tree node or from a passed cbf. It then fills the dialog's properties, reparses the
' code-behind, shows the dialog modally and disposes it. When the page is not ready it offers a
' build instead, or reports that customization is unavailable. Each new dialog registers itself as
' the shared Instance, and one shared helper is handed the form on load and on close.
Imports System.IO
Imports GalvaVik.Designer
Imports GalvaVik.DesignerUI.Main

Namespace DesignerUI

Friend Class CustomizationWizardDialog
    Inherits System.Windows.Forms.Form

    Friend ReadOnly Property CurrentWizard() As CustomizationWizard
        Get
            Return _currentWizard
        End Get
    End Property
    Private _currentWizard As CustomizationWizard
    ''' <summary>
    ''' Points at the most recently constructed dialog; nothing in this class clears it on close or
    ''' dispose.
    ''' </summary>
    Friend Shared ReadOnly Property Instance As CustomizationWizardDialog
        Get
            Return _instance
        End Get
    End Property
    Private Shared _instance As CustomizationWizardDialog
    Friend Property Customization() As GalvaVik.Designer.CodeCustomization
        Get
            Return _customization
        End Get
        Set(ByVal value As GalvaVik.Designer.CodeCustomization)
            _customization = value
        End Set
    End Property
    Private _customization As GalvaVik.Designer.CodeCustomization
    Friend Property ComponentDefinition() As GalvaVik.Designer.Cdf.ComponentDefinition
        Get
            Return _componentDefinition
        End Get
        Set(ByVal value As GalvaVik.Designer.Cdf.ComponentDefinition)
            _componentDefinition = value
        End Set
    End Property
    Private _componentDefinition As GalvaVik.Designer.Cdf.ComponentDefinition

    ''' <summary>
    ''' Tree node that was selected when the dialog was created, kept even if the selection changes
    ''' later.
    ''' </summary>
    Friend ReadOnly Property CurrentNodeAtInvocation() As DesignerTreeNode
        Get
            Return _currentNodeAtInvocation
        End Get
    End Property
    Private _currentNodeAtInvocation As DesignerTreeNode

    ''' <summary>
    ''' The first non-null value assigned is also stored in OriginalSafeClassPath and kept; e.g.
    ''' setting A.aspx.vb and then B.aspx.vb leaves the original at A.aspx.vb.
    ''' </summary>
    Friend Property SafeClassPath() As String
        Get
            Return _safeClassPath
        End Get
        Set(ByVal value As String)
            If Me.OriginalSafeClassPath Is Nothing Then
                Me.OriginalSafeClassPath = value
            End If
            _safeClassPath = value
        End Set
    End Property
    Private _safeClassPath As String

    Friend Property OriginalSafeClassPath() As String
        Get
            Return _OriginalSafeClassPath
        End Get
        Set(ByVal value As String)
            _OriginalSafeClassPath = value
        End Set
    End Property
    Private _OriginalSafeClassPath As String = Nothing

    Friend Property RecordControlName() As String
        Get
            Return _recordControlName
        End Get
        Set(ByVal value As String)
            _recordControlName = value
        End Set
    End Property
    Private _recordControlName As String = ""

    Friend Property ControlName() As String
        Get
            Return _controlName
        End Get
        Set(ByVal value As String)
            _controlName = value
        End Set
    End Property
    Private _controlName As String = ""

    Friend Property TreeNodeToSelect() As DesignerTreeNode
        Get
            Return _treeNodeToSelect
        End Get
        Set(ByVal value As DesignerTreeNode)
            _treeNodeToSelect = value
        End Set
    End Property
    Private _treeNodeToSelect As DesignerTreeNode

    Friend Property TableName() As String
        Get
            Return _tableName
        End Get
        Set(ByVal value As String)
            _tableName = value
        End Set
    End Property
    Private _tableName As String = ""

    ''' <summary>
    ''' One helper shared by every dialog; Load passes the form to InitializeForm, and FormClosed
    ''' passes it to SetValues.
    ''' </summary>
    Private Shared _sizeLoc As New SizeLocationUtils

    Friend Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call.
        InitializeWizard()


        ' Lets the form see key presses before its child controls, which Dialog_KeyPress needs in
        ' order to catch F1 anywhere in the wizard.
        Me.KeyPreview = True
    End Sub

    Private Sub InitializeWizard()
        ' Registers this dialog as the shared Instance before the wizard control is built.
        _instance = Me
        _currentWizard = New CustomizationWizard
        _currentWizard.Dock = DockStyle.Fill
        Me.Controls.Add(_currentWizard)

        ' Stored size and location are applied only when the width or X is non-zero; StartPosition
        ' must be Manual, or the form ignores the Location it is given.
        If (MainForm.Instance.CustomizationWizardSize.Width <> 0) Then
            Size = MainForm.Instance.CustomizationWizardSize
        End If
        If (MainForm.Instance.CustomizationWizardLocation.X <> 0) Then
            StartPosition = FormStartPosition.Manual
            Location = MainForm.Instance.CustomizationWizardLocation
        End If
        _currentNodeAtInvocation = MainForm.Instance.objTreeView.CurrentSelectedNode

    End Sub

#Region "Customization Shared Utilities"

    ''' <summary>
    ''' Joins a customization's fragments with a blank line between them, e.g. fragments a and b
    ''' give a, two CR-LF pairs, then b. UpdatedCode is used when requested and present, otherwise
    ''' ContentParam, and a null customization gives "".
    ''' </summary>
    Friend Shared Function CollectCodeFragments(ByVal cc As GalvaVik.Designer.CodeCustomization, _
                                          ByVal useSubstitutedText As Boolean) As String
        Dim cf As GalvaVik.Designer.CodeFragment
        Dim newlines As String = vbCrLf & vbCrLf
        Dim CReturn As String = ""
        Dim codeFragment As String
        If Not cc Is Nothing Then
            For Each cf In cc.Customizations
                If useSubstitutedText AndAlso cf.UpdatedCode IsNot Nothing Then
                    codeFragment = cf.UpdatedCode
                Else
                    codeFragment = cf.ContentParam
                End If
                CReturn &= IIf(CReturn = "", codeFragment, newlines & codeFragment)
            Next
        End If
        Return CReturn
    End Function

#End Region

    Friend Shared Sub InvokeCodeCustomizationWizard(ByVal cbf As GalvaVik.Designer.Cdf.ComponentDefinition, _
                                              Optional ByVal recordControlName As String = "", Optional ByVal controlName As String = "")
        Dim bReturn As Boolean

        ' A proforma page goes to the version-conflict recreate flow instead of the wizard.
        If MainForm.Instance.CurrentDesignAndPreviewPage.IsCurrentPageProforma Then
            MainForm.Instance.CurrentDesignAndPreviewPage.VersionConflictPageRecreateContinue()
            Exit Sub
        End If
        Dim classFilePath As String = ""
        Dim cbfFilePath As String = ""
        ' A pending build blocks the wizard; bReturn also stays False when the tree is hidden and
        ' no cbf is passed.
        If ApplicationFunctions.TestForBuildRequired(False) Then
            bReturn = False
            classFilePath = ""
        Else
            If MainForm.Instance.objTreeView.Visible Then
                Dim node As DesignerTreeNode = MainForm.Instance.objTreeView.CurrentSelectedNode
                cbfFilePath = node.CBFFile
                ' A node without a cbf falls back to its layout file, with .html replaced by .xml.
                If cbfFilePath Is Nothing OrElse cbfFilePath.Trim() = "" Then
                    If node.LayoutFile IsNot Nothing AndAlso node.LayoutFile.Trim() <> "" Then
                        cbfFilePath = node.LayoutFile.Replace(".html", ".xml")
                    End If
                End If
                Select Case node.NodeType
                    ' For class and code-behind nodes, both availability and path come from the
                    ' page-properties source page when it is open.
                    Case DesignerTreeNode.TreeNodeType.CSharpClass, DesignerTreeNode.TreeNodeType.CSharpCodeBehind, _
                         DesignerTreeNode.TreeNodeType.VisualBasicClass, DesignerTreeNode.TreeNodeType.VisualBasicCodeBehind
                        Dim ppSourcefilePage As PagePropertiesSourcePage = Nothing
                        ppSourcefilePage = WorkAreaManager.GetWorkAreaControl(DesignerMainTabControl.PagePropertiesSourcePageName)
                        If Not IsNothing(ppSourcefilePage) Then
                            bReturn = ppSourcefilePage.SourceFileExists
                        Else
                            bReturn = False
                        End If
                        If bReturn Then
                            classFilePath = ppSourcefilePage.SourceFilepath
                        Else
                            classFilePath = ""
                        End If
                    ' For pages and user controls, the class file is the node's Tag plus .cs or
                    ' .vb, chosen by application language. With the source page open, its path is
                    ' resolved through GetClassFilePath and blanked if missing; otherwise the
                    ' Tag-based name is tested directly as a path.
                    Case DesignerTreeNode.TreeNodeType.Aspx, DesignerTreeNode.TreeNodeType.Ascx
                        Dim ppSourcefilePage As PagePropertiesSourcePage = Nothing
                        Dim classFile As String
                        ppSourcefilePage = WorkAreaManager.GetWorkAreaControl(DesignerMainTabControl.PagePropertiesSourcePageName)
                        If Not IsNothing(ppSourcefilePage) Then
                            bReturn = ppSourcefilePage.SourceFileExists
                            classFile = IIf(ApplicationFunctions.GetApplicationCodeLanguage() = Management.CodeLanguage.CSharp, _
                                MainForm.Instance.objTreeView.CurrentSelectedNode.Tag & ".cs", MainForm.Instance.objTreeView.CurrentSelectedNode.Tag & ".vb")
                            classFilePath = ApplicationFunctions.GetClassFilePath(classFile)
                            If File.Exists(classFilePath) = False Then
                                classFilePath = ""
                            End If
                        Else
                            Dim designerPageName As String = MainForm.Instance.objTreeView.CurrentSelectedNode.Tag
                            Dim codeBehindFilePath As String = ""
                            If ApplicationFunctions.GetApplicationCodeLanguage() = Management.CodeLanguage.CSharp Then
                                codeBehindFilePath = designerPageName & ".cs"
                            Else
                                codeBehindFilePath = designerPageName & ".vb"
                            End If
                            If File.Exists(codeBehindFilePath) Then
                                bReturn = True
                                classFilePath = codeBehindFilePath
                            Else
                                bReturn = False
                                classFilePath = ""
                            End If
                        End If
                    ' Any other node type is allowed only once the application is compiled.
                    Case Else

                        If ApplicationFunctions.ApplicationIsCompiled() Then
                            bReturn = True
                        Else
                            bReturn = False
                        End If
                End Select
            ElseIf cbf IsNot Nothing Then

                ' Without the tree, the class path is the cbf path with .xml replaced, e.g.
                ' Orders.xml becomes Orders.aspx.vb in a Visual Basic application.
                cbfFilePath = cbf.GetCdfPath()
                Select Case AppInfoSettings.Current.GetCodeLanguageFromString()
                    Case Management.CodeLanguage.CSharp
                        classFilePath = cbfFilePath.Replace(".xml", ".aspx.cs")
                    Case Else
                        classFilePath = cbfFilePath.Replace(".xml", ".aspx.vb")
                End Select
                If (ApplicationFunctions.ApplicationIsCompiled()) Then
                    bReturn = True
                Else
                    bReturn = False
                End If
            End If
        End If

        If bReturn Then
            Dim dialog As New CustomizationWizardDialog

            ' When no cbf is passed, the definition is loaded from the .xml file with the same
            ' base name next to cbfFilePath, if that file exists.
            If (cbf IsNot Nothing) Then
                dialog.ComponentDefinition = cbf

            Else
                Dim cbfName As String = Path.GetFileNameWithoutExtension(cbfFilePath)
                Dim cbfPath As String = Path.GetDirectoryName(cbfFilePath)
                If File.Exists(cbfPath & "\" & cbfName & ".xml") Then
                    dialog.ComponentDefinition = New GalvaVik.Designer.Cdf.ComponentDefinition(cbfPath & "\" & cbfName & ".xml")
                End If

            End If

            ' Assigned once here, so OriginalSafeClassPath captures this path unless it is
            ' Nothing.
            dialog.SafeClassPath = classFilePath
            If cbfFilePath IsNot Nothing Then
                If File.Exists(cbfFilePath) Then
                    dialog.RecordControlName = recordControlName
                    dialog.ControlName = controlName
                    ' When the cbf file exists, the code-behind is reparsed before the dialog
                    ' opens, so the wizard works on its current contents.
                    Dim sourceFilePath As String = ApplicationFunctions.GetSourceFilePathFromXmlPath(cbfFilePath)
                    Dim codeBehindPath As String = CustomizationWizard.GetCodeBehindFilePath(sourceFilePath, False)
                    Dim parsedCodeBehindFile As CodeParser = CodeManager.GetParsedFile(codeBehindPath, True)
                    If Not IsNothing(parsedCodeBehindFile) Then
                        parsedCodeBehindFile.Refresh(True)
                    End If
                    dialog.ShowDialog()
                Else
                    dialog.RecordControlName = recordControlName
                    dialog.ControlName = controlName
                    dialog.ShowDialog()
                End If
            Else
                dialog.RecordControlName = recordControlName
                dialog.ControlName = controlName
                dialog.ShowDialog()
            End If
            ' A form shown with ShowDialog is not disposed when it closes, so it is disposed here.
            dialog.Dispose()
        Else
            ' When the page is not ready and a cbf was given, the user is offered a build, worded
            ' by whether the application was already compiled; a Yes sets AutoBuildCCWRequested
            ' before starting the build. Without a cbf only an error is shown.
            If Not IsNothing(cbf) Then
                Dim messageCaption As String
                Dim messageText As String

                If (ApplicationFunctions.ApplicationIsCompiled()) Then
                    messageText = "The Code Customization Wizard cannot be run from this page"
                    messageText &= " until the application is rebuilt.  Build it now?"
                    messageCaption = "Current Page Not Yet Built"
                Else
                    messageText = "The Code Customization Wizard cannot be run "
                    messageText &= " until the application is built.  Build it now?"
                    messageCaption = "Application Not Yet Built"
                End If
                Dim result As DialogResult
                result = MessageBox.Show(messageText, messageCaption, _
                    MessageBoxButtons.YesNo, MessageBoxIcon.Question)
                If (result = Windows.Forms.DialogResult.Yes) Then
                    'Perform the build.
                    MainForm.Instance.AutoBuildCCWRequested = True
                    BuildMenuHandler.BuildApplication(True, False, False, False, Nothing, DesignerSettings.Current.UsePreCompilation, Nothing, Nothing, Nothing, False, True, False)
                End If
            Else
                WizardUtils.ShowError(Nothing, "Error", "Code Customization is not available on this file!")
            End If
        End If

    End Sub


    ''' <summary>
    ''' Clears the open-dialog flag set in Load and passes the form to the shared helper before it
    ''' goes away.
    ''' </summary>
    Private Sub CustomizationWizardDialog_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        MainForm.DialogIsOpen = False
        _sizeLoc.SetValues(Me)
    End Sub

    Private Sub CustomizationWizardDialog_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        MainForm.DialogIsOpen = True

        _sizeLoc.InitializeForm(Me)
    End Sub

    ''' <summary>
    ''' When the form is shown with SkipFirstStep set, the wizard opens at the customization
    ''' selection step; any error here is ignored so that showing the form cannot fail.
    ''' </summary>
    Private Sub CustomizationWizardDialog_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.VisibleChanged
        Try
            If Me.Visible = True Then
                If Not IsNothing(_currentWizard) Then
                    If CustomizationWizard.SkipFirstStep Then
                        _currentWizard.JumpToStep(_currentWizard._customizationSelectionStep)
                    End If

                End If
            End If
        Catch ex As Exception

        End Try

    End Sub
    Private Sub Dialog_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        ' Only a plain F1, without Shift, Control or Alt, presses the wizard's help button.
        If (e.KeyData = Keys.F1 AndAlso Not e.Shift AndAlso Not e.Control AndAlso Not e.Alt) Then
            CurrentWizard.helpButton.PerformClick()
        End If
    End Sub

End Class
End Namespace
