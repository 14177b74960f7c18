Namespace DesignerUI
Partial Class SelfStyleBinder
    Inherits TagBinderBase

    'UserControl overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    Friend WithEvents lblPageTitleLabel As System.Windows.Forms.Label
    Friend WithEvents gbxCompDef As ClippedGroupBox
    Friend WithEvents lblNoPageTitle As System.Windows.Forms.Label
    Friend WithEvents pnlMenuHighlightSettings As System.Windows.Forms.Panel
    Friend WithEvents cmbMenuList As System.Windows.Forms.ComboBox
    Friend WithEvents lblMasterMenu As System.Windows.Forms.Label
    Friend WithEvents cmbMenuHighlightSetting As System.Windows.Forms.ComboBox
    Friend WithEvents lblHighlightSettings As System.Windows.Forms.Label
    Friend WithEvents pnlMasterPage As System.Windows.Forms.Panel
    Friend WithEvents lblMaster As System.Windows.Forms.Label
    Friend WithEvents lblMasterPath As System.Windows.Forms.Label
    Friend WithEvents lblMasterTop As System.Windows.Forms.Label
    Friend WithEvents lblMasterTopPath As System.Windows.Forms.Label
    Friend WithEvents btnBrowseMaster As System.Windows.Forms.Button
    Friend WithEvents btnBrowseTop As System.Windows.Forms.Button
    Friend WithEvents fileLayoutFileSelector As System.Windows.Forms.OpenFileDialog
    Friend WithEvents PnlPageTitle As System.Windows.Forms.Panel
    Friend WithEvents rbtnUseText As System.Windows.Forms.RadioButton
    Friend WithEvents txtTextBox As System.Windows.Forms.TextBox
    Friend WithEvents rbtnUseResource As System.Windows.Forms.RadioButton
    Friend WithEvents ResourcePickerDropDownList1 As ResourcePickerDropDownList
    Friend WithEvents lblExplanation As System.Windows.Forms.Label
    Friend WithEvents InfoTipMaster As InfoTip
    Friend WithEvents btnBrowseNewWindow As System.Windows.Forms.Button
    Friend WithEvents lblNewWindowMaster As System.Windows.Forms.Label
    Friend WithEvents btnBrowsePopup As System.Windows.Forms.Button
    Friend WithEvents lblPopupMaster As System.Windows.Forms.Label
    Friend WithEvents lblMasterNewWindowPath As System.Windows.Forms.Label
    Friend WithEvents lblMasterPopupPath As System.Windows.Forms.Label

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(SelfStyleBinder))
        Me.lblPageTitleLabel = New System.Windows.Forms.Label()
        Me.lblNoPageTitle = New System.Windows.Forms.Label()
        Me.lblExplanation = New System.Windows.Forms.Label()
        Me.pnlMenuHighlightSettings = New System.Windows.Forms.Panel()
        Me.cmbMenuList = New System.Windows.Forms.ComboBox()
        Me.lblMasterMenu = New System.Windows.Forms.Label()
        Me.cmbMenuHighlightSetting = New System.Windows.Forms.ComboBox()
        Me.lblHighlightSettings = New System.Windows.Forms.Label()
        Me.pnlMasterPage = New System.Windows.Forms.Panel()
        Me.btnBrowseNewWindow = New System.Windows.Forms.Button()
        Me.lblNewWindowMaster = New System.Windows.Forms.Label()
        Me.btnBrowsePopup = New System.Windows.Forms.Button()
        Me.lblPopupMaster = New System.Windows.Forms.Label()
        Me.btnBrowseMaster = New System.Windows.Forms.Button()
        Me.lblMasterPath = New System.Windows.Forms.Label()
        Me.lblMaster = New System.Windows.Forms.Label()
        Me.btnBrowseTop = New System.Windows.Forms.Button()
        Me.lblMasterTopPath = New System.Windows.Forms.Label()
        Me.lblMasterTop = New System.Windows.Forms.Label()
        Me.fileLayoutFileSelector = New System.Windows.Forms.OpenFileDialog()
        Me.PnlPageTitle = New System.Windows.Forms.Panel()
        Me.rbtnUseResource = New System.Windows.Forms.RadioButton()
        Me.txtTextBox = New System.Windows.Forms.TextBox()
        Me.gbxCompDef = New ClippedGroupBox()
        Me.InfoTipMaster = New InfoTip()
        Me.ResourcePickerDropDownList1 = New ResourcePickerDropDownList()
        Me.rbtnUseText = New System.Windows.Forms.RadioButton()
        Me.lblMasterPopupPath = New System.Windows.Forms.Label()
        Me.lblMasterNewWindowPath = New System.Windows.Forms.Label()
        Me.pnlMenuHighlightSettings.SuspendLayout()
        Me.pnlMasterPage.SuspendLayout()
        Me.PnlPageTitle.SuspendLayout()
        Me.SuspendLayout()
        '
        'lblPageTitleLabel
        '
        Me.lblPageTitleLabel.AutoSize = True
        Me.lblPageTitleLabel.Location = New System.Drawing.Point(1, 10)
        Me.lblPageTitleLabel.Name = "lblPageTitleLabel"
        Me.lblPageTitleLabel.Size = New System.Drawing.Size(58, 13)
        Me.lblPageTitleLabel.TabIndex = 29
        Me.lblPageTitleLabel.Text = "&Page Title:"
        Me.lblPageTitleLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblNoPageTitle
        '
        Me.lblNoPageTitle.AutoSize = True
        Me.lblNoPageTitle.Location = New System.Drawing.Point(8, 31)
        Me.lblNoPageTitle.Name = "lblNoPageTitle"
        Me.lblNoPageTitle.Size = New System.Drawing.Size(250, 13)
        Me.lblNoPageTitle.TabIndex = 37
        Me.lblNoPageTitle.Text = "Non-Page layouts have no settable Display options."
        Me.lblNoPageTitle.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblExplanation
        '
        Me.lblExplanation.Location = New System.Drawing.Point(8, 108)
        Me.lblExplanation.Name = "lblExplanation"
        Me.lblExplanation.Size = New System.Drawing.Size(455, 102)
        Me.lblExplanation.TabIndex = 38
        '
        'pnlMenuHighlightSettings
        '
        Me.pnlMenuHighlightSettings.Controls.Add(Me.cmbMenuList)
        Me.pnlMenuHighlightSettings.Controls.Add(Me.lblMasterMenu)
        Me.pnlMenuHighlightSettings.Controls.Add(Me.cmbMenuHighlightSetting)
        Me.pnlMenuHighlightSettings.Controls.Add(Me.lblHighlightSettings)
        Me.pnlMenuHighlightSettings.Enabled = False
        Me.pnlMenuHighlightSettings.Location = New System.Drawing.Point(7, 399)
        Me.pnlMenuHighlightSettings.Name = "pnlMenuHighlightSettings"
        Me.pnlMenuHighlightSettings.Size = New System.Drawing.Size(486, 62)
        Me.pnlMenuHighlightSettings.TabIndex = 11
        '
        'cmbMenuList
        '
        Me.cmbMenuList.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbMenuList.Location = New System.Drawing.Point(140, 7)
        Me.cmbMenuList.Name = "cmbMenuList"
        Me.cmbMenuList.Size = New System.Drawing.Size(191, 21)
        Me.cmbMenuList.TabIndex = 11
        '
        'lblMasterMenu
        '
        Me.lblMasterMenu.AutoSize = True
        Me.lblMasterMenu.Location = New System.Drawing.Point(1, 10)
        Me.lblMasterMenu.Name = "lblMasterMenu"
        Me.lblMasterMenu.Size = New System.Drawing.Size(109, 13)
        Me.lblMasterMenu.TabIndex = 4
        Me.lblMasterMenu.Text = "Menu in master page:"
        Me.lblMasterMenu.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'cmbMenuHighlightSetting
        '
        Me.cmbMenuHighlightSetting.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbMenuHighlightSetting.Location = New System.Drawing.Point(140, 35)
        Me.cmbMenuHighlightSetting.Name = "cmbMenuHighlightSetting"
        Me.cmbMenuHighlightSetting.Size = New System.Drawing.Size(191, 21)
        Me.cmbMenuHighlightSetting.TabIndex = 12
        '
        'lblHighlightSettings
        '
        Me.lblHighlightSettings.AutoSize = True
        Me.lblHighlightSettings.Location = New System.Drawing.Point(1, 38)
        Me.lblHighlightSettings.Name = "lblHighlightSettings"
        Me.lblHighlightSettings.Size = New System.Drawing.Size(113, 13)
        Me.lblHighlightSettings.TabIndex = 0
        Me.lblHighlightSettings.Text = "&Menu item to highlight:"
        Me.lblHighlightSettings.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'pnlMasterPage
        '
        Me.pnlMasterPage.Controls.Add(Me.lblMasterNewWindowPath)
        Me.pnlMasterPage.Controls.Add(Me.lblMasterPopupPath)
        Me.pnlMasterPage.Controls.Add(Me.btnBrowseNewWindow)
        Me.pnlMasterPage.Controls.Add(Me.lblNewWindowMaster)
        Me.pnlMasterPage.Controls.Add(Me.btnBrowsePopup)
        Me.pnlMasterPage.Controls.Add(Me.lblPopupMaster)
        Me.pnlMasterPage.Controls.Add(Me.InfoTipMaster)
        Me.pnlMasterPage.Controls.Add(Me.btnBrowseMaster)
        Me.pnlMasterPage.Controls.Add(Me.lblMasterPath)
        Me.pnlMasterPage.Controls.Add(Me.lblMaster)
        Me.pnlMasterPage.Controls.Add(Me.btnBrowseTop)
        Me.pnlMasterPage.Controls.Add(Me.lblMasterTopPath)
        Me.pnlMasterPage.Controls.Add(Me.lblMasterTop)
        Me.pnlMasterPage.Location = New System.Drawing.Point(7, 26)
        Me.pnlMasterPage.Name = "pnlMasterPage"
        Me.pnlMasterPage.Size = New System.Drawing.Size(587, 119)
        Me.pnlMasterPage.TabIndex = 1
        '
        'btnBrowseNewWindow
        '
        Me.btnBrowseNewWindow.Location = New System.Drawing.Point(490, 54)
        Me.btnBrowseNewWindow.Name = "btnBrowseNewWindow"
        Me.btnBrowseNewWindow.Size = New System.Drawing.Size(75, 23)
        Me.btnBrowseNewWindow.TabIndex = 4
        Me.btnBrowseNewWindow.Text = "Browse..."
        Me.btnBrowseNewWindow.UseVisualStyleBackColor = True
        '
        'lblNewWindowMaster
        '
        Me.lblNewWindowMaster.AutoSize = True
        Me.lblNewWindowMaster.Location = New System.Drawing.Point(1, 59)
        Me.lblNewWindowMaster.Name = "lblNewWindowMaster"
        Me.lblNewWindowMaster.Size = New System.Drawing.Size(189, 13)
        Me.lblNewWindowMaster.TabIndex = 44
        Me.lblNewWindowMaster.Text = "New Window Pop-up Master Page:"
        '
        'btnBrowsePopup
        '
        Me.btnBrowsePopup.Location = New System.Drawing.Point(490, 27)
        Me.btnBrowsePopup.Name = "btnBrowsePopup"
        Me.btnBrowsePopup.Size = New System.Drawing.Size(75, 23)
        Me.btnBrowsePopup.TabIndex = 3
        Me.btnBrowsePopup.Text = "Browse..."
        Me.btnBrowsePopup.UseVisualStyleBackColor = True
        '
        'lblPopupMaster
        '
        Me.lblPopupMaster.AutoSize = True
        Me.lblPopupMaster.Location = New System.Drawing.Point(1, 32)
        Me.lblPopupMaster.Name = "lblPopupMaster"
        Me.lblPopupMaster.Size = New System.Drawing.Size(154, 13)
        Me.lblPopupMaster.TabIndex = 42
        Me.lblPopupMaster.Text = "Modal Pop-up Master Page:"
        '
        'InfoTipMaster
        '
        Me.InfoTipMaster.AutomaticDelay = 500
        Me.InfoTipMaster.AutoPopDelay = 5000
        Me.InfoTipMaster.Image = CType(resources.GetObject("InfoTipMaster.Image"), System.Drawing.Image)
        Me.InfoTipMaster.InfoText = "Rebuild your application (Build, Rebuild All) to see all available master pages."
        Me.InfoTipMaster.InitialDelay = 500
        Me.InfoTipMaster.Location = New System.Drawing.Point(468, 2)
        Me.InfoTipMaster.Name = "InfoTipMaster"
        Me.InfoTipMaster.Size = New System.Drawing.Size(16, 16)
        Me.InfoTipMaster.TabIndex = 42
        '
        'btnBrowseMaster
        '
        Me.btnBrowseMaster.Location = New System.Drawing.Point(490, 0)
        Me.btnBrowseMaster.Name = "btnBrowseMaster"
        Me.btnBrowseMaster.Size = New System.Drawing.Size(75, 23)
        Me.btnBrowseMaster.TabIndex = 2
        Me.btnBrowseMaster.Text = "Browse..."
        Me.btnBrowseMaster.UseVisualStyleBackColor = True
        '
        'lblMasterPath
        '
        Me.lblMasterPath.AutoSize = True
        Me.lblMasterPath.Location = New System.Drawing.Point(190, 5)
        Me.lblMasterPath.Name = "lblMasterPath"
        Me.lblMasterPath.Size = New System.Drawing.Size(0, 13)
        Me.lblMasterPath.TabIndex = 40
        '
        'lblMaster
        '
        Me.lblMaster.AutoSize = True
        Me.lblMaster.Location = New System.Drawing.Point(1, 5)
        Me.lblMaster.Name = "lblMaster"
        Me.lblMaster.Size = New System.Drawing.Size(70, 13)
        Me.lblMaster.TabIndex = 39
        Me.lblMaster.Text = "Default Master Page:"
        '
        'btnBrowseTop
        '
        Me.btnBrowseTop.Location = New System.Drawing.Point(490, 82)
        Me.btnBrowseTop.Name = "btnBrowseTop"
        Me.btnBrowseTop.Size = New System.Drawing.Size(75, 23)
        Me.btnBrowseTop.TabIndex = 5
        Me.btnBrowseTop.Text = "Browse..."
        Me.btnBrowseTop.UseVisualStyleBackColor = True
        '
        'lblMasterTopPath
        '
        Me.lblMasterTopPath.AutoSize = True
        Me.lblMasterTopPath.Location = New System.Drawing.Point(190, 87)
        Me.lblMasterTopPath.Name = "lblMasterPathTop"
        Me.lblMasterTopPath.Size = New System.Drawing.Size(0, 13)
        Me.lblMasterTopPath.TabIndex = 44
        '
        'lblMasterTop
        '
        Me.lblMasterTop.AutoSize = True
        Me.lblMasterTop.Location = New System.Drawing.Point(1, 87)
        Me.lblMasterTop.Name = "lblMasterTop"
        Me.lblMasterTop.Size = New System.Drawing.Size(121, 13)
        Me.lblMasterTop.TabIndex = 46
        Me.lblMasterTop.Text = "Top Level Master Page:"
        '
        'fileLayoutFileSelector
        '
        Me.fileLayoutFileSelector.DefaultExt = "master"
        Me.fileLayoutFileSelector.Title = "Select a master file:"
        '
        'PnlPageTitle
        '
        Me.PnlPageTitle.Controls.Add(Me.ResourcePickerDropDownList1)
        Me.PnlPageTitle.Controls.Add(Me.rbtnUseResource)
        Me.PnlPageTitle.Controls.Add(Me.txtTextBox)
        Me.PnlPageTitle.Controls.Add(Me.rbtnUseText)
        Me.PnlPageTitle.Controls.Add(Me.lblPageTitleLabel)
        Me.PnlPageTitle.Enabled = False
        Me.PnlPageTitle.Location = New System.Drawing.Point(7, 151)
        Me.PnlPageTitle.Name = "PnlPageTitle"
        Me.PnlPageTitle.Size = New System.Drawing.Size(487, 242)
        Me.PnlPageTitle.TabIndex = 2
        '
        'ResourcePickerDropDownList1
        '
        Me.ResourcePickerDropDownList1.Location = New System.Drawing.Point(81, 189)
        Me.ResourcePickerDropDownList1.Name = "ResourcePickerDropDownList1"
        Me.ResourcePickerDropDownList1.Size = New System.Drawing.Size(281, 50)
        Me.ResourcePickerDropDownList1.TabIndex = 10
        '
        'rbtnUseResource
        '
        Me.rbtnUseResource.Location = New System.Drawing.Point(31, 166)
        Me.rbtnUseResource.Name = "rbtnUseResource"
        Me.rbtnUseResource.Size = New System.Drawing.Size(210, 24)
        Me.rbtnUseResource.TabIndex = 9
        Me.rbtnUseResource.Text = "Use resource key"
        '
        'txtTextBox
        '
        Me.txtTextBox.Location = New System.Drawing.Point(81, 52)
        Me.txtTextBox.Multiline = True
        Me.txtTextBox.Name = "txtTextBox"
        Me.txtTextBox.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtTextBox.Size = New System.Drawing.Size(250, 108)
        Me.txtTextBox.TabIndex = 8
        '
        'rbtnUseText
        '
        Me.rbtnUseText.Location = New System.Drawing.Point(31, 28)
        Me.rbtnUseText.Name = "rbtnUseText"
        Me.rbtnUseText.Size = New System.Drawing.Size(190, 24)
        Me.rbtnUseText.TabIndex = 7
        Me.rbtnUseText.Text = "Use custom text"
        '
        'gbxCompDef
        '
        Me.gbxCompDef.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.gbxCompDef.LineText = "Display Properties"
        Me.gbxCompDef.Location = New System.Drawing.Point(0, 7)
        Me.gbxCompDef.Name = "gbxCompDef"
        Me.gbxCompDef.Size = New System.Drawing.Size(496, 14)
        Me.gbxCompDef.TabIndex = 3
        '
        'lblMasterPopupPath
        '
        Me.lblMasterPopupPath.AutoSize = True
        Me.lblMasterPopupPath.Location = New System.Drawing.Point(190, 32)
        Me.lblMasterPopupPath.Name = "lblMasterPopupPath"
        Me.lblMasterPopupPath.Size = New System.Drawing.Size(0, 13)
        Me.lblMasterPopupPath.TabIndex = 48
        '
        'lblMasterNewWindowPath
        '
        Me.lblMasterNewWindowPath.AutoSize = True
        Me.lblMasterNewWindowPath.Location = New System.Drawing.Point(190, 59)
        Me.lblMasterNewWindowPath.Name = "lblMasterNewWindowPath"
        Me.lblMasterNewWindowPath.Size = New System.Drawing.Size(0, 13)
        Me.lblMasterNewWindowPath.TabIndex = 49
        '
        'SelfStyleBinder
        '
        Me.AutoScroll = False
        Me.Controls.Add(Me.PnlPageTitle)
        Me.Controls.Add(Me.pnlMasterPage)
        Me.Controls.Add(Me.pnlMenuHighlightSettings)
        Me.Controls.Add(Me.lblExplanation)
        Me.Controls.Add(Me.gbxCompDef)
        Me.Controls.Add(Me.lblNoPageTitle)
        Me.Name = "SelfStyleBinder"
        Me.Size = New System.Drawing.Size(742, 454)
        Me.pnlMenuHighlightSettings.ResumeLayout(False)
        Me.pnlMenuHighlightSettings.PerformLayout()
        Me.pnlMasterPage.ResumeLayout(False)
        Me.pnlMasterPage.PerformLayout()
        Me.PnlPageTitle.ResumeLayout(False)
        Me.PnlPageTitle.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub


End Class
End Namespace
