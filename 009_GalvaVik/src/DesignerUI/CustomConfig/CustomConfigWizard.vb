' Runs a two-step wizard, a configuration step and then a finish step, that applies a code
' customization to the page being designed. On Finish it validates the step and checks the
' third-party control license. It may link the chosen database table. It then edits a clone of the
' current component definition, builds HTML declaration and insert blocks, and records
' substitution variables. Next it replaces ${Name} tokens in every customization fragment, inserts
' the results into the page layout and code-behind, copies DLLs and adds styles. The clone
' replaces the state manager's definition only when all insertions succeed. The steps share the
' substitution bindings of the configuration step and the singleton dialog instance, and
' substitution must run before any insertion, because insertion reads each fragment's UpdatedCode.
Option Explicit On

#Region "Imports statements"
Imports GalvaVik.Designer.Cdf
Imports GalvaVik.Designer

Imports System.Collections
Imports System.ComponentModel
Imports System.Text
Imports System.IO
Imports System.Windows.Forms
Imports System.Drawing

Imports GalvaVik.DesignerUI.PageBuilder
Imports GalvaVik.DesignerUI.Main
Imports GalvaVik.Designer.SchemaManagement

Imports BaseClasses.Utils
#End Region

Namespace DesignerUI.CustomConfig

''' <summary>
''' Wizard body hosted by CustomConfigWizardDialog.Instance; it closes that dialog and sets its
''' DialogResult rather than closing itself.
''' </summary>
Friend Class CustomConfigWizard

    ''' <summary>
    ''' Shared, so one value is seen by every wizard instance in the process.
    ''' </summary>
    Private Shared _skipFirstStep As Boolean = False
    Private _CustomConfigStartRowSet As Boolean
    Private _CustomConfigStartRow As Integer

    Friend Shared Property SkipFirstStep() As Boolean
        Get
            Return _skipFirstStep
        End Get
        Set(ByVal value As Boolean)
            _skipFirstStep = value
        End Set
    End Property

    ''' <summary>
    ''' These names are both the keys passed to AddStep and the values of each step's
    ''' PreviousStep/NextStep links, so a rename must change both uses together.
    ''' </summary>
    Friend Const ParameterSubstitutionStepName As String = "CustomConfigParameterSubstitutionStep"
    Friend Const FinishStepName As String = "CustomConfigFinishStep"

    Friend _parameterSubstitutionStep As CustomConfigParameterSubstitutionStep
    Friend _finishStep As CustomConfigFinishStep

    ''' <summary>
    ''' Text markers for locating classes in generated VB code; the CRC and CTC variants expand to
    ''' "Public Class CustomRecordControl" and "Public Class CustomTableControl".
    ''' </summary>
    Friend Const DAC_CLASS_START_SENTINEL_VB As String = "Public Class"
    ''' <summary>
    ''' The leading CRLF makes this match only a class declaration that begins a new line, not
    ''' "Public Class" found in the middle of a line.
    ''' </summary>
    Friend Const CLASS_START_SENTINEL_VB As String = vbCrLf & DAC_CLASS_START_SENTINEL_VB
    Friend Const CLASS_END_SENTINEL_VB As String = "End Class"
    Friend Const CRC_CLASS_START_SENTINEL_VB As String = DAC_CLASS_START_SENTINEL_VB & " " & "CustomRecordControl"
    Friend Const CTC_CLASS_START_SENTINEL_VB As String = DAC_CLASS_START_SENTINEL_VB & " " & "CustomTableControl"

    Friend Const OPEN_CURLY_BRACKET As String = "{"
    Friend Const CLOSE_CURLY_BRACKET As String = "}"

    ''' <summary>
    ''' C# counterparts of the VB markers, in lower case because C# keywords are lower case.
    ''' </summary>
    Friend Const DAC_CLASS_START_SENTINEL_CS As String = "public class"
    Friend Const CLASS_START_SENTINEL_CS As String = vbCrLf & DAC_CLASS_START_SENTINEL_CS
    ''' <summary>
    ''' Expands to "} // End class", so a matching file must mark its class end with that exact
    ''' comment, not just a bare brace.
    ''' </summary>
    Friend Const CLASS_END_SENTINEL_CS As String = CLOSE_CURLY_BRACKET & " // End class"
    Friend Const CRC_CLASS_START_SENTINEL_CS As String = DAC_CLASS_START_SENTINEL_CS & " " & "CustomRecordControl"
    Friend Const CTC_CLASS_START_SENTINEL_CS As String = DAC_CLASS_START_SENTINEL_CS & " " & "CustomTableControl"

    Friend Const PUBLIC_CONST As String = "public"
    Friend Const CONSTRUCTOR_PAGE_CLASS_START_SENTINEL_CS As String = "public "
    Friend Const OPEN_CLOSE_PAREN As String = "()"
    Friend Const FOUR_SPACES As String = "    "
    ''' <summary>
    ''' Expands to "public CustomTableControl()", CRLF, eight spaces, "{", CRLF: the constructor
    ''' header plus opening brace after which constructor code can be placed.
    ''' </summary>
    Friend Const CONSTRUCTOR_CTC_CLASS_START_SENTINEL_CS As String = "public CustomTableControl()" & vbCrLf & "        " & OPEN_CURLY_BRACKET & vbCrLf
    Friend Const CONSTRUCTOR_CRC_CLASS_START_SENTINEL_CS As String = "public CustomRecordControl()" & vbCrLf & "        " & OPEN_CURLY_BRACKET & vbCrLf

#Region "Types"
    <Reflection.Obfuscation(Exclude:=True, ApplyToMembers:=True)> _
    Friend Enum CSharpConstructorType
        [Page]
        [TableControl]
        [RecordControl]
    End Enum

#End Region

#Region "Constants"

    Friend Const SAFE_CONST As String = "safe"
    Friend Const ASCX_CONST As String = "ascx"
    Friend Const ASPX_CONST As String = "aspx"
    Friend Const PAGES_NODE_TEXT As String = "Pages"
    Friend Const DAL_NODE_TEXT As String = "Data Access Layer"
    Friend Const BL_NODE_TEXT As String = "Bussiness Layer"
    Friend Const SIGN_IN_CONTROL_CLASS_NAME As String = "SignIn_Control"
    ''' <summary>
    ''' Evaluates to "SignIn_Control.ascx"; the base page file root is just the class name, with no
    ''' extension.
    ''' </summary>
    Friend Const SIGN_IN_CONTROL_FILENAME_ROOT As String = SIGN_IN_CONTROL_CLASS_NAME & "." & ASCX_CONST
    Friend Const BASE_PAGE_CLASS_NAME As String = "BaseApplicationPage"
    Friend Const BASE_PAGE_FILENAME_ROOT As String = BASE_PAGE_CLASS_NAME

#End Region

#Region "Private Instance Member Variables"

    ''' <summary>
    ''' Working copy of the component definition. OnFinishClicked sets it to a clone of the state
    ''' manager's CDF and writes a clone back only after every insertion succeeds, so a failed or
    ''' cancelled run leaves the live definition as it was.
    ''' </summary>
    Private _cbf As ComponentDefinition

    Friend Property CBF() As ComponentDefinition
        Get
            Return _cbf
        End Get
        Set(ByVal value As ComponentDefinition)
            _cbf = value
        End Set
    End Property

    ''' <summary>
    ''' UpdateThirdPartyHtmlandCBF replaces this text when a customization has Declare blocks, and
    ''' InsertHTMLDeclare appends to it. On Finish the replacement happens first, so layout
    ''' declarations end up after the third-party ones.
    ''' </summary>
    Private _declarationHTMLCodeBlock As String = ""
    Private _insertHTMLCodeBlock As String = ""

    Friend ReadOnly Property DecHTMLCodeBlock() As String
        Get
            Return _declarationHTMLCodeBlock
        End Get
    End Property

    Friend ReadOnly Property InsertHTMLCodeBlock() As String
        Get
            Return _insertHTMLCodeBlock
        End Get
    End Property

