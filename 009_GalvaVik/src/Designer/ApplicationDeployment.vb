' Runs a deployment of the designed application, chosen in a wizard. Deploy stores the wizard
' settings in a shared field and creates one agent for the chosen deployment type. It then calls
' the agent's Start, its Deploy (either directly or behind a progress dialog) and its Finish, and
' shows any failure in a message box. The outer class also implements the progress dialog's work
' interface, so the dialog calls back into DoWork, GetMaxSteps and GetCancelConfirmation, which
' forward to the current agent. Every agent follows the IDeploy contract, and all except the
' interface derive from DeploymentFolder, which builds the application and creates the deployment
' folder. Start must run first because later steps use objects it creates, such as the publish
' connection or the Android native app.
#Region " Imports "

Imports System.IO
Imports BaseClasses
Imports BaseClasses.Utils
Imports BaseClasses.Configuration
Imports GalvaVik.Designer
Imports GalvaVik.DesignerUI
Imports GalvaVik.DesignerUI.Dialogs

#End Region

Namespace Designer
    ''' <summary>
    ''' One instance can run several deployments in turn. Each call to Deploy replaces the shared
    ''' wizard settings and, for recognised deployment types, the agent held in deploymentAgent.
    ''' </summary>
    Public Class ApplicationDeployment : Implements GalvaVik.DesignerUI.Dialogs.IWorkProgress
        ''' <summary>
        ''' Shared across all instances and nested agents, which read it directly (PublishToCloud
        ''' takes FtpPassword from it). Each call to Deploy overwrites it, so the latest wizard
        ''' wins.
        ''' </summary>
        Protected Shared _wizard As IDeploymentSettings

#Region "ctor"
        ''' <summary>
        ''' Set only by DoWork, from the agent's Deploy result. While it is False,
        ''' GetCancelConfirmation accepts a cancel without asking the user.
        ''' </summary>
        Private doWorkSucceeded As Boolean = False
        Private progressDlg As ProgressDialog = Nothing
        ''' <summary>
        ''' Filled by CreateAgent for each deployment. It stays Nothing, or keeps the previous
        ''' agent, when the deployment type matches no case there.
        ''' </summary>
        Private deploymentAgent As IDeploy = Nothing
#End Region

#Region "Work Progress (Async) Interface"
        Public Function GetLastError() As String Implements GalvaVik.DesignerUI.Dialogs.IWorkProgress.GetLastError
            Return ""
        End Function

        ''' <summary>
        ''' Called by the progress dialog with its BackgroundWorker and event args. The agent uses
        ''' them to report progress and to notice a cancel request, and the result is kept so that
        ''' the cancel prompt can depend on it.
        ''' </summary>
        Public Function DoWork(ByVal worker As System.ComponentModel.BackgroundWorker, ByVal e As System.ComponentModel.DoWorkEventArgs) As Boolean Implements GalvaVik.DesignerUI.Dialogs.IWorkProgress.DoWork
            doWorkSucceeded = deploymentAgent.Deploy(worker, e)
            Return doWorkSucceeded
        End Function

        Public Function GetCancelConfirmation() As Boolean Implements GalvaVik.DesignerUI.Dialogs.IWorkProgress.GetCancelConfirmation
            'If publish was interuptted, non-native info will be inconsistent
            If Not doWorkSucceeded Then
                ' Without a recorded successful Deploy, a cancel is accepted at once and no
                ' question is shown.
                Return True
            End If
            Dim confirmation As String = "Are you sure you want to cancel publishing your application?" + Chr(13) & Chr(10) & _
                "If you cancel, files already transferred will not be deleted from the destination location and your published application may be in an inconsistent state."
            Dim messageBoxResult As DialogResult
            ' Button2 (No) is the default, so pressing Enter at the prompt keeps the publish
            ' running. Only an explicit Yes returns True.
            messageBoxResult = MessageBox.Show(confirmation, "Cancel Publishing Application", _
                                         MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2)
            If messageBoxResult = DialogResult.Yes Then
                Return True
            End If
            Return False
        End Function

        ''' <summary>
        ''' DeployStarted uses this count to choose its route. Zero calls the agent's Deploy
        ''' directly; a positive count runs it behind the progress dialog.
        ''' </summary>
        Public Function GetMaxSteps() As Integer Implements GalvaVik.DesignerUI.Dialogs.IWorkProgress.GetMaxSteps
            Return deploymentAgent.GetMaxSteps()
        End Function
#End Region
        ''' <summary>
        ''' Public entry point. Any exception from agent creation, Start, Deploy or Finish ends up
        ''' in the catch below and is shown as a warning. Nothing is rethrown to the caller.
        ''' </summary>
        Public Sub Deploy(ByVal wizard As IDeploymentSettings)
            _wizard = wizard
            Try
                TryToDeploy()
            Catch ex As System.Exception
                MessageBox.Show(ex.Message, "Deployment", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End Try
        End Sub

#Region "private members"

        ''' <summary>
        ''' Start returns False without throwing only when the agent failed and left ErrorMessage
        ''' empty. In that case the deployment stops quietly, with no message box.
        ''' </summary>
        Private Sub TryToDeploy()
            If Not Me.Start() Then Exit Sub
            DeployStarted()
        End Sub

        ''' <summary>
        ''' The deployment once its agent has started: the agent's Deploy (through the progress dialog
        ''' when it counts steps), then its Finish.
        ''' </summary>
        Private Sub DeployStarted()
            Dim deploymentSucceded As Boolean = False
            Dim message As String
            Dim errorMessage As String = ""
            ' The step count decides the route. AndroidApplicationInstaller returns 5 and the
            ' publish agents return their file count, so they go through the dialog.
            ' DeploymentFolder, SharePointInstaller and iOSApplicationInstaller return 0, and
            ' CreateMSIInstaller inherits that 0, so they take the direct branch.
            If Me.deploymentAgent.GetMaxSteps() > 0 Then
                'deploy through progress dlg
                deploymentSucceded = DeployThroughProgressDlg(errorMessage)
            Else
                ' With no dialog, the worker and event args are Nothing. Agents test worker for
                ' Nothing before reporting progress or reading CancellationPending.
                deploymentSucceded = Me.deploymentAgent.Deploy(Nothing, Nothing)
                If deploymentSucceded Then
                    Dim successMessage As String = _wizard.GetDeploymentInfo + "was successfully created."
                    MessageBox.Show(successMessage, "Application Deployment Wizard", MessageBoxButtons.OK, MessageBoxIcon.Information)
                End If
            End If
            ' errorMessage is set only by DeployThroughProgressDlg after the user cancelled.
            ' Finish(False) gives the agent its cleanup, and the Sub returns without throwing, so
            ' only the cancel notice is shown.
            If Not String.IsNullOrEmpty(errorMessage) Then
                message = Me.Finish(False)
                'AndroidApplicationInstaller doesn't return User defined error message thus deploymentSucceded is set to true.
                'Therefore even though there's a messagebox shown
                'Publish wizard should close if it is launched through Build App wizard.
                Exit Sub
            End If
            ' Finish takes the flag ByRef. If the agent's own Finish fails, deploymentSucceded
            ' turns False here and the returned text is the agent's error, which is then thrown to
            ' Deploy's message box.
            message = Me.Finish(deploymentSucceded)
            If deploymentSucceded = False Then
                Throw New System.Exception(message)
            End If
        End Sub

        ''' <summary>
        ''' Some times a progressDlg is not needed.
        ''' e.g. creating a network drive.
        ''' </summary>
        Private Function DeployThroughProgressDlg(ByRef message As String) As Boolean
            Dim success As Boolean = False

            Dim dialogResult As DialogResult
            Dim progressDlg As ProgressDialog = Nothing
            ' The dialog receives Me as its IWorkProgress, so it drives DoWork, GetMaxSteps and
            ' GetCancelConfirmation on this instance while it is open.
            progressDlg = New GalvaVik.DesignerUI.Dialogs.ProgressDialog("Deployment", "android application generation", Me)
            progressDlg.InfoText = _wizard.GetDeploymentInfo
            progressDlg.Run()
            ' ShowDialog blocks until the dialog closes, and its result alone decides the outcome.
            dialogResult = progressDlg.ShowDialog()
            ' Only DialogResult.OK counts as success. Any result other than OK or Cancel returns
            ' False with message left empty, so DeployStarted then calls Finish(False) and throws
            ' the agent's ErrorMessage.
            success = dialogResult = DialogResult.OK
            ' On Cancel, message becomes non-empty, which sends DeployStarted into its cancel
            ' branch whatever value is returned here.
            If success = False And dialogResult = DialogResult.Cancel Then
                If dialogResult = DialogResult.Cancel Then
                    MessageBox.Show("Android application generation is cancelled.", "Application Deployment Wizard", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    message = "Application generation is cancelled."
                End If
                ' When the cancelled agent recorded no error, the result is reported as True.
                If Me.deploymentAgent.ErrorMessage Is Nothing Then
                    success = True
                End If
            End If
            Return success
        End Function

        Private Sub CreateAgent()
            ' Maps each wizard deployment type to its agent class. A type that is not listed
            ' leaves deploymentAgent unchanged.
            Select Case _wizard.DeploymentType
                Case DeploymentTypes.MSIInstaller
                    deploymentAgent = New CreateMSIInstaller
                Case DeploymentTypes.PublishToLocalServer
                    deploymentAgent = New PublishToLocalServer
                Case DeploymentTypes.SharePointInstaller
                    deploymentAgent = New SharePointInstaller
                Case DeploymentTypes.PublishToCloud
                    deploymentAgent = New PublishToCloud
                Case DeploymentTypes.CreateDeploymentFolder
                    deploymentAgent = New DeploymentFolder
                Case DeploymentTypes.CreateAndroidApplication
                    deploymentAgent = New AndroidApplicationInstaller
                Case DeploymentTypes.CreateiOSApplication
                    deploymentAgent = New iOSApplicationInstaller
            End Select
        End Sub

        ''' <summary>
        ''' Creates the agent and runs its Start. A non-empty ErrorMessage is turned into an
        ''' exception even when Start returned True. A False result with no message just ends
        ''' TryToDeploy quietly.
        ''' </summary>
        Private Function Start() As Boolean
            Dim success As Boolean = False
            CreateAgent()
            If deploymentAgent IsNot Nothing Then
                success = deploymentAgent.Start()
            End If
            If deploymentAgent.ErrorMessage IsNot Nothing AndAlso Not deploymentAgent.ErrorMessage = "" Then
                Throw New System.Exception(deploymentAgent.ErrorMessage)
            End If
            Return success
        End Function

        ''' <summary>
        ''' make sure that the deployment folder has succeeded before post processing.
        ''' </summary>
        Private Function Finish(ByRef deploymentSucceded As Boolean) As String
            Dim errMsg As String = ""
            ' On success, the agent's Finish result is written back through the ByRef flag so the
            ' caller sees a failed Finish, and the error is read after Finish so it includes any
            ' failure there.
            If deploymentSucceded Then
                deploymentSucceded = deploymentAgent.Finish(deploymentSucceded)
                errMsg = deploymentAgent.ErrorMessage
            Else
                ' On failure, the error is read before Finish runs. This keeps the original
                ' failure text even when Finish writes its own message, as the publish agents do
                ' when closing the connection fails.
                errMsg = deploymentAgent.ErrorMessage
                deploymentAgent.Finish(deploymentSucceded)
            End If
            Return errMsg
        End Function
#End Region

#Region "Classes"

        ''' <summary>
        ''' Contract every agent follows. Start does the main preparation, Deploy the optional
        ''' step-counted work, and Finish the cleanup. A non-empty ErrorMessage after Start makes
        ''' the whole deployment fail with that text.
        ''' </summary>
        Private Interface IDeploy
            Function Start() As Boolean
            Function Finish(ByVal succeed As Boolean) As Boolean
            Function Deploy(ByVal worker As System.ComponentModel.BackgroundWorker, ByVal e As System.ComponentModel.DoWorkEventArgs) As Boolean
            Function GetMaxSteps() As Integer
            ReadOnly Property ErrorMessage() As String
        End Interface

        ''' <summary>
        ''' Base agent and the CreateDeploymentFolder deployment type. Its Start builds the
        ''' application and writes the deployment folder, either as one folder or as separate client
        ''' and server folders when RESTful mode is on. Deploy and Finish do nothing. Derived agents
        ''' reuse its build and folder code and its errMsg field.
        ''' </summary>
        Private Class DeploymentFolder : Implements IDeploy
            ''' <summary>
            ''' Passed to AddWebDeploymentProject. Only CreateMSIInstaller sets it to True.
            ''' </summary>
            Private _generateMSI As Boolean = False
            ''' <summary>
            ''' Reset to False before each build and set by BuildCompleted. A build counts as
            ''' successful only if this is True when BuildApplication returns; if the event has not
            ''' fired by then, it stays False and the build is treated as failed.
            ''' </summary>
            Private _BuildWasSuccessful As Boolean
            Private _BuiltCurrentPageOnly As Boolean
            Friend Sub New()
                ' Subscribes to MainForm's BuildComplete so that the result of BuildApplication
                ' can be read from the event arguments.
                AddHandler GalvaVik.DesignerUI.Main.MainForm.Instance.BuildComplete, AddressOf BuildCompleted
            End Sub

            Friend WriteOnly Property GenerateMSI() As Boolean
                Set(ByVal value As Boolean)
                    _generateMSI = value
                End Set
            End Property

            Friend Sub BuildCompleted(ByVal sender As Object, ByVal args As DesignerUI.Main.BuildCompleteEventArgs)
                _BuildWasSuccessful = args.BuildWasSuccessful
                _BuiltCurrentPageOnly = args.BuildCurrentPageOnly
            End Sub

            ''' <summary>
            ''' Protected so that derived agents write their own failure text here. It is Nothing
            ''' until a failure sets it, and ApplicationDeployment.Start treats both Nothing and an
            ''' empty string as no error.
            ''' </summary>
            Protected errMsg As String
            Friend ReadOnly Property ErrorMessage() As String Implements ApplicationDeployment.IDeploy.ErrorMessage
                Get
                    Return errMsg
                End Get
            End Property

            ''' <summary>
            ''' Zero steps means DeployStarted skips the progress dialog and calls Deploy directly.
            ''' </summary>
            Public Function GetMaxSteps() As Integer Implements ApplicationDeployment.IDeploy.GetMaxSteps
                Return 0
            End Function

            ''' <summary>
            ''' All the work happens in Start, so the direct Deploy call reports success.
            ''' </summary>
            Friend Function Deploy(ByVal worker As System.ComponentModel.BackgroundWorker, ByVal e As System.ComponentModel.DoWorkEventArgs) As Boolean Implements ApplicationDeployment.IDeploy.Deploy
                Return True
            End Function

            ''' <summary>
            ''' Builds the application and writes it to the DefaultDeploymentFolder option, or to a
            ''' subfolder when appExtendedName is given. For example, a base of C:\Deploy with
            ''' Shop_Client gives C:\Deploy\Shop_Client. Failures throw or return False, and Start
            ''' catches the exceptions.
            ''' </summary>
            Friend Function CreateDeploymentFolder(Optional ByVal appExtendedName As String = "") As Boolean
                Dim success As Boolean = False
                _BuildWasSuccessful = False
                _BuiltCurrentPageOnly = False
                Dim deploymentFolder As String = ""
                If String.IsNullOrEmpty(appExtendedName) Then
                    deploymentFolder = CStr(AppInfoSettings.Current.GetOptionValue("DefaultDeploymentFolder", Nothing, Cdf.Constants.DeviceSizeEnum.Large))
                Else
                    deploymentFolder = CStr(AppInfoSettings.Current.GetOptionValue("DefaultDeploymentFolder", Nothing, Cdf.Constants.DeviceSizeEnum.Large)) + "\" + appExtendedName
                End If
                ' A Nothing or empty error list means the folder is writable. In that case the
                ' existing folder is deleted first and any deletion error is ignored. Otherwise
                ' the exception reaches Start, which turns it into errMsg.
                Dim listOfErrors As List(Of String) = DesignerUI.PageBuilder.PageUtils.IsDirectoryWritable(deploymentFolder, True, False, True, "save", True)
                If listOfErrors Is Nothing OrElse listOfErrors.Count = 0 Then
                    Try
                        FileUtils.DeleteDirectory(deploymentFolder, True, True)
                    Catch
                    End Try
                Else
                    Throw New System.Exception("The deployment application directory: " + deploymentFolder + " is write protected.")
                End If

                ProjectUtils.AddWebDeploymentProject(_generateMSI, deploymentFolder, appExtendedName)

                ' On VS2012 or VS2013 the application is built here only when no subfolder name is
                ' given. With a name, the call comes from CreateRestfulDeployment, which has
                ' already built, so success is set directly. PublishFrameworkDeployment then
                ' signals success by returning 0.
                Dim vsVersion As String = VS2005SolutionFile.GetVSVersion
                If vsVersion = "VS2012" OrElse vsVersion = "VS2013" Then
                    If String.IsNullOrEmpty(appExtendedName) Then
                        success = BuildMenuHandler.BuildApplication(True, False, False, False, Nothing, DesignerSettings.Current.UsePreCompilation, Nothing, Nothing, Nothing, False, True, False)
                        success = success AndAlso Not BuildMenuHandler.StopBuild AndAlso _BuildWasSuccessful
                    Else
                        success = True
                    End If
                    If success Then
                        Dim num As Integer
                        num = DeploymentTools.PublishFrameworkDeployment(Nothing, False, appExtendedName)
                        success = (num = 0)
                    Else
                        ' A failed build throws instead of returning False, so the text reaches
                        ' errMsg through the catch in Start.
                        Throw New System.Exception("Unable to build application. Deployment failed")
                    End If
                Else
                    ' Other Visual Studio versions update the installer product information and
                    ' build with the third flag set. The CBF and TBF files are removed only after
                    ' a successful build.
                    ProjectUtils.UpdateDeploymentInstallerProductInformation()
                    success = BuildMenuHandler.BuildApplication(True, False, True, False, Nothing, DesignerSettings.Current.UsePreCompilation, Nothing, Nothing, Nothing, False, True, False) AndAlso Not BuildMenuHandler.StopBuild AndAlso _BuildWasSuccessful
                    If success Then
                        ProjectUtils.DeleteCBFandTBFfromDeployment()
                    End If
                End If

                Return success
            End Function

            Public Function Finish(ByVal succeed As Boolean) As Boolean Implements ApplicationDeployment.IDeploy.Finish
                Return True
            End Function

            ''' <summary>
            ''' Builds once, then creates client and server working folders and, for web application
            ''' projects, compiles each of them. It then writes one deployment folder per side and
            ''' finally deletes the working folders. Each failure sets errMsg and returns False.
            ''' </summary>
            Friend Function CreateRestfulDeployment() As Boolean
                Dim success As Boolean = False
                Dim framework As DesignerSettings.WhichFrameworkVersion = AppInfoSettings.Current.GetFrameworkFromString
                Dim applicationType As SharedUtils.ApplicationProjectType = ApplicationFunctions.GetApplicationType
                Dim deploymentFolder As String = SharedUtils.GetApplicationDirectory
                Dim ApplicationName As String = ApplicationFunctions.GetApplicationName
                ' responseFolder is the folder above the application's. If the directory is
                ' X\Shop and the name Shop, responseFolder is X\ and the folders are X\Shop_Client
                ' and X\Shop_Server.
                Dim responseFolder As String = Path.GetDirectoryName(deploymentFolder.TrimEnd("\"c, "/"c)) & Path.DirectorySeparatorChar
                Dim applicationNameClient As String = ApplicationName + "_Client"
                Dim applicationNameServer As String = ApplicationName + "_Server"
                Dim clientFolder As String = responseFolder + applicationNameClient
                Dim serverFolder As String = responseFolder + applicationNameServer
                Try
                    Dim profileName = ""
                    ProjectUtils.CheckIfPublishProfileExist(profileName, "")
                    _BuildWasSuccessful = False
                    _BuiltCurrentPageOnly = False
                    ' Both flags are reset first so that only the BuildComplete event raised by
                    ' this build can mark it as successful.
                    success = BuildMenuHandler.BuildApplication(True, False, False, False, Nothing, DesignerSettings.Current.UsePreCompilation, Nothing, Nothing, Nothing, False, True, False) AndAlso Not BuildMenuHandler.StopBuild AndAlso _BuildWasSuccessful
                    If Not success Then
                        errMsg = "Unable to build application. Deployment failed"
                        Return success
                    End If
                    ProjectUtils.CreateClientAndServerDir(clientFolder, serverFolder)
                    ProjectUtils.UpdateClientAndServerDirForDeployment(clientFolder, serverFolder)
                    Dim clientCompileResult As Integer = 0
                    Dim serverCompileResult As Integer = 0
                    ' Client and server are compiled only for web application projects;
                    ' CompileApplication returns 0 on success and both must be 0.
                    If (applicationType = SharedUtils.ApplicationProjectType.WebApplicationForDotNet) Then
                        If (DeploymentTools.CanBuildWithVS(framework)) Then
                            clientCompileResult = (DeploymentTools.CompileApplication(False, False, Nothing, False, clientFolder))
                            serverCompileResult = (DeploymentTools.CompileApplication(False, False, Nothing, False, serverFolder))
                            If Not clientCompileResult = 0 OrElse Not serverCompileResult = 0 Then
                                errMsg = "Unable to compile application. Deployment failed"
                                Return success
                            End If
                        Else
                            errMsg = "No Visual Studio found. Unable to compile application."
                            Return success
                        End If
                    End If
                Catch e As Exception
                    ' Exceptions from the build or compile steps are appended to whatever errMsg
                    ' already holds.
                    errMsg = errMsg + e.Message
                    Return False
                End Try
                'If building and compiling is successful, create deployment folder's
                success = CreateDeploymentFolder(applicationNameClient) AndAlso CreateDeploymentFolder(applicationNameServer)
                If Not success Then
                    errMsg = "Unable to build application. Deployment failed"
                    Return success
                End If
                ' The client and server working folders are removed only for web application projects
                ' and only after both deployment folders were created.
                If applicationType = SharedUtils.ApplicationProjectType.WebApplicationForDotNet Then
                    ' Working folders are removed only on the web application path, after both
                    ' deployment folders exist.
                    FileUtils.DeleteDirectory(clientFolder, True, True)
                    FileUtils.DeleteDirectory(serverFolder, True, True)
                End If
                Return success
            End Function

            ''' <summary>
            ''' The RestfulEnabled setting chooses between the split client/server deployment and a
            ''' single folder. Any exception becomes errMsg and False, so
            ''' ApplicationDeployment.Start then throws that text.
            ''' </summary>
            Public Function Start() As Boolean Implements ApplicationDeployment.IDeploy.Start
                Dim sucess As Boolean
                Try
                    If ApplicationSettings.Current.RestfulEnabled Then
                        sucess = CreateRestfulDeployment()
                    Else
                        sucess = CreateDeploymentFolder()
                    End If
                Catch ex As System.Exception
                    Dim framework As DesignerSettings.WhichFrameworkVersion = AppInfoSettings.Current.GetFrameworkFromString
                    errMsg = ""
                    ' The "could not be generated" prefix is added for every framework except
                    ' v4_5, where only the exception text is kept.
                    If framework <> DesignerSettings.WhichFrameworkVersion.v4_5 Then
                        errMsg = "The Deployment Installer could not be generated. "
                    End If
                    errMsg &= ex.Message
                    sucess = False
                End Try
                Return sucess
            End Function
        End Class


        ''' <summary>
        ''' Writes the deployment folder, then copies it to the DefaultLocalServer location through
        ''' a NetworkPublish connection that Start opens. The copy runs in Deploy behind the
        ''' progress dialog, whose step count is the number of files.
        ''' </summary>
        Private Class PublishToLocalServer : Inherits DeploymentFolder : Implements IDeploy
            Private publish As NetworkPublish = Nothing
            Public Sub New()

            End Sub

            'could create the folders on the local machine or could go in once created
            Friend Overloads Function Start() As Boolean Implements IDeploy.Start
                Try
                    ' This calls the base single-folder build directly, so the RESTful setting is
                    ' not consulted on this path.
                    If Not CreateDeploymentFolder() Then
                        Return False
                    End If
                    ' The source of the copy is the same DefaultDeploymentFolder that
                    ' CreateDeploymentFolder has just written.
                    Dim buildApplication As String = CStr(AppInfoSettings.Current.GetOptionValue("DefaultDeploymentFolder", Nothing, Cdf.Constants.DeviceSizeEnum.Large))
                    Dim lsDefaultLocalServer As String = CStr(AppInfoSettings.Current.GetOptionValue("DefaultLocalServer", Nothing, Cdf.Constants.DeviceSizeEnum.Large))
                    publish = New NetworkPublish(buildApplication, lsDefaultLocalServer)
                    publish.OpenConnection()
                Catch ex As System.Exception
                    errMsg = "The Deployment to local server failed. " + ex.Message
                    Return False
                End Try
                Return True
            End Function

            ''' <summary>
            ''' Closes the connection whatever the value of succeed. A failure replaces errMsg, but
            ''' Finish in ApplicationDeployment has already read the earlier error on the failure
            ''' path.
            ''' </summary>
            Friend Overloads Function Finish(ByVal succeed As Boolean) As Boolean Implements IDeploy.Finish
                Try
                    publish.CloseConnection()
                Catch ex As System.Exception
                    errMsg = "CloseConnection() failed. " + ex.Message
                    Return False
                End Try
                Return True
            End Function

            ''' <summary>
            ''' Needs the publish object created in Start. DeployStarted calls this only after Start
            ''' has succeeded. Zero files means Deploy is called without a dialog.
            ''' </summary>
            Public Overloads Function GetMaxSteps() As Integer Implements ApplicationDeployment.IDeploy.GetMaxSteps
                Return publish.FilesList.Length
            End Function

            ''' <summary>
            ''' Copies the files, passing the worker and event args so the dialog can show progress
            ''' and accept a cancel. The connection is closed after the copy.
            ''' </summary>
            Friend Overloads Function Deploy(ByVal worker As System.ComponentModel.BackgroundWorker, ByVal e As System.ComponentModel.DoWorkEventArgs) As Boolean Implements IDeploy.Deploy
                Try
                    publish.Start(worker, e)
                    publish.CloseConnection()
                Catch ex As System.Exception
                    errMsg = "The Deployment to local server failed. " + ex.Message
                    Return False
                End Try
                Return True
            End Function
        End Class


        ''' <summary>
        ''' Same shape as PublishToLocalServer, but the target is an FTP server. Start writes the
        ''' folder and connects, Deploy uploads behind the progress dialog, and Finish closes the
        ''' connection.
        ''' </summary>
        Private Class PublishToCloud : Inherits DeploymentFolder : Implements IDeploy

            Private publish As FTPPublish = Nothing
            Public Sub New()

            End Sub

            Public Overloads Function GetMaxSteps() As Integer Implements ApplicationDeployment.IDeploy.GetMaxSteps
                Return publish.FilesList.Length
            End Function

            ''' <summary>
            ''' The folder is written before connecting, so a build failure stops the deployment
            ''' before any FTP traffic.
            ''' </summary>
            Friend Overloads Function Start() As Boolean Implements IDeploy.Start
                Try
                    If Not CreateDeploymentFolder() Then
                        Return False
                    End If
                Catch ex As System.Exception
                    errMsg = "Publish to Cloud failed. " + ex.Message
                    Return False
                End Try
                Return Connect()
            End Function

            ''' <summary>Past the deployment folder and its build: the connection to the FTP server the folder is published to.</summary>
            Friend Function Connect() As Boolean
                Try
                    Dim lsFTPServerPath As String = CStr(AppInfoSettings.Current.GetOptionValue("FTPServerPath", Nothing, Cdf.Constants.DeviceSizeEnum.Large))
                    Dim lsFTPUser As String = CStr(AppInfoSettings.Current.GetOptionValue("FTPUser", Nothing, Cdf.Constants.DeviceSizeEnum.Large))
                    Dim serverName As String
                    Dim path As String
                    Dim username As String = lsFTPUser
                    ' The password comes from the wizard settings and is not read from the
                    ' application options.
                    Dim password As String = _wizard.FtpPassword
                    ' The configured server path is parsed as a Uri. The host becomes serverName,
                    ' and the absolute path without its leading slash becomes the remote folder;
                    ' for example, a path of /site/app gives site/app.
                    Dim ftpServer As Uri = New Uri(lsFTPServerPath)
                    serverName = ftpServer.Host
                    path = (ftpServer.AbsolutePath().Substring(1))
                    Dim buildApplication As String = CStr(AppInfoSettings.Current.GetOptionValue("DefaultDeploymentFolder", Nothing, Cdf.Constants.DeviceSizeEnum.Large))
                    publish = New FTPPublish(buildApplication, serverName, path, username, password)
                    publish.OpenConnection()
                Catch ex As System.Exception
                    errMsg = "Publish to Cloud failed. " + ex.Message
                    Return False
                End Try
                Return True
            End Function

            ''' <summary>
            ''' Runs on both success and failure. A failed close returns False, which on the success
            ''' path turns the whole deployment into a failure.
            ''' </summary>
            Friend Overloads Function Finish(ByVal succeed As Boolean) As Boolean Implements IDeploy.Finish
                Try
                    publish.CloseConnection()
                Catch ex As System.Exception
                    errMsg = "Publish to Cloud CloseConnection() failed. " + ex.Message
                    Return False
                End Try
                Return True
            End Function

            ''' <summary>
            ''' The upload reports progress and handles cancel through the worker and args passed on
            ''' to FTPPublish.Start.
            ''' </summary>
            Friend Overloads Function Deploy(ByVal worker As System.ComponentModel.BackgroundWorker, ByVal e As System.ComponentModel.DoWorkEventArgs) As Boolean Implements IDeploy.Deploy
                Try
                    publish.Start(worker, e)
                Catch ex As System.Exception
                    errMsg = "Publish to Cloud failed. " + ex.Message
                    Return False
                End Try
                Return True
            End Function
        End Class


        ''' <summary>
        ''' Produces an installer. It sets the GenerateMSIInstaller option and the GenerateMSI
        ''' field, then runs the base folder build. GetMaxSteps is inherited as 0, so no progress
        ''' dialog appears and the success box is shown after the no-op Deploy.
        ''' </summary>
        Private Class CreateMSIInstaller : Inherits DeploymentFolder : Implements IDeploy
            Public Sub New()

            End Sub

            Friend Overloads Function Start() As Boolean Implements IDeploy.Start
                'Set the value of the flag GenerateMSIInstaller to true before calling build.
                AppInfoSettings.Current.SetOptionValue("GenerateMSIInstaller", True, Nothing, Cdf.Constants.DeviceSizeEnum.Large)
                Try
                    ' Makes AddWebDeploymentProject inside CreateDeploymentFolder receive True.
                    GenerateMSI = True
                    If Not CreateDeploymentFolder() Then
                        Return False
                    End If
                Catch ex As System.Exception
                    errMsg = "The Deployment Installer could not be generated. " + ex.Message
                    Return False
                End Try
                Return True
            End Function

            Friend Overloads Function Finish(ByVal succeed As Boolean) As Boolean Implements IDeploy.Finish
                Return True
            End Function

            Friend Overloads Function Deploy(ByVal worker As System.ComponentModel.BackgroundWorker, ByVal e As System.ComponentModel.DoWorkEventArgs) As Boolean Implements IDeploy.Deploy
                Return True
            End Function
        End Class

        Private Class SharePointInstaller : Inherits DeploymentFolder : Implements IDeploy
            Public Sub New()

            End Sub

            ''' <summary>
            ''' Clears the GenerateMSIInstaller option, then returns CreateDeploymentFolder's result
            ''' unchanged. A False result with no message ends the deployment quietly.
            ''' </summary>
            Friend Overloads Function Start() As Boolean Implements IDeploy.Start
                'Set the value of the flag GenerateMSIInstaller to false before calling build.
                AppInfoSettings.Current.SetOptionValue("GenerateMSIInstaller", False, Nothing, Cdf.Constants.DeviceSizeEnum.Large)
                Dim success As Boolean = False
                Try
                    success = CreateDeploymentFolder()
                Catch ex As System.Exception
                    errMsg = "The Deployment Installer could not be generated. " + ex.Message
                    Return False
                End Try
                Return success
            End Function

            Friend Overloads Function Finish(ByVal succeed As Boolean) As Boolean Implements IDeploy.Finish
                Return True
            End Function

            Public Overloads Function GetMaxSteps() As Integer Implements ApplicationDeployment.IDeploy.GetMaxSteps
                Return 0
            End Function

            Friend Overloads Function Deploy(ByVal worker As System.ComponentModel.BackgroundWorker, ByVal e As System.ComponentModel.DoWorkEventArgs) As Boolean Implements IDeploy.Deploy
                Return True
            End Function
        End Class


        ''' <summary>
        ''' Builds the web application in Start and creates the native app object. Deploy then
        ''' generates and builds the Android app behind the progress dialog, and Finish deletes the
        ''' generated app when the deployment failed or was cancelled.
        ''' </summary>
        Private Class AndroidApplicationInstaller : Inherits DeploymentFolder : Implements IDeploy
            Private _androidAppFac As NativeAppFactory = Nothing
            Private _nativeApp As NativeMobileApp = Nothing
            ''' <summary>
            ''' Shadows the base fields. The base constructor registers the base BuildCompleted and
            ''' this class's constructor registers its own, so both sets are updated and Start reads
            ''' this set.
            ''' </summary>
            Private _BuildWasSuccessful As Boolean
            Private _BuiltCurrentPageOnly As Boolean
            Friend Overloads Sub BuildCompleted(ByVal sender As Object, ByVal args As DesignerUI.Main.BuildCompleteEventArgs)
                _BuildWasSuccessful = args.BuildWasSuccessful
                _BuiltCurrentPageOnly = args.BuildCurrentPageOnly
            End Sub

            ''' <summary>
            ''' A failed build leaves errMsg set, which ApplicationDeployment.Start turns into an
            ''' exception. Finish is then never reached.
            ''' </summary>
            Friend Overloads Function Start() As Boolean Implements IDeploy.Start
                Dim success = False
                _BuildWasSuccessful = False
                _BuiltCurrentPageOnly = False
                success = BuildMenuHandler.BuildApplication(True, False, False, False, Nothing, DesignerSettings.Current.UsePreCompilation, Nothing, Nothing, Nothing, False, True, False) AndAlso Not BuildMenuHandler.StopBuild AndAlso _BuildWasSuccessful
                If success = True Then
                    ' The native app exists only after a successful build. Finish and
                    ' GenerateAndroidApplication depend on Start having reached this line.
                    _androidAppFac = New AndroidAppfactory()
                    _nativeApp = _androidAppFac.CreateApp()
                Else
                    errMsg = "Unable to build application. Deployment failed"
                End If
                Return success
            End Function

            ''' <summary>
            ''' Called with False after a cancel or any failure, and then removes whatever
            ''' GenerateApp produced.
            ''' </summary>
            Friend Overloads Function Finish(ByVal succeed As Boolean) As Boolean Implements IDeploy.Finish
                If Not succeed Then
                    _nativeApp.DeleteGeneratedApp()
                    Return False
                End If
                Return True
            End Function

            ''' <summary>
            ''' A fixed positive count, so DeployStarted routes Android deployments through the
            ''' progress dialog.
            ''' </summary>
            Public Overloads Function GetMaxSteps() As Integer Implements ApplicationDeployment.IDeploy.GetMaxSteps
                Return 5
            End Function

            ''' <summary>
            ''' errMsg is passed ByRef, so failure text from generation lands directly in
            ''' ErrorMessage. A cancel returns False with errMsg still empty and e.Cancel set.
            ''' </summary>
            Friend Overloads Function Deploy(ByVal worker As System.ComponentModel.BackgroundWorker, ByVal e As System.ComponentModel.DoWorkEventArgs) As Boolean Implements IDeploy.Deploy
                Dim success As Boolean = False

                Try
                    'GenerateAndroidApplication generates App.
                    success = GenerateAndroidApplication(errMsg, worker, e)
                    If Not String.IsNullOrEmpty(errMsg) Then
                        Return False
                    End If
                Catch ex As System.Exception
                    errMsg = "Android application could not be generated. " + ex.Message
                    Return False
                End Try
                Return success
            End Function

            ''' <summary>
            ''' Reads the Android options into the native app, using fallbacks for the numeric and
            ''' flag values. It then generates the app, copies the logos and icons, and builds it,
            ''' reporting 20, 40, 60 and 100 percent. Cancellation is checked between the major
            ''' steps, and failures are copied from ErrorMessages into errorMessage.
            ''' </summary>
            Public Function GenerateAndroidApplication(ByRef errorMessage As String, ByVal worker As System.ComponentModel.BackgroundWorker, ByVal e As System.ComponentModel.DoWorkEventArgs) As Boolean
                'Read Android App Property values from AppInfo file present inside web application.
                'These values will be used to create android app
                'If appinfo.xml fails to give settings value then return False.
                Try
                    ' A cancel request sets e.Cancel and returns False without a message, so the
                    ' dialog closes with Cancel.
                    If worker IsNot Nothing AndAlso worker.CancellationPending Then
                        e.Cancel = True
                        Return False
                    End If
                    ' Errors already recorded by the factory stop the run before any options are
                    ' read.
                    If Not String.IsNullOrEmpty(_nativeApp.ErrorMessages) Then
                        errorMessage = _nativeApp.ErrorMessages
                        Return False
                    End If
                    _nativeApp.AppURL = CType(AppInfoSettings.Current.GetOptionValue("AndroidURL", "", Cdf.Constants.DeviceSizeEnum.Large), String)
                    _nativeApp.AppName = CType(AppInfoSettings.Current.GetOptionValue("AndroidAppName", "GeneralAppOptions/AndroidAppProperties", Cdf.Constants.DeviceSizeEnum.Large), String)
                    _nativeApp.MessageNoInternet = CType(AppInfoSettings.Current.GetOptionValue("MessageNoInternet", "GeneralAppOptions/AndroidAppProperties", Cdf.Constants.DeviceSizeEnum.Large), String)
                Catch ex As System.Exception
                    ' A failed read records the message but does not return. Later reads are still
                    ' attempted, and the check before GenerateApp stops the run.
                    _nativeApp.ErrorMessages = "Unable to read AppInfo file present inside web application. Please make sure that file exist and is not read-only."
                End Try
                Try
                    ' If the value is missing or cannot be converted to Boolean, user location
                    ' defaults to required.
                    _nativeApp.RequiresUserLocation = CType(AppInfoSettings.Current.GetOptionValue("UserLocation", "GeneralAppOptions/AndroidAppProperties", Cdf.Constants.DeviceSizeEnum.Large), Boolean)
                Catch ex As System.Exception
                    _nativeApp.RequiresUserLocation = True
                End Try


                Try
                    ' If the conversion fails, for example on a value of "abc", VersionCode falls
                    ' back to 1.
                    _nativeApp.VersionCode = CType(AppInfoSettings.Current.GetOptionValue("VersionCode", "GeneralAppOptions/AndroidAppProperties", Cdf.Constants.DeviceSizeEnum.Large), Integer)
                Catch ex As System.Exception
                    _nativeApp.VersionCode = 1
                End Try

                Try
                    ' On a read or conversion failure, TargetSDKVersion falls back to 19.
                    _nativeApp.TargetSDKVersion = CType(AppInfoSettings.Current.GetOptionValue("TargetSDKVersion", "GeneralAppOptions/AndroidAppProperties", Cdf.Constants.DeviceSizeEnum.Large), Integer)
                Catch ex As System.Exception
                    _nativeApp.TargetSDKVersion = 19
                End Try

                Try
                    ' On a read or conversion failure, KeyValidity falls back to 10000.
                    _nativeApp.KeyValidity = CType(AppInfoSettings.Current.GetOptionValue("KeyValidity", "GeneralAppOptions/AndroidAppProperties/AndroidKeyGenerationOptions", Cdf.Constants.DeviceSizeEnum.Large), Integer)
                Catch ex As System.Exception
                    _nativeApp.KeyValidity = 10000
                End Try

                Try
                    _nativeApp.VersionName = CType(AppInfoSettings.Current.GetOptionValue("VersionName", "GeneralAppOptions/AndroidAppProperties", Cdf.Constants.DeviceSizeEnum.Large), String)
                    _nativeApp.AppFolderPath = CType(AppInfoSettings.Current.GetOptionValue("DefaultDeploymentFolder", Nothing, Cdf.Constants.DeviceSizeEnum.Large), String)
                    _nativeApp.BackgroundColor = CType(AppInfoSettings.Current.GetOptionValue("BackgroundColor", "GeneralAppOptions/AndroidAppProperties", Cdf.Constants.DeviceSizeEnum.Large), String)
                    ' Logo paths are stored in a new table keyed by density name, and icons
                    ' likewise below. The keys are distinct, so Hashtable.Add does not throw for
                    ' duplicates here.
                    _nativeApp.appLogoHT = New Hashtable
                    _nativeApp.appLogoHT.Add("AppLogoMedium", CType(AppInfoSettings.Current.GetOptionValue("AppLogoMedium", "GeneralAppOptions/AndroidAppProperties/AndroidLogo", Cdf.Constants.DeviceSizeEnum.Large), String))
                    _nativeApp.appLogoHT.Add("AppLogoHighDensity", CType(AppInfoSettings.Current.GetOptionValue("AppLogoHighDensity", "GeneralAppOptions/AndroidAppProperties/AndroidLogo", Cdf.Constants.DeviceSizeEnum.Large), String))
                    _nativeApp.appLogoHT.Add("AppLogoExtraHighDensity", CType(AppInfoSettings.Current.GetOptionValue("AppLogoExtraHighDensity", "GeneralAppOptions/AndroidAppProperties/AndroidLogo", Cdf.Constants.DeviceSizeEnum.Large), String))
                    _nativeApp.appLogoHT.Add("AppLogoExtraExtraHighDensity", CType(AppInfoSettings.Current.GetOptionValue("AppLogoExtraExtraHighDensity", "GeneralAppOptions/AndroidAppProperties/AndroidLogo", Cdf.Constants.DeviceSizeEnum.Large), String))
                    _nativeApp.appIconHT = New Hashtable
                    _nativeApp.appIconHT.Add("AppIconMedium", CType(AppInfoSettings.Current.GetOptionValue("AppIconMedium", "GeneralAppOptions/AndroidAppProperties/AndroidAppIcon", Cdf.Constants.DeviceSizeEnum.Large), String))
                    _nativeApp.appIconHT.Add("AppIconHighDensity", CType(AppInfoSettings.Current.GetOptionValue("AppIconHighDensity", "GeneralAppOptions/AndroidAppProperties/AndroidAppIcon", Cdf.Constants.DeviceSizeEnum.Large), String))
                    _nativeApp.appIconHT.Add("AppIconExtraHighDensity", CType(AppInfoSettings.Current.GetOptionValue("AppIconExtraHighDensity", "GeneralAppOptions/AndroidAppProperties/AndroidAppIcon", Cdf.Constants.DeviceSizeEnum.Large), String))
                    _nativeApp.appIconHT.Add("AppIconExtraExtraHighDensity", CType(AppInfoSettings.Current.GetOptionValue("AppIconExtraExtraHighDensity", "GeneralAppOptions/AndroidAppProperties/AndroidAppIcon", Cdf.Constants.DeviceSizeEnum.Large), String))
                    _nativeApp.AndroidSDKLoc = CType(AppInfoSettings.Current.GetOptionValue("AndroidSDK", "", Cdf.Constants.DeviceSizeEnum.Large), String)

                Catch ex As System.Exception
                    _nativeApp.ErrorMessages = "Unable to read AppInfo file present inside web application. Please make sure that file exist and is not read-only."
                End Try

                'If any error occurs in preceding line then nativeApp.ErrorMessages is set with relevant error.
                'So before proceeding to generateapp() this should be checked
                If Not String.IsNullOrEmpty(_nativeApp.ErrorMessages) Then
                    errorMessage = _nativeApp.ErrorMessages
                    Return False
                End If
                ' Last cancel check before GenerateApp, which is the first step that writes
                ' output.
                If worker IsNot Nothing AndAlso worker.CancellationPending Then
                    e.Cancel = True
                    Return False
                End If
                _nativeApp.GenerateApp()
                If worker IsNot Nothing Then
                    worker.ReportProgress(20)
                End If
                'If any error occured in generate app step then this should be checked
                If Not String.IsNullOrEmpty(_nativeApp.ErrorMessages) Then
                    errorMessage = _nativeApp.ErrorMessages
                    Return False
                End If
                _nativeApp.ErrorMessages = "" 'Initialize error message
                ' Errors from CopyLogo are not checked until after CopyIcon has also run.
                _nativeApp.CopyLogo()
                If worker IsNot Nothing Then
                    worker.ReportProgress(40)
                End If
                _nativeApp.CopyIcon()
                If worker IsNot Nothing Then
                    worker.ReportProgress(60)
                End If
                'If any error occured in generate icon step then this should be checked
                If Not String.IsNullOrEmpty(_nativeApp.ErrorMessages) Then
                    errorMessage = _nativeApp.ErrorMessages
                    Return False
                End If
                If worker IsNot Nothing AndAlso worker.CancellationPending Then
                    e.Cancel = True
                    Return False
                End If
                ' Build reports failure through its return value, and the text is taken from
                ' ErrorMessages.
                If Not _nativeApp.Build() Then
                    errorMessage = _nativeApp.ErrorMessages
                    Return False
                End If
                If worker IsNot Nothing AndAlso worker.CancellationPending Then
                    e.Cancel = True
                    Return False
                End If
                If worker IsNot Nothing Then
                    worker.ReportProgress(100)
                End If
                Return True
            End Function
            ''' <summary>
            ''' Runs after the base constructor, which has already registered the base
            ''' BuildCompleted handler. This registers the shadowing handler that Start relies on.
            ''' </summary>
            Public Sub New()
                AddHandler GalvaVik.DesignerUI.Main.MainForm.Instance.BuildComplete, AddressOf BuildCompleted
            End Sub
        End Class


        ''' <summary>
        ''' Does all its work in Start: a build, then generation of the iOS app. GetMaxSteps is 0,
        ''' so no progress dialog is shown and there is no cancel point. Deploy and Finish do
        ''' nothing, so nothing is removed after a failure.
        ''' </summary>
        Private Class iOSApplicationInstaller : Inherits DeploymentFolder : Implements IDeploy
            Private _BuildWasSuccessful As Boolean
            Private _BuiltCurrentPageOnly As Boolean
            Public Sub New()
                AddHandler GalvaVik.DesignerUI.Main.MainForm.Instance.BuildComplete, AddressOf BuildCompleted
            End Sub

            ''' <summary>
            ''' Shadows the base handler. Both handlers are registered, and Start reads the fields
            ''' of this class.
            ''' </summary>
            Friend Overloads Sub BuildCompleted(ByVal sender As Object, ByVal args As DesignerUI.Main.BuildCompleteEventArgs)
                _BuildWasSuccessful = args.BuildWasSuccessful
                _BuiltCurrentPageOnly = args.BuildCurrentPageOnly
            End Sub

            Friend Overloads Function Start() As Boolean Implements IDeploy.Start
                Dim Success As Boolean = False
                Dim BuildSuccess = False
                _BuildWasSuccessful = False
                _BuiltCurrentPageOnly = False
                BuildSuccess = BuildMenuHandler.BuildApplication(True, False, False, False, Nothing, DesignerSettings.Current.UsePreCompilation, Nothing, Nothing, Nothing, False, True, False) AndAlso Not BuildMenuHandler.StopBuild AndAlso _BuildWasSuccessful
                If BuildSuccess = True Then
                    Try
                        ' errMsg is passed ByRef, so any generation error becomes ErrorMessage,
                        ' and ApplicationDeployment.Start throws it.
                        Success = GenerateiOSApplication(errMsg)
                        If Not String.IsNullOrEmpty(errMsg) Then
                            Return False
                        End If
                    Catch ex As System.Exception
                        errMsg = "iOS application could not be generated. " + ex.Message
                        Return False
                    End Try
                Else
                    errMsg = "Unable to build application. Deployment failed"
                End If
                ' Covers both a failed build and a generation result of False that left errMsg
                ' empty.
                If BuildSuccess = False OrElse Success = False Then
                    Return False
                End If
                Return True
            End Function

            Friend Overloads Function Finish(ByVal succeed As Boolean) As Boolean Implements IDeploy.Finish
                Return True
            End Function

            Public Overloads Function GetMaxSteps() As Integer Implements ApplicationDeployment.IDeploy.GetMaxSteps
                Return 0
            End Function

            Friend Overloads Function Deploy(ByVal worker As System.ComponentModel.BackgroundWorker, ByVal e As System.ComponentModel.DoWorkEventArgs) As Boolean Implements IDeploy.Deploy

                Return True
            End Function

            ''' <summary>
            ''' Creates its own native app through the iOS factory instead of keeping one in a
            ''' field. It fills launch images, icons and spotlight icons keyed by pixel size, then
            ''' generates the app and copies the three image sets. It has no progress reporting or
            ''' cancel checks.
            ''' </summary>
            Public Function GenerateiOSApplication(ByRef errorMessage As String) As Boolean
                Dim nativeAppFactory As NativeAppFactory = New iOSAppfactory
                Dim nativeApp As NativeMobileApp = nativeAppFactory.CreateApp()
                'Read iOS App Property values from AppInfo file present inside web application.
                'These values will be used to create iOS app
                'If appinfo.xml fails to give settings value then return False.
                Try
                    nativeApp.AppURL = CType(AppInfoSettings.Current.GetOptionValue("iOSURL", "", Cdf.Constants.DeviceSizeEnum.Large), String)
                    nativeApp.AppName = CType(AppInfoSettings.Current.GetOptionValue("iOSAppName", "GeneralAppOptions/iOSAppProperties", Cdf.Constants.DeviceSizeEnum.Large), String)
                    nativeApp.MessageNoInternet = CType(AppInfoSettings.Current.GetOptionValue("MessageNoInternet", "GeneralAppOptions/iOSAppProperties", Cdf.Constants.DeviceSizeEnum.Large), String)
                Catch ex As System.Exception
                    nativeApp.ErrorMessages = "Unable to read AppInfo file present inside web application. Please make sure that file exist and is not read-only."
                End Try
                Try
                    nativeApp.RequiresUserLocation = CType(AppInfoSettings.Current.GetOptionValue("UserLocation", "GeneralAppOptions/iOSAppProperties", Cdf.Constants.DeviceSizeEnum.Large), Boolean)
                Catch ex As System.Exception
                    ' If the value is missing or cannot be converted, user location defaults to
                    ' required, as on Android.
                    nativeApp.RequiresUserLocation = True
                End Try

                Try
                    nativeApp.AppFolderPath = CType(AppInfoSettings.Current.GetOptionValue("DefaultDeploymentFolder", Nothing, Cdf.Constants.DeviceSizeEnum.Large), String)
                    nativeApp.VersionName = CType(AppInfoSettings.Current.GetOptionValue("VersionName", "GeneralAppOptions/iOSAppProperties", Cdf.Constants.DeviceSizeEnum.Large), String)
                    nativeApp.appLogoHT = New Hashtable
                    nativeApp.appLogoHT.Add("LaunchImage1024x768", CType(AppInfoSettings.Current.GetOptionValue("LaunchImage1024x768", "GeneralAppOptions/iOSAppProperties/iOSLaunchImage", Cdf.Constants.DeviceSizeEnum.Large), String))
                    nativeApp.appLogoHT.Add("LaunchImage1536x2048", CType(AppInfoSettings.Current.GetOptionValue("LaunchImage1536x2048", "GeneralAppOptions/iOSAppProperties/iOSLaunchImage", Cdf.Constants.DeviceSizeEnum.Large), String))
                    nativeApp.appLogoHT.Add("LaunchImage2048x1536", CType(AppInfoSettings.Current.GetOptionValue("LaunchImage2048x1536", "GeneralAppOptions/iOSAppProperties/iOSLaunchImage", Cdf.Constants.DeviceSizeEnum.Large), String))
                    nativeApp.appLogoHT.Add("LaunchImage320x480", CType(AppInfoSettings.Current.GetOptionValue("LaunchImage320x480", "GeneralAppOptions/iOSAppProperties/iOSLaunchImage", Cdf.Constants.DeviceSizeEnum.Large), String))
                    nativeApp.appLogoHT.Add("LaunchImage640x1136", CType(AppInfoSettings.Current.GetOptionValue("LaunchImage640x1136", "GeneralAppOptions/iOSAppProperties/iOSLaunchImage", Cdf.Constants.DeviceSizeEnum.Large), String))
                    nativeApp.appLogoHT.Add("LaunchImage640x960", CType(AppInfoSettings.Current.GetOptionValue("LaunchImage640x960", "GeneralAppOptions/iOSAppProperties/iOSLaunchImage", Cdf.Constants.DeviceSizeEnum.Large), String))
                    nativeApp.appLogoHT.Add("LaunchImage768x1024", CType(AppInfoSettings.Current.GetOptionValue("LaunchImage768x1024", "GeneralAppOptions/iOSAppProperties/iOSLaunchImage", Cdf.Constants.DeviceSizeEnum.Large), String))
                    nativeApp.appIconHT = New Hashtable
                    nativeApp.appIconHT.Add("AppIcon114x114", CType(AppInfoSettings.Current.GetOptionValue("AppIcon114x114", "GeneralAppOptions/iOSAppProperties/iOSAppIcon", Cdf.Constants.DeviceSizeEnum.Large), String))
                    nativeApp.appIconHT.Add("AppIcon120x120", CType(AppInfoSettings.Current.GetOptionValue("AppIcon120x120", "GeneralAppOptions/iOSAppProperties/iOSAppIcon", Cdf.Constants.DeviceSizeEnum.Large), String))
                    nativeApp.appIconHT.Add("AppIcon144x144", CType(AppInfoSettings.Current.GetOptionValue("AppIcon144x144", "GeneralAppOptions/iOSAppProperties/iOSAppIcon", Cdf.Constants.DeviceSizeEnum.Large), String))
                    nativeApp.appIconHT.Add("AppIcon152x152", CType(AppInfoSettings.Current.GetOptionValue("AppIcon152x152", "GeneralAppOptions/iOSAppProperties/iOSAppIcon", Cdf.Constants.DeviceSizeEnum.Large), String))
                    nativeApp.appIconHT.Add("AppIcon57x57", CType(AppInfoSettings.Current.GetOptionValue("AppIcon57x57", "GeneralAppOptions/iOSAppProperties/iOSAppIcon", Cdf.Constants.DeviceSizeEnum.Large), String))
                    nativeApp.appIconHT.Add("AppIcon72x72", CType(AppInfoSettings.Current.GetOptionValue("AppIcon72x72", "GeneralAppOptions/iOSAppProperties/iOSAppIcon", Cdf.Constants.DeviceSizeEnum.Large), String))
                    nativeApp.appIconHT.Add("AppIcon76x76", CType(AppInfoSettings.Current.GetOptionValue("AppIcon76x76", "GeneralAppOptions/iOSAppProperties/iOSAppIcon", Cdf.Constants.DeviceSizeEnum.Large), String))
                    nativeApp.appSpotlightIconHT = New Hashtable
                    nativeApp.appSpotlightIconHT.Add("SpotlightIcon100x100", CType(AppInfoSettings.Current.GetOptionValue("SpotlightIcon100x100", "GeneralAppOptions/iOSAppProperties/iOSSpotlightIcons", Cdf.Constants.DeviceSizeEnum.Large), String))
                    nativeApp.appSpotlightIconHT.Add("SpotlightIcon29x29", CType(AppInfoSettings.Current.GetOptionValue("SpotlightIcon29x29", "GeneralAppOptions/iOSAppProperties/iOSSpotlightIcons", Cdf.Constants.DeviceSizeEnum.Large), String))
                    nativeApp.appSpotlightIconHT.Add("SpotlightIcon40x40", CType(AppInfoSettings.Current.GetOptionValue("SpotlightIcon40x40", "GeneralAppOptions/iOSAppProperties/iOSSpotlightIcons", Cdf.Constants.DeviceSizeEnum.Large), String))
                    nativeApp.appSpotlightIconHT.Add("SpotlightIcon50x50", CType(AppInfoSettings.Current.GetOptionValue("SpotlightIcon50x50", "GeneralAppOptions/iOSAppProperties/iOSSpotlightIcons", Cdf.Constants.DeviceSizeEnum.Large), String))
                    nativeApp.appSpotlightIconHT.Add("SpotlightIcon58x58", CType(AppInfoSettings.Current.GetOptionValue("SpotlightIcon58x58", "GeneralAppOptions/iOSAppProperties/iOSSpotlightIcons", Cdf.Constants.DeviceSizeEnum.Large), String))
                    nativeApp.appSpotlightIconHT.Add("SpotlightIcon80x80", CType(AppInfoSettings.Current.GetOptionValue("SpotlightIcon80x80", "GeneralAppOptions/iOSAppProperties/iOSSpotlightIcons", Cdf.Constants.DeviceSizeEnum.Large), String))
                Catch ex As System.Exception
                    ' A read failure is recorded in ErrorMessages and stops the run at the check
                    ' below, before GenerateApp.
                    nativeApp.ErrorMessages = "Unable to read AppInfo file present inside web application. Please make sure that file exist and is not read-only."
                End Try
                'If any error occurs in preceding line then nativeApp.ErrorMessages is set with relevant error.
                'So before proceeding to generateapp() this should be checked
                If Not String.IsNullOrEmpty(nativeApp.ErrorMessages) Then
                    errorMessage = nativeApp.ErrorMessages
                    Return False
                End If
                nativeApp.GenerateApp()
                'If any error occured in generate app step then this should be checked
                If Not String.IsNullOrEmpty(nativeApp.ErrorMessages) Then
                    errorMessage = nativeApp.ErrorMessages
                    Return False
                End If
                nativeApp.ErrorMessages = "" 'Initialize error message

                ' All three copy steps run before their errors are checked together.
                nativeApp.CopyLogo()
                nativeApp.CopyIcon()
                nativeApp.CopySpotlightIcon()

                'If any error occured in generate icon step then this should be checked
                If Not String.IsNullOrEmpty(nativeApp.ErrorMessages) Then
                    errorMessage = nativeApp.ErrorMessages
                    Return False
                End If

                Return True
            End Function
        End Class

#End Region
    End Class 'ApplicationDeployment
End Namespace ' GalvaVik.Designer
