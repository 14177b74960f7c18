Namespace DesignerUI
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class AAAAAR
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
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

    Friend WithEvents pnlComponenBindingFileArea As System.Windows.Forms.Panel
    Friend WithEvents lblCodeBehind As System.Windows.Forms.Label
    Friend WithEvents lblPage As System.Windows.Forms.Label
    Friend WithEvents tbxSafeCodeBehind As System.Windows.Forms.TextBox
    Friend WithEvents tbxPage As System.Windows.Forms.TextBox
    Friend WithEvents lnlSafeCodeBehind As System.Windows.Forms.Label
    Friend WithEvents tbxGeneratedCodeBehind As System.Windows.Forms.TextBox
    Friend WithEvents lblNotYetGenerated As System.Windows.Forms.Label
    Friend WithEvents lblGeneratedCodeBehind As System.Windows.Forms.Label
End Class
End Namespace