#End Region

    Friend WithEvents helpButton As Button

    ''' <summary>
    ''' Exposes the base wizard's BreadCrumbs table to callers outside the class.
    ''' </summary>
    Friend ReadOnly Property Crumbs() As Hashtable
        Get
            Return BreadCrumbs
        End Get
    End Property

    ''' <summary>
    ''' Steps are not built here. They are built when the base class raises LoadSteps, which is
    ''' handled by OnLoadSteps.
    ''' </summary>
    Friend Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

        AddHandler LoadSteps, AddressOf OnLoadSteps
        ' Adding the ampersand makes F the keyboard mnemonic; the text is changed only when it is
        ' exactly "Finish", so other custom text is kept.
        If finish.Text = "Finish" Then
            finish.Text = "&Finish"
        End If

        ' The video button is hidden at construction, so it never shows in this wizard.
        HideVideoButton()

    End Sub

    ''' <summary>
    ''' Hides the video button and shifts each button into the slot of its neighbour so no gap is
    ''' left: help takes video's place, cancel help's, finish cancel's, next finish's, and back
    ''' next's.
    ''' </summary>
    Private Sub HideVideoButton()
        video.Visible = False
        ' All original locations are captured before any move, because each assignment must use a
        ' neighbour's old position, not one that has already moved.
        Dim start As Point = video.Location
        Dim helpLocation As Point = help.Location
        Dim cancelLocation As Point = cancel.Location
        Dim finishLocation As Point = finish.Location
        Dim nextLocation As Point = [next].Location
        Dim backLocation As Point = back.Location

        help.Location = video.Location
        cancel.Location = helpLocation
        finish.Location = cancelLocation
        [next].Location = finishLocation
        back.Location = nextLocation
    End Sub

    ''' <summary>
    ''' Loads the step icons, wires Enter to Next and Escape to Cancel on the host dialog, and
    ''' builds the two steps linked Configure to Finish. Empty PreviousStep/NextStep strings mark
    ''' the ends of the chain.
    ''' </summary>
    Friend Sub OnLoadSteps(ByVal sender As Object, ByVal e As EventArgs)
        Dim themeImage As Image = MainForm.LoadImageResource("ThemeSelection.gif")
        Dim disabledThemeImage As Image = MainForm.LoadImageResource("ThemeSelectionDisabled.gif")
        Dim okImage As Image = MainForm.LoadImageResource("text_ok.png")
        Dim disabledOkImage As Image = MainForm.LoadImageResource("text_okDisabled.jpg")
        Dim configureImage As Image = MainForm.LoadImageResource("text_code_colored.png")
        Dim disabledConfigureImage As Image = MainForm.LoadImageResource("text_code_coloredDisabled.jpg")

        Dim finishImage As Image = MainForm.LoadImageResource("FinishStep.gif")
        Dim disabledFinishImage As Image = MainForm.LoadImageResource("FinishStepDisabled.gif")

        CustomConfigWizardDialog.Instance.AcceptButton = [next]
        CustomConfigWizardDialog.Instance.CancelButton = cancel

        ' Assigning the WithEvents field is what connects help_Click, which has a Handles clause
        ' on helpButton, to the wizard's help button.
        helpButton = help
        FirstStepName = CustomConfigWizard.ParameterSubstitutionStepName
        ' The Nothing checks keep a second LoadSteps event from creating and adding the steps
        ' twice.
        If _parameterSubstitutionStep Is Nothing Then
            _parameterSubstitutionStep = New CustomConfigParameterSubstitutionStep
            _parameterSubstitutionStep.PreviousStep = ""
            _parameterSubstitutionStep.NextStep = CustomConfigWizard.FinishStepName
            AddStep(CustomConfigWizard.ParameterSubstitutionStepName, _parameterSubstitutionStep, configureImage, disabledConfigureImage, "Configure", True)
        End If


        If _finishStep Is Nothing Then
            _finishStep = New CustomConfigFinishStep
            _finishStep.PreviousStep = CustomConfigWizard.ParameterSubstitutionStepName
            _finishStep.NextStep = ""
            AddStep(CustomConfigWizard.FinishStepName, _finishStep, finishImage, disabledFinishImage, "Finish", False)
        End If
    End Sub

    ''' <summary>
    ''' Saves the dialog bounds before closing and reports Cancel to whoever showed the dialog.
    ''' </summary>
    Protected Overrides Sub OnCancelClicked(ByVal e As EventArgs)

        SaveSizeAndLocation()
        CustomConfigWizardDialog.Instance.DialogResult = DialogResult.Cancel
        CustomConfigWizardDialog.Instance.Close()
    End Sub

    ''' <summary>
    ''' Collects the CSS of every style in one buffer, choosing the right-to-left or left-to-right
    ''' form from the application theme, and writes it to the style sheet in one call.
    ''' </summary>
    Private Function AddStyles(ByVal ccInstance As CodeCustomization) As Boolean
        Dim result As Boolean = True

        Dim buff As String = ""

        Dim style As Style
        For Each style In ccInstance.Styles
            ' determine if the application theme directory is right to left and if so handle it accordingly
            If SharedUtils.IsAppThemeRightToLeft(SharedUtils.GetApplicationDirectory, Nothing) Then
                buff &= style.GetRigthToLeftStyle
            Else
                buff &= style.GetLeftToRightStyle
            End If

            ' The check is on the whole buffer, so once any style has added text, each later pass
            ' appends a CRLF even if its own style added nothing.
            If buff <> "" Then
                buff = buff & vbCrLf
            End If
        Next

        ' With no style text the style sheet is not touched, and the result is True.
        If buff <> "" Then
            result = ApplicationFunctions.AddStyleToStyleSheet(buff)
        Else
            result = True
        End If

        Return result
    End Function


    ''' <summary>
    ''' Copy DLLs and update project references if any.
    ''' </summary>
    Private Function AddandCopySelectedFiles(ByVal ccInstance As CodeCustomization) As Boolean
        ' Handles only the selected files whose extension is dll, in any case. Each is copied to
        ' bin. For a WebSite project it is also added to the project file, the rsp file and the
        ' main project's build references.
        Dim files As Hashtable = ccInstance.SelectedFiles2
        Dim curFile As FileInfo
        Dim retVal As Boolean = True
        Dim filesCopied As Integer = 0

        Dim transEnum As IDictionaryEnumerator = files.GetEnumerator()
        While transEnum.MoveNext()
            curFile = CType(transEnum.Value, FileInfo)

            Dim extension As String
            ' Extension includes the dot, so ".DLL" becomes "DLL" before the upper-case
            ' comparison; "x.dll.config" has extension ".config" and is skipped.
            extension = curFile.Extension.TrimStart("."c)
            If StringUtils.InvariantUCase(extension).Equals("DLL") Then
                Dim projectType As SharedUtils.ApplicationProjectType
                projectType = AppInfoSettings.Current.GetAppType()

                ' VB's And does not short-circuit, so every copy and project update still runs
                ' after an earlier one failed, and retVal ends False if any of them failed.
                retVal = retVal And ccInstance.CopySelectedFileToBin(curFile.FullName)

                If projectType = SharedUtils.ApplicationProjectType.WebSite Then
                    retVal = retVal And ccInstance.AddToProjectFileAndSave(curFile.Name, ccInstance.GetBinDirectory() & curFile.Name, False)
                    retVal = retVal And ccInstance.AddToRspFile(curFile.Name)

                    Dim mainProject As VS2005ProjectFile = VS2005SolutionFile.Instance("").MainProject

                    Dim customDLLPath As String = SharedUtils.GetApplicationDirectory() & "\bin\" & Path.GetFileName(curFile.FullName)

                    ' The reference is added and the project saved only when the copied DLL really
                    ' exists at the application's bin path.
                    If System.IO.File.Exists(customDLLPath) Then
                        mainProject.AddBuildReference(customDLLPath, mainProject.AssemblyName, Nothing, False)
                        mainProject.Save(True, False)
                    End If

                End If
            End If
        End While

        Return retVal
    End Function

    ''' <summary>
    ''' Resolves the theme for the Large device size, loads the customization's panel template and
    ''' sends it through UpdateThirdPartyHtmlandCBF with HTML processing on. Any exception becomes
    ''' False, which makes OnFinishClicked stop with the dialog still open.
    ''' </summary>
    Private Function AddHtmlForThirdPartyControl() As Boolean
        Try
            Dim grp As String = CustomConfigWizardDialog.Instance.CustomConfig.GroupName
            Dim myFlname As String = CustomConfigWizardDialog.Instance.CustomConfig.FilePath

            Dim theme As String
            theme = CStr(AppInfoSettings.Current.GetOptionValue("Theme", Nothing, Cdf.Constants.DeviceSizeEnum.Large))

            Dim theTemplate As PanelTemplate = PanelTemplateManager.InstantiatePanel(myFlname, theme)

            UpdateThirdPartyHtmlandCBF(theTemplate, Me.CBF, False, _parameterSubstitutionStep.SubstitutionBindings, CustomConfigWizardDialog.Instance.CurrentWizard._parameterSubstitutionStep.GetResourceList())

        Catch ex As Exception

            Return False
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Reads a customization XML file next to the panel template and builds the CodeBlock text for
    ''' its HTML fragments. It gives each UniqueId substitution a fresh control ID, and, when HTML
    ''' is not ignored, merges its binding compositors into cbf. Results go to the declaration and
    ''' insert HTML fields.
    ''' </summary>
    Friend Sub UpdateThirdPartyHtmlandCBF(
                ByVal pt As PanelTemplate,
                ByVal cbf As ComponentDefinition,
                Optional ByVal ignoreHtmlCode As Boolean = True,
                Optional ByVal substitutionBindings As Hashtable = Nothing,
                Optional ByVal resourceList As SortedList = Nothing
            )

        Dim cc As CodeCustomization
        Dim flname As String
        Dim fi As FileInfo

        Try
            'Transfer a panel to CBF
            fi = New FileInfo(pt.FilePath)
            ' Only .xml templates carry customizations; any other extension, or a failure reading
            ' the path, ends the method without changing anything.
            If fi.Extension <> ".xml" Then
                Return
            End If
        Catch ex As Exception
            Return
        End Try

        cc = New CodeCustomization(fi)

        If IsNothing(cc.Customizations) Then Return

        Dim myGroup As String = cc.ControlName
        If IsNothing(myGroup) Then
            myGroup = NamingPolicy.GetCustomDefaultName(fi)
            cc.ControlName = myGroup
        End If

        ' The method needs the design page's block editor for its name dictionary, so it does
        ' nothing while no editor exists.
        If MainForm.Instance Is Nothing Then Return
        If MainForm.Instance.CurrentDesignAndPreviewPage.blockEditor Is Nothing Then Return


        ' Works on a clone so the names reserved here are seen by later lookups in this call but
        ' never added to the editor's own dictionary.
        Dim MasterDict As Hashtable = CType(MainForm.Instance.CurrentDesignAndPreviewPage.blockEditor.MasterDict.Clone(), Hashtable)

        Dim oldIDmap As New Hashtable
        Dim idmap As New Hashtable

        ' For each UniqueId substitution, oldIDmap maps the default name (or the parameter name
        ' when the default is empty) to a newly reserved unique name, and idmap holds each unique
        ' name as both key and value.
        For Each cd As CodeSubstitution In cc.Substitutions
            If cd.TypeParam = "UniqueId" Then
                Dim idname As String = cd.NameParam
                Dim iddefault As String = cd.DefaultValue
                If iddefault Is Nothing OrElse iddefault = "" Then
                    iddefault = idname
                End If

                Dim uniqueId As String = PageBuilder.PageUtils.GetUniqueCustomName(1, iddefault, MasterDict, "")
                PageBuilder.PageUtils.AddToCustomNames(uniqueId, MasterDict)

                ' A repeated default name gets a warning and keeps its first mapping, though a new
                ' unique name has already been reserved in MasterDict for it.
                If oldIDmap.Contains(iddefault) Then
                    MsgBox(iddefault & " is a duplicate substitution in the code, which is not allowed.")
                Else
                    oldIDmap.Add(iddefault, uniqueId)
                    If Not idmap.Contains(uniqueId) Then
                        idmap.Add(uniqueId, uniqueId)
                    End If
                End If

            End If
        Next

        flname = FileUtils.GetRelativePathFromFullPath(SharedUtils.GetDesignerPath("", ""), pt.FilePath)
        Dim gr As String = Nothing
        Dim declareBlocks As New ArrayList
        Dim insertBlocks As New ArrayList
        Dim containInsert As Boolean = False
        Dim codes As ArrayList = cc.HTML

        If Not ignoreHtmlCode Then
            Dim codeFrag As CodeFragment
            For Each codeFrag In cc.Bindings

                ' Bindings are first rewritten with the new IDs, then have their ${...} tokens
                ' replaced in bindings mode, so resource values stay raw rather than becoming code
                ' expressions.
                codeFrag.ContentParam = CommonUtils.ReplaceStringsFromHashtable(codeFrag.ContentParam, oldIDmap, True)
            Next

            PerformVariableSubstitutions(substitutionBindings, cc.Bindings, resourceList, True)

            For Each codeFrag In cc.Bindings
                Dim cbf2 As ComponentDefinition
                Dim cbfCode As ComponentDefinition
                cbf2 = New ComponentDefinition
                ' Each binding's updated code is parsed as component definition XML; any
                ' compositor in cbf with the same Name is removed before the new one is added, so
                ' a re-run replaces entries rather than duplicating them.
                cbfCode = ComponentDefinition.GetCompDefFromXMLStr(codeFrag.UpdatedCode)
                Dim compositors() As ComponentAttributeGroup = cbfCode.GetCompositors("")
                Dim comp As ComponentAttributeGroup
                For Each comp In compositors
                    Dim name As String = comp.GetAttribute("Name", Nothing)
                    If cbf.IsCompositorExisting(name) Then
                        cbf.RemoveCompositor(name, False)
                    End If
                    cbf.AddCompositor(name, comp)
                Next
            Next

        End If

        Dim panelProps As PanelProperties = New PanelProperties(MasterDict)


        Dim myID As String = myGroup

        ' myID starts as the group name and feeds each lookup, and every result is reserved in
        ' MasterDict, so each HTML fragment gets an ID not already in the dictionary.
        For Each ccCode As CodeFragment In codes
            myID = PageBuilder.PageUtils.GetUniqueCustomName(1, myID, MasterDict, "")
            PageBuilder.PageUtils.AddToCustomNames(myID, MasterDict)

            ' The first block gets a Nothing group, and every later block reuses the group the
            ' first one produced, so all blocks from one customization share a group.
            Dim cb As CodeBlock = New CodeBlock(myID, gr, flname, oldIDmap, True)
            gr = cb.Group
            ' With ignoreHtmlCode the fragment is emptied, so the panel is built from no fragment
            ' content; otherwise its old IDs are replaced with the new unique ones.
            If ignoreHtmlCode Then
                ccCode.UpdatedCode = ""
            Else
                ccCode.UpdatedCode = CommonUtils.ReplaceStringsFromHashtable(ccCode.ContentParam, oldIDmap, True)
            End If
            ' The fragment is placed in the template only long enough to render it through
            ' PanelBuilder with the unique IDs. It is cleared afterwards so the template does not
            ' carry it into the next iteration.
            pt.Content = ccCode.UpdatedCode

            panelProps.PanelTemplateObj = pt
            ' Build the panel in memory so that we can extract the bound controls
            ' from it...
            Dim rpb As PanelBuilder = New PanelBuilder(panelProps, cbf)
            ccCode.UpdatedCode = rpb.GetHTML(idmap, panelProps.PanelTemplateObj.DeviceSize)
            pt.Content = Nothing

            cb.Content = ccCode.UpdatedCode

            ' Declare blocks are hidden and Insert blocks visible; a fragment of any other type is
            ' reported and left out of both lists.
            Select Case ccCode.TypeParam
                Case "Declare"
                    cb.IsVisible = False
                    declareBlocks.Add(cb)
                Case "Insert"
                    containInsert = True
                    cb.IsVisible = True
                    insertBlocks.Add(cb)
                Case Else
                    MsgBox(ccCode.TypeParam & ": unknown html type")
            End Select

        Next
        ' Each block is followed by CRLF. The field is replaced only when there is at least one
        ' block, so an empty list leaves the earlier text in place.
        If declareBlocks.Count > 0 Then
            Dim decsb As New StringBuilder
            Dim bld As CodeBlock
            For Each bld In declareBlocks
                decsb.Append(bld.ToString & vbCrLf)
            Next
            _declarationHTMLCodeBlock = decsb.ToString()

        End If

        If insertBlocks.Count > 0 Then
            Dim insertsb As New StringBuilder
            Dim bld As CodeBlock
            For Each bld In insertBlocks
                insertsb.Append(bld.ToString & vbCrLf)
            Next
            _insertHTMLCodeBlock = insertsb.ToString()

        End If
    End Sub

    ''' <summary>
    ''' Saves the current cursor and shows the wait cursor; EndEdit restores it, and OnFinishClicked
    ''' calls EndEdit in Finally so every exit path restores it.
    ''' </summary>
    Friend Sub BeginEdit()
        _currentCursor = Me.Cursor
        Me.Cursor = Cursors.WaitCursor
    End Sub

    Friend Sub EndEdit()
        Me.Cursor = _currentCursor
    End Sub

    ''' <summary>
    ''' Order matters. A step that fails validation keeps the dialog open. Exceptions after that
    ''' show a message, and the dialog also stays open.
    ''' </summary>
    Protected Overrides Sub OnFinishClicked(ByVal e As EventArgs)
        Try
            BeginEdit()

            Dim mf As MainForm = MainForm.Instance

            ' A failed step validation sets Cancel and ends Finish with nothing changed.
            Dim currentStep As TSWizards.BaseStep = GetCurrentStep()

            Dim args As New CancelEventArgs
            currentStep.OnValidateStep(args)

            If args.Cancel Then
                Return
            End If

            ' Check if third party control feature is enabled by the user
            If Not GalvaVik.Designer.LicenseFeatures.IsFeatureEnabled(GalvaVik.Designer.LicenseFeatures.Features.ThirdPartyControls) Then

                Tools.LicenseManager.ShowFeatureMessage(GalvaVik.Designer.LicenseFeatures.GetFeatureString(GalvaVik.Designer.LicenseFeatures.Features.ThirdPartyControls))
                CustomConfigWizardDialog.Instance.DialogResult = DialogResult.Cancel
                CustomConfigWizardDialog.Instance.Close()
                Return
            End If


            ' Table linking runs only when the configuration step needs a linked table and the
            ' table chosen in its combo is not linked yet. A failed link returns with the dialog
            ' open.
            If _parameterSubstitutionStep.CheckIfTableIsLinked AndAlso
               _parameterSubstitutionStep.DatabaseTableFieldGroup1.tblDBGroup.IsSelectedTableLinked = False Then
                Dim selectedTable As RichListItem = CType(_parameterSubstitutionStep.DatabaseTableFieldGroup1.tblDBGroup.cmbTable.SelectedItem, RichListItem)

                ' Link the new server
                If _parameterSubstitutionStep.DatabaseTableFieldGroup1.tblDBGroup.LinkNewServer(True) = False Then
                    Return
                End If
                ' Errors while marking the newly linked table in use are ignored, so Finish goes
                ' on to refresh the tree.
                Try
                    Dim schemaMgr As SchemaManagement.SchemaManager = SchemaManagement.Common.SchemaMgr
                    Dim xml As GalvaVik.Designer.SchemaManagement.XmlTableDefinition = schemaMgr.GetCurrentlyLinkedTableDefinition(selectedTable.Value)
                    GalvaVik.Designer.SchemaManagement.XmlTableDefinition.SetInUse(xml, Nothing, "", True)
                Catch ex As Exception
                End Try

                ' Refreshes the database node and then the data access and business layer nodes,
                ' when found, so the tree shows the newly linked table.
                mf.objTreeView.RefreshDatabaseNode(True, True)
                Dim dalNode As DesignerTreeNode = DesignerUI.Main.MainForm.Instance.objTreeView.FindNodeByNodePath(DAL_NODE_TEXT)
                If dalNode IsNot Nothing Then
                    mf.objTreeView.RefreshNode(dalNode)
                End If

                Dim blLayer As DesignerTreeNode = DesignerUI.Main.MainForm.Instance.objTreeView.FindNodeByNodePath("Business Layer")
                If blLayer IsNot Nothing Then
                    mf.objTreeView.RefreshNode(blLayer)
                End If
            End If
            ' From here every definition change goes to this clone; the state manager gets it back
            ' only in the success branch below.
            Me.CBF = MainForm.Instance.CurrentStateManager.CDF.Clone()
            'Creates CC attribute to  store in CDF
            If CustomConfigWizardDialog.Instance.CustomConfig.Controls IsNot Nothing _
              AndAlso CustomConfigWizardDialog.Instance.CustomConfig.Controls.Count > 0 Then
                ' Each custom control gets a "CustomControl" compositor named after it. An
                ' existing one is updated, and InsideControl and InsideItemTemplate are removed
                ' when the control no longer sets them, so values from an earlier run do not
                ' linger.
                For Each ctrl As CustomControl In CustomConfigWizardDialog.Instance.CustomConfig.Controls
                    Dim ccAttrGroup As ComponentAttributeGroup
                    If Not Me.CBF.IsCompositorExisting(ctrl.Name) Then

                        ccAttrGroup = New ComponentAttributeGroup(ctrl.Name, "CustomControl")
                        ccAttrGroup.CreateOrUpdateAttribute("ControlClass", ctrl.ControlClass)
                        If Not String.IsNullOrEmpty(ctrl.InsideControl) Then
                            ccAttrGroup.CreateOrUpdateAttribute("InsideControl", ctrl.InsideControl)
                        End If
                        If ctrl.InsideItemTemplate Then
                            ' True.ToString() and Boolean.TrueString both give "True", so new and
                            ' updated compositors store the same text.
                            ccAttrGroup.CreateOrUpdateAttribute("InsideItemTemplate", ctrl.InsideItemTemplate.ToString())
                        End If
                        Me.CBF.AddCompositor(ctrl.Name, ccAttrGroup)
                    Else
                        ccAttrGroup = Me.CBF.GetCompositor(ctrl.Name, False)
                        ccAttrGroup.CreateOrUpdateAttribute("ControlClass", ctrl.ControlClass)
                        If Not String.IsNullOrEmpty(ctrl.InsideControl) Then
                            ccAttrGroup.CreateOrUpdateAttribute("InsideControl", ctrl.InsideControl)
                        Else
                            If ccAttrGroup.IsAttributePresent("InsideControl") Then
                                ccAttrGroup.RemoveAttribute("InsideControl")
                            End If
                        End If
                        If ctrl.InsideItemTemplate Then
                            ccAttrGroup.CreateOrUpdateAttribute("InsideItemTemplate", Boolean.TrueString)
                        Else
                            If ccAttrGroup.IsAttributePresent("InsideItemTemplate") Then
                                ccAttrGroup.RemoveAttribute("InsideItemTemplate")
                            End If
                        End If
                    End If
                Next
            End If

            Dim grp As String = CustomConfigWizardDialog.Instance.CustomConfig.GroupName
            ' HTML blocks and bindings are built before the group's compositor is touched; if that
            ' fails, Finish stops with the dialog open.
            If Not AddHtmlForThirdPartyControl() Then
                Return
            End If

            'Add compositor for this control
            If Not Me.CBF.IsCompositorExisting(grp) Then
                Dim attrGroup As New ComponentAttributeGroup(grp, "ParameterBinding")
                Me.CBF.AddCompositor(grp, attrGroup)
            End If
            'Create substitution variables to store in CDF
            Dim compositor As ComponentAttributeGroup = Me.CBF.GetCompositor(grp, False)
            compositor.SubstitutionVariables = compositor.CreateSubstitutionVariables(_parameterSubstitutionStep.SubstitutionBindings, CustomConfigWizardDialog.Instance.CustomConfig.SelectedFiles2)

            ' Must run before the two insert calls because they read UpdatedCode. Non-bindings
            ' mode turns resource values into GetResourceValue calls or quoted string literals.
            PerformVariableSubstitutions(_parameterSubstitutionStep.SubstitutionBindings, CustomConfigWizardDialog.Instance.CustomConfig.Customizations, CustomConfigWizardDialog.Instance.CurrentWizard._parameterSubstitutionStep.GetResourceList, False)

            Dim success As Boolean = True
            success = InsertCustomConfigsIntoLayout()

            ' And does not short-circuit, so the code-behind insert runs even when the layout
            ' insert failed, though its result can no longer make success True.
            success = success And InsertCustomConfigsIntoSafeCode()

            'add and copy selected files into bin directory. Add references for the dll's if exists
            Dim ccInsta As CodeCustomization = CustomConfigWizardDialog.Instance.CustomConfig
            ' Files are copied before success is checked, so DLLs are copied and referenced even
            ' when an insertion failed and the dialog stays open.
            Dim fileCopied As Boolean = AddandCopySelectedFiles(ccInsta)
            'add styles to style sheets
            If success Then
                AddStyles(ccInsta)

                mf.objPagePropertiesTabControl.IsRefreshing = True
                mf.objPagePropertiesTabControl.IsRefreshing = False

                SaveSizeAndLocation()
                ' Both branches commit the same clone; the first also switches to the design and
                ' preview tab when that tab exists and is not already selected.
                If mf.objMainTabControl IsNot Nothing _
                    AndAlso mf.objMainTabControl.Contains(mf.objMainTabControl.tabPageDesignAndPreview) _
                    AndAlso mf.objMainTabControl.GetSelectedTab() IsNot mf.objMainTabControl.tabPageDesignAndPreview Then
                    mf.CurrentStateManager.CDF = Me.CBF.Clone()
                    mf.objMainTabControl.tabPageDesignAndPreview.Selected = True
                Else
                    mf.CurrentStateManager.CDF = Me.CBF.Clone()
                End If
                CustomConfigWizardDialog.Instance.DialogResult = DialogResult.OK
                CustomConfigWizardDialog.Instance.Close()
            End If
        Catch ex As Exception
            ' Any exception is shown in a message box and the dialog stays open, and the cursor is
            ' restored in Finally.
            MsgBox(ex.Message, MsgBoxStyle.OkOnly, "CodeCustomization Not Inserted")
        Finally
            EndEdit()
        End Try
    End Sub

    ''' <summary>
    ''' Sends each fragment whose class is exactly "Page" (case-sensitive) and whose type is
    ''' HTMLDeclare (any case) to InsertHTMLDeclare as a hidden block. AndAlso skips the remaining
    ''' fragments after the first failure.
    ''' </summary>
    Private Function InsertCustomConfigsIntoLayout() As Boolean
        Dim success As Boolean = True

        Dim cc As CodeCustomization = CustomConfigWizardDialog.Instance.CustomConfig

        Dim codeFrag As CodeFragment
        Dim fragCode As String
        For Each codeFrag In cc.Customizations
            fragCode = codeFrag.UpdatedCode
            Dim mygroup As String = cc.GroupName
            If codeFrag.ClassParam = "Page" Then
                Dim panelCode As String = codeFrag.UpdatedCode
                If StringUtils.InvariantUCase(codeFrag.TypeParam).Equals(StringUtils.InvariantUCase("HTMLDeclare")) Then
                    success = success AndAlso InsertHTMLDeclare(codeFrag, mygroup, cc.FilePath, cc.IDmap, False)
                End If

            End If
        Next

        Return success

    End Function

    ''' <summary>
    ''' Inserts an HTML declaration code fragment into the declaration HTML code block.
    ''' </summary>
    ''' <param name="cf">The code fragment to be inserted into the layout or HTML.</param>
    ''' <remarks>PanelIDmap is a mapping of control supt name to unique control ID</remarks>
    Friend Function InsertHTMLDeclare(ByVal cf As CodeFragment, ByVal mygroup As String, ByVal flname As String, ByVal PanelIDmap As Hashtable, Optional ByVal visible As Boolean = True) As Boolean
        ' Rejects fragments that are not HTMLDeclare (compared in any case), so callers can pass
        ' mixed fragments.
        If Not StringUtils.InvariantUCase(cf.TypeParam).Equals(StringUtils.InvariantUCase("HTMLDeclare")) Then
            Return False
        End If
        ' The new ID is reserved only in a clone of the editor's dictionary, so that reservation
        ' is dropped when this call returns.
        Dim MasterDict As Hashtable = CType(MainForm.Instance.CurrentDesignAndPreviewPage.blockEditor.MasterDict.Clone(), Hashtable)
        Dim idmap As New Hashtable

        Dim myID As String = NamingPolicy.GetCustomDefaultName(flname)
        myID = PageBuilder.PageUtils.GetUniqueCustomName(1, myID, MasterDict, "")
        PageBuilder.PageUtils.AddToCustomNames(myID, MasterDict)

        flname = FileUtils.GetRelativePathFromFullPath(SharedUtils.GetDesignerPath("", ""), flname)
        Dim cb As CodeBlock = New CodeBlock(myID, mygroup, flname, PanelIDmap, visible)
        Dim updatedCode As String = cf.UpdatedCode
        'Update codefragment content
        If updatedCode Is Nothing Or updatedCode = "" Then
            updatedCode = cf.ContentParam
        End If
        cf.UpdatedCode = CommonUtils.ReplaceStringsFromHashtable(updatedCode, PanelIDmap, True)

        cb.Content = cf.UpdatedCode

        'Add declaration
        _declarationHTMLCodeBlock += vbCrLf + cb.ToString()
        Return True
    End Function

    ''' <summary>
    ''' Returns the bound value of the first binding key whose Type equals classType in any case. A
    ''' SubstitutionVariableInformation gives its SubstitutionValue, and anything else is converted
    ''' with CStr. Hashtable order is undefined, so with several keys of one type the choice is
    ''' arbitrary; with none, the result is Nothing.
    ''' </summary>
    Friend Function InferControlClassName(ByVal bindings As Hashtable, ByVal classType As String) As String
        Dim propName As String
        For Each typeNameHash As TypeNameHashkey In bindings.Keys
            If StringUtils.InvariantUCase(typeNameHash.Type).Equals(StringUtils.InvariantUCase(classType)) Then
                Dim tm As Object = bindings.Item(typeNameHash)
                If TypeOf tm Is SubstitutionVariableInformation Then
                    Dim subvariable As SubstitutionVariableInformation = CType(bindings.Item(typeNameHash), SubstitutionVariableInformation)
                    propName = subvariable.SubstitutionValue
                Else
                    propName = CStr(tm)
                End If
                Exit For
            End If
        Next
        Return propName
    End Function

    ''' <summary>
    ''' Insert custom configs into safe.aspx and vb code files.
    ''' </summary>
    Private Function InsertCustomConfigsIntoSafeCode() As Boolean
        ' Parses the page code-behind and the control file once, applies every code fragment to
        ' the parsed copies, and writes both texts back only if every insertion succeeded.
        Dim safeCode As String = MainForm.Instance.CurrentStateManager.SourceCode
        Dim safeControlCode As String = MainForm.Instance.CurrentStateManager.ControlFile

        Dim safeClassInfo As CodeParser = CodeManager.GetParsedString(safeCode)
        Dim safeControlClassInfo As CodeParser = CodeManager.GetParsedString(safeControlCode)
        Dim region As String = CustomConfigWizardDialog.Instance.CustomConfig.GroupName

        Dim result As Boolean = True
        Dim custConfig As CodeFragment

        For Each custConfig In CustomConfigWizardDialog.Instance.CustomConfig.Customizations
            ' HTMLDeclare fragments belong to the layout and are handled by
            ' InsertCustomConfigsIntoLayout, so they are skipped here.
            If StringUtils.InvariantUCase(custConfig.TypeParam) <> StringUtils.InvariantUCase("HTMLDeclare") Then
                Dim isPageClass As Boolean = False
                Dim parent As String = ""
                Dim classAttribute As CodeParser = Nothing

                Select Case StringUtils.InvariantUCase(custConfig.ClassParam)
                    ' Page targets go to the page code-behind class named from the component
                    ' definition's Name. Table-control targets use the class bound to
                    ' TableControlClass, and every other control target, RecordClass included,
                    ' uses the class bound to RecordControlClass.
                    Case StringUtils.InvariantUCase("Page"), StringUtils.InvariantUCase("CSharpPageConstructor")
                        parent = NamingPolicy.GetSafeCodeBehindClassName(CustomConfigWizardDialog.Instance.ComponentDefinition.GetSelfAttribute("Name", Nothing))
                        classAttribute = safeClassInfo
                        isPageClass = True
                    Case StringUtils.InvariantUCase("RecordControl"), StringUtils.InvariantUCase("TableControl"), StringUtils.InvariantUCase("CSharpTableControlConstructor"), StringUtils.InvariantUCase("CSharpRecordControlConstructor"), StringUtils.InvariantUCase("RecordClass"), StringUtils.InvariantUCase("CSharpRecordClassConstructor")
                        classAttribute = safeControlClassInfo
                        If StringUtils.InvariantUCase(custConfig.ClassParam).Equals(StringUtils.InvariantUCase("TableControl")) OrElse
                            StringUtils.InvariantUCase(custConfig.ClassParam).Equals(StringUtils.InvariantUCase("CSharpTableControlConstructor")) Then
                            parent = InferControlClassName(_parameterSubstitutionStep.SubstitutionBindings, "TableControlClass")
                        Else
                            parent = InferControlClassName(_parameterSubstitutionStep.SubstitutionBindings, "RecordControlClass")
                        End If
                    Case Else
                        Dim msg As String = "The customization can only be applied to Page, or TableControl, or RecordControl classes only"
                        MsgBox(msg, MsgBoxStyle.OkOnly, "Unknown Class Type")
                        ' An unknown class type ends the whole method with False before anything
                        ' is written back, so fragments already inserted are discarded.
                        Return False
                End Select

                Dim Code As String = custConfig.UpdatedCode

                Select Case StringUtils.InvariantUCase(custConfig.TypeParam)
                    Case StringUtils.InvariantUCase("Sub")
                        ' Sub code is wrapped in a region named after the group and parsed, and
                        ' its first method is looked up by name. If the target class already has
                        ' that method, the method code is added at the end of the existing method;
                        ' otherwise the whole wrapped code is added at the end of the class.
                        Code = EncloseRegionString(Code, region)
                        Dim codeInfo As CodeParser = CodeManager.GetParsedString(Code)
                        Dim subInfo As CodeParser.MethodInfo = CType(codeInfo.FindClass("").Methods(0), CodeParser.MethodInfo)
                        If classAttribute.IsMethodDefined(parent, subInfo.Name) Then
                            result = result AndAlso CustomizationWizard.InsertCodeAtMethodEnd(classAttribute, parent, subInfo.Name, codeInfo.GetMethodCode("", subInfo.Name, True), isPageClass, False)
                        Else
                            result = result AndAlso CustomizationWizard.InsertCodeAtClassEnd(classAttribute, parent, Code, isPageClass)
                        End If
                    Case StringUtils.InvariantUCase("Declare")
                        Code = EncloseRegionString(Code, region)
                        result = result AndAlso CustomizationWizard.InsertCodeAtClassBeginning(classAttribute, parent, Code, isPageClass)
                    Case StringUtils.InvariantUCase("Import")
                        Code = EncloseRegionString(Code, region)
                        ' Uses non-short-circuit And, so imports are still inserted after an
                        ' earlier fragment failed, unlike the AndAlso branches.
                        result = result And classAttribute.InsertCodeAtFileBeginning(Code, False, False, True, True)
                    Case StringUtils.InvariantUCase("CSharpPageConstructor")
                        Code = EncloseRegionString(Code, region)
                        ' Passes the class name as the method name, so the code goes at the end of
                        ' the constructor of the page class.
                        result = result AndAlso CustomizationWizard.InsertCodeAtMethodEnd(classAttribute, parent, parent, Code, isPageClass, False)
                    Case Else
                        Dim msg As String = "The CodeCustomization Type: " & custConfig.TypeParam
                        msg += "; is unknown. The following code was ignored: " & custConfig.UpdatedCode
                        MsgBox(msg, MsgBoxStyle.OkOnly, "Unknown CodeCustomization Type")
                        ' An unknown fragment type is reported and marks the result False, but the
                        ' loop goes on and the other fragments are still processed.
                        result = False
                End Select
                If isPageClass Then
                    safeClassInfo = classAttribute
                Else
                    safeControlClassInfo = classAttribute
                End If
            End If
            ' Both parsers are refreshed after every fragment so the next insertion works from
            ' positions that include the text just inserted.
            safeClassInfo.Refresh(False)
            safeControlClassInfo.Refresh(False)
        Next

        If (result) Then
            MainForm.Instance.CurrentStateManager.SourceCode = safeClassInfo.Contents
            MainForm.Instance.CurrentStateManager.ControlFile = safeControlClassInfo.Contents
        End If
        Return result
    End Function

    ''' <summary>
    ''' Wraps code in a named region for the project's language, e.g. code X in group "Grid1" under
    ''' VB gives CRLF, #Region "Grid1", CRLF, X, CRLF, #End Region, CRLF.
    ''' </summary>
    Private Function EncloseRegionString(ByVal code As String, ByVal regionName As String) As String
        Dim startRegion As String = ""
        Dim endRegion As String = ""
        Select Case AppInfoSettings.Current.GetCodeLanguageFromString
            Case System.Management.CodeLanguage.CSharp
                startRegion = "#region"
                endRegion = "#endregion"
            Case System.Management.CodeLanguage.VB
                startRegion = "#Region"
                endRegion = "#End Region"
        End Select

        Return vbCrLf + startRegion + " """ + regionName + """" + vbCrLf + code + vbCrLf + endRegion + vbCrLf
    End Function

    ''' <summary>
    ''' For C#, class "CustomTableControl" and body B give CRLF "public CustomTableControl()" then
    ''' CRLF "{B}"; the VB branch wraps B between a Sub header and "End Sub".
    ''' </summary>
    Private Function GetConstructorCode(ByVal className As String, ByVal CustomConfig As String) As String
        Dim code As New StringBuilder
        Select Case AppInfoSettings.Current.GetCodeLanguageFromString
            Case System.Management.CodeLanguage.CSharp
                code.Append(vbCrLf & "public " + className + OPEN_CLOSE_PAREN)
                code.Append(vbCrLf + "{" + CustomConfig + "}")
            Case System.Management.CodeLanguage.VB
                code.Append(vbCrLf & "Public Sub " + className + OPEN_CLOSE_PAREN)
                code.Append(vbCrLf + CustomConfig + "End Sub")
        End Select
        Return code.ToString
    End Function

    ''' <summary>
    ''' Rebuilds each fragment's UpdatedCode from its ContentParam, so earlier substitutions are
    ''' always overwritten. Every binding key replaces the literal token ${Name}; the type of the
    ''' bound value and the key name choose the replacement text.
    ''' </summary>
    Friend Shared Sub PerformVariableSubstitutions(ByVal substitutions As Hashtable, ByVal codeFragments As ArrayList, _
                                   ByVal resourceList As SortedList,
                                   Optional ByVal isBindingsCodeFragments As Boolean = False)

        Dim substitutedCode As New ArrayList

        Dim cf As CodeFragment
        Dim hashkey As TypeNameHashkey
        Dim resources As SortedList = resourceList
        Dim key As String = ""
        Dim fileName As String = ""
        Dim info As New TableAccessInfo()
        ' Caches table definitions by table name within one call, so several FieldName bindings on
        ' one table fetch its definition once.
        Dim tableDefs As New Hashtable
        For Each cf In codeFragments
            Dim code As String = cf.ContentParam
            Dim substitution As String
            If substitutions IsNot Nothing Then
                For Each hashkey In substitutions.Keys

                    Dim fullSubstitutionString As String = "${" & hashkey.Name & "}"
                    Dim substitutionVariable As SubstitutionVariableInformation = Nothing
                    If TypeOf substitutions(hashkey) Is SubstitutionVariableInformation Then
                        substitutionVariable = CType(substitutions(hashkey), SubstitutionVariableInformation)
                    End If

                    If Not IsNothing(substitutionVariable) AndAlso substitutionVariable.SubstitutionType = "TableName" Then
                        Dim tableName As String = substitutionVariable.SubstitutionValue
                        substitution = tableName
                        ' Lets do the special handling for ClassName and RecordClassName here in the code, 
                        ' because when we write out the type name as TableName then hooking it up to 
                        ' TABLENAMECLASSNAME is not clean... (i.e. FIELDNAMECLASSNAME vs. FIELDNAMEClassName)
                        Dim tabledefClassNameVar As String = "${${" & hashkey.Name & "}ClassName}"
                        Dim tabledefRecordClassNameVar As String = "${${" & hashkey.Name & "}RecordClassName}"
                        If StringUtils.InvariantUCase(code).IndexOf(StringUtils.InvariantUCase(tabledefClassNameVar)) >= 0 Then
                            code = code.Replace(tabledefClassNameVar, info.GetTableAccessClassName(tableName, substitutionVariable.Connection))
                        End If
                        If StringUtils.InvariantUCase(code).IndexOf(StringUtils.InvariantUCase(tabledefRecordClassNameVar)) >= 0 Then
                            code = code.Replace(tabledefRecordClassNameVar, info.GetRecordClassName(tableName))
                        End If
                    ElseIf Not IsNothing(substitutionVariable) AndAlso substitutionVariable.SubstitutionType = "FieldName" Then
                        Dim tabledef As BaseClasses.Data.TableDefinition = Nothing
                        If tableDefs.ContainsKey(substitutionVariable.TableName) Then
                            tabledef = CType(tableDefs.Item(substitutionVariable.TableName), BaseClasses.Data.TableDefinition)
                        Else
                            tabledef = ApplicationFunctions.GetBaseClassTableDefinition(substitutionVariable.TableName, substitutionVariable.Connection)
                            tableDefs.Add(substitutionVariable.TableName, tabledef)
                        End If

                        ' FieldName bindings become the column's code name, looked up in the
                        ' definition of the binding's own table.
                        substitution = ApplicationFunctions.GetColumnCodeName(tabledef, substitutionVariable.SubstitutionValue)

                    ElseIf StringUtils.InvariantUCase(hashkey.Name).IndexOf(StringUtils.InvariantUCase("TABLE")) >= 0 Then
                        substitution = BaseClasses.Data.TableDefinition.GetVbName(CStr(substitutions(hashkey)))

                    ElseIf StringUtils.InvariantUCase(hashkey.Name).IndexOf(StringUtils.InvariantUCase("FIELD")) >= 0 Then
                        substitution = BaseClasses.Data.BaseColumn.GetVbName(CStr(substitutions(hashkey)))

                    ElseIf hashkey.Type = "ResourceValue" Then 'Resource Value
                        substitution = CStr(substitutions(hashkey))
                        If Not IsNothing(resources) AndAlso resources.Contains(substitution) Then
                            If Not isBindingsCodeFragments Then
                                Dim var As String = "Me"
                                If AppInfoSettings.Current.GetCodeLanguageFromString = System.Management.CodeLanguage.CSharp Then
                                    var = "this"
                                End If
                                substitution = var & ".GetResourceValue(""" & substitution & """, """ & ApplicationFunctions.GetApplicationName & """)"
                            End If
                        Else
                            'Some other resource expression, just add quote
                            If Not isBindingsCodeFragments Then
                                Dim additionString As String = ""
                                Dim newLineString As String = ""
                                If ApplicationFunctions.GetApplicationCodeLanguage = System.Management.CodeLanguage.VB Then
                                    additionString = " & "
                                    newLineString = " vbCrLf "
                                Else
                                    additionString = " + "
                                    newLineString = "System.Environment.NewLine"
                                End If
                                Dim quoteString As String = """"
                                Dim lineBreakString As String = quoteString + additionString + newLineString + additionString + quoteString
                                Dim quoteString2 As String = """"""
                                substitution = substitution.Replace(vbCrLf, lineBreakString)
                                substitution = """" + substitution + """"
                            End If
                        End If
                    Else
                        substitution = CStr(substitutions(hashkey))
                    End If
                    code = code.Replace(fullSubstitutionString, substitution)
                Next
            End If
            cf.UpdatedCode = code
        Next
    End Sub

