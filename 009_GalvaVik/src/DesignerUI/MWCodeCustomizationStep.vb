' Scans backed-up class and data-access files for code customizations when the wizard step is
' shown, then migrates them when the user presses Next. OnShowStep reads the application directory
' from SessionState and runs one scan. It then loads MigrationCustomCode.txt from that directory
' into the editor. ValidateStep makes sure OnShowStep has run before migrating. Both paths call
' MigrateCodeCustomizations, which builds the file list on first use and passes it to
' MigrateCodeCustomizationsThread. Two flags stop the scan and the migration from repeating.
Imports TSWizards
Imports System.IO
Imports GalvaVik.Designer

Namespace DesignerUI

Friend Class MWCodeCustomizationStep
    Inherits TSWizards.BaseStep

    Private _appPath As String
    Private _appName As String

    ''' <summary>
    ''' Filled on the first call to MigrateCodeCustomizations and reused by later scan and migrate
    ''' calls, so the backup files are listed only once per step instance.
    ''' </summary>
    Private _fileList As ArrayList = Nothing

#Region "Private variables"

    ''' <summary>
    ''' Cleared after the first display, so going Back and returning to this step does not rescan.
    ''' </summary>
    Private _ShouldScanCodeCustomizations As Boolean = True
    Private _ShouldMigrateCodeCustomizations As Boolean = True

#End Region

#Region "Constructor"
    Friend Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

#End Region

    Public Overrides Sub OnShowStep(ByVal e As TSWizards.ShowStepEventArgs)
        ' In test mode the parent dialog closes and nothing below runs, so IsInitialized stays
        ' False.
        If MigrationUtils.TestMode Then
            ' This is completely a better but temporary midify for automated migration test
            ' We won't be showing any user customization information. 
            Dim migWizard As MigrationWizard = CType(Me.Wizard, MigrationWizard)
            migWizard.ParentDlg.Close()
            Return
        End If

        ' _appPath must be set before MigrateCodeCustomizations runs, because it lists files under
        ' this directory.
        _appPath = CStr(SessionState.Item("AppDirectory"))
        _appName = CStr(SessionState.Item("AppShortName"))

        ' display the list of files to migrate
        If _ShouldScanCodeCustomizations Then
            MigrateCodeCustomizations(False)
        End If
        _ShouldScanCodeCustomizations = False

        Dim customCodeFileName As String = _appPath + "\MigrationCustomCode.txt"
        If File.Exists(customCodeFileName) Then
            Dim customFile As New StreamReader(customCodeFileName, System.Text.Encoding.UTF8)
            Me._mvCodeCustStepSyntaxEditor.Document.Text = customFile.ReadToEnd
            customFile.Close()
            customFile = Nothing
        End If
        ' A missing, empty or whitespace-only file leaves nothing to review, so a completion
        ' message is shown instead.
        If Me._mvCodeCustStepSyntaxEditor.Document.Text.Trim = "" Then
            Me._mvCodeCustStepSyntaxEditor.Document.Text = _
                "All code customizations have been successfully migrated." + ControlChars.NewLine + _
                "Press Next to go to the Finish step."
        End If
        Me._mvCodeCustStepSyntaxEditor.SelectedView.GoToLine(0)

        Me.IsInitialized = True
        MyBase.OnShowStep(e)


    End Sub

    Private Sub MWCodeCustomizationStep_ValidateStep(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.ValidateStep

        ' If validation fires before the step was shown, OnShowStep runs first with no event
        ' argument so that the paths are loaded and the scan is done.
        If Not Me.IsInitialized Then
            Me.OnShowStep(Nothing)
        End If

        If Not _ShouldMigrateCodeCustomizations Then
            Return
        End If
        ' Only one successful migration per step instance; a failed attempt can be retried.
        _ShouldMigrateCodeCustomizations = False

        Try
            Me.Wizard.Cursor = Cursors.WaitCursor
            MigrateCodeCustomizations(True)
        Catch ex As Exception
            WizardUtils.ShowError(Wizard, "Code Customization Migration Failed", "Failed to migrate code customizations for the application." + ControlChars.NewLine + ControlChars.NewLine + _
                    "Exception: " + ex.Message + ControlChars.NewLine + ControlChars.NewLine + _
                    "Please fix the errors and retry migrating code customizations.")
            ' Restoring the flag lets the next Next press retry, and e.Cancel keeps the wizard on
            ' this step.
            _ShouldMigrateCodeCustomizations = True
            e.Cancel = True
            Return
        Finally
            Me.Wizard.Cursor = Cursors.Default
        End Try
        ' Reached only when the migration did not throw.
        Me.pCompletedCheck.Visible = True
        Me.lblCompleted.Visible = True
        Me.StepDescription = "Press Next to continue."

    End Sub

    Private Sub MigrateCodeCustomizations(ByVal doMigrate As Boolean)
        ' Already migrated?  Maybe user goes Next, Back, and Next again.
        ' We won't migrate for the 2nd time.

        If IsNothing(Me._fileList) Then
            Me._fileList = New ArrayList(100)

            MigrationUtils.GetSafeClassBackupFileNames(_appPath, Me._fileList)
            MigrationUtils.GetSafeDataAccessBackupFileNames(_appPath, Me._fileList)
        End If

        ' A scan with no backup files returns early, but a migration call goes on even with an
        ' empty list.
        If doMigrate = False AndAlso Me._fileList.Count = 0 Then
            Return
        End If

        Dim taskDescription As String
        If doMigrate Then
            taskDescription = "Migrate Code Customizations"
        Else
            taskDescription = "Scan Code Customizations"
        End If
        ' Without the Migration license feature, neither scan nor migration runs and no error is
        ' raised, so ValidateStep still marks the step completed.
        If LicenseFeatures.IsFeatureEnabled(LicenseFeatures.Features.Migration) Then
            Dim codeThread As New MigrateCodeCustomizationsThread(_appPath, Me._fileList, doMigrate)
            codeThread.Process()
        End If

    End Sub

End Class

End Namespace
