' Runs a four-step wizard that takes a chosen code customization, fills its ${...} placeholders
' from the values the user bound, and inserts the result into a generated source file. On Finish,
' OnFinishClicked checks the license and validates the current step. It links the chosen table if
' needed and resolves SafeClassPath, then runs PerformVariableSubstitutions and
' InsertCustomizationsIntoSafeCode, in that order. The insertion wraps each fragment in a named
' region, picks one target file from the first fragment, and hands each fragment to
' SelectInsertCodeMethod, which routes on the fragment's ClassParam to the InsertCode* helpers
' that place code by positions from a shared CodeParser, mostly inside a "Section 1" region. State
' is shared through the CustomizationWizardDialog singleton and the parameter step's
' SubstitutionBindings table.
#Region "Namespaces"

Imports System
Imports System.ComponentModel
Imports System.Windows.Forms
Imports System.Text
Imports System.IO
Imports System.Collections
Imports System.Web.UI
Imports GalvaVik.Designer
Imports GalvaVik.Designer.SchemaManagement
Imports GalvaVik.Designer.Cdf
Imports TSWizards
Imports Microsoft.VisualBasic
Imports GalvaVik.DesignerUI.PageBuilder
Imports GalvaVik.DesignerUI.Main
Imports System.Text.RegularExpressions

#End Region

Namespace DesignerUI
Partial Friend Class CustomizationWizard
    Inherits BaseWizard

#Region "Class Members and Properties that are globally scoped"

    ' Code customization cannot be done until user has selected DB Connection.
    ' So except for the installation wizard, Code customization wizard should always be shown.
    Friend Shared Property SkipFirstStep() As Boolean = False

    ''' <summary>
    ''' Step keys passed to AddStep in OnLoadSteps, one per wizard page. Each step is registered
    ''' under its key together with its images and crumb text.
    ''' </summary>
    Friend Const IntroductionStepName As String = "CustomizationIntroductionStep"
    Friend Const CustomizationSelectionStepName As String = "CustomizationSelectionStep"
    Friend Const ParameterSubstitutionStepName As String = "CustomizationParameterSubstitutionStep"
    Friend Const FinishStepName As String = "CustomizationFinishStep"

    ''' <summary>
    ''' Step instances are created lazily in OnLoadSteps. DisableFinishForInstructionalNode,
    ''' OnCancelClicked, OnFinishClicked and the Infer* helpers read them afterwards, so those
    ''' members assume OnLoadSteps has already run.
    ''' </summary>
    Friend _introductionStep As CustomizationIntroductionStep
    Friend _customizationSelectionStep As CustomizationSelectionStep
    Friend _parameterSubsitutionStep As CustomizationParameterSubstitutionStep
    Friend _finishStep As CustomizationFinishStep

    Friend Const GenericFileBrowserTitle As String = "Select the file"
    ''' <summary>
    ''' Ends with a trailing space so a file kind can be appended directly, unlike the generic
    ''' title, which is a complete phrase.
    ''' </summary>
    Friend Const CustomFileBrowserTitle As String = "Select the "

#Region "VB Constants"

    Friend Const DAC_CLASS_START_SENTINEL_VB As String = "Public Class"
    ''' <summary>
    ''' The CrLf prefix means a search for this text only matches a class declaration that begins a
    ''' line, not the words "Public Class" appearing in the middle of a line.
    ''' </summary>
    Friend Const CLASS_START_SENTINEL_VB As String = ControlChars.CrLf & DAC_CLASS_START_SENTINEL_VB
    Friend Const CLASS_END_SENTINEL_VB As String = "End Class"

    ''' <summary>
    ''' Start markers for the custom record and table control classes in VB code-behind. The C#
    ''' region below mirrors them with lower-case keywords.
    ''' </summary>
    Friend Const CRC_CLASS_START_SENTINEL_VB As String = "Public Class CustomRecordControl"
    Friend Const CTC_CLASS_START_SENTINEL_VB As String = "Public Class CustomTableControl"

    Friend Const OPEN_CURLY_BRACKET As String = "{"
    Friend Const CLOSE_CURLY_BRACKET As String = "}"

#End Region

#Region "C# Constants"

    Friend Const DAC_CLASS_START_SENTINEL_CS As String = "public class"
    Friend Const CLASS_START_SENTINEL_CS As String = ControlChars.CrLf & DAC_CLASS_START_SENTINEL_CS
    ''' <summary>
    ''' C# has no "End Class" keyword, so the end marker depends on the generated "} // End class"
    ''' comment being present verbatim.
    ''' </summary>
    Friend Const CLASS_END_SENTINEL_CS As String = "} // End class"

    Friend Const CRC_CLASS_START_SENTINEL_CS As String = "public class CustomRecordControl"
    Friend Const CTC_CLASS_START_SENTINEL_CS As String = "public class CustomTableControl"

    Friend Const PUBLIC_CONST As String = "public"
    ''' <summary>
    ''' Trailing space is kept so a class name and OPEN_CLOSE_PAREN can be appended to form a
    ''' constructor signature, e.g. "public " &amp; "X" &amp; "()" gives "public X()".
    ''' </summary>
    Friend Const CONSTRUCTOR_PAGE_CLASS_START_SENTINEL_CS As String = "public "
    Friend Const OPEN_CLOSE_PAREN As String = "()"

    Friend Const FOUR_SPACES As String = "    "
    ''' <summary>
    ''' Matches only a constructor laid out exactly as the signature, a CrLf, eight spaces, an
    ''' opening brace, and another CrLf. For example "public CustomTableControl()\r\n        {\r\n"
    ''' matches, but a brace on the same line as the signature does not.
    ''' </summary>
    Friend Const CONSTRUCTOR_CTC_CLASS_START_SENTINEL_CS As String = "public CustomTableControl()" & ControlChars.CrLf & FOUR_SPACES & FOUR_SPACES & OPEN_CURLY_BRACKET & ControlChars.CrLf
    Friend Const CONSTRUCTOR_CRC_CLASS_START_SENTINEL_CS As String = "public CustomRecordControl()" & ControlChars.CrLf & FOUR_SPACES & FOUR_SPACES & OPEN_CURLY_BRACKET & ControlChars.CrLf

#End Region

    Friend Const SAFE_CONST As String = "safe"
    Friend Const ASCX_CONST As String = "ascx"
    Friend Const ASPX_CONST As String = "aspx"

    ''' <summary>
    ''' Node paths looked up with FindNodeByNodePath in OnFinishClicked and
    ''' SetSourceFilePathAfterLinking. The DAL and BL texts are also matched case-insensitively
    ''' against the target path in InsertCustomizationsIntoSafeCode to decide which file the
    ''' customizations tab is refreshed for.
    ''' </summary>
    Friend Const PAGES_NODE_TEXT As String = "Pages"
    Friend Const DAL_NODE_TEXT As String = "Data Access Layer"
    Friend Const BL_NODE_TEXT As String = "Business Layer"

    ''' <summary>
    ''' Fragments whose ClassParam starts with this prefix name a primary substitution.
    ''' PerformVariableSubstitutions strips the prefix, so "P_Grid" looks up the binding "Grid".
    ''' </summary>
    Friend Const Primary_SubstitutionStartsWith As String = "P_"

    Private _customizationStartRowSet As Boolean
    Private _customizationStartRow As Integer
    Private _tabPageToSelect As Crownwood.DotNetMagic.Controls.TabPage

    ''' <summary>
    ''' Declared WithEvents so the Handles clause on help_Click binds to it. OnLoadSteps points it
    ''' at the base wizard's help button.
    ''' </summary>
    Friend WithEvents helpButton As System.Windows.Forms.Button

    ''' <summary>
    ''' Target file of the last successful insertion. It is reset to Nothing at the start of each
    ''' insertion attempt and read by OnCancelClicked and OnFinishClicked.
    ''' </summary>
    Private _customizedFileName As String

    ''' <summary>
    ''' Cursor saved by BeginEdit and restored by EndEdit.
    ''' </summary>
    Private _currentCursor As Cursor = Nothing

    ''' <summary>
    ''' The page and the control variant resolve to the same class name, so
    ''' InsertSignInControlCustomization targets "SignIn" whichever flag it gets.
    ''' </summary>
    Friend Const SIGN_IN_CONTROL_CLASS_NAME As String = "SignIn"
    Friend Const SIGN_IN_CONTROL_CONTROL_CLASS_NAME As String = "SignIn"
    Friend Const SIGN_IN_CONTROL_FILENAME_ROOT As String = "SignIn.aspx"

    Friend Const BASE_PAGE_CLASS_NAME As String = "BaseApplicationPage"
    Friend Const BASE_PAGE_FILENAME_ROOT As String = "BaseApplicationPage"
    ''' <summary>
    ''' Marker value of SafeClassPath meaning the table's access class is not yet linked.
    ''' SetSourceFilePathAfterLinking replaces it with a real path from the tree.
    ''' </summary>
    Friend Const NOT_YET_LINKED As String = "_Not_Yet_Linked_Table"

    ''' <summary>
    '''  It is assumed that each Crumb Text is unique.
    ''' </summary>
    Friend ReadOnly Property Crumbs() As Hashtable
        Get
            Return BreadCrumbs
        End Get
    End Property

    ''' <summary>
    ''' Besides acting as a plain getter and setter, a non-empty value tells OnCancelClicked to
    ''' flush the cached parse of that file and tells OnFinishClicked to re-parse it after a
    ''' successful insertion.
    ''' </summary>
    Friend Property GetCustomizedFileName() As String
        Get
            Return _customizedFileName
        End Get
        Set(ByVal value As String)
            _customizedFileName = value
        End Set
    End Property

#End Region

#Region "Construction"

    ''' <summary>
    ''' The step pages are not built here; they are added when the base wizard raises LoadSteps,
    ''' which the handler below subscribes to.
    ''' </summary>
    Friend Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        AddHandler LoadSteps, AddressOf OnLoadSteps

        ' Adding the ampersand makes the F in Finish a keyboard mnemonic, so Alt+F triggers it.
        ' The check leaves any other caption untouched.
        If finish.Text = "Finish" Then
            finish.Text = "&Finish"
        End If

    End Sub

#End Region

#Region "Initialization"

    ''' <summary>
    ''' Loads the step images and registers the four steps in order: introduction, selection,
    ''' parameter substitution, finish. Each step is created only when its field is still Nothing,
    ''' so a repeated LoadSteps does not add duplicate steps.
    ''' </summary>
    Friend Sub OnLoadSteps(ByVal sender As Object, ByVal e As EventArgs)

        Dim introductionImage As System.Drawing.Image
        Dim introductionImageHotTrack As System.Drawing.Image

        Dim selectImage As System.Drawing.Image
        Dim selectImageDisabled As System.Drawing.Image

        Dim configureImage As System.Drawing.Image
        Dim configureImageDisabled As System.Drawing.Image

        Dim finishImage As System.Drawing.Image
        Dim finishImageDisabled As System.Drawing.Image


        ' The introduction step uses the same image for its normal and hot-track states. The other
        ' steps pair a normal image with a disabled one.
        introductionImage = MainForm.LoadImageResource("BatchMeisterWizardIntroduction.png")
        introductionImageHotTrack = MainForm.LoadImageResource("BatchMeisterWizardIntroduction.png")

        selectImage = MainForm.LoadImageResource("Select.png")
        selectImageDisabled = MainForm.LoadImageResource("SelectDisabled.png")

        configureImage = MainForm.LoadImageResource("text_code_colored.png")
        configureImageDisabled = MainForm.LoadImageResource("text_code_coloredDisabled.jpg")

        finishImage = MainForm.LoadImageResource("FinishStep.gif")
        finishImageDisabled = MainForm.LoadImageResource("FinishStepDisabled.gif")

        ' So hitting the Return key automatically brings the Wizard to the next step.
        CustomizationWizardDialog.Instance.AcceptButton = [next]

        ' So hitting the Escape key automatically exits the Wizard.
        CustomizationWizardDialog.Instance.CancelButton = cancel

        ' Aliases the base wizard's help button to the WithEvents field so help_Click starts
        ' receiving its Click events.
        helpButton = help

        If _introductionStep Is Nothing Then
            _introductionStep = New CustomizationIntroductionStep()
            AddStep(IntroductionStepName, _introductionStep, introductionImage, introductionImageHotTrack, "Intro", False)
        End If

        If _customizationSelectionStep Is Nothing Then
            _customizationSelectionStep = New CustomizationSelectionStep
            AddStep(CustomizationSelectionStepName, _customizationSelectionStep, selectImage, selectImageDisabled, "Select", False)
        End If

        If _parameterSubsitutionStep Is Nothing Then
            _parameterSubsitutionStep = New CustomizationParameterSubstitutionStep
            AddStep(ParameterSubstitutionStepName, _parameterSubsitutionStep, configureImage, configureImageDisabled, "Configure", False)
        End If

        If _finishStep Is Nothing Then
            _finishStep = New CustomizationFinishStep
            AddStep(FinishStepName, _finishStep, finishImage, finishImageDisabled, "Finish", False)
        End If
    End Sub

