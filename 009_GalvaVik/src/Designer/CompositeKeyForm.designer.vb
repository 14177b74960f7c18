Namespace Designer
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class CompositeKeyForm
    Inherits System.Windows.Forms.Form

    Friend components As System.ComponentModel.IContainer

    Friend WithEvents DBFTGroup As Global.AF
    Friend WithEvents BtnOK As System.Windows.Forms.Button
    Friend WithEvents BtnCancel As System.Windows.Forms.Button

    Friend WithEvents Label1 As Label
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents LblField4 As System.Windows.Forms.Label
    Friend WithEvents CmbCompositeKeyField4 As AAw
    Friend WithEvents LblField3 As System.Windows.Forms.Label
    Friend WithEvents CmbCompositeKeyField3 As AAw
    Friend WithEvents LblField2 As System.Windows.Forms.Label
    Friend WithEvents CmbCompositeKeyField2 As AAw

    Friend WithEvents InfoTipField4 As GalvaVik.DesignerUI.AAAAAAW
    Friend WithEvents InfoTipField3 As GalvaVik.DesignerUI.AAAAAAW
    Friend WithEvents InfoTipField2 As GalvaVik.DesignerUI.AAAAAAW
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents BtnHelp As System.Windows.Forms.Button
End Class
End Namespace
