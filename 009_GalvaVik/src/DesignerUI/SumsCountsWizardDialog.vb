' Hosts the sums-and-counts wizard control in its own form. The constructor only stores the
' payload, table name and repeater flag; the wizard is built on the first Activated event, so the
' form is on screen while it loads under a wait cursor. Closing tells the wizard to close without
' saving, refreshes the main code editor, saves the form's size and location, and clears shared
' connection and security-wizard state. The system close command also clears the schema manager's
' scanned tables.
Imports GalvaVik.Designer
Imports GalvaVik.DesignerUI.Main
Imports GalvaVik.DesignerUI.BaseWizardControl


Namespace DesignerUI
Partial Friend Class SumsCountsWizardDialog
  Inherits System.Windows.Forms.Form

  Friend Sub New(ByVal payLoad As BlockEditor.SumsAndCountsPayload, ByVal currentTableName As String, ByVal insideRepeater As Boolean)
    MyBase.New()

    _Payload = payLoad
    _CurrentTablename = currentTableName
    _InsideRepeater = insideRepeater


    'This call is required by the Windows Form Designer.
    InitializeComponent()

    'Store the instance for later use
    _instance = Me

    ' KeyPreview lets the form see F1 before the focused wizard control does.
    Me.KeyPreview = True

  End Sub

  ''' <summary>
  ''' Stays Nothing until the first activation, and also when building the wizard fails.
  ''' </summary>
  Private wizardControl As SumsCountsWizard = Nothing

  ''' <summary>
  ''' Guards Activated so the wizard is built once, not every time the form regains focus.
  ''' </summary>
  Private _initialized As Boolean = False
  Private _Payload As BlockEditor.SumsAndCountsPayload
  Private _CurrentTablename As String
  Private _InsideRepeater As Boolean


  Friend ReadOnly Property CurrentWizard() As SumsCountsWizard
    Get
      Return wizardControl
    End Get
  End Property


  ''' <summary>
  ''' Holds the most recently constructed dialog, set in the constructor.
  ''' </summary>
  Friend Shared ReadOnly Property Instance() As SumsCountsWizardDialog
    Get
      Return _instance
    End Get
  End Property
  Private Shared _instance As SumsCountsWizardDialog


  Private Sub SumsCountsWizardDialog_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated
    If Not _initialized Then
      _initialized = True

      ' Pending messages are processed first so the form finishes painting before the wizard is
      ' built.
      System.Windows.Forms.Application.DoEvents()

      'Show hourglass cursor, until wizard has been displayed
      Dim c As System.Windows.Forms.Cursor = System.Windows.Forms.Cursor.Current
      System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

      Try
        ' Create a wizard control
        wizardControl = New SumsCountsWizard(Me, _Payload, _CurrentTablename, _InsideRepeater)
        wizardControl.Dock = DockStyle.Fill
        Controls.Add(wizardControl)

        ' Enter and Escape map to the wizard's Next and Cancel buttons.
        AcceptButton = wizardControl.WizardNextButton
        CancelButton = wizardControl.WizardCancelButton

        System.Windows.Forms.Cursor.Current = c
      Catch ex As System.Exception
        ' A build failure is reported as a high-priority internal error in the main form's status
        ' messages, and the dialog closes.
        Dim ssme As New Designer.StatusMessageEventArgs(ex.Message, Designer.StatusMessage.MessageLevel.InternalError, Designer.StatusMessage.MessagePriority.High)
        MainForm.Instance.HandleAddStatusMessage(ssme)
        Close()
      End Try
    End If
  End Sub
  Private Sub Dialog_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
    ' Only a bare F1 asks for help; with Shift, Ctrl or Alt held nothing happens.
    If e.KeyData = Keys.F1 AndAlso Not e.Shift AndAlso Not e.Control AndAlso Not e.Alt Then
      Me.wizardControl.RequestHelp(Nothing)
    End If
  End Sub


  '// When user clicks on close button on form, call method that clears
  '// Connection cache.  MS recommends clearing the ADO cache associated
  '// with Data Connections for Winforms.  Cache consists of ODBC handles
  '// to SQL server or Oracle instances that remain if user tested a connection
  '// to the database on a non-deployed design machine.

  Private Const WM_SYSCOMMAND As Integer = &H112
  Private Const SC_CLOSE As Integer = &HF060

  ''' <summary>
  ''' Only the system close command, from the title-bar button, Alt+F4 or the system menu, clears
  ''' the scanned tables; the low four bits of WParam are masked off because Windows uses them
  ''' internally.
  ''' </summary>
  Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)
    If m.Msg = WM_SYSCOMMAND Then
      If (m.WParam.ToInt32 And &HFFF0) = SC_CLOSE Then
        Dim sch As Designer.SchemaManagement.SchemaManager = SchemaManagement.Common.SchemaMgr
        sch.ClearScannedTables()
      End If
    End If
    MyBase.WndProc(m)
  End Sub


  ''' <summary>
  ''' Shared helper that restores the form's size and location on Load and stores them on
  ''' FormClosed.
  ''' </summary>
  Private Shared _sizeLoc As New SizeLocationUtils

  Private Sub SecurityWizardTypeDialog_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
    If (Not IsNothing(wizardControl)) Then
      wizardControl.CloseFormWithoutSaving()
    End If
    MainForm.Instance.RefreshCodeEditor(False)
  End Sub

  ''' <summary>
  ''' Clears connection-string lists and disposes the role manager held by other wizard steps, then
  ''' marks that no wizard or dialog is open.
  ''' </summary>
  Private Sub SecurityWizardTypeDialog_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles MyBase.FormClosed
    ADSISetupStep.connectionStrings.Clear()

    _sizeLoc.SetValues(Me)

    RoleManagerConfigStep.rolesConnectionStrings.Clear()

    RoleManagerConfigStep.roleManager.Dispose()


    SecurityWizard.isInWizard = False

    MainForm.DialogIsOpen = False
  End Sub
  ''' <summary>
  ''' DialogIsOpen is raised here and lowered in FormClosed, bracketing the dialog's lifetime.
  ''' </summary>
  Private Sub SecurityWizardTypeDialog_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
    MainForm.DialogIsOpen = True
    _sizeLoc.InitializeForm(Me)
  End Sub
End Class
End Namespace
