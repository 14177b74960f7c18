' Five-step migration wizard hosted inside a parent dialog. The constructor creates the step pages
' and subscribes OnLoadSteps, which registers them with their enabled and disabled images when the
' base wizard raises LoadSteps. Cancel and a Finish without a Migration license both restore
' AppInfo.xml from its ".back" copy when the original is missing, then close the parent. IsDirty
' is set by other code and only controls whether cancelling asks for confirmation.
Imports System.IO
Imports GalvaVik.Designer
Imports GalvaVik.DesignerUI.Main
Namespace DesignerUI
Friend Class MigrationWizard

    Private _step1 As MWInfoStep
    Private _step2 As MWBackupStep
    Private _step3 As MWMigrateStep
    Private _step4 As MWCodeCustomizationStep
    Private _step5 As MWFinishStep
    Private _parentDlg As MigrationWizardDialog
    ''' <summary>
    ''' When True, and an application is open, cancelling first warns that the application may be
    ''' left unopenable.
    ''' </summary>
    Private _isDirty As Boolean = False

    Friend ReadOnly Property WizardNextButton() As Control
        Get
            Return Me.next
        End Get
    End Property

    Friend ReadOnly Property WizardCancelButton() As Control
        Get
            Return Me.cancel
        End Get
    End Property

    Friend ReadOnly Property WizardFinishButton() As Control
        Get
            Return Me.finish
        End Get
    End Property

    Friend Property ParentDlg() As MigrationWizardDialog
        Get
            Return _parentDlg
        End Get
        Set(ByVal value As MigrationWizardDialog)
            _parentDlg = value
        End Set
    End Property

    Friend Property IsDirty() As Boolean
        Get
            Return _isDirty
        End Get
        Set(ByVal value As Boolean)
            _isDirty = value
        End Set
    End Property

    ''' <summary>
    ''' The parentDlg is a Form but is stored as MigrationWizardDialog, so the caller must pass that
    ''' type or the assignment fails. Only the first step receives a reference back to this wizard
    ''' here.
    ''' </summary>
    Friend Sub New(ByVal parentDlg As Form)
        _parentDlg = parentDlg
        InitializeComponent()
        finish.DialogResult = DialogResult.OK
        _step1 = New MWInfoStep
        _step2 = New MWBackupStep
        _step3 = New MWMigrateStep
        _step4 = New MWCodeCustomizationStep
        _step5 = New MWFinishStep
        _step1.Wizard = Me

        AddHandler Me.LoadSteps, AddressOf Me.OnLoadSteps
        ' With None, clicking Cancel does not close the dialog by itself; OnCancelClicked decides
        ' whether to close.
        Me.cancel.DialogResult = DialogResult.None

        ' Adds the Alt+F access key, but only when the designer text is exactly "Finish".
        If Me.finish.Text = "Finish" Then
            Me.finish.Text = "&Finish"
        End If
        HideVideoButton()
    End Sub

    ''' <summary>
    ''' Hides the video button and shifts each button one slot toward it: help takes video's place,
    ''' cancel takes help's, finish takes cancel's, next takes finish's and back takes next's, which
    ''' closes the gap. The positions are read before any are moved, so no button picks up a
    ''' location that has already changed.
    ''' </summary>
    Private Sub HideVideoButton()
        video.Visible = False
        Dim start As Point = video.Location
        Dim helpLocation As Point = help.Location
        Dim cancelLocation As Point = cancel.Location
        Dim finishLocation As Point = finish.Location
        Dim nextLocation As Point = [next].Location
        Dim backLocation As Point = back.Location
        help.Location = video.Location
        cancel.Location = helpLocation
        finish.Location = cancelLocation
        [next].Location = finishLocation
        back.Location = nextLocation
    End Sub

    Friend Sub OnLoadSteps(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim InfoUp As System.Drawing.Image
        InfoUp = MainForm.LoadImageResource("InformationSelection.gif")
        Dim InfoDown As System.Drawing.Image
        InfoDown = MainForm.LoadImageResource("InformationSelectionDisabled.gif")

        Dim BackupUp As System.Drawing.Image
        BackupUp = MainForm.LoadImageResource("BackupSelection.gif")
        Dim BackupDown As System.Drawing.Image
        BackupDown = MainForm.LoadImageResource("BackupSelectionDisabled.gif")

        Dim MigrateUp As System.Drawing.Image
        MigrateUp = MainForm.LoadImageResource("MigrationSelection.gif")
        Dim MigrateDown As System.Drawing.Image
        MigrateDown = MainForm.LoadImageResource("MigrationSelectionDisabled.gif")

        Dim CodeCustomizeUp As System.Drawing.Image
        CodeCustomizeUp = MainForm.LoadImageResource("CodeCustomizationSelection.gif")
        Dim CodeCustomizeDown As System.Drawing.Image
        CodeCustomizeDown = MainForm.LoadImageResource("CodeCustomizationSelectionDisabled.gif")

        Dim FinishUp As System.Drawing.Image
        FinishUp = MainForm.LoadImageResource("FinishStep.gif")
        Dim FinishDown As System.Drawing.Image
        FinishDown = MainForm.LoadImageResource("FinishStepDisabled.gif")

        ' The keys "Step1" to "Step5" name the steps; the fourth and fifth arguments are the
        ' images for the enabled and disabled states.
        Me.AddStep("Step1", _step1, InfoUp, InfoDown, "Information", True)
        Me.AddStep("Step2", _step2, BackupUp, BackupDown, "Backup", True)
        Me.AddStep("Step3", _step3, MigrateUp, MigrateDown, "Generated App", True)
        Me.AddStep("Step4", _step4, CodeCustomizeUp, CodeCustomizeDown, "Custom Code", True)
        Me.AddStep("Step5", _step5, FinishUp, FinishDown, "Finish", True)

        Me.Finish.Enabled = False
    End Sub

    ''' <summary>
    ''' Runs the same path as the Cancel button, with no event arguments.
    ''' </summary>
    Friend Function CancelClicked()
        Me.OnCancelClicked(Nothing)
    End Function

    ''' <summary>
    ''' Declining the warning returns before anything is restored or closed, so the wizard stays
    ''' open.
    ''' </summary>
    Protected Overrides Sub OnCancelClicked(ByVal e As System.EventArgs)
        If ApplicationFunctions.IsApplicationOpen AndAlso Me.IsDirty Then
            Dim result As DialogResult
            result = MessageBox.Show("WARNING: Cancelling now will leave your application in an inconsistent state. " & vbNewLine & _
                "GalvaVik Designer will NOT be able to open your application if you cancel the migration process now." & vbNewLine & _
                "Are you sure you want to cancel?", "Warning", MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation)
            If result <> DialogResult.Yes Then
                Exit Sub
            End If
        End If

        'restore AppInfo.xml file
        Dim appInfPath As String
        Dim appInfBackupPath As String
        appInfPath = SharedUtils.GetApplicationPath("", "AppInfo.xml", "")
        ' The backup is the same path with ".back" appended, for example AppInfo.xml becomes
        ' AppInfo.xml.back.
        appInfBackupPath = appInfPath & ".back"

        ' The restore runs only when the original file is gone. Copy or delete failures are
        ' swallowed so the dialog still closes.
        If Not File.Exists(appInfPath) Then
            Try
                File.Copy(appInfBackupPath, appInfPath)
                PageBuilder.PageUtils.DeleteFileConditionally(appInfBackupPath, False, False)
            Catch ex As Exception
                'ignore - no reason to abort close of the wizard
            End Try
        End If

        ' Closes without setting a DialogResult here, since the Cancel button carries None.
        ParentDlg.Close()
    End Sub

    Protected Overrides Sub OnHelpClicked(ByVal e As System.EventArgs)
        HelpMenuHandler.ShowHelp(Me, "ConfirmMigration")
    End Sub

    ''' <summary>
    ''' Lets other code open the same help topic as the Help button.
    ''' </summary>
    Friend Sub RequestHelp(ByVal e As System.EventArgs)
        Me.OnHelpClicked(e)
    End Sub

    Protected Overrides Sub OnFinishClicked(ByVal e As System.EventArgs)

        ' Without the Migration feature, the wizard shows the license message, restores
        ' AppInfo.xml as Cancel does, and closes the parent with Cancel instead of moving to the
        ' final step.
        If Not LicenseFeatures.IsFeatureEnabled(LicenseFeatures.Features.Migration) Then
            Tools.LicenseManager.ShowFeatureMessage(LicenseFeatures.Features.Migration)
            Dim appInfPath As String
            Dim appInfBackupPath As String
            appInfPath = SharedUtils.GetApplicationPath("", "AppInfo.xml", "")
            appInfBackupPath = appInfPath & ".back"

            If Not File.Exists(appInfPath) Then
                Try
                    File.Copy(appInfBackupPath, appInfPath)
                    PageBuilder.PageUtils.DeleteFileConditionally(appInfBackupPath, False, True)
                Catch ex As Exception
                    'ignore - no reason to abort close of the wizard
                End Try
            End If
            ParentDlg.DialogResult = Windows.Forms.DialogResult.Cancel
            ParentDlg.Close()

            Exit Sub
        End If

        ' On success the wizard moves to the final step and shows the wait cursor. On failure it
        ' reports the error and resets the parent's DialogResult to None, so the dialog does not
        ' close with the OK result that the Finish button sets.
        Try
            Me.JumpToStep(_step5)
            System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("Error saving configuration:  " & ex.Message, "Error Saving Configuration", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Exclamation)
            _parentDlg.DialogResult = DialogResult.None
        End Try
    End Sub
End Class
End Namespace
