' Hosts a BatchMeisterWizard that fills the whole dialog and passes the dialog itself in as the
' wizard's parent. The wizard closes this dialog itself on Finish or Cancel. A shared Instance
' keeps the most recently constructed dialog.
Imports GalvaVik.DesignerUI.Main

Namespace DesignerUI.IXVIVAN
''' <summary>
''' Tools > Batch Wizard: the dialog that holds the BatchMeisterWizard.
''' </summary>
Friend Class BatchMeisterDialog
    Inherits System.Windows.Forms.Form

    Private Shared _instance As BatchMeisterDialog
    Private _currentWizard As BatchMeisterWizard

    Friend Shared ReadOnly Property Instance() As BatchMeisterDialog
        Get
            Return _instance
        End Get
    End Property

    Friend ReadOnly Property CurrentWizard() As BatchMeisterWizard
        Get
            Return _currentWizard
        End Get
    End Property

    Friend Sub New()
        MyBase.New()
        ' Nothing in this class resets the shared Instance, so it keeps pointing at this dialog
        ' after it closes.
        _instance = Me
        Me.Text = "Batch Wizard"
        Me.ClientSize = New System.Drawing.Size(800, 560)
        Me.MinimumSize = New System.Drawing.Size(600, 400)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.ShowInTaskbar = False
        Me.StartPosition = FormStartPosition.CenterParent
        ' The main form's icon is borrowed only when a main form exists.
        If MainForm.Instance IsNot Nothing Then Me.Icon = MainForm.Instance.Icon
        ' KeyPreview lets the form's KeyDown handler see F1 even while a control inside the wizard
        ' has the focus.
        Me.KeyPreview = True

        _currentWizard = New BatchMeisterWizard(Me)
        _currentWizard.Dock = DockStyle.Fill
        Me.Controls.Add(_currentWizard)
        ' Pressing Enter clicks the wizard's Next button.
        Me.AcceptButton = _currentWizard.WizardNextButton
    End Sub

    Private Sub Dialog_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        If e.KeyData = Keys.F1 Then
            HelpMenuHandler.ShowHelp(Me, "BatchMeister")
        End If
    End Sub

End Class
End Namespace
