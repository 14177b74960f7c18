' Hosts a FilterWizard in a form. The constructor builds the wizard either from a table list with
' an optional existing join list or from a FiltersPayload, so the wizard's join step exists before
' the form is shown. On first activation the wizard is docked, its Next and Cancel buttons become
' the form's Enter and Escape buttons, and a bare F1 is sent to its help. Closing happens in this
' order: a system close command clears the schema manager's scanned tables, FormClosing cancels
' the wizard and refreshes the code editor, and FormClosed passes the form to the shared
' SizeLocationUtils and resets shared wizard state. Callers read the chosen joins through
' CurrentWizard or the public wizardControl field.
Imports GalvaVik.Designer
Imports StatusMessage = GalvaVik.Designer.StatusMessage
Imports GalvaVik.Designer.ProjectManagement
Imports GalvaVik.Designer.SchemaManagement
Imports GalvaVik.Designer.Cdf
Imports GalvaVik.DesignerUI.Main
Imports Genghis
Imports GalvaVik.DesignerUI.FileIO
Imports GalvaVik.Designer.Utils
Namespace DesignerUI

Friend Class FiltersWizardDialog
    Inherits Form

#Region " Fields " '==================================================================

    ''' <summary>
    ''' Each constructor overwrites this, so Instance returns the latest dialog; nothing here clears
    ''' it.
    ''' </summary>
    Private Shared _instance As FiltersWizardDialog
    ''' <summary>
    ''' Activated fires each time the form regains focus, so this flag makes the setup in that
    ''' handler run only once.
    ''' </summary>
    Private _initialized As Boolean = False
    Private _Payload As BlockEditor.FiltersPayload
    Private _CurrentTablename As String
    Private _TableList As List(Of String)
    Private _SelectedJoinsList As Cdf.Generated.JoinsListType
    Private _ForFilters As Boolean
    Public wizardControl As FilterWizard = Nothing
    Private Const WM_SYSCOMMAND As Integer = &H112
    Private Const SC_CLOSE As Integer = &HF060
    ''' <summary>
    ''' Shared by all instances: InitializeForm is called on Load and SetValues on FormClosed.
    ''' </summary>
    Private Shared _sizeLoc As New SizeLocationUtils

#End Region 'Fields

#Region " Constructors " '====================================================


    ''' <summary>
    ''' By default there is no preselected join list and forFilters is True. All the values are
    ''' passed straight to the table-list FilterWizard constructor.
    ''' </summary>
    Friend Sub New(ByVal tList As List(Of String), ByVal currentTableName As String, Optional ByVal selectedJoinsList As Cdf.Generated.JoinsListType = Nothing, Optional ByVal forFilters As Boolean = True)
        _TableList = tList
        _CurrentTablename = currentTableName
        _SelectedJoinsList = selectedJoinsList
        _ForFilters = forFilters
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        _instance = Me
        Me.KeyPreview = True
        ' Created after InitializeComponent, so the wizard's CreateSteps runs during construction.
        ' An exception raised there reaches the caller, not the Activated handler's status
        ' message.
        wizardControl = New FilterWizard(Me, _TableList, _CurrentTablename, _SelectedJoinsList, _ForFilters)
    End Sub

    ''' <summary>
    ''' Payload form: the wizard converts payLoad's joins for its step.
    ''' </summary>
    Friend Sub New(ByVal payLoad As BlockEditor.FiltersPayload, ByVal currentTableName As String)
        _Payload = payLoad
        _CurrentTablename = currentTableName
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        _instance = Me
        Me.KeyPreview = True
        wizardControl = New FilterWizard(Me, _Payload, _CurrentTablename)
    End Sub


#End Region 'Constructors

#Region " Properties " '======================================================

    ''' <summary>
    ''' The same object as the public wizardControl field, which each constructor sets.
    ''' </summary>
    Friend ReadOnly Property CurrentWizard() As FilterWizard
        Get
            Return Me.wizardControl
        End Get
    End Property

    Friend Shared ReadOnly Property Instance() As FiltersWizardDialog
        Get
            Return _instance
        End Get
    End Property

#End Region 'Properties

#Region " Methods " '=========================================================

    Private Sub FiltersWizardDialog_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated
        If _initialized Then
            Return
        Else
            _initialized = True
        End If

        ' Lets pending window messages, such as painting the newly shown form, run before the wait
        ' cursor appears.
        Application.DoEvents()

        Dim hourglassCursor As Cursor = Cursor.Current
        Cursor.Current = Cursors.WaitCursor
        Try

            ' Only docking and button wiring happen here. Any exception is posted as a
            ' high-priority internal-error status message and the dialog closes.
            wizardControl.Dock = DockStyle.Fill
            Me.Controls.Add(wizardControl)
            With wizardControl.Controls

                ' This determines what button responds to Enter, and which to Escape
                MyBase.AcceptButton = CType(wizardControl.WizardNextButton(), IButtonControl)
                MyBase.CancelButton = CType(wizardControl.WizardCancelButton(), IButtonControl)
            End With
            Cursor.Current = hourglassCursor
        Catch ex As Exception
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
        If m.Msg = WM_SYSCOMMAND Then
            ' WM_SYSCOMMAND with SC_CLOSE is the window's close command. The low four bits of
            ' WParam are masked off because the system uses them internally.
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
        ' Both constructors create the wizard, so this check matters only if the public field has
        ' been set to Nothing.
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


End Class 'FiltersWizardDialog

End Namespace
