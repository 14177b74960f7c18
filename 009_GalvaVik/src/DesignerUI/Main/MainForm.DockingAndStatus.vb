' Coordinates the main designer window's toolbar menus, IDE launch, debug and tuning settings
' dialogs, help search, status output and docked panels. Two DotNetMagic docking managers are
' used: one hosts the read-only output text box on the form, the other hosts the Application
' Explorer tree inside the tab control's work area. Each manager reloads its own layout file from
' the designer path during initialization and then hides its contents. Status messages reach the
' output box through HandleAddStatusMessage, which appends them under a mutex.
' InitializeMainTabControl has to run before InitializeOutputArea and InitializeDockingManager,
' because both use objMainTabControl as a docking boundary.
Imports System.IO
Imports System.Windows.Forms
Imports GalvaVik.Designer

Namespace DesignerUI.Main
Partial Friend Class MainForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Queues files from the design, class page and class control tabs for the IDE. Files on tabs
    ''' that are not selected are queued at once, in tab order. The selected tab's file is held back
    ''' in szRelevantProject and queued last. For example, if the class page is selected and all
    ''' three tabs exist, the order is the design tag, the class control tag, then the class page
    ''' tag. Any exception in the method is caught and discarded.
    ''' </summary>
    Public Sub LaunchVisualStudio()
        Dim oVisualStudioIntegration As New VisualStudioIntegration

        Try
            ' Attempt to find the relevant file from the current tab
            If Not IsNothing(objMainTabControl) Then
                Dim szRelevantProject As String = Nothing
                ' Tabs can be absent from the tab control, so only pages that are still present
                ' add files.
                If objMainTabControl.tabctrlTabs.TabPages.Contains(objMainTabControl.tabPageDesignAndPreview) Then
                    If objMainTabControl.tabPageDesignAndPreview.Selected Then
                        ' For the selected design tab, the page's own path is held for last. For
                        ' .aspx and .ascx pages, any code-behind files found on disk are queued
                        ' ahead of it.
                        szRelevantProject = CType(objMainTabControl.tabPageDesignAndPreview.Tag, String)
                        If szRelevantProject.EndsWith(".aspx") OrElse szRelevantProject.EndsWith(".ascx") Then
                            Dim extension As String
                            ' The code-behind suffix follows the application's code language: C#
                            ' gives ".cs" and anything else gives ".vb". For example,
                            ' "Default.aspx" becomes "Default.aspx.cs".
                            If Designer.AppInfoSettings.Current.GetCodeLanguageFromString() = System.Management.CodeLanguage.CSharp Then
                                extension = ".cs"
                            Else
                                extension = ".vb"
                            End If
                            Dim szCodeBehind As String = szRelevantProject & extension
                            If File.Exists(szCodeBehind) Then
                                oVisualStudioIntegration.AddFileToOpen(szCodeBehind)
                            End If
                            ' A second code-behind candidate comes from GetCodeBehindControlPath.
                            ' Both candidates are queued when both exist.
                            szCodeBehind = Designer.CommonUtils.GetCodeBehindControlPath(szRelevantProject)
                            If File.Exists(szCodeBehind) Then
                                oVisualStudioIntegration.AddFileToOpen(szCodeBehind)
                            End If
                        End If
                    Else
                        ' When the design tab is present but not selected, its file is queued
                        ' right away.
                        oVisualStudioIntegration.AddFileToOpen(CType(objMainTabControl.tabPageDesignAndPreview.Tag, String))
                    End If
                End If
                If objMainTabControl.tabctrlTabs.TabPages.Contains(objMainTabControl.tabPageClassPage) Then
                    If objMainTabControl.tabPageClassPage.Selected Then
                        ' A selected later tab replaces any path held in szRelevantProject, so at
                        ' most one path is added at the end.
                        szRelevantProject = CType(objMainTabControl.tabPageClassPage.Tag, String)
                    Else
                        oVisualStudioIntegration.AddFileToOpen(CType(objMainTabControl.tabPageClassPage.Tag, String))
                    End If
                End If
                If objMainTabControl.tabctrlTabs.TabPages.Contains(objMainTabControl.tabPageClassControl) Then
                    If objMainTabControl.tabPageClassControl.Selected Then
                        szRelevantProject = CType(objMainTabControl.tabPageClassControl.Tag, String)
                    Else
                        oVisualStudioIntegration.AddFileToOpen(CType(objMainTabControl.tabPageClassControl.Tag, String))
                    End If
                End If
                ' Adding the selected tab's file after all the others puts it at the end of the
                ' open list.
                If Not IsNothing(szRelevantProject) Then
                    oVisualStudioIntegration.AddFileToOpen(szRelevantProject)
                End If
            End If
            ' Runs even when objMainTabControl is Nothing; the IDE is then started with no queued
            ' files.
            oVisualStudioIntegration.LaunchVisualStudio()
        Catch oException As Exception
        End Try
    End Sub

    ''' <summary>
    ''' This event handler (hooked into the main form) will set up the SuppressShortcutRepeat which
    ''' keeps key-repeat from working on ctrl-N
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks>
    ''' In Visual Basic.Net, you cannot handle the form's event twice in different files.  Therefore,
    ''' you cannot hook the event handler to the form inside MainForm.vb which will overwrite the
    ''' handler here in this partial class.
    ''' </remarks>
    Friend Sub MainKeyUpHandler(ByVal sender As Object, ByVal e As KeyEventArgs) Handles Me.KeyUp
        ' Determine if we have "lifted off" from ctrl-N
        If e.Control OrElse e.KeyCode = Keys.N Then
            '0 means we will catch the next multiple form creation
            SuppressShortcutRepeat = 0
        Else
            'false may catch the next multiple form creation if a key is pressed
            SuppressShortcutRepeat = -1
        End If
    End Sub

    ''' <summary>
    ''' This event handler (hooked into the main form) will set up the SuppressShortcutRepeat which
    ''' keeps key-repeat from working on ctrl-N
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks>
    ''' In Visual Basic.Net, you cannot handle the form's event twice in different files.  Therefore,
    ''' you cannot hook the event handler to the form inside MainForm.vb which will overwrite the
    ''' handler here in this partial class.
    ''' </remarks>
    Friend Sub MainKeyDownHandler(ByVal sender As Object, ByVal e As KeyEventArgs) Handles Me.KeyDown
        'false may catch the next multiple form creation
        SuppressShortcutRepeat = 0
    End Sub

    ''' <summary>
    ''' Rebuilds the New button's drop-down from scratch each time. Icons are loaded into form
    ''' fields first, the old items are cleared, and then the tree view fills in the page entries.
    ''' </summary>
    Friend Sub SetupNewButtonContextMenu()
        ' Load images
        LoadNewButtonContextMenuImages()

        ' Create drop-down menu for the New button
        ContextMenuNew.Items.Clear()

        ' Default New context menu on main toolbar contains Pages, Filters
        If Not IsNothing(objTreeView) Then
            ' When no tree view exists yet, the menu stays empty but is still attached to the
            ' button.
            objTreeView.PopulatePagesToolbarMenu(ContextMenuNew)
        End If

        ' Assign to New button
        tbbNewMenu.DropDown = ContextMenuNew
    End Sub

    ''' <summary>
    ''' Reloads every icon into its form field on each call. The radio button list, push button and
    ''' file upload entries all share newbutton.gif.
    ''' </summary>
    Private Sub LoadNewButtonContextMenuImages()
        imageRecordPanel = LoadImageResource("recordpanel.gif")
        imageTablePanel = LoadImageResource("table.png")
        imageTextBox = LoadImageResource("FVTextBox.gif")
        imageLabel = LoadImageResource("FVLabel.gif")
        imageLiteral = LoadImageResource("FVLiteral.gif")
        imageDropDownList = LoadImageResource("FVDropDownList.gif")
        imageRadioButtonList = LoadImageResource("newbutton.gif")
        imageListBox = LoadImageResource("FVListBox.gif")
        imagePushButton = LoadImageResource("newbutton.gif")
        imageImageButton = LoadImageResource("FVImageButton.gif")
        imageLinkButton = LoadImageResource("FVLinkButton.gif")
        imageCheckbox = LoadImageResource("FVCheckBox.gif")
        imageImage = LoadImageResource("FVImage.gif")
        imageFileUpload = LoadImageResource("newbutton.gif")
        imageNewFilter = LoadImageResource("toolbar_create_query.gif")
        imageNewMenu = LoadImageResource("toolbar_configure_menu.gif")
    End Sub

    ''' <summary>
    ''' Builds the Run drop-down with three items and a separator. New item objects are created on
    ''' each call and replace the field values. Because the Click handlers use Handles on these
    ''' fields, assigning a field moves the handler onto the new item.
    ''' </summary>
    Private Sub SetupRunButtonContextMenu()
        ' Load images
        LoadRunButtonContextMenuImages()

        ' Create drop-down menu for the Run button
        ' Add menu items
        miRun_Application2 = New ToolStripMenuItem("Run Application...")
        ' imageRun and imageExclamation are read from form fields here.
        ' LoadRunButtonContextMenuImages sets only imageAspxPage.
        miRun_Application2.Image = imageRun
        miRun_Current_Page2 = New ToolStripMenuItem("Run Current Page...")
        miRun_Current_Page2.Image = imageRun
        miRun_RuntTroubleShootingWizard2 = New ToolStripMenuItem("Run &Troubleshooting Wizard (localhost)...")
        miRun_RuntTroubleShootingWizard2.Image = imageExclamation
        ' Clearing before adding stops repeated setup calls from duplicating entries.
        ContextMenuRun.Items.Clear()
        ContextMenuRun.Items.Add(miRun_Application2)
        ContextMenuRun.Items.Add(miRun_Current_Page2)
        ContextMenuRun.Items.Add(New ToolStripSeparator)
        ContextMenuRun.Items.Add(miRun_RuntTroubleShootingWizard2)

        ' Assign to Run button
        tbbRunMenu.DropDown = ContextMenuRun
    End Sub

    Private Sub LoadRunButtonContextMenuImages()
        imageAspxPage = LoadImageResource("aspx.gif")
    End Sub

    ''' <summary>
    ''' The toolbar item reuses the main menu's run-application handler, so both entry points take
    ''' the same path. The event args are passed as Nothing.
    ''' </summary>
    Private Sub miRun_Application2_Click(ByVal sender As Object, ByVal e As EventArgs) Handles miRun_Application2.Click
        miBuild_RunApplication_Click(sender, Nothing)
    End Sub

    ''' <summary>
    ''' The main menu entry forwards to the toolbar handler with both arguments Nothing. That
    ''' handler reads neither argument.
    ''' </summary>
    Private Sub miBuild_RunCurrentPage_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miBuild_RunCurrentPage.Click
        miRun_Current_Application2_Click(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Shows the wait cursor while the wizard runs. Finally puts the default cursor back even when
    ''' the wizard throws on cancel.
    ''' </summary>
    Private Sub miBuild_RunTroubleShootingWizard_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miBuild_RunTroubleShootingWizard.Click
        Try
            Cursor.Current = Cursors.WaitCursor
            WebBrowserUtils.RunTroubleShootingWizard()
        Catch oException As Exception
            'Do nothing (catches cancel of wizard)
        Finally
            Cursor.Current = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Writes the trace and logging settings only when the dialog returns OK, then saves once. Any
    ''' other result leaves the settings untouched.
    ''' </summary>
    Private Sub miBuild_RunDebugDialog_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miBuild_RunDebugDialog.Click
        Dim configDialog As DebugDialog

        configDialog = New DebugDialog
        Try
            If configDialog.ShowDialog = DialogResult.OK Then
                'Setting these settings here to "ALL" values.  These values will be known to the ToolForm
                '   It will set these values to the appropriate setting based on the widget value


                Dim localUsers As String = "false"

                ' The local-users choice becomes the string "true" or "false". It is written to
                ' the trace localOnly attribute whichever trace branch runs.
                If configDialog.btnLocalUsers.Checked Then
                    localUsers = "true"
                End If


                ' Turning tracing on sets the three trace keys to "true" and enables the system
                ' trace section with page output. It also raises requestLimit to 999.
                If configDialog.chkTrace.Checked Then
                    configDialog.DebugSettings.SetAppSetting(BaseClasses.Configuration.ApplicationSettings.ConfigurationKey.TraceDatabaseCommands, "true")
                    configDialog.DebugSettings.SetAppSetting(BaseClasses.Configuration.ApplicationSettings.ConfigurationKey.TraceTransactionCache, "true")
                    configDialog.DebugSettings.SetAppSetting(BaseClasses.Configuration.ApplicationSettings.ConfigurationKey.TraceDataAccessMethods, "true")

                    configDialog.DebugSettings.SetSystemSetting("trace", "enabled", "true")
                    configDialog.DebugSettings.SetSystemSetting("trace", "requestLimit", "999")
                    configDialog.DebugSettings.SetSystemSetting("trace", "pageOutput", "true")
                    configDialog.DebugSettings.SetSystemSetting("trace", "localOnly", localUsers)
                Else
                    configDialog.DebugSettings.SetAppSetting(BaseClasses.Configuration.ApplicationSettings.ConfigurationKey.TraceDatabaseCommands, "false")
                    configDialog.DebugSettings.SetAppSetting(BaseClasses.Configuration.ApplicationSettings.ConfigurationKey.TraceTransactionCache, "false")
                    configDialog.DebugSettings.SetAppSetting(BaseClasses.Configuration.ApplicationSettings.ConfigurationKey.TraceDataAccessMethods, localUsers)

                    ' Turning tracing off disables the trace section and page output and sets
                    ' requestLimit to 10.
                    configDialog.DebugSettings.SetSystemSetting("trace", "enabled", "false")
                    configDialog.DebugSettings.SetSystemSetting("trace", "requestLimit", "10")
                    configDialog.DebugSettings.SetSystemSetting("trace", "pageOutput", "false")
                    configDialog.DebugSettings.SetSystemSetting("trace", "localOnly", localUsers)
                End If

                ' With logging checked, commit and database exceptions are logged as "all".
                ' Unchecked, they go back to "default".
                If configDialog.chkLog.Checked Then
                    configDialog.DebugSettings.SetAppSetting(BaseClasses.Configuration.ApplicationSettings.ConfigurationKey.LogEvents, "true")
                    configDialog.DebugSettings.SetAppSetting(BaseClasses.Configuration.ApplicationSettings.ConfigurationKey.LogDatabaseCommands, "true")
                    configDialog.DebugSettings.SetAppSetting(BaseClasses.Configuration.ApplicationSettings.ConfigurationKey.LogCommitExceptions, "all")
                    configDialog.DebugSettings.SetAppSetting(BaseClasses.Configuration.ApplicationSettings.ConfigurationKey.LogDatabaseExceptions, "all")
                Else
                    ' LogEvents stays "true" in both branches; only the other three log keys
                    ' follow the checkbox.
                    configDialog.DebugSettings.SetAppSetting(BaseClasses.Configuration.ApplicationSettings.ConfigurationKey.LogEvents, "true")
                    configDialog.DebugSettings.SetAppSetting(BaseClasses.Configuration.ApplicationSettings.ConfigurationKey.LogDatabaseCommands, "false")
                    configDialog.DebugSettings.SetAppSetting(BaseClasses.Configuration.ApplicationSettings.ConfigurationKey.LogCommitExceptions, "default")
                    configDialog.DebugSettings.SetAppSetting(BaseClasses.Configuration.ApplicationSettings.ConfigurationKey.LogDatabaseExceptions, "default")
                End If
                ' A single Save after every Set call writes all the changes together.
                configDialog.DebugSettings.Save(False)
            End If
        Finally
            ' Finally closes and disposes the dialog even if applying the settings throws.
            configDialog.Close()
            configDialog.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Maps the chosen view-state radio button to a ViewStateLocation name, writes it to the
    ''' ViewStateLocation key, and saves only when OK was pressed.
    ''' </summary>
    Private Sub miBuild_RunTuningDialog_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miBuild_RunTuningDialog.Click
        Dim newValue As String = ""
        Dim configDialog As TuningDialog

        configDialog = New TuningDialog
        Try
            If configDialog.ShowDialog = DialogResult.OK Then

                If configDialog.btnPage.Checked Then
                    ' Enum ToString gives the member name, for example "Page", and that name is
                    ' the stored value.
                    newValue = BaseClasses.Web.UI.BasePage.ViewStateLocation.Page.ToString()
                ElseIf configDialog.btnSession.Checked Then
                    newValue = BaseClasses.Web.UI.BasePage.ViewStateLocation.Session.ToString()
                ElseIf configDialog.btnFile.Checked Then
                    newValue = BaseClasses.Web.UI.BasePage.ViewStateLocation.File.ToString()
                ElseIf configDialog.btnCache.Checked Then
                    newValue = BaseClasses.Web.UI.BasePage.ViewStateLocation.Cache.ToString()
                ElseIf configDialog.btnDatabase.Checked Then
                    newValue = BaseClasses.Web.UI.BasePage.ViewStateLocation.Session.ToString()
                End If

                configDialog.TraceSettings.SetAppSetting(BaseClasses.Configuration.ApplicationSettings.ConfigurationKey.ViewStateLocation, newValue)
                configDialog.TraceSettings.Save(False)
            End If
        Finally
            configDialog.Close()
            configDialog.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' The toolbar copy of the troubleshooting wizard handler. It manages the cursor and swallows
    ''' the cancel exception in the same way.
    ''' </summary>
    Private Sub miRun_RunTroubleShootingWizard2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miRun_RuntTroubleShootingWizard2.Click
        Try
            Cursor.Current = Cursors.WaitCursor
            WebBrowserUtils.RunTroubleShootingWizard()
        Catch oException As Exception
            'Do nothing (catches cancel of wizard)
        Finally
            Cursor.Current = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Saves the block editor first and stops if that save fails. Only a selected Html or Aspx tree
    ''' node starts a page run; no selection or any other node type does nothing.
    ''' </summary>
    Friend Sub miRun_Current_Application2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miRun_Current_Page2.Click
        Dim SelectedNode As DesignerTreeNode

        If Not SaveBlockEditor() Then Return

        SelectedNode = Instance.objTreeView.CurrentSelectedNode
        If Not SelectedNode Is Nothing Then
            If SelectedNode.NodeType = DesignerTreeNode.TreeNodeType.Html OrElse SelectedNode.NodeType = DesignerTreeNode.TreeNodeType.Aspx Then
                BuildMenuHandler.RunSelectedPage()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Keeps the toolbar and main menu captions the same. For example, pageName "Orders.aspx" gives
    ''' "Run Orders.aspx" on both.
    ''' </summary>
    Friend Sub SetCurrentPageNameOnRunPageButton(ByVal pageName As String)
        miRun_Current_Page2.Text = "Run " & pageName
        'Also change the main menu
        miBuild_RunCurrentPage.Text = miRun_Current_Page2.Text
    End Sub

    Friend Sub InitializeMainToolBarSearchPanel()
    End Sub

    ''' <summary>
    ''' Both branches clear the search text; only the Enabled state depends on the argument.
    ''' </summary>
    Private Sub EnableSearchString(ByVal enabled As Boolean)
        If enabled Then
            tbxSearchString.Text = ""
            tbxSearchString.Enabled = True
        Else
            tbxSearchString.Text = ""
            tbxSearchString.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Opens a help search for non-empty text. The trace message is logged even when the text is
    ''' empty. The cursor goes back to whatever it was before, not to the default cursor.
    ''' </summary>
    Private Sub btnGo_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnGo.Click
        Dim szSearchText As String = tbxSearchString.Text

        Dim szDir As String

        Dim lastCursor As Cursor = Cursor.Current
        Cursor.Current = Cursors.WaitCursor
        If Not szSearchText Is Nothing AndAlso szSearchText.Length > 0 Then
            ' URL-encoding the search text keeps spaces and symbols intact inside the query
            ' string.
            szDir = "http://www.designer-help.example/kb?q=" & System.Web.HttpUtility.UrlEncode(szSearchText)
            WebBrowserUtils.Browse(szDir)
        End If
        Designer.Logging.TracingUtils.LogTracingMessage("Help:Search", False, 1)
        Cursor.Current = lastCursor
    End Sub

    Friend Sub GenericEnterHandler(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles tbxSearchString.KeyDown
        ' Only the Return key triggers a search; every other key passes through to the text box.
        If Not e.KeyCode = Keys.Return Then
            Return
        End If
        ' If the sender is the search textbox then have the btnGo_Click handler deal with this
        btnGo_Click(sender, e)
        ' Marking the key handled stops the text box from processing the Enter press any further.
        e.Handled = True
    End Sub

    Private Sub InitializeMainTabControl()
        objMainTabControl = New DesignerMainTabControl
        ' Fill docking sizes the control to its panel, so the Location and Size below only apply
        ' until layout runs.
        objMainTabControl.Dock = System.Windows.Forms.DockStyle.Fill
        objMainTabControl.Location = New System.Drawing.Point(0, 44)
        objMainTabControl.Name = "objMainTabControl"
        objMainTabControl.Size = New System.Drawing.Size(792, 502)
        objMainTabControl.TabIndex = 0
        Me.objMainPanel.Controls.Add(Me.objMainTabControl)
    End Sub

    '
    ' Output Area
    '
    Private Sub InitializeOutputArea()
        ' The status manager is created first because HandleAddStatusMessage reads its
        ' AutoShowMessageWindow setting and its warning and error images.
        statusManager = New StatusMessageManager(Me)

        objOutputAreaDockingManager = New Crownwood.DotNetMagic.Docking.DockingManager(Me, Crownwood.DotNetMagic.Common.VisualStyle.IDE)
        objOutputArea = New Khendys.Controls.ExRichTextBox
        objOutputArea.ReadOnly = True
        objOutputArea.DetectUrls = False
        ' Registers the output box as dockable content titled "Output", using image index 6 from
        ' _dockingImages.
        objOutputAreaContent = objOutputAreaDockingManager.Contents.Add(objOutputArea, "Output", _dockingImages, 6)
        objOutputAreaContent.FloatingSize = New Size(400, 700)
        ' Docked output content is laid out between the main tab control and the status bar, so
        ' both must already exist.
        objOutputAreaDockingManager.InnerControl = objMainTabControl
        objOutputAreaDockingManager.OuterControl = Me.objMainStatusBar

        ' The content is added floating, then any saved layout is applied to it. HideAllContents
        ' then makes the output area start hidden whatever layout was saved.
        objOutputAreaDockingManager.AddContentWithState(objOutputAreaContent, Crownwood.DotNetMagic.Docking.State.Floating)
        ContextManager.ShowOutputArea(False)
        GetOutputAreaDockingConfig()
        objOutputAreaDockingManager.HideAllContents()
    End Sub

    ' Turn off the default DotNetMagic context menu on output area tabs.
    Private Sub objOutputAreaDockingManager_ContextMenu(ByVal cc As Crownwood.DotNetMagic.Docking.ContentCollection, ByVal cms As ContextMenuStrip, ByVal cea As System.ComponentModel.CancelEventArgs) Handles objOutputAreaDockingManager.ContextMenu
        ' Disabling the strip and cancelling the event together suppress the library's tab context
        ' menu.
        cms.Enabled = False
        cea.Cancel = True
    End Sub

    Private Sub objOutputAreaDockingManager_ContentHiding(ByVal c As Crownwood.DotNetMagic.Docking.Content, ByVal cea As System.ComponentModel.CancelEventArgs) Handles objOutputAreaDockingManager.ContentHiding
        ' Keeps the View > Output check mark in step with the panel. The output text is also
        ' cleared when the hide happens while IsContentPageListShown is set.
        miView_Output.Checked = False
        If IsContentPageListShown Then
            objOutputArea.Clear()
        End If
    End Sub

    Private Sub objOutputAreaDockingManager_ContentShown(ByVal c As Crownwood.DotNetMagic.Docking.Content, ByVal cea As System.EventArgs) Handles objOutputAreaDockingManager.ContentShown
        miView_Output.Checked = True
    End Sub

    Private Sub SaveOutputAreaDockingConfig()
        Dim filename As String
        ' Docking2.config holds the output area layout. It is kept separate from Docking.config,
        ' which the explorer docking manager uses.
        filename = Designer.SharedUtils.GetDesignerPath("", "") & "\Docking2.config"
        Me.objOutputAreaDockingManager.SaveConfigToFile(filename)
    End Sub

    Private Sub GetOutputAreaDockingConfig()
        Dim filename As String
        filename = Designer.SharedUtils.GetDesignerPath("", "") & "\Docking2.config"
        ' With no file, the default layout is kept. A file that fails to load is ignored, and the
        ' layout stays as it was before the load.
        If File.Exists(filename) Then
            Try
                Me.objOutputAreaDockingManager.LoadConfigFromFile(filename)
            Catch ex As Exception
                ' There was an error reading the docking info.
                '  Forget it.
            End Try
        End If
    End Sub

    Friend ReadOnly Property AddStatusMessage() As AddStatusMessageDelegate
        Get
            Return _addStatusMessage
        End Get
    End Property

    ''' <summary>
    ''' Wraps a single message in a one-element array so both overloads use the same display path.
    ''' </summary>
    Friend Sub HandleAddStatusMessage(ByVal arg As StatusMessageEventArgs)
        HandleAddStatusMessage(
            New StatusMessageEventArgs() {arg})
    End Sub

    ''' <summary>
    ''' Appends each message to the output box. The mutex serializes callers while the shared text
    ''' box is edited. Nothing is shown when ShouldDisplayStatusMessage is false.
    ''' </summary>
    Friend Sub HandleAddStatusMessage(ByVal args As StatusMessageEventArgs())
        ' Output area not shown if redirected to file

        If Not Me.ShouldDisplayStatusMessage Then
            Exit Sub
        End If

        _richTextMutex.WaitOne()
        Try
            objOutputArea.ReadOnly = True
            ' Moving the caret to the end before appending makes new text land at the bottom and
            ' keeps the view scrolled there.
            objOutputArea.SelectionStart = objOutputArea.TextLength
            objOutputArea.ScrollToCaret()
            ' The panel is shown automatically only when the status manager allows it.
            If statusManager.AutoShowMessageWindow Then
                objOutputAreaDockingManager.ShowContent(objOutputAreaContent)
            End If
            objOutputArea.Focus()

            For Each ostText As StatusMessageEventArgs In args
                Dim msg As String = ostText.Message

                ' Messages that are Nothing or only whitespace are skipped entirely.
                If msg IsNot Nothing AndAlso msg.Trim() <> "" Then
                    ' Information and Success lines get a six-space indent. Warning and
                    ' InternalError lines get an icon plus two spaces. Any other level gets no
                    ' prefix.
                    Select Case ostText.Level
                        Case Designer.StatusMessage.MessageLevel.Information
                            objOutputArea.AppendText("      ")
                        Case Designer.StatusMessage.MessageLevel.Success
                            objOutputArea.AppendText("      ")
                        Case Designer.StatusMessage.MessageLevel.Warning
                            objOutputArea.InsertImage(statusManager.ImageWarning)
                            objOutputArea.AppendText("  ")
                        Case Designer.StatusMessage.MessageLevel.InternalError
                            objOutputArea.InsertImage(statusManager.ImageError)
                            objOutputArea.AppendText("  ")
                    End Select

                    ' "<br>" markers in the message become real line breaks.
                    msg = msg.Replace("<br>", vbNewLine)

                    Select Case ostText.Priority
                        Case Designer.StatusMessage.MessagePriority.High
                            ' High priority is wrapped in a bold RTF group and Low priority in an
                            ' italic one. Backslashes are doubled so paths stay literal; for
                            ' example, "C:\temp" becomes "{\b C:\\temp}". Other priorities are
                            ' appended as plain text.
                            msg = "{\b " & msg.Replace("\", "\\") & "}"
                            objOutputArea.AppendTextAsRtf(msg)
                        Case Designer.StatusMessage.MessagePriority.Low
                            msg = "{\i " & msg.Replace("\", "\\") & "}"
                            objOutputArea.AppendTextAsRtf(msg)
                        Case Else
                            objOutputArea.AppendText(msg)
                    End Select
                End If

            Next

            ' The caret moves to the end again so the newest lines stay in view after the loop.
            objOutputArea.SelectionStart = objOutputArea.TextLength
            objOutputArea.ScrollToCaret()


            ' Refresh plus DoEvents lets the new text paint while a long operation keeps the UI
            ' thread busy.
            objOutputArea.Refresh()
            Application.DoEvents()


        Catch oException As Exception

        Finally
            ' Releasing the mutex in Finally frees it even though exceptions from the display code
            ' are discarded.
            _richTextMutex.ReleaseMutex()
        End Try
    End Sub

    Friend ReadOnly Property StatusMessageShow() As StatusMessageShowHandler
        Get
            Return _statusMessageShow
        End Get
    End Property

    Friend Sub HandleStatusMessageShow(ByVal e() As StatusMessageEventArgs)
        ' Forwards the message batch to the shared StatusMessage instance.
        Designer.StatusMessage.Instance.OnStatusMessage2(e)
    End Sub

    '
    ' Docking Manager
    '
    ''' <summary>
    ''' The explorer panels dock inside usrWorkArea, around pnlApplicationWorkArea, rather than on
    ''' the form. objMainTabControl must therefore exist before this runs.
    ''' </summary>
    Private Sub InitializeDockingManager()
        ' AutoResize is turned off, and captions use a bold version of the default caption font.
        objDockingManager = New Crownwood.DotNetMagic.Docking.DockingManager(Me.objMainTabControl.usrWorkArea, Crownwood.DotNetMagic.Common.VisualStyle.IDE)
        objDockingManager.AutoResize = False
        objDockingManager.CaptionFont = New Font(objDockingManager.CaptionFont, System.Drawing.FontStyle.Bold)
        objDockingManager.InnerControl = Me.objMainTabControl.usrWorkArea.pnlApplicationWorkArea
        objDockingManager.OuterControl = Me.objMainTabControl.usrWorkArea

        ' Create the tree view
        InitializeTreeView()

        ' Restoring the explorer after it has been hidden returns it to the left dock.
        objTreeViewContent.DockingRestore = New Crownwood.DotNetMagic.Docking.RestoreContentState(Crownwood.DotNetMagic.Docking.State.DockLeft, objTreeViewContent)

        ' Add to control manager
        objDockingManager.AddContentWithState(objTreeViewContent, Crownwood.DotNetMagic.Docking.State.DockLeft)
        ' The saved layout is loaded only after the tree content has been added, so it can apply
        ' to that content.
        GetDockingManagerConfig()


        ' The flag makes ContentHiding leave the View menu check marks alone during this start-up
        ' hide. It is cleared again right after the hide.
        objDockingManagerProgrammedHide = True ' Don't do special processing for this hide
        objDockingManager.HideAllContents()
        objDockingManagerProgrammedHide = False
    End Sub

    ' Don't save the Docking Manager config unless all panels are docked. This will return to default
    '  layout if a user wants to bring that relevant panel back.
    Private Sub SaveDockingManagerConfig()
        Dim filename As String
        filename = Designer.SharedUtils.GetDesignerPath("", "") & "\Docking.config"
        Dim ostContent As Crownwood.DotNetMagic.Docking.Content
        ' If any content is floating or otherwise undocked, the save is skipped and the previous
        ' file stays as it was.
        For Each ostContent In objDockingManager.Contents
            If ostContent.IsDocked = False Then
                Exit Sub    ' No point saving any settings if the user has meddled
            End If
        Next
        Me.objDockingManager.SaveConfigToFile(filename)
    End Sub

    ' Restore a previous configuration layout if one was saved - if available
    Private Sub GetDockingManagerConfig()
        ' NOTE: This function does not delete the config file - it is only read
        Dim filename As String
        filename = Designer.SharedUtils.GetDesignerPath("", "") & "\Docking.config"
        If File.Exists(filename) Then
            Try
                Me.objDockingManager.LoadConfigFromFile(filename)
            Catch ex As Exception
                ' There was an error reading the docking info.
                '  Forget it.
            End Try
        End If
    End Sub

    Private Sub objDockingManager_ContentHiding(ByVal c As Crownwood.DotNetMagic.Docking.Content, ByVal cea As System.ComponentModel.CancelEventArgs) _
    Handles objDockingManager.ContentHiding
        ' Only the explorer and See Also contents update their View menu check marks, and only
        ' when a user hides them.
        If c Is objTreeViewContent Then
            If Not objDockingManagerProgrammedHide Then
                Me.miView_ApplicationExplorer.Checked = False
            End If
        ElseIf c Is objSeeAlsoContent Then
            If Not objDockingManagerProgrammedHide Then
                Me.miView_SeeAlso.Checked = False
            End If
        End If
    End Sub

    ' Turn off the default DotNetMagic context menu on docking manager tabs.
    Private Sub objDockingManager_ContextMenu(ByVal cc As Crownwood.DotNetMagic.Docking.ContentCollection, ByVal cms As ContextMenuStrip, ByVal cea As System.ComponentModel.CancelEventArgs) Handles objDockingManager.ContextMenu
        cms.Enabled = False
        cea.Cancel = True
    End Sub

    '
    ' TREE VIEW
    '
    Private Sub InitializeTreeView()
        objTreeView = New DesignerTreeView
        ' The explorer gets a default width of 240 and image index 6.
        objTreeViewContent = objDockingManager.Contents.Add(objTreeView, "Application Explorer", _dockingImages, 6)
        objTreeViewContent.DisplaySize = New System.Drawing.Size(240, 0)
    End Sub

    '
    ' SEEALSO WINDOW
    '
    Private Sub InitializeSeeAlso()
        ' The See Also panel gets a width of 240 both when docked and when auto-hidden.
        seeAlsoCtl = New SeeAlso()
        objSeeAlsoContent = objDockingManager.Contents.Add(seeAlsoCtl, "See Also", _dockingImages, 6)
        objSeeAlsoContent.DisplaySize = New System.Drawing.Size(240, 0)
        objSeeAlsoContent.AutoHideSize = New System.Drawing.Size(240, 0)
    End Sub

    '
    ' Other General Events
    '
    Friend ReadOnly Property MainEntityChangeHandler() As EntityChangeEventHandler
        Get
            Return _MainEntityChangeHandler
        End Get
    End Property

    Friend ReadOnly Property MainBuildProgressHandler() As BuildProgressEventHandler
        Get
            Return _MainBuildProgressEventHandler
        End Get
    End Property

    Private Sub OnBuildStart() Handles Me.BuildStart
        ' Any BuildStart event raised by this form disables the designer UI.
        ContextManager.EnableDisableDesignerUI(False)
    End Sub

End Class

End Namespace
