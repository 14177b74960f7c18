' Drives the designer's build, compile, stored-procedure regeneration and run commands, handing
' long work from the UI thread to a background worker and reporting back. Each command saves the
' open page, checks licence limits and the project's .NET Framework, then creates a
' BuildStatusDialog or reuses one the caller supplies. StartBuildThread, StartCompileThread and
' StartStoredProcedureRegenerationThread copy their arguments into shared fields and start a
' worker thread that reads them, takes a lock on the class type and calls DeploymentTools. Each
' worker's Finally clears CancelableThread and signals the optional wait handle; the build and
' compile workers may also invoke the run and raise the build-complete event on the main form. Run
' commands check the web server, IIS virtual directory and ASP.NET setup before opening the
' browser, and start a build first when pages are stale.
Imports System
Imports System.IO
Imports System.Runtime.Remoting.Lifetime
Imports System.Threading
Imports System.Text

Imports Microsoft.Win32

Imports GalvaVik.Designer
Imports GalvaVik.Designer.Constants
Imports GalvaVik.Designer.WebServerUtils
Imports GalvaVik.Designer.DeploymentTools
Imports GalvaVik.Designer.SharedUtils
Imports GalvaVik.DesignerUI.Main
Imports GalvaVik.Designer.Logging
Imports GalvaVik.Tools


Namespace DesignerUI
    Friend Class BuildMenuHandler


