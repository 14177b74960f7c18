Imports GalvaVik.Designer.SchemaManagement

Namespace DesignerUI
Partial Class FieldValueStyleBinder
    Inherits TagBinderBase

    Private _cssClass As String
    Private _oldDisplayStyle As String

    'Retrieve the singleton SchemaManager object from the Common object
    Private mypage As SchemaManager = Common.SchemaMgr

    'Keep track of when the Width or Height field is modified
    Private wModified As Boolean = False
    Private hModified As Boolean = False
    Private Const TEXTBOXWIDTH_PARAM_NAME As String = "Columns"

    Private Const TEXTMODE_PARAM_NAME As String = "TextMode"
    Private Const TEXTBOXROWS_PARAM_NAME As String = "Rows"
    Private Const MULTILINE_VALUE As String = "MultiLine"
    Private Const SINGLELINE_VALUE As String = "SingleLine"
    Private Const PASSWORD_VALUE As String = "Password"
    Private Const CLASS_PARAM_NAME As String = "Class"
    Private Const CSSCLASS_PARAM_NAME As String = "CssClass"
    Private Const FIELDINPUT As String = "field_input"

    Private Const CHECKEDVALUE_PARAM_NAME As String = "CheckedValue"
    Private Const UNCHECKEDVALUE_PARAM_NAME As String = "UncheckedValue"
    Private Const CHECKEDVALUE_DEFAULT As String = "Yes"
    Private Const UNCHECKEDVALUE_DEFAULT As String = "No"
    Private Const AUTOGENERATEITEMS_PARAM_NAME As String = "AutoGenerateItems"
    Private Const MAXITEMS_PARAM_NAME As String = "MaxGeneratedItems"
    Private Const DEFAULT_NULL_VALUE_TEXT As String = "&nbsp;"
    Private Const DEFAULT_TEXT_FORMAT As String = "{0}"
    Private Const REQUIRED_PASSTHROUGH_ATTRIBUTE_NAME_SUFFIX As String = "RequiredFieldValidator:Enabled"
    Private Const REQUIRED_PASSTHROUGH_INITIAL_VALUE_SUFFIX As String = "RequiredFieldValidator:InitialValue"
    Private Const EDITABLE_DISABLED_TOOLTIP As String = "Only data in physical tables with primary keys are editable."
    Friend Const DATAFORMAT_PARAM_NAME As String = "DataFormat"

    Private _ignoreNotifications As Boolean = False

    Private Const DEFAULT_FORMAT_SENTINEL As String = "(default)"

    Friend Const ENABLE_INCREMENT_DECREMENT As String = "EnableIncrementDecrementButtons"

    Private _requiredPassthroughName As String

    Private _requiredPassthroughInitialValue As String

    Friend Const LOADDATA_PARAM_NAME As String = "LoadData"

    Friend Const SAVEDATA_PARAM_NAME As String = "SaveData"

    Friend Const VISIBLE_PARAM_NAME As String = "Visible"

    Friend Const SERVER_TAG_OPEN As String = "<%"
    Friend Const FilenameField As String = "FilenameField"

    Private _dateSelectorPassthroughName As String
    Private _selectedValue As String = "Default"
    Private Const _generateDateSelector As String = "DateSelectorType"
    Private Const DATE_SELECTOR_PASSTHROUGH_SUFFIX As String = "FvDsHyperLink:Visible"

    Private _suppressRequiredCheckedChangedHandling As Boolean

    Private _controlStyle As controlStyles = controlStyles.DSLiteral

    Friend Property ControlStyle() As controlStyles
        Get
            Return _controlStyle
        End Get

        Set(ByVal Value As controlStyles)
            _controlStyle = Value
        End Set
    End Property

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend Sub New()
        InitializeComponent()
    End Sub

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    Friend WithEvents pnlFileDownload As System.Windows.Forms.Panel
    Friend WithEvents lblFieldLabel As System.Windows.Forms.Label
    Friend WithEvents cmbField As System.Windows.Forms.ComboBox
    Friend WithEvents pbxFlDownLoadFldHelp As System.Windows.Forms.PictureBox
    Friend WithEvents txtTextFormat As System.Windows.Forms.TextBox
    Friend WithEvents InfoTip3 As InfoTip
    Friend WithEvents lblUseNullValueText As System.Windows.Forms.Label
    Friend WithEvents lblUseTextFormat As System.Windows.Forms.Label
    Friend WithEvents gbxEncoding As System.Windows.Forms.GroupBox
    Friend WithEvents rbtnNoEncoding As System.Windows.Forms.RadioButton
    Friend WithEvents rbtnEncodeWrap As System.Windows.Forms.RadioButton
    Friend WithEvents rbtnEncodeNoWrap As System.Windows.Forms.RadioButton
    Friend WithEvents gbxDSOptions As GalvaVik.DesignerUI.ClippedGroupBox
    Friend WithEvents pnlLiteralLabelStyleOptions As System.Windows.Forms.Panel
    Friend WithEvents pnlTextBoxStyleOptions As System.Windows.Forms.Panel
    Friend WithEvents pnlCheckBoxStyleOptions As System.Windows.Forms.Panel
    Friend WithEvents pnlListStyleOptions As System.Windows.Forms.Panel
    Friend WithEvents txtNullText As System.Windows.Forms.TextBox
    Friend WithEvents InfoTip1 As InfoTip
    Friend WithEvents lblTextBoxColumns As System.Windows.Forms.Label
    Friend WithEvents lblTextBoxRows As System.Windows.Forms.Label
    Friend WithEvents lblASPRows As System.Windows.Forms.Label
    Friend WithEvents lblRTEHeightPixels As System.Windows.Forms.Label
    Friend WithEvents lblRTEWidthPixels As System.Windows.Forms.Label
    Friend WithEvents lblRTEHeight As System.Windows.Forms.Label
    Friend WithEvents lblRTEWidth As System.Windows.Forms.Label
    Friend WithEvents txtRTEHeight As IntegerTextBox
    Friend WithEvents txtRTEWidth As IntegerTextBox
    Friend WithEvents lblEditorType As System.Windows.Forms.Label
    Friend WithEvents cmbEditorType As System.Windows.Forms.ComboBox
    Friend WithEvents cmbShowAsHTML As System.Windows.Forms.ComboBox
    Friend WithEvents lblShowAsHTML As System.Windows.Forms.Label
    Friend WithEvents txtCheckedValue As System.Windows.Forms.TextBox
    Friend WithEvents txtUncheckedValue As System.Windows.Forms.TextBox
    Friend WithEvents lblCheckedValue As System.Windows.Forms.Label
    Friend WithEvents lblUncheckedValue As System.Windows.Forms.Label
    Friend WithEvents rbtnTMPassword As System.Windows.Forms.RadioButton
    Friend WithEvents rbtnTMMultiLine As System.Windows.Forms.RadioButton
    Friend WithEvents rbtnTMSingleLine As System.Windows.Forms.RadioButton
    Friend WithEvents rbtnCreateFromDB As System.Windows.Forms.RadioButton
    Friend WithEvents lblMaxItemsToDisplay As System.Windows.Forms.Label
    Friend WithEvents rbtnSpecifyItems As System.Windows.Forms.RadioButton
    Friend WithEvents InfoTip2 As InfoTip
    Friend WithEvents pnlButtonStyleOptions As GalvaVik.DesignerUI.ButtonPropertiesPanel
    Friend WithEvents txtSpecifiedItems As System.Windows.Forms.TextBox
    Friend WithEvents ttpToolTip As System.Windows.Forms.ToolTip
    Friend WithEvents txtTextBoxColumns As IntegerTextBox
    Friend WithEvents txtTextBoxRows As IntegerTextBox
    Friend WithEvents txtMaxItemsToDisplay As IntegerTextBox
    Friend WithEvents btnEditDisplayProperties As System.Windows.Forms.Button
    Friend WithEvents lblTableFieldLabel As System.Windows.Forms.Label
    Friend WithEvents lblTableField As System.Windows.Forms.Label
    Friend WithEvents lblNoTableField As System.Windows.Forms.Label
    Friend WithEvents lblTextMode As System.Windows.Forms.Label
    Friend WithEvents cbxSaveData As System.Windows.Forms.CheckBox
    Friend WithEvents ttpSaveDataInfoTip As InfoTip
    Friend WithEvents cbxUseDateSelector As System.Windows.Forms.CheckBox
    Friend WithEvents gbxDisplayFormat As GalvaVik.DesignerUI.ClippedGroupBox
    Friend WithEvents cbxVisible As System.Windows.Forms.CheckBox
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents cmbDisplayFormat As System.Windows.Forms.ComboBox
    Friend WithEvents lblDisplayFormat As System.Windows.Forms.Label
    Friend WithEvents pbxListStyleHelp As System.Windows.Forms.PictureBox
    Friend WithEvents cbxRequired As System.Windows.Forms.CheckBox
    Friend WithEvents pnlDateSelectorOptions As System.Windows.Forms.Panel
    Friend WithEvents rbtnUseDateSelectorPopup As System.Windows.Forms.RadioButton
    Friend WithEvents rbtnUseDateSelectorDefault As System.Windows.Forms.RadioButton
    Friend WithEvents rbtnUseDateSelectorAuto As System.Windows.Forms.RadioButton
    Friend WithEvents rbtnUseDateSelectorNo As System.Windows.Forms.RadioButton
    Friend WithEvents lblDateSelectorOption As System.Windows.Forms.Label
End Class

End Namespace
