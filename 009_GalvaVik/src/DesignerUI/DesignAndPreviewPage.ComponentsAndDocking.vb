' Builds the design-and-preview page's control tree, then wraps the preview area in a DotNetMagic
' docking manager that hosts the block editor's toolbox and property sheet as right-docked
' palettes. InitializeDockingManager needs the controls made by InitializeComponent and an
' assigned blockEditor, so it must run after both. It places the palettes, matches their
' visibility to the main form's View menu checks, then applies a saved or default layout from the
' designer folder. The objDockingManagerProgrammedHide flag is shared with the ContentShown and
' ContentHidden handlers so that hides done by code leave the menu checks alone.
Option Strict On
Imports GalvaVik.Designer
Imports System.IO

Namespace DesignerUI
Partial Friend Class DesignAndPreviewPage
    Inherits System.Windows.Forms.UserControl

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim standardImage As System.Drawing.Image = Main.MainForm.LoadImageResource("Standard16.gif")
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(DesignAndPreviewPage))
        Me.MainPanel = New System.Windows.Forms.Panel
        Me.DockingPanel = New System.Windows.Forms.Panel
        Me.PreviewPanel = New System.Windows.Forms.Panel
        Me.MobilePreviewImage = New System.Windows.Forms.Button
        Me.pnlToolStrip = New System.Windows.Forms.Panel
        Me.pnlTopControl = New System.Windows.Forms.Panel
        Me.pnlTopLiveControl = New System.Windows.Forms.Panel
        Me.BlankPanel = New System.Windows.Forms.Panel
        Me.DropdownPanel = New System.Windows.Forms.Panel
        Me.BlankPanelLinkMessage = New System.Windows.Forms.LinkLabel
        Me.tbbSep3 = New System.Windows.Forms.ToolStripSeparator
        Me.btnToolStrip = New System.Windows.Forms.ToolStrip
        Me.btnStop = New System.Windows.Forms.Button
        Me.btnPreview = New System.Windows.Forms.Button
        Me.btnZoomStrip = New System.Windows.Forms.ToolStrip
        Me.ToolTip1 = New System.Windows.Forms.ToolTip()
        Me.lblURL = New System.Windows.Forms.Label
        Me.lblPageSection = New System.Windows.Forms.Label
        Me.txtURL = New System.Windows.Forms.TextBox
        Me.pbBar1 = New System.Windows.Forms.ProgressBar
        Me.BlockEditPanel = New System.Windows.Forms.Panel
        Me.VBrowser = New GalvaVik.DesignerUI.VirtualBrowser
        Me.BreadCrumbCF = New ComponentFactory.Krypton.Toolkit.KryptonBreadCrumb
        Me.indicator = New ZoomIndicator
        Me.DropDownNavigationList = New GalvaVik.DesignerUI.QuickNavigationList
        Me.KryptonManager = New ComponentFactory.Krypton.Toolkit.KryptonManager()
        Me.PreviewTitleBar = New Crownwood.DotNetMagic.Controls.TitleBar
        Me.DropdownPanel.SuspendLayout()
        Me.PreviewTitleBar.SuspendLayout()
        Me.MainPanel.SuspendLayout()
        Me.DockingPanel.SuspendLayout()
        Me.PreviewPanel.SuspendLayout()
        Me.MobilePreviewImage.SuspendLayout()
        Me.pnlToolStrip.SuspendLayout()
        Me.pnlTopControl.SuspendLayout()
        Me.pnlTopLiveControl.SuspendLayout()
        Me.BlockEditPanel.SuspendLayout()
        Me.BlankPanel.SuspendLayout()
        Me.SuspendLayout()
        '
        'KryptonManager
        '
        Me.KryptonManager.GlobalApplyToolstrips = False
        '
        'MainPanel
        '
        Me.MainPanel.Controls.Add(Me.DockingPanel)
        Me.MainPanel.Controls.Add(Me.pnlTopControl)
        Me.MainPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.MainPanel.Location = New System.Drawing.Point(0, 0)
        Me.MainPanel.Name = "MainPanel"
        Me.MainPanel.Size = New System.Drawing.Size(1281, 573)
        Me.MainPanel.TabIndex = 0
        '
        'DockingPanel
        '
        Me.DockingPanel.Location = New System.Drawing.Point(0, 33)
        Me.DockingPanel.Size = New System.Drawing.Size(1281, 540)
        Me.DockingPanel.Anchor = System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Top
        Me.DockingPanel.Name = "DockingPanel"
        Me.DockingPanel.TabIndex = 35
        '
        'PreviewPanel
        '
        Me.PreviewPanel.Controls.Add(Me.BlankPanel)
        Me.PreviewPanel.Location = New System.Drawing.Point(0, 0)
        Me.PreviewPanel.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.PreviewPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PreviewPanel.Name = "PreviewPanel"
        Me.PreviewPanel.Size = New System.Drawing.Size(1050, 528)
        Me.PreviewPanel.TabIndex = 4
        Me._originalBackgroundColor = Me.PreviewPanel.BackColor
        '
        'PreviewImage
        '
        Me.MobilePreviewImage.Dock = System.Windows.Forms.DockStyle.None
        Me.MobilePreviewImage.Image = Main.MainForm.LoadImageResource("MobileLivePreviewPortrait.gif")
        Me.MobilePreviewImage.Name = "PreviewImage"
        Me.MobilePreviewImage.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.MobilePreviewImage.Visible = False
        Me.MobilePreviewImage.BackColor = System.Drawing.Color.Black
        Me.MobilePreviewImage.ForeColor = System.Drawing.Color.Black
        '
        'PreviewTitleBar
        '
        Me.PreviewTitleBar.Style = Crownwood.DotNetMagic.Common.VisualStyle.Office2003
        Me.PreviewTitleBar.BackColor = System.Drawing.SystemColors.ControlDark
        Me.PreviewTitleBar.GradientActiveColor = System.Drawing.SystemColors.ControlDark
        Me.PreviewTitleBar.InactiveBackColor = System.Drawing.SystemColors.ControlDark
        Me.PreviewTitleBar.ForeColor = System.Drawing.SystemColors.ControlText
        Me.PreviewTitleBar.InactiveForeColor = System.Drawing.SystemColors.ControlText
        Me.PreviewTitleBar.GradientDirection = CType(180, Crownwood.DotNetMagic.Controls.GradientDirection)
        Me.PreviewTitleBar.GradientDirection = CType(-1, Crownwood.DotNetMagic.Controls.GradientDirection)
        Me.PreviewTitleBar.GradientColoring = CType(4, Crownwood.DotNetMagic.Controls.GradientColoring)
        Me.PreviewTitleBar.Active = True
        Me.PreviewTitleBar.Dock = System.Windows.Forms.DockStyle.Top
        Me.PreviewTitleBar.Size = New System.Drawing.Size(1050, 22)
        Me.PreviewTitleBar.TabIndex = 36
        Me.PreviewTitleBar.Text = LivePreview
        Me.PreviewTitleBar.ActAsButton = Crownwood.DotNetMagic.Controls.ActAsButton.None
        Me.PreviewTitleBar.Visible = False
        '
        'BlankPanel
        '
        Me.BlankPanel.Controls.Add(Me.BlankPanelLinkMessage)
        Me.BlankPanel.Location = New System.Drawing.Point(0, 0)
        Me.BlankPanel.Name = "BlankPanel"
        Me.BlankPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.BlankPanel.TabIndex = 14
        Me.BlankPanel.Visible = False
        '
        'BlankPanelLinkMessage
        '
        Me.BlankPanelLinkMessage.AutoSize = True
        Me.BlankPanelLinkMessage.Location = New System.Drawing.Point(48, 42)
        Me.BlankPanelLinkMessage.Name = "BlankPanelLinkMessage"
        Me.BlankPanelLinkMessage.Size = New System.Drawing.Size(59, 13)
        Me.BlankPanelLinkMessage.TabIndex = 1
        Me.BlankPanelLinkMessage.TabStop = True
        Me.BlankPanelLinkMessage.Text = "LinkLabel1"
        '
        'DropdownPanel
        '
        Me.DropdownPanel.Location = New System.Drawing.Point(0, 0)
        Me.DropdownPanel.Size = New System.Drawing.Size(500, BlockEditPanelYCoOrdinate)
        Me.DropdownPanel.Name = "DropdownPanel"
        Me.DropdownPanel.Dock = System.Windows.Forms.DockStyle.Top
        Me.DropdownPanel.TabIndex = 14
        '
        'btnToolStrip
        '
        Me.btnToolStrip.Dock = System.Windows.Forms.DockStyle.Fill
        Me.btnToolStrip.Location = New System.Drawing.Point(0, 0)
        Me.btnToolStrip.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.btnToolStrip.TabIndex = 12
        '
        'pnlToolStrip
        '
        Me.pnlToolStrip.Location = New System.Drawing.Point(0, 0)
        Me.pnlToolStrip.Size = New System.Drawing.Size(160, 39)
        Me.pnlToolStrip.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.pnlToolStrip.Controls.Add(Me.btnToolStrip)
        '
        'pnlTopControl
        '
        Me.pnlTopControl.Location = New System.Drawing.Point(0, 0)
        Me.pnlTopControl.Size = New System.Drawing.Size(1281, 39)
        Me.pnlTopControl.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pnlTopControl.Name = "TopControl"
        Me.pnlTopControl.Controls.Add(Me.pnlTopLiveControl)
        Me.pnlTopControl.Controls.Add(Me.pnlToolStrip)
        '
        'DropdownPanel
        '
        Me.DropdownPanel.Controls.Add(Me.lblPageSection)
        Me.DropdownPanel.Controls.Add(Me.DropDownNavigationList)
        Me.PreviewPanel.Controls.Add(Me.DropdownPanel)
        '
        'BreadCrumbCF
        '
        Me.BreadCrumbCF.Location = New System.Drawing.Point(0, 7)
        Me.BreadCrumbCF.Size = New System.Drawing.Size(800, 30)
        Me.BreadCrumbCF.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.BreadCrumbCF.Name = "BreadCrumbCF"
        Me.BreadCrumbCF.CrumbButtonStyle = CType(4, ComponentFactory.Krypton.Toolkit.ButtonStyle)
        Me.BreadCrumbCF.ControlBackStyle = CType(36, ComponentFactory.Krypton.Toolkit.PaletteBackStyle)
        Me.BreadCrumbCF.DropDownNavigation = True
        Me.BreadCrumbCF.Enabled = True
        Me.BreadCrumbCF.PaletteMode = CType(1, ComponentFactory.Krypton.Toolkit.PaletteMode)
        '
        'indicator
        '
        Me.indicator.Location = New System.Drawing.Point(36, 28)
        Me.indicator.Size = New System.Drawing.Size(814, 10)
        Me.indicator.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.indicator.Name = "PageZoomIndicator"
        Me.indicator.Enabled = True
        '
        'DropDownNavigationList
        '
        Me.DropDownNavigationList.Location = New System.Drawing.Point(92, 15)
        Me.DropDownNavigationList.Name = "QuickNavigationList"
        Me.DropDownNavigationList.Size = New System.Drawing.Size(245, 25)
        Me.DropDownNavigationList.MinimumSize = New System.Drawing.Size(200, 25)
        Me.DropDownNavigationList.MaximumSize = New System.Drawing.Size(300, 25)
        Me.DropDownNavigationList.TabIndex = 4
        Me.DropDownNavigationList.Enabled = True
        Me.DropDownNavigationList.AutoSize = True
        '
        'pnlTopLiveControl
        '
        Me.pnlTopLiveControl.Location = New System.Drawing.Point(0, 0)
        Me.pnlTopLiveControl.Size = New System.Drawing.Size(1120, 39)
        Me.pnlTopLiveControl.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pnlTopLiveControl.Name = "TopLiveControl"
        Me.pnlTopLiveControl.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlTopLiveControl.Controls.Add(Me.btnStop)
        Me.pnlTopLiveControl.Controls.Add(Me.btnPreview)
        Me.pnlTopLiveControl.Controls.Add(Me.txtURL)
        Me.pnlTopLiveControl.Controls.Add(Me.pbBar1)
        Me.pnlTopLiveControl.Controls.Add(Me.lblURL)
        '
        'lblURL
        '
        Me.lblURL.Location = New System.Drawing.Point(2, 5)
        Me.lblURL.Name = "lblURL"
        Me.lblURL.Size = New System.Drawing.Size(32, 13)
        Me.lblURL.TabIndex = 5
        Me.lblURL.Text = "URL:"
        Me.lblURL.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.lblURL.BackColor = System.Drawing.Color.Transparent
        Me.lblURL.AutoSize = True
        '
        'lblPageSection
        '
        Me.lblPageSection.AutoSize = True
        Me.lblPageSection.Location = New System.Drawing.Point(2, 18)
        Me.lblPageSection.Name = "lblPageSection"
        Me.lblPageSection.Size = New System.Drawing.Size(32, 13)
        Me.lblPageSection.TabIndex = 5
        Me.lblPageSection.Text = "Page section:"
        Me.lblPageSection.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.lblPageSection.BackColor = System.Drawing.Color.Transparent
        '
        'tbbSep3
        '
        '
        'ToolTip1
        '
        Me.ToolTip1.AutoPopDelay = 5000
        Me.ToolTip1.InitialDelay = 500
        Me.ToolTip1.ReshowDelay = 100
        Me.ToolTip1.ShowAlways = True
        Me.ToolTip1.SetToolTip(Me.btnStop, "Stop")
        Me.ToolTip1.SetToolTip(Me.btnPreview, "Refresh")
        Me.ToolTip1.SetToolTip(Me.indicator, "Page zoom level")
        '
        'btnStop
        '
        Me.btnStop.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnStop.BackColor = System.Drawing.Color.Transparent
        Me.btnStop.FlatAppearance.BorderColor = System.Drawing.Color.White
        Me.btnStop.FlatAppearance.BorderSize = 0
        Me.btnStop.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnStop.Image = Main.MainForm.LoadImageResource("LivePreviewStop.gif")
        Me.btnStop.ImageAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.btnStop.Location = New System.Drawing.Point(1090, 3)
        Me.btnStop.Name = "btnStop"
        Me.btnStop.Size = New System.Drawing.Size(22, 22)
        Me.btnStop.TabIndex = 10
        Me.btnStop.UseVisualStyleBackColor = False
        '
        'btnPreview
        '
        Me.btnPreview.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnPreview.BackColor = System.Drawing.Color.Transparent
        Me.btnPreview.FlatAppearance.BorderColor = System.Drawing.Color.White
        Me.btnPreview.FlatAppearance.BorderSize = 0
        Me.btnPreview.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnPreview.Image = Main.MainForm.LoadImageResource("LivePreviewRefresh.gif")
        Me.btnPreview.ImageAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.btnPreview.Location = New System.Drawing.Point(1066, 3)
        Me.btnPreview.Name = "btnPreview"
        Me.btnPreview.Size = New System.Drawing.Size(22, 22)
        Me.btnPreview.TabIndex = 9
        Me.btnPreview.UseVisualStyleBackColor = False
        '
        'txtURL
        '
        Me.txtURL.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtURL.Location = New System.Drawing.Point(36, 5)
        Me.txtURL.Name = "txtURL"
        Me.txtURL.Size = New System.Drawing.Size(1025, 20)
        Me.txtURL.TabIndex = 4
        '
        'pbBar1
        '
        Me.pbBar1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pbBar1.BackColor = System.Drawing.SystemColors.Window
        Me.pbBar1.ForeColor = System.Drawing.Color.Blue
        Me.pbBar1.Location = New System.Drawing.Point(36, 25)
        Me.pbBar1.Name = "pbBar1"
        Me.pbBar1.Size = New System.Drawing.Size(1025, 7)
        Me.pbBar1.Style = System.Windows.Forms.ProgressBarStyle.Continuous
        Me.pbBar1.TabIndex = 7
        Me.pbBar1.Visible = False
        '
        'BlockEditPanel
        '
        Me.BlockEditPanel.BackColor = System.Drawing.SystemColors.Control
        Me.BlockEditPanel.Location = New System.Drawing.Point(0, BlockEditPanelYCoOrdinate)
        Me.BlockEditPanel.Name = "BlockEditPanel"
        Me.BlockEditPanel.Size = New System.Drawing.Size(1131, 528)
        Me.BlockEditPanel.TabIndex = 15
        Me.BlockEditPanel.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.BlockEditPanel.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        '
        'VBrowser
        '
        Me.VBrowser.Dock = DockStyle.Fill
        Me.VBrowser.Location = New System.Drawing.Point(0, 0)
        Me.VBrowser.Name = "AxWebBrowser1"
        Me.VBrowser.Size = New System.Drawing.Size(1131, 550)
        Me.VBrowser.TabIndex = 3
        '
        'DesignAndPreviewPage
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.MainPanel)
        Me.Name = "DesignAndPreviewPage"
        Me.Size = New System.Drawing.Size(1281, 573)
        Me.DropdownPanel.ResumeLayout(False)
        Me.PreviewTitleBar.ResumeLayout(False)
        Me.MainPanel.ResumeLayout(False)
        Me.DockingPanel.ResumeLayout(False)
        Me.PreviewPanel.ResumeLayout(False)
        Me.MobilePreviewImage.ResumeLayout(False)
        Me.pnlToolStrip.ResumeLayout(False)
        Me.pnlTopControl.ResumeLayout(False)
        Me.pnlTopLiveControl.ResumeLayout(False)
        Me.BlockEditPanel.ResumeLayout(False)
        Me.BlankPanel.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    ' Docking related

    Private Sub InitializeDockingManager()
        Me.DockingPanel.Controls.Add(Me.PreviewPanel)
        Me.DockingPanel.Controls.Add(Me.MobilePreviewImage)

        Me._dockingImages = Crownwood.DotNetMagic.Common.ResourceHelper.LoadBitmapStrip(Main.MainForm.Instance.GetType(), "DockingImages.bmp", New System.Drawing.Size(16, 16), New System.Drawing.Point(0, 0))
        ' The manager lays out its contents inside DockingPanel, and PreviewPanel is set as its
        ' inner control just below, which fills the space the palettes leave.
        Me.objMainDockingManager = New Crownwood.DotNetMagic.Docking.DockingManager(DirectCast(Me.DockingPanel, System.Windows.Forms.ScrollableControl), Crownwood.DotNetMagic.Common.VisualStyle.Office2003)
        Me.objMainDockingManager.AutoResize = False

        Me.objMainDockingManager.CaptionFont = New System.Drawing.Font(Me.objMainDockingManager.CaptionFont, System.Drawing.FontStyle.Bold)
        Me.objMainDockingManager.InnerControl = Me.PreviewPanel


        Me.PreviewTitleBar.Font = objMainDockingManager.CaptionFont
        Me.PreviewTitleBar.ForeColor = objMainDockingManager.InactiveTextColor

        Me.toolBoxDockingContent = Me.objMainDockingManager.Contents.Add(Me.blockEditor.TabControl1, "Toolbox", Me._dockingImages, 6)

        Me.toolBoxDockingContent.DisplaySize = New System.Drawing.Size(260, 528)

        Me.propertyDockingContent = Me.objMainDockingManager.Contents.Add(Me.blockEditor.PropertySheet, "Properties", Me._dockingImages, 6)

        Me.propertyDockingContent.DisplaySize = New System.Drawing.Size(260, 528)

        ' These defaults of True apply only when there is no main form instance; in that case the
        ' else branch at 398 shows every palette anyway.
        Dim showToolboxOnStartup As Boolean = True
        Dim showPropertiesOnStartup As Boolean = True


        If Main.MainForm.Instance IsNot Nothing Then
            showToolboxOnStartup = Main.MainForm.Instance.miView_Toolbox.Checked
            showPropertiesOnStartup = Main.MainForm.Instance.miView_Property.Checked
        End If


        ' The layout depends on screen width. At 1440 pixels or wider, each palette is added with
        ' its own DockRight state. On a narrower screen, such as 1366, the property sheet joins
        ' the toolbox window's zone at index 1, so both palettes share one zone.
        If (Screen.PrimaryScreen.Bounds.Width >= 1440) Then
            Dim appendZone As Crownwood.DotNetMagic.Docking.WindowContent
            appendZone = Me.objMainDockingManager.AddContentWithState(Me.propertyDockingContent, Crownwood.DotNetMagic.Docking.State.DockRight)

            Me.objMainDockingManager.AddContentWithState(Me.toolBoxDockingContent, Crownwood.DotNetMagic.Docking.State.DockRight)
        Else
            Dim toolboxWin As Crownwood.DotNetMagic.Docking.WindowContent = Me.objMainDockingManager.AddContentWithState(Me.toolBoxDockingContent, Crownwood.DotNetMagic.Docking.State.DockRight)
            Me.objMainDockingManager.AddContentToZone(Me.propertyDockingContent, toolboxWin.ParentZone, 1)

        End If

        If Main.MainForm.Instance IsNot Nothing Then
            ' A bug in DNM doesn't inform the Docking mgr of the intended state of initially hidden
            ' contents. We need to do the hide explicitly
            ShowHideContent(toolBoxDockingContent, showToolboxOnStartup)
            ShowHideContent(propertyDockingContent, showPropertiesOnStartup)
            ' The checks are written back so the View menu ends up matching the values read at
            ' 381.
            Main.MainForm.Instance.miView_Toolbox.Checked = showToolboxOnStartup
            Main.MainForm.Instance.miView_Property.Checked = showPropertiesOnStartup
        Else
            ' In visual studio, all the palette windows show
            Me.objMainDockingManager.ShowAllContents()
        End If


        ' This runs after both contents are registered, so a loaded layout can override the
        ' positions just chosen.
        Me.LoadDockingConfig()

        'Need this so if we are in live preview and user mouses over the Title Bar
        'the tooltip is shown
        qlToolTip = New Windows.Forms.ToolTip()
        qlToolTip.ShowAlways = True
        qlToolTip.InitialDelay = 100
        qlToolTip.AutoPopDelay = 30000 '30 Seconds before it disappears from view
        qlToolTip.SetToolTip(PreviewTitleBar, GetTooltip())
    End Sub


    Private Sub ApplyBlankPage()
        Me.BlankPanel.Visible = True


        ' The flag is raised before hiding so the ContentHidden handler does not clear the user's
        ' View menu checks. The menu items are also disabled while the blank page is shown.
        Me.objDockingManagerProgrammedHide = True
        Me.objMainDockingManager.HideContent(Me.propertyDockingContent)
        Me.objMainDockingManager.HideContent(Me.toolBoxDockingContent)
        Main.MainForm.Instance.miView_Toolbox.Enabled = False
        Main.MainForm.Instance.miView_Property.Enabled = False

        BlankPanelLinkMessage.Links.Clear()
        BlankPanelLinkMessage.Text = "Additional panels cannot be added to this page."
        Me.objDockingManagerProgrammedHide = False

    End Sub


    Friend Function SaveDockingConfig() As Boolean
        Dim dockingConfigFilePath As String = SharedUtils.GetDesignerPath("", "") & "\Docking3.config"
        ' If there are floating palettes, don't save
        If Not (Me.objMainDockingManager Is Nothing) Then
            ' If any palette is floating, the method returns False and writes nothing, so only
            ' fully docked layouts are saved.
            For Each c As Crownwood.DotNetMagic.Docking.Content In Me.objMainDockingManager.Contents
                If c.IsDocked = False Then
                    Return False
                End If
            Next
        End If

        Me.objMainDockingManager.SaveConfigToFile(dockingConfigFilePath)
        Return True
    End Function

    Private Sub LoadDockingConfig()
        Dim dockingConfigFilePath As String = SharedUtils.GetDesignerPath("", "") & "\Docking3.config"
        ' A saved user layout takes precedence. Otherwise a default file is chosen using the same
        ' 1440-pixel threshold as the code layout.
        If File.Exists(dockingConfigFilePath) Then
            LoadDockingConfig(dockingConfigFilePath)
        Else
            Dim defaultConfigFilePath As String = ""
            If (Screen.PrimaryScreen.Bounds.Width >= 1440) Then
                defaultConfigFilePath = SharedUtils.GetDesignerPath("", "") & "\DefaultDocking3InStack.config"
            Else
                defaultConfigFilePath = SharedUtils.GetDesignerPath("", "") & "\DefaultDocking3OnSide.config"
            End If
            LoadDockingConfig(defaultConfigFilePath)
        End If
    End Sub

    ''' <summary>
    ''' If the file is missing, nothing happens. Any exception from loading is swallowed, which
    ''' leaves the layout built in code in place.
    ''' </summary>
    Private Sub LoadDockingConfig(ByVal configFile As String)
        If File.Exists(configFile) Then
            Try
                If Not Me.objMainDockingManager Is Nothing Then
                    Me.objMainDockingManager.LoadConfigFromFile(configFile)
                End If
            Catch ex As Exception
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Content shown by the user is reflected in the View menu. When
    ''' objDockingManagerProgrammedHide is True, the change is ignored.
    ''' </summary>
    Private Sub objDockingManager_ContentShown(ByVal c As Crownwood.DotNetMagic.Docking.Content, ByVal cea As System.EventArgs) Handles objMainDockingManager.ContentShown
        If c Is Me.toolBoxDockingContent AndAlso Me.objDockingManagerProgrammedHide = False Then
            Main.MainForm.Instance.miView_Toolbox.Checked = True
        End If
        If c Is Me.propertyDockingContent AndAlso Me.objDockingManagerProgrammedHide = False Then
            Main.MainForm.Instance.miView_Property.Checked = True
        End If
    End Sub
    ''' <summary>
    ''' This mirrors ContentShown. Palettes hidden by code while the flag is set keep their menu
    ''' check.
    ''' </summary>
    Private Sub objDockingManager_ContentHidden(ByVal c As Crownwood.DotNetMagic.Docking.Content, ByVal cea As System.EventArgs) Handles objMainDockingManager.ContentHidden
        If c Is Me.toolBoxDockingContent AndAlso Me.objDockingManagerProgrammedHide = False Then
            Main.MainForm.Instance.miView_Toolbox.Checked = False
        End If
        If c Is Me.propertyDockingContent AndAlso Me.objDockingManagerProgrammedHide = False Then
            Main.MainForm.Instance.miView_Property.Checked = False
        End If
    End Sub

End Class
End Namespace
