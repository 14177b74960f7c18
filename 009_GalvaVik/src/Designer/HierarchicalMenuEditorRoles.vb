Imports System.ComponentModel
Imports System.Drawing.Design

Namespace Designer

    ''' <summary>
    ''' Property grid editor of a site-map menu item's roles: opens the roles dialog on the current
    ''' list and gives back the list chosen there (a cancelled dialog gives back the list it was opened on).
    ''' </summary>
    Public Class HierarchicalMenuEditorRoles
        Inherits UITypeEditor

        Public Overrides Function GetEditStyle(ByVal context As ITypeDescriptorContext) As UITypeEditorEditStyle
            Return UITypeEditorEditStyle.Modal
        End Function

        Public Overrides Function EditValue(ByVal context As ITypeDescriptorContext, ByVal provider As IServiceProvider, ByVal value As Object) As Object
            Using dlg As New GalvaVik.DesignerUI.RolesDialog(CStr(value))
                ' Cancel puts the dialog's value back to the one it was opened on.
                dlg.ShowDialog()
                Return dlg.Value
            End Using
        End Function

    End Class

End Namespace
