' When the step is shown, it reads the application directory from session state, loads
' MigrationNotes.txt from that directory into the syntax editor if the file exists, then marks the
' step initialized and enables the wizard's Finish button; the help link opens a help topic.
Imports System.IO
Imports System.Text
Imports GalvaVik.Designer
Imports TSWizards 
Imports GalvaVik.Globalization
Imports ActiproSoftware.SyntaxEditor

Namespace DesignerUI
Friend Class MWFinishStep
    Inherits BaseStep

    Dim _appPath As String
    Dim _appName As String

    Friend Sub New()
        InitializeComponent()
    End Sub

    Public Overrides Sub OnShowStep(ByVal e As TSWizards.ShowStepEventArgs)
        _appPath = Designer.SessionState.ItemAsString("AppDirectory")
        _appName = Designer.SessionState.ItemAsString("AppShortName")

        ' When the notes file is absent, the editor keeps whatever text it already had.
        If File.Exists(_appPath & "\MigrationNotes.txt") Then
            Dim objStreamReader As StreamReader
            objStreamReader = New StreamReader(_appPath & "\MigrationNotes.txt", Encoding.UTF8)
            _mvFinishStepSyntaxEditor.Document.Text = objStreamReader.ReadToEnd()
            objStreamReader.Close()
        End If

        Me.IsInitialized = True
        ' The cast throws if the hosting wizard is not a MigrationWizard.
        CType(Me.Wizard, MigrationWizard).WizardFinishButton.Enabled = True
        MyBase.OnShowStep(e)
    End Sub

    Private Sub lblHelpLink_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lblHelpLink.LinkClicked
        HelpMenuHandler.ShowHelp(Me, "ConfirmMigration")
    End Sub
End Class
End Namespace
