Namespace DesignerUI
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class dlgEditPagesSecurity
    Inherits System.Windows.Forms.Form

    Friend WithEvents gbxRoleControls As System.Windows.Forms.GroupBox
    Friend WithEvents lblSearchText As System.Windows.Forms.Label
    Friend WithEvents csInfoTipPagesSecurity As csInfoTip
    Friend WithEvents tbxPattern As System.Windows.Forms.TextBox
    Friend WithEvents tbxQty As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents btnOK1 As System.Windows.Forms.Button

    ' Required by the Windows Form Designer
    Friend components As System.ComponentModel.IContainer

    Friend WithEvents SecuritySettings1 As SecuritySettings
    Friend WithEvents pnlContent As System.Windows.Forms.Panel
    Friend WithEvents usrInfoHeaderInfoTip As csInfoTip
    Friend WithEvents usrInactiveInfoTip As csInfoTip
    Friend WithEvents pnlFooter As System.Windows.Forms.Panel
    Friend WithEvents usrInfoFooterInfoTip As csInfoTip
    Friend WithEvents chkSelectedOnly As System.Windows.Forms.CheckBox
    Friend WithEvents lblInfoFooter As System.Windows.Forms.Label
    Friend WithEvents pnlInactive As System.Windows.Forms.Panel
    Friend WithEvents lblTagUnsecurable As System.Windows.Forms.Label
    Friend WithEvents lblSecurityNotConfigured As System.Windows.Forms.Label
    Friend WithEvents lblPermissions As System.Windows.Forms.Label
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.Panel
    Friend WithEvents OK_Button As System.Windows.Forms.Button
    Friend WithEvents Cancel_Button As System.Windows.Forms.Button
    Friend WithEvents Help_Button As System.Windows.Forms.Button

End Class
End Namespace
