' Runs a deployment wizard: the user picks a deployment type, passes a prerequisite check, fills
' in target-specific settings and finishes. Each step object is created once and registered with
' the base wizard under a fixed name ("Intro", "Step0", "Step0Prerequisite", "Step2",
' "Step2cloud", "Step2settings", "Step3"). The radio button chosen on the type step decides which
' middle step is loaded and how the NextStep and PreviousStep names chain the steps together. The
' navigation overrides recompute Finish and re-gate the prerequisite step. Clicking Finish checks
' the licence, then validates, then saves. Helper routines run shell commands and inspect the
' installation to report tooling prerequisites.
Imports GalvaVik.Designer
Imports GalvaVik.Designer.Cdf.Constants
Imports GalvaVik.DesignerUI.Main
Imports System.Threading
Imports System.IO

Namespace DesignerUI
  ''' <summary>
  ''' Implements IDeploymentSettings by reading values straight from the step objects, so those
  ''' properties reflect whatever the steps hold at the moment they are read.
  ''' </summary>
  Public Class DeploymentWizard
    Inherits TSWizards.BaseWizard
    Implements GalvaVik.Designer.IDeploymentSettings

    'Wizard Steps
    Private _introStep As DeploymentIntroStep
    ''' <summary>
    ''' The deployment-type step; its DeploymentType value and radio buttons drive the branching in
    ''' step setup, validation, licensing, saving and the info texts.
    ''' </summary>
    Private _step0 As DeploymentTypeStep
    ''' <summary>
    ''' Registered as "Step0Prerequisite"; it is inserted into the chain only when
    ''' DeploymentPrerequisiteStep.Instance.EnableNext is False, except for iOS.
    ''' </summary>
    Private _step0Prerequisite As DeploymentPrerequisiteStep
    ''' <summary>
    ''' Middle steps are registered as "Step2" (local server), "Step2cloud" and "Step2settings". The
    ''' strings assigned to NextStep and PreviousStep must match these names exactly.
    ''' </summary>
    Private _step2 As PublishToLocalServerStep
    Private _step2cloud As CloudStep
    Private _step2settings As DeploymentSettingsStep
    ''' <summary>
    ''' The final step, registered as "Step3". Every branch loader re-adds it, and it is the only
    ''' step on which Finish is enabled.
    ''' </summary>
    Private _step3 As DeploymentFinishStep

    ''' <summary>
    ''' The hosting dialog. OnFinishClicked sets its DialogResult to Cancel when the licence check
    ''' fails and to None when validation fails, which keeps the modal dialog open.
    ''' </summary>
    Private _parentDlg As Form
    ''' <summary>
    ''' Shared target for ExecuteCommand(command, waitTime): standard output goes to FileDir + "\" +
    ''' FileName and error lines to error.txt in FileDir, so both must be set before that call.
    ''' </summary>
    Public Shared FileDir As String = ""
    Public Shared FileName As String = ""
    ''' <summary>
    ''' Exposes the base wizard's buttons to other classes in the assembly without exposing the base
    ''' members themselves.
    ''' </summary>
    Friend ReadOnly Property WizardNextButton() As Control
      Get
        Return [Next]
      End Get
    End Property

    Friend ReadOnly Property WizardCancelButton() As Control
      Get
        Return Cancel
      End Get
    End Property

    Friend ReadOnly Property WizardFinishButton() As Control
      Get
        Return Finish
      End Get
    End Property

    ''' <summary>
    ''' Each step is instantiated once here. The Load and Remove routines add and remove these same
    ''' instances by name rather than creating new ones.
    ''' </summary>
    Private Sub CreateSteps()
      _introStep = New DeploymentIntroStep()
      _step0 = New DeploymentTypeStep()
      _step0Prerequisite = New DeploymentPrerequisiteStep()
      _step2 = New PublishToLocalServerStep()
      _step2cloud = New CloudStep()
      _step2settings = New DeploymentSettingsStep()
      _step3 = New DeploymentFinishStep()
    End Sub

    ''' <summary>
    ''' The parent dialog is stored first so that OnFinishClicked can later change its DialogResult.
    ''' </summary>
    Friend Sub New(ByVal parentDlg As Form)
      MyBase.New()
      _parentDlg = parentDlg

      ' This call is required by the Windows Form Designer.
      InitializeComponent()

      ' add any initialization after the InitializeComponent() call
      Finish.DialogResult = DialogResult.OK

      ' The steps must exist before the base wizard raises LoadSteps, because OnLoadSteps passes
      ' these instances to AddStep.
      CreateSteps()
      AddHandler LoadSteps, AddressOf OnLoadSteps

      ' The mnemonic is added only when the caption is exactly "Finish", so any other caption text
      ' is left as it is.
      If Finish.Text = "Finish" Then
        Finish.Text = "&Finish"
      End If

    End Sub

    ''' <summary>
    ''' Re-initialises the wizard for the currently checked type. Replacing MessageList with an
    ''' empty dictionary forces EnableDisablePrerequisite to rerun ValidatePrerequisites. Local
    ''' publishing loads the "Step2" branch, cloud loads "Step2cloud", and Android and iOS both load
    ''' "Step2settings"; any other choice (deployment folder, MSI and so on) keeps the current steps
    ''' and only rewires them.
    ''' </summary>
    Friend Sub DeploymentStepsInit()
      DeploymentPrerequisiteStep.Instance.MessageList = New Dictionary(Of String, Boolean)()
      If _step0.rbtnPublishToLocal.Checked Then
        SetupSteps_234()
      ElseIf _step0.rbtnCloud.Checked Then
        SetupSteps_2cloud34()
      ElseIf _step0.rbtnAndroid.Checked Then
        SetupSteps_2settings34()
      ElseIf _step0.rbtniOS.Checked Then
        SetupSteps_2settings34()
      Else
        SetupSteps_0134()
      End If

      ' The app URL is seeded from the stored per-platform option ("iOSURL" or "AndroidURL", Large
      ' device size) when it is non-empty, and cleared otherwise. This check reads the type
      ' through DeploymentWizardDialog rather than _step0.
      If DeploymentWizardDialog.Instance.CurrentWizard.DeploymentType = DeploymentTypes.CreateiOSApplication Then
        If Not String.IsNullOrEmpty(CStr(AppInfoSettings.Current.GetOptionValue("iOSURL", "", DeviceSizeEnum.Large))) Then
          DeploymentSettingsStep.Instance.AppURL = CStr(AppInfoSettings.Current.GetOptionValue("iOSURL", "", DeviceSizeEnum.Large))
        Else
          DeploymentSettingsStep.Instance.AppURL = String.Empty
        End If
      ElseIf DeploymentWizardDialog.Instance.CurrentWizard.DeploymentType = DeploymentTypes.CreateAndroidApplication Then
        If Not String.IsNullOrEmpty(CStr(AppInfoSettings.Current.GetOptionValue("AndroidURL", "", DeviceSizeEnum.Large))) Then
          DeploymentSettingsStep.Instance.AppURL = CStr(AppInfoSettings.Current.GetOptionValue("AndroidURL", "", DeviceSizeEnum.Large))
        Else
          DeploymentSettingsStep.Instance.AppURL = String.Empty
        End If
      Else
        DeploymentSettingsStep.Instance.AppURL = String.Empty
      End If

      ' The REST host and server URL are cleared on every initialisation, whatever type is chosen.
      BaseClasses.Configuration.ApplicationSettings.Current.RestfulHost = String.Empty
      DeploymentSettingsStep.Instance.ServerURL = String.Empty
    End Sub

    ''' <summary>
    ''' Goes through the base cancel handling. SaveSettings is reached only from OnFinishClicked, so
    ''' nothing is persisted on this path.
    ''' </summary>
    Friend Sub CloseFormWithoutSaving()
      OnCancelClicked(EventArgs.Empty)
    End Sub

    ''' <summary>
    ''' Maps the current step object to a help topic key. The intro and type steps share "step1",
    ''' and the local-server and settings steps share "step3"; an unmatched step shows no help.
    ''' </summary>
    Protected Overrides Sub OnHelpClicked(ByVal e As System.EventArgs)
      Dim currStep As TSWizards.BaseStep = GetCurrentStep()

      If currStep Is _introStep Then ' intro
        HelpMenuHandler.ShowHelp(Me, "DeploymentWizard_step1")
      ElseIf currStep Is _step0 Then ' step1
        HelpMenuHandler.ShowHelp(Me, "DeploymentWizard_step1")
      ElseIf currStep Is _step0Prerequisite Then ' Prerequisites
        HelpMenuHandler.ShowHelp(Me, "DeploymentWizard_step2")
      ElseIf currStep Is _step2 Then ' step3
        HelpMenuHandler.ShowHelp(Me, "DeploymentWizard_step3")
      ElseIf currStep Is _step2cloud Then ' step3cloud
        HelpMenuHandler.ShowHelp(Me, "DeploymentWizard_step3cloud")
      ElseIf currStep Is _step2settings Then ' Configuration Settings
        HelpMenuHandler.ShowHelp(Me, "DeploymentWizard_step3")
      ElseIf currStep Is _step3 Then ' step5
        HelpMenuHandler.ShowHelp(Me, "DeploymentWizard_step5")
      End If
    End Sub

    ''' <summary>
    ''' Lets other classes in the assembly trigger the same step-dependent help as the Help button.
    ''' </summary>
    Friend Sub RequestHelp(ByVal e As EventArgs)
      OnHelpClicked(e)
    End Sub

    ''' <summary>
    ''' The order matters: the licence check comes first and cancels the dialog, validation second
    ''' keeps it open (result None) so the user can correct input, and only then are settings saved.
    ''' </summary>
    Protected Overrides Sub OnFinishClicked(ByVal e As System.EventArgs)
      If Not CheckLicense() Then
        _parentDlg.DialogResult = DialogResult.Cancel
        Return
      End If
      If Not ValidateSteps() Then
        _parentDlg.DialogResult = DialogResult.None
        Return
      End If
      SaveSettings()
    End Sub

    ''' <summary>
    ''' Shows the same video key whichever step is current.
    ''' </summary>
    Protected Overrides Sub OnVideoClicked(ByVal e As System.EventArgs)
      HelpMenuHandler.ShowVideo("Video:RoleBasedSecurity")
    End Sub

    Public ReadOnly Property DeploymentType() As DeploymentTypes Implements IDeploymentSettings.DeploymentType
      Get
        Return _step0.DeploymentType
      End Get
    End Property

    ''' <summary>
    ''' Always read from the cloud step, even when another deployment type is selected.
    ''' </summary>
    Public ReadOnly Property FtpPassword() As String Implements IDeploymentSettings.FtpPassword
      Get
        Return _step2cloud.Password
      End Get
    End Property

    ''' <summary>
    ''' Builds two lines: the type step's InfoText, then one target-specific path or file name. For
    ''' example, PublishToCloud yields InfoText + CRLF + FTPServerPath + CRLF. Types without a case
    ''' (for example SharePoint is covered, iOS is covered, others are not) return only the first
    ''' line.
    ''' </summary>
    Public ReadOnly Property GetDeploymentInfo() As String Implements IDeploymentSettings.GetDeploymentInfo
      Get
        Dim retVal As String = _step0.InfoText + vbCrLf

        Select Case _step0.DeploymentType
          Case DeploymentTypes.PublishToLocalServer
            retVal += _step2.ServerPath + vbCrLf
          Case DeploymentTypes.MSIInstaller
            retVal += CommonUtils.GetMSIFileName() + vbCrLf
          Case DeploymentTypes.SharePointInstaller
            retVal += CommonUtils.GetSharePointSolutionFileName() + vbCrLf
          Case DeploymentTypes.PublishToCloud
            retVal += _step2cloud.FTPServerPath + vbCrLf
          Case DeploymentTypes.CreateDeploymentFolder
            retVal += _step3.CurrFolderPath + vbCrLf
          Case DeploymentTypes.CreateAndroidApplication
            retVal += _step3.CurrFolderPath + vbCrLf
          Case DeploymentTypes.CreateiOSApplication
            retVal += _step3.CurrFolderPath + vbCrLf
        End Select

        Return retVal
      End Get
    End Property

    ''' <summary>
    ''' Finish-page text. MSI and SharePoint get a heading plus an indented file name, local and
    ''' cloud publishing get their step's InfoText, and Android gets only a heading. The finish
    ''' step's InfoText is then appended in every case, followed by a blank line.
    ''' </summary>
    Public ReadOnly Property GetFinishStepInfo() As String
      Get
        Dim retval As String
        Select Case _step0.DeploymentType
          Case DeploymentTypes.MSIInstaller
            retval = "Deployment installer file:" + vbCrLf
            retval = retval + "    " + CommonUtils.GetMSIFileName() + vbCrLf + vbCrLf
          Case DeploymentTypes.SharePointInstaller
            retval = "SharePoint solution package file:" + vbCrLf
            retval = retval + "    " + CommonUtils.GetSharePointSolutionFileName() + vbCrLf + vbCrLf
          Case DeploymentTypes.PublishToLocalServer
            retval = retval + _step2.InfoText + vbCrLf + vbCrLf
          Case DeploymentTypes.PublishToCloud
            retval = retval + _step2cloud.InfoText + vbCrLf + vbCrLf
          Case DeploymentTypes.CreateAndroidApplication
            retval = "Android application package file:" + vbCrLf
        End Select
        retval = retval + _step3.InfoText + vbCrLf + vbCrLf
        Return retval
      End Get
    End Property

    ''' <summary>
    ''' Tells whether a step belongs to the path for the chosen type. Steps are matched by comparing
    ''' hash codes. The type step and the finish step are always required. For example, with
    ''' PublishToCloud, _step2cloud returns True and _step2 returns False. For
    ''' CreateDeploymentFolder, the settings step counts only when RestfulEnabled is set.
    ''' </summary>
    Public Function IsRquired(ByVal stepx As TSWizards.BaseStep) As Boolean

      If stepx.GetHashCode = _step0.GetHashCode Then
        Return True
      End If

      If stepx.GetHashCode = _step3.GetHashCode Then
        Return True
      End If

      Select Case _step0.DeploymentType
        Case DeploymentTypes.CreateDeploymentFolder

          If BaseClasses.Configuration.ApplicationSettings.Current.RestfulEnabled Then
            If stepx.GetHashCode = _step2settings.GetHashCode Then
              Return True
            End If
          End If

        Case DeploymentTypes.PublishToLocalServer
          If stepx.GetHashCode = _step2.GetHashCode Then
            Return True
          End If

        Case DeploymentTypes.PublishToCloud
          If stepx.GetHashCode = _step2cloud.GetHashCode Then
            Return True
          End If

        Case DeploymentTypes.CreateAndroidApplication
          If stepx.GetHashCode = _step2settings.GetHashCode Then
            Return True
          End If

        Case DeploymentTypes.CreateiOSApplication
          If stepx.GetHashCode = _step2settings.GetHashCode Then
            Return True
          End If
      End Select

      Return False
    End Function
    ''' <summary>
    ''' The type and finish steps always save. The local and cloud steps save only for their own
    ''' type; the settings step is not saved here. AppInfoSettings is persisted last so that it
    ''' includes what the steps wrote.
    ''' </summary>
    Private Sub SaveSettings()
      _step0.SaveSettings()
      Select Case _step0.DeploymentType
        Case DeploymentTypes.PublishToLocalServer
          _step2.SaveSettings()
        Case DeploymentTypes.PublishToCloud
          _step2cloud.SaveSettings()
      End Select

      _step3.SaveSettings()
      AppInfoSettings.Current.SaveAppSettings()
    End Sub

    ''' <summary>
    ''' After the base navigation, Finish is enabled only on the final step. Landing on the
    ''' prerequisite step re-applies its gating of Next and the later breadcrumbs. OnNextClicked and
    ''' OnBackClicked repeat the same two checks.
    ''' </summary>
    Public Overrides Sub JumpToStep(stepToJumpTo As TSWizards.BaseStep)
      MyBase.JumpToStep(stepToJumpTo)

      If EnableDisableFinishButton() Then
        FinishEnabled = True
      Else
        FinishEnabled = False
      End If

      If CurrentStep Is _step0Prerequisite Then
        SetupOnDeploymentPrerequisiteStep()
      End If

    End Sub

    ''' <summary>
    ''' Same post-navigation checks as JumpToStep, applied after the base class has moved forward.
    ''' </summary>
    Protected Overrides Sub OnNextClicked(e As EventArgs)
      MyBase.OnNextClicked(e)

      If EnableDisableFinishButton() Then
        FinishEnabled = True
      Else
        FinishEnabled = False
      End If

      If CurrentStep Is _step0Prerequisite Then
        SetupOnDeploymentPrerequisiteStep()
      End If
    End Sub

    ''' <summary>
    ''' Same post-navigation checks, applied after moving backwards.
    ''' </summary>
    Protected Overrides Sub OnBackClicked(e As EventArgs)
      MyBase.OnBackClicked(e)
      If EnableDisableFinishButton() Then
        FinishEnabled = True
      Else
        FinishEnabled = False
      End If
      If CurrentStep Is _step0Prerequisite Then
        SetupOnDeploymentPrerequisiteStep()
      End If
    End Sub

    ''' <summary>
    ''' True only while the current step is the finish step.
    ''' </summary>
    Private Function EnableDisableFinishButton() As Boolean
      If CurrentStep Is _step3 Then
        Return True
      End If
      Return False
    End Function

    ''' <summary>
    ''' Dispatches to the readiness check for the chosen type. Types without a case, such as iOS,
    ''' pass with True. Each check shows its own message and moves the wizard to the offending step.
    ''' </summary>
    Private Function ValidateSteps() As Boolean
      Dim retVal As Boolean = True

      Select Case _step0.DeploymentType
        Case DeploymentTypes.MSIInstaller
          retVal = ReadyToGenerateMSI()

        Case DeploymentTypes.PublishToLocalServer
          ' A wait cursor is shown for the duration of the local-server readiness check, then the
          ' default cursor is set back.
          Cursor = Cursors.WaitCursor
          retVal = ReadyToPublishToLocalServer()
          Cursor = Cursors.Default

        Case DeploymentTypes.SharePointInstaller
          retVal = ReadyToForSharePoint()

        Case DeploymentTypes.PublishToCloud
          retVal = ReadyToPublishToCloud()

        Case DeploymentTypes.CreateDeploymentFolder
          retVal = ReadyToCreateDeploymentFolder()

        Case DeploymentTypes.CreateAndroidApplication
          retVal = ReadyToCreateAndroidApp()
      End Select

      Return retVal
    End Function

    ''' <summary>
    ''' Runs the general folder checks first. Next, an invalid cloud step shows its error and
    ''' returns to that step. A missing password asks a Yes/No question that defaults to No;
    ''' answering No also returns to the cloud step.
    ''' </summary>
    Private Function ReadyToPublishToCloud() As Boolean
      If Not ReadyToCreateDeploymentFolder() Then
        Return False
      End If

      If Not _step2cloud.Valid Then
        MessageBox.Show(_step2cloud.ErrorMsg, _step2cloud.Title, MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1)
        SetCurrentStep(_step2cloud, StepDirection.Forwards)
        Return False
      End If

      If Not _step2cloud.ValidPassword Then
        If MessageBox.Show("Would you like to connect without a password?", _step2cloud.Title, MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = DialogResult.No Then
          SetCurrentStep(_step2cloud, StepDirection.Forwards)
          Return False
        End If
      End If
      Return True
    End Function
    ''' <summary>
    ''' The SharePoint check delegates to the MSI check, which delegates to the deployment-folder
    ''' check, so all three currently apply the same conditions.
    ''' </summary>
    Private Function ReadyToForSharePoint() As Boolean

      If Not ReadyToGenerateMSI() Then
        Return False
      End If

      Return True
    End Function
    Private Function ReadyToGenerateMSI() As Boolean
      If Not ReadyToCreateDeploymentFolder() Then
        Return False
      End If
      Return True
    End Function
    ''' <summary>
    ''' Gives the same result as ReadyToCreateAndroidApp but discards the collected message.
    ''' </summary>
    Private Function ReadyToGenerateAndroidApp() As Boolean
      If Not ReadyToCreateAndroidApp() Then
        Return False
      End If
      Return True
    End Function

    ''' <summary>
    ''' Runs the general folder checks, then the local-server step's own validation. On failure it
    ''' shows the step's error and moves to that step.
    ''' </summary>
    Private Function ReadyToPublishToLocalServer() As Boolean
      If Not ReadyToCreateDeploymentFolder() Then
        Return False
      End If

      If Not _step2.Valid Then 'We need to validate server here
        MessageBox.Show(_step2.ErrorMsg, _step2.Title, MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1)
        SetCurrentStep(_step2, StepDirection.Forwards)
        Return False
      End If

      Return True
    End Function

    ''' <summary>
    ''' Shared base check. An invalid type step shows its message only when ErrorMsg is non-empty.
    ''' The tooling check shows its own dialog. Both failures send the user back to the type step.
    ''' </summary>
    Private Function ReadyToCreateDeploymentFolder() As Boolean
      If Not _step0.Valid Then
        If Not String.IsNullOrEmpty(_step0.ErrorMsg) Then
          MessageBox.Show(_step0.ErrorMsg, _step0.Title, MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1)
        End If
        SetCurrentStep(_step0, StepDirection.Forwards)
        Return False
      End If

      If Not WebDeploymentInstalled() Then
        SetCurrentStep(_step0, StepDirection.Forwards)
        Return False
      End If

      Return True
    End Function
    ''' <summary>
    ''' Probes for three tools with the cmd "where" command and collects one message. Each tool that
    ''' is not found adds a paragraph separated by CRLF. Any text "where" writes to standard error
    ''' is appended verbatim instead. The result is True only when nothing was collected.
    ''' </summary>
    Public Function ReadyToCreateAndroidApp(Optional ByRef _errorMsg As String = "") As Boolean
      Dim output As String
      Dim errorMessage As String
      _errorMsg = ""
      ' output and errorMessage are ByRef and overwritten by each probe, so every check reads only
      ' its own command's result.
      ExecuteCommandUsingCommandPrompt("where javac", output, errorMessage)
      If String.IsNullOrEmpty(errorMessage) Then
        ' The match is a case-insensitive substring test on the full "where" output, so any listed
        ' path containing the file name counts as found.
        If Not output.ToLower.Contains("javac.exe") Then
          _errorMsg = "JDK installation is required to create an Android application."
          _errorMsg = _errorMsg + vbCrLf + "JDK is not installed on this machine."

          _errorMsg = _errorMsg + vbCrLf + "The program can be downloaded from: http://docs.oracle.com/javase/7/docs/webnotes/install/windows/jdk-installation-windows.html Please set JAVA_HOME and PATH environment variables after installation. "
        End If

      Else
        _errorMsg = _errorMsg + errorMessage
      End If

      ExecuteCommandUsingCommandPrompt("where Android", output, errorMessage)
      If String.IsNullOrEmpty(errorMessage) Then
        If Not output.ToLower.Contains("android.bat") Then
          ' The first missing tool starts the message, and later ones are prefixed with CRLF, so
          ' the text never begins with a blank line.
          If String.IsNullOrEmpty(_errorMsg) Then
            _errorMsg = "Android SDK installation is required to create an Android application."
          Else
            _errorMsg = _errorMsg + vbCrLf + "Android SDK installation is required to create an Android application."
          End If
          _errorMsg = _errorMsg + vbCrLf + "Android SDK is not installed on this machine."

          _errorMsg = _errorMsg + vbCrLf + "The program can be downloaded from: https://developer.android.com/sdk/index.html Please set PATH environment variable for tools and platform-tools after installation. "
        End If
      Else
        _errorMsg = _errorMsg + errorMessage
      End If

      ExecuteCommandUsingCommandPrompt("where Ant", output, errorMessage)
      If String.IsNullOrEmpty(errorMessage) Then
        If Not output.ToLower.Contains("ant.bat") Then
          If String.IsNullOrEmpty(_errorMsg) Then
            _errorMsg = "Apache Ant installation is required to create an Android application."
          Else
            _errorMsg = _errorMsg + vbCrLf + "Apache Ant installation is required to create an Android application."
          End If
          _errorMsg = _errorMsg + vbCrLf + "Ant is not installed on this machine."

          _errorMsg = _errorMsg + vbCrLf + "The program can be downloaded from: http://ant.apache.org/ Please set ANT_HOME and PATH environment variable for Ant after installation. Also make sure to download binary source for Ant."

        End If
      Else
        _errorMsg = _errorMsg + errorMessage
      End If
      If String.IsNullOrEmpty(_errorMsg) Then
        Return True
      Else
        Return False
      End If
    End Function
    ''' <summary>
    ''' Two gates. First, a VS2012 or VS2013 solution combined with framework 4.0 shows an
    ''' explanatory dialog and fails. Second, when the web deployment add-in is absent, a message is
    ''' built for the detected version, shown, and the check fails. Passing both returns True.
    ''' </summary>
    Friend Function WebDeploymentInstalled() As Boolean
      Dim vsVersion As String
      vsVersion = VS2005SolutionFile.GetVSVersion
      Dim frameworkVersion As DesignerSettings.WhichFrameworkVersion
      frameworkVersion = AppInfoSettings.Current.GetFrameworkFromString

      If Not String.IsNullOrEmpty(vsVersion) Then
        If vsVersion = "VS2012" OrElse vsVersion = "VS2013" Then
          If frameworkVersion = DesignerSettings.WhichFrameworkVersion.v4_0 Then
            Dim message As String = "To generate Deployment Folder or MSI Installer, please switch to Visual Studio 2010 Solution File in Application Wizard." + vbCrLf + vbCrLf + "To generate Deployment Project, please switch to .NET Framework version 4.5."
            Dim reference As String = ""
            Dim dialog As New HttpLinkMessage(MessageBoxButtons.OK, "Handling Web Deployment", message, reference, reference, Nothing, Nothing)
            dialog.ShowDialog(GalvaVik.DesignerUI.Main.MainForm.Instance)
            Return False
          End If
        End If
      End If

      If Not CommonUtils.IsWebDeploymentProjectsInstalled() Then
        ' The message is written with "2005" as a placeholder year. Replace swaps every
        ' occurrence, so "VS2008" turns each "2005" into "2008".
        Dim message As String = "To generate a deployment project, you must install Visual Studio 2005 and the ""Web Deployment Projects"" add-in for Visual Studio 2005." + vbCrLf + vbCrLf + "This add-in may be downloaded at:"
        Dim reference As String = "http://msdn.microsoft.com/en-us/library/aa479568.aspx"
        Dim vsString As String = ""
        ' vsString is filled only for "VS2012" and "VS2013" and is inserted into the framework 4.5
        ' message; for any other version it stays empty.
        If vsVersion = "VS2012" Then
          vsString = "2012"
        ElseIf vsVersion = "VS2013" Then
          vsString = "2013"
        End If
        If Not String.IsNullOrEmpty(vsVersion) Then
          Select Case vsVersion
            Case "VS2010"
              message = message.Replace("2005", "2010")
              reference = "http://www.microsoft.com/downloads/details.aspx?FamilyID=89f2c4f5-5d3a-49b6-bcad-f776c6edfa63&displaylang=en"
            Case "VS2008"
              message = message.Replace("2005", "2008")
              reference = "http://www.microsoft.com/downloads/details.aspx?FamilyId=0AA30AE8-C73B-4BDD-BB1B-FE697256C459&displaylang=en"
            ' "VS2005" keeps the placeholder message and reference unchanged.
            Case "VS2005"
              'default case
            Case Else
              ' For other non-empty version strings the framework decides. v2_0 maps to the 2008
              ' text and v4_0 to the 2010 text, and v4_5 replaces the message entirely.
              If frameworkVersion = DesignerSettings.WhichFrameworkVersion.v2_0 Then
                message = message.Replace("2005", "2008")
                reference = "http://www.microsoft.com/downloads/details.aspx?FamilyId=0AA30AE8-C73B-4BDD-BB1B-FE697256C459&displaylang=en"
              End If
              If frameworkVersion = DesignerSettings.WhichFrameworkVersion.v4_0 Then
                message = message.Replace("2005", "2010")
                reference = "http://www.microsoft.com/en-us/download/details.aspx?id=17718"
              End If
              If (frameworkVersion = DesignerSettings.WhichFrameworkVersion.v4_5) Then
                message = "To generate a deployment folder for the ASP.NET framework 4.5, you must have Visual Studio 2012 or Visual Studio 2013. Visual Studio " + vsString + " does not seem to be installed. You can switch between these two by selecting Visual Studio 2012 or Visual Studio 2013 Solution File in Application Wizard." + vbCrLf + vbCrLf + "Deployment is handled by publishing in Visual Studio as explained at:"
                reference = "http://msdn.microsoft.com/en-us/library/dd394698.aspx"
              End If
          End Select
        Else
          ' With no version string the same framework mapping applies, but the v4_0 reference and
          ' the v4_5 line spacing differ from the branch above.
          If frameworkVersion = DesignerSettings.WhichFrameworkVersion.v2_0 Then
            message = message.Replace("2005", "2008")
            reference = "http://www.microsoft.com/downloads/details.aspx?FamilyId=0AA30AE8-C73B-4BDD-BB1B-FE697256C459&displaylang=en"
          End If
          If frameworkVersion = DesignerSettings.WhichFrameworkVersion.v4_0 Then
            message = message.Replace("2005", "2010")
            reference = "http://www.microsoft.com/downloads/details.aspx?FamilyID=89f2c4f5-5d3a-49b6-bcad-f776c6edfa63&displaylang=en"
          End If
          If (frameworkVersion = DesignerSettings.WhichFrameworkVersion.v4_5) Then
            message = "To generate a deployment folder for the ASP.NET framework 4.5, you must have Visual Studio 2012 or Visual Studio 2013. Visual Studio " + vsString + " does not seem to be installed. You can switch between these two by selecting Visual Studio 2012 or Visual Studio 2013 Solution File in Application Wizard." + vbCrLf + "Deployment is handled by publishing in Visual Studio as explained at:"
            reference = "http://msdn.microsoft.com/en-us/library/dd394698.aspx"
          End If
        End If
        Dim dialog As New HttpLinkMessage(MessageBoxButtons.OK, "Handling Web Deployment", message, reference, reference, Nothing, Nothing)
        dialog.ShowDialog(GalvaVik.DesignerUI.Main.MainForm.Instance)
        Return False
      End If
      Return True
    End Function

    ''' <summary>
    ''' The chosen type's licence feature must be enabled. CreateDeploymentFolder also requires the
    ''' finish step's licence and reports the DeploymentInstaller feature when it is missing.
    ''' </summary>
    Private Function CheckLicense() As Boolean
      Dim deploymentTypeFeature As LicenseFeatures.Features = _step0.DeploymentTypeFeature
      If Not LicenseFeatures.IsFeatureEnabled(deploymentTypeFeature) Then
        GalvaVik.Tools.LicenseManager.ShowFeatureMessage(_step0.Feature)
        Return False
      End If
      Dim dpType As DeploymentTypes = _step0.DeploymentType
      Select Case dpType
        Case DeploymentTypes.CreateDeploymentFolder
          If Not _step3.IsLicenced Then
            GalvaVik.Tools.LicenseManager.ShowFeatureMessage(LicenseFeatures.Features.DeploymentInstaller)
            Return False
          End If
          Exit Select

      End Select
      Return True
    End Function

    ''' <summary>
    ''' Used for types without their own middle step. It disables the local breadcrumb if it exists,
    ''' or else the cloud one, so only the first one found is changed. The settings breadcrumb
    ''' follows RestfulEnabled. Finish is reachable only for folder or MSI with REST disabled. The
    ''' finish breadcrumb must exist, because it is used without a null check.
    ''' </summary>
    Private Sub SetupSteps_0134()
      Dim step2bc As TSWizards.BreadCrumb = CType(Me.BreadCrumbs(_step2.Name), TSWizards.BreadCrumb)
      Dim step2cloudbc As TSWizards.BreadCrumb = CType(Me.BreadCrumbs(_step2cloud.Name), TSWizards.BreadCrumb)
      Dim step2settingsbc As TSWizards.BreadCrumb = CType(Me.BreadCrumbs(_step2settings.Name), TSWizards.BreadCrumb)
      Dim step3bc As TSWizards.BreadCrumb = CType(Me.BreadCrumbs(_step3.Name), TSWizards.BreadCrumb)
      If step2bc IsNot Nothing Then
        step2bc.SetEnabled(False)
      ElseIf step2cloudbc IsNot Nothing Then
        step2cloudbc.SetEnabled(False)
      End If


      If Not step2settingsbc Is Nothing Then
        If BaseClasses.Configuration.ApplicationSettings.Current.RestfulEnabled Then
          step2settingsbc.SetEnabled(True)
        Else
          step2settingsbc.SetEnabled(False)
        End If
      End If

      If (_step0.rbtnDeploymentFolder.Checked OrElse _step0.rbtnMSI.Checked) AndAlso Not BaseClasses.Configuration.ApplicationSettings.Current.RestfulEnabled Then
        step3bc.SetEnabled(True)
      Else
        step3bc.SetEnabled(False)
      End If
      SetStepsSequence_0134()
    End Sub

    ''' <summary>
    ''' Wires the chain, inserting the prerequisite step only when EnableNext is False. With REST
    ''' enabled and prerequisites failing, it gives Step0 → Step0Prerequisite → Step2settings →
    ''' Step3. With REST disabled and prerequisites passing, it gives Step0 → Step3.
    ''' </summary>
    Private Sub SetStepsSequence_0134()
      ' Called first so that EnableNext is current before any branch below reads it.
      EnableDisablePrerequisite()
      _step0.PreviousStep = "Intro"
      If Not DeploymentPrerequisiteStep.Instance.EnableNext Then
        _step0.NextStep = "Step0Prerequisite"
        _step0Prerequisite.PreviousStep = "Step0"
      End If

      If BaseClasses.Configuration.ApplicationSettings.Current.RestfulEnabled Then
        If Not DeploymentPrerequisiteStep.Instance.EnableNext Then
          _step0Prerequisite.NextStep = "Step2settings"
          _step2settings.PreviousStep = "Step0Prerequisite"
          _step2settings.NextStep = "Step3"
          _step3.PreviousStep = "Step2settings"
        Else
          _step0.NextStep = "Step2settings"
          _step2settings.PreviousStep = "Step0"
          _step2settings.NextStep = "Step3"
          _step3.PreviousStep = "Step2settings"
        End If
      Else
        If Not DeploymentPrerequisiteStep.Instance.EnableNext Then
          _step0Prerequisite.NextStep = "Step3"
          _step3.PreviousStep = "Step0Prerequisite"
        Else
          _step0.NextStep = "Step3"
          _step3.PreviousStep = "Step0"
        End If
      End If
    End Sub
    ''' <summary>
    ''' Loads the local branch only when "Step2" is absent, after removing the other branches.
    ''' LoadSteps_234 loads the settings branch instead when RestfulEnabled is set, so the lookup is
    ''' repeated to pick the matching sequence.
    ''' </summary>
    Private Sub SetupSteps_234()
      Dim step2bc As TSWizards.BreadCrumb = CType(Me.BreadCrumbs(_step2.Name), TSWizards.BreadCrumb)
      If step2bc Is Nothing Then
        RemoveSteps_2cloud34()
        RemoveSteps_2settings34()
        RemoveSteps_34()
        LoadSteps_234()
      Else
        step2bc.SetEnabled(True)
      End If
      If Me.BreadCrumbs(_step2.Name) Is Nothing Then
        SetStepsSequence_012settings34()
      Else
        SetStepsSequence_01234()
      End If
    End Sub

    ''' <summary>
    ''' Loads the cloud branch only when "Step2cloud" is absent, first removing the other branches.
    ''' Otherwise it re-enables the existing breadcrumb, then wires the chain.
    ''' </summary>
    Private Sub SetupSteps_2cloud34()
      Dim step2cloudbc As TSWizards.BreadCrumb = CType(Me.BreadCrumbs(_step2cloud.Name), TSWizards.BreadCrumb)
      If step2cloudbc Is Nothing Then
        RemoveSteps_234()
        RemoveSteps_2settings34()
        RemoveSteps_34()
        LoadSteps_2cloud34()
      Else
        step2cloudbc.SetEnabled(True)
      End If
      SetStepsSequence_012cloud34()
    End Sub

    ''' <summary>
    ''' Loads the settings branch when it is absent. Otherwise it re-enables the breadcrumb, then
    ''' enables the finish breadcrumb and wires the chain.
    ''' </summary>
    Private Sub SetupSteps_2settings34()
      Dim step3bc As TSWizards.BreadCrumb = CType(Me.BreadCrumbs(_step3.Name), TSWizards.BreadCrumb)
      Dim step2settingsbc As TSWizards.BreadCrumb = CType(Me.BreadCrumbs(_step2settings.Name), TSWizards.BreadCrumb)
      If step2settingsbc Is Nothing Then
        RemoveSteps_234()
        RemoveSteps_2cloud34()
        RemoveSteps_34()
        LoadSteps_2settings34()
      Else
        step2settingsbc.SetEnabled(True)
      End If
      ' Looked up again because the load path may have removed and re-added "Step3", which leaves
      ' the earlier reference pointing at a disposed breadcrumb.
      step3bc = CType(Me.BreadCrumbs(_step3.Name), TSWizards.BreadCrumb)
      step3bc.SetEnabled(True)

      SetStepsSequence_012settings34()
    End Sub

    ''' <summary>
    ''' When prerequisites pass, the chain is Step0 → Step2cloud → Step3. Otherwise
    ''' Step0Prerequisite is inserted between Step0 and Step2cloud.
    ''' </summary>
    Private Sub SetStepsSequence_012cloud34()
      EnableDisablePrerequisite()

      If DeploymentPrerequisiteStep.Instance.EnableNext Then
        _step0.NextStep = "Step2cloud"
        _step2cloud.PreviousStep = "Step0"
        _step2cloud.NextStep = "Step3"
        _step3.PreviousStep = "Step2cloud"
      Else
        _step0.NextStep = "Step0Prerequisite"
        _step0Prerequisite.NextStep = "Step2cloud"
        _step0Prerequisite.PreviousStep = "Step0"
        _step2cloud.NextStep = "Step3"
        _step2cloud.PreviousStep = "Step0Prerequisite"
        _step3.PreviousStep = "Step2cloud"
      End If
    End Sub

    ''' <summary>
    ''' iOS always skips the prerequisite step, whatever EnableNext is. The settings step always
    ''' leads to Step3.
    ''' </summary>
    Private Sub SetStepsSequence_012settings34()
      EnableDisablePrerequisite()

      If _step0.rbtniOS.Checked OrElse DeploymentPrerequisiteStep.Instance.EnableNext Then
        _step0.NextStep = "Step2settings"
        _step2settings.PreviousStep = "Step0"
      Else
        _step0.NextStep = "Step0Prerequisite"
        _step0Prerequisite.NextStep = "Step2settings"
        _step0Prerequisite.PreviousStep = "Step0"
        _step2settings.PreviousStep = "Step0Prerequisite"
      End If

      _step2settings.NextStep = "Step3"
      _step3.PreviousStep = "Step2settings"
    End Sub
    ''' <summary>
    ''' Disposes the breadcrumb, removes the step by name, and then removes "Step3" too, because
    ''' every branch loader adds the finish step again after its middle step.
    ''' </summary>
    Private Sub RemoveSteps_234()
      Dim bc As TSWizards.BreadCrumb = CType(Me.BreadCrumbs(_step2.Name), TSWizards.BreadCrumb)
      If bc IsNot Nothing Then
        bc.Dispose()
      End If

      RemoveStep("Step2")
      RemoveSteps_34()
    End Sub

    ''' <summary>
    ''' Chain for local publishing: Step0 → Step2 → Step3, with Step0Prerequisite inserted after
    ''' Step0 only when EnableNext is False.
    ''' </summary>
    Private Sub SetStepsSequence_01234()
      EnableDisablePrerequisite()
      If DeploymentPrerequisiteStep.Instance.EnableNext Then
        _step0.NextStep = "Step2"
        _step2.PreviousStep = "Step0"
        _step2.NextStep = "Step3"
        _step3.PreviousStep = "Step2"
      Else
        _step0.NextStep = "Step0Prerequisite"
        _step0Prerequisite.NextStep = "Step2"
        _step0Prerequisite.PreviousStep = "Step0"
        _step2.NextStep = "Step3"
        _step2.PreviousStep = "Step0Prerequisite"
        _step3.PreviousStep = "Step2"
      End If
    End Sub

    Private Sub RemoveSteps_2cloud34()
      Dim bc As TSWizards.BreadCrumb = CType(Me.BreadCrumbs(_step2cloud.Name), TSWizards.BreadCrumb)
      If bc IsNot Nothing Then
        bc.Dispose()
      End If

      RemoveStep("Step2cloud")
      RemoveSteps_34()
    End Sub
    Private Sub RemoveSteps_2settings34()
      Dim bc As TSWizards.BreadCrumb = CType(Me.BreadCrumbs(_step2settings.Name), TSWizards.BreadCrumb)
      If bc IsNot Nothing Then
        bc.Dispose()
      End If

      RemoveStep("Step2settings")
      RemoveSteps_34()
    End Sub

    Private Sub RemoveSteps_34()
      Dim bc As TSWizards.BreadCrumb = CType(Me.BreadCrumbs(_step3.Name), TSWizards.BreadCrumb)
      If bc IsNot Nothing Then
        bc.Dispose()
      End If

      RemoveStep("Step3")
    End Sub

    ''' <summary>
    ''' Handler for the base wizard's LoadSteps event, wired in the constructor.
    ''' </summary>
    Private Sub OnLoadSteps(ByVal sender As Object, ByVal e As EventArgs)
      LoadSteps_01234()
    End Sub

    ''' <summary>
    ''' The order of the AddStep calls sets the breadcrumb order: intro, type, prerequisite, then
    ''' the middle step and finish added by LoadSteps_234. Finish starts disabled.
    ''' </summary>
    Private Sub LoadSteps_01234()
      Dim introBgImage As System.Drawing.Image = MainForm.LoadImageResource("BatchMeisterWizardIntroduction.png")
      Dim select0BgImage As System.Drawing.Image = MainForm.LoadImageResource("Select.png")

      Dim publishStepBgImage As System.Drawing.Image = MainForm.LoadImageResource("DeploymentFolder_DWiz.gif")
      Dim publishStepBgImageDisabled As System.Drawing.Image = MainForm.LoadImageResource("DeploymentFolderDisabled_DWiz.gif")
      AddStep("Intro", _introStep, introBgImage, introBgImage, "Intro", True)
      AddStep("Step0", _step0, select0BgImage, select0BgImage, "Select", False)
      Call LoadStep_Prerequisite()
      Dim bc As TSWizards.BreadCrumb = CType(Me.BreadCrumbs(_step0.Name), TSWizards.BreadCrumb)
      bc.SetEnabled(True)
      FinishEnabled = False
      LoadSteps_234()
    End Sub

    ''' <summary>
    ''' The finish breadcrumb starts disabled. The setup routines and prerequisite gating enable it
    ''' later.
    ''' </summary>
    Private Sub LoadSteps_34()
      Dim finishBgImage As System.Drawing.Image = MainForm.LoadImageResource("FinishStep.gif")
      Dim finishStepDisabledBgImage As System.Drawing.Image = MainForm.LoadImageResource("FinishStepDisabled.gif")
      AddStep("Step3", _step3, finishBgImage, finishStepDisabledBgImage, "Finish", False)
      Dim bc As TSWizards.BreadCrumb = CType(Me.BreadCrumbs(_step3.Name), TSWizards.BreadCrumb)
      bc.SetEnabled(False)
    End Sub

    ''' <summary>
    ''' REST-enabled projects get the settings step in place of the local publish step. Either path
    ''' ends by adding "Step3".
    ''' </summary>
    Private Sub LoadSteps_234()
      If BaseClasses.Configuration.ApplicationSettings.Current.RestfulEnabled Then
        LoadSteps_2settings34()
      Else
        Dim publishStepBgImage As System.Drawing.Image = MainForm.LoadImageResource("PublishStep_DWiz.gif")
        Dim publishStepBgImageDisabled As System.Drawing.Image = MainForm.LoadImageResource("PublishStepDisabled_DWiz.gif")
        AddStep("Step2", _step2, publishStepBgImage, publishStepBgImageDisabled, "Publish", False)
        Dim bc As TSWizards.BreadCrumb = CType(Me.BreadCrumbs(_step2.Name), TSWizards.BreadCrumb)
        bc.SetEnabled(True)
        LoadSteps_34()
      End If

    End Sub
    ''' <summary>
    ''' Adds the cloud step, enables its breadcrumb, and then appends the finish step.
    ''' </summary>
    Private Sub LoadSteps_2cloud34()
      Dim cloudStepBgImage As System.Drawing.Image = MainForm.LoadImageResource("CloudStep_DWiz.gif")
      Dim cloudStepBgImageDisabled As System.Drawing.Image = MainForm.LoadImageResource("CloudStepDisabled_DWiz.gif")
      AddStep("Step2cloud", _step2cloud, cloudStepBgImage, cloudStepBgImageDisabled, "Cloud", False)
      Dim bc As TSWizards.BreadCrumb = CType(Me.BreadCrumbs(_step2cloud.Name), TSWizards.BreadCrumb)
      bc.SetEnabled(True)
      LoadSteps_34()
    End Sub
    ''' <summary>
    ''' Adds the settings step, enables its breadcrumb, and then appends the finish step.
    ''' </summary>
    Private Sub LoadSteps_2settings34()
      Dim deploySettingsStepBgImage As System.Drawing.Image = MainForm.LoadImageResource("text_code_colored.png")
      Dim deploySettingsStepBgImageDisabled As System.Drawing.Image = MainForm.LoadImageResource("text_code_coloredDisabled.jpg")
      AddStep("Step2settings", _step2settings, deploySettingsStepBgImage, deploySettingsStepBgImageDisabled, "Configure", False)
      Dim bc As TSWizards.BreadCrumb = CType(Me.BreadCrumbs(_step2settings.Name), TSWizards.BreadCrumb)
      bc.SetEnabled(True)
      LoadSteps_34()
    End Sub

    ''' <summary>
    ''' Runs an executable directly, without the shell, and captures both streams. Returns False
    ''' only when an exception occurs.
    ''' </summary>
    Function ExecuteCommand(filename As String, ByRef output As String, ByRef errorMessage As String) As Boolean
      Dim myprocess As Process = Nothing
      Try
        myprocess = New Process()
        myprocess.StartInfo.FileName = filename
        ' The fixed argument "10" is always passed. Both streams are read before waiting for exit.
        ' Exceptions are written to the console and reported as False.
        myprocess.StartInfo.Arguments = String.Format("10")
        myprocess.StartInfo.UseShellExecute = False
        myprocess.StartInfo.RedirectStandardOutput = True
        myprocess.StartInfo.RedirectStandardError = True
        myprocess.StartInfo.CreateNoWindow = True
        myprocess.Start()
        ' Standard error is drained on a delegate running asynchronously while standard output is
        ' read on this thread. This keeps the child from blocking on a full error pipe while
        ' stdout is still being read.
        Dim stdErr As StreamReader = myprocess.StandardError
        Dim errorReader As Func(Of String) = AddressOf stdErr.ReadToEnd
        Dim errorResult As IAsyncResult = errorReader.BeginInvoke(Nothing, Nothing)
        output = myprocess.StandardOutput.ReadToEnd()
        errorMessage = errorReader.EndInvoke(errorResult)
        myprocess.WaitForExit()
      Catch ex As Exception
        Console.WriteLine("Exception Occurred :{0},{1}", ex.Message, ex.StackTrace.ToString())
        Return False
      Finally
        If myprocess IsNot Nothing Then
          ' Runs on both the success and exception paths, so the process handle is released either
          ' way.
          myprocess.Close()
        End If
      End Try
      Return True
    End Function

    ''' <summary>
    ''' Declared WithEvents, so reassigning it in ExecuteCommand moves the Exited handler to the new
    ''' process automatically.
    ''' </summary>
    Private WithEvents cmdProcess As New Process

    ''' <summary>
    ''' This function just launches single command and exits
    ''' </summary>
    ''' <param name="command">Command including command line options if any</param>
    Function ExecuteCommand(ByVal command As String, ByVal waitTime As Integer) As String
      ' Starts the command with asynchronous line capture, then polls. Each pass adds 2000 to
      ' elapsedTime before sleeping 2 s, and the loop ends when Exited sets eventHandled or
      ' elapsedTime exceeds waitTime. For example, waitTime 5000 gives passes at 2000 and 4000
      ' (both sleep) and stops at 6000. The result is "ok" after the loop and "Error" only on an
      ' exception.
      Try
        elapsedTime = 0
        cmdProcess = New Process()
        cmdProcess.StartInfo.FileName = command
        cmdProcess.StartInfo.UseShellExecute = False
        cmdProcess.StartInfo.CreateNoWindow = True
        cmdProcess.StartInfo.RedirectStandardOutput = True
        cmdProcess.StartInfo.RedirectStandardInput = True
        cmdProcess.StartInfo.RedirectStandardError = True
        ' Exited is raised only when EnableRaisingEvents is True; without it the loop runs until
        ' the time limit.
        cmdProcess.EnableRaisingEvents = True

        output = New System.Text.StringBuilder()
        ' eventHandled is Shared, so it is reset before each run to avoid ending early because of
        ' a previous process.
        eventHandled = False

        ' Setting the event handler
        AddHandler cmdProcess.OutputDataReceived, AddressOf outputHandler
        ' Setting the event handler

        AddHandler cmdProcess.ErrorDataReceived, AddressOf myerrorHandler
        elapsedTime = 0

        ' The Shared writer receives standard-output lines through outputHandler, so it must be
        ' open before Start and before line reading begins.
        writer = New StreamWriter(FileDir + "\" + FileName)

        cmdProcess.Start()
        ' Asynchronous line reading can begin only after Start. Each line then arrives on a
        ' background thread through the handlers.
        cmdProcess.BeginOutputReadLine()
        cmdProcess.BeginErrorReadLine()

        While Not eventHandled
          elapsedTime += 2000

          If elapsedTime > waitTime Then
            Exit While
          End If
          Thread.Sleep(2000)
        End While
        writer.Close()
        Return "ok"
      Catch ex As Exception
        If writer IsNot Nothing Then
          writer.Close()
        End If
        Return "Error"
      Finally
        ' Runs after either return, releasing the process handle.
        cmdProcess.Close()
      End Try
    End Function

    Private Shared output As System.Text.StringBuilder = Nothing
    Private Shared eventHandled As Boolean = False
    Dim elapsedTime As Integer
    ''' <summary>
    ''' Writes each non-empty standard-output line to the Shared writer, which is opened per run by
    ''' ExecuteCommand. Null or empty lines are skipped and exceptions are ignored.
    ''' </summary>
    Private Shared Sub outputHandler(ByVal sendingProcess As Object, ByVal outLine As DataReceivedEventArgs)
      Try
        If outLine IsNot Nothing AndAlso Not String.IsNullOrEmpty(outLine.Data) Then

          writer.WriteLine(outLine.Data)
          Console.Out.Flush()
        End If
      Catch ex As Exception

      End Try
    End Sub

    ''' <summary>
    ''' Appends each non-empty error line to error.txt in FileDir without adding a line break.
    ''' Exceptions are ignored.
    ''' </summary>
    Private Shared Sub myerrorHandler(ByVal sendingProcess As Object, ByVal outLine As DataReceivedEventArgs)
      Try
        If outLine IsNot Nothing AndAlso Not String.IsNullOrEmpty(outLine.Data) Then
          File.AppendAllText(FileDir + "\error.txt", outLine.Data)

          Console.Out.Flush()
        End If
      Catch ex As Exception

      End Try
    End Sub

    ''' <summary>
    ''' Shared between ExecuteCommand and outputHandler; it is replaced on each run and closed when
    ''' that run ends.
    ''' </summary>
    Private Shared writer As StreamWriter
    Private Shared errorWriter As StreamWriter
    ''' <summary>
    ''' Sets the flag that ends the polling loop in ExecuteCommand(command, waitTime).
    ''' </summary>
    Private Sub cmdProcess_Exited(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdProcess.Exited
      eventHandled = True
    End Sub

    ''' <summary>
    ''' Returns at once when prerequisites pass. Otherwise enableNext is False, so Next is disabled
    ''' and every later breadcrumb that exists is disabled, which keeps the user on the prerequisite
    ''' step. The finish breadcrumb is assumed to exist.
    ''' </summary>
    Friend Sub SetupOnDeploymentPrerequisiteStep()
      Dim enableNext As Boolean = DeploymentPrerequisiteStep.Instance.EnableNext

      If DeploymentPrerequisiteStep.Instance.EnableNext Then
        Return
      End If

      NextEnabled = enableNext

      Dim step2bc As TSWizards.BreadCrumb = CType(Me.BreadCrumbs(_step2.Name), TSWizards.BreadCrumb)
      Dim step2cloudbc As TSWizards.BreadCrumb = CType(Me.BreadCrumbs(_step2cloud.Name), TSWizards.BreadCrumb)
      Dim step2settingsbc As TSWizards.BreadCrumb = CType(Me.BreadCrumbs(_step2settings.Name), TSWizards.BreadCrumb)
      Dim stepFinalbc As TSWizards.BreadCrumb = CType(Me.BreadCrumbs(_step3.Name), TSWizards.BreadCrumb)

      If step2bc IsNot Nothing Then
        step2bc.SetEnabled(enableNext)
      End If
      If step2cloudbc IsNot Nothing Then
        step2cloudbc.SetEnabled(enableNext)
      End If
      If step2settingsbc IsNot Nothing Then
        step2settingsbc.SetEnabled(enableNext)
      End If
      stepFinalbc.SetEnabled(enableNext)

    End Sub
    ''' <summary>
    ''' Adds the prerequisite step and enables its breadcrumb. EnableDisablePrerequisite later turns
    ''' the breadcrumb off when the step is not needed.
    ''' </summary>
    Private Sub LoadStep_Prerequisite()
      Dim prerequisitesStepBgImage As System.Drawing.Image = MainForm.LoadImageResource("PrerequisitesStep_DWiz.gif")
      Dim prerequisitesStepBgImageDisabled As System.Drawing.Image = MainForm.LoadImageResource("PrerequisitesStepDisabled_DWiz.gif")
      AddStep("Step0Prerequisite", _step0Prerequisite, prerequisitesStepBgImage, prerequisitesStepBgImageDisabled, "Prerequisites", False)
      Dim bc As TSWizards.BreadCrumb = CType(Me.BreadCrumbs(_step0Prerequisite.Name), TSWizards.BreadCrumb)
      bc.SetEnabled(True)
    End Sub

    ''' <summary>
    ''' Validation runs only while MessageList is null or empty. DeploymentStepsInit empties it, so
    ''' each re-initialisation validates again, while a non-empty list reuses the cached EnableNext.
    ''' The breadcrumb is shown only for non-iOS types with failing prerequisites.
    ''' </summary>
    Private Sub EnableDisablePrerequisite()
      Dim bc As TSWizards.BreadCrumb = CType(Me.BreadCrumbs(_step0Prerequisite.Name), TSWizards.BreadCrumb)
      If IsNothing(DeploymentPrerequisiteStep.Instance.MessageList) OrElse DeploymentPrerequisiteStep.Instance.MessageList.Count = 0 Then
        DeploymentPrerequisiteStep.Instance.EnableNext = DeploymentPrerequisiteStep.Instance.ValidatePrerequisites()
      End If
      If _step0.rbtniOS.Checked OrElse DeploymentPrerequisiteStep.Instance.EnableNext Then
        bc.SetEnabled(False)
      Else
        bc.SetEnabled(True)
      End If
    End Sub

    ''' <summary>
    ''' Disables every post-prerequisite breadcrumb that currently exists, checking each one for
    ''' null, including the finish breadcrumb.
    ''' </summary>
    Friend Sub DisableStepsBasedOnPrerequisite()
      Dim bc As TSWizards.BreadCrumb = CType(Me.BreadCrumbs(_step2.Name), TSWizards.BreadCrumb)
      If Not IsNothing(bc) Then
        bc.SetEnabled(False)
      End If

      bc = CType(Me.BreadCrumbs(_step2cloud.Name), TSWizards.BreadCrumb)
      If Not IsNothing(bc) Then
        bc.SetEnabled(False)
      End If
      bc = CType(Me.BreadCrumbs(_step2settings.Name), TSWizards.BreadCrumb)
      If Not IsNothing(bc) Then
        bc.SetEnabled(False)
      End If
      bc = CType(Me.BreadCrumbs(_step3.Name), TSWizards.BreadCrumb)
      If Not IsNothing(bc) Then
        bc.SetEnabled(False)
      End If
    End Sub

    ''' <summary>
    ''' Uses the solution file's version string first and falls back to
    ''' ProjectUtils.GetVisualStudioVersion when it matches none. It adds one entry, a display name
    ''' mapped to the installed flag, and returns that flag. An unrecognised version adds nothing
    ''' and returns False. Dictionary.Add throws on a duplicate key, so the list must not already
    ''' hold that name.
    ''' </summary>
    Friend Function IsVSInstalled(ByRef list As Dictionary(Of String, Boolean)) As Boolean
      Dim vsVersion As String
      Dim returnvalue As Boolean = False
      vsVersion = VS2005SolutionFile.GetVSVersion
      If vsVersion = "VS2008" Then
        If Not SharedUtils.IsVS2008Installed() Then
          list.Add("Microsoft Visual Studio 2008", False)
        Else
          list.Add("Microsoft Visual Studio 2008", True)
          returnvalue = True
        End If
      ElseIf vsVersion = "VS2010" Then

        If Not SharedUtils.IsVS2010Installed(0) Then
          list.Add("Microsoft Visual Studio 2010", False)
        Else
          list.Add("Microsoft Visual Studio 2010", True)
          returnvalue = True
        End If
      ElseIf vsVersion = "VS2012" Then
        If Not SharedUtils.IsVS2012Installed() Then
          list.Add("Microsoft Visual Studio 2012", False)
        Else
          list.Add("Microsoft Visual Studio 2012", True)
          returnvalue = True
        End If
      ElseIf vsVersion = "VS2013" Then
        If Not SharedUtils.IsVS2013Installed() Then
          list.Add("Microsoft Visual Studio 2013", False)
        Else
          list.Add("Microsoft Visual Studio 2013", True)
          returnvalue = True
        End If
      ElseIf ProjectUtils.GetVisualStudioVersion() = "VS2008" Then
        If Not SharedUtils.IsVS2008Installed() Then
          list.Add("Microsoft Visual Studio 2008", False)
        Else
          list.Add("Microsoft Visual Studio 2008", True)
          returnvalue = True
        End If
      ElseIf ProjectUtils.GetVisualStudioVersion() = "VS2010" Then

        If Not SharedUtils.IsVS2010Installed(0) Then
          list.Add("Microsoft Visual Studio 2010", False)
        Else
          list.Add("Microsoft Visual Studio 2010", True)
          returnvalue = True
        End If
      ElseIf ProjectUtils.GetVisualStudioVersion() = "VS2012" Then

        If Not SharedUtils.IsVS2012Installed() Then
          list.Add("Microsoft Visual Studio 2012", False)
        Else
          list.Add("Microsoft Visual Studio 2012", True)
          returnvalue = True
        End If
      ElseIf ProjectUtils.GetVisualStudioVersion() = "VS2013" Then

        If Not SharedUtils.IsVS2013Installed() Then
          list.Add("Microsoft Visual Studio 2013", False)
        Else
          list.Add("Microsoft Visual Studio 2013", True)
          returnvalue = True
        End If
      End If

      Return returnvalue
    End Function

    ''' <summary>
    ''' Framework 4.5 or a "VS2012" solution short-circuits to True without adding an entry.
    ''' Otherwise at most one entry is added, flagged with the add-in's installed state. For
    ''' example, an empty version string with v2_0 and the add-in installed adds the 2008 entry as
    ''' True and returns True. "VS2005" adds nothing and yields False.
    ''' </summary>
    Friend Function WebDeploymentInstalled(ByRef list As Dictionary(Of String, Boolean)) As Boolean
      Dim vsVersion As String
      vsVersion = VS2005SolutionFile.GetVSVersion
      Dim frameworkVersion As DesignerSettings.WhichFrameworkVersion
      frameworkVersion = AppInfoSettings.Current.GetFrameworkFromString

      Dim bRetVal As Boolean = False
      If (frameworkVersion = DesignerSettings.WhichFrameworkVersion.v4_5 OrElse vsVersion = "VS2012") Then
        Return True
      End If

      If Not CommonUtils.IsWebDeploymentProjectsInstalled() Then
        If Not String.IsNullOrEmpty(vsVersion) Then
          Select Case vsVersion
            Case "VS2010"
              list.Add("Visual Studio 2010 Web Deployment Projects", False)
            Case "VS2008"
              list.Add("Visual Studio 2008 Web Deployment Projects", False)
            Case "VS2005"
              'default case
            Case Else
              If frameworkVersion = DesignerSettings.WhichFrameworkVersion.v2_0 Then
                list.Add("Visual Studio 2008 Web Deployment Projects", False)
              ElseIf frameworkVersion = DesignerSettings.WhichFrameworkVersion.v4_0 Then
                list.Add("Visual Studio 2010 Web Deployment Projects", False)
              End If
          End Select
        Else
          If frameworkVersion = DesignerSettings.WhichFrameworkVersion.v2_0 Then
            list.Add("Visual Studio 2008 Web Deployment Projects", False)
          ElseIf frameworkVersion = DesignerSettings.WhichFrameworkVersion.v4_0 Then
            list.Add("Visual Studio 2010 Web Deployment Projects", False)
          End If
        End If
      Else
        If Not String.IsNullOrEmpty(vsVersion) Then
          Select Case vsVersion
            Case "VS2010"
              list.Add("Visual Studio 2010 Web Deployment Projects", True)
              bRetVal = True
            Case "VS2008"
              list.Add("Visual Studio 2008 Web Deployment Projects", True)
              bRetVal = True
            Case "VS2005"
              'default case
            Case Else
              If frameworkVersion = DesignerSettings.WhichFrameworkVersion.v2_0 Then
                list.Add("Visual Studio 2008 Web Deployment Projects", True)
                bRetVal = True
              ElseIf frameworkVersion = DesignerSettings.WhichFrameworkVersion.v4_0 Then
                list.Add("Visual Studio 2010 Web Deployment Projects", True)
                bRetVal = True
              End If
          End Select
        Else
          If frameworkVersion = DesignerSettings.WhichFrameworkVersion.v2_0 Then
            list.Add("Visual Studio 2008 Web Deployment Projects", True)
            bRetVal = True
          ElseIf frameworkVersion = DesignerSettings.WhichFrameworkVersion.v4_0 Then
            list.Add("Visual Studio 2010 Web Deployment Projects", True)
            bRetVal = True
          End If
        End If

      End If
      Return bRetVal
    End Function

    ''' <summary>
    ''' Uses WSPBuilder.exe inside the configured directory when one is returned. With a null or
    ''' empty directory, the bare file name is checked relative to the current working directory.
    ''' Adds a single "WSPBuilder" entry with the result.
    ''' </summary>
    Friend Function IsWSPBuilderInstalled(ByRef list As Dictionary(Of String, Boolean)) As Boolean
      Dim wspBuilderDir As String
      Dim returnValue As Boolean = False
      wspBuilderDir = CommonUtils.GetWSPBuilderDirectory()
      Dim wspBuilderFile As String = "WSPBuilder.exe"
      If Not IsNothing(wspBuilderDir) AndAlso (wspBuilderDir <> "") Then
        wspBuilderFile = Path.Combine(wspBuilderDir, wspBuilderFile)
      End If
      If Not File.Exists(wspBuilderFile) Then
        list.Add("WSPBuilder", False)
      Else
        list.Add("WSPBuilder", True)
        returnValue = True
      End If
      Return returnValue
    End Function

    ''' <summary>
    ''' Runs the same three "where" probes as ReadyToCreateAndroidApp but records a flagged entry
    ''' per tool instead of a message. Returns True only when all three are found.
    ''' </summary>
    Friend Function CheckInstallationforAndroid(ByRef list As Dictionary(Of String, Boolean), Optional updateApInfo As Boolean = False) As Boolean
      Dim output As String = ""
      Dim errorMessage As String = ""
      Dim jdkFlag As Boolean = False
      Dim androidFlag As Boolean = False
      Dim antFlag As Boolean = False
      ExecuteCommandUsingCommandPrompt("where javac", output, errorMessage)
      If String.IsNullOrEmpty(errorMessage) Then
        If Not output.ToLower.Contains("javac.exe") Then
          list.Add("Java Development kit", False)
        Else
          list.Add("Java Development kit", True)
          jdkFlag = True
        End If
      Else
        list.Add("Java Development kit", False)
      End If

      ExecuteCommandUsingCommandPrompt("where Android", output, errorMessage)
      If String.IsNullOrEmpty(errorMessage) Then
        If Not output.ToLower.Contains("android.bat") Then
          list.Add("Android Software Development kit", False)
        Else
          list.Add("Android Software Development kit", True)
          androidFlag = True
          If updateApInfo Then
            ' Derives the SDK root from the found path. For example, "C:\sdk\tools\android.bat"
            ' followed by CRLF trims to "C:\sdk", which is stored as the "AndroidSDK" option and
            ' saved right away.
            Dim loc As String = output.Trim().Replace("\tools\android.bat", "")
            AppInfoSettings.Current.SetOptionValue("AndroidSDK", loc, "", DeviceSizeEnum.Large)
            AppInfoSettings.Current.SaveAppSettings()
          End If
        End If
      Else
        list.Add("Android Software Development kit", False)
      End If

      ExecuteCommandUsingCommandPrompt("where Ant", output, errorMessage)
      If String.IsNullOrEmpty(errorMessage) Then
        If Not output.ToLower.Contains("ant.bat") Then
          list.Add("Apache Ant", False)
        Else
          list.Add("Apache Ant", True)
          antFlag = True
        End If
      Else
        list.Add("Apache Ant", False)
      End If
      If jdkFlag Then
        If androidFlag Then
          If antFlag Then
            Return True
          End If
        End If
      End If
      Return False
    End Function

    ''' <summary>
    ''' Runs the command through cmd.exe /C from the system directory, so shell built-ins and PATH
    ''' lookup apply. Returns True with both captured streams, or False on an exception, in which
    ''' case the ByRef outputs keep their previous values.
    ''' </summary>
    Function ExecuteCommandUsingCommandPrompt(command As String, ByRef output As String, ByRef errorMessage As String) As Boolean
      Try
        Dim myProcess As New Process()
        myProcess.EnableRaisingEvents = False
        myProcess.StartInfo.UseShellExecute = False
        myProcess.StartInfo.RedirectStandardOutput = True
        myProcess.StartInfo.RedirectStandardError = True
        myProcess.StartInfo.CreateNoWindow = True
        myProcess.StartInfo.WorkingDirectory = Environment.SystemDirectory
        myProcess.StartInfo.FileName = Environment.SystemDirectory + "\cmd.exe"
        myProcess.StartInfo.Arguments = " /C " + command
        myProcess.Start()
        ' To avoid deadlocks, always read the output stream first and then wait.
        Dim stdOut As StreamReader = myProcess.StandardOutput
        Dim stdError As StreamReader = myProcess.StandardError
        Dim stdOutSb As New Text.StringBuilder(1024)
        Dim stdErrorSb As New Text.StringBuilder(1024)
        ' ReadToEnd blocks until the stream closes, so the loop usually finishes in one pass. The
        ' reads after the loop pick up anything left once the process has exited.
        While Not myProcess.HasExited
          stdOutSb.Append(stdOut.ReadToEnd)
          stdErrorSb.Append(stdError.ReadToEnd)
          myProcess.WaitForExit(50)
        End While
        '' Read to end the last bit that's blocked after the loop
        stdOutSb.Append(stdOut.ReadToEnd)
        stdErrorSb.Append(stdError.ReadToEnd)

        output = stdOutSb.ToString
        errorMessage = stdErrorSb.ToString
        stdOut.Close()
        stdError.Close()
        myProcess.Close()
        Return True
      Catch ex As Exception

        Return False
      End Try

    End Function

  End Class
End Namespace
