' Hosts a ChartsWizard in a form. The constructor only stores the charts payload, table name,
' panel flag and BlockEditor, and registers the form as the shared Instance; the wizard itself is
' built and docked on the first Activated event. Enter and Escape go to the wizard's Next and
' Cancel buttons, and a bare F1 goes to its help. Closing happens in this order: a system close
' command clears the schema manager's scanned tables, FormClosing has the wizard close without
' saving and refreshes the code editor, and FormClosed passes the form to the shared
' SizeLocationUtils and resets shared wizard state.
Imports GalvaVik.Designer
Imports GalvaVik.Designer.ProjectManagement
Imports GalvaVik.Designer.SchemaManagement
Imports StatusMessage = GalvaVik.Designer.StatusMessage
Imports GalvaVik.Designer.Cdf
Imports GalvaVik.DesignerUI.Main
Imports Genghis
Imports GalvaVik.DesignerUI.FileIO
Imports GalvaVik.Designer.Utils
Namespace DesignerUI

Friend Class ChartsWizardDialog
    Inherits Form

#Region " Fields " '==================================================================

    ''' <summary>
    ''' Every constructor call overwrites this, so Instance returns the most recently created
    ''' dialog, and nothing here clears it after the form closes.
    ''' </summary>
    Private Shared _instance As ChartsWizardDialog
    ''' <summary>
    ''' Activated fires each time the form regains focus, so this flag limits wizard creation to the
    ''' first activation.
    ''' </summary>
    Private _initialized As Boolean = False
    Private _Payload As BlockEditor.ChartsPayload
    Private _CurrentTablename As String
    Private _bEditor As BlockEditor
    Private wizardControl As ChartsWizard = Nothing
    Private Const WM_SYSCOMMAND As Integer = &H112
    Private Const SC_CLOSE As Integer = &HF060
    Private _isInsidePanel As Boolean = False
    ''' <summary>
    ''' Shared by all instances: InitializeForm is called with the form on Load, and SetValues on
    ''' FormClosed.
    ''' </summary>
    Private Shared _sizeLoc As New SizeLocationUtils

#End Region 'Fields

#Region " Constructors " '====================================================


    ''' <summary>
    ''' Only stores its arguments; the ChartsWizard that uses payLoad and currentTableName is
    ''' created on first activation.
    ''' </summary>
    Friend Sub New(ByVal payLoad As BlockEditor.ChartsPayload, ByVal currentTableName As String, ByVal isIsInsidePanel As Boolean, ByVal bEditor As BlockEditor)
        _Payload = payLoad
        _CurrentTablename = currentTableName
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        _instance = Me
        _instance._isInsidePanel = isIsInsidePanel
        _instance._bEditor = bEditor
        ' KeyPreview lets the form's KeyDown handler see F1 even while a wizard control has focus.
        Me.KeyPreview = True
    End Sub


#End Region 'Constructors

#Region " Properties " '======================================================

    Friend ReadOnly Property BEditor() As BlockEditor
        Get
            Return _bEditor
        End Get
    End Property


    ''' <summary>
    ''' Returns Nothing until the first Activated event has built the wizard.
    ''' </summary>
    Friend ReadOnly Property CurrentWizard() As ChartsWizard
        Get
            Return Me.wizardControl
        End Get
    End Property

    Friend ReadOnly Property IsInsidePanel() As Boolean
        Get
            Return _isInsidePanel
        End Get

    End Property

    Friend Shared ReadOnly Property Instance() As ChartsWizardDialog
        Get
            Return _instance
        End Get
    End Property

#End Region 'Properties

#Region " Methods " '=========================================================

    Private Sub ChartsWizardDialog_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        If _initialized Then
            Return
        Else
            _initialized = True
        End If

        ' Lets pending window messages, such as painting the newly shown form, run before the wait
        ' cursor appears and the wizard is built.
        Application.DoEvents()

        Dim hourglassCursor As Cursor = Cursor.Current
        Cursor.Current = Cursors.WaitCursor
        Try

            ' The wizard receives this form as its parent, together with the payload and table
            ' name stored by the constructor.
            wizardControl = New ChartsWizard(Me, _Payload, _CurrentTablename)

            wizardControl.Dock = DockStyle.Fill
            Me.Controls.Add(wizardControl)
            With wizardControl.Controls

                ' This determines what button responds to Enter, and which to Escape
                MyBase.AcceptButton = CType(wizardControl.WizardNextButton(), IButtonControl)
                MyBase.CancelButton = CType(wizardControl.WizardCancelButton(), IButtonControl)
            End With
            Cursor.Current = hourglassCursor
        Catch ex As Exception
            ' If building or docking the wizard fails, the error is posted to the main form's
            ' status messages as a high-priority internal error and the dialog closes.
            Dim msg As New StatusMessageEventArgs(ex.Message, StatusMessage.MessageLevel.InternalError, StatusMessage.MessagePriority.High)
            MainForm.Instance.HandleAddStatusMessage(msg)
            Me.Close()
        End Try
    End Sub

    Private Sub Dialog_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        ' KeyData includes modifier bits, so only a bare F1 matches.
        If e.KeyData = Keys.F1 AndAlso Not e.Shift AndAlso Not e.Control AndAlso Not e.Alt Then
            wizardControl.RequestHelp(Nothing)
        End If
    End Sub

    Protected Overrides Sub WndProc(ByRef m As Message)
        ' WM_SYSCOMMAND with SC_CLOSE is the window's close command (title-bar X, system menu or
        ' Alt+F4). The low four bits of WParam are masked off because the system uses them
        ' internally.
        If m.Msg = WM_SYSCOMMAND Then
            If (m.WParam.ToInt32 And &HFFF0) = SC_CLOSE Then
                Dim schemamgr As SchemaManager = Common.SchemaMgr
                schemamgr.ClearScannedTables()
            End If
        End If
        ' The message is always passed on, so the close still goes ahead after the tables are
        ' cleared.
        MyBase.WndProc(m)
    End Sub

    Private Sub SecurityWizardTypeDialog_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        ' wizardControl is still Nothing if the form closes before its first activation.
        If Not IsNothing(wizardControl) Then
            wizardControl.CloseFormWithoutSaving()
        End If
        MainForm.Instance.RefreshCodeEditor(False)
    End Sub

    ''' <summary>
    ''' Runs once closing is final. DialogIsOpen is set back to False here, pairing with the Load
    ''' handler that set it True.
    ''' </summary>
    Private Sub SecurityWizardTypeDialog_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles MyBase.FormClosed
        'Destroy the noPrivs connection string object if we end up not using it.
        ADSISetupStep.connectionStrings.Clear()
        _sizeLoc.SetValues(Me)
        'Destroy the roleManager.
        'Clear any connection strings cached for connection to the rolemanager
        'database
        RoleManagerConfigStep.rolesConnectionStrings.Clear()
        RoleManagerConfigStep.roleManager.Dispose()
        SecurityWizard.isInWizard = False
        MainForm.DialogIsOpen = False
    End Sub

    Private Sub SecurityWizardTypeDialog_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        MainForm.DialogIsOpen = True
        _sizeLoc.InitializeForm(Me)
    End Sub


#End Region 'Methods



End Class 'ChartsWizardDialog

End Namespace
