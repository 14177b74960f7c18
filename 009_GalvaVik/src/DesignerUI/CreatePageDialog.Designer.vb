#Region "Imports directives"
Imports GalvaVik.DesignerUI.Controls
Imports BitOpUtils
Imports BaseClasses.Utils
#End Region
Namespace DesignerUI
#Region "Classes"
	Partial Class CreatePageDialog
        Inherits CancelApplyOkDialog

		Friend WithEvents lblMasterPageSetup As System.Windows.Forms.Label
		Friend WithEvents lblExtension As System.Windows.Forms.Label
		Friend WithEvents lblMenuHighlightSetting As System.Windows.Forms.Label
		'Required by the Windows Form Designer
		Private components As System.ComponentModel.IContainer
		Friend WithEvents lblPageTitleLabel As System.Windows.Forms.Label
		Friend WithEvents gbxCompDef As GroupBoxWithControls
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
		Friend WithEvents lblMasterPathTop As System.Windows.Forms.Label
		Friend WithEvents btnBrowse As System.Windows.Forms.Button
		Friend WithEvents btnBrowseTop As System.Windows.Forms.Button
		Friend WithEvents fileLayoutFileSelector As System.Windows.Forms.OpenFileDialog
		Friend WithEvents PnlPageTitle As System.Windows.Forms.Panel

		Friend WithEvents rbtnUseText As System.Windows.Forms.RadioButton
		Friend WithEvents txtTextBox As System.Windows.Forms.TextBox
        Friend WithEvents rbtnUseResource As System.Windows.Forms.RadioButton
		Friend WithEvents ResourcePickerDropDownList1 As ResourcePickerDropDownList
		Friend WithEvents lblExplanation As System.Windows.Forms.Label
		Friend WithEvents InfoTipMaster As InfoTip
	End Class
#End Region
End Namespace
