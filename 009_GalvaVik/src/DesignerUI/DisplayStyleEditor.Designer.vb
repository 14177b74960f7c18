#Region "Imports directives"
Imports System.Math
Imports GalvaVik.DesignerUI.UIValidation
Imports GalvaVik.DesignerUI.ControlProperties
Imports GalvaVik.DesignerUI.Controls
Imports GalvaVik.DesignerUI.TableProperties
Imports GalvaVik.Designer
Imports GalvaVik.DesignerUI.MessageBoxDisplay
Imports GalvaVik.Designers
Imports BaseClasses.Data
Imports GalvaVik.DesignerUI.V
#End Region

Namespace DesignerUI
#Region "DisplayStyleEditor Class"
	Partial Class DisplayStyleEditor
		Inherits CancelApplyOkDialog

		Friend WithEvents lblStylesFile As System.Windows.Forms.Label
		Friend WithEvents rbtnDSFileDownLoad As System.Windows.Forms.RadioButton

		'Required by the Windows Form Designer
		Private components As System.ComponentModel.IContainer


		Friend WithEvents gbxDisplayStyle As GroupBoxWithControls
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
		Friend WithEvents rbtnDSHyperLink As System.Windows.Forms.RadioButton
		Friend WithEvents rbtnDSMultiLineTextBox As System.Windows.Forms.RadioButton
		Friend WithEvents rbtnDSPassword As System.Windows.Forms.RadioButton
		Friend WithEvents rbtnDSCheckBoxList As System.Windows.Forms.RadioButton
		Friend WithEvents rbtnDSRichTextBox As System.Windows.Forms.RadioButton


    End Class
#End Region

End Namespace
