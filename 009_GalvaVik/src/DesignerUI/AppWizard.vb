Imports GalvaVik.Designer
Imports GalvaVik.Designer.SchemaManagement
Imports BaseClasses.Configuration

Namespace DesignerUI
''' <summary>
''' The Application Wizard. Its steps are kept under the names "Step0" to "Step7" (intro, page
''' style, database server, tables, database tuning, application type, application information
''' and languages), which the menus and AppWizardDlg pass to ViewStep. Finish hands the values of
''' the steps to a FinishProcessor, which creates or changes the application on its threads and
''' ends in FinalWork.
''' </summary>
Friend Class AppWizard
    Inherits TSWizards.BaseWizard

    Friend Enum EditMode
        NewApplication
        EditAppliction
    End Enum

    Friend Delegate Sub FinalWorkDelegate(ByVal predefinedMgr As PredefinedPageManger, ByVal startPage As Integer, _
        ByVal keepProcessing As Boolean, ByVal createAppEndSuccessfully As Boolean, ByVal runApp As Boolean, _
        ByVal pagesProcessed As Boolean, ByVal buildDlg As BuildStatusDialog, ByVal done As Threading.AutoResetEvent)
    Friend Delegate Sub ShowErrorMsgDelegate(ByVal errors As ArrayList, ByVal owner As Control)
    Friend Delegate Sub UpdateAppInfoForEditModeDelegate(ByVal languageChanged As Boolean, ByVal frameworkChanged As Boolean)

    ''' <summary>Raised when Finish starts the processing; the dialog closes on it.</summary>
    Friend Event FinishProcessingStarted()

    Friend Step0 As ApplicationIntroStep
    Friend Step1 As PageStyleStep
    Friend Step2 As DatabaseServerStep
    Friend Step3 As TableSelectionStep
    Friend Step4 As DatabaseTuningStep
    Friend Step5 As ApplicationType
    Friend Step6 As FinishStep
    Friend Step7 As LanguageSetupStep

    Friend appWizOpt As Button
    Friend lmsg As Label
    Friend lblSupportLink As LinkLabel

    Private _predefinedMgr As PredefinedPageManger

    Friend Property Mode() As EditMode
    ''' <summary>
    ''' The mode the application is built in: the starting mode, and EditAppliction once a new
    ''' application has been created on disk.
    ''' </summary>
    Friend Property BuildMode() As EditMode
    Friend Property AISettings() As AppInfoSettings
    Friend Property FinishProcessing() As Boolean
    Friend Property IsFinishRunning() As Boolean
    Friend Property StepToJumpTo() As TSWizards.BaseStep
    Friend Property NextStepIsJump() As Boolean
    Friend Property ShouldReinitialize() As Boolean

    Friend Sub New(ByVal mode As EditMode, ByVal initialVisibleStep As String, ByVal createNewConnection As Boolean)
        MyBase.New()
        Me.Mode = mode
        Me.BuildMode = mode
        ' Editing, the settings are the open application's (Shown sets them again): a wizard opened on
        ' a later step (File > New > Page opens on Step3) reads them before it is shown.
        If mode <> EditMode.NewApplication Then AISettings = AppInfoSettings.Current
        Me.FirstStepName = If(String.IsNullOrEmpty(initialVisibleStep), "Step0", initialVisibleStep)
        CreateOptionControls()
        CreateSteps()
    End Sub

    Friend ReadOnly Property CreatingNewApp() As Boolean
        Get
            Return Mode = EditMode.NewApplication
        End Get
    End Property

    Friend ReadOnly Property NextButton() As Button
        Get
            Return [next]
        End Get
    End Property

    Friend ReadOnly Property CancelButton() As Button
        Get
            Return cancel
        End Get
    End Property

    Friend ReadOnly Property SchemaMgr() As SchemaManager
        Get
            Return Designer.SchemaManagement.Common.SchemaMgr
        End Get
    End Property

    ''' <summary>Made on first use for the application folder, and kept for the wizard's life.</summary>
    Friend ReadOnly Property PredefinedMgr() As PredefinedPageManger
        Get
            If _predefinedMgr Is Nothing Then
                _predefinedMgr = New PredefinedPageManger(SharedUtils.GetApplicationDirectory(), Nothing)
            End If
            Return _predefinedMgr
        End Get
    End Property

    Friend ReadOnly Property SelectedTheme() As String
        Get
            Return Step1.SelectedTheme
        End Get
    End Property

    Friend ReadOnly Property IsRightToLeftLanguage() As Boolean
        Get
            Return Step7.IsRightToLeftLanguage
        End Get
    End Property

    Friend ReadOnly Property DefaultConnections() As DatabaseConnection()
        Get
            ' A wizard opened on a later step (File > New > Page opens on Step3) reads the servers
            ' from Step2, whose list is loaded when it is first shown.
            If Not Step2.IsVisibleOnce Then Step2.OnShowStep(Nothing)
            Return Step2.DefaultConnections
        End Get
    End Property

    ''' <summary>
    ''' A copy of the default connection to the table's server (the first connection when none
    ''' names it), so callers may set the database name on it.
    ''' </summary>
    Friend Function DefaultConnection(ByVal table As DatabaseTable) As DatabaseConnection
        Dim connections As DatabaseConnection() = DefaultConnections
        If connections Is Nothing OrElse connections.Length = 0 Then Return Nothing
        For Each conn As DatabaseConnection In connections
            If String.Equals(conn.DatabaseServer, table.DatabaseServer, StringComparison.InvariantCultureIgnoreCase) Then
                Return New DatabaseConnection(conn)
            End If
        Next
        Return New DatabaseConnection(connections(0))
    End Function

    Friend ReadOnly Property AppName() As String
        Get
            Return Step6.AppName
        End Get
    End Property

    Friend ReadOnly Property AppNameSpace() As String
        Get
            Return Step6.txtAppNamespace.Text
        End Get
    End Property

    Friend ReadOnly Property DirectoryName() As String
        Get
            Return Step6.DirectoryName
        End Get
    End Property

    Friend ReadOnly Property Formatting() As String
        Get
            Return Step7.Formatting
        End Get
    End Property

    Friend ReadOnly Property Messages() As String
        Get
            Return Step7.Messages
        End Get
    End Property

    ''' <summary>The table definitions of the tables chosen in the tables step.</summary>
    Friend Function GetSelectedTableDefinitions() As List(Of XmlTableDefinition)
        Dim result As New List(Of XmlTableDefinition)
        For Each tableToMan As TableToManage In Step3.GetTableProcessList()
            Dim tableDef As XmlTableDefinition = SchemaMgr.GetCurrentlyLinkedTableDefinition(tableToMan.TableName)
            If tableDef IsNot Nothing Then result.Add(tableDef)
        Next
        Return result
    End Function

    ''' <summary>Whether the selected theme offers a page type (by page type or display name).</summary>
    Friend Function IsPageTypeEnabledForTheme(ByVal pageType As String) As Boolean
        Dim templates As PanelTemplate() = PanelTemplateManager.GetStandardPageDefinitionTemplates(SelectedTheme)
        If templates Is Nothing Then Return False
        For Each template As PanelTemplate In templates
            If String.Equals(template.PageType, pageType, StringComparison.InvariantCultureIgnoreCase) OrElse _
               String.Equals(template.DisplayName, pageType, StringComparison.InvariantCultureIgnoreCase) Then
                Return True
            End If
        Next
        Return False
    End Function

#Region "Steps"

    Private Sub CreateSteps()
        Dim editing As Boolean = Not CreatingNewApp
        Step0 = New ApplicationIntroStep(editing)
        Step1 = New PageStyleStep(editing)
        Step2 = New DatabaseServerStep(editing)
        Step3 = New TableSelectionStep(editing)
        Step4 = New DatabaseTuningStep(editing)
        Step5 = New ApplicationType(editing)
        Step6 = New FinishStep(editing)
        Step7 = New LanguageSetupStep(editing, CreatingNewApp)

        AddStep("Step0", Step0, Main.MainForm.LoadImageResource("InformationSelection.gif"), Main.MainForm.LoadImageResource("InformationSelectionDisabled.gif"), "Intro", True)
        AddStep("Step1", Step1, Main.MainForm.LoadImageResource("ThemeSelection.gif"), Main.MainForm.LoadImageResource("ThemeSelectionDisabled.gif"), "Page Style", editing)
        AddStep("Step2", Step2, Main.MainForm.LoadImageResource("DatabaseSelection.gif"), Main.MainForm.LoadImageResource("DatabaseSelectionDisabled.gif"), "Database", editing)
        AddStep("Step3", Step3, Main.MainForm.LoadImageResource("TableSelection.gif"), Main.MainForm.LoadImageResource("TableSelectionDisabled.gif"), "Tables", editing)
        AddStep("Step4", Step4, Main.MainForm.LoadImageResource("TableSelection.gif"), Main.MainForm.LoadImageResource("TableSelectionDisabled.gif"), "Keys", editing)
        AddStep("Step5", Step5, Main.MainForm.LoadImageResource("InformationSelection.gif"), Main.MainForm.LoadImageResource("InformationSelectionDisabled.gif"), "Type", editing)
        AddStep("Step6", Step6, Main.MainForm.LoadImageResource("InformationSelection.gif"), Main.MainForm.LoadImageResource("InformationSelectionDisabled.gif"), "Application", editing)
        AddStep("Step7", Step7, Main.MainForm.LoadImageResource("FinishStep.gif"), Main.MainForm.LoadImageResource("FinishStepDisabled.gif"), "Languages", editing)

        Dim order As String() = {"Step0", "Step1", "Step2", "Step3", "Step4", "Step5", "Step6", "Step7"}
        For i As Integer = 0 To order.Length - 1
            Dim s As TSWizards.BaseStep = GetStep(order(i))
            s.PreviousStep = If(i > 0, order(i - 1), "")
            s.NextStep = If(i < order.Length - 1, order(i + 1), "")
        Next
        Step7.IsFinish = True
    End Sub

    Friend Function GetStep(ByVal name As String) As TSWizards.BaseStep
        Return CType(Steps(name), TSWizards.BaseStep)
    End Function

    ''' <summary>
    ''' Shows a step by name; "Step2" with createNewConnection opens the new-connection form of the
    ''' database server step first. The dialog calls it when it becomes visible, with the step and
    ''' flag it was given.
    ''' </summary>
    Friend Sub ViewStep(ByVal stepName As String, ByVal createNewConnection As Boolean)
        Dim s As TSWizards.BaseStep = GetStep(stepName)
        If s Is Nothing Then Return
        FirstStepName = stepName
        If s Is Step2 AndAlso createNewConnection Then Step2.MenuHandler(True)
        EnableStep(s)
        JumpToStep(s)
    End Sub

    ''' <summary>Every app wizard step shows its controls afresh the next time the wizard opens.</summary>
    Friend Sub ClearVisibleOnce()
        For Each s As Object In Steps.Values
            Dim appStep As BaseAppWizardStep = TryCast(s, BaseAppWizardStep)
            If appStep IsNot Nothing Then appStep.IsVisibleOnce = False
        Next
    End Sub

    ''' <summary>Forces each step to reload its controls from the application being edited.</summary>
    Friend Sub RefreshObjects()
        For Each s As Object In Steps.Values
            Dim appStep As BaseAppWizardStep = TryCast(s, BaseAppWizardStep)
            If appStep IsNot Nothing Then
                appStep.IsEditMode = Not CreatingNewApp
                appStep.ForceInitialize = True
            End If
        Next
    End Sub

    Friend Sub ShowBreadCrumbs(ByVal show As Boolean)
        breadCrumbPanel.Visible = show
    End Sub