#Region "inference method"
    ''' <summary>
    ''' Find the value of the substitution with varible name TableName
    ''' </summary>
    Friend Function InferTableNameFromVariables() As String
        ' Returns the value bound to the first substitution whose type is TableName in any case,
        ' or Nothing when there is none. DirectCast does no conversion, so the bound value must
        ' already be a String.
        For Each var As CodeSubstitution In CustomConfigWizardDialog.Instance.CustomConfig.Substitutions
            If StringUtils.InvariantLCase(var.TypeParam) = StringUtils.InvariantLCase("TableName") Then
                Dim th As New TypeNameHashkey(var.TypeParam, var.NameParam)
                Dim s As String = DirectCast(_parameterSubstitutionStep.SubstitutionBindings.Item(th), String)
                Return s
            End If
        Next

        Return Nothing
    End Function

    ''' <summary>
    ''' Same lookup for the first RecordControlClass substitution.
    ''' </summary>
    Friend Function InferRecordControlClassName() As String
        For Each var As CodeSubstitution In CustomConfigWizardDialog.Instance.CustomConfig.Substitutions
            If StringUtils.InvariantLCase(var.TypeParam) = StringUtils.InvariantLCase("RecordControlClass") Then
                Dim th As New TypeNameHashkey(var.TypeParam, var.NameParam)
                Dim s As String = DirectCast(_parameterSubstitutionStep.SubstitutionBindings.Item(th), String)
                Return s
            End If
        Next

        Return Nothing
    End Function

    ''' <summary>
    ''' Same lookup for the first TableControlClass substitution.
    ''' </summary>
    Friend Function InferTableControlClassName() As String
        For Each var As CodeSubstitution In CustomConfigWizardDialog.Instance.CustomConfig.Substitutions
            If StringUtils.InvariantLCase(var.TypeParam) = StringUtils.InvariantLCase("TableControlClass") Then
                Dim th As New TypeNameHashkey(var.TypeParam, var.NameParam)
                Dim s As String = DirectCast(_parameterSubstitutionStep.SubstitutionBindings.Item(th), String)
                Return s
            End If
        Next

        Return Nothing
    End Function

    ''' <summary>
    ''' Finds a child node under the tree node at treeNodeText and returns its Tag text, or "" when
    ''' the child is missing. As a side effect it stores the found node as the dialog's
    ''' TreeNodeToSelect.
    ''' </summary>
    Friend Shared Function FindPagePropertiesSourcePageText(ByVal treeNodeText As String, ByVal subNodeText As String) As String
        Dim userNode As DesignerTreeNode = MainForm.Instance.objTreeView.FindNodeByNodePath(treeNodeText)
        Dim node As DesignerTreeNode = DirectCast(userNode.FindNode(subNodeText, True), DesignerTreeNode)
        If node IsNot Nothing Then
            CustomConfigWizardDialog.Instance.TreeNodeToSelect = node

            Return node.Tag.ToString()
        End If
        Return ""
    End Function
