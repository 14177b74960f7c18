' Drives the design page's block editor and its live web preview, and reacts to application
' builds. RefreshBlockEditor reloads designer state when the layout XML changed on disk. Otherwise
' it loads the layout for a position or the selected tree node into the block editor.
' RefreshPreview picks the development server or IIS, works out the page URL and may ask about
' security, then either asks for a build or navigates the browser. While a build dialog or build
' is running, the request is parked in _previewIsPending and _forceReinitialize, which
' BuildDialogClosed and BuildCompleted pick up. _inRefreshBlockEditor and _inRefreshPreview turn
' away re-entrant calls.
Imports System.Runtime.InteropServices.ComTypes
Imports BCS = BaseClasses.Configuration
Imports BaseClasses.Configuration
Imports BaseClasses.Web.UI.WebControls
Imports BaseClasses.Data
Imports BaseClasses.Utils
Imports System.Threading
Imports GalvaVik.Licensing
Imports GalvaVik.Designer
Imports GalvaVik.Designer.SchemaManagement.Common
Imports GalvaVik.DesignerUI.PageBuilder
Imports System.Windows.Forms.Form


Namespace DesignerUI
Partial Class DesignAndPreviewPage
    Inherits UserControl
#Region "blockeditor refresh"

    ''' <summary>
    ''' Loads a layout into the block editor, or only refreshes it when initialize is False. A
    ''' position with a non-empty LayoutName picks its layout by tree node name; otherwise the
    ''' selected tree node supplies the layout. forceInit is passed straight to the block editor.
    ''' </summary>
    Private Sub RefreshBlockEditor(ByVal initialize As Boolean, _
                                   ByVal position As GalvaVik.Designer.CustomDataGrid.Position, _
                                   Optional ByVal e As Crownwood.DotNetMagic.Controls.NodeEventArgs = Nothing, _
                                   Optional ByVal forceInit As Boolean = False)
        ' Re-entrancy guard; every exit below clears the flag again, either explicitly or in a
        ' Finally block.
        If _inRefreshBlockEditor Then
            Return
        End If
        ' Clears the flag that RefreshPreview checks before building or compiling, so after a
        ' block editor refresh the next preview may build again.
        BuildFailedSkipLivePreview = False
        _inRefreshBlockEditor = True

        ' The layout XML changed outside the designer: reload state, record an undo entry and
        ' rebuild the tree instead of refreshing the editor directly. If this throws, the Catch
        ' swallows it and execution falls through to the normal refresh below.
        If Main.MainForm.Instance IsNot Nothing AndAlso _
           Main.MainForm.Instance.CurrentStateManager IsNot Nothing AndAlso Main.MainForm.Instance.CurrentStateManager.CheckIfXMLChanged() Then
            Try
                Main.MainForm.Instance.CurrentStateManager.RetrieveStateFromFiles(True, True)

                ' The undo entry needs a layout name, so a position without one gets the selected
                ' node's layout name; with no position at all, the editor's current grid position
                ' is used.
                If (Not position Is Nothing) Then
                    If (position.LayoutName = "") Then
                        position.LayoutName = GetDataLayoutFromNode(GetSelectedTreeNode).Name
                    End If
                Else
                    position = blockEditor.DataGridEditor1.Position
                    position.LayoutName = GetDataLayoutFromNode(GetSelectedTreeNode).Name
                End If

                Main.MainForm.Instance.CurrentStateManager.UpdateUndoBuffer("External layout file change", position, True, False, False)

                ' Cleared before RefreshTree so that the guard at the top does not turn away a
                ' block editor refresh requested during the tree rebuild.
                _inRefreshBlockEditor = False
                IsDirty = True
                RefreshTree(False, True)
                Return
            Catch ex As System.Exception
            Finally
                _inRefreshBlockEditor = False
            End Try
        End If
        Try
            Dim node As TreeNode = GetSelectedTreeNode()

            ' With no selected node, no tag or no layout behind it, the title is reset and the
            ' blank page is shown instead of the editor.
            If (node Is Nothing OrElse node.Tag Is Nothing OrElse GetDataLayoutFromNode(node) Is Nothing) Then
                SetQuickLayoutName()
                ApplyBlankPage()
                _inRefreshBlockEditor = False
                Return
            End If

            UpdateShowHideContent()
            BlankPanel.Visible = False
            SetQuickLayoutName(GetDataLayoutFromNode(node))
            ShowTopPanel()

            ' A named position wins over the selection: a position whose LayoutName names another
            ' node loads that node's layout, even though a different node is selected.
            If (Not position Is Nothing AndAlso position.LayoutName <> "") Then
                If (initialize) Then
                    blockEditor.InitializaBloCkEditor(GetDataLayoutFromNode(GetTreeNode(position.LayoutName)), position, Nothing, forceInit)
                Else
                    blockEditor.RefreshBlockEditor(GetDataLayoutFromNode(GetTreeNode(position.LayoutName)), position, forceInit)
                End If
            Else
                If (initialize) Then
                    blockEditor.InitializaBloCkEditor(GetDataLayoutFromNode(node), position, Nothing, forceInit)
                Else
                    blockEditor.RefreshBlockEditor(GetDataLayoutFromNode(node), position, forceInit)
                End If
            End If

        Catch ex As System.Exception
        Finally
            ' Focus goes back to the grid even when loading threw, because the Catch above
            ' swallows all exceptions.
            If Not blockEditor.DataGridEditor1 Is Nothing Then
                blockEditor.DataGridEditor1.Focus()
            End If
            _inRefreshBlockEditor = False
        End Try
    End Sub

    ''' <summary>
    ''' Builds the title from a base text plus the file name when it has one. A pro forma page whose
    ''' DisplayFileName is "Orders.aspx" gets "Page Layout (Pro forma) - Orders.aspx"; with an empty
    ''' name only the base text is shown.
    ''' </summary>
    Friend Sub SetQuickLayoutName(Optional ByVal dL As GalvaVik.Designer.DataLayout = Nothing)
        If IsCurrentPageProforma Then
            PreviewTitleBar.Text = "Page Layout (Pro forma)"
        Else
            PreviewTitleBar.Text = "Page Layout"
        End If
        Dim fName As String = DisplayFileName

        If DisplayFileName <> "" Then
            PreviewTitleBar.Text &= " - " & DisplayFileName
        End If

        ' The title bar is re-added if something removed it from the preview panel, so it is never
        ' left out after a panel swap.
        If Not PreviewPanel.Controls.Contains(PreviewTitleBar) Then
            PreviewPanel.Controls.Add(PreviewTitleBar)
        End If
    End Sub
    ''' <summary>
    ''' Pending grid edits are committed first so that Save writes them; the result is whatever Save
    ''' reports.
    ''' </summary>
    Friend Function SaveCurrentBlockEditor() As Boolean

        blockEditor.CommitChanges()
        If blockEditor.Save Then
            Return True
        End If

        Return False
    End Function
    ''' <summary>
    ''' Adds the block edit panel only once, 33 pixels from the top and as wide as the preview
    ''' panel. Pro forma pages lose 22 pixels of height: a 600 pixel panel gives 578, otherwise 600.
    ''' </summary>
    Friend Sub AddBlockEditControl()
        If Not PreviewPanel.Controls.Contains(BlockEditPanel) Then
            Dim blockEditHeight As Integer = 0

            If IsCurrentPageProforma Then
                blockEditHeight = 22
            End If

            BlockEditPanel.Location = New System.Drawing.Point(0, 33)
            BlockEditPanel.Size = New System.Drawing.Size(PreviewPanel.Width, PreviewPanel.Height - blockEditHeight)
            PreviewPanel.Controls.Add(BlockEditPanel)
            ' Runs the preview panel's resize handler by hand so the freshly added panel is laid
            ' out at once, without waiting for a real resize.
            PreviewPanel_Resize(PreviewPanel, New System.EventArgs)
        End If
    End Sub
    Friend Sub RemoveBlockEditControl()
        If PreviewPanel.Controls.Contains(BlockEditPanel) Then
            PreviewPanel.Controls.Remove(BlockEditPanel)
        End If
        ' Docking controls are updated even when the panel was not present.
        UpdateDockingControls(False)
    End Sub
