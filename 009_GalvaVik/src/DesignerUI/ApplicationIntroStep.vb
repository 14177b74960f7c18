' Acts as the opening page of the application wizard. When shown, it records a start entry in the
' tracking log, hides the breadcrumbs, enables Next and gives Next the focus. On validation it
' shows the breadcrumbs again and calls the wizard's cancel handling if the event already asks to
' cancel. Resizing the step keeps the contents panel centred.
Imports GalvaVik.Designer
Imports GalvaVik.Designer.Logging

Namespace DesignerUI
Friend Class ApplicationIntroStep
    Inherits BaseAppWizardStep

#Region " Windows Form Designer generated code "
    Friend Sub New(ByVal isEditMode As Boolean)

        MyBase.New()

        InitializeComponent()
        ' The edit-mode flag is set after the designer controls exist and before InitializeUI
        ' runs.
        Me.IsEditMode = isEditMode

        InitializeUI()

    End Sub 'New
#End Region

    Private Sub InitializeUI()

        SuspendLayout()

        ResumeLayout(False)

    End Sub 'InitializeUI 

#Region " Change State Processing Code -------------------------------------- "
    '===============================================================
    '   Change State Processing Code
    '===============================================================

    '-----------------------------------------------------------------
    Public Overrides Sub OnShowStep(ByVal e As TSWizards.ShowStepEventArgs)

        ' Only the tracking entry depends on e; the base call below still receives e even when it
        ' is Nothing.
        If Not IsNothing(e) Then
            Tracking.SaveTrack(Wizard.GetCurrentStep.Name, TrackItem.UserAction.Start, TracingUtils.TracingdotNetInfo())
        End If

        Try

            MyBase.OnShowStep(e)

            Dim myWizard As AppWizard
            myWizard = Wizard
            ' The Finally block puts the wait cursor back whether or not the steps below fail.
            myWizard.Cursor = Cursors.WaitCursor

            myWizard.ShowBreadCrumbs(False)

            myWizard.NextEnabled = True

            myWizard.NextButton.Focus()

        Catch ex As Exception

            WizardUtils.ShowError(Wizard.Parent, "Application Wizard", ex.Message)
            ' On failure the tracking entry stores the exception message instead of the runtime
            ' details.
            Tracking.SaveTrack(Wizard.GetCurrentStep.Name, TrackItem.UserAction.Start, ex.Message)

        Finally
            Wizard.Cursor = Cursors.Default


        End Try

    End Sub 'OnShowStep

    '-----------------------------------------------------------------
    Protected Overrides Sub OnNext()
        Tracking.SaveTrack(Wizard.GetCurrentStep.Name, TrackItem.UserAction.Next, "")

        '-- Do the actual work; move to the appropriate screen
        MyBase.OnNext()

    End Sub 'OnNext

    '-----------------------------------------------------------------

    Public Overrides Sub OnValidateStep(ByVal e As System.ComponentModel.CancelEventArgs)

        ' The step counts as validated even when e asks to cancel.
        IsValidated = True
        Dim myWizard As AppWizard = Wizard

        ' Make the breadcrumbs visible again.
        myWizard.ShowBreadCrumbs(True)

        ' This runs only if the caller had already set Cancel on entry.
        If e.Cancel Then
            myWizard.CancelClicked()
        End If

    End Sub ' OnValidateStep
#End Region

#Region "Utility Procedures ------------------------ "


    '-----------------------------------------------------------------
    Protected Overrides Sub SuccessfulProcessingCleanup()

    End Sub 'SuccessfulProcessingCleanup
#End Region

    Private Sub ApplicationIntroStep_SizeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.SizeChanged
        ' A panel 600 wide on a step 800 wide gives x = (800 - 600) \ 2 = 100. If the step is not
        ' wider, the panel's current X is kept.
        Dim x As Integer = pnlContents.Location.X
        If Me.Size.Width > pnlContents.Size.Width Then
            x = (Me.Size.Width - pnlContents.Size.Width) \ 2
        End If
        Dim y As Integer = pnlContents.Location.Y
        If Me.Size.Height > pnlContents.Size.Height Then
            y = (Me.Size.Height - pnlContents.Size.Height) \ 2
        End If

        ' The panel moves only if at least one new coordinate is positive.
        If (x > 0) Or (y > 0) Then
            pnlContents.Location = New Point(x, y)
        End If
    End Sub

End Class
End Namespace
