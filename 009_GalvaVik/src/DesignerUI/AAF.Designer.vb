Namespace DesignerUI
	Partial Friend Class AAF
		Inherits Ak

		Friend components As System.ComponentModel.IContainer
		Friend WithEvents gbxField As AAAAAAT
		Friend WithEvents ttpToolTip As ToolTip
		Friend WithEvents gbxIntialValue As AAAAAAT
		Friend WithEvents pnlInitialValues As Panel
		Friend WithEvents rbtnNoSpecialValue As RadioButton
		Friend WithEvents rbtnTodaysDate As RadioButton
		Friend WithEvents rbtnLoggedInUserID As RadioButton
		Friend WithEvents txtSVDB As TextBox
		Friend WithEvents Label1 As Label
		Friend WithEvents rbtnURLParam As RadioButton
		Friend WithEvents txtURLParam As TextBox
		Friend WithEvents rbtnCustomFunction As RadioButton
		Friend WithEvents txtConstant As TextBox
		Friend WithEvents rbtnConstant As RadioButton
		Friend WithEvents ttpInitialValueExplanation As AAAAAAW
		Friend WithEvents rbtnTodaysDateOnly As RadioButton
		Friend WithEvents Label2 As Label

		Friend WithEvents pbxCustomFunctionHelp As PictureBox
		Friend WithEvents pbxURLQueryStringHelp As PictureBox
		Friend WithEvents lblTableField As Label
		Friend WithEvents lblTableFieldLabel As Label
		Friend WithEvents lblNoTableField As Label

	End Class
End Namespace
