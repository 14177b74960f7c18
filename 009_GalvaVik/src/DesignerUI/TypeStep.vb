' Shows the panel-type choice in the wizard and keeps keyboard focus on the type tree.
Option Strict On
Option Explicit On 
Imports GalvaVik.Designer
Imports GalvaVik.Designer.Definition
Imports GalvaVik.Designer.Cdf
Imports GalvaVik.Designer.SchemaManagement
Namespace DesignerUI
Friend Class TypeStep
    Inherits GalvaVik.DesignerUI.PageBuilderBaseWizardStep

    Friend Sub New()
        InitializeComponent()
        InitializeUI()

    End Sub


    Public Overrides Sub OnShowStep(ByVal e As TSWizards.ShowStepEventArgs)
        MyBase.OnShowStep(e)
        If IsInitialized = False Then
            InitializeUI()
        End If

        trPanelTypes.Focus()
        ' A one-shot 100 ms timer gives focus to the tree again after the step has finished
        ' showing.
        _focusTimer = New Timer
        _focusTimer.Interval = 100
        _focusTimer.Start()
    End Sub

    Private WithEvents _focusTimer As Timer = Nothing

    Private Sub _focusTimer_Tick(sender As Object, e As EventArgs) Handles _focusTimer.Tick
        ' The timer stops and disposes itself after one tick, so each showing of the step
        ' refocuses the tree only once.
        _focusTimer.Stop()
        _focusTimer.Dispose()
        _focusTimer = Nothing

        trPanelTypes.Focus()
    End Sub
    Friend Overridable Sub InitializeUI()

        Try

            ' Any error is reported in a dialog, and the Finally block puts the cursor back if a
            ' wizard is present.
            CurrentWizard.Cursor = Cursors.WaitCursor

            Me.SuspendLayout()
            CurrentWizard.FinishEnabled = True
            Me.ResumeLayout(True)
        Catch ex As Exception
            WizardUtils.ShowError(Me, CurrentWizardDialog.Text, ex.Message)
        Finally
            If Not IsNothing(CurrentWizard) Then
                CurrentWizard.Cursor = Cursors.Default
            End If
        End Try
    End Sub

    Private Sub TypeStep_Resize(sender As Object, e As EventArgs) Handles Me.Resize
        ' Keeps the thumbnail as tall as the type tree while its width stays the same.
        pbxThumbnail.Size = New System.Drawing.Size(pbxThumbnail.Size.Width, trPanelTypes.Size.Height)
    End Sub
End Class
End Namespace