#Region "Private Variables"
        ''' <summary>
        ''' Holds the start page when BuildApplication finds nothing to build but must still run a
        ''' given page. It is set just before the main form's RunCurrentPage delegate is invoked.
        ''' </summary>
        Friend Shared _gotoPageUrl As String = ""
        ''' <summary>
        ''' The handle passed to the last Start...Thread call. Each worker's Finally sets it unless
        ''' it is Nothing or its SafeWaitHandle is closed, so a caller blocked on it resumes whether
        ''' the work succeeded, failed or stopped early.
        ''' </summary>
        Private Shared _wait As AutoResetEvent
        ''' <summary>
        ''' This field and the ones below it up to _enableCancelButtonDelegate carry the
        ''' Start...Thread arguments to the worker procedures. Those procedures run on a new thread
        ''' with no parameters, so each Start...Thread call overwrites these values for whichever
        ''' worker reads them next.
        ''' </summary>
        Friend Shared _buildCurrentPage As Boolean
        Private Shared _buildAll As Boolean
        Private Shared _generateDeploymentInstaller As Boolean
        Private Shared _runAfterBuild As Boolean
        Friend Shared _startPageUrl As String
        Private Shared _genBaseClassDocs As Boolean
        Private Shared _usePreCompilation As Boolean
        ''' <summary>
        ''' The channel through which the workers report errors. Each use in this class checks it
        ''' for Nothing first, so a request started without a listener reports nothing through it
        ''' and relies on Errors instead.
        ''' </summary>
        Private Shared _messageDelegate As GalvaVik.Designer.StatusMessageEventHandler
        Private Shared _incrementDelegate As GalvaVik.Designer.BuildStatusDialog.IncrementCounterDelegate
        Private Shared _enableCancelButtonDelegate As GalvaVik.Designer.BuildStatusDialog.EnableCancelButtonDelegate
        ''' <summary>
        ''' The Start...Thread methods set this field and each worker's Finally clears it through
        ''' CancelableThread. Once the work has ended, CancelBuild therefore finds Nothing and does
        ''' nothing.
        ''' </summary>
        Private Shared _cancelableThread As Thread
        ''' <summary>
        ''' The dialog of the most recent build, compile or regeneration request. It is either newly
        ''' created or the one the caller passed in, and BuildStatusDlg exposes it read-only.
        ''' </summary>
        Private Shared _BuildStatusDlg As GalvaVik.Designer.BuildStatusDialog
#End Region

#Region "Shared Variables"
        ''' <summary>
        ''' Records whether the current request showed its status dialog. When it is False, a failed
        ''' worker posts every entry of Errors as a high-priority status message itself.
        ''' </summary>
        Private Shared _buildDialogShown As Boolean = False
        ''' <summary>
        ''' Re-entry guard for ProcessCancelCleanup. It is True only while that method's cleanup
        ''' steps run.
        ''' </summary>
        Private Shared _cleaning As Boolean = False
        Friend Shared ShouldCompileApplication As Boolean
        ''' <summary>
        ''' Makes EstimateFilesToBuild add a one-off 25 to the first positive estimate, after which
        ''' the flag is cleared.
        ''' </summary>
        Friend Shared firstTime As Boolean = True

        Friend Shared Property BuildDialogShown() As Boolean
            Get
                Return _buildDialogShown
            End Get
            Set(ByVal Value As Boolean)
                _buildDialogShown = Value
            End Set
        End Property

#End Region

#Region "Properties"
        Friend Shared Property CancelableThread() As Thread
            Get
                Return _cancelableThread
            End Get
            Set(ByVal Value As Thread)
                _cancelableThread = Value
            End Set
        End Property
#End Region

#Region "Constructor"

        Public Sub New()
            MyBase.new()
        End Sub

#End Region

#Region "Functions"


        ''' <summary>
        ''' Requests cancellation of the running worker by setting StopBuild. It does not stop the
        ''' thread itself, so cancellation depends on code that reads the flag. With no worker
        ''' (CancelableThread is Nothing) it returns at once. The status manager is disabled first
        ''' and re-enabled only to post the high-priority "Canceled." message. When showMessage is
        ''' False or the main form is exiting, that message is skipped and the status manager stays
        ''' disabled.
        ''' </summary>
        Friend Shared Sub CancelBuild(Optional ByVal showMessage As Boolean = True)
            Dim mainWindow As GalvaVik.DesignerUI.Main.MainForm = Main.MainForm.Instance
            If IsNothing(_cancelableThread) Then
                Return
            End If

            mainWindow.statusManager.Enabled = False
            StopBuild = True
            If Not Main.MainForm.Exiting Then
                If showMessage Then
                    mainWindow.statusManager.Enabled = True
                    GalvaVik.Designer.StatusMessage.Show(GalvaVik.Designer.StatusMessage.MessageLevel.InternalError, "Canceled.", GalvaVik.Designer.StatusMessage.MessagePriority.High, False)
                End If
            End If
            ' Invoke runs the unlock on the main form's UI thread and waits for it to finish.
            ' CancelBuild can therefore be called from a worker thread as well as from the UI
            ' thread.
            mainWindow.Invoke(mainWindow.UnLockDesignerUI)
        End Sub

        ''' <summary>
        ''' Restores project state after a cancelled build by updating the project file, flushing
        ''' the cache and unloading the schema manager, in that order. An exception from one step
        ''' skips the steps after it and is discarded, so nothing reaches the caller. A call made
        ''' while cleanup is already running returns at once, and Finally resets _cleaning so later
        ''' calls can run again.
        ''' </summary>
        Friend Shared Sub ProcessCancelCleanup()
            If _cleaning Then
                Return
            End If
            _cleaning = True
            Try
                Designer.DeploymentTools.UpdateProjectFile(True)
                Designer.CacheUtils.Flush()
                Designer.SchemaManagement.Common.UnloadSchemaManager()
            Catch ex As Exception
            Finally
                _cleaning = False
            End Try
        End Sub

        Friend Shared ReadOnly Property BuildStatusDlg() As GalvaVik.Designer.BuildStatusDialog
            Get
                Return _BuildStatusDlg
            End Get
        End Property

        ''' <summary>
        ''' Collects error text for a worker. Each Start...Thread clears it, and a failed worker
        ''' with no dialog shown posts its entries as status messages. Within this class, only the
        ''' stored-procedure worker adds to it, and only when no message delegate is set.
        ''' </summary>
        Friend Shared Errors As New ArrayList
        ''' <summary>
        ''' The cancellation flag. CancelBuild sets it, and StartBuild and
        ''' StartStoredProceduredRegeneration reset it to False when they begin. StartCompile leaves
        ''' it unchanged.
        ''' </summary>
        Friend Shared StopBuild As Boolean

        ''' <summary>
        ''' Returns a rough work weight for the progress bar rather than an exact file count. It
        ''' scans every .xml file under the application directory. With buildAll every file counts;
        ''' otherwise a file counts when it is newer than RegenerateFilesOlderThan, or when it lacks
        ''' code-behind. The count is then scaled and padded. Example for an incremental precompiled
        ''' build, 250 files, 15 counted, first call, RESTful setting changed: 15 + 2 = 17, times
        ''' 250\100 = 2 gives 34, plus 25 gives 59, plus 250\2 = 125 gives 184.
        ''' </summary>
        Private Shared Function EstimateFilesToBuild(ByVal buildAll As Boolean) As Integer
            Dim lastBuildSinceCleaning As Date = Date.MinValue
            Dim reBuildThreshold As Date
            ' buildStatus starts from the recorded change type. A full build forces None so that
            ' FilesToBuildList stays empty, but it does so only when a state manager exists.
            Dim buildStatus As StateManager.BuildStatus = StateManager.ChangeType


            If Not MainForm.Instance.CurrentStateManager Is Nothing Then
                ' The list is cleared on each estimate and refilled only in CurrentPageChanges
                ' mode, so it holds the result of the latest scan alone.
                MainForm.Instance.CurrentStateManager.FilesToBuildList.Clear()
                If buildAll Then
                    buildStatus = StateManager.BuildStatus.None
                End If
            End If


            ' With no RegenerateFilesOlderThan option the threshold is Date.MinValue, so any file
            ' with a real date counts as newer in the incremental scan.
            reBuildThreshold = AppInfoSettings.Current.GetOptionDate("RegenerateFilesOlderThan", Nothing, Date.MinValue)


            Dim percent As Integer = 0
            Dim numFilesToBuild As Integer = 0
            Dim files() As String = Directory.GetFiles(SharedUtils.GetApplicationDirectory(), "*.xml", SearchOption.AllDirectories)

            If buildAll Then
                numFilesToBuild += files.Length
            Else
                For Each filename As String In files
                    'If not case sensitive all fil extensions should be in lower
                    filename = BaseClasses.Utils.StringUtils.InvariantLCase(filename)
                    ' Files under any fckeditor folder are skipped. Backslashes are turned into
                    ' slashes first so the test also matches Windows paths, and the earlier
                    ' lower-casing makes this and the later name tests case-insensitive.
                    If (filename.Replace("\", "/").Contains("/fckeditor/")) Then Continue For
                    Dim fileDate As Date
                    fileDate = SharedUtils.UpdateDateIfInFuture(filename)
                    ' appinfo.xml is kept out of both the count and lastBuildSinceCleaning,
                    ' although UpdateDateIfInFuture has already been called for it.
                    If filename.EndsWith("appinfo.xml") Then Continue For
                    ' lastBuildSinceCleaning ends as the newest date among the remaining files. It
                    ' feeds the all-older test after the loop.
                    If fileDate > lastBuildSinceCleaning Then
                        lastBuildSinceCleaning = fileDate
                    End If
                    If fileDate > reBuildThreshold Then
                        ' In CurrentPageChanges mode, files newer than the threshold are also
                        ' recorded in FilesToBuildList; the file is counted either way.
                        If buildStatus = StateManager.BuildStatus.CurrentPageChanges AndAlso MainForm.Instance.CurrentStateManager IsNot Nothing Then
                            MainForm.Instance.CurrentStateManager.FilesToBuildList.Add(filename)
                        End If
                        numFilesToBuild += 1
                    Else
                        ' An older file still counts, outside CurrentPageChanges mode, when none
                        ' of Name.aspx.vb, Name.aspx.cs, Name.ascx.vb or Name.ascx.cs exists
                        ' beside it. Paths containing "data access layer" and azmanstore.xml are
                        ' excluded. For example, pages/orders.xml with no code-behind adds 1.
                        If buildStatus <> StateManager.BuildStatus.CurrentPageChanges AndAlso Not File.Exists(filename.Substring(0, filename.LastIndexOf(".")) + ".aspx.vb") AndAlso Not File.Exists(filename.Substring(0, filename.LastIndexOf(".")) + ".aspx.cs") AndAlso Not File.Exists(filename.Substring(0, filename.LastIndexOf(".")) + ".ascx.vb") AndAlso Not File.Exists(filename.Substring(0, filename.LastIndexOf(".")) + ".ascx.cs") AndAlso Not filename.Contains("data access layer") AndAlso Not filename.EndsWith("azmanstore.xml") Then
                            numFilesToBuild += 1
                        End If
                    End If
                Next filename
            End If

            ' When the threshold is later than every scanned file date, an incremental estimate
            ' drops to 0, even if files without code-behind were counted. For example, a threshold
            ' of 10:00 with the newest file at 09:30 gives 0.
            If (Not buildAll AndAlso reBuildThreshold > lastBuildSinceCleaning) Then
                percent = 0
            Else
                percent = numFilesToBuild
            End If

            ' A mismatch between the runtime RESTful setting and the designer's value adds a fixed
            ' 2. An otherwise empty incremental estimate then becomes non-zero and leads to a
            ' build.
            If BaseClasses.Configuration.ApplicationSettings.Current.RestfulEnabled <> Designer.ApplicationFunctions.GetRestfulEnabled() Then
                percent += 2
            End If

            ' Large incremental projects are scaled by whole hundreds of files using integer
            ' division. With 100 files or fewer the weight is unchanged; 250 files double it;
            ' 1,050 files multiply it by 10.
            If files.Length > 100 AndAlso Not buildAll Then
                percent = percent * (files.Length \ 100)
            End If

            ' Only a positive weight uses up the first-time bonus, so a zero estimate leaves
            ' firstTime set for the next call.
            If firstTime AndAlso percent > 0 Then
                percent += 25
                firstTime = False
            End If

            ' A full build without precompilation is halved with integer division, so 275 becomes
            ' 137. An incremental build with precompilation adds half the file count, so 250 files
            ' add 125.
            If buildAll Then
                If Not Designer.DesignerSettings.Current.UsePreCompilation Then
                    percent \= 2 ' Next compile is what takes the rest of the time
                End If
            Else
                If Designer.DesignerSettings.Current.UsePreCompilation Then
                    percent += files.Length \ 2 ' Prebuilding takes about half the time
                End If
            End If

            Return percent
        End Function

        ''' <summary>
        ''' Prepares a stored-procedure regeneration. It saves the page, stops IntelliSense loading
        ''' and enforces the multiple-database licence when more than one connection is configured.
        ''' It then creates a BuildStatusDialog on the wait handle and shows it modally when
        ''' showBuildDialog is True. It returns True after the dialog step and False when the save
        ''' or the licence check fails. An exception is caught and leaves the function returning its
        ''' default False.
        ''' </summary>
        Friend Shared Function RegenerateStoredProcedures(Optional ByVal buildDlg As GalvaVik.Designer.BuildStatusDialog = Nothing, Optional ByVal wait As AutoResetEvent = Nothing, Optional ByVal closeOwner As Boolean = False, Optional ByVal showBuildDialog As Boolean = True) As Boolean
            Try
                'save current page
                If Not FileMenuHandler.Save() Then
                    Return False
                End If

                MainForm.Instance.DotNetProjectResolver.StopIntellisenseLoading()

                Dim Owner As Form = MainForm.Instance

                ' check the ability to generate multiple connections
                ' if available or not in the trial edition
                If Not LicenseFeatures.IsFeatureEnabled(LicenseFeatures.Features.MultipleDB) _
                   AndAlso WizardUtils.GetAppConnectionList.GetArrayList.Count > 1 Then
                    LicenseManager.ShowFeatureMessage(LicenseFeatures.Features.MultipleDB)
                    Return False
                End If

                ' ShowDialog blocks until the dialog closes, so the flag must already hold its
                ' value for any work that runs while the dialog is open.
                BuildDialogShown = showBuildDialog
                _BuildStatusDlg = New GalvaVik.Designer.BuildStatusDialog(wait)
                If showBuildDialog Then
                    _BuildStatusDlg.ShowDialog(Owner)
                End If
                Return True

            Catch ex As Exception
            End Try

        End Function

        ''' <summary>
        ''' Compiles the application without regenerating pages. It saves the page, stops
        ''' IntelliSense loading and refuses to continue when the project's framework is missing. It
        ''' then resets the design page's progress bar and starts the compile, either in a new
        ''' BuildStatusDialog or, when buildDlg is given, by calling StartCompile on that dialog. In
        ''' WEBSITEDESIGNER_BUILD builds the whole body is compiled out.
        ''' </summary>
        Friend Shared Function CompileApplication(ByVal closeBuildDialog As Boolean, ByVal runAfterBuild As Boolean, Optional ByVal buildDlg As GalvaVik.Designer.BuildStatusDialog = Nothing, Optional ByVal wait As AutoResetEvent = Nothing, Optional ByVal closeOwner As Boolean = False, Optional ByVal showBuildDialog As Boolean = True) As Boolean
            Dim currentProjectCurrentFramework As GalvaVik.Designer.DesignerSettings.WhichFrameworkVersion
#If Not WEBSITEDESIGNER_BUILD Then
            Try
                'save current page
                If Not FileMenuHandler.Save() Then
                    Return False
                End If

                MainForm.Instance.DotNetProjectResolver.StopIntellisenseLoading()
                currentProjectCurrentFramework = AppInfoSettings.Current.GetFrameworkFromString()
                ' Only the first matching branch runs. A 4.0 project on a machine without 4.0 gets
                ' the wizard hint when 4.5 is present and an install message otherwise. A 2.0
                ' project is checked first for being installed and then for the minimum build
                ' version, which opens BadFramework20Dialog.
                If currentProjectCurrentFramework = Designer.DesignerSettings.WhichFrameworkVersion.v4_5 AndAlso Not Designer.CommonUtils.IsFramework45Installed() Then
                    Designer.WizardUtils.ShowError(Main.MainForm.Instance, ".NET Framework Not Installed", "You need to install .NET Framework 4.5 before you can build the application.")
                    Return False
                ElseIf currentProjectCurrentFramework = Designer.DesignerSettings.WhichFrameworkVersion.v4_0 AndAlso Not Designer.CommonUtils.IsFramework40Installed() Then
                    Dim msg As String = ""
                    If Designer.CommonUtils.IsFramework45Installed() Then
                        msg &= "Before you can run this application, you must run the Application Wizard to change the application to the .NET Framework 4.5"
                    Else
                        msg = "The .NET Framework 4.0 is not installed. You need to install the correct .NET Framework before you can run this application."
                    End If
                    Designer.WizardUtils.ShowError(Main.MainForm.Instance, ".NET Framework Not Installed", msg)
                    Return False
                ElseIf currentProjectCurrentFramework = Designer.DesignerSettings.WhichFrameworkVersion.v3_5 AndAlso Not Designer.CommonUtils.IsFramework35Installed Then
                    Designer.WizardUtils.ShowError(Main.MainForm.Instance, ".NET Framework Not Installed", "You need to install .NET Framework 3.5 before you can build the application.")
                    Return False
                ElseIf currentProjectCurrentFramework = Designer.DesignerSettings.WhichFrameworkVersion.v2_0 AndAlso Not Designer.CommonUtils.IsFramework20Installed Then
                    Designer.WizardUtils.ShowError(Main.MainForm.Instance, ".NET Framework Not Installed", "You need to install .NET Framework 2.0 before you can build the application.")
                    Return False
                ElseIf currentProjectCurrentFramework = Designer.DesignerSettings.WhichFrameworkVersion.v2_0 AndAlso Not Designer.CommonUtils.IsFramework20MinimumBuildVersion Then
                    ' Upgrade instructions and link to www.microsoft.com
                    Dim badFramework20Dialog As New BadFramework20Dialog
                    badFramework20Dialog.ShowDialog(Main.MainForm.Instance)
                    Return False
                End If

                If TabInterface.IsDesignAndPreviewTabSelected(False) AndAlso MainForm.Instance.CurrentDesignAndPreviewPage IsNot Nothing Then
                    ' The estimate is taken as a full build here. percent / 100 is floating
                    ' division, so a weight of 137 passes 1.37 to the progress bar.
                    Dim percent As Integer = EstimateFilesToBuild(True)
                    ' Kill the current progress bar
                    MainForm.Instance.CurrentDesignAndPreviewPage.ProgressBarKiller(True)

                    ' Start a new progress bar with max value of percent
                    MainForm.Instance.CurrentDesignAndPreviewPage.ProgressBarPopulator(True, True, percent / 100)
                End If

                BuildDialogShown = showBuildDialog
                ' A supplied dialog is reused and told to start the compile. Otherwise a new
                ' dialog receives the options in its constructor and is shown modally only when
                ' showBuildDialog is True.
                If IsNothing(buildDlg) Then
                    _BuildStatusDlg = New GalvaVik.Designer.BuildStatusDialog(closeBuildDialog, runAfterBuild, wait)
                    If showBuildDialog Then
                        _BuildStatusDlg.ShowDialog(Main.MainForm.Instance)
                    End If
                Else
                    _BuildStatusDlg = buildDlg
                    _BuildStatusDlg.StartCompile(closeBuildDialog, runAfterBuild, wait)
                End If
            Catch ex As Exception
                ' Any exception goes back to the caller, with its stack trace now starting in this
                ' method.
                Throw ex
            End Try
#End If
        End Function

        ''' <summary>
        ''' Entry point for full builds, incremental builds and build-and-run. After its checks it
        ''' estimates the work. A positive weight or an installer request starts the build through a
        ''' BuildStatusDialog. A zero weight skips building and performs, inline, the run,
        ''' wait-signal and completion steps a worker would otherwise do. It returns True once past
        ''' the checks and False when a check stops it; exceptions reach the caller.
        ''' </summary>
        Friend Shared Function BuildApplication(ByVal closeBuildDialog As Boolean, ByVal buildAll As Boolean, ByVal generateDeploymentInstaller As Boolean, ByVal runAfterBuild As Boolean, ByVal startPageUrl As String, ByVal usePreCompilation As Boolean, Optional ByVal owner As Form = Nothing, _
              Optional ByVal buildDlg As GalvaVik.Designer.BuildStatusDialog = Nothing, Optional ByVal wait As AutoResetEvent = Nothing, Optional ByVal closeOwner As Boolean = False, Optional ByVal showBuildDialog As Boolean = True, Optional ByVal buildCurrentPage As Boolean = False) As Boolean
            Dim licExpireString As String
            Dim tmpInt As Integer
            Dim fwver As GalvaVik.Designer.DesignerSettings.WhichFrameworkVersion

            Try
                If buildCurrentPage Then
                    ' RegenerateAll defaults to True when the option is absent, so on such a
                    ' project a current-page build becomes a whole-application build. The
                    ' recursive call passes buildCurrentPage as False, so it recurses at most
                    ' once.
                    Dim rebuildAll As Boolean = AppInfoSettings.Current.GetOptionBoolean("RegenerateAll", Nothing, True)
                    If rebuildAll Then
                        MessageBox.Show("GalvaVik Designer has to rebuild the whole application." & vbCrLf & "Please let the build complete this time.", "GalvaVik Designer", MessageBoxButtons.OK)
                        Return BuildApplication(closeBuildDialog, buildAll, generateDeploymentInstaller, runAfterBuild, startPageUrl, usePreCompilation, owner, buildDlg, wait, closeOwner, showBuildDialog, False)
                    End If
                End If

                'save current page
                If Not FileMenuHandler.Save Then Return False
                ' The build limit is checked against BuildNum + 1, the number this build would
                ' have.
                If Not LicenseFeatures.IsWithinLimit(LicenseFeatures.LimitType.Builds, ActivationClient.BuildNum + 1) Then
                    licExpireString = LicenseFeatures.LimitMessage(LicenseFeatures.LimitType.Builds, ActivationClient.BuildNum + 1)
                    WizardUtils.ShowError(Main.MainForm.Instance, "Trial Edition build limit reached", licExpireString)
                    Return False
                End If

                MainForm.Instance.DotNetProjectResolver.StopIntellisenseLoading()
                fwver = AppInfoSettings.Current.GetFrameworkFromString()
                ' Same framework gate as CompileApplication, with "build" wording in the 4.0
                ' messages; the first matching branch returns False.
                If fwver = Designer.DesignerSettings.WhichFrameworkVersion.v4_5 AndAlso Not Designer.CommonUtils.IsFramework45Installed() Then
                    Designer.WizardUtils.ShowError(Main.MainForm.Instance, ".NET Framework Not Installed", "You need to install .NET Framework 4.5 before you can build the application.")
                    Return False
                ElseIf fwver = Designer.DesignerSettings.WhichFrameworkVersion.v4_0 AndAlso Not Designer.CommonUtils.IsFramework40Installed() Then
                    Dim msg As String = ""
                    If Designer.CommonUtils.IsFramework45Installed() Then
                        msg &= "Before you can build this application, you must run the Application Wizard to change the application to the .NET Framework 4.5"
                    Else
                        msg = "The .NET Framework 4.0 is not installed. You need to install the correct .NET Framework before you can build this application."
                    End If
                    Designer.WizardUtils.ShowError(Main.MainForm.Instance, ".NET Framework Not Installed", msg)
                    Return False
                ElseIf fwver = Designer.DesignerSettings.WhichFrameworkVersion.v3_5 AndAlso Not Designer.CommonUtils.IsFramework35Installed() Then
                    Designer.WizardUtils.ShowError(Main.MainForm.Instance, ".NET Framework Not Installed", "You need to install .NET Framework 3.5 before you can build the application.")
                    Return False
                ElseIf fwver = Designer.DesignerSettings.WhichFrameworkVersion.v2_0 AndAlso Not Designer.CommonUtils.IsFramework20Installed() Then
                    Designer.WizardUtils.ShowError(Main.MainForm.Instance, ".NET Framework Not Installed", "You need to install .NET Framework 2.0 before you can build the application.")
                    Return False
                ElseIf fwver = Designer.DesignerSettings.WhichFrameworkVersion.v2_0 AndAlso Not Designer.CommonUtils.IsFramework20MinimumBuildVersion Then
                    'Upgrade instructions and link to www.microsoft.com
                    Dim badFramework20Dialog As New BadFramework20Dialog
                    badFramework20Dialog.ShowDialog(Main.MainForm.Instance)
                    Return False
                End If
                ' owner defaults to the main form. Past this point it is used only as the parent
                ' of the modal status dialog.
                If IsNothing(owner) Then
                    owner = Main.MainForm.Instance
                End If

                ' check the ability to generate multiple connections
                ' if available or not in the trial edition
                If Not LicenseFeatures.IsFeatureEnabled(LicenseFeatures.Features.MultipleDB) _
                   AndAlso WizardUtils.GetAppConnectionList.GetArrayList.Count > 1 Then
                    LicenseManager.ShowFeatureMessage(LicenseFeatures.Features.MultipleDB)
                    Return False
                End If

                ' A full-build weight is used when buildAll is set, when the RegenerateAll option
                ' converts to True, or when the project type is not WebApplicationForDotNet. Or
                ' evaluates every operand, so the option is read even when buildAll is already
                ' True.
                tmpInt = EstimateFilesToBuild(buildAll Or CBool(AppInfoSettings.Current.GetOptionValue("RegenerateAll", Nothing, GalvaVik.Designer.Cdf.Constants.DeviceSizeEnum.Large)) Or AppInfoSettings.Current.GetAppType() <> SharedUtils.ApplicationProjectType.WebApplicationForDotNet)

                ' With nothing to build and no installer requested, the build is skipped. For
                ' example, an incremental run in which every file is older than the threshold
                ' gives 0, so the page or application is opened directly.
                If tmpInt > 0 Or generateDeploymentInstaller Then
                    ' tmpInt / 50 is floating division, so a weight of 184 passes 3.68, twice the
                    ' scale CompileApplication uses.
                    If TabInterface.IsDesignAndPreviewTabSelected(False) AndAlso MainForm.Instance.CurrentDesignAndPreviewPage IsNot Nothing Then
                        ' Kill the current progress bar
                        MainForm.Instance.CurrentDesignAndPreviewPage.ProgressBarKiller(True)
                        ' Start a new progress bar with max value of percent
                        MainForm.Instance.CurrentDesignAndPreviewPage.ProgressBarPopulator(True, True, tmpInt / 50)
                    End If

                    BuildDialogShown = showBuildDialog
                    If IsNothing(buildDlg) Then
                        _BuildStatusDlg = New GalvaVik.Designer.BuildStatusDialog(closeBuildDialog, buildAll, generateDeploymentInstaller, runAfterBuild, startPageUrl, usePreCompilation, wait, buildCurrentPage)
                        If showBuildDialog Then
                            _BuildStatusDlg.ShowDialog(owner)
                        End If
                    Else
                        _BuildStatusDlg = buildDlg
                        _BuildStatusDlg.StartBuild(closeBuildDialog, buildAll, generateDeploymentInstaller, runAfterBuild, startPageUrl, usePreCompilation, wait, buildCurrentPage)
                    End If
                Else
                    ' With runAfterBuild the skip path still runs something. An empty or missing
                    ' start page runs the whole application; otherwise the URL is stored in
                    ' _gotoPageUrl before RunCurrentPage is invoked on the UI thread.
                    If runAfterBuild Then
                        If IsNothing(startPageUrl) OrElse startPageUrl = "" Then
                            MainForm.Instance.Invoke(MainForm.Instance.RunApplication)
                        Else
                            _gotoPageUrl = startPageUrl
                            MainForm.Instance.Invoke(MainForm.Instance.RunCurrentPage)
                        End If
                    End If
                    ' The wait handle, dialog and completion event are handled here as a worker's
                    ' Finally would handle them. Callers waiting on the handle or listening for
                    ' completion are released even though no thread started, and completion is
                    ' reported as successful.
                    If Not IsNothing(wait) Then
                        If Not wait.SafeWaitHandle Is Nothing AndAlso Not wait.SafeWaitHandle.IsClosed Then
                            wait.Set()
                        End If
                    End If
                    If Not IsNothing(buildDlg) Then
                        ' Close is called only when the dialog's window has been created, so a
                        ' dialog object that was never shown is left alone.
                        If buildDlg.Created Then
                            buildDlg.Close()
                        End If
                    End If
                    MainForm.Instance.Invoke(MainForm.Instance.RaiseBuildCompleteEvent, Nothing, New BuildCompleteEventArgs(True, buildCurrentPage))
                End If
                Return True
            Catch ex As Exception
                Throw ex
            End Try
        End Function

        ''' <summary>
        ''' Raises the build-start event on the UI thread, then stores the wait handle, delegates
        ''' and run flag for StartCompile and starts it on a new thread. Its name has the
        ''' "StartBuild" prefix, like the build thread's. Errors is cleared and build caching is
        ''' enabled before Start, so the worker begins without the previous request's errors; the
        ''' worker's Finally turns caching off again.
        ''' </summary>
        Friend Shared Sub StartCompileThread(ByVal wait As AutoResetEvent, ByVal runAfterBuild As Boolean, ByVal messageDelegate As GalvaVik.Designer.StatusMessageEventHandler, ByVal incrementDelegate As GalvaVik.Designer.BuildStatusDialog.IncrementCounterDelegate)
            MainForm.Instance.Invoke(MainForm.Instance.RaiseBuildStartEvent, Nothing)
            _wait = wait
            _messageDelegate = messageDelegate
            _incrementDelegate = incrementDelegate
            _runAfterBuild = runAfterBuild
            _cancelableThread = New Thread(AddressOf StartCompile)
            _cancelableThread.Name = "StartBuild" & CommonUtils.LogID(False)
            Errors.Clear()
            CacheUtils.EnabledCachingForBuild = True
            _cancelableThread.Start()
        End Sub

        ''' <summary>
        ''' Same hand-off as StartCompileThread, but for a regenerating build. Every argument,
        ''' including the cancel-button delegate and buildCurrentPage, is copied to the shared
        ''' fields StartBuild reads. Those values must stay in place until the worker has read them,
        ''' since a second call would replace them.
        ''' </summary>
        Friend Shared Sub StartBuildThread(ByVal wait As AutoResetEvent, ByVal buildAll As Boolean, ByVal generateDeploymentInstaller As Boolean, ByVal runAfterBuild As Boolean, ByVal startPageUrl As String, ByVal usePreCompilation As Boolean, ByVal messageDelegate As GalvaVik.Designer.StatusMessageEventHandler, ByVal incrementDelegate As GalvaVik.Designer.BuildStatusDialog.IncrementCounterDelegate, ByVal enableCancelButtonDelegate As GalvaVik.Designer.BuildStatusDialog.EnableCancelButtonDelegate, Optional ByVal buildCurrentPage As Boolean = False)
            MainForm.Instance.Invoke(MainForm.Instance.RaiseBuildStartEvent, Nothing)
            _wait = wait
            _buildAll = buildAll
            _buildCurrentPage = buildCurrentPage
            _generateDeploymentInstaller = generateDeploymentInstaller
            _runAfterBuild = runAfterBuild
            _startPageUrl = startPageUrl
            _usePreCompilation = usePreCompilation
            _messageDelegate = messageDelegate
            _incrementDelegate = incrementDelegate
            _enableCancelButtonDelegate = enableCancelButtonDelegate
            _cancelableThread = New Thread(AddressOf StartBuild)
            _cancelableThread.Name = "StartBuild" & CommonUtils.LogID(False)
            Errors.Clear()
            CacheUtils.EnabledCachingForBuild = True
            _cancelableThread.Start()
        End Sub

        ''' <summary>
        ''' Starts StartStoredProceduredRegeneration on a new thread. Unlike the other two starters
        ''' it raises no build-start event. It sets BuildInProgress, which the worker clears in its
        ''' Finally, and resets the build flags and start page so values from an earlier build do
        ''' not linger. _buildCurrentPage and the cancel-button delegate keep their previous values.
        ''' </summary>
        Friend Shared Sub StartStoredProcedureRegenerationThread(ByVal wait As AutoResetEvent, ByVal messageDelegate As GalvaVik.Designer.StatusMessageEventHandler, ByVal incrementDelegate As GalvaVik.Designer.BuildStatusDialog.IncrementCounterDelegate)
            BuildProgressEventHandler.BuildInProgress = True
            _wait = wait
            _buildAll = False
            _generateDeploymentInstaller = False
            _runAfterBuild = False
            _startPageUrl = Nothing
            _usePreCompilation = False
            _messageDelegate = messageDelegate
            _incrementDelegate = incrementDelegate
            _cancelableThread = New Thread(AddressOf StartStoredProceduredRegeneration)
            _cancelableThread.Name = "StartStoredProceduredRegeneration" & CommonUtils.LogID(False)
            Errors.Clear()
            CacheUtils.EnabledCachingForBuild = True
            _cancelableThread.Start()

        End Sub

        ''' <summary>
        ''' Thread body for stored-procedure regeneration. StopBuild is reset so that a cancel from
        ''' an earlier build does not stop this one. Under the class-wide lock it calls
        ''' CodeManager.FlushAll and then DeploymentTools.RegenerateStoredProcedures; any exception
        ''' leaves success False. The Finally disables build caching, clears CancelableThread,
        ''' signals the wait handle and clears BuildInProgress. On failure with no dialog shown, it
        ''' also posts each collected error.
        ''' </summary>
        Private Shared Sub StartStoredProceduredRegeneration()
#If Not WEBSITEDESIGNER_BUILD Then
            Dim success As Boolean = False
            StopBuild = False
            Try
                ' SyncLock on the class's Type object serialises this worker with StartCompile and
                ' StartBuild. A second worker waits here until the first releases the lock, so
                ' their bodies do not overlap.
                SyncLock GetType(BuildMenuHandler)
                    CodeManager.FlushAll()
                    success = DeploymentTools.RegenerateStoredProcedures(_messageDelegate, _incrementDelegate)
                End SyncLock
            Catch ex As Exception
                ' Reported through the message delegate, or kept in Errors for the status window.
                If Not _messageDelegate Is Nothing Then
                    _messageDelegate.Invoke(Nothing, New GalvaVik.Designer.StatusMessageEventArgs(ex.Message, GalvaVik.Designer.StatusMessage.MessageLevel.InternalError, GalvaVik.Designer.StatusMessage.MessagePriority.Normal))
                Else
                    Errors.Add(ex.Message)
                End If
            Finally
                CacheUtils.EnabledCachingForBuild = False
                CancelableThread = Nothing
                If Not IsNothing(_wait) Then
                    If Not _wait.SafeWaitHandle Is Nothing AndAlso Not _wait.SafeWaitHandle.IsClosed Then
                        _wait.Set()
                    End If
                End If
                BuildProgressEventHandler.BuildInProgress = False
                ' Errors are echoed only when the run failed and no dialog is there to show them.
                If Not success AndAlso Not BuildDialogShown Then
                    For Each str As String In Errors
                        GalvaVik.Designer.StatusMessage.Show(GalvaVik.Designer.StatusMessage.MessageLevel.InternalError, str, GalvaVik.Designer.StatusMessage.MessagePriority.High, True)
                    Next str
                    BuildDialogShown = False
                End If
            End Try
#End If
        End Sub

        ''' <summary>
        ''' Thread body for a compile-only request. It stops with the "No Compiler" message only
        ''' when no matching Visual Studio is found and the framework is none of 2.0, 3.5, 4.0 and
        ''' 4.5; for those four frameworks it compiles regardless. Exit Sub inside the lock still
        ''' releases the lock and runs the Finally. The Finally mirrors the build worker's and
        ''' reports completion with True as the second event argument.
        ''' </summary>
        Private Shared Sub StartCompile()
#If Not WEBSITEDESIGNER_BUILD Then
            Dim mainWindow As GalvaVik.DesignerUI.Main.MainForm = Main.MainForm.Instance
            Dim success As Boolean = False
            Try
                SyncLock GetType(BuildMenuHandler)
                    Dim currentProjectCurrentFramework As GalvaVik.Designer.DesignerSettings.WhichFrameworkVersion = AppInfoSettings.Current.GetFrameworkFromString()
                    Dim vsString As String = VS2005SolutionFile.GetVSVersion()
                    SharedUtils.IsVSforFwInstalled(currentProjectCurrentFramework, vsString)
                    If Not SharedUtils.IsVSforFwInstalled(currentProjectCurrentFramework, vsString) AndAlso currentProjectCurrentFramework <> Designer.DesignerSettings.WhichFrameworkVersion.v2_0 AndAlso currentProjectCurrentFramework <> Designer.DesignerSettings.WhichFrameworkVersion.v3_5 AndAlso currentProjectCurrentFramework <> Designer.DesignerSettings.WhichFrameworkVersion.v4_0 AndAlso currentProjectCurrentFramework <> Designer.DesignerSettings.WhichFrameworkVersion.v4_5 Then
                        If Not _messageDelegate Is Nothing Then
                            _messageDelegate.Invoke(Nothing, New GalvaVik.Designer.StatusMessageEventArgs("Unable to compile application.  No Compiler is Present.", GalvaVik.Designer.StatusMessage.MessageLevel.InternalError, GalvaVik.Designer.StatusMessage.MessagePriority.Normal))
                        End If
                        success = False
                        Exit Sub
                    End If
                    ' Make sure to clear all database caches
                    CodeManager.FlushAll()
                    success = DeploymentTools.CompileWebApplication(_messageDelegate)
                End SyncLock
            Finally
                CacheUtils.EnabledCachingForBuild = False
                CancelableThread = Nothing
                ' The run is dispatched with Invoke, which waits for the UI thread, and it happens
                ' before the wait handle is set. A waiter therefore resumes only after the run
                ' request has been handled.
                If success AndAlso _runAfterBuild Then
                    mainWindow.Invoke(mainWindow.RunApplication)
                End If
                If Not IsNothing(_wait) Then
                    If Not _wait.SafeWaitHandle Is Nothing AndAlso Not _wait.SafeWaitHandle.IsClosed Then
                        _wait.Set()
                    End If
                End If
                ' prevent a fun problem that occurs between from re to in progess...
                If Not MainForm.Instance Is Nothing AndAlso Not MainForm.Exiting Then
                    ' The completion event is skipped while the main form is exiting, so Invoke is
                    ' not attempted on a closing form.
                    MainForm.Instance.Invoke(MainForm.Instance.RaiseBuildCompleteEvent, Nothing, New BuildCompleteEventArgs(success, True))
                End If
                If Not success AndAlso Not BuildDialogShown Then
                    For Each str As String In Errors
                        GalvaVik.Designer.StatusMessage.Show(GalvaVik.Designer.StatusMessage.MessageLevel.InternalError, str, GalvaVik.Designer.StatusMessage.MessagePriority.High, True)
                    Next str
                    BuildDialogShown = False
                End If
            End Try
#End If
        End Sub

        ''' <summary>
        ''' Thread body for a regenerating build. After a one-second pause it takes the class-wide
        ''' lock, flushes CodeManager and calls DeploymentTools.BuildApplication with the flags
        ''' StartBuildThread stored. A deployment installer requested on a framework outside 2.0,
        ''' 3.5, 4.0 and 4.5, with no matching Visual Studio, stops the build with a message. Any
        ''' exception is reported through the message delegate and leaves success False.
        ''' </summary>
        Private Shared Sub StartBuild()
            ' Reset before the sleep, so a cancel issued during the one-second sleep is kept.
            StopBuild = False
            System.Threading.Thread.Sleep(1000)
            Dim mainWindow As GalvaVik.DesignerUI.Main.MainForm = Main.MainForm.Instance
            Dim success As Boolean = False
            Try
                SyncLock GetType(BuildMenuHandler)
                    Dim currentProjectCurrentFramework As GalvaVik.Designer.DesignerSettings.WhichFrameworkVersion = AppInfoSettings.Current.GetFrameworkFromString()
                    Dim vsString As String = VS2005SolutionFile.GetVSVersion()
                    SharedUtils.IsVSforFwInstalled(currentProjectCurrentFramework, vsString)
                    If Not SharedUtils.IsVSforFwInstalled(currentProjectCurrentFramework, vsString) AndAlso _generateDeploymentInstaller AndAlso currentProjectCurrentFramework <> Designer.DesignerSettings.WhichFrameworkVersion.v2_0 AndAlso currentProjectCurrentFramework <> Designer.DesignerSettings.WhichFrameworkVersion.v3_5 AndAlso currentProjectCurrentFramework <> Designer.DesignerSettings.WhichFrameworkVersion.v4_0 AndAlso currentProjectCurrentFramework <> Designer.DesignerSettings.WhichFrameworkVersion.v4_5 Then
                        If Not _messageDelegate Is Nothing Then
                            _messageDelegate.Invoke(Nothing, New GalvaVik.Designer.StatusMessageEventArgs("Unable to compile application.  Requested to generate deployment installer but compiler is not Visual Studio.", GalvaVik.Designer.StatusMessage.MessageLevel.InternalError, GalvaVik.Designer.StatusMessage.MessagePriority.Normal))
                        End If
                        success = False
                        Exit Sub
                    End If

                    ' Make sure to clear all database caches
                    CodeManager.FlushAll()
                    ' The second argument is passed as False here; precompilation follows the
                    ' value StartBuildThread stored.
                    success = DeploymentTools.BuildApplication(_buildAll, False, _generateDeploymentInstaller, _usePreCompilation, _messageDelegate, _incrementDelegate, _enableCancelButtonDelegate, _buildCurrentPage)
                End SyncLock
            Catch ex As Exception
                ' A page the build could not write ends the build with its message (BuildProcessor), reported as its error.
                If Not _messageDelegate Is Nothing Then _messageDelegate.Invoke(Nothing, New GalvaVik.Designer.StatusMessageEventArgs(ex.Message, GalvaVik.Designer.StatusMessage.MessageLevel.InternalError, GalvaVik.Designer.StatusMessage.MessagePriority.Normal))
            Finally
                CacheUtils.EnabledCachingForBuild = False
                CancelableThread = Nothing
                If success AndAlso _runAfterBuild Then
                    mainWindow.Invoke(mainWindow.RunApplication)
                End If
                If Not IsNothing(_wait) Then
                    If Not _wait.SafeWaitHandle Is Nothing AndAlso Not _wait.SafeWaitHandle.IsClosed Then
                        _wait.Set()
                    End If
                End If
                ' prevent a fun problem that occurs between from re to in progess...
                If Not MainForm.Instance Is Nothing AndAlso Not MainForm.Exiting Then
                    ' Unlike StartCompile, which passes True, this passes the stored
                    ' _buildCurrentPage flag as the second completion argument.
                    MainForm.Instance.Invoke(MainForm.Instance.RaiseBuildCompleteEvent, Nothing, New BuildCompleteEventArgs(success, _buildCurrentPage))
                End If
                If Not success AndAlso Not BuildDialogShown Then
                    For Each str As String In Errors
                        GalvaVik.Designer.StatusMessage.Show(GalvaVik.Designer.StatusMessage.MessageLevel.InternalError, str, GalvaVik.Designer.StatusMessage.MessagePriority.High, True)
                    Next str
                    BuildDialogShown = False
                End If
            End Try
        End Sub

        ''' <summary>
        ''' In .NET Remoting, TimeSpan.Zero is the value for an infinite lease.
        ''' LifetimeServices.LeaseTime is the process-wide default applied to new leases.
        ''' </summary>
        Friend Shared Sub SetLifetimeServicesInitialLeaseTimeToInfinity()
            ' Set the lease time to infinity so that objects never get garbage
            ' collected by Singleton services that have their own lifetime.
            LifetimeServices.LeaseTime = TimeSpan.Zero
        End Sub

        ''' <summary>
        ''' Shows the assembly-information dialog after saving the open page. A failed save returns
        ''' Cancel without showing it, although the dialog object is already constructed. On OK, the
        ''' page property view is refreshed when the selected tree node's text contains
        ''' "AssemblyInfo". The dialog's own result is returned.
        ''' </summary>
        Friend Shared Function EditAssemblyInfo(ByVal beforeDeploymentInstaller As Boolean) As DialogResult
            Dim assemblyInfoDlg As New AssemblyInfoDialog(beforeDeploymentInstaller)

            If Not FileMenuHandler.Save Then Return DialogResult.Cancel

            Dim result As DialogResult = assemblyInfoDlg.ShowDialog()

            If result = DialogResult.OK Then
                Dim currentNode As DesignerTreeNode = MainForm.Instance.objTreeView.CurrentSelectedNode
                ' IndexOf here is case-sensitive, so a node whose text has a different case, such
                ' as assemblyinfo.vb, does not trigger the refresh.
                If currentNode IsNot Nothing AndAlso currentNode.Text.IndexOf("AssemblyInfo") >= 0 Then
                    'This assumes that there will never be other file type with the name 
                    'of assemblyinfo.vb in the App root directory
                    ' Refresh assembly info (properties) page
                    If Not IsNothing(WorkAreaManager.PagePropPage) Then
                        WorkAreaManager.PagePropPage.RefreshContents(False, False)
                    End If
                End If
            End If

            Return result
        End Function

        ''' <summary>
        ''' Checks the target framework with IsFrameworkInstalled, then saves and opens the
        ''' deployment wizard. On OK, a new ApplicationDeployment deploys with the wizard's
        ''' settings. A missing framework shows a message box and returns before anything is saved.
        ''' </summary>
        Friend Shared Sub GenerateDeploymentWizard()

            Dim applicationTargetFramework As GalvaVik.Designer.DesignerSettings.WhichFrameworkVersion = AppInfoSettings.Current.GetFrameworkFromString()
            If Not Designer.CommonUtils.IsFrameworkInstalled(applicationTargetFramework) Then
                Dim MsgText As String = ""
                If Designer.CommonUtils.IsFramework45Installed() AndAlso applicationTargetFramework = Designer.DesignerSettings.WhichFrameworkVersion.v4_0 Then
                    MsgText = "Before you can build this application, you must run the Application Wizard to change the application to the .NET Framework v4.5"
                Else
                    ' The enum name supplies the version text, so v3_5 becomes "v3.5". A 4.0
                    ' target on a machine with 4.5 gets the upgrade hint instead.
                    MsgText = "You need to install .NET Framework " & applicationTargetFramework.ToString.Replace("_", ".") & " before you can build the application."
                End If
                Dim Title As String = ".NET Framework Not Installed"
                MessageBox.Show(MsgText, Title, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Return
            End If

            If Not FileMenuHandler.Save Then Return

            Dim deploymentWizardDlg As New DeploymentWizardDialog()
            Dim result As DialogResult = deploymentWizardDlg.ShowDialog()

            If result = DialogResult.OK Then
                Dim appDeployment As New GalvaVik.Designer.ApplicationDeployment
                Dim deploymentWizard As DeploymentWizard = deploymentWizardDlg.CurrentWizard
                appDeployment.Deploy(deploymentWizard)
            End If
        End Sub

        ''' <summary>
        ''' Run command with an optional rebuild. When buildCompleted is False it saves first. It
        ''' then rebuilds through BuildApplication, with run-after-build, when GenerateOnRun is on
        ''' and the last change was not a fresh build, or when RegenerateFilesOlderThan is within
        ''' 100 ms of Date.MinValue, as when the option is missing. Otherwise a compile is required
        ''' for a project other than WebApplicationForDotNet, it compiles and runs. Those paths
        ''' return, leaving the run to the build's completion, and everything else falls through to
        ''' RunApplication(pageUrl).
        ''' </summary>
        Friend Shared Sub RunApplication(ByVal buildCompleted As Boolean, ByVal pageUrl As String)
            ' Not allowing application to run if the framework version is not the same as the DNF version
            Dim fwver As GalvaVik.Designer.DesignerSettings.WhichFrameworkVersion = AppInfoSettings.Current.GetFrameworkFromString()
            ' This gate has no 2.0 branches, so 2.0 projects reach the run without an install
            ' check here.
            If fwver = Designer.DesignerSettings.WhichFrameworkVersion.v4_5 AndAlso Not Designer.CommonUtils.IsFramework45Installed() Then
                Designer.WizardUtils.ShowError(Main.MainForm.Instance, ".NET Framework Not Installed", "You need to install .NET Framework 4.5 before you can run the application.")
                Return
            ElseIf fwver = Designer.DesignerSettings.WhichFrameworkVersion.v4_0 AndAlso Not Designer.CommonUtils.IsFramework40Installed() Then
                Dim msg As String = ""
                If Designer.CommonUtils.IsFramework45Installed() Then
                    msg &= "Before you can run this application, you must run the Application Wizard to change the application to the .NET Framework 4.5"
                Else
                    msg = "The .NET Framework 4.0 is not installed. You need to install the correct .NET Framework before you can run this application."
                End If
                Designer.WizardUtils.ShowError(Main.MainForm.Instance, ".NET Framework Not Installed", msg)
                Return
            ElseIf fwver = Designer.DesignerSettings.WhichFrameworkVersion.v3_5 AndAlso Not Designer.CommonUtils.IsFramework35Installed() Then
                Designer.WizardUtils.ShowError(Main.MainForm.Instance, ".NET Framework Not Installed", "You need to install .NET Framework 3.5 before you can run the application.")
                Return
            End If

            If Not buildCompleted Then
                'save current page
                If Not FileMenuHandler.Save() Then Return

                Dim regen As Boolean = False
                If DesignerSettings.Current.GenerateOnRun AndAlso _
                   Not (StateManager.ChangeType = StateManager.BuildStatus.JustBuilt) _
                Then
                    regen = True
                ElseIf Not (AppInfoSettings.Current Is Nothing) Then
                    Dim reBuildThreshold As Date = AppInfoSettings.Current.GetOptionDate("RegenerateFilesOlderThan", Nothing, Date.MinValue)
                    If reBuildThreshold < Date.MinValue.AddMilliseconds(100) Then
                        regen = True
                    End If
                End If
                If regen Then
                    BuildApplication(False, False, False, True, pageUrl, GalvaVik.Designer.DesignerSettings.Current.UsePreCompilation)
                    Return
                End If

                ' A WebApplicationForDotNet project skips this compile and runs directly.
                If DesignAndPreviewPage.CompileRequired Then
                    If AppInfoSettings.Current.GetAppType() <> SharedUtils.ApplicationProjectType.WebApplicationForDotNet Then
                        'call runapp again passing url and build successful boolean
                        CompileApplication(False, True)
                        Return
                    End If
                End If
            End If

            ' Not allow running of the application because if we are doing a build and run then we want to
            ' show the build dialog
            RunApplication(pageUrl)
        End Sub

        ''' <summary>
        ''' Opens the application in the browser after four gates: framework installed, web server
        ''' running (with a prompt to start IIS if needed), IIS virtual directory present or
        ''' creatable, and ASP.NET registered and mapped. Each failing gate reports its own problem
        ''' and returns. A blank or whitespace-only URL falls back to the application's default.aspx
        ''' URL.
        ''' </summary>
        Friend Shared Sub RunApplication(ByVal startPageUrl As String)
            TracingUtils.LogTracingMessage("Run Application", False, 1)
            ' Not allowing application to run if the framework version is not the same as the DNF version
            Dim fwver As GalvaVik.Designer.DesignerSettings.WhichFrameworkVersion = AppInfoSettings.Current.GetFrameworkFromString()
            If fwver = Designer.DesignerSettings.WhichFrameworkVersion.v4_5 AndAlso Not Designer.CommonUtils.IsFramework45Installed() Then
                Designer.WizardUtils.ShowError(Main.MainForm.Instance, ".NET Framework Not Installed", "You need to install .NET Framework 4.5 before you can run the application.")
                Return
            ElseIf fwver = Designer.DesignerSettings.WhichFrameworkVersion.v4_0 AndAlso Not Designer.CommonUtils.IsFramework40Installed() Then
                Dim msg As String = ""
                If Designer.CommonUtils.IsFramework45Installed() Then
                    msg &= "Before you can run this application, you must run the Application Wizard to change the application to the .NET Framework 4.5"
                Else
                    msg = "The .NET Framework 4.0 is not installed. You need to install the correct .NET Framework before you can run this application."
                End If
                Designer.WizardUtils.ShowError(Main.MainForm.Instance, ".NET Framework Not Installed", msg)
                Return
            ElseIf fwver = Designer.DesignerSettings.WhichFrameworkVersion.v3_5 AndAlso Not Designer.CommonUtils.IsFramework35Installed() Then
                Designer.WizardUtils.ShowError(Main.MainForm.Instance, ".NET Framework Not Installed", "You need to install .NET Framework 3.5 before you can run the application.")
                Return
            End If

            If Not CheckWebServerRunning(False, False) Then
                Return
            End If

            ' The virtual directory is checked only in IIS mode. A failed creation explains how to
            ' re-register ASP.NET.
            If UseIIS() AndAlso Not VirtualDirectoryExists() Then
                If Not CreateVirtualDirectory() Then
                    Dim message As String
                    message = "Unable to create a virtual directoy in IIS." & vbCrLf
                    message &= "This may be caused by a number of reasons including:" & vbCrLf
                    message &= "Microsoft .NET Framework is not registered properly with Microsoft IIS." & vbCrLf
                    message &= "Reregister ASP.NET with IIS by selecting Build, Re-register ASP.NET with IIS."
                    Designer.WizardUtils.ShowError(DesignerUI.Main.MainForm.Instance, "Unable to create virtual directoy", message)
                    Return
                End If
            End If

            If Not CheckAspNetConfiguration() Then
                Return
            End If

            Try
                Dim pageUrl As String = startPageUrl
                If pageUrl Is Nothing OrElse pageUrl.Trim() = "" Then
                    pageUrl = Designer.ApplicationFunctions.GetUrl("default.aspx")
                End If
                WebBrowserUtils.Browse(pageUrl)
            Catch ex As Exception
                ' Browse failures are shown as information, with the inner exception's message in
                ' its own paragraph when there is one.
                Dim message As String = "Unable to run application."
                If Not IsNothing(ex.Message) Then
                    message &= " " & ex.Message
                End If
                If Not IsNothing(ex.InnerException) Then
                    message &= vbCrLf & vbCrLf & ex.InnerException.Message
                End If
                MessageBox.Show(message, "Unable to run application", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Return
            End Try
        End Sub

        ''' <summary>
        ''' Single-page version of RunApplication(String). The web-server prompts use page wording
        ''' (singlePage True), and a failed virtual-directory creation returns without a message.
        ''' pageUrl is opened as given, with no default and no exception handling, so a browse error
        ''' reaches the caller.
        ''' </summary>
        Friend Shared Sub RunPage(ByVal pageUrl As String)
            ' Not allowing application to run if the framework version is not the same as the DNF version
            Dim fwver As GalvaVik.Designer.DesignerSettings.WhichFrameworkVersion = AppInfoSettings.Current.GetFrameworkFromString()
            If fwver = Designer.DesignerSettings.WhichFrameworkVersion.v4_5 AndAlso Not Designer.CommonUtils.IsFramework45Installed() Then
                Designer.WizardUtils.ShowError(Main.MainForm.Instance, ".NET Framework Not Installed", "You need to install .NET Framework 4.5 before you can run the application.")
                Return
            ElseIf fwver = Designer.DesignerSettings.WhichFrameworkVersion.v4_0 AndAlso Not Designer.CommonUtils.IsFramework40Installed() Then
                Dim msg As String = ""
                If Designer.CommonUtils.IsFramework45Installed() Then
                    msg &= "Before you can run this application, you must run the Application Wizard to change the application to the .NET Framework 4.5"
                Else
                    msg = "The .NET Framework 4.0 is not installed. You need to install the correct .NET Framework before you can run this application."
                End If
                Designer.WizardUtils.ShowError(Main.MainForm.Instance, ".NET Framework Not Installed", msg)
                Return
            ElseIf fwver = Designer.DesignerSettings.WhichFrameworkVersion.v3_5 AndAlso Not Designer.CommonUtils.IsFramework35Installed() Then
                Designer.WizardUtils.ShowError(Main.MainForm.Instance, ".NET Framework Not Installed", "You need to install .NET Framework 3.5 before you can run the application.")
                Return
            End If

            If Not CheckWebServerRunning(False, True) Then
                Return
            End If

            If UseIIS() AndAlso Not VirtualDirectoryExists() Then
                If Not CreateVirtualDirectory() Then
                    Return
                End If
            End If

            If Not CheckAspNetConfiguration() Then
                Return
            End If

            WebBrowserUtils.Browse(pageUrl)

        End Sub
        ''' <summary>
        ''' Runs the page selected in the tree. It saves, checks the framework, resolves the node to
        ''' an .aspx file and decides whether the compiled output is current. In non-IIS mode it
        ''' makes sure the development server is up, then either opens the page or starts a build
        ''' that runs it afterwards.
        ''' </summary>
        Friend Shared Sub RunSelectedPage()
            Dim pageUrl As String
            Dim webFile As String
            Dim applicationCompiled As Boolean

            If Not FileMenuHandler.Save() Then Return

            '  Not allowing application to run if the framework version is not the same as the DNF version
            Dim fwver As GalvaVik.Designer.DesignerSettings.WhichFrameworkVersion = AppInfoSettings.Current.GetFrameworkFromString()
            If fwver = Designer.DesignerSettings.WhichFrameworkVersion.v4_5 AndAlso Not Designer.CommonUtils.IsFramework45Installed() Then
                Designer.WizardUtils.ShowError(Main.MainForm.Instance, ".NET Framework Not Installed", "You need to install .NET Framework 4.5 before you can run the application.")
                Return
            ElseIf fwver = Designer.DesignerSettings.WhichFrameworkVersion.v4_0 AndAlso Not Designer.CommonUtils.IsFramework40Installed() Then
                Dim msg As String = ""
                If Designer.CommonUtils.IsFramework45Installed() Then
                    msg &= "Before you can run this application, you must run the Application Wizard to change the application to the .NET Framework 4.5"
                Else
                    msg = "The .NET Framework 4.0 is not installed. You need to install the correct .NET Framework before you can run this application."
                End If
                Designer.WizardUtils.ShowError(Main.MainForm.Instance, ".NET Framework Not Installed", msg)
                Return
            ElseIf fwver = Designer.DesignerSettings.WhichFrameworkVersion.v3_5 AndAlso Not Designer.CommonUtils.IsFramework35Installed() Then
                Designer.WizardUtils.ShowError(Main.MainForm.Instance, ".NET Framework Not Installed", "You need to install .NET Framework 3.5 before you can run the application.")
                Return
            End If

            Dim currNode As DesignerTreeNode = MainForm.Instance.objTreeView.CurrentSelectedNode
            ' For an HTML node with a matching .xml definition, the generated .aspx is run
            ' instead. Replace acts on every ".html" in the path, so site/a.html becomes
            ' site/a.aspx. Other node types leave webFile as Nothing, which File.Exists reports as
            ' missing, so the page counts as not compiled.
            If currNode.NodeType = DesignerTreeNode.TreeNodeType.Html Then
                webFile = CStr(currNode.Tag)
                If File.Exists(webFile.Replace(".html", ".xml")) Then
                    webFile = webFile.Replace(".html", ".aspx")
                End If
            ElseIf currNode.NodeType = DesignerTreeNode.TreeNodeType.Aspx Then
                webFile = CStr(currNode.Tag)
            End If

            ' The page counts as compiled only when its file exists, the application is compiled
            ' for the RegenerateFilesOlderThan date, and the node's CBFFile is not newer than the
            ' page. For example, a CBFFile written at 10:05 and a page at 10:00 mean a build runs
            ' first.
            Dim regenerated As Date = AppInfoSettings.Current.GetOptionDate("RegenerateFilesOlderThan", Nothing, Date.MinValue)
            If File.Exists(webFile) AndAlso Designer.ApplicationFunctions.ApplicationIsCompiled(regenerated, regenerated) Then
                If Not IsNothing(currNode.CBFFile) Then
                    Dim cbfInfo As New FileInfo(currNode.CBFFile)
                    Dim aspxInfo As New FileInfo(webFile)
                    If cbfInfo.LastWriteTime > aspxInfo.LastWriteTime Then
                        applicationCompiled = False
                    Else
                        applicationCompiled = True
                    End If ' aspx is newer -> compiled
                Else
                    applicationCompiled = True
                End If
            Else
                applicationCompiled = False
            End If

            ' Outside IIS mode the development server is started without asking; RunPage checks
            ' the server again afterwards.
            If Not UseIIS() Then
                If Not IsWebserverRunning() Then
                    GalvaVik.Designer.WebServerUtils.WebServerStart(False)
                End If
            End If

            pageUrl = Designer.ApplicationFunctions.GetPageUrl(webFile, False)

            ' Nothing is run when GetPageUrl gives no URL. The wait cursor is set around RunPage
            ' or BuildApplication and restored once the call returns.
            If Not (IsNothing(pageUrl)) AndAlso pageUrl.Length > 0 Then
                Dim tmpcur As Cursor = Cursor.Current
                Cursor.Current = Cursors.WaitCursor

                If applicationCompiled Then
                    RunPage(pageUrl)
                Else
                    'call runapp again passing url and build successful boolean
                    BuildApplication(False, False, False, True, pageUrl, GalvaVik.Designer.DesignerSettings.Current.UsePreCompilation)
                End If

                Cursor.Current = tmpcur
            End If
        End Sub


#End Region


        ''' <summary>
        ''' Makes sure a web server is running before a build or run. In IIS mode with IIS
        ''' installed, the user is asked before starting it, and a refusal returns False; without
        ''' IIS installed, no start is tried. In development-server mode the server is started
        ''' without asking. The server is then checked again, and a server that is still stopped
        ''' gives a message chosen by mode. For runs (preBuild False) the ASP.NET State Service is
        ''' also checked when required. The cursor is restored before each return.
        ''' </summary>
        Friend Shared Function CheckWebServerRunning(ByVal preBuild As Boolean, ByVal singlePage As Boolean) As Boolean
            Dim webserverIsRunning As Boolean
            Dim curCursor As Cursor = Cursor.Current
            Cursor.Current = Cursors.WaitCursor

            webserverIsRunning = WebServerRunning()
            If Not webserverIsRunning Then
                If WebServerUtils.UseIIS() Then
                    If IISInstalled() Then
                        Dim errorMsg As String
                        If preBuild Then
                            errorMsg = "The Microsoft IIS web server does not appear to be running.  It must be running before compiling with Visual Studio." & _
                                        "  Would you like to try to start it?"
                        Else
                            errorMsg = "The Microsoft IIS web server does not appear to be running.  Would you like to try to start it?"
                        End If
                        If MessageBox.Show(errorMsg, "Start Web Server?", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
                            Dim mainWindow As GalvaVik.DesignerUI.Main.MainForm = Main.MainForm.Instance
                            mainWindow.statusManager.AutoShowMessageWindow = True
                            StatusMessage.Show(StatusMessage.MessageLevel.Information, "", StatusMessage.MessagePriority.Normal, False)
                            WebServerStart(False)
                        Else
                            ' IIf picks the wording. With preBuild True and singlePage True the
                            ' message reads "Please start the Microsoft IIS web server and then
                            ' try building the page again."
                            Dim detail As String = CStr(IIf(preBuild, "building", "running"))
                            Dim app As String = CStr(IIf(singlePage, "page", "application"))
                            errorMsg = "Please start the Microsoft IIS web server and then try " & detail & " the " & app & " again."
                            MessageBox.Show(errorMsg, "Web Server Not Started", MessageBoxButtons.OK, MessageBoxIcon.Information)
                            Cursor.Current = curCursor
                            Return False
                        End If
                    End If
                Else
                    Dim mainWindow As GalvaVik.DesignerUI.Main.MainForm = Main.MainForm.Instance
                    mainWindow.statusManager.AutoShowMessageWindow = True
                    WebServerStart(False)
                End If

                Dim currentProjectCurrentFramework As GalvaVik.Designer.DesignerSettings.WhichFrameworkVersion = AppInfoSettings.Current.GetFrameworkFromString()

                ' if web server still not running...
                webserverIsRunning = WebServerRunning()
                If Not webserverIsRunning Then
                    Dim errorMsg As New StringBuilder
                    ' In IIS mode the failure message depends on IsWebserverInstalled; in
                    ' development-server mode it depends on IISInstalled.
                    If Designer.WebServerUtils.UseIIS() Then
                        If Not (Designer.WebServerUtils.IsWebserverInstalled()) Then
                            errorMsg.Append("GalvaVik Designer was unable to detect any web server. ")
                            errorMsg.Append(" You must have a web server installed to run your application.")
                        Else
                            errorMsg.Append("GalvaVik Designer was unable to start the Microsoft IIS web server. Please try")
                            errorMsg.Append(" starting the Microsoft IIS web server and then try running the application again.")
                        End If
                    Else
                        If Not (Designer.WebServerUtils.IISInstalled()) Then
                            errorMsg.Append("GalvaVik Designer was unable to detect any web server. ")
                            errorMsg.Append(" You must have a web server installed to run your application.")
                        Else
                            errorMsg.Append("Could not start development server.  This could be caused by a port conflict,")
                            errorMsg.Append(" or because you do not have development server installed on your system. ")
                            errorMsg.Append("This server is included in Microsoft Visual Studio or Microsoft Visual Web Developer (free download from Microsoft MSDN website). ")
                        End If
                    End If
                    MessageBox.Show(errorMsg.ToString, "Web Server Not Started", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    Cursor.Current = curCursor
                    Return False
                End If
            End If

            ' The state-service check runs only when not pre-building. After
            ' ASPNetStateServiceStart the method returns True without checking the service again.
            If Not (preBuild) Then
                If ASPNetStateServiceRequired() AndAlso Not ASPNetStateServiceRunning() Then
                    Dim serviceMsg As String = "The application is configured to use the ASP.NET State Service but it does not appear to be running.  Would you like to try to start it?"
                    If MessageBox.Show(serviceMsg, "Start ASP.NET State Service?", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
                        StatusMessage.Show(StatusMessage.MessageLevel.Information, "", StatusMessage.MessagePriority.Normal, False)
                        ASPNetStateServiceStart()
                    Else
                        Dim app As String = CStr(IIf(singlePage, "page", "application"))
                        serviceMsg = "Please start the ASP.NET State Service and then try running the " & app & " again."
                        MessageBox.Show(serviceMsg, "ASP.NET State Service Not Started", MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
                        Cursor.Current = curCursor
                        Return False
                    End If
                End If
            End If

            Cursor.Current = curCursor
            Return True
        End Function

        ''' <summary>
        ''' Applies only in IIS mode; otherwise it returns True at once. Three stages run in order:
        ''' registering ASP.NET with IIS (skipped when the designer settings mark it as checked),
        ''' repairing the application's scriptmaps, and installing client script files. The designer
        ''' UI is locked at the first repair that is needed and unlocked before returning. A
        ''' registration or scriptmap failure returns False; a client-script failure only warns and
        ''' still returns True.
        ''' </summary>
        Friend Shared Function CheckAspNetConfiguration() As Boolean
            If Not UseIIS() Then
                Return True
            End If

            Dim dlgStatus As StatusDialog
            Dim requiredAspnetClientFilesVersion As Designer.DesignerSettings.WhichFrameworkVersion = Designer.DesignerSettings.WhichFrameworkVersion.v2_0

            ' first check to make sure ASPX.NET is registered correctly...
            Dim errorstring As String
            Dim aspnetRegExitCode As Integer
            Dim locked As Boolean = False

            If Not Designer.DesignerSettings.Current.AspnetRegistrationChecked Then
                ' InstallRegisterOnly is chosen when any ASP.NET version is already registered at
                ' the IIS root; otherwise InstallAndUpdateScriptmaps is used.
                If Not IsAspNetRegisteredWithIIS(Nothing) Then
                    dlgStatus = Nothing
                    ContextManager.LockDesignerUI(dlgStatus)
                    locked = True
                    'prompt user as to whether they want to reregister with a root or website
                    Dim regOption As Designer.WebServerUtils.AspNetRegIISOption = Designer.WebServerUtils.AspNetRegIISOption.InstallAndUpdateScriptmaps
                    ' prompt user that aspnet will be registered under the project which is a website
                    If IsAnyAspNetRegisteredAsRoot() Then
                        regOption = Designer.WebServerUtils.AspNetRegIISOption.InstallRegisterOnly
                    End If
                    AspNetRegIIS(regOption, Nothing, True, aspnetRegExitCode, False)
                    If aspnetRegExitCode <> 0 Then
                        errorstring = "Unable to register ASP.NET with IIS.  Please check the .NET Framework documentation for ""aspnet_regiis.exe -i"" and try running this by hand in a command window."
                        StatusMessage.Show(StatusMessage.MessageLevel.Warning, errorstring, StatusMessage.MessagePriority.High, False)
                        If locked Then
                            ContextManager.UnLockDesignerUI()
                        End If
                        Return False
                    End If
                End If
            End If

            Dim aspnetIISScriptmapPath As String
            Dim aspnetIISVirtualDirectory As String
            aspnetIISVirtualDirectory = Designer.ApplicationFunctions.GetApplicationVirtualDirectory
            aspnetIISScriptmapPath = Designer.SharedUtils.GetApplicationDirectory()

            ' make sure the scriptmaps are set up correctly...
            If Not (IsNothing(aspnetIISVirtualDirectory)) AndAlso Not (IsNothing(aspnetIISScriptmapPath)) Then
                If Not IsAspNetIISScriptMapValid(aspnetIISVirtualDirectory, aspnetIISScriptmapPath) Then
                    If Not locked Then
                        dlgStatus = Nothing
                        ContextManager.LockDesignerUI(dlgStatus)
                        locked = True
                    End If
                    Dim iisRootName As String = Designer.WebServerUtils.GetWebServerName()
                    Dim iisPath As String = VirtualDirectoryManager.GetIISPath(iisRootName, "1", Designer.ApplicationFunctions.GetApplicationVirtualDirectory())

                    ' Everything before "W3SVC" is dropped, so a path such as X/W3SVC/1/Root/App
                    ' becomes W3SVC/1/Root/App. A non-zero exit code triggers one retry, with the
                    ' last argument True, before the failure messages are shown.
                    iisPath = iisPath.Substring(iisPath.IndexOf("W3SVC"))
                    ' iisPath should start with "W3SVC".  It needs to be in this format for the aspnet_regiis.exe command
                    Designer.WebServerUtils.AspNetRegIIS(Designer.WebServerUtils.AspNetRegIISOption.InstallScriptmaps, iisPath, True, aspnetRegExitCode, False)
                    If aspnetRegExitCode <> 0 Then
                        Designer.WebServerUtils.AspNetRegIIS(Designer.WebServerUtils.AspNetRegIISOption.InstallScriptmaps, iisPath, True, aspnetRegExitCode, True)
                    End If
                    If aspnetRegExitCode <> 0 Then
                        errorstring = "ASP.NET configuration check failed."
                        StatusMessage.Show(StatusMessage.MessageLevel.Warning, errorstring, StatusMessage.MessagePriority.High, False)
                        errorstring = "This may be caused by a number of reasons including:"
                        StatusMessage.Show(StatusMessage.MessageLevel.Information, errorstring, StatusMessage.MessagePriority.High, False)
                        errorstring = "1. Microsoft IIS is not running properly.  Please restart or start Microsoft IIS."
                        StatusMessage.Show(StatusMessage.MessageLevel.Information, errorstring, StatusMessage.MessagePriority.High, False)
                        errorstring = "2. Microsoft .NET Framework is not registered properly with Microsoft IIS.  Reregister ASP.NET with IIS by selecting Build, Re-register ASP.NET with IIS."
                        StatusMessage.Show(StatusMessage.MessageLevel.Information, errorstring, StatusMessage.MessagePriority.High, False)
                        If locked Then
                            ContextManager.UnLockDesignerUI()
                        End If
                        Return False
                    End If
                End If
            Else
                errorstring = "The virtual directory name and application name are invalid. Unable to verify that IIS scriptmaps are valid."
                StatusMessage.Show(StatusMessage.MessageLevel.Warning, errorstring, StatusMessage.MessagePriority.High, False)
                If locked Then
                    ContextManager.UnLockDesignerUI()
                End If
                Return False
            End If

            ' Client scripts are checked against the 2.0 file set fixed in
            ' requiredAspnetClientFilesVersion, whatever the project's framework.
            If Not (IsAspNetClientScriptsValid(requiredAspnetClientFilesVersion)) Then
                If Not (locked) Then
                    dlgStatus = Nothing
                    ContextManager.LockDesignerUI(dlgStatus)
                    locked = True
                End If
                AspNetRegIIS(Designer.WebServerUtils.AspNetRegIISOption.InstallClientScripts, Nothing, True, aspnetRegExitCode, False)
                ' On failure the UI is unlocked here and locked is cleared, so the final unlock
                ' below is not repeated.
                If aspnetRegExitCode <> 0 Then
                    errorstring = "Unable to install the ASP.NET client script files.  Please check the .NET Framework documentation for ""aspnet_regiis.exe -c"" and try running this by hand in a command window. Your application may not run correctly without the necessary client script files."
                    StatusMessage.Show(StatusMessage.MessageLevel.Warning, errorstring, StatusMessage.MessagePriority.High, False)
                    If locked Then
                        ContextManager.UnLockDesignerUI()
                        locked = False
                    End If
                End If
            End If

            If locked Then ContextManager.UnLockDesignerUI()
            Return True
        End Function
#Region "Application Options"
        ''' <summary>
        ''' Opens the application options wizard after saving the open page. Acceptance is either
        ''' the form's DialogResult or the dialog's own dlgResult being OK. If RegenerateAll is on
        ''' (True by default) and a design page exists, the page is marked dirty, and for an
        ''' existing application the tree is refreshed.
        ''' </summary>
        Friend Shared Sub ApplicationOptions(Optional ByVal isNewApp As Boolean = False, Optional ByRef aiSettings As AppInfoSettings = Nothing, Optional ByVal isFromToolsMenu As Boolean = False, Optional ByVal CreatingNewApp As Boolean = False)
            'Need to save the current selected file node before moving to next step
            If Not FileMenuHandler.Save Then Return

            Dim options As New AppWizardOptionsDialog(isNewApp, aiSettings, isFromToolsMenu, CreatingNewApp)
            options.ShowDialog()

            If options.DialogResult = DialogResult.OK OrElse options.dlgResult = DialogResult.OK Then
                ' The shared AppWizardOptionsDialog.aiSettings is copied back through the ByRef
                ' parameter only for a new application whose caller passed a non-Nothing value.
                If isNewApp AndAlso Not aiSettings Is Nothing Then
                    aiSettings = AppWizardOptionsDialog.aiSettings
                End If
                If AppInfoSettings.Current.GetOptionBoolean("RegenerateAll", Nothing, True) AndAlso Not MainForm.Instance Is Nothing AndAlso Not MainForm.Instance.CurrentDesignAndPreviewPage Is Nothing Then
                    DesignAndPreviewPage.IsDirty = True
                    If Not isNewApp = True Then
                        ' if regenerating the files refresh the tree so that the current selected file property is changed
                        MainForm.Instance.CurrentDesignAndPreviewPage.RefreshTree(False, False)
                    End If
                End If
            End If
        End Sub

        ''' <summary>
        ''' Same flow as the other overload, except that the dialog is built from selectedTex and
        ''' currentTheme instead of the tools-menu and new-application flags.
        ''' </summary>
        Friend Shared Sub ApplicationOptions(ByVal selectedTex As String, ByVal currentTheme As String, Optional ByVal isNewApp As Boolean = False, Optional ByRef aiSettings As AppInfoSettings = Nothing)
            'Need to save the current selected file node before moving to next step
            If Not FileMenuHandler.Save Then Return

            Dim options As New AppWizardOptionsDialog(selectedTex, isNewApp, aiSettings, currentTheme)
            options.ShowDialog()

            If options.DialogResult = DialogResult.OK OrElse options.dlgResult = DialogResult.OK Then
                If isNewApp AndAlso Not aiSettings Is Nothing Then
                    aiSettings = AppWizardOptionsDialog.aiSettings
                End If
                If AppInfoSettings.Current.GetOptionBoolean("RegenerateAll", Nothing, True) AndAlso Not MainForm.Instance Is Nothing AndAlso Not MainForm.Instance.CurrentDesignAndPreviewPage Is Nothing Then
                    DesignAndPreviewPage.IsDirty = True
                    If Not isNewApp = True Then
                        ' if regenerating the files refresh the tree so that the current selected file property is changed
                        MainForm.Instance.CurrentDesignAndPreviewPage.RefreshTree(False, False)
                    End If
                End If
            End If
        End Sub


#End Region

        Friend Delegate Sub AsyncDelegate()
    End Class

End Namespace
