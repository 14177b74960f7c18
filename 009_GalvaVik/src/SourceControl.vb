''' <summary>
''' A dialog that lets the user choose between being alerted about read-only files and overwriting
''' them. The radio buttons are seeded from the main form's setting, and each change is mirrored
''' into the shared canOverWrite flag. F1 with no modifiers opens the help topic for this dialog.
''' </summary>
Friend Class SourceControl
    Inherits Form

    ''' <summary>
    ''' This field is shared, so its value outlives the dialog and is the same for every instance.
    ''' </summary>
    Friend Shared canOverWrite As Boolean = False

    Friend Sub New()
        InitializeComponent()

        ' When no main form exists, the designer's default radio state is kept and copied into
        ' canOverWrite.
        If GalvaVik.DesignerUI.Main.MainForm.Instance IsNot Nothing Then
            rbnAlert.Checked = Not GalvaVik.DesignerUI.Main.MainForm.Instance.CanOverwriteReadOnlyFiles
            rbnOverwrite.Checked = Not rbnAlert.Checked
        End If
        canOverWrite = rbnOverwrite.Checked
    End Sub

    Private Sub rbnAlert_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbnAlert.CheckedChanged
        canOverWrite = Not rbnAlert.Checked
    End Sub

    Private Sub rbnOverwrite_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbnOverwrite.CheckedChanged
        canOverWrite = rbnOverwrite.Checked
    End Sub

    Private Sub btnHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnHelp.Click
        GalvaVik.DesignerUI.HelpMenuHandler.ShowHelp(Me, "SourceControl")
    End Sub

    Private Sub Dialog_KeyPress(ByVal sender As Object, ByVal e As KeyEventArgs) Handles MyBase.KeyDown
        Select Case e.KeyData
            Case Keys.F1
                ' This goes through the Help button's click handler, so F1 and the button show the
                ' same topic.
                If Not e.Shift AndAlso Not e.Control AndAlso Not e.Alt Then btnHelp.PerformClick()
        End Select
    End Sub

End Class
