' Checks whether the tools a chosen deployment type needs are present, lists one row per check
' with a tick or cross, and blocks moving on while any check fails. ValidatePrerequisites gathers
' the results once into MessageList through the wizard's check methods. ShowStep rebuilds the rows
' from that list each time the step appears, and ValidateStep reruns the checks only while the
' list is empty. Both handlers share _enableNext to decide whether Next may proceed.
Imports System.Drawing
Imports System.Windows.Forms
Imports System.ComponentModel
Imports System.Collections.Generic

Imports GalvaVik.Designer

Namespace DesignerUI
Partial Public Class DeploymentPrerequisiteStep

    ''' <summary>
    ''' Used as a dictionary key; SetUIMessagesAndEnableNext recognises it by its text to hide its
    ''' icon and not count it as a failure.
    ''' </summary>
    Const txtForIOS As String = "Please proceed to the next step"

    ''' <summary>
    ''' Holds the most recently constructed instance, set in New and read through Instance.
    ''' </summary>
    Private Shared _instance As DeploymentPrerequisiteStep

    Friend Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
        _instance = Me 'set the shared reference to the current instance
    End Sub

    ''' <summary>
    ''' The _enableNext used below is this property's backing field, since Visual Basic names ignore
    ''' case.
    ''' </summary>
    Friend Property EnableNext() As Boolean = True
    ''' <summary>
    ''' Maps message text to whether its check passed; an empty list means the checks have not run
    ''' yet, and nothing here clears it, so later shows reuse the results.
    ''' </summary>
    Friend Property MessageList() As New Dictionary(Of String, Boolean)

    Friend Shared ReadOnly Property Instance() As DeploymentPrerequisiteStep
        Get
            Return _instance
        End Get
    End Property

    Private Sub DeploymentPrerequisite_ShowStep() Handles Me.ShowStep
        'Clear all the Controls in wizard but the Head one'
        Dim headControl As Panel
        ' Item(0) is taken as the header panel; otherwise headControl stays Nothing.
        If TypeOf Me.Controls.Item(0) Is Panel Then
            headControl = CType(Me.Controls.Item(0), Panel)
        End If
        Dim oldRows As New List(Of Control)
        For Each ctl As Control In Me.Controls
            If ctl IsNot headControl AndAlso ctl IsNot lbHelpLink AndAlso (TypeOf ctl Is Label OrElse TypeOf ctl Is PictureBox) Then
                oldRows.Add(ctl)
            End If
        Next
        ' Clear removes lbHelpLink too, but only the collected rows are disposed; InitializeUI
        ' re-adds the link when a check fails.
        Me.Controls.Clear()
        Me.Controls.Add(headControl)
        For Each ctl As Control In oldRows
            ctl.Dispose()
        Next
        InitializeUI()
    End Sub

    Private Sub InitializeUI()
        If DeploymentWizardDialog.Instance.CurrentWizard Is Nothing Then
            Exit Sub
        End If

        'Validate the prerequisite if it is the fresh start to wizard'
        If IsNothing(MessageList) OrElse MessageList.Count = 0 Then
            ValidatePrerequisites()
        End If

        Me.SuspendLayout()

        ' Reset before building rows, because the loop can only clear the flag, except for the iOS
        ' entry.
        _enableNext = True

        SetUIMessagesAndEnableNext()

        If _enableNext Then
            StepDescription = "All necessary components are installed!"
        Else
            StepDescription = "Install these missing components"
            Me.Controls.Add(lbHelpLink)
            DeploymentWizardDialog.Instance.CurrentWizard.DisableStepsBasedOnPrerequisite()
        End If

        Me.ResumeLayout(False)
        Me.PerformLayout()
    End Sub

    Public Function ValidatePrerequisites() As Boolean
        Dim deploymentType As DeploymentTypes = DeploymentWizardDialog.Instance.CurrentWizard.DeploymentType
        Dim VSInstall As Boolean = True
        Dim WebDeploymentInstall As Boolean = True
        Dim AndroidInstall As Boolean = True
        'validate prerequisites'
        Select Case deploymentType
            ' The four web-style types check Visual Studio and web deployment; SharePoint reuses
            ' WebDeploymentInstall for the WSPBuilder check.
            Case DeploymentTypes.CreateDeploymentFolder, DeploymentTypes.MSIInstaller, DeploymentTypes.PublishToLocalServer, DeploymentTypes.PublishToCloud
                VSInstall = DeploymentWizardDialog.Instance.CurrentWizard.IsVSInstalled(MessageList)
                WebDeploymentInstall = DeploymentWizardDialog.Instance.CurrentWizard.WebDeploymentInstalled(MessageList)
            Case DeploymentTypes.SharePointInstaller
                VSInstall = DeploymentWizardDialog.Instance.CurrentWizard.IsVSInstalled(MessageList)
                WebDeploymentInstall = DeploymentWizardDialog.Instance.CurrentWizard.IsWSPBuilderInstalled(MessageList)
            Case DeploymentTypes.CreateAndroidApplication
                AndroidInstall = DeploymentWizardDialog.Instance.CurrentWizard.CheckInstallationforAndroid(MessageList, True)
            Case DeploymentTypes.CreateiOSApplication
                ' iOS runs no check and adds a fixed message; Add throws on an existing key, which
                ' callers avoid by validating only when the list is empty.
                MessageList.Add(txtForIOS, False)
        End Select

        ' True only when all three flags are True; flags a case does not set stay True, so
        ' unlisted types pass with no messages.
        If VSInstall AndAlso WebDeploymentInstall Then
            If AndroidInstall Then
                Return True
            End If
        End If

        Return False
    End Function

    Private Sub SetUIMessagesAndEnableNext()
        ' Rows start at 75 and step 20, so the third entry sits at 115, with the icon at x 71 and
        ' text at x 97.
        Dim y As Integer = 75
        Dim z As Integer = 75
        For Each item As KeyValuePair(Of String, Boolean) In MessageList
            Dim label As New Label()
            label.AutoSize = True
            label.Location = New System.Drawing.Point(97, y)
            label.Text = item.Key

            Dim picBoxCheck = New PictureBox
            picBoxCheck.Location = New System.Drawing.Point(71, z)
            picBoxCheck.Size = New System.Drawing.Size(19, 19)
            If (item.Key <> txtForIOS) Then
                If (item.Value) Then
                    picBoxCheck.Image = Main.MainForm.LoadImageResource("Check.gif")
                    If (_enableNext) Then
                        _enableNext = True
                    End If
                Else
                    picBoxCheck.Image = Main.MainForm.LoadImageResource("XCross.gif")
                    _enableNext = False
                End If
            Else
                picBoxCheck.Visible = False
                ' The iOS entry sets the flag True whatever earlier rows set.
                _enableNext = True
            End If

            Me.Controls.Add(label)
            Me.Controls.Add(picBoxCheck)
            y += 20
            z += 20
        Next
    End Sub

    Private Sub DeploymentPrerequisite_ValidateStep(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.ValidateStep
        'Validate the pre-req, if it is the fresh start to wizard'
        If IsNothing(MessageList) OrElse MessageList.Count = 0 Then
            _enableNext = ValidatePrerequisites()
        End If

        ' A failure cancels the move and jumps the wizard back to this step.
        If Not _enableNext Then
            e.Cancel = True
            DeploymentWizardDialog.Instance.CurrentWizard.SetCurrentStep(Me, TSWizards.BaseWizard.StepDirection.jumpToSpecifiedStep)
        End If
    End Sub

    Private Sub lbHelpLink_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lbHelpLink.LinkClicked
        HelpMenuHandler.ShowHelp(Me, "DeploymentWizard_step2")
    End Sub

End Class
End Namespace