#End Region
#Region "Preview Screen"

    ''' <summary>
    ''' Shows the current page in the browser, or only refreshes the block editor when live preview
    ''' is off. forceReinitialize asks for a new browser, noBuild stops any build or compile from
    ''' starting here, urlToNavigate overrides the computed URL, and separateThread runs navigation
    ''' on browserThread.
    ''' </summary>
    Private Sub RefreshPreview(Optional ByVal forceReinitialize As Boolean = False, Optional ByVal noBuild As Boolean = False, Optional ByVal urlToNavigate As String = "", Optional ByVal separateThread As Boolean = False)
        ' weird things happen on re-entrancy, especially when the Build dialog comes up.
        If (_inRefreshPreview) Then
            Return
        End If
        Dim performBuild As Boolean = False
        If (Not ShowLivePreview) Then
            ' The flag is held during the editor refresh so that a preview request triggered from
            ' inside it returns at the guard.
            _inRefreshPreview = True
            RefreshBlockEditor(False, Nothing)
            _inRefreshPreview = False
            Return
        End If

        ' check for framework
        If Not CommonUtils.IsFrameworkInstalled(AppInfoSettings.Current.GetFrameworkFromString) Then
            Return
        End If

        Try
            _inRefreshPreview = True
            AddWebBrowserControl()
            ' Initialize the url in case user did not press enter or tab or moved control after changing URL.

            Dim AdjustedURL As String = urlToNavigate

            Dim isWebServerRunning, noChangeToWebserver As Boolean
            noChangeToWebserver = False
            ' Three cases: the development server is used but not running, so it is started; IIS
            ' is used, so the virtual directory and ASP.NET setup are checked; otherwise only the
            ' URL is filled in. In each case a user control page has ".aspx" replaced by ".ascx"
            ' in its URL.
            If (ShowLivePreview Or forceReinitialize) AndAlso Not WebServerUtils.UseIIS AndAlso Not WebServerUtils.IsWebserverRunning() Then
                isWebServerRunning = StartWebServerThread()

                If AdjustedURL.Trim = "" Then
                    AdjustedURL = ApplicationFunctions.GetPageUrl(DisplayFileURL, True)
                    If isAscxPage() Then
                        AdjustedURL = AdjustedURL.Replace(".aspx", ".ascx")
                    End If
                End If

                ' The server could not start: the user may switch to IIS through the menu, or live
                ' preview is reported as disabled and the page returns to edit state.
                If Not (isWebServerRunning) Then

                    txtURL.Text = AdjustedURL

                    If MessageBox.Show("Development Server is not available. Run Live Preview with IIS?", "WebServer status", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
                        CType(Main.MainForm.Instance.miBuild_RunUsingIIS, MenuItem).PerformClick()
                    Else
                        StatusMessage.Show(StatusMessage.MessageLevel.Information, "Live Preview is disabled.", StatusMessage.MessagePriority.Normal, False)
                        If ShowLivePreview Then
                            SetEditState()
                            Main.MainForm.Instance.CurrentStateManager.CheckForOutOfDesignerChanges()
                        End If
                    End If
                End If
            ElseIf (ShowLivePreview Or forceReinitialize) AndAlso WebServerUtils.UseIIS Then

                ' Exit Sub still passes through Finally, so _inRefreshPreview is cleared and a
                ' pending compile may still start there.
                If (Not WebServerUtils.VirtualDirectoryExists() AndAlso Not WebServerUtils.CreateVirtualDirectory()) Then
                    Main.MainForm.Instance.ChangingAppExplorerNode = False
                    Exit Sub
                End If

                If (Not BuildMenuHandler.CheckAspNetConfiguration()) Then
                    Main.MainForm.Instance.ChangingAppExplorerNode = False
                    ' The URL is still written to txtURL below, but navigation stops before the
                    ' browser is touched.
                    noChangeToWebserver = True
                End If

                If AdjustedURL.Trim = "" Then
                    AdjustedURL = ApplicationFunctions.GetPageUrl(DisplayFileURL, True)
                    If isAscxPage() Then
                        AdjustedURL = AdjustedURL.Replace(".aspx", ".ascx")
                    End If
                End If
            ElseIf AdjustedURL.Trim = "" Then
                AdjustedURL = ApplicationFunctions.GetPageUrl(DisplayFileURL, True)
                If isAscxPage() Then
                    AdjustedURL = AdjustedURL.Replace(".aspx", ".ascx")
                End If
            End If

            ' One-shot suppression, matched case-insensitively on the URL's end: with the value
            ' "Orders.aspx" and a URL ending in ".../App/Orders.aspx", the preview is skipped
            ' once. The value is cleared whether or not it matched.
            If (_doNotRefreshPreviewForUrl.Trim <> "") Then
                If (StringUtils.InvariantUCase(AdjustedURL).EndsWith(StringUtils.InvariantUCase(_doNotRefreshPreviewForUrl))) Then
                    _doNotRefreshPreviewForUrl = ""
                    'Update Undo so that build/start does not null this state
                    Main.MainForm.Instance.CurrentStateManager.UpdateUndoBuffer("Initial page", Nothing, False, False, False)
                    Main.MainForm.Instance.ChangingAppExplorerNode = False
                    Exit Sub
                End If
            End If
            _doNotRefreshPreviewForUrl = ""

            ' A True result means the web config was rewritten, so the preview restarts with a new
            ' browser. The flag is cleared first so the recursive call gets past the guard; on
            ' that call HandleSecurity finds the setting already written and returns False.
            If HandleSecurity() Then
                _inRefreshPreview = False
                RefreshPreview(True, False, "", False)
                Exit Sub
            End If

            ' A VB Static local keeps its value between calls on this instance, so the geolocation
            ' notice appears at most once. The flag is set only when the notice is actually shown.
            Static _checkAlert As Boolean = False

            If Not _checkAlert Then
                Dim geoLocationCheckStr As String = Designer.AppInfoSettings.Current.GetOptionString("BrowserLocation", "GeneralAppOptions/Geolocation", "", Designer.Cdf.Constants.DeviceSizeEnum.Large)
                If (geoLocationCheckStr.ToLowerInvariant() = "true") Then
                    _checkAlert = True
                    MessageBox.Show("Geolocation related functionalities are not available on Live Preview.  To test on a browser, please click the 'Run application' button and set Internet Explorer to 'Always Allow' location access for your application.", "Live Preview Browser Location", MessageBoxButtons.OK, MessageBoxIcon.Information)
                End If
            End If

            _previewIsPending = False

            ' Last fallback for an empty URL, so txtURL and _URL are never left blank.
            If AdjustedURL Is Nothing OrElse AdjustedURL.Trim = "" Then
                AdjustedURL = ApplicationFunctions.GetPageUrl(DisplayFileURL, True)
                If isAscxPage() Then
                    AdjustedURL = AdjustedURL.Replace(".aspx", ".ascx")
                End If
            End If

            ' Initialize the url in case user did not press enter or tab or moved control after changing URL.
            txtURL.Text = AdjustedURL

            If noChangeToWebserver Then
                Return
            End If

            ' AddQueryStringToURL returns the URL unchanged; it is called here for its side effect
            ' on the parameter fields.
            _URL = AddQueryStringToURL(AdjustedURL)
            ' Navigation is deferred while the build dialog is open or a build runs. The request
            ' and its forceReinitialize value are stored for BuildDialogClosed or BuildCompleted.
            If BuildProgressEventHandler.BuildDialogIsOpen Then
                _previewIsPending = True
                _forceReinitialize = forceReinitialize
                Return
            ElseIf BuildProgressEventHandler.BuildInProgress Then
                _previewIsPending = True
                _forceReinitialize = forceReinitialize
                Return
            End If
            Dim createNewBrowser As Boolean = False
            ' _forceReinitialize and _forceBrowserFullRefresh carry a new-browser request left
            ' over from an earlier deferred or post-build call.
            If forceReinitialize Or _forceReinitialize Or _forceBrowserFullRefresh Then
                createNewBrowser = True
            End If
            ' if a security change was made in ASP folder, rebuild whole APp
            Dim securityChangeInASPFolder As Boolean = False
            ' External XML changes are handled as in RefreshBlockEditor, and they also force a
            ' build and a later block editor refresh.
            If Not Main.MainForm.Instance.CurrentStateManager Is Nothing AndAlso Main.MainForm.Instance.CurrentStateManager.CheckIfXMLChanged() Then
                Main.MainForm.Instance.CurrentStateManager.RetrieveStateFromFiles(True, True)
                ' replace the current state for Undo, as checkifAspx Changed can change the state also
                Main.MainForm.Instance.CurrentStateManager.UpdateUndoBuffer("External layout file change", Nothing, True, False, False)
                RefreshTree(False, True)
                securityChangeInASPFolder = True
                BlockEditor.ForceBlockEditorRefresh = True
            End If
            ' A build is needed when the page is dirty, changed on disk or not yet built. The tree
            ' is refreshed afterwards only for unbuilt pages or full builds. Exit Sub leaves the
            ' build itself to the Finally block.
            If Not noBuild AndAlso (securityChangeInASPFolder Or IsDirty Or Not PageUtils.IsPageBuilt(LayoutFileURL)) Then
                If Not PageUtils.IsPageBuilt(LayoutFileURL) OrElse BuildAll Then
                    needTreeRefresh = True
                Else
                    needTreeRefresh = False
                End If
                _forceReinitialize = True
                performBuild = True
                Exit Sub
            End If
            ProgressBarPopulator(createNewBrowser, False, 0.0)

            ' A new browser, or a URL ending in ASCX, needs full initialisation; otherwise the
            ' existing browser only navigates. Neither starts while browserThread is still alive.
            If createNewBrowser Or StringUtils.InvariantUCase(_URL).EndsWith("ASCX") Then
                If browserThread Is Nothing OrElse Not browserThread.IsAlive Then
                    Try
                        If separateThread Then

                            browserThread = New Thread(AddressOf NavigateAndInitinThread)
                            browserThread.Start()
                        Else
                            NavigateAndInitinThread()
                        End If
                    Catch ex As System.Exception
                        'if filesystemwatcher is disabled, a  separate thread cannot start the web server
                        'as it is killed at the end of the browserthread.
                        NavigateAndInitinThread()
                    End Try
                End If
            ElseIf (browserThread Is Nothing OrElse Not browserThread.IsAlive) Then
                NavigateinThread()
            End If
            ' Dirty is cleared only once navigation has been started.
            IsDirty = False
        Catch ex As System.Exception
            ' Both the exception message and the inner one are logged and shown; nothing appears
            ' when both are blank.
            Dim ErrorMessageToShow As String = ""
            If Not IsNothing(ex.Message) Then
                ErrorMessageToShow &= " " + ex.Message
            End If
            If Not IsNothing(ex.InnerException) Then
                ErrorMessageToShow &= vbCrLf & vbCrLf & ex.InnerException.Message
            End If
            If ErrorMessageToShow.Trim <> "" Then
                Logging.Tracking.SaveTrack("LivePreview", Logging.TrackItem.UserAction.Error, ErrorMessageToShow)
                MessageBox.Show(ErrorMessageToShow, "Live Preview failed to run", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
        Finally
            ' Builds start here, after the guard flag is released. A full build runs if requested
            ' above; otherwise a compile runs, but not for Client projects and not when noBuild is
            ' set. A failed earlier build skips both once, and both flags are reset on the way
            ' out.
            _inRefreshPreview = False
            If performBuild Then
                performBuild = False
                If Not BuildFailedSkipLivePreview Then
                    BuildMenuHandler.BuildApplication(False, BuildAll, False, False, Nothing, Designer.DesignerSettings.Current.UsePreCompilation, Nothing, Nothing, Nothing, False, CType(Main.MainForm.Instance.miView_BuildDialog, MenuItem).Checked, False)
                End If
            ElseIf Not noBuild AndAlso CompileRequired AndAlso AppInfoSettings.Current.GetAppType <> SharedUtils.ApplicationProjectType.Client Then
                If Not BuildFailedSkipLivePreview Then
                    BuildMenuHandler.CompileApplication(False, False, Nothing, Nothing, False, CType(Main.MainForm.Instance.miView_BuildDialog, MenuItem).Checked)
                End If
            End If
            CompileRequired = False
            BuildFailedSkipLivePreview = False
        End Try
    End Sub

#End Region

#Region "Preview Page Construction"

    ''' <summary>
    ''' Returns the URL unchanged and only sets _isParameterRequired and _paremeterTableName. The
    ''' first compositor of Type RECORD whose DataSource is URL decides: the flag is set when its
    ''' table has a linked definition. A non-Nothing textUrl receives a copy of the URL.
    ''' </summary>
    Private Function AddQueryStringToURL(ByVal UrlWOQueryString As String, Optional ByRef textUrl As String = Nothing) As String
        ' No URL, no component definition or no record control means no parameter is needed.
        If UrlWOQueryString Is Nothing OrElse CompDef Is Nothing OrElse Not CompDef.HasRecordControl Then
            _isParameterRequired = False
            _paremeterTableName = ""
            Return UrlWOQueryString
        End If

        Dim HasUrlQueryStringParameter As Boolean = False
        Dim url As String = UrlWOQueryString
        _isParameterRequired = HasUrlQueryStringParameter
        _paremeterTableName = ""

        If (textUrl IsNot Nothing) Then
            textUrl = url
        End If

        Try
            Dim recordControlCAG As Cdf.ComponentAttributeGroup
            Dim tableName As String = ""
            For Each recordControlCAG In CompDef.GetCompositors("")
                ' P001 asks for the table name of the control we are getting the FieldNames from
                If recordControlCAG.IsAttributePresent("Type") AndAlso _
                   recordControlCAG.GetAttribute("Type", Nothing).Equals("RECORD", StringComparison.CurrentCultureIgnoreCase) AndAlso _
                   recordControlCAG.IsPropertyExists("InternalUse:DataSource", True) AndAlso _
                   recordControlCAG.GetPropertyString("InternalUse:DataSource", True, Nothing).Equals("URL", StringComparison.CurrentCultureIgnoreCase) Then
                    tableName = If(recordControlCAG.IsAttributePresent("Table"), recordControlCAG.GetAttribute("Table", Nothing), "")

                    If Not IsNothing(SchemaMgr.GetCurrentlyLinkedTableDefinition(tableName)) Then
                        _isParameterRequired = True
                        _paremeterTableName = tableName
                    End If
                    Exit For
                End If
            Next

        Catch ex As System.Exception
            ' Any failure while reading the compositors leaves the page treated as needing no
            ' parameter.
            _isParameterRequired = False
            _paremeterTableName = ""
        End Try

        Return url
    End Function

    ''' <summary>
    ''' True when the component's own Type is the header, menu or footer constant, or one of the
    ''' literal control types; RefreshPreview then swaps ".aspx" for ".ascx" in the URL.
    ''' </summary>
    Private Function isAscxPage() As Boolean
        Dim result As Boolean = False

        If Not CompDef Is Nothing Then
            If CompDef.GetSelfAttribute("Type", Nothing) = TypeHeader OrElse _
                CompDef.GetSelfAttribute("Type", Nothing) = TypeMenu OrElse _
                CompDef.GetSelfAttribute("Type", Nothing) = TypeFooter OrElse _
                CompDef.GetSelfAttribute("Type", Nothing) = "UserControl" OrElse _
                CompDef.GetSelfAttribute("Type", Nothing) = "Pagination" OrElse _
                CompDef.GetSelfAttribute("Type", Nothing) = "DatePagination" Then
                result = True
            End If
        End If

        Return result

    End Function

    ''' <summary>
    ''' Returns True only when it rewrote the web config, which tells RefreshPreview to restart. The
    ''' user is asked to disable security only when the application uses an authentication type, and
    ''' after that never again.
    ''' </summary>
    Private Function HandleSecurity() As Boolean
        ' don't prompt if security is already disabled or they already said no to disable
        If Not (Main.MainForm.Instance.PromptToDisableSecurity) Then
            Return False
        End If

        Dim WebConfig As New Designer.WebConfigSettings(False)

        If WebConfig Is Nothing Then
            Return False
        End If


        Dim settingObject As AppSettingsItem
        Dim isSecurityEnabled As Boolean = False
        Dim hasChanged As Boolean = False
        settingObject = WebConfig.GetAppSetting(ApplicationSettings.ConfigurationKey.SecurityDisabled)
        ' A missing, empty or unparsable SecurityDisabled value, such as "yes", is written as
        ' "False" and counts as a change.
        If settingObject Is Nothing OrElse settingObject.Value = "" OrElse Not Boolean.TryParse(settingObject.Value, isSecurityEnabled) Then
            WebConfig.SetAppSetting(ApplicationSettings.ConfigurationKey.SecurityDisabled, Boolean.FalseString)
            hasChanged = True
        End If

        ' isSecurityEnabled holds the parsed SecurityDisabled value, so True here means security
        ' is already disabled and nothing is asked.
        If isSecurityEnabled Then
            Return False
        End If

        settingObject = WebConfig.GetAppSetting(ApplicationSettings.ConfigurationKey.AuthenticationType)
        ' With no authentication type, or "None", there is nothing to disable; only a repaired
        ' setting is saved.
        If settingObject Is Nothing OrElse settingObject.Value.Trim = "" OrElse settingObject.Value = "None" Then
            If (hasChanged) Then
                WebConfig.Save(False)
            End If
            Return (hasChanged)
        End If

        Main.MainForm.Instance.PromptToDisableSecurity = False 'regardless of answer, don't ask again
        Dim sbMessage As New System.Text.StringBuilder()

        sbMessage.Append("Do you want to temporarily disable application security " + _
                            "to allow Live Preview to display all pages and controls?  " + _
                            "All security settings will be preserved.")

        If (MessageBox.Show(sbMessage.ToString(), "Temporarily Disable Security", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes) Then
            MessageBox.Show("Use the Application Security Wizard or Enable Application Security in the View menu to enable security.", "Enable Security", MessageBoxButtons.OK, MessageBoxIcon.Information)

            WebConfig.SetAppSetting(ApplicationSettings.ConfigurationKey.SecurityDisabled, Boolean.TrueString)
            hasChanged = True
        End If

        If (hasChanged) Then
            WebConfig.Save(False)
            Main.MainForm.Instance.UpdateSecurityEnabledButton(True)
        End If
        Return (hasChanged)

    End Function

    ''' <summary>
    ''' Resumes a preview deferred during the build dialog, on a separate thread, but only while the
    ''' design and preview tab is selected. The pending flag is dropped either way.
    ''' </summary>
    Friend Sub BuildDialogClosed()
        If (_previewIsPending) Then
            _previewIsPending = False

            If (TabInterface.IsDesignAndPreviewTabSelected(False)) Then
                RefreshPreview(_forceReinitialize, False, "", True)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Remembers the file count and locks design mode controls while a live preview build runs;
    ''' BuildCompleted re-enables them.
    ''' </summary>
    Private Sub BuildStarted()
        ' This is the application file count, determined from the files which would
        ' be copied during the build.
        _filesCount = Designer.SharedUtils.GetApplicationFilesCount()
        If (TabInterface.IsDesignAndPreviewTabSelected(False)) Then
            If Me.ShowLivePreview Then
                CType(Main.MainForm.Instance.miView_DesignMode, MenuItem).Enabled = False
                Main.MainForm.Instance.tbbDesignMode.Enabled = False
                Main.MainForm.Instance.tbbTableAndFields.Enabled = False
            End If
        End If

    End Sub

    ''' <summary>
    ''' Resets build flags, reloads state and records an undo entry at the grid's current position.
    ''' A successful build of only the current page with no recorded change is stored as
    ''' unsuccessful in that entry.
    ''' </summary>
    Friend Sub BuildCompleted(ByVal sender As Object, ByVal args As Main.BuildCompleteEventArgs)
        ' This will make sure we get a chance at a clean compile if we need to compile again.
        BuildAll = False
        ProgressBarKiller(True)
        IsDirty = False
        CompileRequired = False
        BuildFailedSkipLivePreview = False
        Main.MainForm.Instance.CurrentStateManager.RetrieveStateFromFiles(False, Not IsCurrentPageProforma)
        Dim undoPosition As New Designer.CustomDataGrid.Position(blockEditor.DataGridEditor1.CurrentGrid.Position)
        Dim buildWasSuccessful As Boolean = args.BuildWasSuccessful
        If args.BuildCurrentPageOnly And StateManager.ChangeType = StateManager.BuildStatus.None Then
            buildWasSuccessful = False
        End If
        Main.MainForm.Instance.CurrentStateManager.UpdateUndoBuffer("Build Changes", undoPosition, True, buildWasSuccessful, False)

        CType(Main.MainForm.Instance.miView_DesignMode, MenuItem).Enabled = True
        Main.MainForm.Instance.tbbDesignMode.Enabled = True
        Main.MainForm.Instance.tbbTableAndFields.Enabled = True
        _previewIsPending = False

        ' Here BuildWasSuccessful is True, so the preview always gets a new browser. noBuild is
        ' True, so this refresh cannot start another build.
        If args.BuildWasSuccessful AndAlso TabInterface.IsDesignAndPreviewTabSelected(False) AndAlso (ShowLivePreview OrElse _forceReinitialize) Then
            ' if we are in the minimize code area, clicking on the preview button will start a build, with success, so we need to clear this
            RefreshPreview((args.BuildWasSuccessful Or _forceReinitialize), True)
        Else
            ' Outside the preview, a success makes the next preview create a new browser. A
            ' failure with live preview on makes RefreshPreview skip building once, so a failing
            ' build is not retried at once.
            If args.BuildWasSuccessful Then
                _forceBrowserFullRefresh = True
            Else
                If ShowLivePreview Then
                    BuildFailedSkipLivePreview = True
                End If
            End If
        End If

        ResetCodeParser()
        blockEditor.DataGridEditor1.UpdateCodeTabs(blockEditor.DataGridEditor1.CurrentGrid.CurrentTagID, True)

        Dim i As Integer = _filesCount

        ' This is the application file count, determined from the files which would
        ' be copied during the build.
        _filesCount = Designer.SharedUtils.GetApplicationFilesCount()

        ' Invoke runs the RefreshTree delegate on the main form's thread.
        Main.MainForm.Instance.Invoke(Main.MainForm.Instance.RefreshTree)

        needTreeRefresh = False
    End Sub


    ''' <summary>
    ''' Handles the browser's new-window request by opening a 700 by 500 form with its own browser,
    ''' closing any earlier one first. Handing back its ActiveX instance in pDisp makes the popup
    ''' load there.
    ''' </summary>
    Private Sub NewWindow3(ByRef pDisp As Object, ByRef cancel As Boolean, ByVal flags As UInteger, ByVal URLContext As String, ByVal URL As String)
        If Not frmWB Is Nothing Then
            frmWB.Close()
        End If
        frmWB = New System.Windows.Forms.Form
        ExtendedBrowser = New MyExtendedBrowserControl
        frmWB.Controls.Clear()
        frmWB.Controls.Add(ExtendedBrowser)
        ExtendedBrowser.Dock = DockStyle.Fill
        frmWB.StartPosition = Windows.Forms.FormStartPosition.CenterScreen
        frmWB.Height = 500
        frmWB.Width = 700
        frmWB.Show()
        pDisp = ExtendedBrowser.ActiveXInstance
    End Sub

    ''' <summary>
    ''' Forces a new browser using the URL typed in txtURL. With live preview off, the page is
    ''' marked dirty so that a build is requested.
    ''' </summary>
    Private Sub btnPreview_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPreview.Click
        If Me.ShowLivePreview = False Then
            'Preview is disabled, mark dirty so the page is built.
            IsDirty = True
        End If

        RefreshPreview(True, , txtURL.Text)
    End Sub

#End Region

#Region "Customize Mobile Preview"
    ''' <summary>
    ''' Toggles portrait and landscape, swaps the device image and resizes and moves both the image
    ''' and the preview panel. It then restarts the 10 ms timer with _firstTimerTickDone cleared.
    ''' </summary>
    Private Sub MobilePreviewImage_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MobilePreviewImage.Click
        Me._isPortraitMobilePreview = Not Me._isPortraitMobilePreview

        If (Me._isPortraitMobilePreview) Then
            Me.MobilePreviewImage.Image = Main.MainForm.LoadImageResource("MobileLivePreviewPortrait.gif")
        Else
            Me.MobilePreviewImage.Image = Main.MainForm.LoadImageResource("MobileLivePreviewLandscape.gif")
        End If

        Me.MobilePreviewImage.Size = Me.GetMobilePreviewImageSize()
        Me.MobilePreviewImage.Location = Me.GetMobilePreviewImageLocation(Me.pnlTopLiveControl)

        Me.PreviewPanel.ClientSize = Me.GetMobilePreviewPanelClientSize()
        Me.PreviewPanel.Location = GetMobilePreviewPanelLocation(Me.pnlTopLiveControl)

        Me._firstTimerTickDone = False
        If Me._restorePreviewImageTimer Is Nothing Then
            Me._restorePreviewImageTimer = New System.Windows.Forms.Timer
        End If

        Me._restorePreviewImageTimer.Interval = 10
        Me._restorePreviewImageTimer.Start()

    End Sub
#End Region

#Region "Stopping the Build"

    ' This function stops the build.  It returns TRUE if it
    ' successfully stopped the build, returns FALSE otherwise.
    ' If it returns TRUE and will be switching to the design
    ' tab, this function also does all the necessary house
    ' keeping stuff, such as changing the TabChartControl UI
    ' elements,
    '
    Friend Function StopBuildAndSwitchToDesign() As Boolean
        Dim message As String = "Are you sure you want to cancel the build? If you cancel the build,"
        message += " please ""Rebuild All"" the next time you build to avoid errors." & vbCrLf & vbCrLf
        message += "Once you cancel the build, you should not close GalvaVik Designer until cancelling the build"
        message += " has finished, or you may get a program exception. If you want to close GalvaVik Designer too,"
        message += " please wait about 5 seconds after confirming this message."

        ' Button2 makes No the default, so pressing Enter keeps the build running.
        If MessageBox.Show(message, _
                           "Cancel Build", _
                           MessageBoxButtons.YesNo, _
                           MessageBoxIcon.Question, _
                           MessageBoxDefaultButton.Button2) _
           = Windows.Forms.DialogResult.Yes Then

            ' Turns off live preview and drops any deferred preview before cancelling, so
            ' BuildDialogClosed has nothing to resume.
            PagePropertiesPage.NeedToRefresh = False
            Me.txtURL.Enabled = False
            Me.btnPreview.Enabled = False
            Me.btnStop.Enabled = False
            CType(Main.MainForm.Instance.miView_LivePreview, MenuItem).Checked = False
            CType(Main.MainForm.Instance.miView_DesignMode, MenuItem).Checked = True
            ShowLivePreview = False
            _previewIsPending = False
            BuildMenuHandler.CancelBuild(True)
            Return True
        End If

        Return False

    End Function

    Friend Sub DeleteNavigationHistoryForElement(Optional ByVal pageName As String = "", Optional ByVal panelName As String = "")
        ' An empty or Nothing page name means the page now shown.
        If pageName = "" OrElse pageName = Nothing Then
            pageName = DisplayFileName
        End If
        _navigation.DeleteHistoryForElement(pageName, panelName)
    End Sub

    Friend Sub NavigateBack()
        If Not _navigation.CanNavigateBack Then
            Return
        End If
        ' A history entry on another page selects that page in the application explorer. One on
        ' this page selects its panel node only if a different one is selected.
        Dim oldPair As NavigationHistory.Pair = _navigation.NavigateBackward
        If oldPair.PageName <> DisplayFileName Then
            Main.MainForm.Instance.objTreeView.SelectNodeByPath(oldPair.PageName)
        ElseIf oldPair.PanelName <> GetSelectedTreeNode().Text Then
            SetSelectedTreeNode(oldPair.PanelName, True)
        End If
        RefreshButtonsStatus()
    End Sub

    Friend Sub NavigateForward()
        If Not _navigation.CanNavigateForward Then
            Return
        End If
        ' Mirrors NavigateBack: another page is selected by path, or a different panel on this
        ' page is selected.
        Dim oldPair As NavigationHistory.Pair = _navigation.NavigateForward
        If oldPair.PageName <> DisplayFileName Then
            Main.MainForm.Instance.objTreeView.SelectNodeByPath(oldPair.PageName)
        ElseIf oldPair.PanelName <> GetSelectedTreeNode().Text Then
            SetSelectedTreeNode(oldPair.PanelName, True)
        End If
        RefreshButtonsStatus()
    End Sub

#End Region

End Class

End Namespace