#End Region

#Region "Event handlers"

    ''' <summary>
    ''' Runs the base navigation first, then re-applies the instructions-only restriction, so any
    ''' buttons the base re-enabled are turned off again for such nodes.
    ''' </summary>
    Protected Overloads Overrides Sub OnBackClicked(ByVal e As EventArgs)
        MyBase.OnBackClicked(e)
        DisableFinishForInstructionalNode()

    End Sub

    Protected Overloads Overrides Sub OnNextClicked(ByVal e As EventArgs)
        MyBase.OnNextClicked(e)
        DisableFinishForInstructionalNode()

    End Sub

    ''' <summary>
    ''' Reads the node selected in the selection step's tree and casts its Tag to CodeCustomization.
    ''' When the type is "InstructionsOnly", Finish is disabled on every step, while Next and the
    ''' next crumb are disabled only on the selection step itself. A node with no Tag, or no
    ''' selection at all, leaves the buttons as they are.
    ''' </summary>
    Private Sub DisableFinishForInstructionalNode()

        'When user selects instruction only node, disable finish and next buttons.
        Dim selectedNode As TreeNode = _customizationSelectionStep.tvCustomizationTree.SelectedNode

        If Not selectedNode Is Nothing Then
            If Not selectedNode.Tag Is Nothing Then
                Dim selectedCustomization As CodeCustomization = CType(selectedNode.Tag, CodeCustomization)
                If selectedCustomization.CustomizationType = "InstructionsOnly" Then
                    finish.Enabled = False
                    FinishEnabled = False
                    If CurrentStep Is _customizationSelectionStep Then
                        [next].Enabled = False
                        EnableNextCrumbFlg = False
                    End If
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Undoes wizard side effects before closing. It flushes the cached parse of any file already
    ''' customized and clears the name, deletes the temporary description file if one exists, and
    ''' stores the dialog's size and location.
    ''' </summary>
    Protected Overloads Overrides Sub OnCancelClicked(ByVal e As EventArgs)

        If Not IsNothing(GetCustomizedFileName) AndAlso GetCustomizedFileName <> "" Then
            CodeManager.FlushOne(GetCustomizedFileName)
            GetCustomizedFileName = Nothing
        End If

        If Me._customizationSelectionStep IsNot Nothing Then

            If File.Exists(_customizationSelectionStep.DescriptionFilePath) Then
                PageUtils.DeleteFileConditionally(_customizationSelectionStep.DescriptionFilePath, True, True)
            End If
        End If

        ' Save the size and location for this dialog.
        SaveSizeAndLocation()

        CustomizationWizardDialog.Instance.Close()

    End Sub

    ''' <summary>
    ''' BeginEdit and EndEdit must be paired. BeginEdit overwrites the saved cursor, so calling it
    ''' twice without EndEdit in between would lose the original cursor.
    ''' </summary>
    Private Sub BeginEdit()
        _currentCursor = Me.Cursor
        Me.Cursor = Cursors.WaitCursor
    End Sub

    Private Sub EndEdit()
        Me.Cursor = _currentCursor
    End Sub


    ''' <summary>
    ''' Drives the whole insertion on Finish. The order of steps is: license check, step validation,
    ''' optional table linking, SafeClassPath resolution, placeholder substitution, then code
    ''' insertion. Any exception in these steps ends in the same error dialog, and the cursor is
    ''' always restored in Finally.
    ''' </summary>
    Protected Overloads Overrides Sub OnFinishClicked(ByVal e As EventArgs)

        ' Without the CodeCustomization feature the license message is shown and nothing is
        ' validated or inserted.
        If Not LicenseFeatures.IsFeatureEnabled(LicenseFeatures.Features.CodeCustomization) Then
            GalvaVik.Tools.LicenseManager.ShowFeatureMessage(LicenseFeatures.Features.CodeCustomization)
            Return
        End If

        Try
            BeginEdit()

            Dim currentStep As BaseStep = GetCurrentStep()

            Dim ce As New CancelEventArgs

            ' The current step reports validation failure by setting Cancel on the event args.
            currentStep.OnValidateStep(ce)

            If ce.Cancel Then
                ' Let the error message be displayed the first time, but then
                ' bail.
                CustomizationWizardDialog.Instance.DialogResult = DialogResult.None
                Return
            End If

            ' Only when the parameter step asks for a linked table and the selected table is not
            ' linked yet. The selected list item is read before linking because its Value is then
            ' used to fetch the newly linked table definition.
            If _parameterSubsitutionStep.CheckIfTableIsLinked Then
                If Not _parameterSubsitutionStep.DatabaseTableFieldGroup1.tblDBGroup.IsSelectedTableLinked Then
                    Dim item As RichListItem = CType(_parameterSubsitutionStep.DatabaseTableFieldGroup1.tblDBGroup.cmbTable.SelectedItem, RichListItem)
                    ' If linking fails or is declined, Finish returns with the wizard still open,
                    ' and this method shows no message of its own.
                    If Not _parameterSubsitutionStep.DatabaseTableFieldGroup1.tblDBGroup.LinkNewServer(True) Then
                        Return
                    Else
                        ' refresh database node and specific node if possible
                        Try
                            Dim currentSchemaManager As SchemaManager = Common.SchemaMgr
                            Dim tableDefinition As XmlTableDefinition = currentSchemaManager.GetCurrentlyLinkedTableDefinition(item.Value)

                            Dim source As String = ""
                            Dim isSelected As Boolean = True
                            XmlTableDefinition.SetInUse(tableDefinition, Nothing, source, isSelected)
                        Catch ex As Exception
                        End Try

                        Dim mainFormInstance As MainForm = MainForm.Instance
                        ' Refreshes the database node and then the DAL and Business Layer nodes,
                        ' when they exist, so the tree lists the newly generated access classes.
                        ' SetSourceFilePathAfterLinking looks files up under the DAL node in the
                        ' next step.
                        mainFormInstance.objTreeView.RefreshDatabaseNode(False, True)

                        Dim targetNode As DesignerTreeNode = Main.MainForm.Instance.objTreeView.FindNodeByNodePath(DAL_NODE_TEXT)

                        If targetNode IsNot Nothing Then
                            mainFormInstance.objTreeView.RefreshNode(targetNode)
                        End If

                        targetNode = Main.MainForm.Instance.objTreeView.FindNodeByNodePath(BL_NODE_TEXT)

                        If targetNode IsNot Nothing Then
                            mainFormInstance.objTreeView.RefreshNode(targetNode)
                        End If

                    End If
                End If
            End If

            ' Must run before insertion, because GetFilePathToSourceCodeToUpdate reads
            ' SafeClassPath, which is still the NOT_YET_LINKED marker until this replaces it.
            SetSourceFilePathAfterLinking()

            Dim codeInserted As Boolean = False

            ' Filled ByRef when a fragment's ClassParam carries the "P_" prefix, and passed on to
            ' guide class and file selection for fragments of unknown type.
            Dim primarySubstitutionVarName As String = ""
            ' Rebuilds every fragment's UpdatedCode from its ContentParam. Because of that, a
            ' retried Finish starts from fresh text, and the region wrapping done during insertion
            ' is not applied twice.
            PerformVariableSubstitutions(_parameterSubsitutionStep.SubstitutionBindings, primarySubstitutionVarName)

            ' Insert customizations into the link only if all the checks in the wizard succeeds
            codeInserted = InsertCustomizationsIntoSafeCode(primarySubstitutionVarName)
            'take care of duplcation of code here
            If codeInserted AndAlso Not IsNothing(GetCustomizedFileName) AndAlso
            GetCustomizedFileName <> "" Then

                'line is to make sure that new methods are detected.
                Dim parsedFile As CodeParser = CodeManager.GetParsedFile(GetCustomizedFileName, True)

                ' On success, the temporary description file is removed, just as on cancel.
                If Not _customizationSelectionStep Is Nothing Then
                    If File.Exists(_customizationSelectionStep.DescriptionFilePath) Then
                        PageUtils.DeleteFileConditionally(_customizationSelectionStep.DescriptionFilePath, True, True)
                    End If
                End If

                SaveSizeAndLocation()
                ' After a successful insertion the parent form is closed with DialogResult.Cancel,
                ' and the dialog singleton is closed as well.
                Me.ParentForm.DialogResult = DialogResult.Cancel
                Me.ParentForm.Close()
                CustomizationWizardDialog.Instance.Close()

            End If

            ' A False result from insertion, including a partly failed multi-fragment run,
            ' refreshes the context manager and shows the generic insertion error.
            If Not codeInserted Then
                TabInterface.UpdateContextManager()
                WizardUtils.ShowError(Me, "Code Customization Error", "Designer is unable to insert selected code customization.")

            End If

        Catch ex As Exception
            ' Same recovery as a False insertion result, so exceptions from linking, substitution
            ' or parsing surface as one message.
            TabInterface.UpdateContextManager()
            WizardUtils.ShowError(Me, "Code Customization Error", "Designer is unable to insert selected code customization.")
        Finally
            ' Restores the cursor saved by BeginEdit on every exit path, including the early
            ' returns inside the Try.
            EndEdit()
        End Try

    End Sub

#End Region

    ''' <summary>
    ''' Inserts every fragment of the current customization into a single target file and returns
    ''' True only when all of them succeed. On the first failure it flushes the cached parse of the
    ''' file and returns False, leaving GetCustomizedFileName as Nothing. With zero fragments it
    ''' returns True while the file name stays Nothing, so OnFinishClicked neither closes the dialog
    ''' nor shows an error.
    ''' </summary>
    Private Function InsertCustomizationsIntoSafeCode(Optional ByVal primarySubstitutionVarName As String = "") As Boolean
        Dim fragment As CodeFragment
        Dim fileHit As String = ""
        Dim customizeFlag As Boolean

        Dim parsedFile As CodeParser
        Dim allValied As Boolean

        ' The first fragment is resolved with an empty variable name only to decide which file the
        ' customizations tab refreshes for. The real target is resolved again in the loop, using
        ' the primary variable name.
        If Not IsNothing(CustomizationWizardDialog.Instance.Customization.Customizations) Then
            'control to check this method 
            If CustomizationWizardDialog.Instance.Customization.Customizations.Count > 0 Then
                fragment = CType(CustomizationWizardDialog.Instance.Customization.Customizations(0), CodeFragment)
                fileHit = GetFilePathToSourceCodeToUpdate(fragment.ClassParam, "")
            End If

        End If
        ' Case-insensitive containment test. For example, a path containing "\BusinessLayer\" does
        ' not contain "business layer" (with a space), but a path containing "DataAccess" matches
        ' the third test. A match refreshes the tab for that path; anything else refreshes it with
        ' "".
        If BaseClasses.Utils.StringUtils.InvariantLCase(fileHit.Trim).IndexOf(BaseClasses.Utils.StringUtils.InvariantLCase(Me.BL_NODE_TEXT)) >= 0 OrElse
        BaseClasses.Utils.StringUtils.InvariantLCase(fileHit.Trim).IndexOf(BaseClasses.Utils.StringUtils.InvariantLCase(Me.DAL_NODE_TEXT)) >= 0 OrElse
         BaseClasses.Utils.StringUtils.InvariantLCase(fileHit.Trim).IndexOf(BaseClasses.Utils.StringUtils.InvariantLCase("DataAccess")) >= 0 Then
            MainForm.Instance.objPagePropertiesTabControl.RefreshCodeCustomizationsTab(fileHit)
        Else
            MainForm.Instance.objPagePropertiesTabControl.RefreshCodeCustomizationsTab("")
        End If

        ' Reset so that a failed attempt does not leave behind the file name from an earlier run.
        fileHit = Nothing
        GetCustomizedFileName = Nothing

        parsedFile = Nothing

        allValied = False

        'Assumption here is that we will flush all the file so that we can travers all the designers methods units of parser
        'lest we should not use the already parced file which does not have new mehtods
        CodeManager.FlushAll()

        For Each fragment In CustomizationWizardDialog.Instance.Customization.Customizations
            Dim updatedCode As String = fragment.UpdatedCode
            Dim groupName As String = CustomizationWizardDialog.Instance.Customization.GroupName

            ' Wraps each fragment in a region named after the customization group before dispatch.
            ' SelectInsertCodeMethod then reads the wrapped UpdatedCode.
            fragment.UpdatedCode = EncloseRegionString(updatedCode, groupName)

            ' The target file is resolved and parsed only once, from the first fragment. Every
            ' later fragment goes into the same file and the same parser, even if its ClassParam
            ' would map elsewhere.
            If IsNothing(parsedFile) Then
                fileHit = GetFilePathToSourceCodeToUpdate(fragment.ClassParam, primarySubstitutionVarName)
                parsedFile = CodeManager.GetParsedFile(fileHit, True)
            End If

            If Not IsNothing(parsedFile) Then
                ' Each fragment's result overwrites the previous one, but the check just below
                ' returns on the first False, so a True at the end means every fragment succeeded.
                allValied = SelectInsertCodeMethod(parsedFile, fragment, primarySubstitutionVarName)
            Else
                ' With no parser, the message explains why: the path was blank, or the file does
                ' not exist. In every case the fragment counts as a failure.
                If fileHit Is Nothing OrElse fileHit.Trim = "" Then
                    MessageBox.Show("Selected file cannot be updated.", "Unable to Insert", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                ElseIf Not File.Exists(fileHit) Then
                    MessageBox.Show(fileHit & " doesn't exist.", "Unable to Insert", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                End If
                allValied = False
            End If

            If Not allValied Then
                'Flashing the file cause because I am using the global parser object via manager another way to do this is to get the file data via the code parser and use it 
                'in this case there is not parser involved so we cannot print the data through the backup.
                CodeManager.FlushOne(fileHit)
                customizeFlag = False
                Return customizeFlag
            End If

        Next

        ' Recorded only after every fragment succeeded. OnFinishClicked relies on it to re-parse
        ' the file and close the dialog.
        GetCustomizedFileName = fileHit

        Return True
    End Function

    Private Function BailOutCustomization() As Object

    End Function

    ''' <summary>
    ''' Maps a customization kind to the file that will receive it. Page-level kinds use the page
    ''' code-behind path and control-level kinds the class path, both derived from SafeClassPath.
    ''' Data access, SQL access and record class kinds build a path from a class name derived from
    ''' the bound table. Base page builds from the base page path. Unknown kinds fall back to
    ''' compositor attributes of the variable named by varName.
    ''' </summary>
    Friend Function GetFilePathToSourceCodeToUpdate(ByVal customizationType As String, ByVal varName As String) As String

        Dim className As String
        Dim tableName As String
        Dim sqlClassName As String
        Dim connection As BaseClasses.Configuration.DatabaseConnection

        Dim recordClassName As String
        Dim recordClassTableName As String

        Select Case customizationType
            ' True selects GetPageClassFilePath and False selects GetClassFilePath. The flag must
            ' agree with what SelectInsertCodeMethod inserts, or the class will not be found in
            ' the parsed file.
            Case "Page"
                Return GetCodeBehindFilePath(CustomizationWizardDialog.Instance.SafeClassPath, True)
            Case "RecordControl"
                Return GetCodeBehindFilePath(CustomizationWizardDialog.Instance.SafeClassPath, False)
            Case "TableControl"
                Return GetCodeBehindFilePath(CustomizationWizardDialog.Instance.SafeClassPath, False)
            Case "CSharpPageConstructor"
                Return GetCodeBehindFilePath(CustomizationWizardDialog.Instance.SafeClassPath, True)
            Case "CSharpTableControlConstructor"
                Return GetCodeBehindFilePath(CustomizationWizardDialog.Instance.SafeClassPath, False)
            Case "CSharpRecordControlConstructor"
                Return GetCodeBehindFilePath(CustomizationWizardDialog.Instance.SafeClassPath, False)
            Case "DataAccessClass"
                ' Empty when no TableName substitution is bound. GetDataAccessFile then returns ""
                ' and insertion reports the blank path.
                tableName = InferTableNameFromVariables()
                className = NamingPolicy.GetTableAccessClassName(tableName)
                Return GetDataAccessFile(className)
            Case "SQLAccessClass"
                ' The connection is filled ByRef by InferTableNameFromVariables and is needed to
                ' name the SQL access class.
                tableName = InferTableNameFromVariables(connection)
                sqlClassName = NamingPolicy.GetTableSqlAccessClassName(tableName, connection, True)

                Return GetSQLDataAccessFile(sqlClassName)
            Case "BasePage"

                ' The extension is added to the base page path by code language. A language other
                ' than C# or VB leaves the path without an extension.
                Dim basePagePath As String = ProjectUtils.GetApplicationBasePagePath()

                Select Case AppInfoSettings.Current.GetCodeLanguageFromString
                    Case Management.CodeLanguage.CSharp
                        basePagePath = basePagePath + ".cs"
                    Case Management.CodeLanguage.VB
                        basePagePath = basePagePath + ".vb"
                End Select
                Return basePagePath

            Case "SignIn"
                Return GetCodeBehindFilePath(CustomizationWizardDialog.Instance.SafeClassPath, True)
            Case "RecordClass"
                recordClassTableName = InferTableNameFromVariables()
                recordClassName = NamingPolicy.GetRecordClassName(recordClassTableName)
                Return GetRecordClassFile(recordClassName)
            Case "CSharpRecordClassConstructor"
                recordClassTableName = InferTableNameFromVariables()
                recordClassName = NamingPolicy.GetRecordClassName(recordClassTableName)
                Return GetRecordClassFile(recordClassName)
            Case "CSharpSignInPageClassConstructor"
                Return GetCodeBehindFilePath(CustomizationWizardDialog.Instance.SafeClassPath, True)
            Case Else
                'Code to get the variable name from  the cdf file
                If varName <> "" Then

                    Dim compDefinition As ComponentDefinition = CustomizationWizardDialog.Instance.ComponentDefinition
                    Dim srcControl As String = ""
                    Dim isItemtemplate As Boolean = False
                    ' When varName has no compositor, srcControl stays "", and the test below
                    ' sends the fragment to the page code-behind.
                    If compDefinition.IsCompositorExisting(varName) Then
                        Dim compGrp As ComponentAttributeGroup = compDefinition.GetCompositor(varName, False)

                        If compGrp.IsAttributePresent("InsideControl") Then
                            srcControl = compGrp.GetAttribute("InsideControl", Nothing)
                        End If

                        If compGrp.IsAttributePresent("InsideItemTemplate") AndAlso
                         BaseClasses.Utils.StringUtils.InvariantUCase(compGrp.GetAttribute("InsideItemTemplate", Nothing)).Equals(BaseClasses.Utils.StringUtils.InvariantUCase(Boolean.TrueString)) Then
                            isItemtemplate = True
                        End If

                    End If

                    ' A source control that is an item template, or whose Type is Table or Record
                    ' (case-insensitive), maps to the class file. Any other Type, or no Type
                    ' attribute, falls through to the page file below.
                    If compDefinition.IsCompositorExisting(srcControl) Then
                        If isItemtemplate Then
                            srcControl = srcControl + "Row"
                            Return GetCodeBehindFilePath(CustomizationWizardDialog.Instance.SafeClassPath, False)
                        Else
                            Dim srccompGrp As ComponentAttributeGroup
                            srccompGrp = compDefinition.GetCompositor(srcControl, False)
                            If srccompGrp.IsAttributePresent("Type") Then

                                Dim displayType As String = srccompGrp.GetAttribute("Type", Nothing)

                                If BaseClasses.Utils.StringUtils.InvariantUCase(displayType).Equals(BaseClasses.Utils.StringUtils.InvariantUCase("Table")) Then

                                    Return GetCodeBehindFilePath(CustomizationWizardDialog.Instance.SafeClassPath, False)

                                ElseIf BaseClasses.Utils.StringUtils.InvariantUCase(displayType).Equals(BaseClasses.Utils.StringUtils.InvariantUCase("Record")) Then
                                    Return GetCodeBehindFilePath(CustomizationWizardDialog.Instance.SafeClassPath, False)
                                End If
                            End If
                        End If
                    Else

                        Return GetCodeBehindFilePath(CustomizationWizardDialog.Instance.SafeClassPath, True)
                    End If
                    Return GetCodeBehindFilePath(CustomizationWizardDialog.Instance.SafeClassPath, True)
                Else
                    ' Without a variable name, SafeClassPath is returned unchanged as the file
                    ' path.
                    Return CustomizationWizardDialog.Instance.SafeClassPath
                End If

        End Select
    End Function

    ''' <summary>
    ''' Dispatches a single fragment to the insertion routine for its ClassParam and refreshes the
    ''' parser after success, so the next fragment in the insertion loop works against the updated
    ''' file. Unknown kinds need a non-empty varName. Without one, or when the compositor resolves
    ''' to no supported display type, the result is False.
    ''' </summary>
    Friend Function SelectInsertCodeMethod(ByVal parsedFile As CodeParser, ByVal cf As CodeFragment, ByVal varName As String) As Boolean
        Dim successful As Boolean = False

        Dim updatedCodeFragment As String = cf.UpdatedCode

        Select Case cf.ClassParam
            Case "Page"
                successful = InsertPageCustomization(parsedFile, cf)
            Case "RecordControl"
                successful = InsertCRCCustomization(parsedFile, updatedCodeFragment)
            Case "TableControl"
                successful = InsertCTCCustomization(parsedFile, updatedCodeFragment)
            Case "CSharpPageConstructor"
                successful = InsertCSharpConstructorCustomization(parsedFile, updatedCodeFragment, CSharpConstructorType.Page)
            Case "CSharpTableControlConstructor"
                successful = InsertCSharpConstructorCustomization(parsedFile, updatedCodeFragment, CSharpConstructorType.TableControl)
            Case "CSharpRecordControlConstructor"
                successful = InsertCSharpConstructorCustomization(parsedFile, updatedCodeFragment, CSharpConstructorType.RecordControl)
            Case "DataAccessClass"
                successful = InsertDACCustomization(parsedFile, updatedCodeFragment)
            Case "SQLAccessClass"
                successful = InsertSQLCustomization(parsedFile, updatedCodeFragment)
            Case "BasePage"
                successful = InsertBasePageCustomization(parsedFile, updatedCodeFragment)
            Case "SignIn"
                successful = InsertSignInControlCustomization(parsedFile, updatedCodeFragment, True)
            Case "RecordClass"
                successful = InsertRecordClassCustomization(parsedFile, updatedCodeFragment)
            Case "CSharpRecordClassConstructor"
                successful = InsertCSharpRecordClassConstructorCustomization(parsedFile, updatedCodeFragment)
            Case "CSharpSignInPageClassConstructor"
                successful = InsertSignInControlConstructorCustomization(parsedFile, updatedCodeFragment, True)
            ' Rewrites cf.ClassParam to the resolved kind (RecordControl, TableControl or Page),
            ' so the fragment afterwards carries a concrete type instead of its "P_" name.
            Case Else
                'Code to get the variable name from the cdf file
                If varName <> "" Then
                    Dim compDefinition As ComponentDefinition = CustomizationWizardDialog.Instance.ComponentDefinition
                    Dim srcControl As String = ""
                    Dim isItemtemplate As Boolean = False
                    If compDefinition.IsCompositorExisting(varName) Then
                        Dim compGrp As ComponentAttributeGroup = compDefinition.GetCompositor(varName, False)

                        If compGrp.IsAttributePresent("InsideControl") Then
                            srcControl = compGrp.GetAttribute("InsideControl", Nothing)
                        End If

                        If compGrp.IsAttributePresent("InsideItemTemplate") AndAlso
                         BaseClasses.Utils.StringUtils.InvariantUCase(compGrp.GetAttribute("InsideItemTemplate", Nothing)).Equals(BaseClasses.Utils.StringUtils.InvariantUCase(Boolean.TrueString)) Then
                            isItemtemplate = True
                        End If

                    End If

                    If compDefinition.IsCompositorExisting(srcControl) Then
                        ' Item templates are inserted into a per-row record control class named by
                        ' appending "Row" to the container. For example, container "T" gives class
                        ' "TRow".
                        If isItemtemplate Then
                            srcControl = srcControl + "Row"
                            cf.ClassParam = "RecordControl"
                            successful = InsertCRCCustomization(parsedFile, updatedCodeFragment, srcControl)
                        Else
                            Dim srccompGrp As ComponentAttributeGroup
                            srccompGrp = compDefinition.GetCompositor(srcControl, False)
                            If srccompGrp.IsAttributePresent("Type") Then

                                Dim displayType As String = srccompGrp.GetAttribute("Type", Nothing)

                                ' Table and Record types insert into a class named exactly after
                                ' the source control, passed as the optional class name so the
                                ' Infer* lookups are skipped.
                                If BaseClasses.Utils.StringUtils.InvariantUCase(displayType).Equals(BaseClasses.Utils.StringUtils.InvariantUCase("Table")) Then
                                    cf.ClassParam = "TableControl"
                                    successful = InsertCTCCustomization(parsedFile, updatedCodeFragment, srcControl)
                                ElseIf BaseClasses.Utils.StringUtils.InvariantUCase(displayType).Equals(BaseClasses.Utils.StringUtils.InvariantUCase("Record")) Then
                                    cf.ClassParam = "RecordControl"
                                    successful = InsertCRCCustomization(parsedFile, updatedCodeFragment, srcControl)

                                End If
                            End If
                        End If
                    Else
                        ' A variable that is not inside a known control is treated as page code.
                        ' InsertPageCustomization then reads the fragment's TypeParam.
                        cf.ClassParam = "Page"
                        successful = InsertPageCustomization(parsedFile, cf)
                    End If

                End If

        End Select

        ' Only successful insertions refresh the parser. On failure the caller flushes the file
        ' instead.
        If successful Then
            parsedFile.Refresh(False)
        End If
        Return successful
    End Function

    ''' <summary>
    ''' Wraps code in a region using the project's code language. An empty or blank name becomes
    ''' "Code Customization". For example, VB code "X" with group "G" gives CrLf + #Region "G" +
    ''' CrLf + X + CrLf + #End Region + CrLf. For a language other than C# or VB, both markers stay
    ''' "", and only the quoted name and line breaks surround the code.
    ''' </summary>
    Private Function EncloseRegionString(ByVal code As String, ByVal regionName As String) As String

        Dim startRegion As String = ""
        Dim endRegion As String = ""
        Select Case AppInfoSettings.Current.GetCodeLanguageFromString
            Case Management.CodeLanguage.CSharp
                startRegion = "#region"
                endRegion = "#endregion"
            Case Management.CodeLanguage.VB
                startRegion = "#Region"
                endRegion = "#End Region"
        End Select

        If IsNothing(regionName) OrElse regionName.Trim().Length = 0 Then
            regionName = "Code Customization"
        End If

        ' The leading and trailing newlines keep the region markers on lines of their own wherever
        ' the text is spliced. GetConstructorCode relies on them to separate the body from the
        ' braces or End Sub.
        Return ControlChars.NewLine & startRegion & " """ & regionName & """" & ControlChars.NewLine & code _
        & ControlChars.NewLine & endRegion & ControlChars.NewLine

    End Function

    ''' <summary>
    ''' Handles only fragments whose TypeParam is "Sub"; any other TypeParam returns False. The
    ''' target class name comes from the component definition's "Name" attribute, through the safe
    ''' code-behind naming policy.
    ''' </summary>
    Private Function InsertPageCustomization(ByVal parsedFile As CodeParser, ByVal customization As CodeFragment) As Boolean
        Dim fileName As String
        Dim insertionClassName As String
        fileName = parsedFile.FilePath
        insertionClassName = NamingPolicy.GetSafeCodeBehindClassName(CType(CustomizationWizardDialog.Instance.ComponentDefinition.GetSelfAttribute("Name", Nothing), String))
        Dim insertingIntoPageClass As Boolean = False

        Select Case customization.TypeParam
            Case "Sub"
                Dim parseFile As CodeParser
                Dim insertData As String
                Dim methodAlreadyExists As Boolean

                insertData = customization.UpdatedCode
                ' Parses the fragment text on its own, so its top-level methods can be listed with
                ' FindClass("").
                parseFile = CodeManager.GetParsedString(insertData)
                Dim selectedMethod As CodeParser.MethodInfo
                selectedMethod = Nothing


                ' Only the first method in the fragment is examined. If it already exists in the
                ' page class, that method's code is appended inside the existing method; otherwise
                ' the whole fragment text goes to the end of the Section 1 region.
                If parseFile.FindClass("").Methods.Count > 0 Then
                    selectedMethod = parseFile.FindClass("").Methods(0)
                End If


                If Not IsNothing(selectedMethod) AndAlso
                parsedFile.IsMethodDefined(insertionClassName, selectedMethod.Name) Then
                    'It is subroutine present in class 
                    'this method can try to insert the code at the end of the method if the method is present 
                    methodAlreadyExists = InsertCodeAtMethodEnd(parsedFile, insertionClassName, selectedMethod.Name, parseFile.GetMethodCode("", selectedMethod.Name, True), True)

                Else
                    'new method to get app the calss
                    methodAlreadyExists = InsertCodeAtClassEnd(parsedFile, insertionClassName, insertData, True)
                End If

                Return methodAlreadyExists

        End Select

        Return False

    End Function

    ''' <summary>
    ''' True asks for the page class file and False for the file of the classes nested beside it.
    ''' Both are derived from the same SafeClassPath.
    ''' </summary>
    Friend Shared Function GetCodeBehindFilePath(ByVal safeClassPath As String, ByVal pageClassCustomization As Boolean) As String

        Dim codeBehind As String = ""
        If pageClassCustomization Then
            codeBehind = ApplicationFunctions.GetPageClassFilePath(safeClassPath)
        Else
            codeBehind = ApplicationFunctions.GetClassFilePath(safeClassPath)
        End If
        Return codeBehind
    End Function

    Private Function IsFramework20() As Boolean
        Return ApplicationFunctions.IsFrameWork20()
    End Function

    ''' <summary>
    ''' Selects which class InsertCSharpConstructorCustomization targets: the page class named from
    ''' the component, or the table or record control class taken from the bound substitutions.
    ''' </summary>
    <System.Reflection.Obfuscation(Exclude:=True, ApplyToMembers:=True)>
    Friend Enum CSharpConstructorType
        Page
        TableControl
        RecordControl
    End Enum

    ''' <summary>
    ''' Adds code to a constructor despite the C# name. The constructor is named after the class in
    ''' C# and "New" in VB. If it already exists, the code is appended at its end; otherwise a new
    ''' constructor wrapping the code is placed at the beginning of the class.
    ''' </summary>
    Private Function InsertCSharpConstructorCustomization(ByVal parsedFile As CodeParser, ByVal customization As String, ByVal constructorType As CSharpConstructorType) As Boolean
        Dim fileName As String
        Dim methodAlreadyExists As Boolean

        Dim insertionClassName As String
        Dim insertingIntoPageClass As Boolean = False
        Select Case constructorType
            Case CSharpConstructorType.Page
                insertionClassName = NamingPolicy.GetSafeCodeBehindClassName(CType(CustomizationWizardDialog.Instance.ComponentDefinition.GetSelfAttribute("Name", Nothing), String))
                insertingIntoPageClass = True
            Case CSharpConstructorType.TableControl
                ' Throws when no TableControlClass substitution is defined. OnFinishClicked
                ' catches that and shows its generic error.
                insertionClassName = InferTableControlClassName()
                insertingIntoPageClass = False
            Case CSharpConstructorType.RecordControl
                insertionClassName = InferRecordControlClassName()
                insertingIntoPageClass = False
        End Select

        fileName = parsedFile.FilePath

        Dim parseFile As CodeParser
        parseFile = CodeManager.GetParsedString(customization)

        Dim constructorMethodName As String
        Select Case AppInfoSettings.Current.GetCodeLanguageFromString
            Case Management.CodeLanguage.CSharp
                constructorMethodName = insertionClassName
            Case Management.CodeLanguage.VB
                constructorMethodName = "New"
        End Select

        If parsedFile.IsMethodDefined(insertionClassName, constructorMethodName) Then
            methodAlreadyExists = InsertCodeAtMethodEnd(parsedFile, insertionClassName, constructorMethodName, customization, insertingIntoPageClass)
        Else
            ' GetConstructorCode builds the full constructor, and the fragment becomes its body.
            methodAlreadyExists = InsertCodeAtClassBeginning(parsedFile, insertionClassName, GetConstructorCode(insertionClassName, customization), insertingIntoPageClass)
        End If

        Return methodAlreadyExists


    End Function

    ''' <summary>
    ''' Builds a constructor around the given body. For C# class "C" with body B, the result is CrLf
    ''' + "public C()" + CrLf + "{" + B + "}". In VB it is CrLf + "Public Sub New()" + CrLf + B +
    ''' "End Sub". The body is the region-wrapped fragment, which starts and ends with a newline, so
    ''' the brace and End Sub land on lines of their own.
    ''' </summary>
    Private Function GetConstructorCode(ByVal className As String, ByVal customization As String) As String
        Dim constructCode As New StringBuilder()
        Select Case AppInfoSettings.Current.GetCodeLanguageFromString
            Case Management.CodeLanguage.CSharp
                constructCode.Append(ControlChars.NewLine & PUBLIC_CONST & " " & className & OPEN_CLOSE_PAREN)
                constructCode.Append(ControlChars.NewLine & OPEN_CURLY_BRACKET & customization & CLOSE_CURLY_BRACKET)
            Case Management.CodeLanguage.VB
                constructCode.Append(ControlChars.NewLine & "Public Sub New" & OPEN_CLOSE_PAREN)
                constructCode.Append(ControlChars.NewLine & customization & "End Sub")
        End Select

        Return constructCode.ToString
    End Function

    ''' <summary>
    ''' Unlike the other insertion routines, an existing method gets the new code at its beginning,
    ''' with commentOutOriginalMethod set, so the old body is kept as comments after the inserted
    ''' code.
    ''' </summary>
    Private Function InsertSignInControlCustomization(ByVal parsedFile As CodeParser, ByVal customization As String, ByVal isPageClassCustomization As Boolean) As Boolean
        Dim fileName As String
        Dim insertionClassName As String


        If isPageClassCustomization Then

            insertionClassName = SIGN_IN_CONTROL_CLASS_NAME
        Else
            insertionClassName = SIGN_IN_CONTROL_CONTROL_CLASS_NAME
        End If

        fileName = parsedFile.FilePath

        Dim parseFile As CodeParser
        parseFile = CodeManager.GetParsedString(customization)

        Dim selectedMethod As CodeParser.MethodInfo
        Dim methodAlreadyExists As Boolean = False
        selectedMethod = Nothing

        If parseFile.FindClass("").Methods.Count > 0 Then
            selectedMethod = parseFile.FindClass("").Methods(0)
        End If

        ' The SignIn class name is matched against the parsed file. When the first fragment method
        ' is absent, the whole fragment is appended at the class end through InsertCodeAtClassEnd.
        If Not IsNothing(selectedMethod) AndAlso
        parsedFile.IsMethodDefined(insertionClassName, selectedMethod.Name) Then
            'It is subroutine present in class 
            'this method can try to insert the code at the end of the method if the method is present 
            methodAlreadyExists = InsertCodeAtMethodBegining(parsedFile, insertionClassName, selectedMethod.Name, parseFile.GetMethodCode("", selectedMethod.Name, True), isPageClassCustomization, True)
        Else
            'new method to get app the calss
            methodAlreadyExists = InsertCodeAtClassEnd(parsedFile, insertionClassName, customization, isPageClassCustomization)
        End If

        Return methodAlreadyExists

    End Function

    ''' <summary>
    ''' Same constructor logic as InsertCSharpConstructorCustomization, but for the fixed SignIn
    ''' class. Appends to an existing constructor, or adds a generated one at the class beginning.
    ''' </summary>
    Private Function InsertSignInControlConstructorCustomization(ByVal parsedFile As CodeParser, ByVal customization As String, ByVal isPageClassCustomization As Boolean) As Boolean
        Dim fileName As String
        Dim insertionClassName As String


        If isPageClassCustomization Then

            insertionClassName = SIGN_IN_CONTROL_CLASS_NAME
        Else
            insertionClassName = SIGN_IN_CONTROL_CONTROL_CLASS_NAME
        End If

        fileName = parsedFile.FilePath

        Dim parseFile As CodeParser
        parseFile = CodeManager.GetParsedString(customization)

        Dim insertCodeAtMethodEndSuccessFull As Boolean = False

        Dim constructorMethodName As String
        Select Case AppInfoSettings.Current.GetCodeLanguageFromString
            Case Management.CodeLanguage.CSharp
                constructorMethodName = insertionClassName
            Case Management.CodeLanguage.VB
                constructorMethodName = "New"
        End Select

        If parsedFile.IsMethodDefined(insertionClassName, constructorMethodName) Then
            insertCodeAtMethodEndSuccessFull = InsertCodeAtMethodEnd(parsedFile, insertionClassName, constructorMethodName, customization, isPageClassCustomization)
        Else
            insertCodeAtMethodEndSuccessFull = InsertCodeAtClassBeginning(parsedFile, insertionClassName, GetConstructorCode(insertionClassName, customization), isPageClassCustomization)
        End If

        Return insertCodeAtMethodEndSuccessFull

    End Function

    ''' <summary>
    ''' Calls the parser's own class and method insertion directly instead of the shared
    ''' InsertCodeAt* helpers. Placement therefore does not depend on a "Section 1" region or on
    ''' isBusinessOrDAcustomization.
    ''' </summary>
    Private Function InsertBasePageCustomization(ByVal parsedFile As CodeParser, ByVal customization As String) As Boolean
        Dim fileName As String
        Dim insertionClassName As String = BASE_PAGE_CLASS_NAME
        fileName = parsedFile.FilePath

        Dim parseFile As CodeParser
        parseFile = CodeManager.GetParsedString(customization)

        Dim selectedMethod As CodeParser.MethodInfo
        Dim methodAlreadyExists As Boolean = False
        selectedMethod = Nothing

        If parseFile.FindClass("").Methods.Count > 0 Then
            selectedMethod = parseFile.FindClass("").Methods(0)
        End If

        If Not IsNothing(selectedMethod) AndAlso
        parsedFile.IsMethodDefined(insertionClassName, selectedMethod.Name) Then
            'It is subroutine present in class 
            'this method can try to insert the code at the end of the method if the method is present 
            methodAlreadyExists = parsedFile.InsertCodeAtMethodEnd(insertionClassName, selectedMethod.Name, parseFile.GetMethodCode("", selectedMethod.Name, True), True, False, True, True)
        Else
            'new method to get app the calss
            methodAlreadyExists = parsedFile.InsertCodeAtClassEnd(insertionClassName, customization, True, False, True, True, Nothing)
        End If

        Return methodAlreadyExists

    End Function

    ''' <summary>
    ''' Returns "" for an empty class name, which InsertCustomizationsIntoSafeCode reports as
    ''' "Selected file cannot be updated". Otherwise it joins the data access path, a backslash, the
    ''' class name and the language extension. For example, path "D:\P\DA" and class "X" in VB give
    ''' "D:\P\DA\X.vb".
    ''' </summary>
    Private Function GetSQLDataAccessFile(ByVal className As String) As String
        If className = "" Then
            Return ""
        End If

        Dim sqlAccessFilePath As String = ApplicationFunctions.GetDataAccessPath()
        Dim fileExt As String = ""
        Select Case AppInfoSettings.Current.GetCodeLanguageFromString
            Case Management.CodeLanguage.CSharp
                fileExt += ".cs"
            Case Management.CodeLanguage.VB
                fileExt += ".vb"
        End Select
        Return sqlAccessFilePath & "\" & className & fileExt
    End Function

    ''' <summary>
    ''' Builds the file under the business layer path, not the data access path. Otherwise it
    ''' follows the same rules as GetSQLDataAccessFile: "" for an empty name, and the extension
    ''' chosen by code language.
    ''' </summary>
    Private Function GetDataAccessFile(ByVal className As String) As String

        If className = "" Then
            Return ""
        End If

        Dim dataAccessFilePath As String = ApplicationFunctions.GetBussinessLayerPath()
        Dim fileExt As String = ""
        Select Case AppInfoSettings.Current.GetCodeLanguageFromString
            Case Management.CodeLanguage.CSharp
                fileExt += ".cs"
            Case Management.CodeLanguage.VB
                fileExt += ".vb"
        End Select

        Return dataAccessFilePath & "\" & className & fileExt

    End Function

    ''' <summary>
    ''' New methods go at the beginning of the table access class, while the SQL access and record
    ''' class routines append at the end. An existing first method gets the code appended inside it.
    ''' </summary>
    Private Function InsertDACCustomization(ByVal parsedFile As CodeParser, ByVal customization As String) As Boolean

        Dim fileName As String
        Dim insertionClassName As String
        Dim tableName As String

        'Get the Table name out of the substitution variables and 
        'then use the naming policy from the designer server to get the name of the insertinoClassName
        tableName = InferTableNameFromVariables()
        insertionClassName = NamingPolicy.GetTableAccessClassName(tableName)

        fileName = parsedFile.FilePath

        Dim parseFile As CodeParser
        parseFile = CodeManager.GetParsedString(customization)

        Dim selectedMethod As CodeParser.MethodInfo
        Dim methodAlreadyExists As Boolean = False
        selectedMethod = Nothing

        If parseFile.FindClass("").Methods.Count > 0 Then
            selectedMethod = parseFile.FindClass("").Methods(0)
        End If


        ' Uses the parser's own method and class-beginning insertion, so this path never needs a
        ' "Section 1" region.
        If Not IsNothing(selectedMethod) AndAlso
        parsedFile.IsMethodDefined(insertionClassName, selectedMethod.Name) Then
            'It is subroutine present in class 
            'this method can try to insert the code at the end of the method if the method is present 
            methodAlreadyExists = parsedFile.InsertCodeAtMethodEnd(insertionClassName, selectedMethod.Name, parseFile.GetMethodCode("", selectedMethod.Name, True), True, False, True, True)
        Else
            'new method to get app the calss
            methodAlreadyExists = parsedFile.InsertCodeAtClassBeginning(insertionClassName, customization, True, False, True, True)
        End If

        Return methodAlreadyExists

    End Function

    ''' <summary>
    ''' The connection from the TableName binding is required to name the SQL access class.
    ''' InsertDACCustomization, by contrast, names its class from the table alone.
    ''' </summary>
    Private Function InsertSQLCustomization(ByVal parsedFile As CodeParser, ByVal customization As String) As Boolean

        Dim fileName As String
        Dim insertionClassName As String
        Dim tableName As String

        Dim connection As BaseClasses.Configuration.DatabaseConnection
        tableName = InferTableNameFromVariables(connection)
        'Get the Table name out of the substitution variables and 
        'then use the naming policy from the designer server to get the name of the insertinoClassName
        insertionClassName = NamingPolicy.GetTableSqlAccessClassName(tableName, connection, True)

        fileName = parsedFile.FilePath

        Dim parseFile As CodeParser
        parseFile = CodeManager.GetParsedString(customization)

        Dim selectedMethod As CodeParser.MethodInfo
        Dim methodAlreadyExists As Boolean = False
        selectedMethod = Nothing

        If parseFile.FindClass("").Methods.Count > 0 Then
            selectedMethod = parseFile.FindClass("").Methods(0)
        End If


        If Not IsNothing(selectedMethod) AndAlso
        parsedFile.IsMethodDefined(insertionClassName, selectedMethod.Name) Then
            'It is subroutine present in class 
            'this method can try to insert the code at the end of the method if the method is present 
            methodAlreadyExists = parsedFile.InsertCodeAtMethodEnd(insertionClassName, selectedMethod.Name, parseFile.GetMethodCode("", selectedMethod.Name, True), True, False, True, True)
        Else
            'new method to get app the calss
            methodAlreadyExists = parsedFile.InsertCodeAtClassEnd(insertionClassName, customization, True, False, True, True, Nothing)
        End If

        Return methodAlreadyExists

    End Function


    ''' <summary>
    ''' Same path building as GetDataAccessFile: business layer folder, class name, and the
    ''' extension for the code language, with "" for an empty name.
    ''' </summary>
    Private Function GetRecordClassFile(ByVal className As String) As String

        If className = "" Then
            Return ""
        End If

        Dim bussinessFilePath As String = ApplicationFunctions.GetBussinessLayerPath()
        Dim fileExt As String = ""
        Select Case AppInfoSettings.Current.GetCodeLanguageFromString
            Case Management.CodeLanguage.CSharp
                fileExt += ".cs"
            Case Management.CodeLanguage.VB
                fileExt += ".vb"
        End Select

        Return bussinessFilePath & "\" & className & fileExt

    End Function

    ''' <summary>
    ''' Targets the record class named from the bound table. It passes False for page mode, so
    ''' InsertCodeAtMethodEnd and InsertCodeAtClassEnd use the business-layer branch when the file
    ''' lies under that path.
    ''' </summary>
    Private Function InsertRecordClassCustomization(ByVal parsedFile As CodeParser, ByVal customization As String) As Boolean
        Dim fileName As String
        Dim insertionClassName As String
        Dim tableName As String

        tableName = InferTableNameFromVariables()
        insertionClassName = NamingPolicy.GetRecordClassName(tableName)

        fileName = parsedFile.FilePath

        Dim parseFile As CodeParser
        parseFile = CodeManager.GetParsedString(customization)

        Dim selectedMethod As CodeParser.MethodInfo
        Dim methodAlreadyExists As Boolean = False
        selectedMethod = Nothing

        If parseFile.FindClass("").Methods.Count > 0 Then
            selectedMethod = parseFile.FindClass("").Methods(0)
        End If


        If Not IsNothing(selectedMethod) AndAlso
        parsedFile.IsMethodDefined(insertionClassName, selectedMethod.Name) Then
            'It is subroutine present in class 
            'this method can try to insert the code at the end of the method if the method is present 
            methodAlreadyExists = InsertCodeAtMethodEnd(parsedFile, insertionClassName, selectedMethod.Name, parseFile.GetMethodCode("", selectedMethod.Name, True), False, False)
        Else
            'new method to get app the calss
            methodAlreadyExists = InsertCodeAtClassEnd(parsedFile, insertionClassName, customization, False)
        End If

        Return methodAlreadyExists

    End Function

    ''' <summary>
    ''' Adds code to the record class constructor, named after the class in C# or "New" in VB. When
    ''' no constructor exists, a generated one is added at the class beginning.
    ''' </summary>
    Private Function InsertCSharpRecordClassConstructorCustomization(ByVal parsedFile As CodeParser, ByVal customization As String) As Boolean
        Dim fileName As String
        Dim recordInsertionClassName As String
        Dim tableName As String

        tableName = InferTableNameFromVariables()
        recordInsertionClassName = NamingPolicy.GetRecordClassName(tableName)

        fileName = parsedFile.FilePath

        Dim parseFile As CodeParser
        parseFile = CodeManager.GetParsedString(customization)

        Dim methodAlreadyExists As Boolean

        Dim constructorMethodName As String
        Select Case AppInfoSettings.Current.GetCodeLanguageFromString
            Case Management.CodeLanguage.CSharp
                constructorMethodName = recordInsertionClassName
            Case Management.CodeLanguage.VB
                constructorMethodName = "New"
        End Select

        If parsedFile.IsMethodDefined(recordInsertionClassName, constructorMethodName) Then
            methodAlreadyExists = InsertCodeAtMethodEnd(parsedFile, recordInsertionClassName, constructorMethodName, customization, False, False)
        Else
            methodAlreadyExists = InsertCodeAtClassBeginning(parsedFile, recordInsertionClassName, GetConstructorCode(recordInsertionClassName, customization), False)
        End If

        Return methodAlreadyExists

    End Function

    ''' <summary>
    ''' An explicit recordClassName, such as "TRow" from SelectInsertCodeMethod, overrides the
    ''' RecordControlClass substitution. Without it, a missing substitution throws.
    ''' </summary>
    Private Function InsertCRCCustomization(ByVal parsedFile As CodeParser, ByVal customization As String, Optional ByVal recordClassName As String = "") As Boolean
        Dim fileName As String
        Dim insertionClassName As String

        fileName = parsedFile.FilePath

        If recordClassName <> "" Then
            insertionClassName = recordClassName
        Else
            insertionClassName = InferRecordControlClassName()
        End If

        Dim parseFile As CodeParser
        parseFile = CodeManager.GetParsedString(customization)

        Dim selectedMethod As CodeParser.MethodInfo
        Dim methodAlreadyExists As Boolean = False
        selectedMethod = Nothing

        If parseFile.FindClass("").Methods.Count > 0 Then
            selectedMethod = parseFile.FindClass("").Methods(0)
        End If

        If Not IsNothing(selectedMethod) AndAlso
        parsedFile.IsMethodDefined(insertionClassName, selectedMethod.Name) Then
            'It is subroutine present in class 
            'this method can try to insert the code at the end of the method if the method is present 
            methodAlreadyExists = InsertCodeAtMethodEnd(parsedFile, insertionClassName, selectedMethod.Name, parseFile.GetMethodCode("", selectedMethod.Name, True), False, False)
        Else
            'new method to get app the calss
            methodAlreadyExists = InsertCodeAtClassEnd(parsedFile, insertionClassName, customization, False)
        End If

        Return methodAlreadyExists


    End Function

    ''' <summary>
    ''' Same as InsertCRCCustomization, but for table controls. An explicit tableClassName overrides
    ''' the TableControlClass substitution lookup.
    ''' </summary>
    Private Function InsertCTCCustomization(ByVal parsedFile As CodeParser, ByVal customization As String, Optional ByVal tableClassName As String = "") As Boolean

        Dim fileName As String
        Dim insertionClassName As String

        fileName = parsedFile.FilePath

        If tableClassName <> "" Then
            insertionClassName = tableClassName
        Else
            insertionClassName = InferTableControlClassName()
        End If

        Dim parseFile As CodeParser
        parseFile = CodeManager.GetParsedString(customization)

        Dim selectedMethod As CodeParser.MethodInfo
        Dim methodAlreadyExists As Boolean = False
        selectedMethod = Nothing

        If parseFile.FindClass("").Methods.Count > 0 Then
            selectedMethod = parseFile.FindClass("").Methods(0)
        End If

        If Not IsNothing(selectedMethod) AndAlso
        parsedFile.IsMethodDefined(insertionClassName, selectedMethod.Name) Then
            'It is subroutine present in class 
            'this method can try to insert the code at the end of the method if the method is present 
            methodAlreadyExists = InsertCodeAtMethodEnd(parsedFile, insertionClassName, selectedMethod.Name, parseFile.GetMethodCode("", selectedMethod.Name, True), False, False)
        Else
            'new method to get app the calss
            methodAlreadyExists = InsertCodeAtClassEnd(parsedFile, insertionClassName, customization, False)
        End If

        Return methodAlreadyExists

    End Function

    ''' <summary>
    ''' Inserts code at the start of a method body. In page mode it searches the methods in the
    ''' "Section 1" section. Otherwise it searches classes in Section 1 and then their methods,
    ''' except for files under the business or data access paths, which are left to the parser.
    ''' Names match case-insensitively, and the first match wins. When nothing is found, a warning
    ''' is shown and False is returned.
    ''' </summary>
    Friend Shared Function InsertCodeAtMethodBegining(ByVal parser As CodeParser, ByVal className As String, ByVal methodName As String, ByVal code As String, ByVal isPageClassCustomization As Boolean, Optional ByVal commentOutOriginalMethod As Boolean = False) As Boolean
        Dim cursor As Integer = 0

        If isPageClassCustomization Then

            Dim sectionedMethodsPage As SortedList
            Dim methodInfo As CodeParser.MethodInfo
            Dim sectionKey As String = ""
            ' In page mode the class name is not checked. Any method of that name in Section 1
            ' matches.
            sectionedMethodsPage = parser.GetSectionMethods("Section 1", False, True)

            For Each sectionKey In sectionedMethodsPage.Keys
                methodInfo = CType(sectionedMethodsPage(sectionKey), CodeParser.MethodInfo)
                If BaseClasses.Utils.StringUtils.InvariantUCase(methodInfo.Name).Equals(BaseClasses.Utils.StringUtils.InvariantUCase(methodName)) Then
                    Dim methodSourceCode As String = ""
                    cursor = methodInfo.innerBlock.StartPosition
                    ' If requested, comment out the original method contents.
                    If commentOutOriginalMethod Then
                        ' Trims trailing spaces, tabs and line breaks from the body. For example,
                        ' with the body starting at 100 and EndPosition 110, where positions 108
                        ' and 109 hold CR and LF, the scan starts at 109, stops at 107, and copies
                        ' the 8 characters from 100 through 107.
                        Dim methodEndPosition As Integer = methodInfo.innerBlock.EndPosition - 1
                        While methodEndPosition > cursor AndAlso
                            (parser.Contents(methodEndPosition) = " "c OrElse
                            parser.Contents(methodEndPosition) = ControlChars.Tab OrElse
                            parser.Contents(methodEndPosition) = ControlChars.Lf OrElse
                            parser.Contents(methodEndPosition) = ControlChars.Cr)
                            methodEndPosition -= 1
                        End While
                        methodSourceCode = parser.Contents.Substring(cursor, methodEndPosition - cursor + 1)
                        ' Prefixes the first line and every line after each CrLf with the
                        ' language's single-line comment marker, under a heading line. The
                        ' commented copy follows the new code.
                        Dim commentedMethodCode As String = parser.SingleLineCommentIndicator & " Original code is commented out:" & vbCrLf
                        commentedMethodCode += parser.SingleLineCommentIndicator + Regex.Replace(methodSourceCode, "\r\n", vbCrLf & parser.SingleLineCommentIndicator)
                        code += vbCrLf & commentedMethodCode
                    End If
                    ' The original body text is passed to InsertCodeAtCursor. It stays "" when
                    ' commenting is not requested.
                    Return parser.InsertCodeAtCursor(cursor, code, True, False, True, True, methodSourceCode)
                End If

            Next
        Else
            'strickly assuming the code can go into any of the file part of the code is to put here logic for lib path calculation
            'One solution could be to iterate in all the available partial files until find out a file name and the class match then 

            If Not isBusinessOrDAcustomization(parser.FilePath) Then
                ' commentOutOriginalMethod has no effect outside page mode. Only the page branch
                ' reads it.
                Dim sectionedClassesPage As SortedList
                Dim classInfo As CodeParser.ClassInfo
                Dim sectionKey As String = ""

                sectionedClassesPage = parser.GetSectionClasses("Section 1", False, True)

                For Each sectionKey In sectionedClassesPage.Keys

                    classInfo = CType(sectionedClassesPage(sectionKey), CodeParser.ClassInfo)
                    If BaseClasses.Utils.StringUtils.InvariantUCase(classInfo.Name).Equals(BaseClasses.Utils.StringUtils.InvariantUCase(className)) Then
                        'If method info name  is same as the method name then find the cursor location here 

                        For Each methodInfo As CodeParser.MethodInfo In classInfo.Methods
                            If BaseClasses.Utils.StringUtils.InvariantUCase(methodInfo.Name).Equals(BaseClasses.Utils.StringUtils.InvariantUCase(methodName)) Then
                                cursor = methodInfo.innerBlock.StartPosition
                                Return parser.InsertCodeAtCursor(cursor, code, True, False, True, True, "")
                            End If
                        Next
                    End If

                Next
            Else

                'Module code can succefully replicate the code at the class block start 

                Return parser.InsertCodeAtMethodBeginning(className, methodName, code, True, False, True, True)

            End If
        End If

        ' Reached only when no matching method was found. This routine has no option to suppress
        ' the warning.
        MessageBox.Show(methodName & " method is not found in section 1 region in " & parser.FilePath, "Unable to Insert", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        Return False

    End Function

    ''' <summary>
    ''' Same search as InsertCodeAtMethodBegining, but the cursor is the body's end position, so the
    ''' code lands after the existing statements. supressErrorReporting only hides the warning; it
    ''' still returns False.
    ''' </summary>
    Friend Shared Function InsertCodeAtMethodEnd(ByVal parser As CodeParser, ByVal className As String, ByVal methodName As String, ByVal code As String, ByVal isPageClassCustomization As Boolean, Optional ByVal supressErrorReporting As Boolean = False) As Boolean

        Dim cursor As Integer = 0
        If isPageClassCustomization Then

            Dim sectionedMethodsPage As SortedList
            Dim methodInfo As CodeParser.MethodInfo
            Dim sectionKey As String = ""
            sectionedMethodsPage = parser.GetSectionMethods("Section 1", False, True)

            For Each sectionKey In sectionedMethodsPage.Keys
                methodInfo = CType(sectionedMethodsPage(sectionKey), CodeParser.MethodInfo)
                If BaseClasses.Utils.StringUtils.InvariantUCase(methodInfo.Name).Equals(BaseClasses.Utils.StringUtils.InvariantUCase(methodName)) Then
                    ' EndPosition is the end of the inner block, so the new code is placed inside
                    ' the method, before its closing line.
                    cursor = methodInfo.innerBlock.EndPosition
                    Return parser.InsertCodeAtCursor(cursor, code, True, False, True, True, "")
                End If

            Next
        Else
            'strickly assuming the code can go into any of the file part of the code is to put here logic for lib path calculation
            'One solution could be to iterate in all the available partial files until find out a file name and the class match then 

            If Not isBusinessOrDAcustomization(parser.FilePath) Then
                Dim sectionedClassesPage As SortedList
                Dim classInfo As CodeParser.ClassInfo
                Dim sectionKey As String = ""

                sectionedClassesPage = parser.GetSectionClasses("Section 1", False, True)

                For Each sectionKey In sectionedClassesPage.Keys

                    classInfo = CType(sectionedClassesPage(sectionKey), CodeParser.ClassInfo)
                    If BaseClasses.Utils.StringUtils.InvariantUCase(classInfo.Name).Equals(BaseClasses.Utils.StringUtils.InvariantUCase(className)) Then
                        'If method info name  is same as the method name then find the cursor location here 

                        For Each methodInfo As CodeParser.MethodInfo In classInfo.Methods
                            If BaseClasses.Utils.StringUtils.InvariantUCase(methodInfo.Name).Equals(BaseClasses.Utils.StringUtils.InvariantUCase(methodName)) Then
                                cursor = methodInfo.innerBlock.EndPosition
                                Return parser.InsertCodeAtCursor(cursor, code, True, False, True, True, "")
                            End If
                        Next
                    End If

                Next
            Else

                'Module code can succefully replicate the code at the class block start 

                Return parser.InsertCodeAtMethodEnd(className, methodName, code, True, False, True, True)

            End If


        End If
        ' Callers that fall back to another placement, or report their own error, can pass True to
        ' avoid a duplicate dialog.
        If Not supressErrorReporting Then
            MessageBox.Show(methodName & " method is not found in section 1 region in " & parser.FilePath, "Unable to Insert", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End If
        Return False
    End Function

    ''' <summary>
    ''' In page mode, className is ignored. The code goes to the start of the first region whose
    ''' name begins with "Section 1". Otherwise the named class is found among the Section 1
    ''' classes, except under business or data access paths, where the parser places it.
    ''' </summary>
    Friend Shared Function InsertCodeAtClassBeginning(ByVal parser As CodeParser, ByVal className As String, ByVal code As String, ByVal isPageClassCustomization As Boolean) As Boolean
        Dim cursor As Integer = 0

        If isPageClassCustomization Then
            ' StartsWith also matches names that only begin with "Section 1", such as "Section
            ' 10". The first region in parser order wins.
            For Each region As CodeParser.RegionInfo In parser.Regions
                If region.Name.StartsWith("Section 1") Then
                    cursor = region.innerBlock.StartPosition
                    Return parser.InsertCodeAtCursor(cursor, code, True, False, True, True, "")
                End If
            Next
        Else
            'strickly assuming the code can go into any of the file part of the code is to put here logic for lib path calculation
            'One solution could be to iterate in all the available partial files until find out a file name and the class match then 

            If Not isBusinessOrDAcustomization(parser.FilePath) Then
                Dim sectionedClassesPage As SortedList
                Dim classInfo As CodeParser.ClassInfo
                Dim sectionKey As String = ""

                sectionedClassesPage = parser.GetSectionClasses("Section 1", False, True)

                For Each sectionKey In sectionedClassesPage.Keys

                    classInfo = CType(sectionedClassesPage(sectionKey), CodeParser.ClassInfo)

                    If BaseClasses.Utils.StringUtils.InvariantUCase(classInfo.Name).Equals(BaseClasses.Utils.StringUtils.InvariantUCase(className)) Then
                        ' If classInfoer name and module supplied class name is the same then insert the code at the class info block start and return true 
                        ' there are two possibilities for the possibility to return false
                        ' 1. module supplied class name does not match anyof the found name hence code insertion cannot be carried out 
                        ' Other case  is 
                        ' if class name is matching but maybe file other propreties, for e.g file namespace and file path does not match in this case an atempt is
                        ' made in parser class to take care of this situation by adding this code in the next section 1
                        cursor = classInfo.innerBlock.StartPosition
                        Return parser.InsertCodeAtCursor(cursor, code, True, False, True, True, "")
                    End If

                Next
            Else

                'Module code can succefully replicate the code at the class block start 

                Return parser.InsertCodeAtClassBeginning(className, code, True, False, True, True)

            End If

        End If


        ' Reached when no Section 1 region (page mode) or no matching class was found.
        MessageBox.Show(className & " class is not found in Section 1 region in " & parser.FilePath, "Unable to Insert", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        Return False
    End Function

    ''' <summary>
    ''' Treats a file as business-layer or data-access code when its path contains either configured
    ''' folder path, compared case-insensitively. Those files use the parser's own class and method
    ''' insertion instead of the Section 1 search.
    ''' </summary>
    Private Shared Function isBusinessOrDAcustomization(ByVal parserFilePath As String) As Boolean
        Dim datalayerPath As String = ""
        Dim businessLayerPath As String = ""

        datalayerPath = ApplicationFunctions.GetDataAccessPath()
        businessLayerPath = ApplicationFunctions.GetBussinessLayerPath()

        Dim isBusinessOrDataAccess As Boolean = False


        If BaseClasses.Utils.StringUtils.InvariantUCase(parserFilePath).IndexOf(BaseClasses.Utils.StringUtils.InvariantUCase(datalayerPath)) >= 0 OrElse
        BaseClasses.Utils.StringUtils.InvariantUCase(parserFilePath).IndexOf(BaseClasses.Utils.StringUtils.InvariantUCase(businessLayerPath)) >= 0 Then
            isBusinessOrDataAccess = True
        End If
        Return isBusinessOrDataAccess
    End Function

    ''' <summary>
    ''' Mirror of InsertCodeAtClassBeginning that uses the inner block's end position, so new
    ''' members are appended as the last members of the Section 1 region or class.
    ''' </summary>
    Friend Shared Function InsertCodeAtClassEnd(ByVal parser As CodeParser, ByVal className As String, ByVal code As String, ByVal isPageClassCustomization As Boolean) As Boolean
        Dim cursor As Integer = 0

        If isPageClassCustomization Then
            For Each region As CodeParser.RegionInfo In parser.Regions
                If region.Name.StartsWith("Section 1") Then
                    cursor = region.innerBlock.EndPosition
                    Return parser.InsertCodeAtCursor(cursor, code, True, False, True, True, "")
                End If
            Next
        Else

            If Not isBusinessOrDAcustomization(parser.FilePath) Then
                Dim sectionedClassesPage As SortedList
                Dim classInfo As CodeParser.ClassInfo
                Dim sectionKey As String = ""
                sectionedClassesPage = parser.GetSectionClasses("Section 1", False, True)

                For Each sectionKey In sectionedClassesPage.Keys

                    classInfo = CType(sectionedClassesPage(sectionKey), CodeParser.ClassInfo)
                    If BaseClasses.Utils.StringUtils.InvariantUCase(classInfo.Name).Equals(BaseClasses.Utils.StringUtils.InvariantUCase(className)) Then
                        cursor = classInfo.innerBlock.EndPosition
                        Return parser.InsertCodeAtCursor(cursor, code, True, False, True, True, "")
                    End If

                Next
            Else
                'Module code can succefully replicate the code at the class block start 

                Return parser.InsertCodeAtClassEnd(className, code, True, False, True, True, Nothing)

            End If


        End If


        MessageBox.Show(className & " class is not found in Section 1 region in " & parser.FilePath, "Unable to Insert", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        Return False
    End Function


    ''' <summary>
    ''' Fills each fragment's UpdatedCode from its ContentParam, replacing every ${key} with a value
    ''' derived from the key's binding. It also returns, ByRef, the value bound to the primary
    ''' substitution. The local tableName holds the whole fragment text being rewritten. Bindings
    ''' with a Nothing value are skipped, so their placeholders stay in the code.
    ''' </summary>
    Friend Shared Sub PerformVariableSubstitutions(ByVal substitutions As Hashtable, Optional ByRef primarySubstitutionVarName As String = Nothing)
        Dim fragment As CodeFragment
        Dim substitutionVar As SubstitutionVariableInformation
        Dim substitutionKey As String
        Dim substitutionValues As New ArrayList
        Dim accessInfo As New TableAccessInfo
        Dim substitutionText As String = ""
        Dim substitutionReplacementText As String

        Dim tableName As String
        Dim substitutionTableName As String
        Dim tableDefinition As BaseClasses.Data.TableDefinition
        Dim tableDefinitionCache As Hashtable
        Dim primarySubstitutionName As String

        Dim substitutionClassName As String

        tableDefinitionCache = New Hashtable()

        For Each fragment In CustomizationWizardDialog.Instance.Customization.Customizations

            ' Starts from ContentParam each time, so earlier substitutions or region wrapping in
            ' UpdatedCode never accumulate.
            tableName = fragment.ContentParam

            ' The prefix is tested case-insensitively and removed by length. For example,
            ' "P_Orders" gives "Orders", and when the bindings hold "Orders", its
            ' SubstitutionValue becomes the primary variable name. A later prefixed fragment
            ' overwrites an earlier one.
            If BaseClasses.Utils.StringUtils.InvariantUCase(fragment.ClassParam).StartsWith(
                BaseClasses.Utils.StringUtils.InvariantUCase(Primary_SubstitutionStartsWith)) Then
                'This code is requried to get primary table name 
                primarySubstitutionName = ""
                primarySubstitutionName = fragment.ClassParam.Remove(0,
                BaseClasses.Utils.StringUtils.InvariantUCase(Primary_SubstitutionStartsWith).Length)
                If substitutions.ContainsKey(primarySubstitutionName) AndAlso
                Not IsNothing(substitutions(primarySubstitutionName)) Then

                    primarySubstitutionVarName = CType(substitutions(primarySubstitutionName),
                    SubstitutionVariableInformation).SubstitutionValue
                End If
            End If

            If Not substitutions Is Nothing Then
                For Each substitutionKey In substitutions.Keys
                    ' Each binding key K is replaced as the literal text ${K}. Matching is
                    ' case-sensitive in Replace, so the placeholder must match the key's case.
                    substitutionReplacementText = "${" + substitutionKey + "}"
                    substitutionVar = CType(substitutions(substitutionKey), SubstitutionVariableInformation)

                    If Not IsNothing(substitutionVar.SubstitutionValue) Then

                        If Not IsNothing(substitutionVar) AndAlso substitutionVar.SubstitutionType = "TableName" Then


                            substitutionTableName = substitutionVar.SubstitutionValue
                            substitutionText =
                            NamingPolicy.GetTableAccessClassName(substitutionVar.SubstitutionValue,
                            substitutionVar.Connection, True)
                            substitutionClassName = substitutionText

                            ' Compound references such as ${${K}ClassName} and
                            ' ${${K}RecordClassName} are resolved first. Replacing ${K} first
                            ' would turn them into ${<value>ClassName}, which no longer matches.
                            Dim referenceComponentTableClassName As String =
                            "${${" & substitutionKey & "}ClassName}"
                            Dim referenceComponentTableRecordClassName As String =
                            "${${" & substitutionKey & "}RecordClassName}"

                            If BaseClasses.Utils.StringUtils.InvariantUCase(tableName).IndexOf(
                                BaseClasses.Utils.StringUtils.InvariantUCase(referenceComponentTableClassName)) >= 0 Then
                                tableName = tableName.Replace(
                                referenceComponentTableClassName,
                                accessInfo.GetTableAccessClassName(substitutionTableName, substitutionVar.Connection))
                            End If

                            If BaseClasses.Utils.StringUtils.InvariantUCase(tableName).IndexOf(
                                BaseClasses.Utils.StringUtils.InvariantUCase(referenceComponentTableRecordClassName)) >= 0 Then
                                tableName = tableName.Replace(
                                referenceComponentTableRecordClassName,
                                accessInfo.GetRecordClassName(substitutionTableName))
                            End If

                        ElseIf substitutionVar.SubstitutionType = "FieldName" Then
                            tableDefinition = Nothing
                            ' Table definitions are cached per table name for the duration of this
                            ' call only, so several field bindings on one table load it once.
                            If tableDefinitionCache.ContainsKey(substitutionVar.TableName) Then
                                tableDefinition = CType(tableDefinitionCache(substitutionVar.TableName), BaseClasses.Data.TableDefinition)
                            Else
                                tableDefinition = ApplicationFunctions.GetBaseClassTableDefinition(substitutionVar.TableName, substitutionVar.Connection)
                                tableDefinitionCache.Add(substitutionVar.TableName, tableDefinition)
                            End If

                            'corrected code from keyname to substitutionvar.substitutionvalue because field is not in the key
                            substitutionText = ApplicationFunctions.GetColumnCodeName(tableDefinition, substitutionVar.SubstitutionValue)

                        ElseIf BaseClasses.Utils.StringUtils.InvariantUCase(substitutionKey).IndexOf(
                            BaseClasses.Utils.StringUtils.InvariantUCase("TABLE")) >= 0 Then
                            ' Keys containing "TABLE" or "FIELD" (case-insensitive) that are not
                            ' typed as TableName or FieldName are converted to the base classes'
                            ' code-name form. The TABLE test is checked first, so a key containing
                            ' both words takes the table conversion.
                            substitutionText = BaseClasses.Data.TableDefinition.GetVbName(
                            substitutionVar.SubstitutionValue)
                        ElseIf BaseClasses.Utils.StringUtils.InvariantUCase(substitutionKey).IndexOf(
                            BaseClasses.Utils.StringUtils.InvariantUCase("FIELD")) >= 0 Then
                            substitutionText = BaseClasses.Data.BaseColumn.GetVbName(
                            substitutionVar.SubstitutionValue)
                        Else
                            ' this is needed because we want to send the same value stored in the variable 
                            ' in case of the class name and other variables which do not need any substituion to take place 

                            substitutionText = substitutionVar.SubstitutionValue

                        End If

                        ' Applied for every non-null binding. For a TableName binding this
                        ' replaces ${K} with the access class name computed above, after the
                        ' compound references are already resolved.
                        tableName = tableName.Replace(substitutionReplacementText, substitutionText)


                    End If
                Next
            End If

            ' Overwrites UpdatedCode even when no substitution applied, so the fragment always
            ' reflects its ContentParam.
            fragment.UpdatedCode = tableName

        Next
    End Sub

    ''' <summary>
    ''' Returns the value of the first "TableName" substitution (case-insensitive type) that has a
    ''' binding, and sets connection from the same binding. Substitutions without a binding are
    ''' skipped. Returns "" when none match, leaving connection unchanged.
    ''' </summary>
    Friend Function InferTableNameFromVariables(Optional ByRef connection As BaseClasses.Configuration.DatabaseConnection = Nothing) As String
        Dim substitution As CodeSubstitution

        For Each substitution In CustomizationWizardDialog.Instance.Customization.Substitutions
            If BaseClasses.Utils.StringUtils.InvariantLCase(substitution.TypeParam) = BaseClasses.Utils.StringUtils.InvariantLCase("TableName") Then
                Dim substitutionVar As SubstitutionVariableInformation = CType(_parameterSubsitutionStep.SubstitutionBindings(substitution.NameParam),
                SubstitutionVariableInformation)
                If Not IsNothing(substitutionVar) Then
                    connection = substitutionVar.Connection
                End If

                If Not IsNothing(substitutionVar) Then
                    Return substitutionVar.SubstitutionValue
                End If
            End If
        Next

        Return ""
    End Function

    ''' <summary>
    ''' Returns the value bound to the first "RecordControlClass" substitution. The binding must
    ''' exist. When the customization defines no such substitution, it throws, which OnFinishClicked
    ''' turns into its generic error.
    ''' </summary>
    Friend Function InferRecordControlClassName() As String
        Dim substitution As CodeSubstitution

        For Each substitution In CustomizationWizardDialog.Instance.Customization.Substitutions
            If BaseClasses.Utils.StringUtils.InvariantLCase(substitution.TypeParam) = BaseClasses.Utils.StringUtils.InvariantLCase("RecordControlClass") Then
                Dim substitutionVar As SubstitutionVariableInformation = CType(_parameterSubsitutionStep.SubstitutionBindings(substitution.NameParam),
                SubstitutionVariableInformation)

                Return substitutionVar.SubstitutionValue
            End If
        Next

        Throw New Exception("Substitution for RecordControlClass is missing")
    End Function

    ''' <summary>
    ''' Same contract as InferRecordControlClassName, for the "TableControlClass" substitution.
    ''' </summary>
    Friend Function InferTableControlClassName() As String
        Dim substitution As CodeSubstitution

        For Each substitution In CustomizationWizardDialog.Instance.Customization.Substitutions
            If BaseClasses.Utils.StringUtils.InvariantLCase(substitution.TypeParam) = BaseClasses.Utils.StringUtils.InvariantLCase("TableControlClass") Then
                Dim substitutionVar As SubstitutionVariableInformation = CType(_parameterSubsitutionStep.SubstitutionBindings(substitution.NameParam),
                SubstitutionVariableInformation)

                Return substitutionVar.SubstitutionValue
            End If
        Next

        Throw New Exception("Substitution for TableControlClass is missing")
    End Function

    ''' <summary>
    ''' Only acts while SafeClassPath holds the NOT_YET_LINKED marker. For data access and SQL
    ''' access customizations, it derives the class file name from the table and language, finds
    ''' that file under the DAL tree node, and stores the node's tag as the new SafeClassPath.
    ''' </summary>
    Friend Sub SetSourceFilePathAfterLinking()
        Dim safeClassName As String

        If CustomizationWizardDialog.Instance.SafeClassPath = NOT_YET_LINKED Then
            If CustomizationWizardDialog.Instance.Customization.CustomizationType = "DataAccessClass" Then
                safeClassName = NamingPolicy.GetTableAccessClassFileName(CustomizationWizardDialog.Instance.TableName, AppInfoSettings.Current.GetCodeLanguageFromString())
            ElseIf CustomizationWizardDialog.Instance.Customization.CustomizationType = "SQLAccessClass" Then
                safeClassName = NamingPolicy.GetTableSqlAccessClassFileName(CustomizationWizardDialog.Instance.TableName, AppInfoSettings.Current.GetCodeLanguageFromString())
            End If
            CustomizationWizardDialog.Instance.SafeClassPath = FindPagePropertiesSourcePageText(DAL_NODE_TEXT, safeClassName)
        End If
    End Sub

    ''' <summary>
    ''' Reads through the loader cached under the "primary" key, so repeated lookups share one
    ''' loader instead of reloading definitions.
    ''' </summary>
    Friend Shared Function GetTableDefinition(ByVal tableName As String) As BaseClasses.Data.TableDefinition
        Dim tableDefinition As BaseClasses.Data.TableDefinition
        Dim tableDefinitionLoader As GalvaVik.Designer.TableDefinitionLoader

        ' Due to performance we need to cache the table definition.
        ' All objects in a single tree use the same cache.
        tableDefinitionLoader = CacheUtils.GetTableDefinitionLoader("primary")

        tableDefinition = tableDefinitionLoader.GetTableDefinition(tableName)

        Return tableDefinition
    End Function

    ''' <summary>
    ''' Finds the node at treeNodeText, then the child matching subNodeText. It marks that child as
    ''' the node for the dialog to select, and returns its Tag as text, which is used as a file
    ''' path. Returns "" when the child is not found.
    ''' </summary>
    Friend Shared Function FindPagePropertiesSourcePageText(ByVal treeNodeText As String, ByVal subNodeText As String) As String
        Dim targetNode As DesignerTreeNode = Main.MainForm.Instance.objTreeView.FindNodeByNodePath(treeNodeText)

        Dim pageNode As DesignerTreeNode = CType(targetNode.FindNode(subNodeText, True), DesignerTreeNode)

        If Not pageNode Is Nothing Then
            CustomizationWizardDialog.Instance.TreeNodeToSelect = pageNode
            Return pageNode.Tag.ToString()
        End If

        Return ""

    End Function

#Region "Private Utility Functions"

    Private Sub ShowSentinelNotFoundError(ByVal sentinelText As String)
        MessageBox.Show("Unable to find insertion point sentinel text:" + ControlChars.NewLine + sentinelText, "Customization Not Inserted", MessageBoxButtons.OK, MessageBoxIcon.Warning)
    End Sub

    ''' <summary>
    ''' Returns the index of the first occurrence at or after startPos, or -1 after showing which
    ''' sentinel was missing, so callers only need to test for -1.
    ''' </summary>
    Private Function FindSentinelPostionInText(ByVal fileContents As String, ByVal sentinel As String, ByVal startPos As Integer) As Integer

        Dim sentinelPosition As Integer

        sentinelPosition = fileContents.IndexOf(sentinel, startPos)

        If sentinelPosition = -1 Then
            ShowSentinelNotFoundError(sentinel)
            Return -1
        End If

        Return sentinelPosition

    End Function

    ''' <summary>
    ''' Stored on the main form so the dialog can reopen with the same size and position. Called on
    ''' cancel and after a successful finish.
    ''' </summary>
    Private Sub SaveSizeAndLocation()
        ' Save the size and location for this dialog.
        MainForm.Instance.CustomizationWizardSize = CustomizationWizardDialog.Instance.Size
        MainForm.Instance.CustomizationWizardLocation = CustomizationWizardDialog.Instance.Location
    End Sub

    ''' <summary>
    ''' Help is looked up by the current step and its upper-cased Name, so the step keys registered
    ''' in OnLoadSteps double as help topic keys.
    ''' </summary>
    Private Sub help_Click(ByVal sender As Object, ByVal e As EventArgs) Handles helpButton.Click
        HelpMenuHandler.ShowHelp(CurrentStep, BaseClasses.Utils.StringUtils.InvariantUCase(CurrentStep.Name))
    End Sub

    Protected Overloads Overrides Sub OnVideoClicked(ByVal e As EventArgs)
        ' The video button always opens the code customization video, whichever step is showing.
        HelpMenuHandler.ShowVideo("Video:CodeCustomization")
    End Sub

#End Region

End Class
End Namespace
