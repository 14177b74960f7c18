Option Explicit On
Option Strict On

Namespace DesignerUI
Partial Class dlgSiteProperties
    Inherits System.Windows.Forms.Form

    ' Required by the Windows Form Designer
    Friend components As System.ComponentModel.IContainer

    Friend WithEvents gridControl As GalvaVik.Designer.PropertyGridControl
    Friend WithEvents lblInstructions As System.Windows.Forms.Label
    Friend WithEvents lblPageLocation As System.Windows.Forms.Label
    Friend WithEvents btnApplyAsDefault As System.Windows.Forms.Button
    Friend WithEvents btnReset As System.Windows.Forms.Button
    Friend WithEvents btnHelp As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents btnOk As System.Windows.Forms.Button
    Friend WithEvents gbxSelectors As System.Windows.Forms.GroupBox
    Friend WithEvents gbxRecordPages As System.Windows.Forms.GroupBox
    Friend WithEvents cmbPageLocation As System.Windows.Forms.ComboBox
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
End Class
End Namespace
