' Declares constant property names and values, plus editing state, for a partial dialog class
' derived from CancelApplyOkDialog.
Imports GalvaVik.Designer
Imports GalvaVik.Designers
Imports BaseClasses.Data
Imports System.Web.UI.WebControls
Imports GalvaVik.DesignerUI.UIValidation
Imports GalvaVik.DesignerUI.ControlProperties
Imports GalvaVik.DesignerUI.Controls
Imports GalvaVik.DesignerUI.TableProperties
Imports GalvaVik.DesignerUI.MessageBoxDisplay
Imports GalvaVik.DesignerUI.V
Imports BaseClasses

Namespace DesignerUI

#Region "DisplayStyleEditor Class"
	Partial Class DisplayStyleEditor
		Inherits CancelApplyOkDialog

#Region "Private variables"
		Friend _controlName As String
		Friend _displayStyle As String
		Friend _isInitializing As Boolean
		Friend _hasTableField As Boolean
		''' <summary>
		''' Property name strings; the three mode values match the member names of TextBoxMode in
		''' System.Web.UI.WebControls.
		''' </summary>
		Friend Const ColumnsProperty As String = "Columns"
		Friend Const TextModeProperty As String = "TextMode"
		Friend Const RowsProperty As String = "Rows"
		Friend Const MultiLineMode As String = "MultiLine"
		Friend Const SingleLineMode As String = "SingleLine"
		Friend Const PasswordMode As String = "Password"
		Friend Const ClassAttribute As String = "Class"
		Friend Const CssClassProperty As String = "CssClass"
		Friend Const FieldInputClass As String = "field_input"
		Friend Const CheckedValueProperty As String = "CheckedValue"
		Friend Const UncheckedValueProperty As String = "UncheckedValue"
		Friend Const YesValue As String = "Yes"
		Friend Const NoValue As String = "No"
		Friend Const AutoGenerateItemsProperty As String = "AutoGenerateItems"
		Friend Const MaxGeneratedItemsProperty As String = "MaxGeneratedItems"
		''' <summary>
		''' An HTML entity, so the string is six characters long and is not a space character.
		''' </summary>
		Friend Const NonBreakingSpace As String = "&nbsp;"
		''' <summary>
		''' A composite format item for index 0, so String.Format(FormatPlaceholder, x) returns x as
		''' text.
		''' </summary>
		Friend Const FormatPlaceholder As String = "{0}"
		''' <summary>
		''' These names join a control type and a property with a colon, as in
		''' RequiredFieldValidator:Enabled, the same form used by HyperLinkVisibleProperty.
		''' </summary>
		Friend Const RequiredFieldValidatorEnabled As String = "RequiredFieldValidator:Enabled"
		Friend Const RequiredFieldValidatorInitialValue As String = "RequiredFieldValidator:InitialValue"
		Friend Const NotEditableMessage As String = "Only data in physical tables with primary keys are editable."
		Friend _isEditable As Boolean
		Friend Const DefaultText As String = "(default)"
		''' <summary>
		''' _originalStyle and _selectedStyle are separate strings, so the starting style and the
		''' current choice can differ.
		''' </summary>
		Friend _originalStyle As String
		Friend _selectedStyle As String
		Friend Const SaveDataProperty As String = "SaveData"
		Friend Const FilenameFieldProperty As String = "FilenameField"
		Friend _saveData As String
		Friend _fileNameField As String
		Friend Const DateSelectorTypeProperty As String = "DateSelectorType"
		Friend Const HyperLinkVisibleProperty As String = "FvDsHyperLink:Visible"
        ''' <summary>
        ''' Like the other Boolean flags here, this starts False on each new dialog instance.
        ''' </summary>
        Friend _isDirty As Boolean
#End Region

	End Class
#End Region

End Namespace
