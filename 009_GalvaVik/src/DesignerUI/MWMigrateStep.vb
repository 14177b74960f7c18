Imports TSWizards
Imports GalvaVik.Designer
Imports GalvaVik.DesignerUI.Main

Namespace DesignerUI

Friend Class MWMigrateStep
    Inherits TSWizards.BaseStep

    Private _appPath As String
    Private _appName As String

#Region "Private variable"

    Private _ShouldMigrate As Boolean = True

#End Region

#Region "Properties"

    Protected Friend Property ShouldMigrate() As Boolean
        Get
            Return _ShouldMigrate
        End Get
        Set(ByVal Value As Boolean)
            _ShouldMigrate = Value
        End Set
    End Property

#End Region

#Region "Constructor"
    Friend Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

#End Region

    ''' <summary>
    ''' Runs once per wizard instance. The flag is cleared before any work, so going Back and then
    ''' Next does not migrate again after a successful run; a failure sets it again for a retry.
    ''' </summary>
    Private Sub MWMigrateStep_ValidateStep(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.ValidateStep

        If Not _ShouldMigrate Then
            Return
        End If
        _ShouldMigrate = False

        Dim migWizard As MigrationWizard = CType(Me.Wizard, MigrationWizard)
        ' The wizard is marked dirty before the work starts, so it stays dirty when migration
        ' throws.
        migWizard.IsDirty = True

        Try
            _appPath = CStr(SessionState.Item("AppDirectory"))
            _appName = CStr(SessionState.Item("AppShortName"))

            Dim appVersion As Version = Nothing
            appVersion = ApplicationFunctions.GetApplicationVersionExtended(_appPath)

            ' Computes the total number of files.
            Dim numFiles As Integer = 2

            ' Since there's a version change of security tables, let's migrate also
            If appVersion.Major = 2 And appVersion.Minor < 1 Then
                numFiles += 1
            End If

            ' Files under Components, Classes & Dac foldes
            Dim fileList As New ArrayList(100)
            MigrationUtils.GetMigratableFileNames(_appPath, fileList)
            ' This is the progress total for the status dialog. For example, 50 files from a 2.0
            ' application give (50 * 3) + 20 = 170.
            numFiles = (fileList.Count * numFiles) + 20

            ' Checks featurers
            If LicenseFeatures.IsFeatureEnabled(LicenseFeatures.Features.Migration) Then

                ' Creates a thread for migration.
                Dim migThread As New MigrateThread(_appPath)

                ' Shows the task status dialog
                Dim dlgTaskStatus As New StatusDialog("Migrate Application", numFiles, 1, 1, migThread)
                ' ShowDialog blocks this handler until the status dialog closes.
                dlgTaskStatus.ShowDialog(MainForm.Instance)
                dlgTaskStatus.Dispose()

                MainForm.Instance.SetTabAndViewMenuState(MainForm.ViewMenuStateEnum.MWRefreshState)
            End If

            ' Set it to regenerate all files
            AppInfoSettings.Current.SetOptionValue("RegenerateAll", "True", Nothing, Cdf.Constants.DeviceSizeEnum.Large)

            ' Only set when a design page is open.
            If MainForm.Instance IsNot Nothing AndAlso MainForm.Instance.CurrentDesignAndPreviewPage IsNot Nothing Then
                DesignAndPreviewPage.IsDirty = True
            End If
        Catch ex As Exception
            WizardUtils.ShowError(Wizard, "Migration Failed", "Failed to migrate application." + ControlChars.NewLine + ControlChars.NewLine + _
                    "Exception: " + ex.Message + ControlChars.NewLine + ControlChars.NewLine + _
                    "Please fix the errors and retry migration.")
            _ShouldMigrate = True
            e.Cancel = True
            Return
        End Try

        ' Shown only when migration did not throw.
        Me.pCompletedCheck.Visible = True
        Me.lblCompleted.Visible = True
        Me.lblNextMessage.Text = "Press Next to continue."

    End Sub

End Class

End Namespace
