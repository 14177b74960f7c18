' Builds the designer's main tool strip and routes its button clicks to the rest of the form.
' InitializeMainToolBar fills an ImageList whose add order fixes every ImageIndex used below, then
' creates each button into a form field and appends most of them to objMainToolbar. It then calls
' UpdateToolBarBuildCount and UpdateToolBarToolTips, which write to those fields and so must run
' after the buttons exist. Most click handlers return at once while ContextManager.IsUILocked is
' set, and otherwise forward to the matching menu handler, so toolbar and menu share one code
' path. The Databases, Layout Editor and Live Preview buttons behave as one group of view modes,
' kept in step with the View menu items and stored in DesignerSettings.Current.
Option Strict On
Option Explicit On

Imports GalvaVik.Designer
Imports GalvaVik.Designer.LicenseFeatures
Imports GalvaVik.Tools
Imports Recaptcha

Imports System.Runtime.InteropServices
Imports GalvaVik.DesignerUI.LivePreview.WebView
Imports GalvaVik.Designer.HelpKeyword


Namespace DesignerUI.Main
    Partial Friend Class MainForm
        Inherits System.Windows.Forms.Form


        Friend Sub InitializeMainToolBar()

            ' Each button's ImageIndex is the position of an Add call below, counted from zero:
            ' imageOpenApplication is 0, imageTriangleDown is 17, imageNewApplication is 20 and
            ' imageCodeDocumentation is 22. Inserting or reordering an image shifts every later
            ' index and puts the wrong pictures on the buttons.
            Dim objImageList As New ImageList()


            objImageList.Images.Add(imageOpenApplication)
            objImageList.Images.Add(imageNew)
            objImageList.Images.Add(imageSave)
            objImageList.Images.Add(imageRefreshTree)
            objImageList.Images.Add(imageGenerate)
            objImageList.Images.Add(imageRun)
            objImageList.Images.Add(imagePanelProperties)
            objImageList.Images.Add(imageComponentProperties)
            objImageList.Images.Add(imageConfigureMenus)
            objImageList.Images.Add(imageDelete)
            objImageList.Images.Add(imageMoveUp)
            objImageList.Images.Add(imageMoveDown)
            objImageList.Images.Add(imageMoveLeft)
            objImageList.Images.Add(imageMoveRight)
            objImageList.Images.Add(imageUndo)
            objImageList.Images.Add(imageRedo)
            objImageList.Images.Add(imageVisualStudioIcon)
            objImageList.Images.Add(imageTriangleDown)
            objImageList.Images.Add(imageVisualStudio2010Icon)
            objImageList.Images.Add(imageDeployIcon)
            objImageList.Images.Add(imageNewApplication)
            objImageList.Images.Add(imageVisualStudio2012Icon)
            objImageList.Images.Add(imageCodeDocumentation)

            ' The list is attached before any button is created, so each ImageIndex set below
            ' refers to this list.
            objMainToolbar.ImageList = objImageList

            'TOOLBAR New
            tbbNewApplication = New System.Windows.Forms.ToolStripButton()
            tbbNewApplication.TextImageRelation = Windows.Forms.TextImageRelation.ImageAboveText
            tbbNewApplication.ImageIndex = 20
            tbbNewApplication.Text = "New App"
            tbbNewApplication.ToolTipText = "New application"
            ' New App, Open App, its arrow, New Page, its arrow and Refresh are all created
            ' hidden, and this method never shows them.
            tbbNewApplication.Visible = False
            objMainToolbar.Items.Add(tbbNewApplication)


            'TOOLBAR Open Icon
            tbbOpenApplication = New System.Windows.Forms.ToolStripButton()
            tbbOpenApplication.TextImageRelation = Windows.Forms.TextImageRelation.ImageAboveText
            tbbOpenApplication.ImageIndex = 0
            tbbOpenApplication.Text = "Open App"
            tbbOpenApplication.ToolTipText = "Open application"
            tbbOpenApplication.Visible = False
            objMainToolbar.Items.Add(tbbOpenApplication)

            'TOOLBAR: Open > Down Arrow
            tbbOpenApplicationMenu = New System.Windows.Forms.ToolStripDropDownButton()
            ' With an image-only style and no built-in arrow, the triangle image at index 17
            ' serves as the arrow, so the item shows as a narrow drop-down beside its companion
            ' button.
            tbbOpenApplicationMenu.DisplayStyle = ToolStripItemDisplayStyle.Image
            tbbOpenApplicationMenu.ShowDropDownArrow = False
            tbbOpenApplicationMenu.ImageIndex = 17
            tbbOpenApplicationMenu.Visible = False
            objMainToolbar.Items.Add(tbbOpenApplicationMenu)

            'TOOLBAR: Separator
            tbbSep1 = New System.Windows.Forms.ToolStripSeparator()

            'TOOLBAR New
            tbbNew = New System.Windows.Forms.ToolStripButton()
            tbbNew.TextImageRelation = Windows.Forms.TextImageRelation.ImageAboveText
            tbbNew.ImageIndex = 1
            tbbNew.Text = "New Page"
            tbbNew.Visible = False
            objMainToolbar.Items.Add(tbbNew)

            'TOOLBAR: New > Down Arrow
            tbbNewMenu = New System.Windows.Forms.ToolStripDropDownButton()
            tbbNewMenu.DisplayStyle = ToolStripItemDisplayStyle.Image
            tbbNewMenu.ShowDropDownArrow = False
            tbbNewMenu.ImageIndex = 17
            tbbNewMenu.Visible = False
            objMainToolbar.Items.Add(tbbNewMenu)

            'TOOLBAR: Refresh
            tbbRefreshTree = New System.Windows.Forms.ToolStripButton()
            tbbRefreshTree.TextImageRelation = Windows.Forms.TextImageRelation.ImageAboveText
            tbbRefreshTree.ImageIndex = 3
            tbbRefreshTree.Text = "Refresh"
            tbbRefreshTree.Visible = False
            objMainToolbar.Items.Add(tbbRefreshTree)

            'TOOLBAR: Separator
            tbbSep2 = New System.Windows.Forms.ToolStripSeparator()

            ' Databases, Layout Editor and Live Preview take their pictures from Image, not
            ' ImageIndex, so the image list order does not affect them.
            tbbTableAndFields = New System.Windows.Forms.ToolStripButton()
            tbbTableAndFields.CheckOnClick = True
            tbbTableAndFields.TextImageRelation = Windows.Forms.TextImageRelation.ImageAboveText

            tbbTableAndFields.Image = imageTablesAndFields
            tbbTableAndFields.Text = "Databases"
            tbbTableAndFields.ToolTipText = "Customize database field properties"
            objMainToolbar.Items.Add(tbbTableAndFields)
            ' Databases starts checked or unchecked according to the stored setting.
            tbbTableAndFields.Checked = DesignerSettings.Current.ViewTablesAndFields
            tbbDesignMode = New System.Windows.Forms.ToolStripButton()

            tbbDesignMode.CheckOnClick = True
            tbbDesignMode.TextImageRelation = Windows.Forms.TextImageRelation.ImageAboveText
            tbbDesignMode.Image = LoadImageResource("aspx.gif")
            tbbDesignMode.Text = "Layout Editor"
            tbbDesignMode.ToolTipText = "Customize page layout and business logic"
            objMainToolbar.Items.Add(tbbDesignMode)

            tbbLivePreview = New System.Windows.Forms.ToolStripButton()
            tbbLivePreview.CheckOnClick = True
            tbbLivePreview.TextImageRelation = Windows.Forms.TextImageRelation.ImageAboveText
            tbbLivePreview.Image = LoadImageResource("LivePreviewIcon.gif")
            tbbLivePreview.Text = "Live Preview"
            tbbLivePreview.ToolTipText = "View your running application"
            objMainToolbar.Items.Add(tbbLivePreview)
            tbbLivePreview.Checked = DesignerSettings.Current.ViewLivePreview

            ' The two lines below set Live Preview and Layout Editor from the single
            ' ViewLivePreview flag, so at most one of the two starts checked. With ViewLivePreview
            ' False, Layout Editor is checked and Live Preview is not; a disabled button is never
            ' checked.
            tbbLivePreview.Checked = tbbLivePreview.Enabled And DesignerSettings.Current.ViewLivePreview
            tbbDesignMode.Checked = tbbDesignMode.Enabled And Not DesignerSettings.Current.ViewLivePreview

            tbbSep4 = New System.Windows.Forms.ToolStripSeparator()
            objMainToolbar.Items.Add(tbbSep4)

            'TOOLBAR: Build
            tbbBuild = New System.Windows.Forms.ToolStripButton()
            tbbBuild.TextImageRelation = Windows.Forms.TextImageRelation.ImageAboveText
            tbbBuild.ImageIndex = 4
            tbbBuild.Text = "Build"
            objMainToolbar.Items.Add(tbbBuild)

            'TOOLBAR: Run
            tbbRun = New System.Windows.Forms.ToolStripButton()
            tbbRun.TextImageRelation = Windows.Forms.TextImageRelation.ImageAboveText
            tbbRun.ImageIndex = 5
            tbbRun.Text = "Run"
            objMainToolbar.Items.Add(tbbRun)

            tbbRunMenu = New System.Windows.Forms.ToolStripDropDownButton()
            tbbRunMenu.DisplayStyle = ToolStripItemDisplayStyle.Image
            tbbRunMenu.ShowDropDownArrow = False
            tbbRunMenu.ImageIndex = 17
            ' The Run arrow uses the same triangle trick as the other drop-downs; the click
            ' handler below opens its DropDown.
            objMainToolbar.Items.Add(tbbRunMenu)
            'Fill the list with launch choices
            SetupRunButtonContextMenu()

            'TOOLBAR: Deploy
            tbbDeploy = New System.Windows.Forms.ToolStripButton()
            tbbDeploy.TextImageRelation = Windows.Forms.TextImageRelation.ImageAboveText
            tbbDeploy.ImageIndex = 19
            tbbDeploy.Text = "Deploy"

            'TOOLBAR: Visual Studio
            tbbSep5 = New System.Windows.Forms.ToolStripSeparator()
            objMainToolbar.Items.Add(tbbSep5)

            tbbVisualStudio = New System.Windows.Forms.ToolStripButton()
            tbbVisualStudio.TextImageRelation = Windows.Forms.TextImageRelation.ImageAboveText
            tbbVisualStudio.ImageIndex = 16
            tbbVisualStudio.Text = "Visual Studio"
            objMainToolbar.Items.Add(tbbVisualStudio)

            ' Code Docs uses index 22, the last image added to the list.
            tbbDocumentation = New System.Windows.Forms.ToolStripButton
            tbbDocumentation.TextImageRelation = Windows.Forms.TextImageRelation.ImageAboveText
            tbbDocumentation.Text = "Code Docs"
            tbbDocumentation.ToolTipText = "View Documentation"
            tbbDocumentation.ImageIndex = 22
            tbbDocumentation.Visible = True

            objMainToolbar.Items.Add(tbbDocumentation)

            'TOOLBAR: Separator
            tbbSep7 = New System.Windows.Forms.ToolStripSeparator()
            objMainToolbar.Items.Add(tbbSep7)

            tbbSecurityEnabled = New System.Windows.Forms.ToolStripButton()
            tbbSecurityEnabled.TextImageRelation = Windows.Forms.TextImageRelation.ImageAboveText
            tbbSecurityEnabled.Text = "Security: Off"
            tbbSecurityEnabled.Visible = False

            tbbSep10 = New System.Windows.Forms.ToolStripSeparator()
            objMainToolbar.Items.Add(tbbSecurityEnabled)
            ' tbbSep9 is created here but added only after the Redo button below, so it separates
            ' the Save, Undo and Redo buttons from Back and Forward.
            tbbSep9 = New System.Windows.Forms.ToolStripSeparator()

            tbbSave = New System.Windows.Forms.ToolStripButton()
            tbbSave.TextImageRelation = Windows.Forms.TextImageRelation.ImageAboveText
            tbbSave.ImageIndex = 2
            tbbSave.Text = "Save"
            objMainToolbar.Items.Add(tbbSave)

            tbbUndo = New System.Windows.Forms.ToolStripButton()
            tbbUndo.TextImageRelation = Windows.Forms.TextImageRelation.ImageAboveText
            tbbUndo.ImageIndex = 14
            tbbUndo.Text = "Undo"
            objMainToolbar.Items.Add(tbbUndo)

            'TOOLBAR Redo
            tbbRedo = New System.Windows.Forms.ToolStripButton()
            tbbRedo.TextImageRelation = Windows.Forms.TextImageRelation.ImageAboveText
            tbbRedo.ImageIndex = 15
            tbbRedo.Text = "Redo"
            objMainToolbar.Items.Add(tbbRedo)

            objMainToolbar.Items.Add(tbbSep9)

            ' Back and Forward load this image once and pass it to GetSubImage with indexes 60 and
            ' 61 and a 16 by 16 size.
            Dim bmpStandard As Image = LoadImageResource("Standard16.gif")

            'TOOLBAR Back
            tbbBack = New System.Windows.Forms.ToolStripButton()
            tbbBack.TextImageRelation = Windows.Forms.TextImageRelation.ImageAboveText
            tbbBack.Image = Me.GetSubImage(bmpStandard, 60, New Size(16, 16))
            tbbBack.Text = "Back"
            objMainToolbar.Items.Add(tbbBack)

            'TOOLBAR Forward
            tbbForward = New System.Windows.Forms.ToolStripButton()
            tbbForward.TextImageRelation = Windows.Forms.TextImageRelation.ImageAboveText
            tbbForward.Image = Me.GetSubImage(bmpStandard, 61, New Size(16, 16))

            tbbForward.Text = "Forward"
            objMainToolbar.Items.Add(tbbForward)

            'TOOLBAR: Separator
            tbbSep8 = New System.Windows.Forms.ToolStripSeparator()
            objMainToolbar.Items.Add(tbbSep8)

            ' The count button must exist before UpdateToolBarBuildCount runs, because that method
            ' writes its Text, Visible, Enabled and BackColor. The Visible = False that follows
            ' leaves the button hidden until a later UpdateToolBarBuildCount call runs.
            tbbCountbuild = New System.Windows.Forms.ToolStripButton()
            UpdateToolBarBuildCount(0)

            tbbCountbuild.Visible = False
            tbbCountbuild.DisplayStyle = ToolStripItemDisplayStyle.Text
            objMainToolbar.Items.Add(tbbCountbuild)

            ' Tooltips are written last because UpdateToolBarToolTips touches nearly every button
            ' field. Any ToolTipText set above is replaced by its text.
            UpdateToolBarToolTips()

            InitializeMainToolBarSearchPanel()
        End Sub

        ''' <summary>
        ''' Opens a modeless documentation viewer that hosts a codeTelescopeUserControl. Insert Code
        ''' and Expand are hidden so the control serves only for reading. The caption names the
        ''' selected tree node, when there is one.
        ''' </summary>
        Private Sub tbbDocumentation_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles tbbDocumentation.Click
            If ContextManager.IsUILocked Then
                Return
            End If
            ContextManager.SaveContext = ContextManager.SaveState.Disabled
            ' The caption read from Instance here is written back to Me.Text after the dialog is
            ' shown, so the main caption ends as it was read.
            Dim currentText As String = Instance.Text

            Dim helpUserControl As New codeTelescopeUserControl(True)
            helpUserControl.btnInsertCode.Visible = False
            helpUserControl.btnExpand.Visible = False
            helpUserControl.SetTelescopeTabSelected()
            helpUserControl.tabsNavigator.NavigatorMode = ComponentFactory.Krypton.Navigator.NavigatorMode.Group

            Dim docDialog As CodeDocDialog
            docDialog = New CodeDocDialog(helpUserControl)
            ' Uses the selected node's text in the caption when objTreeView has a selected node.
            If Me.objTreeView.SelectedNode IsNot Nothing Then
                docDialog.Text = Me.objTreeView.SelectedNode.Text & " - Code Documentation Viewer"
            Else
                docDialog.Text = "Code Documentation Viewer"
            End If
            ' The icon is read from MainForm's own resources under "$this.Icon", so the viewer
            ' shows the same icon as the main window.
            Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(MainForm))

            docDialog.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
            docDialog.BringToFront()
            ' Show rather than ShowDialog, so the viewer does not block the main form.
            ' BringToFront is called before and after showing, to bring the new window to the
            ' front.
            docDialog.Show()
            docDialog.BringToFront()
            ' The position depends only on this form's size and not on its location, and uses
            ' integer division. For example, Height 900 and Width 1200 give Top 150 and Left 300.
            docDialog.Top = Me.Height \ 6
            docDialog.Left = Me.Width \ 4
            Me.Text = currentText

        End Sub

        ''' <summary>
        ''' Friend so that it can be called again after settings change. The Run tooltip reflects
        ''' GenerateOnRun at the time of the call, so a later change to that setting shows only
        ''' after this method runs again.
        ''' </summary>
        Friend Sub UpdateToolBarToolTips()
            tbbNew.ToolTipText = "Create new web page"
            tbbNewMenu.ToolTipText = "Add different types of web pages or controls to the current application"
            tbbOpenApplication.ToolTipText = "Open application"
            tbbSave.ToolTipText = "Save changes"
            tbbRefreshTree.ToolTipText = "Refresh Application Explorer and database connections"
            'set build toolbar tooltip
            tbbBuild.ToolTipText = "Build application"
            If DesignerSettings.Current.GenerateOnRun Then
                tbbRun.ToolTipText = "Build and Run application"
            Else
                tbbRun.ToolTipText = "Run application"
            End If
            'specifically for runbutton menu
            tbbRunMenu.ToolTipText = "Choose what to Run"
            tbbVisualStudio.ToolTipText = "Open current application in Microsoft Visual Studio"
            tbbDeploy.ToolTipText = "Install application onto other server"
            tbbUndo.ToolTipText = "Undo last operation"
            tbbRedo.ToolTipText = "Redo last operation"
            tbbForward.ToolTipText = "Navigate Forward"
            tbbBack.ToolTipText = "Navigate Backward"
            tbbCountbuild.ToolTipText = "Trial Limit Builds Used"
            tbbSecurityEnabled.ToolTipText = "Switch On Security"
        End Sub

        'TOOLBAR code added for trial version limiting builds
        Friend Sub UpdateToolBarBuildCount(ByVal num As Integer)
            ' The limit comes from the license feature table. The badge is shown only when at
            ' least one build is recorded and the license is a trial; otherwise it is hidden and
            ' the method returns before touching its text or color.
            Dim limit As Integer = LicenseFeatures.GetFreeLimitValue(LimitType.Builds)
            If ActivationClient.BuildNum > 0 AndAlso LicenseManager.IsTrial(Nothing) Then
                tbbCountbuild.Visible = True
                tbbCountbuild.Enabled = True
            Else
                tbbCountbuild.Visible = False
                Exit Sub
            End If


            ' The "of limit" part is added only while BuildNum has not passed the limit. With
            ' BuildNum 12 and limit 50 the text is "12 of 50" over "Builds Used"; with BuildNum 55
            ' it is just "55" over "Builds Used".
            Dim str As String = ActivationClient.BuildNum.ToString
            If ActivationClient.BuildNum <= limit Then
                str = str & " of " & limit
            End If
            tbbCountbuild.Text = str & vbNewLine & "Builds Used"
            ' The color follows the num argument, not BuildNum. With limit 50, num 50 or more is
            ' red, 30 to 49 is yellow (the last twenty builds), and 29 or less is green, so the
            ' initial call with 0 shows green.
            If num > limit - 1 Then
                tbbCountbuild.BackColor = Color.Red
            ElseIf num > limit - 21 Then
                tbbCountbuild.BackColor = Color.Yellow
            Else
                tbbCountbuild.BackColor = Color.LightGreen
            End If
        End Sub

        Private Sub tbbNew_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles tbbNew.Click
            If ContextManager.IsUILocked Then
                Return
            End If
            ' No new page is started while another dialog is open.
            If Me.DialogIsOpen Then
                Exit Sub
            End If
            ' The New menu is rebuilt from the tree view and attached as the arrow's drop-down
            ' before the search. If objTreeView is Nothing, the items already attached are
            ' searched instead.
            If Not IsNothing(objTreeView) Then
                objTreeView.PopulatePagesToolbarMenu(Me.ContextMenuNew)

                tbbNewMenu.DropDown = CType(Me.ContextMenuNew, Windows.Forms.ToolStripDropDown)
            End If


            ' The first menu item whose shortcut is exactly Ctrl+N is clicked, so the plain New
            ' Page button does the same as that menu entry. If no item has that shortcut, the
            ' click does nothing.
            For Each obj As ToolStripItem In tbbNewMenu.DropDownItems
                If TypeOf obj Is ToolStripMenuItem Then

                    Dim item As ToolStripMenuItem = CType(obj, ToolStripMenuItem)

                    If item.ShortcutKeys = (Keys.Control Or Keys.N) Then
                        item.PerformClick()
                        Return
                    End If
                End If
            Next
        End Sub

        ''' <summary>
        ''' Handled on MouseDown rather than Click, so the menu is rebuilt by
        ''' SetupNewButtonContextMenu and opened as soon as the button is pressed.
        ''' </summary>
        Private Sub tbbNewMenu_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles tbbNewMenu.MouseDown
            If ContextManager.IsUILocked Then
                Return
            End If
            SetupNewButtonContextMenu()
            tbbNewMenu.ShowDropDown()
        End Sub


        Friend Sub tbbNewApplication_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles tbbNewApplication.Click
            If ContextManager.IsUILocked Then
                Return
            End If
            ' Forwards to the File menu handler with Nothing as the event arguments. The toolbar
            ' handlers below forward in the same way.
            miFile_New_Application_Click(sender, Nothing)
        End Sub

        Private Sub tbbOpenApplication_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles tbbOpenApplication.Click
            If ContextManager.IsUILocked Then
                Return
            End If
            miFile_OpenApplication_Click(sender, Nothing)
        End Sub

        Private Sub tbbSave_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles tbbSave.Click
            If ContextManager.IsUILocked Then
                Return
            End If
            miFile_Save_Click(sender, Nothing)
        End Sub

        Private Sub tbbRefreshTree_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles tbbRefreshTree.Click
            If ContextManager.IsUILocked Then
                Return
            End If
            miView_Refresh_Click(sender, Nothing)
        End Sub

        ''' <summary>
        ''' SaveBlockEditor runs before the view changes, so pending edits are kept before Live
        ''' Preview takes over. The toolbar checks are then copied from the View menu items, which
        ''' the menu handler has just updated.
        ''' </summary>
        Friend Sub tbbLivePreview_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles tbbLivePreview.Click
            If ContextManager.IsUILocked Then
                Return
            End If
            SaveBlockEditor()
            miView_LivePreview_Click(sender, Nothing)
            tbbDesignMode.Checked = tbbDesignMode.Enabled And miView_DesignMode.Checked
            tbbLivePreview.Checked = tbbLivePreview.Enabled And miView_LivePreview.Checked

            ' Switching to Live Preview clears the Databases mode in both the toolbar and the menu
            ' but leaves it enabled, then stores Live Preview as the current view.
            tbbTableAndFields.Checked = False
            tbbTableAndFields.Enabled = True
            Me.miView_TablesAndFields.Checked = False
            Me.miView_TablesAndFields.Enabled = True
            DesignerSettings.Current.ViewTablesAndFields = False
            DesignerSettings.Current.ViewLivePreview = True
        End Sub

        ''' <summary>
        ''' Same pattern as Live Preview, without SaveBlockEditor: the menu handler sets the menu
        ''' checks, the toolbar mirrors them, Databases is cleared, and ViewLivePreview is stored as
        ''' False.
        ''' </summary>
        Friend Sub tbbDesignMode_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles tbbDesignMode.Click
            If ContextManager.IsUILocked Then
                Return
            End If
            miView_DesignMode_Click(sender, Nothing)
            tbbDesignMode.Checked = tbbDesignMode.Enabled And miView_DesignMode.Checked
            tbbLivePreview.Checked = tbbLivePreview.Enabled And miView_LivePreview.Checked

            tbbTableAndFields.Checked = False
            tbbTableAndFields.Enabled = True
            Me.miView_TablesAndFields.Checked = False
            Me.miView_TablesAndFields.Enabled = True
            DesignerSettings.Current.ViewTablesAndFields = False
            DesignerSettings.Current.ViewLivePreview = False

        End Sub

        ''' <summary>
        ''' Handles both the toolbar button and the View menu item. CheckOnClick has already toggled
        ''' the button before this runs, so Checked is forced to True, and a second click keeps
        ''' Databases selected instead of unchecking it.
        ''' </summary>
        Private Sub tbbTableAndFields_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles tbbTableAndFields.Click, miView_TablesAndFields.Click

            If ContextManager.IsUILocked Then
                Return
            End If
            ' The database tab is shown first, then the other two view modes are unchecked but
            ' left enabled, and the choice is stored in the settings.
            objTreeView.ShowDatabaseTab()
            tbbDesignMode.Enabled = True
            tbbDesignMode.Checked = False
            miView_DesignMode.Checked = False
            miView_DesignMode.Enabled = True
            tbbLivePreview.Enabled = True
            tbbLivePreview.Checked = False
            miView_LivePreview.Checked = False
            miView_LivePreview.Enabled = True
            tbbTableAndFields.Checked = True
            tbbTableAndFields.Enabled = True
            Me.miView_TablesAndFields.Checked = True
            Me.miView_TablesAndFields.Enabled = True

            DesignerSettings.Current.ViewTablesAndFields = True
            DesignerSettings.Current.ViewLivePreview = False
        End Sub

        Private Sub tbbBuild_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles tbbBuild.Click
            If ContextManager.IsUILocked Then
                Exit Sub
            End If
            miBuild_Build_Click(sender, Nothing)
        End Sub

        Private Sub tbbRun_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tbbRun.Click
            If ContextManager.IsUILocked Then
                Return
            End If
            miBuild_RunApplication_Click(sender, Nothing)
        End Sub

        'TOOLBAR Run
        Private Sub tbbRunMenu_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tbbRunMenu.Click
            If ContextManager.IsUILocked Then
                Exit Sub
            End If
            ' The drop-down opens at the toolbar's Location shifted down 22 pixels, with the point
            ' given relative to objMainToolbar; a toolbar at (0, 25) gives the point (0, 47).
            tbbRunMenu.DropDown.Show(objMainToolbar, New Point(objMainToolbar.Location.X, objMainToolbar.Location.Y + 22))
        End Sub

        Private Sub tbbVisualStudio_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles tbbVisualStudio.Click
            If ContextManager.IsUILocked Then
                Exit Sub
            End If
            'TOOLBAR: Visual studio
            If Instance.PromptForVisualStudio Then
                Dim BuildVS As String = VS2005SolutionFile.GetVSVersion().ToString()
                Dim CopyUserFile As Boolean = False

                'If this is first time (in this project), then check if user has an installed version matching the framework version.
                Dim buildVersion As DesignerSettings.WhichFrameworkVersion = AppInfoSettings.Current.GetFrameworkFromString()
                If (buildVersion = DesignerSettings.WhichFrameworkVersion.v4_0 AndAlso Not String.IsNullOrEmpty(BuildVS) AndAlso BuildVS = "VS2010" AndAlso SharedUtils.IsVS2010Installed(0)) Then
                    CopyUserFile = True
                ElseIf (buildVersion = DesignerSettings.WhichFrameworkVersion.v4_5 AndAlso Not String.IsNullOrEmpty(BuildVS) AndAlso BuildVS = "VS2012" AndAlso SharedUtils.IsVS2012Installed()) Then
                    CopyUserFile = True
                End If


                If CopyUserFile Then
                    Dim strMsg As New System.Text.StringBuilder
                    strMsg.Append("Visual Studio will prompt you to upgrade your application's .NET Framework version. Upgrading .NET Framework version in Visual Studio can have unexpected results. If you plan to upgrade the Framework, please do it in GalvaVik Designer Application Wizard.")
                    MessageBox.Show(strMsg.ToString, "Open Application in Visual Studio", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Instance.PromptForVisualStudio = False
                End If
            End If
            ' The IDE is launched on every click that passes the UI lock, whether or not the
            ' notice was shown.
            LaunchVisualStudio()
        End Sub

        Private Sub tbbDeploy_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles tbbDeploy.Click
            If ContextManager.IsUILocked Then
                Exit Sub
            End If
            'TOOLBAR: Deploy
            miDeploy_DeploymentWizard_Click(sender, Nothing)
        End Sub

        ''' <summary>
        ''' Flips the SecurityDisabled app setting in the web config and makes the button label,
        ''' tooltip, image and View menu check show the new state. The label names the result: a
        ''' stored True is replaced by False and the label reads "Security: On".
        ''' </summary>
        Private Sub tbbSecurityEnabled_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles tbbSecurityEnabled.Click
            If ContextManager.IsUILocked Then
                Exit Sub
            End If
            Dim webConfig As New WebConfigSettings(False)
            Dim enableSecurity As Boolean = False
            If webConfig IsNot Nothing Then
                Dim img As Image = LoadImageResource("Standard16.gif")
                Dim enableSecuritySetting As AppSettingsItem = webConfig.GetAppSetting(BaseClasses.Configuration.ApplicationSettings.ConfigurationKey.SecurityDisabled)
                ' A missing, empty or unparsable SecurityDisabled value counts as False and takes the
                ' Else branch, which writes True.
                If enableSecuritySetting IsNot Nothing AndAlso enableSecuritySetting.Value <> "" AndAlso Boolean.TryParse(enableSecuritySetting.Value, enableSecurity) AndAlso enableSecurity Then
                    tbbSecurityEnabled.Text = "Security: On"
                    Me.miView_SecurityEnabled.Checked = True
                    tbbSecurityEnabled.ToolTipText = "Switch Off Security"
                    ' Both images come from the Standard16.gif sheet: index 53 for the On state
                    ' and index 63 for the Off state.
                    tbbSecurityEnabled.Image = Me.GetSubImage(img, 53, New Size(16, 16))
                    webConfig.SetAppSetting(BaseClasses.Configuration.ApplicationSettings.ConfigurationKey.SecurityDisabled, Boolean.FalseString)
                Else
                    tbbSecurityEnabled.Text = "Security: Off"
                    Me.miView_SecurityEnabled.Checked = False
                    tbbSecurityEnabled.ToolTipText = "Switch On Security"
                    tbbSecurityEnabled.Image = Me.GetSubImage(img, 63, New Size(16, 16))
                    webConfig.SetAppSetting(BaseClasses.Configuration.ApplicationSettings.ConfigurationKey.SecurityDisabled, Boolean.TrueString)
                End If
                ' The new value is saved right away, so each click writes the config file.
                webConfig.Save(False)
            End If

        End Sub

        Private Sub tbbUndo_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles tbbUndo.Click
            If ContextManager.IsUILocked Then
                Return
            End If
            ' Undo and Redo act through the Edit menu items' PerformClick, so they run that menu's
            ' handlers.
            miEdit_Undo.PerformClick()
        End Sub

        Private Sub tbbRedo_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles tbbRedo.Click
            If ContextManager.IsUILocked Then
                Return
            End If
            miEdit_Redo.PerformClick()
        End Sub

        Private Sub tbbBack_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tbbBack.Click
            If ContextManager.IsUILocked Then
                Return
            End If
            ' Back and Forward do nothing when no design-and-preview page is current.
            If Instance.CurrentDesignAndPreviewPage IsNot Nothing Then
                Instance.CurrentDesignAndPreviewPage.NavigateBack()
            End If

        End Sub

        Private Sub tbbForward_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tbbForward.Click
            If ContextManager.IsUILocked Then
                Return
            End If
            If Instance.CurrentDesignAndPreviewPage IsNot Nothing Then
                Instance.CurrentDesignAndPreviewPage.NavigateForward()
            End If
        End Sub


        Private Sub tbbCountbuild_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tbbCountbuild.Click
            If ContextManager.IsUILocked Then
                Return
            End If
            ' The message uses the same limit and BuildNum values as the badge text, so the dialog
            ' and the toolbar show the same counts.
            Dim msg As String = "GalvaVik Designer Trial Edition is limited to "
            msg = msg & LicenseFeatures.GetFreeLimitValue(LicenseFeatures.LimitType.Builds)
            msg = msg & " builds. After this limit is reached you may continue to build"
            msg = msg & " applications created using one of our sample databases."
            msg = msg & " So far you have used " & ActivationClient.BuildNum & " builds."
            msg = msg & vbNewLine & vbNewLine
            msg = msg & "Want unlimited builds? " & vbNewLine

            msg = msg & "Upgrade now at http://www.galvavik.com/buy"

            MessageBox.Show(msg, "Trial Edition Build Count")

        End Sub

    End Class
End Namespace
