' Opens the application setup at the migration dialog's path when the user tries to leave this
' wizard step, and blocks leaving if that fails; two links open help.
Imports System.ComponentModel
Imports GalvaVik.Designer

Namespace DesignerUI
Friend Class MWInfoStep
    Inherits TSWizards.BaseStep

    Private _appPath As String

    Friend Sub New()
        Me.InitializeComponent()
    End Sub

    ''' <summary>
    ''' A failed open cancels the step and disables Next and Finish, while an exception only cancels
    ''' and shows its message.
    ''' </summary>
    Private Sub MWInfoStep_ValidateStep(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.ValidateStep
        Try
            ' If the hosting wizard is not a MigrationWizard, this cast throws, which lands in the
            ' Catch.
            _appPath = CType(Me.Wizard, MigrationWizard).ParentDlg.AppPath
            If ApplicationFunctions.OpenApplicationSetup(_appPath, Nothing) = False Then
                e.Cancel = True
                CType(Me.Wizard, MigrationWizard).WizardNextButton.Enabled = False
                CType(Me.Wizard, MigrationWizard).FinishEnabled = False
            End If
        Catch ex As Exception
            e.Cancel = True
            System.Windows.Forms.MessageBox.Show(Me, ex.Message)
        End Try
    End Sub

    Private Sub lblHelpLink_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lblHelpLink.LinkClicked

        HelpMenuHandler.ShowHelp(Me, "ConfirmMigration")

    End Sub


    ''' <summary>
    ''' Opens the same help topic as lblHelpLink.
    ''' </summary>
    Private Sub LinkLabel1_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles LinkLabel1.LinkClicked
        HelpMenuHandler.ShowHelp(Me, "ConfirmMigration")
    End Sub
End Class
End Namespace
