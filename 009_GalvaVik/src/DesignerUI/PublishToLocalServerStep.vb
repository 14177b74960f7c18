' Wizard step that takes the local server folder, checks it, and persists it as an application
' option. The text box is filled from the stored option when the step is initialized, or when
' validation runs before that. On ValidateStep the entered path must be non-empty and rooted, or
' the wizard is kept on this step with a warning. SaveSettings writes the trimmed path back to the
' same option key; this class does not call it itself.
Imports System.ComponentModel
Imports GalvaVik.Designer
Namespace DesignerUI
''' <summary>
''' Deployment wizard step for Publish To Local Server: the server folder the built application is
''' copied to. It is stored as the DefaultLocalServer option, which the local publish reads.
''' </summary>
Public Class PublishToLocalServerStep
    Inherits TSWizards.BaseStep

    Friend WithEvents lbServerPath As System.Windows.Forms.Label
    Friend WithEvents txtServerPath As System.Windows.Forms.TextBox
    Friend WithEvents lbSample As System.Windows.Forms.Label

    ''' <summary>
    ''' Message of the latest failed check, shown by ValidateStep through ErrorMsg.
    ''' </summary>
    Dim _ErrorMsg As String = ""

    Public Sub New()
        MyBase.New()
        Me.lbServerPath = New System.Windows.Forms.Label()
        Me.txtServerPath = New System.Windows.Forms.TextBox()
        Me.lbSample = New System.Windows.Forms.Label()
        Me.lblStepDescription.Text = "Enter the server folder to publish the application to"
        Me.lbServerPath.AutoSize = True
        Me.lbServerPath.Location = New System.Drawing.Point(20, 60)
        Me.lbServerPath.Name = "lbServerPath"
        Me.lbServerPath.Text = "Server folder:"
        Me.txtServerPath.Location = New System.Drawing.Point(120, 57)
        Me.txtServerPath.Name = "txtServerPath"
        Me.txtServerPath.Size = New System.Drawing.Size(400, 20)
        Me.lbSample.AutoSize = True
        Me.lbSample.Location = New System.Drawing.Point(120, 82)
        Me.lbSample.Name = "lbSample"
        Me.lbSample.Text = "e.g., \\myserver\wwwroot\MyApp1"
        Me.Controls.Add(Me.lbServerPath)
        Me.Controls.Add(Me.txtServerPath)
        Me.Controls.Add(Me.lbSample)
    End Sub

    ''' <summary>
    ''' A server folder must be given as a full path (a share or a drive folder).
    ''' </summary>
    Public ReadOnly Property Valid() As Boolean
        Get
            ' If the step was never initialized, the stored default is loaded first, so validation
            ' checks that value rather than an empty box.
            If Not IsInitialized Then
                InitializeDefaultValues()
            End If
            ' ServerPath is trimmed, so a path of blanks only counts as empty.
            If ServerPath = "" Then
                _ErrorMsg = "Please enter a valid server folder."
                txtServerPath.Focus()
                Return False
            End If
            ' A relative entry such as "wwwroot\MyApp1" is rejected, while
            ' "\\myserver\wwwroot\MyApp1" and "C:\inetpub\MyApp1" pass.
            If Not System.IO.Path.IsPathRooted(ServerPath) Then
                _ErrorMsg = "Please enter the full server folder path, e.g., \\myserver\wwwroot\MyApp1."
                txtServerPath.Focus()
                Return False
            End If
            Return True
        End Get
    End Property

    Public ReadOnly Property ErrorMsg() As String
        Get
            Return _ErrorMsg
        End Get
    End Property

    Public ReadOnly Property Title() As String
        Get
            Return "Publish To Local Server"
        End Get
    End Property

    Public ReadOnly Property ServerPath() As String
        Get
            Return txtServerPath.Text.Trim
        End Get
    End Property

    Public ReadOnly Property InfoText() As String
        Get
            ' Summary text: the label line, a line break, then the trimmed path indented by four
            ' spaces.
            Return "Application will be published to server folder: " + Microsoft.VisualBasic.vbCrLf + "    " & ServerPath
        End Get
    End Property

    Friend Sub SaveSettings()
        ' Stores under the same key and arguments that InitializeDefaultValues reads, so the next
        ' run of the wizard shows this path.
        AppInfoSettings.Current.SetOptionValue("DefaultLocalServer", ServerPath, Nothing, Cdf.Constants.DeviceSizeEnum.Large)
    End Sub

    Private Sub PublishToLocalServerStep_InitializeStep(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.InitializeStep
        InitializeDefaultValues()
        ' Marks the step initialized so Valid does not load the default again and overwrite what
        ' the user typed.
        Me.IsInitialized = True
        txtServerPath.Focus()
    End Sub

    Private Sub InitializeDefaultValues()
        txtServerPath.Text = CStr(AppInfoSettings.Current.GetOptionValue("DefaultLocalServer", Nothing, Cdf.Constants.DeviceSizeEnum.Large))
    End Sub

    Private Sub PublishToLocalServerStep_ValidateStep(ByVal sender As Object, ByVal e As CancelEventArgs) Handles Me.ValidateStep
        ' Valid runs first and sets the message either way, but the wizard is held on this step
        ' only when it marks the step as required.
        If Not Valid() AndAlso DeploymentWizardDialog.Instance.CurrentWizard.IsRquired(Me) Then
            e.Cancel = True
            System.Windows.Forms.MessageBox.Show(ErrorMsg, Title, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Warning)
        End If
    End Sub
End Class
End Namespace
