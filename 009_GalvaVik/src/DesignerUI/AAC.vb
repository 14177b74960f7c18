#Region "Namespaces"

Imports Microsoft.VisualBasic
Imports System
Imports System.Windows.Forms
Imports System.Web.UI.WebControls
Imports GalvaVik.Design
Imports GalvaVik.Designer

#End Region

Namespace DesignerUI
	''' <summary>
	''' Query and property dialog for generated controls, usable as a wizard or a property dialog.
	''' </summary>
	Friend Class AAC

#Region "Member Variables"

		Friend _cbServerConStr As String
		'used to create unique name to store cb.

		Friend Const AddText As String = "Add"
		Friend Const EditText As String = "Edit"
		''' <summary>
		''' Shown when a server or database has not been chosen; the caption below goes with it.
		''' </summary>
		Friend Const MissingSelectedTargetsText As String = "Please select a server and database."
		Friend Const MissingTargetCaptionText As String = "Missing server or database"

		''' <summary>
		''' Plain Integer; no enum limits its values here.
		''' </summary>
		Friend _bindingType As Integer
		Friend _shouldReopenDefinition As Boolean
		Friend Const DatabaseConnectionTypeName As String = "DatabaseConnection"

		Friend _cbXMLFile As Ak				'control sitting on the properties grid
		Friend _cbTypeConverter As GalvaVik.Designer.W.x	'this is the type converter

		' List items to be bound to the TypeCombo list box
		Friend tiDecimal As System.Web.UI.WebControls.ListItem
		Friend tiPassword As System.Web.UI.WebControls.ListItem
		Friend tiByte As System.Web.UI.WebControls.ListItem
		Friend tiBoolean As System.Web.UI.WebControls.ListItem
		Friend tiSmallInt As System.Web.UI.WebControls.ListItem
		Friend tiInteger As System.Web.UI.WebControls.ListItem
		Friend tiUInteger As System.Web.UI.WebControls.ListItem
		Friend tiBigInt As System.Web.UI.WebControls.ListItem
		Friend tiSingle As System.Web.UI.WebControls.ListItem
		Friend tiDouble As System.Web.UI.WebControls.ListItem
		Friend tiString As System.Web.UI.WebControls.ListItem
		Friend tiDate As System.Web.UI.WebControls.ListItem
		Friend tiOleDate As System.Web.UI.WebControls.ListItem
		Friend tiUniqueIdentifier As System.Web.UI.WebControls.ListItem
		Friend tiBinary As System.Web.UI.WebControls.ListItem

		Friend _formSQLcontrol As Global.AI
		Friend _masterDetailFormSQLcontrol As Global.AI
		''' <summary>
		''' Saved copy of the type converter; the two strings below hold saved string values.
		''' </summary>
		Friend _uSavedCB As GalvaVik.Designer.W.x
		Friend _OSavedCB As String
		Friend _NSavedCB As String
		Friend _cwzFormulaOrTableField As GalvaVik.Designer.W.t

		Friend _previousEffectiveTable As String		'the previous table who's column is selected
		Friend _effectiveColumnsList As ArrayList		'stores colunms of _previousEffectiveTable to be else used with changing the operator
		Friend _cwzSelectedTable As String

		Friend _cwzSelectedState As System.Collections.ArrayList
		Friend _currentDialogType As DialogType		'the current dialog type:  wizard or property dialog
		''' <summary>
		''' Explicit values; PanelWizard is 0, so _currentDialogType reads PanelWizard until it is
		''' set.
		''' </summary>
		Friend Enum DialogType
			PanelWizard = 0
			QueryWizard = 1
			PropertiesDialog = 2
		End Enum

#End Region

	End Class
End Namespace
