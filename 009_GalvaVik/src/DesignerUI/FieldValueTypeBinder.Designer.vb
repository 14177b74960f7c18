Namespace DesignerUI
    Partial Class FieldValueTypeBinder
        ''' <summary> 
        ''' Required method for Designer support - do not modify 
        ''' the contents of this method with the code editor. 
        ''' </summary> 
        <Global.System.Diagnostics.DebuggerStepThrough()> _
        Private Sub InitializeComponent()
            Me.components = New System.ComponentModel.Container()
            Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FieldValueTypeBinder))
            Me.gbxDisplayStyle = New ClippedGroupBox
            Me.pnlDisplayStyle = New System.Windows.Forms.Panel
            Me.rbtnDSFileDownLoad = New System.Windows.Forms.RadioButton
            Me.lblStylesFile = New System.Windows.Forms.Label
            Me.rbtnDSImage = New System.Windows.Forms.RadioButton
            Me.rbtnDSPushButton = New System.Windows.Forms.RadioButton
            Me.rbtnDSLinkButton = New System.Windows.Forms.RadioButton
            Me.rbtnDSImageButton = New System.Windows.Forms.RadioButton
            Me.rbtnDSRadioButtonList = New System.Windows.Forms.RadioButton
            Me.rbtnDSListBox = New System.Windows.Forms.RadioButton
            Me.rbtnDSSelector = New System.Windows.Forms.RadioButton
            Me.rbtnDSDropDownList = New System.Windows.Forms.RadioButton
            Me.rbtnDSLabel = New System.Windows.Forms.RadioButton
            Me.rbtnDSTextBox = New System.Windows.Forms.RadioButton
            Me.rbtnDSLiteral = New System.Windows.Forms.RadioButton
            Me.lblStyleOthers = New System.Windows.Forms.Label
            Me.lblStylesButton = New System.Windows.Forms.Label
            Me.lblStyleList = New System.Windows.Forms.Label
            Me.lblStyleText = New System.Windows.Forms.Label
            Me.rbtnDSCheckBox = New System.Windows.Forms.RadioButton
            Me.rbtnDSFileUpload = New System.Windows.Forms.RadioButton
            Me.pbxDisplayStyleHelp = New System.Windows.Forms.PictureBox
            Me.cbxUseDateSelector = New System.Windows.Forms.CheckBox
            Me.ttpToolTip = New System.Windows.Forms.ToolTip(Me.components)
            Me.lblTableFieldLabel = New System.Windows.Forms.Label
            Me.lblTableField = New System.Windows.Forms.Label
            Me.lblNoTableField = New System.Windows.Forms.Label
            Me.pnlDisplayStyle.SuspendLayout()
            CType(Me.pbxDisplayStyleHelp, System.ComponentModel.ISupportInitialize).BeginInit()
            Me.SuspendLayout()
            '
            'gbxDisplayStyle
            '
            Me.gbxDisplayStyle.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                        Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            Me.gbxDisplayStyle.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            Me.gbxDisplayStyle.LineText = "Control Type"
            Me.gbxDisplayStyle.Location = New System.Drawing.Point(1, 27)
            Me.gbxDisplayStyle.Name = "gbxDisplayStyle"
            Me.gbxDisplayStyle.Size = New System.Drawing.Size(561, 15)
            Me.gbxDisplayStyle.TabIndex = 22
            Me.gbxDisplayStyle.TabStop = False
            '
            'pnlDisplayStyle
            '
            Me.pnlDisplayStyle.Controls.Add(Me.rbtnDSFileDownLoad)
            Me.pnlDisplayStyle.Controls.Add(Me.lblStylesFile)
            Me.pnlDisplayStyle.Controls.Add(Me.rbtnDSImage)
            Me.pnlDisplayStyle.Controls.Add(Me.rbtnDSPushButton)
            Me.pnlDisplayStyle.Controls.Add(Me.rbtnDSLinkButton)
            Me.pnlDisplayStyle.Controls.Add(Me.rbtnDSImageButton)
            Me.pnlDisplayStyle.Controls.Add(Me.rbtnDSRadioButtonList)
            Me.pnlDisplayStyle.Controls.Add(Me.rbtnDSSelector)
            Me.pnlDisplayStyle.Controls.Add(Me.rbtnDSListBox)
            Me.pnlDisplayStyle.Controls.Add(Me.rbtnDSDropDownList)
            Me.pnlDisplayStyle.Controls.Add(Me.rbtnDSLabel)
            Me.pnlDisplayStyle.Controls.Add(Me.rbtnDSTextBox)
            Me.pnlDisplayStyle.Controls.Add(Me.rbtnDSLiteral)
            Me.pnlDisplayStyle.Controls.Add(Me.lblStyleOthers)
            Me.pnlDisplayStyle.Controls.Add(Me.lblStylesButton)
            Me.pnlDisplayStyle.Controls.Add(Me.lblStyleList)
            Me.pnlDisplayStyle.Controls.Add(Me.lblStyleText)
            Me.pnlDisplayStyle.Controls.Add(Me.rbtnDSCheckBox)
            Me.pnlDisplayStyle.Controls.Add(Me.rbtnDSFileUpload)
            Me.pnlDisplayStyle.Controls.Add(Me.pbxDisplayStyleHelp)
            Me.pnlDisplayStyle.Location = New System.Drawing.Point(17, 44)
            Me.pnlDisplayStyle.Name = "pnlDisplayStyle"
            Me.pnlDisplayStyle.Size = New System.Drawing.Size(545, 138)
            Me.pnlDisplayStyle.TabIndex = 0
            Me.pnlDisplayStyle.TabStop = True
            '
            'rbtnDSFileDownLoad
            '
            Me.rbtnDSFileDownLoad.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            Me.rbtnDSFileDownLoad.Location = New System.Drawing.Point(331, 44)
            Me.rbtnDSFileDownLoad.Name = "rbtnDSFileDownLoad"
            Me.rbtnDSFileDownLoad.Size = New System.Drawing.Size(99, 24)
            Me.rbtnDSFileDownLoad.TabIndex = 85
            Me.rbtnDSFileDownLoad.Text = "File Download"
            '
            'lblStylesFile
            '
            Me.lblStylesFile.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            Me.lblStylesFile.Location = New System.Drawing.Point(331, 8)
            Me.lblStylesFile.Margin = New System.Windows.Forms.Padding(0)
            Me.lblStylesFile.Name = "lblStylesFile"
            Me.lblStylesFile.Size = New System.Drawing.Size(83, 16)
            Me.lblStylesFile.TabIndex = 43
            Me.lblStylesFile.Text = "File Controls"
            Me.lblStylesFile.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
            '
            'rbtnDSImage
            '
            Me.rbtnDSImage.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            Me.rbtnDSImage.Location = New System.Drawing.Point(440, 44)
            Me.rbtnDSImage.Name = "rbtnDSImage"
            Me.rbtnDSImage.Size = New System.Drawing.Size(102, 24)
            Me.rbtnDSImage.TabIndex = 11
            Me.rbtnDSImage.Text = "Image"
            '
            'rbtnDSPushButton
            '
            Me.rbtnDSPushButton.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            Me.rbtnDSPushButton.Location = New System.Drawing.Point(231, 64)
            Me.rbtnDSPushButton.Name = "rbtnDSPushButton"
            Me.rbtnDSPushButton.Size = New System.Drawing.Size(120, 24)
            Me.rbtnDSPushButton.TabIndex = 8
            Me.rbtnDSPushButton.Text = "Push Button"
            '
            'rbtnDSLinkButton
            '
            Me.rbtnDSLinkButton.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            Me.rbtnDSLinkButton.Location = New System.Drawing.Point(231, 44)
            Me.rbtnDSLinkButton.Name = "rbtnDSLinkButton"
            Me.rbtnDSLinkButton.Size = New System.Drawing.Size(114, 24)
            Me.rbtnDSLinkButton.TabIndex = 7
            Me.rbtnDSLinkButton.Text = "Link Button"
            '
            'rbtnDSImageButton
            '
            Me.rbtnDSImageButton.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            Me.rbtnDSImageButton.Location = New System.Drawing.Point(231, 24)
            Me.rbtnDSImageButton.Name = "rbtnDSImageButton"
            Me.rbtnDSImageButton.Size = New System.Drawing.Size(95, 24)
            Me.rbtnDSImageButton.TabIndex = 6
            Me.rbtnDSImageButton.Text = "Image Button"
            '
            'rbtnDSRadioButtonList
            '
            Me.rbtnDSRadioButtonList.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            Me.rbtnDSRadioButtonList.Location = New System.Drawing.Point(112, 64)
            Me.rbtnDSRadioButtonList.Name = "rbtnDSRadioButtonList"
            Me.rbtnDSRadioButtonList.Size = New System.Drawing.Size(120, 24)
            Me.rbtnDSRadioButtonList.TabIndex = 5
            Me.rbtnDSRadioButtonList.Text = "Radio Button List"
            '
            'rbtnDSListBox
            '
            Me.rbtnDSListBox.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            Me.rbtnDSListBox.Location = New System.Drawing.Point(112, 44)
            Me.rbtnDSListBox.Name = "rbtnDSListBox"
            Me.rbtnDSListBox.Size = New System.Drawing.Size(112, 24)
            Me.rbtnDSListBox.TabIndex = 4
            Me.rbtnDSListBox.Text = "List Box"
            '
            'rbtnDSSelector
            '
            Me.rbtnDSSelector.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            Me.rbtnDSSelector.Location = New System.Drawing.Point(112, 84)
            Me.rbtnDSSelector.Name = "rbtnDSSelector"
            Me.rbtnDSSelector.Size = New System.Drawing.Size(120, 24)
            Me.rbtnDSSelector.TabIndex = 5
            Me.rbtnDSSelector.Text = "Quick Selector"
            '
            'rbtnDSDropDownList
            '
            Me.rbtnDSDropDownList.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            Me.rbtnDSDropDownList.Location = New System.Drawing.Point(112, 24)
            Me.rbtnDSDropDownList.Name = "rbtnDSDropDownList"
            Me.rbtnDSDropDownList.Size = New System.Drawing.Size(113, 24)
            Me.rbtnDSDropDownList.TabIndex = 3
            Me.rbtnDSDropDownList.Text = "Dropdown List"
            '
            'rbtnDSLabel
            '
            Me.rbtnDSLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            Me.rbtnDSLabel.Location = New System.Drawing.Point(24, 64)
            Me.rbtnDSLabel.Name = "rbtnDSLabel"
            Me.rbtnDSLabel.Size = New System.Drawing.Size(77, 24)
            Me.rbtnDSLabel.TabIndex = 2
            Me.rbtnDSLabel.Text = "Label"
            '
            'rbtnDSTextBox
            '
            Me.rbtnDSTextBox.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            Me.rbtnDSTextBox.Location = New System.Drawing.Point(24, 44)
            Me.rbtnDSTextBox.Name = "rbtnDSTextBox"
            Me.rbtnDSTextBox.Size = New System.Drawing.Size(82, 24)
            Me.rbtnDSTextBox.TabIndex = 1
            Me.rbtnDSTextBox.Text = "Text Box"
            '
            'rbtnDSLiteral
            '
            Me.rbtnDSLiteral.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            Me.rbtnDSLiteral.Location = New System.Drawing.Point(24, 24)
            Me.rbtnDSLiteral.Name = "rbtnDSLiteral"
            Me.rbtnDSLiteral.Size = New System.Drawing.Size(80, 24)
            Me.rbtnDSLiteral.TabIndex = 0
            Me.rbtnDSLiteral.Text = "Literal"
            '
            'lblStyleOthers
            '
            Me.lblStyleOthers.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            Me.lblStyleOthers.Location = New System.Drawing.Point(440, 8)
            Me.lblStyleOthers.Margin = New System.Windows.Forms.Padding(0)
            Me.lblStyleOthers.Name = "lblStyleOthers"
            Me.lblStyleOthers.Size = New System.Drawing.Size(79, 16)
            Me.lblStyleOthers.TabIndex = 30
            Me.lblStyleOthers.Text = "Other Controls"
            Me.lblStyleOthers.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
            '
            'lblStylesButton
            '
            Me.lblStylesButton.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            Me.lblStylesButton.Location = New System.Drawing.Point(231, 8)
            Me.lblStylesButton.Margin = New System.Windows.Forms.Padding(0)
            Me.lblStylesButton.Name = "lblStylesButton"
            Me.lblStylesButton.Size = New System.Drawing.Size(96, 16)
            Me.lblStylesButton.TabIndex = 29
            Me.lblStylesButton.Text = "Button Controls"
            Me.lblStylesButton.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
            '
            'lblStyleList
            '
            Me.lblStyleList.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            Me.lblStyleList.Location = New System.Drawing.Point(110, 8)
            Me.lblStyleList.Name = "lblStyleList"
            Me.lblStyleList.Size = New System.Drawing.Size(96, 16)
            Me.lblStyleList.TabIndex = 28
            Me.lblStyleList.Text = "List Controls"
            Me.lblStyleList.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
            '
            'lblStyleText
            '
            Me.lblStyleText.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            Me.lblStyleText.Location = New System.Drawing.Point(7, 8)
            Me.lblStyleText.Name = "lblStyleText"
            Me.lblStyleText.Size = New System.Drawing.Size(96, 16)
            Me.lblStyleText.TabIndex = 27
            Me.lblStyleText.Text = "Text Controls"
            Me.lblStyleText.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
            '
            'rbtnDSCheckBox
            '
            Me.rbtnDSCheckBox.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            Me.rbtnDSCheckBox.Location = New System.Drawing.Point(440, 24)
            Me.rbtnDSCheckBox.Name = "rbtnDSCheckBox"
            Me.rbtnDSCheckBox.Size = New System.Drawing.Size(97, 24)
            Me.rbtnDSCheckBox.TabIndex = 9
            Me.rbtnDSCheckBox.Text = "Check Box"
            '
            'rbtnDSFileUpload
            '
            Me.rbtnDSFileUpload.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            Me.rbtnDSFileUpload.Location = New System.Drawing.Point(331, 24)
            Me.rbtnDSFileUpload.Name = "rbtnDSFileUpload"
            Me.rbtnDSFileUpload.Size = New System.Drawing.Size(93, 24)
            Me.rbtnDSFileUpload.TabIndex = 10
            Me.rbtnDSFileUpload.Text = "File Upload"
            '
            'pbxDisplayStyleHelp
            '
            Me.pbxDisplayStyleHelp.Image = CType(resources.GetObject("pbxDisplayStyleHelp.Image"), System.Drawing.Image)
            Me.pbxDisplayStyleHelp.Location = New System.Drawing.Point(520, 8)
            Me.pbxDisplayStyleHelp.Name = "pbxDisplayStyleHelp"
            Me.pbxDisplayStyleHelp.Size = New System.Drawing.Size(22, 21)
            Me.pbxDisplayStyleHelp.TabIndex = 42
            Me.pbxDisplayStyleHelp.TabStop = False
            '
            'cbxUseDateSelector
            '
            Me.cbxUseDateSelector.Location = New System.Drawing.Point(129, 169)
            Me.cbxUseDateSelector.Name = "cbxUseDateSelector"
            Me.cbxUseDateSelector.Size = New System.Drawing.Size(199, 16)
            Me.cbxUseDateSelector.TabIndex = 40
            Me.cbxUseDateSelector.Text = "Show a Date Selector control"
            '
            'lblTableFieldLabel
            '
            Me.lblTableFieldLabel.Location = New System.Drawing.Point(5, 7)
            Me.lblTableFieldLabel.Name = "lblTableFieldLabel"
            Me.lblTableFieldLabel.Size = New System.Drawing.Size(65, 16)
            Me.lblTableFieldLabel.TabIndex = 37
            Me.lblTableFieldLabel.Text = "Table/Field: "
            Me.lblTableFieldLabel.TextAlign = System.Drawing.ContentAlignment.MiddleRight
            '
            'lblTableField
            '
            Me.lblTableField.AutoSize = True
            Me.lblTableField.Location = New System.Drawing.Point(84, 7)
            Me.lblTableField.Name = "lblTableField"
            Me.lblTableField.Size = New System.Drawing.Size(67, 13)
            Me.lblTableField.TabIndex = 38
            Me.lblTableField.Text = "Table/Field: "
            Me.lblTableField.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
            '
            'lblNoTableField
            '
            Me.lblNoTableField.AutoSize = True
            Me.lblNoTableField.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            Me.lblNoTableField.Location = New System.Drawing.Point(84, 8)
            Me.lblNoTableField.Name = "lblNoTableField"
            Me.lblNoTableField.Size = New System.Drawing.Size(313, 13)
            Me.lblNoTableField.TabIndex = 39
            Me.lblNoTableField.Text = "Select a ""Database field"" on the Property Sheet to complete the configuration."
            Me.lblNoTableField.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
            '
            'FieldValueTypeBinder
            '
            Me.AutoScroll = False
            Me.Controls.Add(Me.gbxDisplayStyle)
            Me.Controls.Add(Me.lblTableField)
            Me.Controls.Add(Me.lblTableFieldLabel)
            Me.Controls.Add(Me.pnlDisplayStyle)
            Me.Controls.Add(Me.lblNoTableField)
            Me.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            Me.Name = "FieldValueTypeBinder"
            Me.Size = New System.Drawing.Size(564, 818)
            Me.pnlDisplayStyle.ResumeLayout(False)
            CType(Me.pbxDisplayStyleHelp, System.ComponentModel.ISupportInitialize).EndInit()
            Me.ResumeLayout(False)
            Me.PerformLayout()

        End Sub
        Friend WithEvents lblStylesFile As System.Windows.Forms.Label
        Friend WithEvents rbtnDSFileDownLoad As System.Windows.Forms.RadioButton

        Private components As System.ComponentModel.IContainer

        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
            MyBase.Dispose(disposing)
        End Sub

        Friend WithEvents gbxDisplayStyle As ClippedGroupBox
        Friend WithEvents lblStyleOthers As System.Windows.Forms.Label
        Friend WithEvents lblStylesButton As System.Windows.Forms.Label
        Friend WithEvents lblStyleList As System.Windows.Forms.Label
        Friend WithEvents lblStyleText As System.Windows.Forms.Label
        Friend WithEvents rbtnDSLiteral As System.Windows.Forms.RadioButton
        Friend WithEvents rbtnDSTextBox As System.Windows.Forms.RadioButton
        Friend WithEvents rbtnDSLabel As System.Windows.Forms.RadioButton
        Friend WithEvents rbtnDSDropDownList As System.Windows.Forms.RadioButton
        Friend WithEvents rbtnDSListBox As System.Windows.Forms.RadioButton
        Friend WithEvents rbtnDSRadioButtonList As System.Windows.Forms.RadioButton
        Friend WithEvents rbtnDSSelector As System.Windows.Forms.RadioButton
        Friend WithEvents rbtnDSPushButton As System.Windows.Forms.RadioButton
        Friend WithEvents rbtnDSLinkButton As System.Windows.Forms.RadioButton
        Friend WithEvents rbtnDSImageButton As System.Windows.Forms.RadioButton
        Friend WithEvents rbtnDSImage As System.Windows.Forms.RadioButton
        Friend WithEvents rbtnDSFileUpload As System.Windows.Forms.RadioButton
        Friend WithEvents rbtnDSCheckBox As System.Windows.Forms.RadioButton
        Friend WithEvents pnlDisplayStyle As System.Windows.Forms.Panel
        Friend WithEvents ttpToolTip As System.Windows.Forms.ToolTip
        Friend WithEvents pbxDisplayStyleHelp As System.Windows.Forms.PictureBox
        Friend WithEvents lblTableFieldLabel As System.Windows.Forms.Label
        Friend WithEvents lblTableField As System.Windows.Forms.Label
        Friend WithEvents lblNoTableField As System.Windows.Forms.Label
        Friend WithEvents cbxUseDateSelector As System.Windows.Forms.CheckBox

    End Class
End Namespace