#End Region

#Region "Buttons"

    Private Sub CreateOptionControls()
        appWizOpt = New Button()
        appWizOpt.Name = "appWizOpt"
        appWizOpt.Text = "&Options..."
        appWizOpt.Size = New Size(75, 23)
        appWizOpt.Location = New Point(90, 8)
        appWizOpt.Anchor = AnchorStyles.Top Or AnchorStyles.Left
        AddHandler appWizOpt.Click, AddressOf appWizOpt_Click

        lmsg = New Label()
        lmsg.Name = "lmsg"
        lmsg.AutoSize = True
        lmsg.ForeColor = Color.Red
        lmsg.Location = New Point(170, 13)
        lmsg.Visible = False

        lblSupportLink = New LinkLabel()
        lblSupportLink.Name = "lblSupportLink"
        lblSupportLink.AutoSize = True
        lblSupportLink.Text = "Support"
        lblSupportLink.Location = New Point(170, 13)
        AddHandler lblSupportLink.LinkClicked, AddressOf lblSupportLink_LinkClicked

        bottomPanel.Controls.AddRange(New Control() {appWizOpt, lmsg, lblSupportLink})
    End Sub

    Private Sub appWizOpt_Click(ByVal sender As Object, ByVal e As EventArgs)
        BuildMenuHandler.ApplicationOptions(CreatingNewApp, AISettings, False, CreatingNewApp)
    End Sub

    Private Sub lblSupportLink_LinkClicked(ByVal sender As Object, ByVal e As LinkLabelLinkClickedEventArgs)
        InvokeHelp()
    End Sub

    ''' <summary>Help on the current step, under the key "AppWizard" and the step name.</summary>
    Friend Sub InvokeHelp()
        Dim key As String = "AppWizard"
        If CurrentStep IsNot Nothing Then key &= CurrentStep.Name
        HelpMenuHandler.ShowHelp(Me, key)
    End Sub

    Protected Overrides Sub OnHelpClicked(ByVal e As EventArgs)
        InvokeHelp()
    End Sub

    ''' <summary>Lets the steps and the dialog run the same cancel path as the button.</summary>
    Friend Sub CancelClicked()
        OnCancelClicked(EventArgs.Empty)
    End Sub

    ''' <summary>
    ''' Finish: the current step validates itself, then the values of the steps go to a
    ''' FinishProcessor, and the dialog closes while it runs.
    ''' </summary>
    Protected Overrides Sub OnFinishClicked(ByVal e As EventArgs)
        If IsFinishRunning Then Return
        Dim validation As New System.ComponentModel.CancelEventArgs()
        If CurrentStep IsNot Nothing Then CurrentStep.OnValidateStep(validation)
        If validation.Cancel Then Return

        FinishProcessing = True
        IsFinishRunning = True
        Cursor = Cursors.WaitCursor
        ' A wizard opened on a later step (File > New > Page, New Database Server Connection) never showed the
        ' application step: it takes the application's own values, as on its first show.
        If Not Step6.IsVisibleOnce Then Step6.OnShowStep(Nothing)
        Dim settings As DesignerSettings = DesignerSettings.Current
        Dim processor As New FinishProcessor(CreatingNewApp, Me, _
            settings.CodeLanguage, settings.FrameworkVersion, _
            Step6.AppName, Step6.txtAppNamespace.Text, Step6.ApplicationTypeName, Step6.txtAppDirectory.Text, Step6.txtAppVirtualDirectory.Text, _
            Step7.Formatting, Step7.Messages, Step7.IsRightToLeftLanguage, settings.CompilerValue, _
            settings.GenerateStoredProcedures, settings.GenerateEntityFramework, _
            Step7.MultiLingual, Step7.SelectedLanguages, SelectedTheme, _
            Step3.GetTableProcessList(), Nothing, Step3.GetPagesPerTableToBuild(), _
            Step1.ProcessThemeChange, _
            AddressOf FinalWork, AddressOf ShowErrorMsg, AddressOf UpdateAppInfoForEditMode, _
            New BuildStatusDialog(), True, AISettings.GetVSForSolutionFileSetting(), Step6.SharePointTypeName)
        RaiseEvent FinishProcessingStarted()
        ' The processing waits on work it hands to the main form's thread, so it runs on a thread of its own.
        Dim worker As New Threading.Thread(AddressOf processor.Start)
        worker.SetApartmentState(Threading.ApartmentState.STA)
        worker.Start()
    End Sub

