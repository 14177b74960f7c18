' Provides the deployment-type page of a wizard. A set of radio buttons decides which deployment
' target is produced, and the page supplies the text and prerequisite checks tied to that choice.
' When the base step raises InitializeStep, InitRadioButtons restores the last saved choice from
' AppInfoSettings, disables options the application type or framework does not allow, and
' refreshes the wizard's later steps and the info label; ValidateStep writes the choice back
' through SaveSettings. DeploymentType turns the buttons into one enum value that Title, Feature,
' InfoText, SetInfoText and Valid all branch on. Valid runs the tool checks for the selected type
' and leaves failure text in the shared _errorMsg field, read through ErrorMsg, while
' _initializeRadioButtonsFlg mutes the CheckedChanged handler whenever buttons are set from code.
Imports System.ComponentModel
Imports GalvaVik.Designer

Namespace DesignerUI
Public Class DeploymentTypeStep
    Inherits TSWizards.BaseStep
    ''' <summary>
    ''' Holds the text of the latest failed prerequisite check from IsVSInstalled,
    ''' IsWSPBuilderInstalled or the Android check run by Valid; callers read it through ErrorMsg
    ''' after Valid returns False. The Case Else branch of Valid sets it to empty, so a False result
    ''' does not always come with a message.
    ''' </summary>
    Private _errorMsg As String = ""
    ''' <summary>
    ''' True only while InitRadioButtons sets Checked from code; the CheckedChanged handler exits at
    ''' once while it is set, so restoring a saved choice shows no prompts and does not refresh the
    ''' wizard once per button change.
    ''' </summary>
    Private _initializeRadioButtonsFlg As Boolean = False

#Region " Windows Form Designer generated code "

    ''' <summary>
    ''' InitializeInfoTips runs after InitializeComponent because MoveInfoTips reads the positions
    ''' and sizes of radio buttons that InitializeComponent creates.
    ''' </summary>
    Friend Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        InitializeInfoTips()

    End Sub

#End Region

    ''' <summary>
    ''' Tests the buttons in a fixed order and returns the type of the first checked one.
    ''' rbtnDeploymentFolder is never tested: it, or no button checked at all, falls to the final
    ''' Else and yields CreateDeploymentFolder. Title, Feature, InfoText, SetInfoText and Valid all
    ''' branch on this value, so a new button needs a branch here and a case in each of them.
    ''' </summary>
    Public ReadOnly Property DeploymentType() As DeploymentTypes
        Get
            If rbtnMSI.Checked Then
                Return DeploymentTypes.MSIInstaller
            ElseIf rbtnPublishToLocal.Checked Then
                Return DeploymentTypes.PublishToLocalServer
            ElseIf rbtnSharePoint.Checked Then
                Return DeploymentTypes.SharePointInstaller
            ElseIf rbtnCloud.Checked Then
                Return DeploymentTypes.PublishToCloud
            ElseIf rbtnAndroid.Checked Then
                Return DeploymentTypes.CreateAndroidApplication
            ElseIf rbtniOS.Checked Then
                Return DeploymentTypes.CreateiOSApplication
            Else
                Return DeploymentTypes.CreateDeploymentFolder
            End If
        End Get
    End Property

    ''' <summary>
    ''' Returns DeploymentInstaller whichever button is checked; it does not depend on
    ''' DeploymentType.
    ''' </summary>
    Friend ReadOnly Property DeploymentTypeFeature() As LicenseFeatures.Features
        Get
            Return LicenseFeatures.Features.DeploymentInstaller
        End Get
    End Property

    Public ReadOnly Property ErrorMsg() As String
        Get
            Return _errorMsg
        End Get
    End Property

    ''' <summary>
    ''' Returns False and sets _errorMsg when the Visual Studio version the solution or project
    ''' needs is not installed. The solution file version is tested first, and if it is one of the
    ''' four known values its answer is final. Any other value, empty included, falls through to the
    ''' project's version, and if that is unknown too the result is True. Example: solution version
    ''' "VS2013" matches none, the project version "VS2010" is checked next, and a missing 2010
    ''' install returns False with the 2010 message.
    ''' </summary>
    Private Function IsVSInstalled() As Boolean
        Dim vsVersion As String = VS2005SolutionFile.GetVSVersion()
        If vsVersion = "VS2005" Then
            If Not SharedUtils.IsVS2005Installed Then
                _errorMsg = "Microsoft Visual Studio 2005 must be installed in order to generate a deployment installer for your application."
                Return False
            Else
                Return True
            End If
        ElseIf vsVersion = "VS2008" Then
            If Not SharedUtils.IsVS2008Installed Then
                _errorMsg = "Microsoft Visual Studio 2008 must be installed in order to generate a deployment folder or installer for your application."
                Return False
            Else
                Return True
            End If
        ElseIf vsVersion = "VS2010" Then
            If Not SharedUtils.IsVS2010Installed(0) Then
                _errorMsg = "Microsoft Visual Studio 2010 must be installed in order to generate a deployment installer for your application."
                Return False
            Else
                Return True
            End If
        ElseIf vsVersion = "VS2012" Then
            If Not SharedUtils.IsVS2012Installed Then
                _errorMsg = "Microsoft Visual Studio 2012 must be installed in order to generate a deployment installer for your application."
                Return False
            Else
                Return True
            End If
        End If

        ' Reached only when the solution version matched none of the four values above, so these
        ' tests use the project's version instead; each one that fails returns before the next is
        ' tried.
        If ProjectUtils.GetVisualStudioVersion = "VS2005" Then
            If Not SharedUtils.IsVS2005Installed Then
                _errorMsg = "Microsoft Visual Studio 2005 must be installed in order to generate a deployment installer for your application."
                Return False
            End If
        End If
        If ProjectUtils.GetVisualStudioVersion = "VS2008" Then
            If Not SharedUtils.IsVS2008Installed Then
                _errorMsg = "Microsoft Visual Studio 2008 must be installed in order to generate a deployment folder or installer for your application."
                Return False
            End If
        End If
        If ProjectUtils.GetVisualStudioVersion = "VS2010" Then
            If Not SharedUtils.IsVS2010Installed(0) Then
                _errorMsg = "Microsoft Visual Studio 2010 must be installed in order to generate a deployment installer for your application."
                Return False
            End If
        End If
        If ProjectUtils.GetVisualStudioVersion = "VS2012" Then
            If Not SharedUtils.IsVS2012Installed Then
                _errorMsg = "Microsoft Visual Studio 2012 must be installed in order to generate a deployment installer for your application."
                Return False
            End If
        End If
        ' Neither source gave a known version string, so no install is required and the check
        ' passes.
        Return True
    End Function

    ''' <summary>
    ''' Looks for the executable in the directory from CommonUtils.GetWSPBuilderDirectory and sets a
    ''' three-line _errorMsg when the file is absent. When that directory is Nothing or empty, the
    ''' bare file name is tested, which File.Exists resolves against the current working directory.
    ''' </summary>
    Private Function IsWSPBuilderInstalled() As Boolean
        Dim solutionPath As String = CommonUtils.GetWSPBuilderDirectory
        Dim fullFileName As String = "WSPBuilder.exe"
        If Not IsNothing(solutionPath) AndAlso solutionPath <> "" Then
            fullFileName = System.IO.Path.Combine(solutionPath, fullFileName)
        End If
        If Not System.IO.File.Exists(fullFileName) Then
            _errorMsg = "The program WSPBuilder is required to create a SharePoint solution file for deployment."
            _errorMsg += ControlChars.CrLf + "WSPBuilder is not installed on this machine."
            _errorMsg += ControlChars.CrLf + "The program can be downloaded from: http://www.codeplex.com/wspbuilder"
            Return False
        End If
        Return True
    End Function

    ' Android SDK and JDK installation check
    Public Function CheckInstallationforAndroid(ByRef _errorMsg As String) As Boolean
        ' Runs three "where" lookups, for javac, android and ant, through the wizard's command
        ' prompt helper and collects every failure into the ByRef parameter, which shadows the
        ' _errorMsg field; Valid passes the field itself, so the field ends up with the combined
        ' text. Clearing it first keeps text from an earlier run from carrying over. The result is
        ' True only when all three lookups leave the message empty.
        _errorMsg = ""

        Dim standardOut As String
        Dim standardErr As String

        ' Check JDK installation
        DeploymentWizardDialog.Instance.CurrentWizard.ExecuteCommandUsingCommandPrompt("where javac", standardOut, standardErr)
        ' A non-empty standard error is appended as it is, without the explanatory text; an empty
        ' one means the output is searched for the expected file name, compared in lower case.
        If String.IsNullOrEmpty(standardErr) Then
            If Not standardOut.ToLower.Contains("javac.exe") Then
                _errorMsg = "JDK installation is required to create an Android application."
                _errorMsg += ControlChars.CrLf + "JDK is not installed on this machine."
                _errorMsg += ControlChars.CrLf + "The program can be downloaded from: http://docs.oracle.com/javase/7/docs/webnotes/install/windows/jdk-installation-windows.html Please set JAVA_HOME and PATH environment variables after installation. "
            End If
        Else
            _errorMsg += standardErr
        End If

        ' Check Android SDK installation
        DeploymentWizardDialog.Instance.CurrentWizard.ExecuteCommandUsingCommandPrompt("where Android", standardOut, standardErr)
        If String.IsNullOrEmpty(standardErr) Then
            If Not standardOut.ToLower.Contains("android.bat") Then
                ' A later check starts its text on a new line when an earlier check already wrote
                ' a message, so the messages of several missing tools stack up in one string.
                If String.IsNullOrEmpty(_errorMsg) Then
                    _errorMsg = "Android SDK installation is required to create an Android application."
                Else
                    _errorMsg += ControlChars.CrLf + "Android SDK installation is required to create an Android application."
                End If
                _errorMsg += ControlChars.CrLf + "Android SDK is not installed on this machine."
                _errorMsg += ControlChars.CrLf + "The program can be downloaded from: https://developer.android.com/sdk/index.html Please set PATH environment variable for tools and platform-tools after installation. "

            Else
                ' Derives the SDK root by removing the tools\android.bat tail from the lookup
                ' output, for example "X:\sdk\tools\android.bat" becomes "X:\sdk". It is stored
                ' under the AndroidSDK option and saved immediately rather than waiting for
                ' SaveSettings.
                Dim androidSDKPath As String = standardOut.Replace("\tools\android.bat", "")
                AppInfoSettings.Current.SetOptionValue("AndroidSDK", androidSDKPath, "", Cdf.Constants.DeviceSizeEnum.Large)
                AppInfoSettings.Current.SaveAppSettings()
            End If
        Else
            _errorMsg += standardErr
        End If

        ' Check Ant installation
        DeploymentWizardDialog.Instance.CurrentWizard.ExecuteCommandUsingCommandPrompt("where Ant", standardOut, standardErr)
        If String.IsNullOrEmpty(standardErr) Then
            If Not standardOut.ToLower.Contains("ant.bat") Then
                If String.IsNullOrEmpty(_errorMsg) Then
                    _errorMsg = "Apache Ant installation is required to create an Android application."
                Else
                    _errorMsg += ControlChars.CrLf + "Apache Ant installation is required to create an Android application."
                End If
                _errorMsg += ControlChars.CrLf + "Ant is not installed on this machine."
                _errorMsg += ControlChars.CrLf + "The program can be downloaded from: http://ant.apache.org/ Please set ANT_HOME and PATH environment variable for Ant after installation. Also make sure to download binary source for Ant."
            End If
        Else
            _errorMsg += standardErr
        End If

        If String.IsNullOrEmpty(_errorMsg) Then
            Return True
        Else
            Return False
        End If
    End Function


    ''' <summary>
    ''' Runs only the checks the selected type needs. For SharePoint, OrElse skips the second check
    ''' after a failed Visual Studio check, so _errorMsg then holds the Visual Studio message.
    ''' Android runs the three tool lookups and iOS needs no check. MSI, network server, cloud and
    ''' deployment folder require CommonUtils.IsWebDeploymentProjectsInstalled to be True; otherwise
    ''' the wizard's WebDeploymentInstalled is called and _errorMsg is cleared, so the caller gets
    ''' False with an empty message.
    ''' </summary>
    Public ReadOnly Property Valid() As Boolean
        Get
            Select Case DeploymentType
                Case DeploymentTypes.SharePointInstaller
                    If Not IsVSInstalled() OrElse Not IsWSPBuilderInstalled() Then
                        Return False
                    End If
                Case DeploymentTypes.CreateAndroidApplication
                    If Not CheckInstallationforAndroid(_errorMsg) Then
                        Return False
                    End If
                Case DeploymentTypes.CreateiOSApplication
                    Return True
                Case Else
                    If Not CommonUtils.IsWebDeploymentProjectsInstalled Then
                        DeploymentWizardDialog.Instance.CurrentWizard.WebDeploymentInstalled()
                        _errorMsg = ""
                        Return False
                    End If
            End Select
            Return True
        End Get
    End Property

    ''' <summary>
    ''' Each of the seven values DeploymentType can return has a case here, as in Feature and
    ''' InfoText, so a value is always returned; a new enum value needs a case in all three.
    ''' </summary>
    Public ReadOnly Property Title() As String
        Get
            Select Case DeploymentType
                Case DeploymentTypes.MSIInstaller
                    Return "Generate MSI Installer"
                Case DeploymentTypes.PublishToLocalServer
                    Return "Publish To Network Server"
                Case DeploymentTypes.SharePointInstaller
                    Return "Generate SharePoint Solution Package"
                Case DeploymentTypes.PublishToCloud
                    Return "Publish To Cloud"
                Case DeploymentTypes.CreateDeploymentFolder
                    Return "Create Deployment Folder"
                Case DeploymentTypes.CreateAndroidApplication
                    Return "Generate Android Application"
                Case DeploymentTypes.CreateiOSApplication
                    Return "Generate iOS Application"
            End Select
        End Get
    End Property

    ''' <summary>
    ''' Same seven cases as Title, worded in lower case.
    ''' </summary>
    Public ReadOnly Property Feature() As String
        Get
            Select Case DeploymentType
                Case DeploymentTypes.MSIInstaller
                    Return "generate MSI installer"
                Case DeploymentTypes.PublishToLocalServer
                    Return "publish to network server"
                Case DeploymentTypes.SharePointInstaller
                    Return "generate SharePoint solution package (.WSP)"
                Case DeploymentTypes.PublishToCloud
                    Return "publish to cloud"
                Case DeploymentTypes.CreateDeploymentFolder
                    Return "create deployment folder"
                Case DeploymentTypes.CreateAndroidApplication
                    Return "generate android application"
                Case DeploymentTypes.CreateiOSApplication
                    Return "generate iOS application"
            End Select
        End Get
    End Property

    ''' <summary>
    ''' Same seven cases as Title; each text ends in a colon.
    ''' </summary>
    Public ReadOnly Property InfoText() As String
        Get
            Select Case DeploymentType
                Case DeploymentTypes.MSIInstaller
                    Return "MSI deployment installer:"
                Case DeploymentTypes.PublishToLocalServer
                    Return "Publishing your application to the network server:"
                Case DeploymentTypes.SharePointInstaller
                    Return "SharePoint solution package:"
                Case DeploymentTypes.PublishToCloud
                    Return "Publishing your application to:"
                Case DeploymentTypes.CreateDeploymentFolder
                    Return "Deployment folder:"
                Case DeploymentTypes.CreateAndroidApplication
                    Return "Generating Android application:"
                Case DeploymentTypes.CreateiOSApplication
                    Return "Generating iOS application:"
            End Select
        End Get
    End Property

    ''' <summary>
    ''' Called once from the constructor; the info tips are positioned through MoveInfoTips.
    ''' </summary>
    Private Sub InitializeInfoTips()
        Dim resources As New System.ComponentModel.ComponentResourceManager(GetType(DeploymentTypeStep))
        MoveInfoTips()
    End Sub

    ''' <summary>
    ''' Restores the saved deployment choice and sets which buttons may be chosen. Saved options are
    ''' read in a fixed priority and the first True one wins; if none is True the default is
    ''' SharePoint for SharePoint applications and the deployment folder otherwise. Example: with
    ''' PublishToCloud and GenerateAndroidApplication both saved as True, rbtnCloud is checked
    ''' because cloud is tested first.
    ''' </summary>
    Public Sub InitRadioButtons()
        _initializeRadioButtonsFlg = True

        ' SharePoint web applications may only use SharePoint, Android or iOS, so the four other
        ' buttons are disabled below. The SharePointInstaller option written by SaveSettings is
        ' not read, since SharePoint is already the fallback in this branch.
        Dim appType As SharedUtils.ApplicationProjectType = AppInfoSettings.Current.GetAppType()
        If appType = SharedUtils.ApplicationProjectType.WebApplicationForSharePoint Then
            ' only sharepoint supported
            If AppInfoSettings.Current.GetOptionBoolean("GenerateAndroidApplication", Nothing, False) Then
                rbtnAndroid.Checked = True
                rbtnAndroid.Focus()
            ElseIf AppInfoSettings.Current.GetOptionBoolean("GenerateiOSApplication", Nothing, False) Then
                rbtniOS.Checked = True
                rbtniOS.Focus()
            Else
                rbtnSharePoint.Checked = True
                rbtnSharePoint.Focus()
            End If
            rbtnMSI.Enabled = False
            rbtnPublishToLocal.Enabled = False
            rbtnCloud.Enabled = False
            rbtnDeploymentFolder.Enabled = False
        Else
            'other app
            rbtnSharePoint.Enabled = False

            ' The deployment folder has no saved key of its own; it is chosen when every key
            ' tested here is False, which is what SaveSettings writes when rbtnDeploymentFolder
            ' was checked.
            If AppInfoSettings.Current.GetOptionBoolean("GenerateMSIInstaller", Nothing, False) Then
                rbtnMSI.Checked = True
                rbtnMSI.Focus()
            ElseIf AppInfoSettings.Current.GetOptionBoolean("PublishToLocalServer", Nothing, False) Then
                rbtnPublishToLocal.Checked = True
                rbtnPublishToLocal.Focus()
            ElseIf AppInfoSettings.Current.GetOptionBoolean("PublishToCloud", Nothing, False) Then
                rbtnCloud.Checked = True
                rbtnCloud.Focus()
            ElseIf AppInfoSettings.Current.GetOptionBoolean("GenerateAndroidApplication", Nothing, False) Then
                rbtnAndroid.Checked = True
                rbtnAndroid.Focus()
            ElseIf AppInfoSettings.Current.GetOptionBoolean("GenerateiOSApplication", Nothing, False) Then
                rbtniOS.Checked = True
                rbtniOS.Focus()
            Else
                rbtnDeploymentFolder.Checked = True
                rbtnDeploymentFolder.Focus()
            End If

            ' On framework 4.5 the MSI button is disabled, and the network server and cloud
            ' buttons follow the application type: off for web sites, on for web applications, and
            ' left as they are for other types. These changes come after the saved choice is
            ' checked, so they do not change which button is checked.
            If ApplicationFunctions.IsFrameWork45() Then
                rbtnMSI.Enabled = False
                Select Case ApplicationFunctions.GetApplicationType()
                    Case SharedUtils.ApplicationProjectType.WebSite
                        rbtnPublishToLocal.Enabled = False
                        rbtnCloud.Enabled = False
                    Case SharedUtils.ApplicationProjectType.WebApplicationForDotNet
                        rbtnPublishToLocal.Enabled = True
                        rbtnCloud.Enabled = True
                End Select
            End If

        End If

        ' Cleared before SetInfoText and before any later user click. DeploymentStepsInit and
        ' SetInfoText are called explicitly because the suppressed handler did not run them.
        _initializeRadioButtonsFlg = False

        DeploymentWizardDialog.Instance.CurrentWizard.DeploymentStepsInit()
        SetInfoText()
    End Sub

    ''' <summary>
    ''' Fills lblInfo with the description of the selected type. For MSI the wording depends first
    ''' on the solution's Visual Studio version, with a note added when that version is not
    ''' installed; an empty or other version falls back to the target framework, and a framework
    ''' outside the four tested values leaves the label text unchanged.
    ''' </summary>
    Private Sub SetInfoText()
        Select Case Me.DeploymentType
            Case DeploymentTypes.MSIInstaller
                Dim frameworkVersion As DesignerSettings.WhichFrameworkVersion = AppInfoSettings.Current.GetFrameworkFromString
                Dim visualSTudioVer As String = VS2005SolutionFile.GetVSVersion
                ' Example: solution version "VS2008" with 2008 missing gives the base text plus
                ' the 2008 install sentence; solution version "VS2013" goes to Case Else and uses
                ' the framework, so a v4_5 framework shows the 2012 sentence.
                If Not String.IsNullOrEmpty(visualSTudioVer) Then
                    Select Case visualSTudioVer
                        Case "VS2010"
                            lblInfo.Text = "Generate a Windows Installer (.msi) file for your application. Only the necessary .aspx, .ascx, binary, image, and other content files will be included." + ControlChars.NewLine + ControlChars.NewLine + "Before generating, please verify and/or update your application's assembly information."
                            If Not SharedUtils.IsVS2010Installed(0) Then
                                lblInfo.Text &= " To generate an MSI installer, Microsoft Visual Studio 2010 must be installed."
                            End If
                        Case "VS2008"
                            lblInfo.Text = "Generate a Windows Installer (.msi) file for your application. Only the necessary .aspx, .ascx, binary, image, and other content files will be included." + ControlChars.NewLine + ControlChars.NewLine + "Before generating, please verify and/or update your application's assembly information."
                            If Not SharedUtils.IsVS2008Installed Then
                                lblInfo.Text &= " To generate an MSI installer, Microsoft Visual Studio 2008 must be installed."
                            End If
                        Case "VS2005"
                            lblInfo.Text = "Generate a Windows Installer (.msi) file for your application. Only the necessary .aspx, .ascx, binary, image, and other content files will be included." + ControlChars.NewLine + ControlChars.NewLine + "Before generating, please verify and/or update your application's assembly information."
                            If Not SharedUtils.IsVS2005Installed Then
                                lblInfo.Text &= " To generate an MSI installer, Microsoft Visual Studio 2005 must be installed."
                            End If
                        Case Else
                            If frameworkVersion = DesignerSettings.WhichFrameworkVersion.v2_0 Then
                                lblInfo.Text = "Generate a Windows Installer (.msi) file for your application. Only the necessary .aspx, .ascx, binary, image, and other content files will be included." + ControlChars.NewLine + ControlChars.NewLine + "Before generating, please verify and/or update your application's assembly information. To generate an MSI installer, Microsoft Visual Studio must be installed."
                            ElseIf frameworkVersion = DesignerSettings.WhichFrameworkVersion.v3_5 Then
                                lblInfo.Text = "Generate a Windows Installer (.msi) file for your application. Only the necessary .aspx, .ascx, binary, image, and other content files will be included." + ControlChars.NewLine + ControlChars.NewLine + "Before generating, please verify and/or update your application's assembly information.  To generate an MSI installer, Microsoft Visual Studio 2008 or above must be installed."
                            ElseIf frameworkVersion = DesignerSettings.WhichFrameworkVersion.v4_0 Then
                                lblInfo.Text = "Generate a Windows Installer (.msi) file for your application. Only the necessary .aspx, .ascx, binary, image, and other content files will be included." + ControlChars.NewLine + ControlChars.NewLine + "Before generating, please verify and/or update your application's assembly information.  To generate an MSI installer, Microsoft Visual Studio 2010 must be installed."
                            ElseIf frameworkVersion = DesignerSettings.WhichFrameworkVersion.v4_5 Then
                                lblInfo.Text = "Generate a Windows Installer (.msi) file for your application. Only the necessary .aspx, .ascx, binary, image, and other content files will be included." + ControlChars.NewLine + ControlChars.NewLine + "Before generating, please verify and/or update your application's assembly information.  To generate an MSI installer, Microsoft Visual Studio 2012 must be installed."
                            End If
                    End Select
                Else
                    If frameworkVersion = DesignerSettings.WhichFrameworkVersion.v2_0 Then
                        lblInfo.Text = "Generate a Windows Installer (.msi) file for your application. Only the necessary .aspx, .ascx, binary, image, and other content files will be included." + ControlChars.NewLine + ControlChars.NewLine + "Before generating, please verify and/or update your application's assembly information. To generate an MSI installer, Microsoft Visual Studio must be installed."
                    ElseIf frameworkVersion = DesignerSettings.WhichFrameworkVersion.v3_5 Then
                        lblInfo.Text = "Generate a Windows Installer (.msi) file for your application. Only the necessary .aspx, .ascx, binary, image, and other content files will be included." + ControlChars.NewLine + ControlChars.NewLine + "Before generating, please verify and/or update your application's assembly information.  To generate an MSI installer, Microsoft Visual Studio 2008 or above must be installed."
                    ElseIf frameworkVersion = DesignerSettings.WhichFrameworkVersion.v4_0 Then
                        lblInfo.Text = "Generate a Windows Installer (.msi) file for your application. Only the necessary .aspx, .ascx, binary, image, and other content files will be included." + ControlChars.NewLine + ControlChars.NewLine + "Before generating, please verify and/or update your application's assembly information.  To generate an MSI installer, Microsoft Visual Studio 2010 must be installed."
                    ElseIf frameworkVersion = DesignerSettings.WhichFrameworkVersion.v4_5 Then
                        lblInfo.Text = "Generate a Windows Installer (.msi) file for your application. Only the necessary .aspx, .ascx, binary, image, and other content files will be included." + ControlChars.NewLine + ControlChars.NewLine + "Before generating, please verify and/or update your application's assembly information.  To generate an MSI installer, Microsoft Visual Studio 2012 must be installed."
                    End If
                End If

            Case DeploymentTypes.PublishToLocalServer
                lblInfo.Text = "Generate a deployment project folder for your application. A single application DLL will be created and only the necessary .aspx, .ascx, binary, image, and other content files will be included. The generated deployment project folder is then copied to your network server."
            Case DeploymentTypes.SharePointInstaller
                lblInfo.Text = "Generate a deployment project folder for your application. A single application WSP will be created which can be deployed to your SharePoint server."
            Case DeploymentTypes.PublishToCloud
                lblInfo.Text = "Generate a deployment project folder for your application. A single application DLL will be created and only the necessary .aspx, .ascx, binary, image, and other content files will be included. The generated deployment project folder is then copied via FTP to a designated server."
            Case DeploymentTypes.CreateDeploymentFolder
                ' On framework 4.5 the text describes a publishing profile instead of a single
                ' DLL, and it names separate client and server applications when
                ' ApplicationSettings reports RestfulEnabled.
                If ApplicationFunctions.IsFrameWork45() Then
                    If BaseClasses.Configuration.ApplicationSettings.Current.RestfulEnabled Then
                        lblInfo.Text = "A Publishing profile will be added to generated Client and Server applications, which will be used to package the deployment folders. Deployment packages will be created and only the necessary .aspx, .ascx, binary, image, and other content files will be included. The generated deployment folders can be imported to your production server for deployment."
                    Else
                        lblInfo.Text = "Add a publishing profile to your application which will package a deployment folder. A deployment package will be created and only the necessary .aspx, .ascx, binary, image, and other content files will be included.  The generated deployment folder can be copied to your production server for deployment."
                    End If
                Else
                    lblInfo.Text = "Generate a deployment project folder for your application. A single application DLL will be created and only the necessary .aspx, .ascx, binary, image, and other content files will be included.  The generated deployment project folder can be copied to your production server for deployment."
                End If
            Case DeploymentTypes.CreateAndroidApplication
                lblInfo.Text = "Generate an Android application and digitally signed Android application package. "
            Case DeploymentTypes.CreateiOSApplication
                lblInfo.Text = "Generate an iOS application which needs to be digitally signed and submitted to the app store using XCode. "
        End Select
    End Sub

    ''' <summary>
    ''' Shared CheckedChanged handler for all seven buttons. Checking a radio button also unchecks
    ''' the previous one, so the event fires twice per switch; only the call for the newly checked
    ''' button, where Checked is True, does any work. Calls made while InitRadioButtons runs are
    ''' ignored.
    ''' </summary>
    Private Sub rbtnMSI_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles rbtnMSI.CheckedChanged, rbtnPublishToLocal.CheckedChanged, rbtnSharePoint.CheckedChanged, rbtnCloud.CheckedChanged, rbtnDeploymentFolder.CheckedChanged, rbtnAndroid.CheckedChanged, rbtniOS.CheckedChanged
        If _initializeRadioButtonsFlg = True Then
            Exit Sub
        End If

        Dim currentlyChecked As RadioButton = DirectCast(sender, RadioButton)
        If currentlyChecked.Checked Then
            ' On framework 4.5 MSI stays disabled, and choosing cloud or network server shows a
            ' message and moves the choice to the deployment folder. Setting
            ' rbtnDeploymentFolder.Checked raises this handler again for that button, which runs
            ' DeploymentStepsInit and SetInfoText, so this call exits without doing them a second
            ' time. Example: with version "VS2012" the user clicks cloud, sees the 2012 message,
            ' and ends on the folder choice with its info text.
            If ApplicationFunctions.IsFrameWork45() Then
                rbtnMSI.Enabled = False
                ' The buttons are identified by their Name strings, so renaming either control in
                ' the designer stops this branch from matching.
                If currentlyChecked.Name = "rbtnCloud" _
                OrElse currentlyChecked.Name = "rbtnPublishToLocal" _
                Then
                    Dim msg As String = ""
                    Dim result As MsgBoxResult
                    Dim vsVersion As String = VS2005SolutionFile.GetVSVersion
                    ' VS2012 and VS2013 get a version-specific message text.
                    If "VS2012" = vsVersion Then
                        msg = "Use Visual Studio 2012 for this method of deployment."
                    ElseIf "VS2013" = vsVersion Then
                        msg = "Use Visual Studio 2013 for this method of deployment."
                    Else
                        msg = "This method of deployment is not available for this application. Deployment folder will be selected instead."
                    End If
                    ' OkOnly gives a single button, so the box serves only as a notice before the
                    ' choice is switched.
                    result = MsgBox(msg, MsgBoxStyle.OkOnly, "Deployment Wizard")
                    rbtnDeploymentFolder.Checked = True
                    Exit Sub
                End If
            End If
            ' For every other choice the wizard rebuilds its later steps for the new type, and the
            ' label text is refreshed to match.
            DeploymentWizardDialog.Instance.CurrentWizard.DeploymentStepsInit()
            SetInfoText()
        End If
    End Sub

    ''' <summary>
    ''' Writes one Boolean per button except the deployment folder, so six False values stand for
    ''' the folder, which InitRadioButtons reads back as its default. Called from ValidateStep.
    ''' </summary>
    Friend Sub SaveSettings()
        AppInfoSettings.Current.SetOptionValue("GenerateMSIInstaller", rbtnMSI.Checked, Nothing, Cdf.Constants.DeviceSizeEnum.Large)
        AppInfoSettings.Current.SetOptionValue("PublishToLocalServer", rbtnPublishToLocal.Checked, Nothing, Cdf.Constants.DeviceSizeEnum.Large)
        AppInfoSettings.Current.SetOptionValue("SharePointInstaller", rbtnSharePoint.Checked, Nothing, Cdf.Constants.DeviceSizeEnum.Large)
        AppInfoSettings.Current.SetOptionValue("PublishToCloud", rbtnCloud.Checked, Nothing, Cdf.Constants.DeviceSizeEnum.Large)
        AppInfoSettings.Current.SetOptionValue("GenerateAndroidApplication", rbtnAndroid.Checked, Nothing, Cdf.Constants.DeviceSizeEnum.Large)
        AppInfoSettings.Current.SetOptionValue("GenerateiOSApplication", rbtniOS.Checked, Nothing, Cdf.Constants.DeviceSizeEnum.Large)
    End Sub

    ''' <summary>
    ''' Each InitializeStep resets the buttons from saved settings, replacing any click that was not
    ''' yet saved.
    ''' </summary>
    Private Sub DeploymentTypeStep_InitializeStep(ByVal sender As System.Object, ByVal e As EventArgs) Handles MyBase.InitializeStep
        ' Set up based on previously saved settings
        InitRadioButtons()
    End Sub

    ''' <summary>
    ''' Saves the choice without setting e.Cancel, so this handler does not block leaving the step;
    ''' prerequisite checks live in Valid, which is not called here.
    ''' </summary>
    Private Sub DeploymentTypeStep_ValidateStep(ByVal sender As Object, ByVal e As CancelEventArgs) Handles MyBase.ValidateStep
        SaveSettings()
    End Sub

    ''' <summary>
    ''' Recomputes the info tip position, which depends on the SharePoint button's right edge,
    ''' whenever that button's size changes.
    ''' </summary>
    Private Sub rbtnSharePoint_SizeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles rbtnSharePoint.SizeChanged
        MoveInfoTips()
    End Sub

    ''' <summary>
    ''' Computes a point whose X is the right edge of rbtnSharePoint and whose Y is the vertical gap
    ''' between rbtnCloud and rbtnPublishToLocal; for example, a button at X 20 with width 150 and
    ''' buttons at Y 40 and Y 64 give (170, 24).
    ''' </summary>
    Private Sub MoveInfoTips()
        Dim xPos As Integer
        Dim yPos As Integer

        ' Adjust offsets as necessary
        xPos = rbtnSharePoint.Location.X + rbtnSharePoint.Width
        Dim infoTipLocation As New Point(xPos, 0)
        yPos = rbtnCloud.Location.Y - rbtnPublishToLocal.Location.Y
        infoTipLocation.Offset(0, yPos)

    End Sub

    Private Sub DeploymentTypeStep_ShowStep(ByVal sender As System.Object, ByVal e As TSWizards.ShowStepEventArgs) Handles MyBase.ShowStep

    End Sub
End Class
End Namespace
