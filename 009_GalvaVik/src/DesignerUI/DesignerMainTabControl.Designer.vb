Namespace DesignerUI

Partial Class DesignerMainTabControl
    Inherits System.Windows.Forms.UserControl

    Private components As System.ComponentModel.IContainer
    Friend WithEvents tabctrlTabs As Crownwood.DotNetMagic.Controls.TabControl
    Friend WithEvents tabpageStartPage As Crownwood.DotNetMagic.Controls.TabPage
    Friend WithEvents tabPageDesignAndPreview As Crownwood.DotNetMagic.Controls.TabPage
    Friend WithEvents tabPageCodeTelescope As Crownwood.DotNetMagic.Controls.TabPage
    Friend WithEvents imglistTabImages As System.Windows.Forms.ImageList
    Friend WithEvents usrWorkArea As GalvaVik.DesignerUI.ApplicationWorkArea
    Friend WithEvents tabPageClassPage As Crownwood.DotNetMagic.Controls.TabPage
    Friend WithEvents tabPageClassControl As Crownwood.DotNetMagic.Controls.TabPage

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        components = New System.ComponentModel.Container()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(DesignerMainTabControl))
        Me.tabctrlTabs = New Crownwood.DotNetMagic.Controls.TabControl()
        Me.imglistTabImages = New System.Windows.Forms.ImageList(Me.components)
        Me.tabpageStartPage = New Crownwood.DotNetMagic.Controls.TabPage()
        Me.tabPageDesignAndPreview = New Crownwood.DotNetMagic.Controls.TabPage()
        Me.usrWorkArea = New GalvaVik.DesignerUI.ApplicationWorkArea()
        Me.tabPageClassPage = New Crownwood.DotNetMagic.Controls.TabPage()
        Me.tabPageClassControl = New Crownwood.DotNetMagic.Controls.TabPage()
        Me.tabPageCodeTelescope = New Crownwood.DotNetMagic.Controls.TabPage()
        Me.tabctrlTabs.SuspendLayout()
        Me.tabPageDesignAndPreview.SuspendLayout()
        Me.SuspendLayout()
        '
        'tabctrlTabs
        '
        Me.tabctrlTabs.AllowDragReorder = False
        Me.tabctrlTabs.BoldSelectedPage = True
        Me.tabctrlTabs.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tabctrlTabs.IDEPixelArea = False
        Me.tabctrlTabs.ImageList = Me.imglistTabImages
        Me.tabctrlTabs.Location = New System.Drawing.Point(0, 0)
        Me.tabctrlTabs.Name = "tabctrlTabs"
        Me.tabctrlTabs.OfficeDockSides = False
        Me.tabctrlTabs.PositionTop = True
        Me.tabctrlTabs.SelectedIndex = 0
        Me.tabctrlTabs.Size = New System.Drawing.Size(896, 366)
        Me.tabctrlTabs.Style = Crownwood.DotNetMagic.Common.VisualStyle.IDE
        Me.tabctrlTabs.TabIndex = 0
        Me.tabctrlTabs.TabPages.AddRange(New Crownwood.DotNetMagic.Controls.TabPage() {Me.tabpageStartPage, Me.tabPageDesignAndPreview, Me.tabPageClassPage, Me.tabPageClassControl, Me.tabPageCodeTelescope})
        Me.tabctrlTabs.TextTips = True
        Me.tabctrlTabs.ToolTips = True
        Me.tabctrlTabs.HideTabsMode = Crownwood.DotNetMagic.Controls.HideTabsModes.HideAlways
        '
        'imglistTabImages
        '
        Me.imglistTabImages.ImageSize = New System.Drawing.Size(16, 16)
        Me.imglistTabImages.ImageStream = CType(resources.GetObject("imglistTabImages.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.imglistTabImages.TransparentColor = System.Drawing.Color.Transparent
        '
        'tabpageStartPage
        '
        Me.tabpageStartPage.ImageIndex = 0
        Me.tabpageStartPage.InactiveBackColor = System.Drawing.Color.Empty
        Me.tabpageStartPage.InactiveTextBackColor = System.Drawing.Color.Empty
        Me.tabpageStartPage.InactiveTextColor = System.Drawing.Color.Empty
        Me.tabpageStartPage.Location = New System.Drawing.Point(0, 25)
        Me.tabpageStartPage.Name = "tabpageStartPage"
        Me.tabpageStartPage.SelectBackColor = System.Drawing.Color.Empty
        Me.tabpageStartPage.SelectTextBackColor = System.Drawing.Color.Empty
        Me.tabpageStartPage.SelectTextColor = System.Drawing.Color.Empty
        Me.tabpageStartPage.Size = New System.Drawing.Size(896, 341)
        Me.tabpageStartPage.TabIndex = 0
        Me.tabpageStartPage.Title = "Start"
        Me.tabpageStartPage.ToolTip = "Start"
        Me.tabpageStartPage.Visible = False
        '
        'tabPageDesignAndPreview
        '
        Me.tabPageDesignAndPreview.ImageIndex = 0
        Me.tabPageDesignAndPreview.InactiveBackColor = System.Drawing.Color.Empty
        Me.tabPageDesignAndPreview.InactiveTextBackColor = System.Drawing.Color.Empty
        Me.tabPageDesignAndPreview.InactiveTextColor = System.Drawing.Color.Empty
        Me.tabPageDesignAndPreview.Location = New System.Drawing.Point(0, 25)
        Me.tabPageDesignAndPreview.Name = "tabpageDesignAndPreview"
        Me.tabPageDesignAndPreview.SelectBackColor = System.Drawing.Color.Empty
        Me.tabPageDesignAndPreview.Selected = False
        Me.tabPageDesignAndPreview.SelectTextBackColor = System.Drawing.Color.Empty
        Me.tabPageDesignAndPreview.SelectTextColor = System.Drawing.Color.Empty
        Me.tabPageDesignAndPreview.Size = New System.Drawing.Size(896, 341)
        Me.tabPageDesignAndPreview.TabIndex = 1
        Me.tabPageDesignAndPreview.Title = "tabpageDesignAndPreview"
        Me.tabPageDesignAndPreview.ToolTip = "Configure and preview the page"
        Me.tabPageDesignAndPreview.Visible = False
        '
        'usrWorkArea
        '
        Me.usrWorkArea.Dock = System.Windows.Forms.DockStyle.Fill
        Me.usrWorkArea.DockPadding.Left = 0
        Me.usrWorkArea.DockPadding.Right = 0
        Me.usrWorkArea.Location = New System.Drawing.Point(0, 0)
        Me.usrWorkArea.Name = UsrWorkAreaName
        Me.usrWorkArea.Size = New System.Drawing.Size(896, 341)
        Me.usrWorkArea.TabIndex = 0
        '
        'tabPageClassPage
        '
        Me.tabPageClassPage.ForeColor = System.Drawing.SystemColors.ControlText
        Me.tabPageClassPage.InactiveBackColor = System.Drawing.Color.Empty
        Me.tabPageClassPage.InactiveTextBackColor = System.Drawing.Color.Empty
        Me.tabPageClassPage.InactiveTextColor = System.Drawing.Color.Empty
        Me.tabPageClassPage.Location = New System.Drawing.Point(0, 0)
        Me.tabPageClassPage.Name = "tabPageClassPage"
        Me.tabPageClassPage.SelectBackColor = System.Drawing.Color.Empty
        Me.tabPageClassPage.Selected = False
        Me.tabPageClassPage.SelectTextBackColor = System.Drawing.Color.Empty
        Me.tabPageClassPage.SelectTextColor = System.Drawing.Color.Empty
        Me.tabPageClassPage.Size = New System.Drawing.Size(896, 341)
        Me.tabPageClassPage.TabIndex = 3
        Me.tabPageClassPage.Title = ""
        Me.tabPageClassPage.ToolTip = "Page"
        Me.tabPageClassPage.Visible = False
        '
        'tabPageClassControl
        '
        Me.tabPageClassControl.ForeColor = System.Drawing.SystemColors.ControlText
        Me.tabPageClassControl.InactiveBackColor = System.Drawing.Color.Empty
        Me.tabPageClassControl.InactiveTextBackColor = System.Drawing.Color.Empty
        Me.tabPageClassControl.InactiveTextColor = System.Drawing.Color.Empty
        Me.tabPageClassControl.Location = New System.Drawing.Point(0, 25)
        Me.tabPageClassControl.Name = "tabPageClassControl"
        Me.tabPageClassControl.SelectBackColor = System.Drawing.Color.Empty
        Me.tabPageClassControl.Selected = False
        Me.tabPageClassControl.SelectTextBackColor = System.Drawing.Color.Empty
        Me.tabPageClassControl.SelectTextColor = System.Drawing.Color.Empty
        Me.tabPageClassControl.Size = New System.Drawing.Size(896, 341)
        Me.tabPageClassControl.TabIndex = 4
        Me.tabPageClassControl.Title = ""
        Me.tabPageClassControl.ToolTip = "Page"
        Me.tabPageClassControl.Visible = False
        '
        'tabPageCodeTelescope
        '
        Me.tabPageCodeTelescope.ImageIndex = 2
        Me.tabPageCodeTelescope.InactiveBackColor = System.Drawing.Color.Empty
        Me.tabPageCodeTelescope.InactiveTextBackColor = System.Drawing.Color.Empty
        Me.tabPageCodeTelescope.InactiveTextColor = System.Drawing.Color.Empty
        Me.tabPageCodeTelescope.Location = New System.Drawing.Point(0, 25)
        Me.tabPageCodeTelescope.Name = "tabPageCodeTelescope"
        Me.tabPageCodeTelescope.SelectBackColor = System.Drawing.Color.Empty
        Me.tabPageCodeTelescope.Selected = False
        Me.tabPageCodeTelescope.SelectTextBackColor = System.Drawing.Color.Empty
        Me.tabPageCodeTelescope.SelectTextColor = System.Drawing.Color.Empty
        Me.tabPageCodeTelescope.Size = New System.Drawing.Size(896, 341)
        Me.tabPageCodeTelescope.TabIndex = 5
        Me.tabPageCodeTelescope.Title = "Code Documentation"
        Me.tabPageCodeTelescope.ToolTip = "Code Documentation"
        Me.tabPageCodeTelescope.Visible = False
        '
        'DesignerMainTabControl
        '
        Me.Controls.Add(Me.tabctrlTabs)
        Me.Name = "DesignerMainTabControl"
        Me.Size = New System.Drawing.Size(896, 366)
        Me.tabctrlTabs.ResumeLayout(False)
        Me.tabPageDesignAndPreview.ResumeLayout()
        Me.ResumeLayout(False)

    End Sub

End Class

End Namespace
