' Shows the progress of a stored-procedure regeneration, compile or build that runs on a worker
' thread started through BuildMenuHandler, and lets the user cancel it. A constructor,
' StartCompile or StartBuild records the job in private fields, and StartJob then launches the
' worker. The worker is given delegates back to OnStatusMessage, IncrementCounter and, for builds,
' EnableCancelButton, and each of these marshals onto the UI thread to collect errors and warnings
' and update the per-kind counters. A 250 ms timer polls BuildMenuHandler.CancelableThread, and
' once that is Nothing, JobDone settles the outcome and may close the dialog. WndProc refuses
' system-menu closing until _allowClose is set.
Namespace Designer

    Partial Class BuildStatusDialog

        ''' <summary>
        ''' Win32 WM_SYSCOMMAND (0x0112) and SC_CLOSE (0xF060), which WndProc uses to recognise a
        ''' close request from the title bar, system menu or Alt+F4.
        ''' </summary>
        Friend Const WM_SYSCOMMAND As Integer = 274
        Friend Const SC_CLOSE As Integer = 61536

        ''' <summary>
        ''' Set by the Cancel button and read by JobDone, so a cancelled run never counts as
        ''' succeeded, even with no errors.
        ''' </summary>
        Friend _isCancelled As Boolean
        Friend _hasErrors As Boolean
        Friend _hasWarnings As Boolean
        Friend _buildSucceeded As Boolean
        Friend _isFirstTimeRun As Boolean
        Friend _errorMessage As String
        Friend _errors As ArrayList
        Friend _warnings As ArrayList
        ''' <summary>
        ''' Copied from cbAutoClose only when the job ends, so ticking the box during the run still
        ''' takes effect.
        ''' </summary>
        Friend _autoClose As Boolean
        Friend _isClosed As Boolean
        ''' <summary>
        ''' False from StartJob until JobDone or CloseDialog, and while false WndProc drops system
        ''' close commands.
        ''' </summary>
        Friend _allowClose As Boolean
        ''' <summary>
        ''' Stored once in the constructor so that BeginInvoke always receives a delegate whose
        ''' signature matches the argument array it is given.
        ''' </summary>
        Friend _showMessageCallback As ShowBuildMessageCallback
        Friend _incrementCountCallback As IncrementCountCallback
        Friend _setEnabledCallback As SetEnabledCallback

        ''' <summary>
        ''' Each value except None indexes both _counts and the label array in IncrementOnUIThread,
        ''' so the order here must match that array.
        ''' </summary>
        Friend Enum Increment As Integer
            HTMLLayout = 0
            CodeFile = 1
            StoreProcedure = 2
            ASPX = 3
            None = 4
        End Enum

        Public Delegate Sub SetControlEnabledCallback(ByVal ctrl As Control, ByVal enabled As Boolean)
        ''' <summary>
        ''' When done is not Nothing it is Set after the message is shown. ShowStatusMessage always
        ''' passes Nothing.
        ''' </summary>
        Public Delegate Sub ShowBuildMessageCallback(ByVal e As StatusMessageEventArgs, ByRef done As System.Threading.AutoResetEvent)
        Public Delegate Sub IncrementCountCallback(ByVal increment As Increment)
        Public Delegate Sub SetEnabledCallback(ByVal enabled As Boolean)

        Public Delegate Sub IncrementCounterDelegate(ByVal kind As Increment)
        Public Delegate Sub EnableCancelButtonDelegate(ByVal enabled As Boolean)

        Private Enum Job
            RegenerateStoredProcedures
            Compile
            Build
        End Enum

        Private _job As Job
        Private _closeBuildDialog As Boolean
        Private _buildAll As Boolean
        Private _generateDeploymentInstaller As Boolean
        Private _runAfterBuild As Boolean
        Private _startPageUrl As String
        Private _usePreCompilation As Boolean
        Private _buildCurrentPage As Boolean
        ''' <summary>
        ''' Handed unchanged to the BuildMenuHandler start method of every job.
        ''' </summary>
        Private _wait As System.Threading.AutoResetEvent
        ''' <summary>
        ''' Four elements, indexes 0 to 3, for HTMLLayout to ASPX. Increment.None (4) would be out
        ''' of range, so it is filtered out before indexing.
        ''' </summary>
        Private _counts(3) As Integer
        Private _running As Boolean
        ''' <summary>
        ''' A Windows Forms timer ticks on the UI thread, so its handler may touch controls
        ''' directly.
        ''' </summary>
        Private WithEvents _doneTimer As New System.Windows.Forms.Timer()

        ''' <summary>Regenerates the stored procedures, whether or not the dialog is then shown.</summary>
        Friend Sub New(ByVal wait As System.Threading.AutoResetEvent)
            ' The parameterless constructor creates the window handle first, which StartJob's
            ' InvokeRequired and Invoke need.
            Me.New()
            _job = Job.RegenerateStoredProcedures
            _wait = wait
            StartJob()
        End Sub

        ''' <summary>Compiles the application, whether or not the dialog is then shown.</summary>
        Friend Sub New(ByVal closeBuildDialog As Boolean, ByVal runAfterBuild As Boolean, ByVal wait As System.Threading.AutoResetEvent)
            Me.New()
            StartCompile(closeBuildDialog, runAfterBuild, wait)
        End Sub

        ''' <summary>Builds the application, whether or not the dialog is then shown.</summary>
        Friend Sub New(ByVal closeBuildDialog As Boolean, ByVal buildAll As Boolean, ByVal generateDeploymentInstaller As Boolean, ByVal runAfterBuild As Boolean, ByVal startPageUrl As String, ByVal usePreCompilation As Boolean, ByVal wait As System.Threading.AutoResetEvent, ByVal buildCurrentPage As Boolean)
            Me.New()
            StartBuild(closeBuildDialog, buildAll, generateDeploymentInstaller, runAfterBuild, startPageUrl, usePreCompilation, wait, buildCurrentPage)
        End Sub

        ''' <summary>With no job: the Application Wizard's status window, which its build then reuses.</summary>
        Friend Sub New()
            InitializeComponent()
            _errors = New ArrayList
            _warnings = New ArrayList
            _showMessageCallback = AddressOf ShowMessageOnUIThread
            _incrementCountCallback = AddressOf IncrementOnUIThread
            _setEnabledCallback = AddressOf EnableCancelOnUIThread
            ' The end of the worker is noticed at most about a quarter second after
            ' CancelableThread becomes Nothing.
            _doneTimer.Interval = 250
            ' The worker reports through BeginInvoke, which needs the window handle before the
            ' dialog is shown (or when it never is).
            CreateHandle()
        End Sub

        Friend ReadOnly Property BuildAll() As Boolean
            Get
                Return _buildAll
            End Get
        End Property

        ''' <summary>
        ''' Fields used only by builds keep whatever value an earlier job left, and the Compile
        ''' branch of StartJob never reads them.
        ''' </summary>
        Private Sub SetCompile(ByVal closeBuildDialog As Boolean, ByVal runAfterBuild As Boolean, ByVal wait As System.Threading.AutoResetEvent)
            _job = Job.Compile
            _closeBuildDialog = closeBuildDialog
            _runAfterBuild = runAfterBuild
            _wait = wait
        End Sub

        Private Sub SetBuild(ByVal closeBuildDialog As Boolean, ByVal buildAll As Boolean, ByVal generateDeploymentInstaller As Boolean, ByVal runAfterBuild As Boolean, ByVal startPageUrl As String, ByVal usePreCompilation As Boolean, ByVal wait As System.Threading.AutoResetEvent, ByVal buildCurrentPage As Boolean)
            _job = Job.Build
            _closeBuildDialog = closeBuildDialog
            _buildAll = buildAll
            _generateDeploymentInstaller = generateDeploymentInstaller
            _runAfterBuild = runAfterBuild
            _startPageUrl = startPageUrl
            _usePreCompilation = usePreCompilation
            _wait = wait
            _buildCurrentPage = buildCurrentPage
        End Sub

        ''' <summary>Compiles in this dialog (also one already open for an earlier step).</summary>
        Friend Sub StartCompile(ByVal closeBuildDialog As Boolean, ByVal runAfterBuild As Boolean, ByVal wait As System.Threading.AutoResetEvent)
            SetCompile(closeBuildDialog, runAfterBuild, wait)
            StartJob()
        End Sub

        ''' <summary>Builds in this dialog (also one already open for an earlier step).</summary>
        Friend Sub StartBuild(ByVal closeBuildDialog As Boolean, ByVal buildAll As Boolean, ByVal generateDeploymentInstaller As Boolean, ByVal runAfterBuild As Boolean, ByVal startPageUrl As String, ByVal usePreCompilation As Boolean, ByVal wait As System.Threading.AutoResetEvent, ByVal buildCurrentPage As Boolean)
            SetBuild(closeBuildDialog, buildAll, generateDeploymentInstaller, runAfterBuild, startPageUrl, usePreCompilation, wait, buildCurrentPage)
            StartJob()
        End Sub

        ''' <summary>Starts the worker of the job; the timer notices when the worker has ended.</summary>
        Private Sub StartJob()
            ' StartCompile or StartBuild may be called from another thread on an open dialog.
            ' Invoke runs StartJob on the UI thread and waits, so the worker has been started by
            ' the time the caller continues.
            If InvokeRequired Then
                Invoke(New MethodInvoker(AddressOf StartJob))
                Return
            End If
            ' Reset for every job, so a reused dialog starts like a fresh one, with Cancel enabled
            ' and Close disabled.
            _running = True
            _allowClose = False
            _isCancelled = False
            btnCancel.Enabled = True
            btnClose.Enabled = False
            ' These delegates are called on the worker thread, and their targets marshal back to
            ' the UI thread themselves.
            Dim messageDelegate As New StatusMessageEventHandler(AddressOf OnStatusMessage)
            Dim incrementDelegate As New IncrementCounterDelegate(AddressOf IncrementCounter)
            Select Case _job
                Case Job.RegenerateStoredProcedures
                    lblProgressMessage.Text = "Regenerating stored procedures..."
                    GalvaVik.DesignerUI.BuildMenuHandler.StartStoredProcedureRegenerationThread(_wait, messageDelegate, incrementDelegate)
                Case Job.Compile
                    lblProgressMessage.Text = "Compiling the application..."
                    GalvaVik.DesignerUI.BuildMenuHandler.StartCompileThread(_wait, _runAfterBuild, messageDelegate, incrementDelegate)
                Case Job.Build
                    lblProgressMessage.Text = "Building the application..."
                    ' Only the build job receives EnableCancelButton, letting the worker switch
                    ' Cancel off and on during its steps.
                    GalvaVik.DesignerUI.BuildMenuHandler.StartBuildThread(_wait, _buildAll, _generateDeploymentInstaller, _runAfterBuild, _startPageUrl, _usePreCompilation, messageDelegate, incrementDelegate, AddressOf EnableCancelButton, _buildCurrentPage)
            End Select
            _doneTimer.Start()
        End Sub

        Private Sub _doneTimer_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles _doneTimer.Tick
            ' A non-Nothing CancelableThread means the worker is still running, so the check is
            ' repeated on the next tick.
            If Not GalvaVik.DesignerUI.BuildMenuHandler.CancelableThread Is Nothing Then
                Return
            End If
            ' Stopped before posting, so JobDone is queued only once.
            _doneTimer.Stop()
            ' The worker's last messages were posted before it ended (Mono may tick the timer first).
            BeginInvoke(New MethodInvoker(AddressOf JobDone))
        End Sub

        ''' <summary>
        ''' The worker has ended: success is a run that was not cancelled and reported no error.
        ''' A successful run closes the dialog when asked to; otherwise it stays open with its messages.
        ''' </summary>
        Private Sub JobDone()
            ' Example: not cancelled, with 0 errors and 2 warnings, gives _buildSucceeded True,
            ' "Finished." and "0 error(s), 2 warning(s).", but the dialog stays open because
            ' warnings block the auto-close below.
            _running = False
            _allowClose = True
            _hasErrors = _errors.Count > 0
            _hasWarnings = _warnings.Count > 0
            _buildSucceeded = Not _isCancelled AndAlso Not _hasErrors
            btnCancel.Enabled = False
            btnClose.Enabled = True
            If _isCancelled Then
                lblProgressMessage.Text = "Canceled."
            ElseIf _buildSucceeded Then
                lblProgressMessage.Text = "Finished."
            Else
                lblProgressMessage.Text = "Finished with errors."
            End If
            ' The errors panel and its button appear only when at least one error or warning was
            ' collected.
            If _hasErrors OrElse _hasWarnings Then
                _errorMessage = CStr(_errors.Count) & " error(s), " & CStr(_warnings.Count) & " warning(s)."
                lblErrorMessage.Text = _errorMessage
                gbxErrorsOrWarnings.Visible = True
                btnErrorsOrWarnings.Enabled = True
            End If
            _autoClose = cbAutoClose.Checked
            ' Closes only when the run succeeded, closing was requested or the box is ticked, and
            ' there are no warnings to read.
            If _buildSucceeded AndAlso (_closeBuildDialog OrElse _autoClose) AndAlso Not _hasWarnings Then
                CloseDialog()
            End If
        End Sub

        Private Sub OnStatusMessage(ByVal sender As Object, ByVal e As StatusMessageEventArgs)
            ShowStatusMessage(e)
        End Sub

        ''' <summary>Shows a worker's message; errors and warnings are kept for the errors button.</summary>
        Friend Sub ShowStatusMessage(ByVal e As StatusMessageEventArgs)
            ' Nothing messages are ignored, because ShowMessageOnUIThread would fail on e.Level.
            If e Is Nothing Then
                Return
            End If
            If InvokeRequired Then
                ' BeginInvoke posts and returns at once, so the worker never waits for the UI, and
                ' the posted messages are handled in the order they were sent.
                BeginInvoke(_showMessageCallback, New Object() {e, Nothing})
            Else
                ShowMessageOnUIThread(e, Nothing)
            End If
        End Sub

        Private Sub ShowMessageOnUIThread(ByVal e As StatusMessageEventArgs, ByRef done As System.Threading.AutoResetEvent)
            ' InternalError messages are kept as errors and Warning messages as warnings. Every
            ' message, whatever its level, becomes the progress text.
            Select Case e.Level
                Case StatusMessage.MessageLevel.InternalError
                    _errors.Add(e.Message)
                Case StatusMessage.MessageLevel.Warning
                    _warnings.Add(e.Message)
            End Select
            lblProgressMessage.Text = e.Message
            If Not done Is Nothing Then
                done.Set()
            End If
        End Sub

        Friend Sub IncrementCounter(ByVal kind As Increment)
            If InvokeRequired Then
                BeginInvoke(_incrementCountCallback, New Object() {kind})
            Else
                IncrementOnUIThread(kind)
            End If
        End Sub

        Private Sub IncrementOnUIThread(ByVal kind As Increment)
            If kind = Increment.None Then
                Return
            End If
            ' The array order must follow the Increment values, for example CodeFile = 1 maps to
            ' lbCodeFileCount.
            Dim counts() As Label = {lbHTMLCount, lbCodeFileCount, lbStoreProcedureCount, lbASPXCount}
            ' Example: a third CodeFile report makes _counts(1) equal 3 and sets lbCodeFileCount
            ' to "3".
            _counts(kind) += 1
            counts(kind).Text = CStr(_counts(kind))
        End Sub

        Friend Sub EnableCancelButton(ByVal enabled As Boolean)
            If InvokeRequired Then
                BeginInvoke(_setEnabledCallback, New Object() {enabled})
            Else
                EnableCancelOnUIThread(enabled)
            End If
        End Sub

        Private Sub EnableCancelOnUIThread(ByVal enabled As Boolean)
            ' A request to enable Cancel is ignored once JobDone has cleared _running, so a late
            ' post cannot re-enable Cancel on a finished job.
            btnCancel.Enabled = enabled AndAlso _running
        End Sub

        Private Sub btnCancel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnCancel.Click
            ' Only the flag and the display change here. The worker stops in its own time, and the
            ' timer's JobDone later reports "Canceled."
            _isCancelled = True
            btnCancel.Enabled = False
            lblProgressMessage.Text = "Canceling..."
            GalvaVik.DesignerUI.BuildMenuHandler.CancelBuild(False)
        End Sub

        Private Sub btnClose_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnClose.Click
            CloseDialog()
        End Sub

        ''' <summary>
        ''' Errors are listed before warnings, and the icon is the error icon whenever at least one
        ''' error was collected.
        ''' </summary>
        Private Sub btnErrorsOrWarnings_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnErrorsOrWarnings.Click
            Dim text As New System.Text.StringBuilder()
            For Each msg As String In _errors
                text.AppendLine(msg)
            Next
            For Each msg As String In _warnings
                text.AppendLine(msg)
            Next
            MessageBox.Show(Me, text.ToString(), "Errors and warnings", MessageBoxButtons.OK, If(_hasErrors, MessageBoxIcon.Error, MessageBoxIcon.Warning))
        End Sub

        Private Sub CloseDialog()
            ' Close sends WM_CLOSE, not WM_SYSCOMMAND, so WndProc does not block it. Setting
            ' _allowClose also lets a later system close through.
            _allowClose = True
            _isClosed = True
            Close()
        End Sub

        ''' <summary>The system menu, title-bar button and Alt+F4 cannot close the dialog while its worker runs.</summary>
        Protected Overrides Sub WndProc(ByRef m As Message)
            ' The low four bits of a system command's wParam are used by Windows itself, so they
            ' are masked off before comparing with SC_CLOSE.
            If m.Msg = WM_SYSCOMMAND AndAlso (m.WParam.ToInt32() And &HFFF0) = SC_CLOSE AndAlso Not _allowClose Then
                Return
            End If
            MyBase.WndProc(m)
        End Sub

    End Class

End Namespace