#End Region

#Region "Finish callbacks"

    ''' <summary>
    ''' Runs on the main form's thread when the processing ends. A successful new application is
    ''' edited from now on; when pages were made and the application is to run, it is built, and
    ''' the build signals done; otherwise done is signalled here.
    ''' </summary>
    Friend Sub FinalWork(ByVal predefinedMgr As PredefinedPageManger, ByVal startPage As Integer, _
        ByVal keepProcessing As Boolean, ByVal createAppEndSuccessfully As Boolean, ByVal runApp As Boolean, _
        ByVal pagesProcessed As Boolean, ByVal buildDlg As BuildStatusDialog, ByVal done As Threading.AutoResetEvent)
        FinishProcessing = False
        IsFinishRunning = False
        Cursor = Cursors.Default
        If createAppEndSuccessfully AndAlso CreatingNewApp Then BuildMode = EditMode.EditAppliction
        If keepProcessing AndAlso runApp AndAlso pagesProcessed Then
            Main.MainForm.Instance.ProcessBuildApplicationOnAppwiz(buildDlg, Me, done)
        ElseIf done IsNot Nothing Then
            done.Set()
        End If
    End Sub

    Friend Sub ShowErrorMsg(ByVal errors As ArrayList, ByVal owner As Control)
        FinishProcessing = False
        IsFinishRunning = False
        Cursor = Cursors.Default
        If errors IsNot Nothing AndAlso errors.Count > 0 Then
            WizardUtils.ShowErrors(owner, "Application Wizard", errors)
        End If
    End Sub

    ''' <summary>After a change of code language or framework, the settings are read again from the application.</summary>
    Friend Sub UpdateAppInfoForEditMode(ByVal languageChanged As Boolean, ByVal frameworkChanged As Boolean)
        AISettings = AppInfoSettings.Current
        If languageChanged OrElse frameworkChanged Then RefreshObjects()
    End Sub

#End Region

End Class
End Namespace
