Namespace DesignerUI
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class AAAAAX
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

    Friend WithEvents pnlShortcutToWebPage As AAAAAY
    Friend WithEvents codeBehindSyntaxEditor As ActiproSoftware.SyntaxEditor.SyntaxEditor

    Friend typeMemberDropDownList As ActiproSoftware.SyntaxEditor.Addons.DotNet.Dom.TypeMemberDropDownList

    Friend pnlComponentBindingsAreaPanel As System.Windows.Forms.Panel
    Friend WithEvents pnlPagePropertiesSourceArea As System.Windows.Forms.Panel

End Class
End Namespace
