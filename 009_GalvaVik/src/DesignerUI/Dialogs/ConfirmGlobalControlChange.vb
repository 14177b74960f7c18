' Confirmation form that returns Yes from OK and No from Escape; its checkbox writes a shared flag
' that callers read through ToShowDialog, so a suppression choice lasts for the whole process.
Namespace DesignerUI.Dialogs
Friend Class ConfirmGlobalControlChange
    Inherits Form

    Friend Shared ReadOnly Property ToShowDialog() As Boolean
        Get
            Return _toShowDialog
        End Get
    End Property
    ''' <summary>
    ''' Shared by every instance of the form and starts True.
    ''' </summary>
    Private Shared _toShowDialog As Boolean = True

    Friend Sub New()
        MyBase.New()
        'This call is required by the Windows Form Designer.
        InitializeComponent()
        ' This assignment may raise CheckedChanged, which only writes back the same flag value.
        cbxDoNotShow.Checked = Not _toShowDialog
    End Sub

    Private Sub cbxDoNotShow_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cbxDoNotShow.CheckedChanged
        _toShowDialog = Not cbxDoNotShow.Checked
    End Sub

    Private Sub btnOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnOK.Click
        DialogResult = Windows.Forms.DialogResult.Yes
        Close()
    End Sub

    ''' <summary>
    ''' Also hooked to the checkbox and button, because the focused control receives KeyDown.
    ''' </summary>
    Private Sub Dialog_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown, MyBase.KeyDown, cbxDoNotShow.KeyDown, btnOK.KeyDown
        If e.KeyData = Keys.Escape Then
            DialogResult = Windows.Forms.DialogResult.No
            Close()
        End If
    End Sub
End Class
End Namespace
