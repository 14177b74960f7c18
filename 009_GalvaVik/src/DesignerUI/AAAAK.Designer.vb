Namespace DesignerUI
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class AAAAK
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Friend components As System.ComponentModel.IContainer

    Friend WithEvents pnlTuning As System.Windows.Forms.Panel

    Friend WithEvents lblDatabase As System.Windows.Forms.Label
    Friend WithEvents btnDatabase As System.Windows.Forms.RadioButton
    Friend WithEvents lblFile As System.Windows.Forms.Label
    Friend WithEvents btnFile As System.Windows.Forms.RadioButton
    Friend WithEvents lblSession As System.Windows.Forms.Label
    Friend WithEvents btnSession As System.Windows.Forms.RadioButton
    Friend WithEvents lblPage As System.Windows.Forms.Label
    Friend WithEvents btnPage As System.Windows.Forms.RadioButton
    Friend WithEvents lblView As System.Windows.Forms.Label
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents btnHelp As System.Windows.Forms.Button
    Friend WithEvents btnCache As System.Windows.Forms.RadioButton
    Friend WithEvents lblCache As System.Windows.Forms.Label
    Friend WithEvents EnterpriseOnly2 As GalvaVik.DesignerUI.AAAAAAU
    Friend WithEvents lblDescription As System.Windows.Forms.Label

End Class
End Namespace
