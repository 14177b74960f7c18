' Hosts a SecurityWizard that is built on first activation in new-application mode, fills the form
' and supplies its accept and cancel buttons. Load sets the main form's open-dialog flag and
' restores size and location from a shared SizeLocationUtils. FormClosed saves them back, clears
' the wizard steps' shared connection-string lists, disposes the shared role manager and resets
' both flags. A close from the system menu also clears the schema manager's scanned tables.
Namespace DesignerUI
Partial Class SecurityWizardTypeDialog

    Dim _initialized As Boolean = False
    Dim wizardControl As SecurityWizard = Nothing
    ''' <summary>
    ''' Each constructor call overwrites this, so Instance returns the most recently created dialog,
    ''' even after it has closed.
    ''' </summary>
    Private Shared _instance As SecurityWizardTypeDialog

    Const WM_SYSCOMMAND As Integer = 274
    Const SC_CLOSE As Integer = &HF060

    Shared _sizeLoc As New SizeLocationUtils()

    Friend Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()
        _instance = Me
        Me.KeyPreview = True
    End Sub

    Friend ReadOnly Property CurrentWizard() As SecurityWizard
        Get
            Return wizardControl
        End Get
    End Property

    Friend Shared ReadOnly Property Instance() As SecurityWizardTypeDialog
        Get
            Return _instance
        End Get
    End Property

    Private Sub SecurityWizardTypeDialog_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated
        ' Activated fires every time the form regains focus, so this flag limits wizard
        ' construction to the first activation.
        If Not _initialized Then
            _initialized = True
            Application.DoEvents()
            Dim oldCursor As Cursor
            oldCursor = Cursor.Current
            Cursor.Current = Cursors.WaitCursor

            Try
                wizardControl = New SecurityWizard(SecurityWizard.EditMode.NewApplication, Me)

                wizardControl.Dock = DockStyle.Fill
                Me.Controls.Add(wizardControl)

                Dim controls As System.Windows.Forms.Control.ControlCollection = wizardControl.Controls

                Me.AcceptButton = wizardControl.WizardNextButton
                Me.CancelButton = wizardControl.WizardCancelButton

                Cursor.Current = oldCursor
            Catch ex As Exception
                ' On failure the message is sent to the main form's status list as a high-priority
                ' internal error, and the dialog closes.
                Dim statusArgs As Designer.StatusMessageEventArgs = New Designer.StatusMessageEventArgs(ex.Message, Designer.StatusMessage.MessageLevel.InternalError, Designer.StatusMessage.MessagePriority.High)
                Main.MainForm.Instance.HandleAddStatusMessage(statusArgs)
                Me.Close()
            End Try
        End If
    End Sub

    ' KeyDown handler for help key (F1)
    Private Sub Dialog_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        If e.KeyData = Keys.F1 AndAlso Not e.Shift AndAlso Not e.Control AndAlso Not e.Alt Then
            wizardControl.RequestHelp(Nothing)
        End If
    End Sub

    Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)
        If m.Msg = WM_SYSCOMMAND Then
            Dim command As Integer
            ' Windows uses the low four bits of WParam internally, so masking keeps only the
            ' command, e.g. &HF062 And &HFFF0 gives &HF060.
            command = m.WParam.ToInt32() And &HFFF0
            If command = SC_CLOSE Then
                Dim schemaMgr As Designer.SchemaManagement.SchemaManager

                schemaMgr = Designer.SchemaManagement.Common.SchemaMgr
                ' Reached only for closes issued through WM_SYSCOMMAND, such as the title-bar
                ' button, not for Me.Close.
                schemaMgr.ClearScannedTables()
            End If
        End If

        MyBase.WndProc(m)
    End Sub

    Private Sub SecurityWizardTypeDialog_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        ' wizardControl stays Nothing if Activated never ran.
        If Not IsNothing(wizardControl) Then
            wizardControl.CloseFormWithoutSaving()
        End If
        DesignerUI.Main.MainForm.Instance.RefreshCodeEditor(False)
    End Sub

    Private Sub SecurityWizardTypeDialog_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles MyBase.FormClosed
        ADSISetupStep.connectionStrings.Clear()

        ' These values are what InitializeForm applies when the next dialog loads.
        _sizeLoc.SetValues(Me)
        RoleManagerConfigStep.rolesConnectionStrings.Clear()
        RoleManagerConfigStep.roleManager.Dispose()
        SecurityWizard.isInWizard = False
        DesignerUI.Main.MainForm.DialogIsOpen = False
    End Sub

    Private Sub SecurityWizardTypeDialog_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Cleared again in FormClosed.
        DesignerUI.Main.MainForm.DialogIsOpen = True

        _sizeLoc.InitializeForm(Me)
    End Sub
End Class
End Namespace
