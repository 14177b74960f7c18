' Modal dialog that shows which ViewState storage location the designer configuration selects and
' lets the user pick another. On load it restores the saved window size and position, enables the
' non-Page options only when the tuning license feature is on, and checks the radio button that
' matches the stored setting. OK or Cancel closes it with a dialog result for the caller. The
' shared main-form DialogIsOpen flag is raised on load and cleared on close.
Option Explicit On
Option Strict On

Imports BaseClasses.Resources
Imports BaseClasses.Web.UI

Imports GalvaVik.DesignerUI
Imports System.Windows.Forms
Imports GalvaVik.Designer
Imports System


Namespace DesignerUI
Friend Class TuningDialog
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Shared by every instance of this dialog. InitializeForm restores the saved bounds during
    ''' Load, and SetValues stores them again on FormClosed.
    ''' </summary>
    Private Shared _sizeLoc As New SizeLocationUtils

    Friend Sub New()
        MyBase.New()

        'This call is required by the Win Form Designer.
        InitializeComponent()
        ' Lets the form receive KeyDown before the focused control does, so Dialog_KeyPress can
        ' catch F1.
        Me.KeyPreview = True

    End Sub

    ''' <summary>
    ''' Load replaces any value assigned here before the form loads with a fresh instance read from
    ''' designer.config.
    ''' </summary>
    Friend Property TraceSettings() As WebConfigSettings
        Get
            Return Me._webConfigSettings
        End Get
        Set(ByVal Value As WebConfigSettings)
            Me._webConfigSettings = Value
        End Set
    End Property

    Private Sub btnOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnOK.Click
        ' Setting DialogResult on a modal form closes it and returns this value from ShowDialog.
        DialogResult = DialogResult.OK
    End Sub

    Private Sub btnCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        DialogResult = DialogResult.Cancel
    End Sub

    Private Sub btnHelp_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnHelp.Click
        HelpMenuHandler.ShowHelp(Me, "TuningDialog")
    End Sub


    Private Sub TuningDialog_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles MyBase.FormClosed
        Main.MainForm.DialogIsOpen = False
        _sizeLoc.SetValues(Me)
    End Sub

    Private _webConfigSettings As WebConfigSettings
    Private Sub TuningDialog_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Main.MainForm.DialogIsOpen = True

        'Get the location and size information from the Registry
        _sizeLoc.InitializeForm(Me)

        Dim isFeatureEnabled As Boolean = LicenseFeatures.IsFeatureEnabled(LicenseFeatures.Features.Tuning)
        btnCache.Enabled = isFeatureEnabled
        lblCache.Enabled = isFeatureEnabled
        btnFile.Enabled = isFeatureEnabled
        lblFile.Enabled = isFeatureEnabled
        btnDatabase.Enabled = isFeatureEnabled
        lblDatabase.Enabled = isFeatureEnabled
        btnSession.Enabled = isFeatureEnabled
        lblSession.Enabled = isFeatureEnabled

        'The non-runtime format of web.config is the designer.config file.
        'We do not want to show these values if the mode is inProcess, but
        'we don't know because the mode is not the first line in designer.config.
        'So we decide to initialize the form based on designer.config, but not set
        'anything or change the file.
        _webConfigSettings = New WebConfigSettings(False)

        ' A missing ViewStateLocation entry is treated as Page, so setting is never Nothing when
        ' the Case Else branch runs.
        Dim setting As AppSettingsItem = _webConfigSettings.GetAppSetting(BaseClasses.Configuration.ApplicationSettings.ConfigurationKey.ViewStateLocation)
        Dim value As String
        If setting Is Nothing Then
            value = BasePage.ViewStateLocation.Page.ToString()
        Else
            value = setting.Value
        End If
        
        ' The stored text is compared with the enum member names. For example, "File" forces
        ' btnFile on even when the feature is unlicensed, so the current choice stays visible and
        ' selectable. lblFile still follows the license flag.
        Select Case value
            Case BasePage.ViewStateLocation.Page.ToString()
                btnPage.Checked = True
            Case BasePage.ViewStateLocation.Cache.ToString()
                btnCache.Enabled = True
                lblCache.Enabled = isFeatureEnabled
                btnCache.Checked = True
            Case BasePage.ViewStateLocation.File.ToString()
                btnFile.Enabled = True
                lblFile.Enabled = isFeatureEnabled
                btnFile.Checked = True
            Case BasePage.ViewStateLocation.Session.ToString()
                btnSession.Enabled = True
                lblSession.Enabled = isFeatureEnabled
                btnSession.Checked = True
            Case Else
                ' The Page fallback only changes the controls. The file itself is not rewritten.
                MsgBox(setting.Value & ": unknown viewstate location, reset to Page")
                btnPage.Checked = True
        End Select

        ' Gives keyboard focus to the File option when it is the selected, enabled choice.
        If btnFile.Enabled AndAlso btnFile.Checked Then
            Me.ActiveControl = btnFile
        End If

    End Sub

    ''' <summary>
    ''' Selecting database storage changes no setting. It only shows sample sessionState markup for
    ''' the user to copy into web.config by hand.
    ''' </summary>
    Private Sub btnDatabase_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnDatabase.Click
        MsgBox("Please manually add a database connection string to your web.config file. " & vbNewLine + _
               "For example:" & vbNewLine + vbNewLine + _
               "<sessionstate " & vbNewLine + _
               "        mode = ""sqlserver""" & vbNewLine + _
               "        cookieless = ""false""" & vbNewLine + _
               "        Timeout = ""20""" & vbNewLine + _
               "        sqlconnectionstring = " & vbNewLine + _
               "                ""data source=MySqlServer;" & vbNewLine + _
               "                  user id=ASPState;" & vbNewLine + _
               "                  password=1Gr8State" & vbNewLine + _
               "                  server = 127.0.0.1" & vbNewLine + _
               "                  port = 42424""" & vbNewLine + _
               "/>", , "Database Resident ViewState")
    End Sub

    'Otherwise the actual button will get the event and then we will show help twice.
    Private Sub Dialog_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        ' Only a bare F1 opens help. Shift, Control or Alt with F1 is ignored.
        If e.KeyData = Keys.F1 AndAlso Not e.Shift AndAlso Not e.Control AndAlso Not e.Alt Then
            btnHelp.PerformClick()
        End If
    End Sub
End Class
End Namespace
