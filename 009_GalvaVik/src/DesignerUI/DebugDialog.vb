Imports BaseClasses.Configuration
Imports GalvaVik.Designer

Namespace DesignerUI

#Region "Documentation"
    ' Module  : DebugDialog.vb
    ' Summary : Define the DebugDialog class for the dialog 
    '           with the same name.
#End Region

#Region "Debug Dialog"

    Partial Friend Class DebugDialog
        Inherits System.Windows.Forms.Form

        ' Form constructor
        Friend Sub New()
            MyBase.New()

            'This call is required by the Windows Form Designer.
            InitializeComponent()

            'Add any initialization after the InitializeComponent() call
            _webConfigSettings = New WebConfigSettings(False)
            ' Lets the form receive F1 in KeyDown before the focused control does.
            Me.KeyPreview = True
        End Sub

        Private _webConfigSettings As WebConfigSettings

        ''' <summary>
        ''' Shared, so the saved size and location carry over to the next instance of this dialog.
        ''' </summary>
        Private Shared _sizeLoc As New SizeLocationUtils

        Friend Property DebugSettings() As WebConfigSettings
            Get
                Return _webConfigSettings
            End Get
            Set(ByVal Value As WebConfigSettings)
                _webConfigSettings = Value
            End Set
        End Property

        ' Ok button click
        Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
            Me.DialogResult = DialogResult.OK
        End Sub

        ' Cancel button click (don't want to change the values)
        Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
            Me.DialogResult = DialogResult.Cancel
        End Sub

        'Help button which uses the help topic "DebugDialog".
        Private Sub btnHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnHelp.Click
            HelpMenuHandler.ShowHelp(Me, "DebugDialog")
        End Sub

        ' Make sure to reset the current dialog box global variable
        Private Sub DebugDialog_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
            GalvaVik.DesignerUI.Main.MainForm.DialogIsOpen = False
            'Save the Form location
            _sizeLoc.SetValues(Me)
        End Sub

        Private Sub DebugDialog_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

            ' This is cleared again in FormClosed, so the two handlers must stay paired.
            GalvaVik.DesignerUI.Main.MainForm.DialogIsOpen = True

            'Set the location/size of the Form
            _sizeLoc.InitializeForm(Me)

            'Default to local users
            Dim strLoc As String = _webConfigSettings.GetSystemSetting("trace", "localOnly")
            If Not IsNothing(strLoc) Then
                ' Any value other than "false" selects local users only. If the setting is
                ' missing, neither radio button is set here.
                If strLoc = "false" Then
                    btnLocalUsers.Checked = False
                Else
                    btnLocalUsers.Checked = True
                End If
                btnAllUsers.Checked = Not btnLocalUsers.Checked
            End If

            'Get whether or not Tracing is turned on.
            Dim appSetting As AppSettingsItem = _webConfigSettings.GetAppSetting(ApplicationSettings.ConfigurationKey.TraceDatabaseCommands)
            ' A missing setting counts as off. CBool throws if the value is text that is neither a
            ' boolean nor a number.
            If IsNothing(appSetting) OrElse CBool(appSetting.Value) = False Then
                chkTrace.Checked = False
                ' default to most restricted
                btnLocalUsers.Enabled = False
                btnAllUsers.Enabled = False
            Else
                chkTrace.Checked = True
                btnLocalUsers.Enabled = True
                btnAllUsers.Enabled = True
            End If

            'Get whether or not Event Logging is turned on.
            appSetting = _webConfigSettings.GetAppSetting(ApplicationSettings.ConfigurationKey.LogEvents)
            If IsNothing(appSetting) OrElse CBool(appSetting.Value) = False Then
                chkLog.Checked = False
            Else
                chkLog.Checked = True
            End If

            ' put focus on first input field position
            chkTrace.Focus()

        End Sub

        Private Sub chkTrace_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkTrace.Click
            ' Keeps the user choice usable only while tracing is checked, which matches the state
            ' set on load.
            btnLocalUsers.Enabled = chkTrace.Checked
            btnAllUsers.Enabled = chkTrace.Checked
        End Sub

        ''' <summary>
        ''' Handles KeyDown. F1 pressed with Shift, Ctrl or Alt is ignored.
        ''' </summary>
        Private Sub Dialog_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
            'Click the Help button if F1 key is pressed
            If e.KeyData = Keys.F1 AndAlso e.Shift = False AndAlso e.Control = False AndAlso e.Alt = False Then
                Me.btnHelp.PerformClick()
            End If
        End Sub

    End Class

#End Region

End Namespace
