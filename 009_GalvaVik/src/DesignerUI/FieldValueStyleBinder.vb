Imports System.ComponentModel
Imports System.Windows.Forms.ComboBox
Imports System.Web
Imports WinFXWrapper

Imports GalvaVik.Design
Imports GalvaVik.TagParser
Imports GalvaVik.TagUtil
Imports GalvaVik.Licensing
Imports System.Text

Imports System.Web.Services
Imports System.Windows.Forms.VisualStyles

Imports GalvaVik.LayoutObject


Namespace DesignerUI
Partial Friend Class FieldValueStyleBinder
    Inherits TagBinderBase

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()

        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FieldValueStyleBinder))
        Me.gbxDSOptions = New GalvaVik.DesignerUI.ClippedGroupBox
        Me.pnlLiteralLabelStyleOptions = New System.Windows.Forms.Panel
        Me.gbxEncoding = New System.Windows.Forms.GroupBox
        Me.rbtnEncodeWrap = New System.Windows.Forms.RadioButton
        Me.rbtnEncodeNoWrap = New System.Windows.Forms.RadioButton
        Me.rbtnNoEncoding = New System.Windows.Forms.RadioButton
        Me.lblUseTextFormat = New System.Windows.Forms.Label
        Me.lblUseNullValueText = New System.Windows.Forms.Label
        Me.txtTextFormat = New System.Windows.Forms.TextBox
        Me.InfoTip3 = New GalvaVik.DesignerUI.InfoTip
        Me.txtNullText = New System.Windows.Forms.TextBox
        Me.InfoTip1 = New GalvaVik.DesignerUI.InfoTip
        Me.ttpSaveDataInfoTip = New GalvaVik.DesignerUI.InfoTip
        Me.cbxSaveData = New System.Windows.Forms.CheckBox
        Me.cmbShowAsHTML = New System.Windows.Forms.ComboBox
        Me.lblShowAsHTML = New System.Windows.Forms.Label
        Me.lblASPRows = New System.Windows.Forms.Label
        Me.lblRTEHeightPixels = New System.Windows.Forms.Label
        Me.lblRTEWidthPixels = New System.Windows.Forms.Label
        Me.lblRTEHeight = New System.Windows.Forms.Label
        Me.lblRTEWidth = New System.Windows.Forms.Label
        Me.txtRTEHeight = New Global.GalvaVik.IntegerTextBox
        Me.txtRTEWidth = New Global.GalvaVik.IntegerTextBox
        Me.lblEditorType = New System.Windows.Forms.Label
        Me.cmbEditorType = New System.Windows.Forms.ComboBox
        Me.pnlTextBoxStyleOptions = New System.Windows.Forms.Panel
        Me.pnlDateSelectorOptions = New System.Windows.Forms.Panel
        Me.lblDateSelectorOption = New System.Windows.Forms.Label
        Me.rbtnUseDateSelectorPopup = New System.Windows.Forms.RadioButton
        Me.rbtnUseDateSelectorAuto = New System.Windows.Forms.RadioButton
        Me.rbtnUseDateSelectorNo = New System.Windows.Forms.RadioButton
        Me.rbtnUseDateSelectorDefault = New System.Windows.Forms.RadioButton
        Me.lblTextMode = New System.Windows.Forms.Label
        Me.txtTextBoxRows = New Global.GalvaVik.IntegerTextBox
        Me.txtTextBoxColumns = New Global.GalvaVik.IntegerTextBox
        Me.lblTextBoxRows = New System.Windows.Forms.Label
        Me.rbtnTMPassword = New System.Windows.Forms.RadioButton
        Me.rbtnTMMultiLine = New System.Windows.Forms.RadioButton
        Me.rbtnTMSingleLine = New System.Windows.Forms.RadioButton
        Me.lblTextBoxColumns = New System.Windows.Forms.Label
        Me.cbxUseDateSelector = New System.Windows.Forms.CheckBox
        Me.pnlCheckBoxStyleOptions = New System.Windows.Forms.Panel
        Me.InfoTip2 = New GalvaVik.DesignerUI.InfoTip
        Me.lblUncheckedValue = New System.Windows.Forms.Label
        Me.lblCheckedValue = New System.Windows.Forms.Label
        Me.txtUncheckedValue = New System.Windows.Forms.TextBox
        Me.txtCheckedValue = New System.Windows.Forms.TextBox
        Me.pnlListStyleOptions = New System.Windows.Forms.Panel
        Me.pbxListStyleHelp = New System.Windows.Forms.PictureBox
        Me.txtMaxItemsToDisplay = New Global.GalvaVik.IntegerTextBox
        Me.txtSpecifiedItems = New System.Windows.Forms.TextBox
        Me.rbtnSpecifyItems = New System.Windows.Forms.RadioButton
        Me.lblMaxItemsToDisplay = New System.Windows.Forms.Label
        Me.rbtnCreateFromDB = New System.Windows.Forms.RadioButton
        Me.pnlFileDownload = New System.Windows.Forms.Panel
        Me.pbxFlDownLoadFldHelp = New System.Windows.Forms.PictureBox
        Me.cmbField = New System.Windows.Forms.ComboBox
        Me.lblFieldLabel = New System.Windows.Forms.Label
        Me.pnlButtonStyleOptions = New GalvaVik.DesignerUI.ButtonPropertiesPanel
        Me.ttpToolTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.btnEditDisplayProperties = New System.Windows.Forms.Button
        Me.lblTableFieldLabel = New System.Windows.Forms.Label
        Me.lblTableField = New System.Windows.Forms.Label
        Me.lblNoTableField = New System.Windows.Forms.Label
        Me.gbxDisplayFormat = New GalvaVik.DesignerUI.ClippedGroupBox
        Me.cbxVisible = New System.Windows.Forms.CheckBox
        Me.PictureBox1 = New System.Windows.Forms.PictureBox
        Me.cmbDisplayFormat = New System.Windows.Forms.ComboBox
        Me.lblDisplayFormat = New System.Windows.Forms.Label
        Me.cbxRequired = New System.Windows.Forms.CheckBox
        Me.pnlLiteralLabelStyleOptions.SuspendLayout()
        Me.gbxEncoding.SuspendLayout()
        Me.pnlTextBoxStyleOptions.SuspendLayout()
        Me.pnlDateSelectorOptions.SuspendLayout()
        Me.pnlCheckBoxStyleOptions.SuspendLayout()
        Me.pnlListStyleOptions.SuspendLayout()
        CType(Me.pbxListStyleHelp, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlFileDownload.SuspendLayout()
        CType(Me.pbxFlDownLoadFldHelp, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'gbxDSOptions
        '
        Me.gbxDSOptions.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gbxDSOptions.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.gbxDSOptions.LineText = "Display Style Options"
        Me.gbxDSOptions.Location = New System.Drawing.Point(1, 108)
        Me.gbxDSOptions.Margin = New System.Windows.Forms.Padding(3, 0, 3, 0)
        Me.gbxDSOptions.Name = "gbxDSOptions"
        Me.gbxDSOptions.Size = New System.Drawing.Size(565, 18)
        Me.gbxDSOptions.TabIndex = 28
        Me.gbxDSOptions.TabStop = False
        '
        'pnlLiteralLabelStyleOptions
        '
        Me.pnlLiteralLabelStyleOptions.Controls.Add(Me.gbxEncoding)
        Me.pnlLiteralLabelStyleOptions.Controls.Add(Me.lblUseTextFormat)
        Me.pnlLiteralLabelStyleOptions.Controls.Add(Me.lblUseNullValueText)
        Me.pnlLiteralLabelStyleOptions.Controls.Add(Me.txtTextFormat)
        Me.pnlLiteralLabelStyleOptions.Controls.Add(Me.InfoTip3)
        Me.pnlLiteralLabelStyleOptions.Controls.Add(Me.txtNullText)
        Me.pnlLiteralLabelStyleOptions.Controls.Add(Me.InfoTip1)
        Me.pnlLiteralLabelStyleOptions.Controls.Add(Me.ttpSaveDataInfoTip)
        Me.pnlLiteralLabelStyleOptions.Controls.Add(Me.cbxSaveData)
        Me.pnlLiteralLabelStyleOptions.Controls.Add(Me.cmbShowAsHTML)
        Me.pnlLiteralLabelStyleOptions.Controls.Add(Me.lblShowAsHTML)
        Me.pnlLiteralLabelStyleOptions.Location = New System.Drawing.Point(0, 129)
        Me.pnlLiteralLabelStyleOptions.Name = "pnlLiteralLabelStyleOptions"
        Me.pnlLiteralLabelStyleOptions.Size = New System.Drawing.Size(515, 325)
        Me.pnlLiteralLabelStyleOptions.TabIndex = 30
        Me.pnlLiteralLabelStyleOptions.TabStop = True
        '
        'gbxEncoding
        '
        Me.gbxEncoding.Controls.Add(Me.rbtnEncodeWrap)
        Me.gbxEncoding.Controls.Add(Me.rbtnEncodeNoWrap)
        Me.gbxEncoding.Controls.Add(Me.rbtnNoEncoding)
        Me.gbxEncoding.Location = New System.Drawing.Point(43, 190)
        Me.gbxEncoding.Name = "gbxEncoding"
        Me.gbxEncoding.Size = New System.Drawing.Size(388, 77)
        Me.gbxEncoding.TabIndex = 1
        Me.gbxEncoding.TabStop = False
        Me.gbxEncoding.Text = "White space encoding"
        '
        'rbtnEncodeWrap
        '
        Me.rbtnEncodeWrap.AutoSize = True
        Me.rbtnEncodeWrap.Location = New System.Drawing.Point(6, 54)
        Me.rbtnEncodeWrap.Name = "rbtnEncodeWrap"
        Me.rbtnEncodeWrap.Size = New System.Drawing.Size(261, 17)
        Me.rbtnEncodeWrap.TabIndex = 2
        Me.rbtnEncodeWrap.TabStop = True
        Me.rbtnEncodeWrap.Text = "HTML encode white space with wrapping allowed"
        Me.rbtnEncodeWrap.UseVisualStyleBackColor = True
        '
        'rbtnEncodeNoWrap
        '
        Me.rbtnEncodeNoWrap.AutoSize = True
        Me.rbtnEncodeNoWrap.Location = New System.Drawing.Point(6, 37)
        Me.rbtnEncodeNoWrap.Name = "rbtnEncodeNoWrap"
        Me.rbtnEncodeNoWrap.Size = New System.Drawing.Size(237, 17)
        Me.rbtnEncodeNoWrap.TabIndex = 1
        Me.rbtnEncodeNoWrap.TabStop = True
        Me.rbtnEncodeNoWrap.Text = "HTML encode white space with no wrapping"
        Me.rbtnEncodeNoWrap.UseVisualStyleBackColor = True
        '
        'rbtnNoEncoding
        '
        Me.rbtnNoEncoding.AutoSize = True
        Me.rbtnNoEncoding.Location = New System.Drawing.Point(6, 19)
        Me.rbtnNoEncoding.Name = "rbtnNoEncoding"
        Me.rbtnNoEncoding.Size = New System.Drawing.Size(87, 17)
        Me.rbtnNoEncoding.TabIndex = 0
        Me.rbtnNoEncoding.TabStop = True
        Me.rbtnNoEncoding.Text = "No Encoding"
        Me.rbtnNoEncoding.UseVisualStyleBackColor = True
        '
        'lblUseTextFormat
        '
        Me.lblUseTextFormat.AutoSize = True
        Me.lblUseTextFormat.Location = New System.Drawing.Point(43, 4)
        Me.lblUseTextFormat.Name = "lblUseTextFormat"
        Me.lblUseTextFormat.Size = New System.Drawing.Size(195, 13)
        Me.lblUseTextFormat.TabIndex = 12
        Me.lblUseTextFormat.Text = "Display this when field contains a value:"
        '
        'lblUseNullValueText
        '
        Me.lblUseNullValueText.AutoSize = True
        Me.lblUseNullValueText.Location = New System.Drawing.Point(43, 98)
        Me.lblUseNullValueText.Name = "lblUseNullValueText"
        Me.lblUseNullValueText.Size = New System.Drawing.Size(192, 13)
        Me.lblUseNullValueText.TabIndex = 11
        Me.lblUseNullValueText.Text = "Display this when field is empty (NULL):"
        '
        'txtTextFormat
        '
        Me.txtTextFormat.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtTextFormat.Location = New System.Drawing.Point(63, 22)
        Me.txtTextFormat.Multiline = True
        Me.txtTextFormat.Name = "txtTextFormat"
        Me.txtTextFormat.Size = New System.Drawing.Size(340, 65)
        Me.txtTextFormat.TabIndex = 8
        '
        'InfoTip3
        '
        Me.InfoTip3.AutomaticDelay = 500
        Me.InfoTip3.AutoPopDelay = 5000
        Me.InfoTip3.Image = CType(resources.GetObject("InfoTip3.Image"), System.Drawing.Image)
        Me.InfoTip3.InfoText = resources.GetString("InfoTip3.InfoText")
        Me.InfoTip3.InitialDelay = 500
        Me.InfoTip3.Location = New System.Drawing.Point(248, 4)
        Me.InfoTip3.Name = "InfoTip3"
        Me.InfoTip3.Size = New System.Drawing.Size(16, 16)
        Me.InfoTip3.TabIndex = 9
        '
        'txtNullText
        '
        Me.txtNullText.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtNullText.Location = New System.Drawing.Point(63, 115)
        Me.txtNullText.Multiline = True
        Me.txtNullText.Name = "txtNullText"
        Me.txtNullText.Size = New System.Drawing.Size(340, 65)
        Me.txtNullText.TabIndex = 0
        '
        'InfoTip1
        '
        Me.InfoTip1.AutomaticDelay = 500
        Me.InfoTip1.AutoPopDelay = 5000
        Me.InfoTip1.Image = CType(resources.GetObject("InfoTip1.Image"), System.Drawing.Image)
        Me.InfoTip1.InfoText = "The text to display if the database field value is NULL. By default, it is a non-" & _
            "breaking space (&nbsp;).  You can specify any HTML text such as: <font color=red>N" & _
            "o value specified</font>."
        Me.InfoTip1.InitialDelay = 500
        Me.InfoTip1.Location = New System.Drawing.Point(248, 95)
        Me.InfoTip1.Name = "InfoTip1"
        Me.InfoTip1.Size = New System.Drawing.Size(16, 16)
        Me.InfoTip1.TabIndex = 20
        '
        'ttpSaveDataInfoTip
        '
        Me.ttpSaveDataInfoTip.AutomaticDelay = 500
        Me.ttpSaveDataInfoTip.AutoPopDelay = 5000
        Me.ttpSaveDataInfoTip.Image = CType(resources.GetObject("ttpSaveDataInfoTip.Image"), System.Drawing.Image)
        Me.ttpSaveDataInfoTip.InfoText = "Save the field value to the database even though the user cannot edit the value. " & _
            " You may want to do this when the value is programmatically set by custom code."
        Me.ttpSaveDataInfoTip.InitialDelay = 500
        Me.ttpSaveDataInfoTip.Location = New System.Drawing.Point(207, 278)
        Me.ttpSaveDataInfoTip.Name = "ttpSaveDataInfoTip"
        Me.ttpSaveDataInfoTip.Size = New System.Drawing.Size(16, 16)
        Me.ttpSaveDataInfoTip.TabIndex = 4
        '
        'cbxSaveData
        '
        Me.cbxSaveData.Location = New System.Drawing.Point(43, 275)
        Me.cbxSaveData.Name = "cbxSaveData"
        Me.cbxSaveData.Size = New System.Drawing.Size(240, 24)
        Me.cbxSaveData.TabIndex = 3
        Me.cbxSaveData.Text = "Save field value to database"
        '
        'cmbShowAsHTML
        '
        Me.cmbShowAsHTML.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbShowAsHTML.Items.AddRange(New Object() {"Default", "HTML source", "Rich text"})
        Me.cmbShowAsHTML.Location = New System.Drawing.Point(142, 300)
        Me.cmbShowAsHTML.MaxDropDownItems = 10
        Me.cmbShowAsHTML.Name = "cmbShowAsHTML"
        Me.cmbShowAsHTML.Size = New System.Drawing.Size(150, 21)
        Me.cmbShowAsHTML.Sorted = True
        Me.cmbShowAsHTML.TabIndex = 7
        '
        'lblShowAsHTML
        '
        Me.lblShowAsHTML.Location = New System.Drawing.Point(43, 300)
        Me.lblShowAsHTML.Name = "lblShowAsHTML"
        Me.lblShowAsHTML.Size = New System.Drawing.Size(100, 19)
        Me.lblShowAsHTML.TabIndex = 6
        Me.lblShowAsHTML.Text = "Display text as:"
        Me.lblShowAsHTML.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblASPRows
        '
        Me.lblASPRows.Location = New System.Drawing.Point(390, 103)
        Me.lblASPRows.Name = "lblASPRows"
        Me.lblASPRows.Size = New System.Drawing.Size(50, 16)
        Me.lblASPRows.TabIndex = 5
        Me.lblASPRows.Text = TEXTBOXROWS_PARAM_NAME
        Me.lblASPRows.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblRTEHeightPixels
        '
        Me.lblRTEHeightPixels.Location = New System.Drawing.Point(390, 125)
        Me.lblRTEHeightPixels.Name = "lblRTEHeightPixels"
        Me.lblRTEHeightPixels.Size = New System.Drawing.Size(50, 16)
        Me.lblRTEHeightPixels.TabIndex = 11
        Me.lblRTEHeightPixels.Text = "Pixels"
        Me.lblRTEHeightPixels.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblRTEWidthPixels
        '
        Me.lblRTEWidthPixels.Location = New System.Drawing.Point(390, 147)
        Me.lblRTEWidthPixels.Name = "lblRTEWidthPixels"
        Me.lblRTEWidthPixels.Size = New System.Drawing.Size(50, 16)
        Me.lblRTEWidthPixels.TabIndex = 12
        Me.lblRTEWidthPixels.Text = "Pixels"
        Me.lblRTEWidthPixels.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblRTEHeight
        '
        Me.lblRTEHeight.Location = New System.Drawing.Point(242, 125)
        Me.lblRTEHeight.Name = "lblRTEHeight"
        Me.lblRTEHeight.Size = New System.Drawing.Size(100, 16)
        Me.lblRTEHeight.TabIndex = 6
        Me.lblRTEHeight.Text = "Editor Height:"
        Me.lblRTEHeight.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblRTEWidth
        '
        Me.lblRTEWidth.Location = New System.Drawing.Point(242, 147)
        Me.lblRTEWidth.Name = "lblRTEWidth"
        Me.lblRTEWidth.Size = New System.Drawing.Size(100, 16)
        Me.lblRTEWidth.TabIndex = 7
        Me.lblRTEWidth.Text = "Editor Width:"
        Me.lblRTEWidth.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtRTEHeight
        '
        Me.txtRTEHeight.Location = New System.Drawing.Point(347, 123)
        Me.txtRTEHeight.Name = "txtRTEHeight"
        Me.txtRTEHeight.Size = New System.Drawing.Size(40, 20)
        Me.txtRTEHeight.TabIndex = 8
        '
        'txtRTEWidth
        '
        Me.txtRTEWidth.Location = New System.Drawing.Point(347, 145)
        Me.txtRTEWidth.Name = "txtRTEWidth"
        Me.txtRTEWidth.Size = New System.Drawing.Size(40, 20)
        Me.txtRTEWidth.TabIndex = 9
        '
        'lblEditorType
        '
        Me.lblEditorType.Location = New System.Drawing.Point(242, 80)
        Me.lblEditorType.Name = "lblEditorType"
        Me.lblEditorType.Size = New System.Drawing.Size(100, 16)
        Me.lblEditorType.TabIndex = 10
        Me.lblEditorType.Text = "Editor"
        Me.lblEditorType.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'cmbEditorType
        '
        Me.cmbEditorType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbEditorType.Enabled = False
        Me.cmbEditorType.Items.AddRange(New Object() {"ASP Multi-line", "Default", "HTML Editor", "Cute Editor", "CKEditor"})
        Me.cmbEditorType.Location = New System.Drawing.Point(347, 78)
        Me.cmbEditorType.MaxDropDownItems = 10
        Me.cmbEditorType.Name = "cmbEditorType"
        Me.cmbEditorType.Size = New System.Drawing.Size(110, 21)
        Me.cmbEditorType.Sorted = True
        Me.cmbEditorType.TabIndex = 11
        '
        'pnlTextBoxStyleOptions
        '
        Me.pnlTextBoxStyleOptions.Controls.Add(Me.pnlDateSelectorOptions)
        Me.pnlTextBoxStyleOptions.Controls.Add(Me.lblTextMode)
        Me.pnlTextBoxStyleOptions.Controls.Add(Me.txtTextBoxRows)
        Me.pnlTextBoxStyleOptions.Controls.Add(Me.txtTextBoxColumns)
        Me.pnlTextBoxStyleOptions.Controls.Add(Me.lblTextBoxRows)
        Me.pnlTextBoxStyleOptions.Controls.Add(Me.lblRTEWidthPixels)
        Me.pnlTextBoxStyleOptions.Controls.Add(Me.lblRTEHeightPixels)
        Me.pnlTextBoxStyleOptions.Controls.Add(Me.lblASPRows)
        Me.pnlTextBoxStyleOptions.Controls.Add(Me.txtRTEWidth)
        Me.pnlTextBoxStyleOptions.Controls.Add(Me.txtRTEHeight)
        Me.pnlTextBoxStyleOptions.Controls.Add(Me.lblRTEWidth)
        Me.pnlTextBoxStyleOptions.Controls.Add(Me.lblRTEHeight)
        Me.pnlTextBoxStyleOptions.Controls.Add(Me.cmbEditorType)
        Me.pnlTextBoxStyleOptions.Controls.Add(Me.lblEditorType)
        Me.pnlTextBoxStyleOptions.Controls.Add(Me.rbtnTMPassword)
        Me.pnlTextBoxStyleOptions.Controls.Add(Me.rbtnTMMultiLine)
        Me.pnlTextBoxStyleOptions.Controls.Add(Me.rbtnTMSingleLine)
        Me.pnlTextBoxStyleOptions.Controls.Add(Me.lblTextBoxColumns)
        Me.pnlTextBoxStyleOptions.Location = New System.Drawing.Point(1, 164)
        Me.pnlTextBoxStyleOptions.Name = "pnlTextBoxStyleOptions"
        Me.pnlTextBoxStyleOptions.Size = New System.Drawing.Size(480, 249)
        Me.pnlTextBoxStyleOptions.TabIndex = 2
        Me.pnlTextBoxStyleOptions.TabStop = True
        '
        'pnlDateSelectorOptions
        '
        Me.pnlDateSelectorOptions.Controls.Add(Me.lblDateSelectorOption)
        Me.pnlDateSelectorOptions.Controls.Add(Me.rbtnUseDateSelectorPopup)
        Me.pnlDateSelectorOptions.Controls.Add(Me.rbtnUseDateSelectorAuto)
        Me.pnlDateSelectorOptions.Controls.Add(Me.rbtnUseDateSelectorNo)
        Me.pnlDateSelectorOptions.Controls.Add(Me.rbtnUseDateSelectorDefault)
        Me.pnlDateSelectorOptions.Location = New System.Drawing.Point(1, 165)
        Me.pnlDateSelectorOptions.Name = "pnlDateSelectorOptions"
        Me.pnlDateSelectorOptions.Size = New System.Drawing.Size(433, 77)
        Me.pnlDateSelectorOptions.TabIndex = 85
        '
        'lblDateSelectorOption
        '
        Me.lblDateSelectorOption.AutoSize = True
        Me.lblDateSelectorOption.Location = New System.Drawing.Point(7, 4)
        Me.lblDateSelectorOption.Name = "lblDateSelectorOption"
        Me.lblDateSelectorOption.Size = New System.Drawing.Size(75, 13)
        Me.lblDateSelectorOption.TabIndex = 3
        Me.lblDateSelectorOption.Text = "Date Selector:"
        '
        'rbtnUseDateSelectorPopup
        '
        Me.rbtnUseDateSelectorPopup.AutoSize = True
        Me.rbtnUseDateSelectorPopup.Location = New System.Drawing.Point(128, 44)
        Me.rbtnUseDateSelectorPopup.Name = "rbtnUseDateSelectorPopup"
        Me.rbtnUseDateSelectorPopup.Size = New System.Drawing.Size(191, 17)
        Me.rbtnUseDateSelectorPopup.TabIndex = 2
        Me.rbtnUseDateSelectorPopup.TabStop = True
        Me.rbtnUseDateSelectorPopup.Text = "Calendar with an associated button"
        Me.rbtnUseDateSelectorPopup.UseVisualStyleBackColor = True
        '
        'rbtnUseDateSelectorAuto
        '
        Me.rbtnUseDateSelectorAuto.AutoSize = True
        Me.rbtnUseDateSelectorAuto.Location = New System.Drawing.Point(128, 24)
        Me.rbtnUseDateSelectorAuto.Name = "rbtnUseDateSelectorAuto"
        Me.rbtnUseDateSelectorAuto.Size = New System.Drawing.Size(109, 17)
        Me.rbtnUseDateSelectorAuto.TabIndex = 1
        Me.rbtnUseDateSelectorAuto.TabStop = True
        Me.rbtnUseDateSelectorAuto.Text = "Automatic Pop-up"
        Me.rbtnUseDateSelectorAuto.UseVisualStyleBackColor = True
        '
        'rbtnUseDateSelectorNo
        '
        Me.rbtnUseDateSelectorNo.AutoSize = True
        Me.rbtnUseDateSelectorNo.Location = New System.Drawing.Point(128, 64)
        Me.rbtnUseDateSelectorNo.Name = "rbtnUseDateSelectorNo"
        Me.rbtnUseDateSelectorNo.Size = New System.Drawing.Size(51, 17)
        Me.rbtnUseDateSelectorNo.TabIndex = 0
        Me.rbtnUseDateSelectorNo.TabStop = True
        Me.rbtnUseDateSelectorNo.Text = "None"
        Me.rbtnUseDateSelectorNo.UseVisualStyleBackColor = True
        '
        'rbtnUseDateSelectorDefault
        '
        Me.rbtnUseDateSelectorDefault.AutoSize = True
        Me.rbtnUseDateSelectorDefault.Checked = True
        Me.rbtnUseDateSelectorDefault.Location = New System.Drawing.Point(128, 4)
        Me.rbtnUseDateSelectorDefault.Name = "rbtnUseDateSelectorDefault"
        Me.rbtnUseDateSelectorDefault.Size = New System.Drawing.Size(59, 17)
        Me.rbtnUseDateSelectorDefault.TabIndex = 2
        Me.rbtnUseDateSelectorDefault.TabStop = True
        Me.rbtnUseDateSelectorDefault.Text = "Default"
        Me.rbtnUseDateSelectorDefault.UseVisualStyleBackColor = True
        '
        'lblTextMode
        '
        Me.lblTextMode.Location = New System.Drawing.Point(8, 35)
        Me.lblTextMode.Name = "lblTextMode"
        Me.lblTextMode.Size = New System.Drawing.Size(100, 23)
        Me.lblTextMode.TabIndex = 29
        Me.lblTextMode.Text = "Text mode:"
        Me.lblTextMode.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtTextBoxRows
        '
        Me.txtTextBoxRows.Location = New System.Drawing.Point(347, 101)
        Me.txtTextBoxRows.Name = "txtTextBoxRows"
        Me.txtTextBoxRows.Size = New System.Drawing.Size(40, 20)
        Me.txtTextBoxRows.TabIndex = 4
        '
        'txtTextBoxColumns
        '
        Me.txtTextBoxColumns.Location = New System.Drawing.Point(128, 7)
        Me.txtTextBoxColumns.Name = "txtTextBoxColumns"
        Me.txtTextBoxColumns.Size = New System.Drawing.Size(40, 20)
        Me.txtTextBoxColumns.TabIndex = 0
        '
        'lblTextBoxRows
        '
        Me.lblTextBoxRows.Location = New System.Drawing.Point(207, 103)
        Me.lblTextBoxRows.Name = "lblTextBoxRows"
        Me.lblTextBoxRows.Size = New System.Drawing.Size(135, 16)
        Me.lblTextBoxRows.TabIndex = 4
        Me.lblTextBoxRows.Text = "ASP Multi-line Height:"
        Me.lblTextBoxRows.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'rbtnTMPassword
        '
        Me.rbtnTMPassword.Location = New System.Drawing.Point(128, 60)
        Me.rbtnTMPassword.Name = "rbtnTMPassword"
        Me.rbtnTMPassword.Size = New System.Drawing.Size(104, 16)
        Me.rbtnTMPassword.TabIndex = 2
        Me.rbtnTMPassword.Text = PASSWORD_VALUE
        '
        'rbtnTMMultiLine
        '
        Me.rbtnTMMultiLine.Location = New System.Drawing.Point(128, 80)
        Me.rbtnTMMultiLine.Name = "rbtnTMMultiLine"
        Me.rbtnTMMultiLine.Size = New System.Drawing.Size(104, 16)
        Me.rbtnTMMultiLine.TabIndex = 3
        Me.rbtnTMMultiLine.Text = "Multi-line"
        '
        'rbtnTMSingleLine
        '
        Me.rbtnTMSingleLine.Location = New System.Drawing.Point(128, 40)
        Me.rbtnTMSingleLine.Name = "rbtnTMSingleLine"
        Me.rbtnTMSingleLine.Size = New System.Drawing.Size(104, 16)
        Me.rbtnTMSingleLine.TabIndex = 1
        Me.rbtnTMSingleLine.Text = "Single line"
        '
        'lblTextBoxColumns
        '
        Me.lblTextBoxColumns.Location = New System.Drawing.Point(8, 5)
        Me.lblTextBoxColumns.Name = "lblTextBoxColumns"
        Me.lblTextBoxColumns.Size = New System.Drawing.Size(100, 23)
        Me.lblTextBoxColumns.TabIndex = 1
        Me.lblTextBoxColumns.Text = "Text box columns:"
        Me.lblTextBoxColumns.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'cbxUseDateSelector
        '
        Me.cbxUseDateSelector.Location = New System.Drawing.Point(129, 169)
        Me.cbxUseDateSelector.Name = "cbxUseDateSelector"
        Me.cbxUseDateSelector.Size = New System.Drawing.Size(199, 16)
        Me.cbxUseDateSelector.TabIndex = 40
        Me.cbxUseDateSelector.Text = "Show a Date Selector control"
        '
        'pnlCheckBoxStyleOptions
        '
        Me.pnlCheckBoxStyleOptions.Controls.Add(Me.InfoTip2)
        Me.pnlCheckBoxStyleOptions.Controls.Add(Me.lblUncheckedValue)
        Me.pnlCheckBoxStyleOptions.Controls.Add(Me.lblCheckedValue)
        Me.pnlCheckBoxStyleOptions.Controls.Add(Me.txtUncheckedValue)
        Me.pnlCheckBoxStyleOptions.Controls.Add(Me.txtCheckedValue)
        Me.pnlCheckBoxStyleOptions.Location = New System.Drawing.Point(1, 164)
        Me.pnlCheckBoxStyleOptions.Name = "pnlCheckBoxStyleOptions"
        Me.pnlCheckBoxStyleOptions.Size = New System.Drawing.Size(352, 64)
        Me.pnlCheckBoxStyleOptions.TabIndex = 2
        Me.pnlCheckBoxStyleOptions.TabStop = True
        '
        'InfoTip2
        '
        Me.InfoTip2.AutomaticDelay = 500
        Me.InfoTip2.AutoPopDelay = 5000
        Me.InfoTip2.Image = CType(resources.GetObject("InfoTip2.Image"), System.Drawing.Image)
        Me.InfoTip2.InfoText = "These values correspond to the values in the database that determine whether the " & _
            "checkbox is ""Checked"" or not."
        Me.InfoTip2.InitialDelay = 500
        Me.InfoTip2.Location = New System.Drawing.Point(217, 22)
        Me.InfoTip2.Name = "InfoTip2"
        Me.InfoTip2.Size = New System.Drawing.Size(16, 16)
        Me.InfoTip2.TabIndex = 4
        '
        'lblUncheckedValue
        '
        Me.lblUncheckedValue.Location = New System.Drawing.Point(8, 31)
        Me.lblUncheckedValue.Name = "lblUncheckedValue"
        Me.lblUncheckedValue.Size = New System.Drawing.Size(96, 23)
        Me.lblUncheckedValue.TabIndex = 3
        Me.lblUncheckedValue.Text = "Unchecked value:"
        Me.lblUncheckedValue.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblCheckedValue
        '
        Me.lblCheckedValue.Location = New System.Drawing.Point(8, 7)
        Me.lblCheckedValue.Name = "lblCheckedValue"
        Me.lblCheckedValue.Size = New System.Drawing.Size(88, 23)
        Me.lblCheckedValue.TabIndex = 2
        Me.lblCheckedValue.Text = "Checked value:"
        Me.lblCheckedValue.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtUncheckedValue
        '
        Me.txtUncheckedValue.Location = New System.Drawing.Point(104, 33)
        Me.txtUncheckedValue.Name = "txtUncheckedValue"
        Me.txtUncheckedValue.Size = New System.Drawing.Size(104, 20)
        Me.txtUncheckedValue.TabIndex = 1
        '
        'txtCheckedValue
        '
        Me.txtCheckedValue.Location = New System.Drawing.Point(104, 8)
        Me.txtCheckedValue.Name = "txtCheckedValue"
        Me.txtCheckedValue.Size = New System.Drawing.Size(104, 20)
        Me.txtCheckedValue.TabIndex = 0
        '
        'pnlListStyleOptions
        '
        Me.pnlListStyleOptions.Controls.Add(Me.pbxListStyleHelp)
        Me.pnlListStyleOptions.Controls.Add(Me.txtMaxItemsToDisplay)
        Me.pnlListStyleOptions.Controls.Add(Me.txtSpecifiedItems)
        Me.pnlListStyleOptions.Controls.Add(Me.rbtnSpecifyItems)
        Me.pnlListStyleOptions.Controls.Add(Me.lblMaxItemsToDisplay)
        Me.pnlListStyleOptions.Controls.Add(Me.rbtnCreateFromDB)
        Me.pnlListStyleOptions.Location = New System.Drawing.Point(1, 164)
        Me.pnlListStyleOptions.Name = "pnlListStyleOptions"
        Me.pnlListStyleOptions.Size = New System.Drawing.Size(433, 218)
        Me.pnlListStyleOptions.TabIndex = 33
        Me.pnlListStyleOptions.TabStop = True
        '
        'pbxListStyleHelp
        '
        Me.pbxListStyleHelp.Image = CType(resources.GetObject("pbxListStyleHelp.Image"), System.Drawing.Image)
        Me.pbxListStyleHelp.Location = New System.Drawing.Point(232, 43)
        Me.pbxListStyleHelp.Name = "pbxListStyleHelp"
        Me.pbxListStyleHelp.Size = New System.Drawing.Size(20, 16)
        Me.pbxListStyleHelp.TabIndex = 84
        Me.pbxListStyleHelp.TabStop = False
        '
        'txtMaxItemsToDisplay
        '
        Me.txtMaxItemsToDisplay.Location = New System.Drawing.Point(182, 41)
        Me.txtMaxItemsToDisplay.Name = "txtMaxItemsToDisplay"
        Me.txtMaxItemsToDisplay.Size = New System.Drawing.Size(40, 20)
        Me.txtMaxItemsToDisplay.TabIndex = 1
        '
        'txtSpecifiedItems
        '
        Me.txtSpecifiedItems.AcceptsReturn = True
        Me.txtSpecifiedItems.Location = New System.Drawing.Point(35, 93)
        Me.txtSpecifiedItems.Multiline = True
        Me.txtSpecifiedItems.Name = "txtSpecifiedItems"
        Me.txtSpecifiedItems.Size = New System.Drawing.Size(167, 108)
        Me.txtSpecifiedItems.TabIndex = 3
        '
        'rbtnSpecifyItems
        '
        Me.rbtnSpecifyItems.Location = New System.Drawing.Point(17, 66)
        Me.rbtnSpecifyItems.Name = "rbtnSpecifyItems"
        Me.rbtnSpecifyItems.Size = New System.Drawing.Size(165, 24)
        Me.rbtnSpecifyItems.TabIndex = 2
        Me.rbtnSpecifyItems.Text = "Specify permitted values:"
        '
        'lblMaxItemsToDisplay
        '
        Me.lblMaxItemsToDisplay.Location = New System.Drawing.Point(40, 42)
        Me.lblMaxItemsToDisplay.Name = "lblMaxItemsToDisplay"
        Me.lblMaxItemsToDisplay.Size = New System.Drawing.Size(144, 16)
        Me.lblMaxItemsToDisplay.TabIndex = 2
        Me.lblMaxItemsToDisplay.Text = "Maximum items to display:"
        Me.lblMaxItemsToDisplay.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'rbtnCreateFromDB
        '
        Me.rbtnCreateFromDB.Location = New System.Drawing.Point(16, 8)
        Me.rbtnCreateFromDB.Name = "rbtnCreateFromDB"
        Me.rbtnCreateFromDB.Size = New System.Drawing.Size(363, 32)
        Me.rbtnCreateFromDB.TabIndex = 0
        Me.rbtnCreateFromDB.Text = "Create from database"
        '
        'pnlFileDownload
        '
        Me.pnlFileDownload.Controls.Add(Me.pbxFlDownLoadFldHelp)
        Me.pnlFileDownload.Controls.Add(Me.cmbField)
        Me.pnlFileDownload.Controls.Add(Me.lblFieldLabel)
        Me.pnlFileDownload.Location = New System.Drawing.Point(8, 163)
        Me.pnlFileDownload.Name = "pnlFileDownload"
        Me.pnlFileDownload.Size = New System.Drawing.Size(421, 144)
        Me.pnlFileDownload.TabIndex = 85
        Me.pnlFileDownload.TabStop = True
        '
        'pbxFlDownLoadFldHelp
        '
        Me.pbxFlDownLoadFldHelp.Image = CType(resources.GetObject("pbxFlDownLoadFldHelp.Image"), System.Drawing.Image)
        Me.pbxFlDownLoadFldHelp.Location = New System.Drawing.Point(398, 27)
        Me.pbxFlDownLoadFldHelp.Name = "pbxFlDownLoadFldHelp"
        Me.pbxFlDownLoadFldHelp.Size = New System.Drawing.Size(20, 16)
        Me.pbxFlDownLoadFldHelp.TabIndex = 84
        Me.pbxFlDownLoadFldHelp.TabStop = False
        '
        'cmbField
        '
        Me.cmbField.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbField.Location = New System.Drawing.Point(97, 23)
        Me.cmbField.MaxDropDownItems = 22
        Me.cmbField.Name = "cmbField"
        Me.cmbField.Size = New System.Drawing.Size(292, 21)
        Me.cmbField.TabIndex = 19
        '
        'lblFieldLabel
        '
        Me.lblFieldLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblFieldLabel.Location = New System.Drawing.Point(6, 22)
        Me.lblFieldLabel.Name = "lblFieldLabel"
        Me.lblFieldLabel.Size = New System.Drawing.Size(85, 17)
        Me.lblFieldLabel.TabIndex = 18
        Me.lblFieldLabel.Text = "File name &field:"
        Me.lblFieldLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'pnlButtonStyleOptions
        '
        Me.pnlButtonStyleOptions.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pnlButtonStyleOptions.ButtonType = Nothing
        Me.pnlButtonStyleOptions.HashItemTemplateID = Nothing
        Me.pnlButtonStyleOptions.IsDataValid = False
        Me.pnlButtonStyleOptions.Location = New System.Drawing.Point(0, 145)
        Me.pnlButtonStyleOptions.Name = "pnlButtonStyleOptions"
        Me.pnlButtonStyleOptions.PassThroughConsumerList = Nothing
        Me.pnlButtonStyleOptions.Size = New System.Drawing.Size(600, 580)
        Me.pnlButtonStyleOptions.TabIndex = 35
        '
        'btnEditDisplayProperties
        '
        Me.btnEditDisplayProperties.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnEditDisplayProperties.Location = New System.Drawing.Point(127, 75)
        Me.btnEditDisplayProperties.Name = "btnEditDisplayProperties"
        Me.btnEditDisplayProperties.Size = New System.Drawing.Size(154, 23)
        Me.btnEditDisplayProperties.TabIndex = 1
        Me.btnEditDisplayProperties.Text = "Global Display Properties..."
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
        'gbxDisplayFormat
        '
        Me.gbxDisplayFormat.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gbxDisplayFormat.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.gbxDisplayFormat.LineText = "Display Format"
        Me.gbxDisplayFormat.Location = New System.Drawing.Point(1, 27)
        Me.gbxDisplayFormat.Name = "gbxDisplayFormat"
        Me.gbxDisplayFormat.Size = New System.Drawing.Size(563, 15)
        Me.gbxDisplayFormat.TabIndex = 42
        Me.gbxDisplayFormat.TabStop = False
        '
        'cbxVisible
        '
        Me.cbxVisible.Location = New System.Drawing.Point(43, 49)
        Me.cbxVisible.Name = "cbxVisible"
        Me.cbxVisible.Size = New System.Drawing.Size(75, 24)
        Me.cbxVisible.TabIndex = 43
        Me.cbxVisible.Text = VISIBLE_PARAM_NAME
        '
        'PictureBox1
        '
        Me.PictureBox1.Image = CType(resources.GetObject("PictureBox1.Image"), System.Drawing.Image)
        Me.PictureBox1.Location = New System.Drawing.Point(537, 52)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(20, 16)
        Me.PictureBox1.TabIndex = 83
        Me.PictureBox1.TabStop = False
        '
        'cmbDisplayFormat
        '
        Me.cmbDisplayFormat.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbDisplayFormat.Location = New System.Drawing.Point(230, 51)
        Me.cmbDisplayFormat.MaxDropDownItems = 20
        Me.cmbDisplayFormat.Name = "cmbDisplayFormat"
        Me.cmbDisplayFormat.Size = New System.Drawing.Size(294, 21)
        Me.cmbDisplayFormat.Sorted = True
        Me.cmbDisplayFormat.TabIndex = 82
        '
        'lblDisplayFormat
        '
        Me.lblDisplayFormat.Location = New System.Drawing.Point(127, 52)
        Me.lblDisplayFormat.Name = "Label1"
        Me.lblDisplayFormat.Size = New System.Drawing.Size(96, 16)
        Me.lblDisplayFormat.TabIndex = 84
        Me.lblDisplayFormat.Text = "Display format:"
        Me.lblDisplayFormat.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'cbxRequired
        '
        Me.cbxRequired.Location = New System.Drawing.Point(43, 75)
        Me.cbxRequired.Name = "cbxRequired"
        Me.cbxRequired.Size = New System.Drawing.Size(70, 16)
        Me.cbxRequired.TabIndex = 85
        Me.cbxRequired.Text = "Required"
        '
        'FieldValueStyleBinder
        '
        Me.AutoScroll = False
        Me.Controls.Add(Me.pnlLiteralLabelStyleOptions)
        Me.Controls.Add(Me.cbxRequired)
        Me.Controls.Add(Me.gbxDSOptions)
        Me.Controls.Add(Me.lblDisplayFormat)
        Me.Controls.Add(Me.PictureBox1)
        Me.Controls.Add(Me.cmbDisplayFormat)
        Me.Controls.Add(Me.cbxVisible)
        Me.Controls.Add(Me.gbxDisplayFormat)
        Me.Controls.Add(Me.pnlCheckBoxStyleOptions)
        Me.Controls.Add(Me.lblTableField)
        Me.Controls.Add(Me.lblTableFieldLabel)
        Me.Controls.Add(Me.btnEditDisplayProperties)
        Me.Controls.Add(Me.lblNoTableField)
        Me.Controls.Add(Me.pnlButtonStyleOptions)
        Me.Controls.Add(Me.pnlFileDownload)
        Me.Controls.Add(Me.pnlTextBoxStyleOptions)
        Me.Controls.Add(Me.pnlListStyleOptions)
        Me.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Name = "FieldValueStyleBinder"
        Me.Size = New System.Drawing.Size(600, 818)
        Me.pnlLiteralLabelStyleOptions.ResumeLayout(False)
        Me.pnlLiteralLabelStyleOptions.PerformLayout()
        Me.gbxEncoding.ResumeLayout(False)
        Me.gbxEncoding.PerformLayout()
        Me.pnlTextBoxStyleOptions.ResumeLayout(False)
        Me.pnlTextBoxStyleOptions.PerformLayout()
        Me.pnlDateSelectorOptions.ResumeLayout(False)
        Me.pnlDateSelectorOptions.PerformLayout()
        Me.pnlCheckBoxStyleOptions.ResumeLayout(False)
        Me.pnlCheckBoxStyleOptions.PerformLayout()
        Me.pnlListStyleOptions.ResumeLayout(False)
        Me.pnlListStyleOptions.PerformLayout()
        CType(Me.pbxListStyleHelp, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlFileDownload.ResumeLayout(False)
        CType(Me.pbxFlDownLoadFldHelp, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
End Namespace
