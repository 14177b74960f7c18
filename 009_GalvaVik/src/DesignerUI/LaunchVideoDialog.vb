' A dialog form that marks the main form's DialogIsOpen flag while it is loaded and hands itself
' to a shared SizeLocationUtils on load and on close; clicking the snapshot picture acts like
' pressing OK.
Imports System.Drawing.Drawing2D

Namespace DesignerUI

    Partial Friend Class LaunchVideoDialog
        Inherits System.Windows.Forms.Form

        ''' <summary>
        ''' Shared, so every LaunchVideoDialog instance uses this one object.
        ''' </summary>
        Private Shared _sizeLoc As New SizeLocationUtils

        Private Sub pbxSnapshot_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles pbxSnapshot.Click
            ' A click on the snapshot runs the OK button's own click handling.
            btnOK.PerformClick()
        End Sub

        Private Sub LaunchVideoDialog_FormClosed(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
            Main.MainForm.DialogIsOpen = False
            _sizeLoc.SetValues(Me)
        End Sub

        Private Sub LaunchVideoDialog_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
            Main.MainForm.DialogIsOpen = True
            _sizeLoc.InitializeForm(Me)
        End Sub

    End Class

End Namespace
