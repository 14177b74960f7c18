Namespace DesignerUI
Partial Class LanguageSetupStep
    Inherits BaseAppWizardStep

    'LanguageSetupStep overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents chkDummyForEnter As System.Windows.Forms.CheckBox

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(LanguageSetupStep))
        Me.chkDummyForEnter = New System.Windows.Forms.CheckBox
        Me.lblTextDirection = New System.Windows.Forms.Label
        Me.lblAuthorInfo = New System.Windows.Forms.Label
        Me.rbRightToLeft = New System.Windows.Forms.RadioButton
        Me.FormattingLbl = New System.Windows.Forms.Label
        Me.rbLeftToRight = New System.Windows.Forms.RadioButton
        Me.cbFormatting = New System.Windows.Forms.ComboBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.lbxLanguages = New System.Windows.Forms.ListBox
        Me.lbxSelectedLanguages = New System.Windows.Forms.ListBox
        Me.btnAdd = New System.Windows.Forms.Button
        Me.btnRemove = New System.Windows.Forms.Button
        Me.lblAvailableLanguages = New System.Windows.Forms.Label
        Me.lblSelectedLanguages = New System.Windows.Forms.Label
        Me.btnSetDefault = New System.Windows.Forms.Button
        Me.btnAdvanced = New System.Windows.Forms.Button
        Me.pnlStepDescription.SuspendLayout()
        Me.SuspendLayout()
        '
        'pnlStepDescription
        '
        Me.pnlStepDescription.Size = New System.Drawing.Size(520, 29)
        '
        'lblStepDescription
        '
        Me.lblStepDescription.AutoSize = True
        Me.lblStepDescription.Dock = System.Windows.Forms.DockStyle.Top
        Me.lblStepDescription.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblStepDescription.Location = New System.Drawing.Point(0, 0)
        Me.lblStepDescription.Size = New System.Drawing.Size(544, 29)
        Me.lblStepDescription.Text = "Select languages and internationalization"
        '
        'chkDummyForEnter
        '
        Me.chkDummyForEnter.Location = New System.Drawing.Point(-100, 102)
        Me.chkDummyForEnter.Name = "chkDummyForEnter"
        Me.chkDummyForEnter.Size = New System.Drawing.Size(12, 24)
        Me.chkDummyForEnter.TabIndex = 33
        '
        'lblTextDirection
        '
        Me.lblTextDirection.AutoSize = True
        Me.lblTextDirection.Location = New System.Drawing.Point(7, 393)
        Me.lblTextDirection.Name = "lblTextDirection"
        Me.lblTextDirection.Size = New System.Drawing.Size(97, 17)
        Me.lblTextDirection.TabIndex = 10
        Me.lblTextDirection.Text = "Text direction:"
        Me.lblTextDirection.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblTextDirection.Visible = False
        '
        'lblAuthorInfo
        '
        Me.lblAuthorInfo.Location = New System.Drawing.Point(657, 77)
        Me.lblAuthorInfo.Name = "lblAuthorInfo"
        Me.lblAuthorInfo.Size = New System.Drawing.Size(223, 123)
        Me.lblAuthorInfo.TabIndex = 27
        '
        'rbRightToLeft
        '
        Me.rbRightToLeft.AutoSize = True
        Me.rbRightToLeft.Location = New System.Drawing.Point(133, 413)
        Me.rbRightToLeft.Name = "rbRightToLeft"
        Me.rbRightToLeft.Size = New System.Drawing.Size(326, 21)
        Me.rbRightToLeft.TabIndex = 14
        Me.rbRightToLeft.Text = "&Right-to-left (Arabic, Hebrew, and a few others)"
        Me.rbRightToLeft.Visible = False
        '
        'FormattingLbl
        '
        Me.FormattingLbl.AutoSize = True
        Me.FormattingLbl.Location = New System.Drawing.Point(7, 334)
        Me.FormattingLbl.Name = "FormattingLbl"
        Me.FormattingLbl.Size = New System.Drawing.Size(161, 17)
        Me.FormattingLbl.TabIndex = 12
        Me.FormattingLbl.Text = "F&ormat (date, currency):"
        Me.FormattingLbl.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.FormattingLbl.Visible = False
        '
        'rbLeftToRight
        '
        Me.rbLeftToRight.AutoSize = True
        Me.rbLeftToRight.Location = New System.Drawing.Point(133, 393)
        Me.rbLeftToRight.Name = "rbLeftToRight"
        Me.rbLeftToRight.Size = New System.Drawing.Size(332, 21)
        Me.rbLeftToRight.TabIndex = 13
        Me.rbLeftToRight.TabStop = True
        Me.rbLeftToRight.Text = "&Left-to-right (English and most other languages)"
        Me.rbLeftToRight.Visible = False
        '
        'cbFormatting
        '
        Me.cbFormatting.DisplayMember = "Text"
        Me.cbFormatting.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbFormatting.Location = New System.Drawing.Point(153, 334)
        Me.cbFormatting.Name = "cbFormatting"
        Me.cbFormatting.Size = New System.Drawing.Size(296, 24)
        Me.cbFormatting.TabIndex = 11
        Me.cbFormatting.ValueMember = "Value"
        Me.cbFormatting.Visible = False
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(7, 368)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(480, 17)
        Me.Label1.TabIndex = 8
        Me.Label1.Text = "Resource files for the selected languages will be added to your application."
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Label1.Visible = False
        '
        'lbxLanguages
        '
        Me.lbxLanguages.HorizontalScrollbar = True
        Me.lbxLanguages.ItemHeight = 16
        Me.lbxLanguages.Location = New System.Drawing.Point(4, 51)
        Me.lbxLanguages.Name = "lbxLanguages"
        Me.lbxLanguages.SelectionMode = System.Windows.Forms.SelectionMode.MultiExtended
        Me.lbxLanguages.Size = New System.Drawing.Size(304, 260)
        Me.lbxLanguages.TabIndex = 2
        '
        'lbxSelectedLanguages
        '
        Me.lbxSelectedLanguages.HorizontalScrollbar = True
        Me.lbxSelectedLanguages.ItemHeight = 16
        Me.lbxSelectedLanguages.Location = New System.Drawing.Point(344, 51)
        Me.lbxSelectedLanguages.Name = "lbxSelectedLanguages"
        Me.lbxSelectedLanguages.SelectionMode = System.Windows.Forms.SelectionMode.MultiExtended
        Me.lbxSelectedLanguages.Size = New System.Drawing.Size(304, 260)
        Me.lbxSelectedLanguages.TabIndex = 5
        '
        'btnAdd
        '
        Me.btnAdd.Image = CType(resources.GetObject("btnAdd.Image"), System.Drawing.Image)
        Me.btnAdd.Location = New System.Drawing.Point(314, 168)
        Me.btnAdd.Name = "btnAdd"
        Me.btnAdd.Size = New System.Drawing.Size(24, 23)
        Me.btnAdd.TabIndex = 3
        '
        'btnRemove
        '
        Me.btnRemove.Image = CType(resources.GetObject("btnRemove.Image"), System.Drawing.Image)
        Me.btnRemove.Location = New System.Drawing.Point(314, 197)
        Me.btnRemove.Name = "btnRemove"
        Me.btnRemove.Size = New System.Drawing.Size(24, 23)
        Me.btnRemove.TabIndex = 7
        '
        'lblAvailableLanguages
        '
        Me.lblAvailableLanguages.Location = New System.Drawing.Point(7, 36)
        Me.lblAvailableLanguages.Name = "lblAvailableLanguages"
        Me.lblAvailableLanguages.Size = New System.Drawing.Size(136, 15)
        Me.lblAvailableLanguages.TabIndex = 1
        Me.lblAvailableLanguages.Text = "&Available:"
        Me.lblAvailableLanguages.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblSelectedLanguages
        '
        Me.lblSelectedLanguages.Location = New System.Drawing.Point(344, 36)
        Me.lblSelectedLanguages.Name = "lblSelectedLanguages"
        Me.lblSelectedLanguages.Size = New System.Drawing.Size(136, 15)
        Me.lblSelectedLanguages.TabIndex = 4
        Me.lblSelectedLanguages.Text = "&Selected:"
        Me.lblSelectedLanguages.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'btnSetDefault
        '
        Me.btnSetDefault.AutoSize = True
        Me.btnSetDefault.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnSetDefault.Location = New System.Drawing.Point(657, 51)
        Me.btnSetDefault.Name = "btnSetDefault"
        Me.btnSetDefault.Size = New System.Drawing.Size(92, 26)
        Me.btnSetDefault.TabIndex = 6
        Me.btnSetDefault.Text = "Se&t Default"
        '
        'btnAdvanced
        '
        Me.btnAdvanced.AutoSize = True
        Me.btnAdvanced.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnAdvanced.Location = New System.Drawing.Point(4, 331)
        Me.btnAdvanced.Name = "btnAdvanced"
        Me.btnAdvanced.Size = New System.Drawing.Size(105, 26)
        Me.btnAdvanced.TabIndex = 34
        Me.btnAdvanced.Text = "A&dvanced >>"
        '
        'userMessagesTip
        '
        Me.userMessagesTip.Location = New System.Drawing.Point(390, 368)
        Me.userMessagesTip.Name = "userMessagesTip"
        Me.userMessagesTip.Size = New System.Drawing.Size(16, 16)
        Me.userMessagesTip.TabIndex = 9
        Me.userMessagesTip.TabStop = False
        Me.userMessagesTip.Visible = False
        '
        'UserFormattingTip
        '
        Me.UserFormattingTip.Location = New System.Drawing.Point(461, 333)
        Me.UserFormattingTip.Name = "UserFormattingTip"
        Me.UserFormattingTip.Size = New System.Drawing.Size(16, 16)
        Me.UserFormattingTip.TabIndex = 15
        Me.UserFormattingTip.Visible = False
        '
        'LanguageSetupStep
        '
        Me.Controls.Add(Me.btnAdvanced)
        Me.Controls.Add(Me.chkDummyForEnter)
        Me.Controls.Add(Me.lblAvailableLanguages)
        Me.Controls.Add(Me.lbxLanguages)
        Me.Controls.Add(Me.rbLeftToRight)
        Me.Controls.Add(Me.lblSelectedLanguages)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.btnSetDefault)
        Me.Controls.Add(Me.lbxSelectedLanguages)
        Me.Controls.Add(Me.btnAdd)
        Me.Controls.Add(Me.rbRightToLeft)
        Me.Controls.Add(Me.cbFormatting)
        Me.Controls.Add(Me.userMessagesTip)
        Me.Controls.Add(Me.btnRemove)
        Me.Controls.Add(Me.lblAuthorInfo)
        Me.Controls.Add(Me.UserFormattingTip)
        Me.Controls.Add(Me.lblTextDirection)
        Me.Controls.Add(Me.FormattingLbl)
        Me.ForeColor = System.Drawing.SystemColors.ControlText
        Me.MinimumSize = New System.Drawing.Size(400, 80)
        Me.Name = "LanguageSetupStep"
        Me.Size = New System.Drawing.Size(865, 446)
        Me.StepDescription = "Select languages and internationalization"
        Me.StepTitle = "Internationalization Settings"
        Me.Controls.SetChildIndex(Me.FormattingLbl, 0)
        Me.Controls.SetChildIndex(Me.lblTextDirection, 0)
        Me.Controls.SetChildIndex(Me.UserFormattingTip, 0)
        Me.Controls.SetChildIndex(Me.lblAuthorInfo, 0)
        Me.Controls.SetChildIndex(Me.btnRemove, 0)
        Me.Controls.SetChildIndex(Me.userMessagesTip, 0)
        Me.Controls.SetChildIndex(Me.cbFormatting, 0)
        Me.Controls.SetChildIndex(Me.rbRightToLeft, 0)
        Me.Controls.SetChildIndex(Me.btnAdd, 0)
        Me.Controls.SetChildIndex(Me.lbxSelectedLanguages, 0)
        Me.Controls.SetChildIndex(Me.btnSetDefault, 0)
        Me.Controls.SetChildIndex(Me.Label1, 0)
        Me.Controls.SetChildIndex(Me.lblSelectedLanguages, 0)
        Me.Controls.SetChildIndex(Me.rbLeftToRight, 0)
        Me.Controls.SetChildIndex(Me.lbxLanguages, 0)
        Me.Controls.SetChildIndex(Me.lblAvailableLanguages, 0)
        Me.Controls.SetChildIndex(Me.chkDummyForEnter, 0)
        Me.Controls.SetChildIndex(Me.pnlStepDescription, 0)
        Me.Controls.SetChildIndex(Me.btnAdvanced, 0)
        Me.pnlStepDescription.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents lblTextDirection As System.Windows.Forms.Label
    Friend WithEvents UserFormattingTip As InfoTip
    Friend WithEvents lblAuthorInfo As System.Windows.Forms.Label
    Friend WithEvents rbRightToLeft As System.Windows.Forms.RadioButton
    Friend WithEvents FormattingLbl As System.Windows.Forms.Label
    Friend WithEvents rbLeftToRight As System.Windows.Forms.RadioButton
    Friend WithEvents cbFormatting As System.Windows.Forms.ComboBox
    Friend WithEvents userMessagesTip As InfoTip
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents lbxLanguages As System.Windows.Forms.ListBox
    Friend WithEvents lbxSelectedLanguages As System.Windows.Forms.ListBox
    Friend WithEvents btnAdd As System.Windows.Forms.Button
    Friend WithEvents btnRemove As System.Windows.Forms.Button
    Friend WithEvents lblAvailableLanguages As System.Windows.Forms.Label
    Friend WithEvents lblSelectedLanguages As System.Windows.Forms.Label
    Friend WithEvents btnSetDefault As System.Windows.Forms.Button
    Friend WithEvents btnAdvanced As System.Windows.Forms.Button

End Class
End Namespace
