' Hosts a DeploymentWizard control in a form and adds it to the form on first activation, binding
' Enter and Escape to the wizard's next and cancel buttons. A shared field exposes the most
' recently constructed dialog. A title-bar close command clears the schema manager's scanned
' tables before Windows handles the message. On closing, the wizard is told to close without
' saving and the main form's code editor is refreshed. Load and FormClosed toggle
' MainForm.DialogIsOpen and restore or store the window geometry through a shared
' SizeLocationUtils.
Imports GalvaVik.Designer
Imports GalvaVik.Designer.SchemaManagement

Namespace DesignerUI
Partial Friend Class DeploymentWizardDialog
    Inherits System.Windows.Forms.Form
    Private _initialized As Boolean = False
    Private wizardControl As DeploymentWizard = Nothing
    ''' <summary>
    ''' Set by the constructor, so it points at the last dialog created and is not cleared when that
    ''' dialog closes.
    ''' </summary>
    Private Shared _instance As DeploymentWizardDialog
    Private Const WM_SYSCOMMAND As Integer = &H112
    Private Const SC_CLOSE As Integer = &HF060
    Private Shared _sizeLoc As New SizeLocationUtils()

    Friend Sub New()
        MyBase.New()
        InitializeComponent()
        _instance = Me
        Me.wizardControl = New DeploymentWizard(Me)
        ' KeyPreview lets the form's KeyDown handler see F1 before the focused child control does.
        Me.KeyPreview = True
    End Sub

    Friend ReadOnly Property CurrentWizard() As DeploymentWizard
        Get
            Return Me.wizardControl
        End Get
    End Property

    Friend Shared ReadOnly Property Instance() As DeploymentWizardDialog
        Get
            Return _instance
        End Get
    End Property

    Private Sub DeploymentWizardDialogDialog_Activated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Activated
        ' The flag keeps the docking and button setup from repeating every time the form regains
        ' focus.
        If Not Me._initialized Then
            Me._initialized = True

            System.Windows.Forms.Application.DoEvents() ' Required to allow the update of status text for the main window

            Dim oldCursor As Cursor = Cursor.Current
            Cursor.Current = Cursors.WaitCursor

            Try
                Me.wizardControl.Dock = System.Windows.Forms.DockStyle.Fill
                Me.Controls.Add(Me.wizardControl)
                Dim controls As Control.ControlCollection = Me.wizardControl.Controls
                ' for *this* to receive the next or finish click
                AcceptButton = wizardControl.WizardNextButton
                CancelButton = wizardControl.WizardCancelButton

            Catch ex As Exception
                ' Any setup failure is reported to the main form as a high-priority internal
                ' error, and the dialog then closes itself.
                Dim statusMessage As New StatusMessageEventArgs( _
                           ex.Message, _
                           GalvaVik.Designer.StatusMessage.MessageLevel.InternalError, _
                           GalvaVik.Designer.StatusMessage.MessagePriority.High)
                DesignerUI.Main.MainForm.Instance.HandleAddStatusMessage(statusMessage)
                Me.Close()
            End Try
            ' Runs after the catch as well, so the wait cursor is reset whether setup succeeded or
            ' failed.
            Cursor.Current = oldCursor
        End If
    End Sub

    Private Sub Dialog_KeyPress(ByVal sender As Object, ByVal e As KeyEventArgs) Handles Me.KeyDown
        ' F1 (Help)
        If e.KeyData = Keys.F1 AndAlso Not e.Shift AndAlso Not e.Control AndAlso Not e.Alt Then
            Me.wizardControl.RequestHelp(Nothing)
        End If
    End Sub

    Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)
        If m.Msg = WM_SYSCOMMAND Then
            Dim manager As SchemaManager
            ' Check if the close button is being clicked
            Dim WParam As IntPtr = m.WParam
            ' Windows uses the low four bits of a system-command code internally, so they are
            ' masked off before comparing; for example 0xF062 And 0xFFF0 gives 0xF060, which is
            ' SC_CLOSE.
            Select Case WParam.ToInt32() And &HFFF0
                Case SC_CLOSE
                    manager = Common.SchemaMgr
                    'Always clear the scanned tables from here
                    'this is an attempt to avoid any issues due to connecting to a new database.
                    manager.ClearScannedTables()
            End Select
        End If

        ' Every message is still passed on, so the close proceeds after the tables are cleared.
        MyBase.WndProc(m)
    End Sub

    Private Sub DeploymentWizardDialog_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        If Not IsNothing(Me.wizardControl) Then
            Me.wizardControl.CloseFormWithoutSaving()
        End If
        ' refresh codeEditor content 
        Main.MainForm.Instance.RefreshCodeEditor(False)
    End Sub

    Private Sub DeploymentWizardDialog_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles MyBase.FormClosed
        Main.MainForm.DialogIsOpen = False
        ' The saved geometry is what InitializeForm applies when the dialog next loads.
        _sizeLoc.SetValues(Me)
    End Sub

    Private Sub DeploymentWizardDialog_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Main.MainForm.DialogIsOpen = True
        ' make sure the size of this Deploy window is persistent
        _sizeLoc.InitializeForm(Me)
    End Sub

End Class
End Namespace
