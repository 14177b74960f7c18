' Drives one wizard step that collects the URL a deployment needs: a server address for a Restful
' deployment folder, or the home-page URL for an Android or iOS application. When the step is
' initialized, or shown for a new deployment type, it rebuilds its text and chooses which URL box
' is visible. It then fills that box from stored settings or from a URL held over from an earlier
' attempt. On validation it checks the URL for the current type and adds errors from the app
' property checks. It then either keeps the user on the step with a warning or writes the values
' back through SaveSettings. The field appURLTempStorage carries typed text across these
' re-initializations and the options dialog; the TEMP sentinel means nothing is held.
Imports System.ComponentModel
Imports System.IO
Imports GalvaVik.Designer
Imports GalvaVik.Designer.Cdf.Constants
Imports System.Text
Imports BaseClasses.Configuration
Namespace DesignerUI

Public Class DeploymentSettingsStep
    Inherits TSWizards.BaseStep

    ''' <summary>
    ''' Deployment type the controls were last set up for. ShowStep compares it with the wizard's
    ''' current type to decide whether to rebuild the page, and SaveSettings and ShowOptionDialog
    ''' branch on it.
    ''' </summary>
    Private deploymentType As DeploymentTypes
    Const tempStorageValue As String = "TEMP"
    ''' <summary>
    ''' Holds app URL text typed before a failed validation or before the options dialog opens, so
    ''' re-initialization restores it instead of the stored option. It equals the sentinel when
    ''' nothing is held.
    ''' </summary>
    Dim appURLTempStorage As String = tempStorageValue

    Public Property AppURL() As String
        Get
            Return tbxApplicationURL.Text
        End Get
        Set(ByVal value As String)
            tbxApplicationURL.Text = value
            appURLTempStorage = tempStorageValue
        End Set
    End Property

    Private Shared _instance As DeploymentSettingsStep
    ''' <summary>
    ''' Points at the most recently constructed step, set in the constructor, and is Nothing until
    ''' one is built.
    ''' </summary>
    Friend Shared ReadOnly Property Instance() As DeploymentSettingsStep
        Get
            Return _instance
        End Get
    End Property

    Public Property ServerURL() As String
        Get
            Return tbxServerURL.Text
        End Get
        Set(ByVal value As String)
            tbxServerURL.Text = value
        End Set
    End Property

    Private _Title As String
    Public Property Title() As String
        Get
            Return _Title
        End Get
        Set(ByVal value As String)
            _Title = value
        End Set
    End Property
    Private _infoText As String
    Public Property InfoText() As String
        Get
            Return _infoText
        End Get
        Set(ByVal value As String)
            _infoText = value
        End Set
    End Property

    Private _errorMsg As String = ""
    ''' <summary>
    ''' Resets the shared error message and requires a non-empty server box only when Restful mode
    ''' is on; with it off this always returns True. Whitespace alone counts as filled.
    ''' </summary>
    Public ReadOnly Property ValidateRestful() As Boolean
        Get
            _errorMsg = ""
            If BaseClasses.Configuration.ApplicationSettings.Current.RestfulEnabled Then
                If String.IsNullOrEmpty(tbxServerURL.Text) Then
                    _errorMsg = "Please enter valid server address"
                End If
            End If

            If String.IsNullOrEmpty(_errorMsg) Then
                Return True
            End If
            Return False
        End Get
    End Property

    Public ReadOnly Property ValidAndroid() As Boolean
        Get
            _errorMsg = ""

            Dim urlValid As Boolean = True
            ' Empty or blank URLs fail at once, without prefixing.
            If AppURL Is Nothing OrElse AppURL.Trim() = "" Then
                urlValid = False
            Else

                If Not AppURL.Trim().StartsWith("http://") And Not AppURL.Trim().StartsWith("https://") Then
                    AppURL = "http://" & AppURL
                End If
                If Not IsItAValidURL(AppURL) Then
                    urlValid = False
                End If
            End If

            ' The URL is the only check here, so a message is set just when urlValid is False;
            ' ValidateStep may append property errors to it afterwards.
            If Not urlValid Then
                If Not String.IsNullOrEmpty(_errorMsg) Then
                    _errorMsg += vbCrLf + "Please enter a valid URL."
                Else
                    _errorMsg = "Please enter a valid URL."
                End If
            End If

            If String.IsNullOrEmpty(_errorMsg) Then
                Return True
            End If
            Return False
        End Get
    End Property


    ''' <summary>
    ''' Same rules as ValidAndroid, run for iOS deployments; both write the shared _errorMsg.
    ''' </summary>
    Public ReadOnly Property ValidiOS() As Boolean
        Get
            _errorMsg = ""

            Dim urlValid As Boolean = True
            If AppURL Is Nothing OrElse AppURL.Trim() = "" Then
                urlValid = False
            Else

                If Not AppURL.Trim().StartsWith("http://") And Not AppURL.Trim().StartsWith("https://") Then
                    AppURL = "http://" & AppURL
                End If
                If Not IsItAValidURL(AppURL) Then
                    urlValid = False
                End If
            End If

            If Not urlValid Then
                If Not String.IsNullOrEmpty(_errorMsg) Then
                    _errorMsg += vbCrLf + "Please enter a valid URL."
                Else
                    _errorMsg = "Please enter a valid URL."
                End If
            End If

            If String.IsNullOrEmpty(_errorMsg) Then
                Return True
            End If
            Return False

        End Get
    End Property

    ''' <summary>
    ''' Requires an absolute, well-formed URI as judged by Uri.IsWellFormedUriString; it serves iOS
    ''' URLs as well, despite the parameter name.
    ''' </summary>
    Private Function IsItAValidURL(ByVal _AndroidURL As String) As Boolean
        Return Uri.IsWellFormedUriString(_AndroidURL, UriKind.Absolute)
    End Function

    ''' <summary>
    ''' Message from the last validation run, including any property errors ValidateStep appended;
    ''' shown as the warning text.
    ''' </summary>
    Public ReadOnly Property ErrorMsg() As String
        Get
            Return _errorMsg
        End Get
    End Property

    Friend Sub SaveSettings()
        If BaseClasses.Configuration.ApplicationSettings.Current.RestfulEnabled Then
            Dim url As String = ServerURL
            If Not String.IsNullOrEmpty(url) AndAlso Not url.EndsWith("/") Then
                url = url & "/"
            End If
            BaseClasses.Configuration.ApplicationSettings.Current.RestfulHost = url
        End If
        If deploymentType = DeploymentTypes.CreateAndroidApplication Then
            AppInfoSettings.Current.SetOptionValue("AndroidURL", AppURL, "", DeviceSizeEnum.Large)
        ElseIf deploymentType = DeploymentTypes.CreateiOSApplication Then
            AppInfoSettings.Current.SetOptionValue("iOSURL", AppURL, "", DeviceSizeEnum.Large)
        End If
    End Sub

    ''' <summary>
    ''' Replaces every {AndroidSDKDirectory} token in the file with the given text and writes the
    ''' file back; a missing file is skipped without error.
    ''' </summary>
    Protected Sub ReplacePlaceholders(ByVal text As String, ByVal filePath As String)
        If Not File.Exists(filePath) Then
            Return
        End If

        Dim fileContent As String = CommonUtils.ReadTextFile(filePath)
        Dim sb As New StringBuilder(fileContent)
        sb.Replace("{AndroidSDKDirectory}", text)

        SharedUtils.WriteTextFile(filePath, sb.ToString, False, True, "UTF8")
    End Sub

    Public Overrides Sub OnShowStep(ByVal e As TSWizards.ShowStepEventArgs)
        MyBase.OnShowStep(e)
    End Sub

    ''' <summary>
    ''' Rebuilds the page only when the wizard's deployment type differs from the one last set up,
    ''' so text typed for the same type survives moving back and forth. The server box is then
    ''' filled from the stored host only if it is visible and still empty.
    ''' </summary>
    Private Sub DeploymentSettingsStep_ShowStep(ByVal sender As Object, ByVal e As TSWizards.ShowStepEventArgs) Handles Me.ShowStep
        If Me.deploymentType <> DeploymentWizardDialog.Instance.CurrentWizard.DeploymentType Then
            'reinitialize the whole page as this is a different deployment being selected.
            InitializeSettingStep()
        End If
        If tbxServerURL.Visible AndAlso Not String.IsNullOrEmpty(ApplicationSettings.Current.RestfulHost) AndAlso String.IsNullOrEmpty(ServerURL) Then
            tbxServerURL.Text = ApplicationSettings.Current.RestfulHost
        End If
    End Sub

    ''' <summary>
    ''' InitializeSettingStep runs first, so the server box copies the stored host before the host
    ''' setting is cleared. After the clear, ShowStep's refill finds nothing until SaveSettings
    ''' writes a new host.
    ''' </summary>
    Private Sub DeploymentSettingsStep_InitializeStep(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.InitializeStep
        InitializeSettingStep()
        BaseClasses.Configuration.ApplicationSettings.Current.RestfulHost = ""
    End Sub

    ''' <summary>
    ''' InitializeSettingsUI reads the wizard's type directly, so it can run before deploymentType
    ''' is updated. Deployment folders take the Android setup path, which loads the AndroidURL
    ''' option into the app box.
    ''' </summary>
    Private Sub InitializeSettingStep()
        InitializeSettingsUI()
        deploymentType = DeploymentWizardDialog.Instance.CurrentWizard.DeploymentType
        If deploymentType = DeploymentTypes.CreateDeploymentFolder Then
            InitializeAndroidDefaultValues()
        ElseIf deploymentType = DeploymentTypes.CreateAndroidApplication Then
            InitializeAndroidDefaultValues()
        ElseIf deploymentType = DeploymentTypes.CreateiOSApplication Then
            InitializeiOSDefaultValues()
        End If
    End Sub

    ''' <summary>
    ''' Sets the title, description and info text for the current type. The info text embeds the app
    ''' URL as it stands at call time, so it is rebuilt on each validation, and Title doubles as the
    ''' warning caption.
    ''' </summary>
    Private Sub InitializeSettingsUI()
        If DeploymentWizardDialog.Instance.CurrentWizard.DeploymentType = DeploymentTypes.CreateDeploymentFolder Then
            Title = "Restful application settings"
            lbDescription.Text = "Please specify the start page URL of your server application, e.g.: " + _
            "http://www.yourdomain.com/AppName. You can change this any time by modifying the RestfulHost key in your client application's web.config file."
            InfoText = "Restful application will have server url in web.config to connect" + vbCrLf
            InfoText = InfoText + "    " & AppURL
        ElseIf DeploymentWizardDialog.Instance.CurrentWizard.DeploymentType = DeploymentTypes.CreateAndroidApplication Then
            Title = "Configure Android Application"
            lbDescription.Text = "Please specify the absolute URL of your mobile application’s Home page, e.g.: " + _
            "http://www.yourdomain.com/Acme"
            InfoText = "Android application and android application package (.apk) will be generated at:" & vbCrLf
            InfoText = InfoText + "    " & AppURL
        ElseIf DeploymentWizardDialog.Instance.CurrentWizard.DeploymentType = DeploymentTypes.CreateiOSApplication Then
            Title = "Configure Apple iOS Application"
            lbDescription.Text = "Please specify the absolute URL of your mobile application’s Home page, e.g.: " + _
            "http://www.yourdomain.com/Acme"
            InfoText = "iOS application will be generated at:" & vbCrLf
            InfoText = InfoText + "    " & AppURL
        End If
    End Sub

    ''' <summary>
    ''' With Restful mode on, a deployment folder shows only the server box, while Android or iOS
    ''' shows only the app box and settings button, with the server box cleared. With Restful mode
    ''' off, the app box shows for every type.
    ''' </summary>
    Private Sub InitializeForRestFul()
        If ApplicationSettings.Current.RestfulEnabled Then
            If deploymentType = DeploymentTypes.CreateDeploymentFolder Then
                tbxServerURL.Focus()
                lblServerURL.Visible = True
                tbxServerURL.Visible = True

                ' The held text is the app URL box's, so the server box takes the stored host.
                tbxServerURL.Text = BaseClasses.Configuration.ApplicationSettings.Current.RestfulHost

                lblApplicationURL.Visible = False
                tbxApplicationURL.Visible = False
                btnEditSettings.Visible = False
            ElseIf deploymentType = DeploymentTypes.CreateAndroidApplication _
                   OrElse deploymentType = DeploymentTypes.CreateiOSApplication Then
                lblApplicationURL.Visible = True
                tbxApplicationURL.Visible = True
                btnEditSettings.Visible = True
                tbxApplicationURL.Focus()
                lblServerURL.Visible = False
                tbxServerURL.Visible = False
                tbxServerURL.Text = ""

            End If
        Else
            lblServerURL.Visible = False
            tbxServerURL.Visible = False
            lblApplicationURL.Visible = True
            tbxApplicationURL.Visible = True
            btnEditSettings.Visible = True
            tbxApplicationURL.Focus()
        End If
    End Sub

    Private Sub InitializeiOSDefaultValues()

        InitializeForRestFul()

        ' Held text wins over the saved iOSURL option, so a failed validation or a trip through
        ' the options dialog does not lose what was typed.
        If Not appURLTempStorage = tempStorageValue Then
            tbxApplicationURL.Text = appURLTempStorage
        Else
            tbxApplicationURL.Text = CStr(AppInfoSettings.Current.GetOptionValue("iOSURL", "", DeviceSizeEnum.Large))
        End If

    End Sub

    Private Sub InitializeAndroidDefaultValues()

        InitializeForRestFul()

        ' Same precedence as the iOS path, reading the AndroidURL option instead.
        If Not appURLTempStorage = tempStorageValue Then
            tbxApplicationURL.Text = appURLTempStorage
        Else
            tbxApplicationURL.Text = CStr(AppInfoSettings.Current.GetOptionValue("AndroidURL", "", DeviceSizeEnum.Large))
        End If

    End Sub

    ''' <summary>
    ''' InitializeSettingsUI runs first so Title matches the current type for the warning caption.
    ''' Any error text, whether from the URL check or the app property checks, makes the step
    ''' invalid even when the URL check passed.
    ''' </summary>
    Private Sub DeploymentSettingsStep_ValidateStep(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.ValidateStep
        InitializeSettingsUI()
        Dim validProperties As Boolean
        Dim valid As Boolean = False
        validProperties = True

        If DeploymentWizardDialog.Instance.CurrentWizard.DeploymentType = DeploymentTypes.CreateDeploymentFolder Then
            valid = ValidateRestful
        ElseIf DeploymentWizardDialog.Instance.CurrentWizard.DeploymentType = DeploymentTypes.CreateAndroidApplication Then
            valid = ValidAndroid
            Dim propErrors As String = ""
            ' Property errors are appended after any URL message, separated by a line break, so
            ' one warning lists both.
            If Not AndroidApp.CheckProperties(propErrors) Then
                If String.IsNullOrEmpty(_errorMsg) Then
                    _errorMsg = propErrors
                Else
                    _errorMsg = _errorMsg + vbCrLf + propErrors
                End If
                validProperties = False
            End If
        ElseIf DeploymentWizardDialog.Instance.CurrentWizard.DeploymentType = DeploymentTypes.CreateiOSApplication Then
            valid = ValidiOS
            Dim propErrors As String = ""
            If Not iOSApp.CheckProperties(propErrors) Then
                If String.IsNullOrEmpty(_errorMsg) Then
                    _errorMsg = propErrors
                Else
                    _errorMsg = _errorMsg + vbCrLf + propErrors
                End If
                validProperties = False
            End If
        End If
        If Not String.IsNullOrEmpty(_errorMsg) Then
            valid = False
        End If
        ' On failure the step is blocked only when the wizard requires it; otherwise the wizard
        ' moves on and nothing is saved. The typed URL, already prefixed by the check, is held so
        ' re-initialization restores it.
        If Not valid Then
            If DeploymentWizardDialog.Instance.CurrentWizard.IsRquired(Me) Then
                e.Cancel = True
                MessageBox.Show(ErrorMsg, Title, MessageBoxButtons.OK, MessageBoxIcon.Warning)

                appURLTempStorage = AppURL

                DeploymentWizardDialog.Instance.CurrentWizard.SetCurrentStep(Me, TSWizards.BaseWizard.StepDirection.GoToSelf)
            End If
        Else
            ' Success clears held text so the next initialization reads the option just saved.
            appURLTempStorage = tempStorageValue
            SaveSettings()
        End If
    End Sub

    Protected Overrides Sub OnFinish()
        MyBase.OnFinish()
    End Sub

    Private Sub btnEditSettings_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnEditSettings.Click
        ' The current text is held because the dialog works on the saved options; it is put back
        ' into the box when the dialog closes.
        appURLTempStorage = tbxApplicationURL.Text
        ShowOptionDialog()
    End Sub

    ''' <summary>
    ''' Saves the project first and opens nothing if that save fails. Only the Android and iOS types
    ''' open the dialog. Afterwards the box is restored from the held text by writing the text box
    ''' directly, so the held value stays in place.
    ''' </summary>
    Private Sub ShowOptionDialog()
        Dim optionsDialog As AppWizardOptionsDialog
        Dim InputSettingsObject As AppInfoSettings = AppInfoSettings.Current
        If Not FileMenuHandler.Save() Then Return
        If deploymentType = DeploymentTypes.CreateAndroidApplication Then

            optionsDialog = New AppWizardOptionsDialog("Android Application Properties", False, InputSettingsObject, Nothing)
            optionsDialog.isAndroidAppMode = True
            optionsDialog.isiOSAppMode = False
            optionsDialog.Text = "Configure Android Application"

            optionsDialog.ShowDialog()
            tbxApplicationURL.Text = appURLTempStorage

        ElseIf deploymentType = DeploymentTypes.CreateiOSApplication Then

            optionsDialog = New AppWizardOptionsDialog("iOS Application Properties", False, InputSettingsObject, Nothing)
            optionsDialog.isAndroidAppMode = False
            optionsDialog.isiOSAppMode = True
            optionsDialog.Text = "Configure Apple iOS Application"

            optionsDialog.ShowDialog()
            tbxApplicationURL.Text = appURLTempStorage
        End If
    End Sub


    ''' <summary>
    ''' Registers this step as the shared Instance once the designer controls exist.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        _instance = Me

    End Sub

End Class
End Namespace
