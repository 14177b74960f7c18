' Hosts a CustomConfigWizard in a dialog and carries the context its steps read: the component
' definition, code customization, page and class file paths and control names, all reachable
' through the shared Instance. InvokeCustomCongfigWizard works out from the selected designer tree
' node whether a code file exists, offers to build the application when it does not, and then
' calls ShowCustomConfigWizard. That method creates the dialog, loads the component definition and
' customization file, fills in the context, shows the dialog modally and disposes it.
' CollectCodeFragments separately joins a customization's code fragments into one string.
Imports GalvaVik.DesignerUI.Main

Namespace DesignerUI.CustomConfig

   Partial Friend Class CustomConfigWizardDialog

      Friend ReadOnly Property CurrentWizard() As CustomConfigWizard
         Get
            Return _currentWizard
         End Get
      End Property

      ''' <summary>
      ''' Holds the dialog most recently constructed; ShowCustomConfigWizard reaches its new dialog
      ''' through it.
      ''' </summary>
      Friend Shared ReadOnly Property Instance() As CustomConfigWizardDialog
         Get
            Return _instance
         End Get
      End Property

      Public Property InsideControl() As String
         Get
            Return _insideControl
         End Get
         Set(ByVal Value As String)
            _insideControl = Value
         End Set
      End Property
      Public Property InsideItemTemplate() As Boolean
         Get
            Return _insideItemTemplate
         End Get
         Set(ByVal Value As Boolean)
            _insideItemTemplate = Value
         End Set
      End Property
      Friend Property CustomConfigFile() As String
         Get
            Return _CustomConfigfile
         End Get
         Set(ByVal Value As String)
            _CustomConfigfile = Value
         End Set
      End Property


      Friend Property CustomConfig() As Designer.CodeCustomization
         Get
            Return _CustomConfig
         End Get
         Set(ByVal Value As Designer.CodeCustomization)
            _CustomConfig = Value
         End Set
      End Property
      Friend Property ComponentDefinition() As Designer.Cdf.ComponentDefinition
         Get
            Return _componentDefinition
         End Get
         Set(ByVal Value As Designer.Cdf.ComponentDefinition)
            _componentDefinition = Value
         End Set
      End Property

      ''' <summary>
      ''' Captured once when the dialog is built, so later selection changes in the tree do not
      ''' affect it.
      ''' </summary>
      Friend ReadOnly Property CurrentNodeAtInvocation() As DesignerTreeNode
         Get
            Return _currentNodeAtInvocation
         End Get
      End Property

      Friend Property SafeClassPath() As String
         Get
            Return _safeClassPath
         End Get
         Set(ByVal Value As String)
            _safeClassPath = Value
         End Set
      End Property

      Friend Property HtmlFilePath() As String
         Get
            Return _htmlFilePath
         End Get
         Set(ByVal Value As String)
            _htmlFilePath = Value
         End Set
      End Property

      Friend Property RecordControlName() As String
         Get
            Return _recordControlName
         End Get
         Set(ByVal Value As String)
            _recordControlName = Value
         End Set
      End Property
      Friend Property ControlName() As String
         Get
            Return _controlName
         End Get
         Set(ByVal Value As String)
            _controlName = Value
         End Set
      End Property

      Friend Property TreeNodeToSelect() As DesignerTreeNode
         Get
            Return _treeNodeToSelect
         End Get
         Set(ByVal Value As DesignerTreeNode)
            _treeNodeToSelect = Value
         End Set
      End Property

      ''' <summary>
      ''' InitializeComponent runs first so the form exists before InitializeWizard adds the wizard
      ''' control; KeyPreview lets the form see F1 before the focused child control does.
      ''' </summary>
      Friend Sub New()
         ' Required for Designer support
         InitializeComponent()
         InitializeWizard()

         'Add any initialization after the InitializeComponent() call

         Me.KeyPreview = True
      End Sub

      ''' <summary>
      ''' Sets the shared Instance, docks a new wizard to fill the form, restores the size and
      ''' position stored on MainForm, and records the tree node selected at this moment.
      ''' </summary>
      Private Sub InitializeWizard()

         ' Initialize the static Dialog reference
         _instance = Me

         ' Initialize the Wizard object
         _currentWizard = New CustomConfigWizard()
         _currentWizard.Dock = System.Windows.Forms.DockStyle.Fill
         Me.Controls.Add(_currentWizard)

         'set dialog size and location
         If MainForm.Instance.CustomizationWizardSize.Width <> 0 Then
            ' A stored width of 0 is treated as nothing saved, so the designer's default size is
            ' kept.
            Me.Size = MainForm.Instance.CustomizationWizardSize
         End If
         If MainForm.Instance.CustomizationWizardLocation.X <> 0 Then
            ' Location is ignored unless StartPosition is Manual, so the start position is
            ' switched first; an X of 0 keeps the default placement.
            Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
            Me.Location = MainForm.Instance.CustomizationWizardLocation
         End If

         _currentNodeAtInvocation = CType(MainForm.Instance.objTreeView.CurrentSelectedNode, DesignerTreeNode)
      End Sub
      ''' <summary>
      ''' Uses each fragment's UpdatedCode when substitution is requested and that value exists,
      ''' otherwise its ContentParam, and joins the results with a blank line between them.
      ''' Fragments "A" and "B" give "A", two newlines, then "B", and a Nothing customization gives
      ''' "". Because the separator test checks whether result is empty, a leading fragment with
      ''' empty code leaves no separator before the next one.
      ''' </summary>
      Friend Shared Function CollectCodeFragments(ByVal cc As Designer.CodeCustomization, ByVal useSubstitutedText As Boolean) As String
         Const separator As String = vbNewLine & vbNewLine
         Dim result As String = ""
         If Not cc Is Nothing Then
            Dim fragment As Designer.CodeFragment
            Dim code As String
            For Each fragment In cc.Customizations
               If useSubstitutedText AndAlso fragment.UpdatedCode IsNot Nothing Then
                  code = fragment.UpdatedCode
               Else
                  code = fragment.ContentParam
               End If
               result &= IIf(result = "", code, separator &
                                 code)
            Next
         End If
         Return result
      End Function

      ' Initialize and run the custom config wizard from the Property Builder toolbutton.
      Friend Shared Sub InvokeCustomCongfigWizard(ByVal cbf As Designer.Cdf.ComponentDefinition, _
                                                  Optional ByVal recordControlName As String = "", _
                                                  Optional ByVal controlName As String = "", _
                                                  Optional ByVal customFile As String = "", _
                                                  Optional ByVal groupName As String = "", _
                                                  Optional ByVal idmap As Hashtable = Nothing, _
                                                  Optional ByVal editor As PageBuilder.HTMLEditor = Nothing, _
                                                  Optional ByVal insideControl As String = "", _
                                                  Optional ByVal insideItemTemplate As Boolean = False)
         ' The selected node decides where the code lives: code nodes use the current source page,
         ' page and control nodes look for a non-empty code file, and any other node depends only
         ' on whether the application is compiled.
         Dim currentNode As DesignerTreeNode = CType(MainForm.Instance.objTreeView.CurrentSelectedNode, DesignerTreeNode)
         Dim htmlFilePath As String = currentNode.LayoutFile
         Dim isCodePage As Boolean
         Dim safeClassPath As String
         Select Case currentNode.NodeType
            Case DesignerTreeNode.TreeNodeType.CSharpClass, DesignerTreeNode.TreeNodeType.CSharpCodeBehind, _
               DesignerTreeNode.TreeNodeType.VisualBasicClass, DesignerTreeNode.TreeNodeType.VisualBasicCodeBehind
               MainForm.Instance.objPagePropertiesTabControl.RefreshWorkingAreaContent(False)
               Dim SourcePage As PagePropertiesSourcePage = TabInterface.GetCurrentSourcePage()
               If IsNothing(SourcePage) Then
                  isCodePage = False
               Else
                  isCodePage = True
               End If
               If isCodePage Then
                  safeClassPath = SourcePage.SourceFilepath
               Else
                  safeClassPath = ""
               End If
            ' A page counts as having code only if its code file exists and holds more than
            ' whitespace; otherwise safeClassPath is "".
            Case DesignerTreeNode.TreeNodeType.Ascx, DesignerTreeNode.TreeNodeType.Aspx
               Dim codePath As String = ""

               codePath = TabInterface.getCodePathForPageTabPage(CStr(currentNode.Tag))
               If IO.File.Exists(codePath) AndAlso Designer.CommonUtils.ReadTextFile(codePath).Trim() <> "" Then
                  isCodePage = True
               Else
                  isCodePage = False
               End If
               If isCodePage Then
                  safeClassPath = codePath
               Else
                  safeClassPath = ""
               End If
            Case Else

               ' For other node types safeClassPath is never assigned, so it is passed on as
               ' Nothing.
               If Designer.ApplicationFunctions.ApplicationIsCompiled() Then
                  isCodePage = True
               Else
                  isCodePage = False
               End If
         End Select
         ' Without code the user is offered a build, and the message depends on whether the
         ' application has been compiled before.
         If isCodePage Then
            ShowCustomConfigWizard(cbf, htmlFilePath, safeClassPath, recordControlName, controlName, _
                                   customFile, groupName, idmap, editor, insideControl, insideItemTemplate)
         Else
            Dim mbCaption As String, mbMessage As String
            If Designer.ApplicationFunctions.ApplicationIsCompiled() Then
               mbMessage = "The Configuration Wizard cannot be run from this page"
               mbMessage &= " until the application is rebuilt.  Build it now?"
               mbCaption = "Current Page Not Yet Built"
            Else
               mbMessage = "The Configuration Wizard cannot be run "
               mbMessage &= "until the application is built.  Build it now?"
               mbCaption = "Application Not Yet Built"
            End If
            Dim result As DialogResult = MessageBox.Show(mbMessage, mbCaption, MessageBoxButtons.YesNo, MessageBoxIcon.Question)
            If result = DialogResult.Yes Then
               Dim resA As Object
               Dim autoResetEvent As System.Threading.AutoResetEvent = New System.Threading.AutoResetEvent(False)
               ' The wizard opens only if the build reports True; answering No or a failed build
               ' ends here without a dialog.
               resA = BuildMenuHandler.BuildApplication(True, False, False, False, Nothing, False, MainForm.Instance, Nothing, autoResetEvent, False, True, False)
               If CBool(resA) Then
                  ShowCustomConfigWizard(cbf, htmlFilePath, safeClassPath, recordControlName, controlName, _
                                         customFile, groupName, idmap, editor, insideControl, insideItemTemplate)
               End If
            End If
         End If
      End Sub
      Friend Shared Sub ShowCustomConfigWizard(ByVal cbf As Designer.Cdf.ComponentDefinition, ByVal HtmlFilePath As String, ByVal safeClassPath As String, _
           Optional ByVal recordControlName As String = "", Optional ByVal controlName As String = "", _
            Optional ByVal customFile As String = "", Optional ByVal groupName As String = "", _
            Optional ByVal idmap As Hashtable = Nothing, Optional ByVal editor As PageBuilder.HTMLEditor = Nothing, _
            Optional ByVal insideControl As String = "", Optional ByVal insideItemTemplate As Boolean = False)

         ' Constructing the dialog sets Instance to it, so the Instance references below act on
         ' this same DesignerUI.
         Dim DesignerUI As New CustomConfigWizardDialog
         DesignerUI._currentWizard.CBF = cbf
         DesignerUI.Text = DesignerUI.Text & " - " & groupName
         ' Without a component definition, one is loaded from an XML file next to the layout file
         ' with the same base name, so "Pages\Order.aspx" looks for "Pages\Order.xml". If none
         ' exists, ComponentDefinition stays Nothing.
         If CType(cbf, Object) IsNot Nothing Then
            DesignerUI.ComponentDefinition = cbf
         Else
            Dim FileName As String = IO.Path.GetFileNameWithoutExtension(HtmlFilePath)
            Dim DirectoryName As String = IO.Path.GetDirectoryName(HtmlFilePath)
            If IO.File.Exists(DirectoryName & "\" & FileName & ".xml") Then
               DesignerUI.ComponentDefinition = New Designer.Cdf.ComponentDefinition(DirectoryName & "\" & FileName & ".xml")
            End If
         End If
         DesignerUI.SafeClassPath = safeClassPath
         If customFile <> "" Then
            ' A relative custom file path resolves against the designer path; a missing file shows
            ' a message, disposes the dialog and returns without showing it.
            Dim FullFile As String = BaseClasses.Utils.FileUtils.GetFullPathFromRelativePath(Designer.SharedUtils.GetDesignerPath("", ""), customFile)
            DesignerUI.CustomConfigFile = FullFile
            Dim fi As System.IO.FileInfo = New System.IO.FileInfo(FullFile)
            If Not fi.Exists Then
               MsgBox("The Code Customization file " & FullFile & " could not be found", MsgBoxStyle.OkOnly, "Cannot apply Code Customization")
               DesignerUI.Dispose()
               Exit Sub
            Else
               DesignerUI.CustomConfig = New Designer.CodeCustomization(fi, idmap, groupName, insideControl, insideItemTemplate)
               DesignerUI.CustomConfig.FinishDescription = "The code wlll be placed in the file."
               ' When the component definition has a compositor named after the group, its
               ' substitution bindings go to the customization and, if the wizard already has a
               ' parameter substitution step, to that step too.
               If DesignerUI.ComponentDefinition IsNot Nothing AndAlso DesignerUI.ComponentDefinition.IsCompositorExisting(groupName) Then
                  Dim group As Designer.Cdf.ComponentAttributeGroup = DesignerUI.ComponentDefinition.GetCompositor(groupName, False)
                  Dim bindings As Hashtable = Designer.Cdf.SubstitutionBinding.GetSubstitutionBindings(group)
                  If Not IsNothing(bindings) Then
                     CustomConfigWizardDialog.Instance.CustomConfig.UserBindings = bindings
                     DesignerUI.CustomConfig.SelectedFiles2 = Designer.Cdf.SubstitutionBinding.GetSubstitutionFileBindings(group)

                     If Not CustomConfigWizardDialog.Instance.CurrentWizard._parameterSubstitutionStep Is Nothing Then
                        'Implicitly invoke the Refresh substitution bindings button click in the Sub-step panel 
                        CustomConfigWizardDialog.Instance.CurrentWizard._parameterSubstitutionStep.SubstitutionBindings = bindings
                     End If
                  End If
               End If
            End If
         End If

         ' Both branches show the dialog modally; the only difference is that a missing layout
         ' file leaves HtmlFilePath as Nothing.
         If Not HtmlFilePath Is Nothing AndAlso IO.File.Exists(HtmlFilePath) Then
            DesignerUI.HtmlFilePath = HtmlFilePath
            DesignerUI.RecordControlName = recordControlName
            DesignerUI.ControlName = controlName
            DesignerUI.ShowDialog()
         Else
            DesignerUI.HtmlFilePath = Nothing
            DesignerUI.RecordControlName = recordControlName
            DesignerUI.ControlName = controlName
            DesignerUI.ShowDialog()
         End If
         ' ShowDialog returns only after the dialog closes, so disposing here releases it once the
         ' user is done.
         DesignerUI.Dispose()
      End Sub

      Private Sub CustomConfigWizardDialog_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.VisibleChanged

         If Not Me.Visible Then
            Exit Sub
         End If
         ' Runs each time the dialog becomes visible. When the shared SkipFirstStep flag is set it
         ' jumps straight to the finish step, and any error from the jump is ignored so the dialog
         ' still opens at its current step.
         If Not IsNothing(_currentWizard) AndAlso CustomConfigWizard.SkipFirstStep Then
            Try
               _currentWizard.JumpToStep(CType(_currentWizard._finishStep, TSWizards.BaseStep))
            Catch ex As Exception

            End Try
         End If
      End Sub

      Private Sub Dialog_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
         ' Only a bare F1 triggers help; Shift, Ctrl or Alt combinations pass through.
         If e.KeyData = Keys.F1 AndAlso Not e.Shift AndAlso Not e.Control AndAlso Not e.Alt Then
            _currentWizard.helpButton.PerformClick()
         End If
      End Sub

#Region "Class Variables"

      Private _currentWizard As CustomConfigWizard

      ''' <summary>
      ''' Shared across all dialogs, so the last one constructed replaces any earlier reference.
      ''' </summary>
      Private Shared _instance As CustomConfigWizardDialog

      Private _insideControl As String = ""
      Private _insideItemTemplate As Boolean

      Private _CustomConfigfile As String
      Private _CustomConfig As Designer.CodeCustomization

      Private _componentDefinition As Designer.Cdf.ComponentDefinition
      Private _currentNodeAtInvocation As DesignerTreeNode

      Private _safeClassPath As String
      Private _htmlFilePath As String
      Private _recordControlName As String = ""
      Private _controlName As String = ""
      Private _treeNodeToSelect As DesignerTreeNode

#End Region


   End Class
End Namespace