#End Region

#Region "Error Handling helper methods"

    Private Sub ShowSentinelNotFoundError(ByVal sentinelText As String)
        MessageBox.Show("Unable to find insertion point sentinel text:" & vbCrLf & sentinelText,
                        "CodeCustomization Not Inserted", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
    End Sub
#End Region

    ''' <summary>
    ''' Helper function to find out if we are inserting the code into file or
    ''' class user selcted
    ''' </summary>
    Private Function FindSyntaxBox(ByVal treeNodeText As String, ByVal className As String) As ActiproSoftware.SyntaxEditor.SyntaxEditor
        MainForm.Instance.objTreeView.CurrentSelectedNode = CustomConfigWizardDialog.Instance.TreeNodeToSelect
        Dim pagePropSourcePage As PagePropertiesSourcePage
        If pagePropSourcePage IsNot Nothing Then
            Return pagePropSourcePage.codeBehindSyntaxEditor
        End If

        Return Nothing
    End Function

    ''' <summary>
    ''' Returns the index of sentinel at or after startPos. When it is absent it shows the sentinel
    ''' in an error box and returns -1; e.g. "abc" searched for "c" from 0 gives 2.
    ''' </summary>
    Private Function FindSentinelPostionInText(ByVal fileContents As String, ByVal sentinel As String, ByVal startPos As Integer) As Integer
        Dim retval As Integer

        retval = fileContents.IndexOf(sentinel, startPos)
        If (retval = -1) Then
            'We cannot find the insertion point, don't insert the custom configure 
            ShowSentinelNotFoundError(sentinel)
            Return -1
        End If
        Return retval
    End Function

    ''' <summary>
    ''' Save the bounds of the current custom configuration wizard.
    ''' </summary>
    Private Sub SaveSizeAndLocation()
        ' Save wizard size and location in mainform.
        MainForm.Instance.CustomizationWizardSize = CustomConfigWizardDialog.Instance.Size
        MainForm.Instance.CustomizationWizardLocation = CustomConfigWizardDialog.Instance.Location
    End Sub

    ''' <summary>
    ''' Fires only once OnLoadSteps has assigned the help button to helpButton. The help topic is
    ''' the current step's name in upper case.
    ''' </summary>
    Private Sub help_Click(ByVal sender As Object, ByVal e As EventArgs) Handles helpButton.Click
        'Note, Current Control name may not match with HTM in contextual help
        HelpMenuHandler.ShowHelp(Me.CurrentStep, StringUtils.InvariantUCase(CurrentStep.Name))
    End Sub

    ''' <summary>
    ''' Holds the cursor saved by BeginEdit until EndEdit puts it back.
    ''' </summary>
    Private _currentCursor As Cursor = Nothing

    Protected Overrides Sub OnVideoClicked(ByVal e As EventArgs)
        ' Opens the configuration wizard video by its fixed topic key.
        HelpMenuHandler.ShowVideo("Video:ConfigurationWizard")
    End Sub
End Class
End Namespace
