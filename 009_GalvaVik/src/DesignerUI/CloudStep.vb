Imports System.ComponentModel
Imports GalvaVik.Designer

Namespace DesignerUI
Public Class CloudStep
    Inherits TSWizards.BaseStep


    Public ReadOnly Property Valid() As Boolean
        Get
            Dim bValid As Boolean = True
            ' If the step was never set up, the text boxes are filled from the stored settings
            ' first, so the checks see those values rather than empty boxes.
            If Not IsInitialized Then
                InitializeDefaultValues()
            End If

            ' The checks run in order and the first failure returns, so _ErrorMsg holds only that
            ' check's message.
            If Not ValidFtp() Then
                txtServerPath.Focus()
                FocusControl = txtServerPath
                Return False
            End If
            If Not ValidateUrl() Then
                txtServerPath.Focus()
                FocusControl = txtServerPath
                Return False
            End If
            ' FTPUser already trims, so a name made only of spaces counts as empty here.
            If FTPUser Is Nothing OrElse FTPUser.Trim = "" Then
                _ErrorMsg = "Please enter a valid user name and password."
                txtUserName.Focus()
                FocusControl = txtUserName
                Return False
            End If

            Return bValid
        End Get
    End Property

    Public ReadOnly Property ValidPassword() As Boolean
        Get
            Dim bValid As Boolean = True
            ' Password returns trimmed text, so input made only of spaces fails.
            If Me.Password.Trim() = "" Then
                _ErrorMsg = "Please enter a valid password."
                txtPassword.Focus()
                FocusControl = txtPassword
                Return False
            End If
            Return bValid
        End Get
    End Property

    Private Function ValidFtp() As Boolean
        If FTPServerPath Is Nothing OrElse FTPServerPath.Trim = "" Then
            _ErrorMsg = "Please enter a valid ftp server and folder."
            Return False
        ElseIf Not FTPServerPath.StartsWith("ftp://", StringComparison.InvariantCultureIgnoreCase) Then
            _ErrorMsg = "Invalid FTP path.  Must start with ftp://"
            Return False
        End If

        Return True
    End Function

    Private Function ValidateUrl() As Boolean
        Dim bValid As Boolean = True
        Dim server As String
        Dim folder As String
        Try
            Dim url As Uri = New Uri(FTPServerPath)
            server = url.Host
            folder = url.AbsolutePath.Substring(1)
        Catch ex As Exception
            ' do nothing
        Finally
            ' Both checks always run, so when both fail the folder message replaces the server
            ' message.
            If server Is Nothing OrElse server.Trim.Length = 0 Then
                _ErrorMsg = "Please enter a valid ftp server."
                bValid = False
            End If
            If folder Is Nothing OrElse folder.Trim.Length = 0 Then
                _ErrorMsg = "Please enter the full FTP server and path, e.g., ftp://ftp.mycompany.example/MyApp1."
                bValid = False
            End If
        End Try

        Return (bValid)

    End Function

    ''' <summary>
    ''' Holds the message from the most recent failed check; a successful validation does not clear
    ''' it.
    ''' </summary>
    Dim _ErrorMsg As String = ""
    Public ReadOnly Property ErrorMsg() As String
        Get
            Return _ErrorMsg
        End Get
    End Property

    Public ReadOnly Property Title() As String
        Get
            Return "Publish To Cloud"
        End Get
    End Property

    Public ReadOnly Property FTPServerPath() As String
        Get
            Return txtServerPath.Text.Trim
        End Get
    End Property

    Public ReadOnly Property FTPUser() As String
        Get
            Return txtUserName.Text.Trim
        End Get
    End Property

    Public ReadOnly Property Password() As String
        Get
            Return txtPassword.Text.Trim
        End Get
    End Property

    Public ReadOnly Property InfoText() As String
        Get
            Dim sText As String
            sText = "Application will be published to FTP site: " + Microsoft.VisualBasic.vbCrLf
            sText = sText + "    " & FTPServerPath
            Return sText
        End Get
    End Property

    Friend Sub SaveSettings()
        ' Only the path and the user name are stored; the password is not written to the settings.
        AppInfoSettings.Current.SetOptionValue("FTPServerPath", FTPServerPath, Nothing, Cdf.Constants.DeviceSizeEnum.Large)
        AppInfoSettings.Current.SetOptionValue("FTPUser", FTPUser, Nothing, Cdf.Constants.DeviceSizeEnum.Large)
    End Sub


    ''' <summary>
    ''' The control to refocus when the step is shown again. It is set by failed checks, by focus
    ''' events and after a successful validation.
    ''' </summary>
    Dim FocusControl As Control
    ''' <summary>
    ''' Gaining and losing focus both record the sender, so the field touched last is the one
    ''' remembered.
    ''' </summary>
    Private Sub control_Focus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtPassword.GotFocus, txtUserName.GotFocus, txtServerPath.GotFocus, txtPassword.LostFocus, txtUserName.LostFocus, txtServerPath.LostFocus
        FocusControl = sender
    End Sub

    Public Overrides Sub OnShowStep(ByVal e As TSWizards.ShowStepEventArgs)
        MyBase.OnShowStep(e)
        If FocusControl IsNot Nothing Then
            FocusControl.Focus()
        End If
    End Sub

    Private Sub CloudStep_InitializeStep(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.InitializeStep
        ' Loads the stored values and sets IsInitialized, so Valid does not reload them and
        ' overwrite what the user typed.
        Call InitializeDefaultValues()
        Me.IsInitialized = True
        txtServerPath.Focus()
    End Sub

    Private Sub InitializeDefaultValues()
        txtServerPath.Text = AppInfoSettings.Current.GetOptionValue("FTPServerPath", Nothing, Cdf.Constants.DeviceSizeEnum.Large)
        txtUserName.Text = AppInfoSettings.Current.GetOptionValue("FTPUser", Nothing, Cdf.Constants.DeviceSizeEnum.Large)
    End Sub

    Private Sub CloudStep_ValidateStep(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.ValidateStep
        If Not Valid() Then
            ' The move is cancelled and a warning shown only when the wizard marks this step as
            ' required; otherwise the step is left without saving.
            If DeploymentWizardDialog.Instance.CurrentWizard.IsRquired(Me) Then
                e.Cancel = True
                Call System.Windows.Forms.MessageBox.Show(ErrorMsg, Title, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Warning)
                Call DeploymentWizardDialog.Instance.CurrentWizard.SetCurrentStep(Me, TSWizards.BaseWizard.StepDirection.Backward)
            End If
        Else
            ' Settings are saved only after every check in Valid has passed.
            Call CType(Me, CloudStep).SaveSettings()

            If Me.ActiveControl IsNot Nothing Then
                FocusControl = Me.ActiveControl
            End If
        End If
    End Sub


End Class
End Namespace
