Namespace DesignerUI
Partial Class ConfigureStartPageDialog
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso Not components Is Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents lblInstructions As System.Windows.Forms.Label
    Friend WithEvents tabctrl As Crownwood.DotNetMagic.Controls.TabControl
    Friend WithEvents tabLarge As Crownwood.DotNetMagic.Controls.TabPage
    Friend WithEvents tabSmall As Crownwood.DotNetMagic.Controls.TabPage

    Friend WithEvents lblStartPage As System.Windows.Forms.Label
    Friend WithEvents lblErrorPage As System.Windows.Forms.Label
    Friend WithEvents lblForbiddenPage As System.Windows.Forms.Label
    Friend WithEvents lblSignInPage As System.Windows.Forms.Label
    Friend WithEvents lblForgotUserPage As System.Windows.Forms.Label
    Friend WithEvents lblSendUserInfoPage As System.Windows.Forms.Label
    Friend WithEvents lblSignOutPage As System.Windows.Forms.Label
    Friend WithEvents cmbStartPage As System.Windows.Forms.ComboBox
    Friend WithEvents cmbErrorPage As System.Windows.Forms.ComboBox
    Friend WithEvents cmbForbiddenPage As System.Windows.Forms.ComboBox
    Friend WithEvents cmbSignInPage As System.Windows.Forms.ComboBox
    Friend WithEvents cmbForgotUserPage As System.Windows.Forms.ComboBox
    Friend WithEvents cmbSendUserInfoPage As System.Windows.Forms.ComboBox
    Friend WithEvents cmbSignOutPage As System.Windows.Forms.ComboBox

    Friend WithEvents lblMobileStartPage As System.Windows.Forms.Label
    Friend WithEvents lblMobileErrorPage As System.Windows.Forms.Label
    Friend WithEvents lblMobileForbiddenPage As System.Windows.Forms.Label
    Friend WithEvents lblMobileSignInPage As System.Windows.Forms.Label
    Friend WithEvents lblMobileForgotUserPage As System.Windows.Forms.Label
    Friend WithEvents lblMobileSignOutPage As System.Windows.Forms.Label
    Friend WithEvents cmbMobileStartPage As System.Windows.Forms.ComboBox
    Friend WithEvents cmbMobileErrorPage As System.Windows.Forms.ComboBox
    Friend WithEvents cmbMobileForbiddenPage As System.Windows.Forms.ComboBox
    Friend WithEvents cmbMobileSignInPage As System.Windows.Forms.ComboBox
    Friend WithEvents cmbMobileForgotUserPage As System.Windows.Forms.ComboBox
    Friend WithEvents cmbMobileSignOutPage As System.Windows.Forms.ComboBox

    Friend WithEvents btnOk As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents btnHelp As System.Windows.Forms.Button
    Friend WithEvents errProvider As System.Windows.Forms.ErrorProvider
    
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(ConfigureStartPageDialog))
        Me.tabctrl = New Crownwood.DotNetMagic.Controls.TabControl()
        Me.tabLarge = New Crownwood.DotNetMagic.Controls.TabPage("&Web")
        Me.tabSmall = New Crownwood.DotNetMagic.Controls.TabPage("&Mobile")
        Me.tabctrl.AllowDragReorder = False
        Me.tabctrl.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.tabctrl.AutoScroll = False
        Me.tabctrl.BoldSelectedPage = True
        Me.tabctrl.HideTabsMode = Crownwood.DotNetMagic.Controls.HideTabsModes.HideUsingLogic
        Me.tabctrl.IDEPixelArea = False
        Me.tabctrl.InsetBorderPagesOnly = True
        Me.tabctrl.InsetPlain = False
        Me.tabctrl.Location = New System.Drawing.Point(15, 40)
        Me.tabctrl.Name = "tabctrl"
        Me.tabctrl.OfficeDockSides = False
        Me.tabctrl.PositionTop = True
        Me.tabctrl.SelectedIndex = 0
        Me.tabctrl.Size = New System.Drawing.Size(534, 278)
        Me.tabctrl.Style = Crownwood.DotNetMagic.Common.VisualStyle.IDE
        Me.tabctrl.TabIndex = 0
        Me.tabctrl.TextTips = True
        '
        'ConfigureStartPageDialog
        '
        Me.Controls.Add(tabctrl)

        Me.lblInstructions = New System.Windows.Forms.Label
        Me.lblStartPage = New System.Windows.Forms.Label
        Me.lblErrorPage = New System.Windows.Forms.Label
        Me.lblForbiddenPage = New System.Windows.Forms.Label
        Me.lblSignInPage = New System.Windows.Forms.Label
        Me.lblForgotUserPage = New System.Windows.Forms.Label
        Me.lblSendUserInfoPage = New System.Windows.Forms.Label
        Me.lblSignOutPage = New System.Windows.Forms.Label
        Me.cmbStartPage = New System.Windows.Forms.ComboBox
        Me.cmbErrorPage = New System.Windows.Forms.ComboBox
        Me.cmbForbiddenPage = New System.Windows.Forms.ComboBox
        Me.cmbSignInPage = New System.Windows.Forms.ComboBox
        Me.cmbForgotUserPage = New System.Windows.Forms.ComboBox
        Me.cmbSendUserInfoPage = New System.Windows.Forms.ComboBox
        Me.cmbSignOutPage = New System.Windows.Forms.ComboBox

        Me.lblMobileStartPage = New System.Windows.Forms.Label
        Me.lblMobileErrorPage = New System.Windows.Forms.Label
        Me.lblMobileForbiddenPage = New System.Windows.Forms.Label
        Me.lblMobileSignInPage = New System.Windows.Forms.Label
        Me.lblMobileForgotUserPage = New System.Windows.Forms.Label
        Me.lblMobileSignOutPage = New System.Windows.Forms.Label
        Me.cmbMobileStartPage = New System.Windows.Forms.ComboBox
        Me.cmbMobileErrorPage = New System.Windows.Forms.ComboBox
        Me.cmbMobileForbiddenPage = New System.Windows.Forms.ComboBox
        Me.cmbMobileSignInPage = New System.Windows.Forms.ComboBox
        Me.cmbMobileForgotUserPage = New System.Windows.Forms.ComboBox
        Me.cmbMobileSignOutPage = New System.Windows.Forms.ComboBox

        Me.btnOk = New System.Windows.Forms.Button
        Me.btnCancel = New System.Windows.Forms.Button
        Me.btnHelp = New System.Windows.Forms.Button

        Me.errProvider = New System.Windows.Forms.ErrorProvider
        Me.SuspendLayout()
        '
        ' Location and Instructions
        '
        Me.lblInstructions.AutoSize = True
        Me.lblInstructions.Location = New System.Drawing.Point(21, 10)
        Me.lblInstructions.Name = "lblInstructions"
        Me.lblInstructions.Size = New System.Drawing.Size(386, 22)
        Me.lblInstructions.TabIndex = 0
        Me.lblInstructions.Text = "Define your application's start page and other special pages."
        '
        ' Page Labels (for large screens)
        '
        Me.lblStartPage.AutoSize = True
        Me.lblStartPage.Location = New System.Drawing.Point(13, 18)
        Me.lblStartPage.Name = "lblStartPage"
        Me.lblStartPage.Size = New System.Drawing.Size(115, 23)
        Me.lblStartPage.TabIndex = 1
        Me.lblStartPage.Text = "&Start page:"

        Me.lblStartPage.TextAlign = System.Drawing.ContentAlignment.MiddleLeft

        Me.lblErrorPage.AutoSize = True
        Me.lblErrorPage.Location = New System.Drawing.Point(13, 50)
        Me.lblErrorPage.Name = "lblErrorPage"
        Me.lblErrorPage.Size = New System.Drawing.Size(115, 23)
        Me.lblErrorPage.TabIndex = 3
        Me.lblErrorPage.Text = "&Error page:"
        Me.lblErrorPage.TextAlign = System.Drawing.ContentAlignment.MiddleLeft

        Me.lblForbiddenPage.AutoSize = True
        Me.lblForbiddenPage.Location = New System.Drawing.Point(13, 82)
        Me.lblForbiddenPage.Name = "lblForbiddenPage"
        Me.lblForbiddenPage.Size = New System.Drawing.Size(115, 23)
        Me.lblForbiddenPage.TabIndex = 5
        Me.lblForbiddenPage.Text = "&Forbidden page:"
        Me.lblForbiddenPage.TextAlign = System.Drawing.ContentAlignment.MiddleLeft

        Me.lblSignInPage.AutoSize = True
        Me.lblSignInPage.Location = New System.Drawing.Point(13, 114)
        Me.lblSignInPage.Name = "lblSignInPage"
        Me.lblSignInPage.Size = New System.Drawing.Size(115, 23)
        Me.lblSignInPage.TabIndex = 7
        Me.lblSignInPage.Text = "Sign &in page:"
        Me.lblSignInPage.TextAlign = System.Drawing.ContentAlignment.MiddleLeft

        Me.lblForgotUserPage.AutoSize = True
        Me.lblForgotUserPage.Location = New System.Drawing.Point(13, 146)
        Me.lblForgotUserPage.Name = "lblForgotUserPage"
        Me.lblForgotUserPage.Size = New System.Drawing.Size(115, 23)
        Me.lblForgotUserPage.TabIndex = 9
        Me.lblForgotUserPage.Text = "Forgot &user page:"
        Me.lblForgotUserPage.TextAlign = System.Drawing.ContentAlignment.MiddleLeft

        Me.lblSendUserInfoPage.AutoSize = True
        Me.lblSendUserInfoPage.Location = New System.Drawing.Point(13, 178)
        Me.lblSendUserInfoPage.Name = "lblSendUserInfoPage"
        Me.lblSendUserInfoPage.Size = New System.Drawing.Size(115, 23)
        Me.lblSendUserInfoPage.TabIndex = 11
        Me.lblSendUserInfoPage.Text = "Send use&r info:"
        Me.lblSendUserInfoPage.TextAlign = System.Drawing.ContentAlignment.MiddleLeft

        Me.lblSignOutPage.AutoSize = True
        Me.lblSignOutPage.Location = New System.Drawing.Point(13, 210)
        Me.lblSignOutPage.Name = "lblSignOutPage"
        Me.lblSignOutPage.Size = New System.Drawing.Size(115, 23)
        Me.lblSignOutPage.TabIndex = 13
        Me.lblSignOutPage.Text = "Sign &out page:"
        Me.lblSignOutPage.TextAlign = System.Drawing.ContentAlignment.MiddleLeft

        '
        'Pages (Large)
        '
        Me.cmbStartPage.Location = New System.Drawing.Point(130, 18)
        Me.cmbStartPage.MaxDropDownItems = 22
        Me.cmbStartPage.Name = "cmbStartPage"
        Me.cmbStartPage.Size = New System.Drawing.Size(384, 21)
        Me.cmbStartPage.TabIndex = 2
        Me.cmbErrorPage.Location = New System.Drawing.Point(130, 50)
        Me.cmbErrorPage.MaxDropDownItems = 22
        Me.cmbErrorPage.Name = "cmbErrorPage"
        Me.cmbErrorPage.Size = New System.Drawing.Size(384, 21)
        Me.cmbErrorPage.TabIndex = 4
        Me.cmbForbiddenPage.Location = New System.Drawing.Point(130, 82)
        Me.cmbForbiddenPage.MaxDropDownItems = 22
        Me.cmbForbiddenPage.Name = "cmbForbiddenPage"
        Me.cmbForbiddenPage.Size = New System.Drawing.Size(384, 21)
        Me.cmbForbiddenPage.TabIndex = 6
        Me.cmbSignInPage.Location = New System.Drawing.Point(130, 114)
        Me.cmbSignInPage.MaxDropDownItems = 22
        Me.cmbSignInPage.Name = "cmbSignInPage"
        Me.cmbSignInPage.Size = New System.Drawing.Size(384, 21)
        Me.cmbSignInPage.TabIndex = 8
        Me.cmbForgotUserPage.Location = New System.Drawing.Point(130, 146)
        Me.cmbForgotUserPage.MaxDropDownItems = 22
        Me.cmbForgotUserPage.Name = "cmbForgotUserPage"
        Me.cmbForgotUserPage.Size = New System.Drawing.Size(384, 21)
        Me.cmbForgotUserPage.TabIndex = 10
        Me.cmbSendUserInfoPage.Location = New System.Drawing.Point(130, 178)
        Me.cmbSendUserInfoPage.MaxDropDownItems = 22
        Me.cmbSendUserInfoPage.Name = "cmbSendUserInfoPage"
        Me.cmbSendUserInfoPage.Size = New System.Drawing.Size(384, 21)
        Me.cmbSendUserInfoPage.TabIndex = 12
        Me.cmbSignOutPage.Location = New System.Drawing.Point(130, 210)
        Me.cmbSignOutPage.MaxDropDownItems = 22
        Me.cmbSignOutPage.Name = "cmbSignOutPage"
        Me.cmbSignOutPage.Size = New System.Drawing.Size(384, 21)
        Me.cmbSignOutPage.TabIndex = 14

        '
        ' Page Labels (Small)
        '
        Me.lblMobileStartPage.AutoSize = True
        Me.lblMobileStartPage.Location = New System.Drawing.Point(13, 18)
        Me.lblMobileStartPage.Name = "lblMobileStartPage"
        Me.lblMobileStartPage.Size = New System.Drawing.Size(115, 33)
        Me.lblMobileStartPage.TabIndex = 1
        Me.lblMobileStartPage.Text = "&Start page:"
        Me.lblMobileStartPage.TextAlign = System.Drawing.ContentAlignment.MiddleLeft

        Me.lblMobileErrorPage.AutoSize = True
        Me.lblMobileErrorPage.Location = New System.Drawing.Point(13, 50)
        Me.lblMobileErrorPage.Name = "lblMobileErrorPage"
        Me.lblMobileErrorPage.Size = New System.Drawing.Size(115, 23)
        Me.lblMobileErrorPage.TabIndex = 3
        Me.lblMobileErrorPage.Text = "&Error page:"
        Me.lblMobileErrorPage.TextAlign = System.Drawing.ContentAlignment.MiddleLeft

        Me.lblMobileForbiddenPage.AutoSize = True
        Me.lblMobileForbiddenPage.Location = New System.Drawing.Point(13, 82)
        Me.lblMobileForbiddenPage.Name = "lblMobileForbiddenPage"
        Me.lblMobileForbiddenPage.Size = New System.Drawing.Size(115, 23)
        Me.lblMobileForbiddenPage.TabIndex = 5
        Me.lblMobileForbiddenPage.Text = "&Forbidden page:"
        Me.lblMobileForbiddenPage.TextAlign = System.Drawing.ContentAlignment.MiddleLeft

        Me.lblMobileSignInPage.AutoSize = True
        Me.lblMobileSignInPage.Location = New System.Drawing.Point(13, 114)
        Me.lblMobileSignInPage.Name = "lblMobileSignInPage"
        Me.lblMobileSignInPage.Size = New System.Drawing.Size(115, 23)
        Me.lblMobileSignInPage.TabIndex = 7
        Me.lblMobileSignInPage.Text = "Sign &in page:"
        Me.lblMobileSignInPage.TextAlign = System.Drawing.ContentAlignment.MiddleLeft

        Me.lblMobileForgotUserPage.AutoSize = True
        Me.lblMobileForgotUserPage.Location = New System.Drawing.Point(13, 146)
        Me.lblMobileForgotUserPage.Name = "lblMobileForgotUserPage"
        Me.lblMobileForgotUserPage.Size = New System.Drawing.Size(115, 23)
        Me.lblMobileForgotUserPage.TabIndex = 9
        Me.lblMobileForgotUserPage.Text = "Forgot &user page:"
        Me.lblMobileForgotUserPage.TextAlign = System.Drawing.ContentAlignment.MiddleLeft

        Me.lblMobileSignOutPage.AutoSize = True
        Me.lblMobileSignOutPage.Location = New System.Drawing.Point(13, 178)
        Me.lblMobileSignOutPage.Name = "lblMobileSignOutPage"
        Me.lblMobileSignOutPage.Size = New System.Drawing.Size(115, 23)
        Me.lblMobileSignOutPage.TabIndex = 11
        Me.lblMobileSignOutPage.Text = "Sign &out page:"
        Me.lblMobileSignOutPage.TextAlign = System.Drawing.ContentAlignment.MiddleLeft

        '
        'Pages (Small)
        '
        Me.cmbMobileStartPage.Location = New System.Drawing.Point(130, 18)
        Me.cmbMobileStartPage.MaxDropDownItems = 22
        Me.cmbMobileStartPage.Name = "cmbMobileStartPage"
        Me.cmbMobileStartPage.Size = New System.Drawing.Size(384, 21)
        Me.cmbMobileStartPage.TabIndex = 2

        Me.cmbMobileErrorPage.Location = New System.Drawing.Point(130, 50)
        Me.cmbMobileErrorPage.MaxDropDownItems = 22
        Me.cmbMobileErrorPage.Name = "cmbMobileErrorPage"
        Me.cmbMobileErrorPage.Size = New System.Drawing.Size(384, 21)
        Me.cmbMobileErrorPage.TabIndex = 4
        Me.cmbMobileForbiddenPage.Location = New System.Drawing.Point(130, 82)
        Me.cmbMobileForbiddenPage.MaxDropDownItems = 22
        Me.cmbMobileForbiddenPage.Name = "cmbMobileForbiddenPage"
        Me.cmbMobileForbiddenPage.Size = New System.Drawing.Size(384, 21)
        Me.cmbMobileForbiddenPage.TabIndex = 6
        Me.cmbMobileSignInPage.Location = New System.Drawing.Point(130, 114)
        Me.cmbMobileSignInPage.MaxDropDownItems = 22
        Me.cmbMobileSignInPage.Name = "cmbMobileSignInPage"
        Me.cmbMobileSignInPage.Size = New System.Drawing.Size(384, 21)
        Me.cmbMobileSignInPage.TabIndex = 8
        Me.cmbMobileForgotUserPage.Location = New System.Drawing.Point(130, 146)
        Me.cmbMobileForgotUserPage.MaxDropDownItems = 22
        Me.cmbMobileForgotUserPage.Name = "cmbMobileForgotUserPage"
        Me.cmbMobileForgotUserPage.Size = New System.Drawing.Size(384, 21)
        Me.cmbMobileForgotUserPage.TabIndex = 10

        Me.cmbMobileSignOutPage.Location = New System.Drawing.Point(130, 178)
        Me.cmbMobileSignOutPage.MaxDropDownItems = 22
        Me.cmbMobileSignOutPage.Name = "cmbMobileSignOutPage"
        Me.cmbMobileSignOutPage.Size = New System.Drawing.Size(384, 21)
        Me.cmbMobileSignOutPage.TabIndex = 12


        '
        ' Ok button
        '
        Me.btnOk.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.btnOk.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnOk.Location = New System.Drawing.Point(264, 330)
        Me.btnOk.Name = "btnOk"
        Me.btnOk.TabIndex = 11
        Me.btnOk.Text = "OK"
        '
        'Cancel Button
        '
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnCancel.Location = New System.Drawing.Point(344, 330)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.TabIndex = 12
        Me.btnCancel.Text = "Cancel"
        '
        ' Help button
        '
        Me.btnHelp.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnHelp.Location = New System.Drawing.Point(424, 330)
        Me.btnHelp.Name = "btnHelp"
        Me.btnHelp.TabIndex = 13
        Me.btnHelp.Text = "Help"
        '
        'ErrorProvider
        '
        Me.errProvider.ContainerControl = Me

        '
        ' Form
        '
        Me.AcceptButton = Me.btnOk
        Me.ClientSize = New System.Drawing.Size(564, 362)
        Me.CancelButton = Me.btnCancel
        Me.Controls.Add(btnHelp)
        Me.Controls.Add(btnCancel)
        Me.Controls.Add(btnOk)
        Me.tabLarge.Controls.Add(Me.cmbSignOutPage)
        Me.tabLarge.Controls.Add(Me.cmbSignInPage)
        Me.tabLarge.Controls.Add(Me.cmbForgotUserPage)
        Me.tabLarge.Controls.Add(Me.cmbSendUserInfoPage)

        Me.tabLarge.Controls.Add(Me.cmbForbiddenPage)
        Me.tabLarge.Controls.Add(Me.cmbErrorPage)
        Me.tabLarge.Controls.Add(Me.cmbStartPage)
        Me.tabLarge.Controls.Add(Me.lblSignInPage)
        Me.tabLarge.Controls.Add(Me.lblForgotUserPage)
        Me.tabLarge.Controls.Add(Me.lblSendUserInfoPage)
        Me.tabLarge.Controls.Add(Me.lblForbiddenPage)
        Me.tabLarge.Controls.Add(Me.lblErrorPage)
        Me.tabLarge.Controls.Add(Me.lblStartPage)
        Me.tabLarge.Controls.Add(Me.lblSignOutPage)

        Me.tabSmall.Controls.Add(Me.cmbMobileSignOutPage)
        Me.tabSmall.Controls.Add(Me.cmbMobileSignInPage)
        Me.tabSmall.Controls.Add(Me.cmbMobileForgotUserPage)
        Me.tabSmall.Controls.Add(Me.cmbMobileForbiddenPage)
        Me.tabSmall.Controls.Add(Me.cmbMobileErrorPage)
        Me.tabSmall.Controls.Add(Me.cmbMobileStartPage)
        Me.tabSmall.Controls.Add(Me.lblMobileSignInPage)
        Me.tabSmall.Controls.Add(Me.lblMobileForgotUserPage)
        Me.tabSmall.Controls.Add(Me.lblMobileForbiddenPage)
        Me.tabSmall.Controls.Add(Me.lblMobileErrorPage)
        Me.tabSmall.Controls.Add(Me.lblMobileStartPage)
        Me.tabSmall.Controls.Add(Me.lblMobileSignOutPage)

        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "ConfigureStartPageDialog"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Configure Start Page and Other Special Pages"
        Me.KeyPreview = True
        Me.ResumeLayout(False)

    End Sub

End Class
End Namespace
