' Form that hosts a MigrationWizard control, created on the first activation while a wait cursor
' is shown. F1 without modifiers is passed to the wizard as a help request. A system close
' command, such as the close box or Alt+F4, is routed to the wizard's cancel handling instead of
' closing the form directly.
Option Explicit On


Namespace DesignerUI
	Friend Class MigrationWizardDialog
		Inherits System.Windows.Forms.Form

		Private _initialized As Boolean = False
		Private _appPath As String
		Friend Property AppPath() As String
			Get
				Return _appPath
			End Get
			Set(ByVal Value As String)
				_appPath = Value
			End Set
		End Property

		Friend Sub New(ByVal Path As String)
			MyBase.New()

			InitializeComponent()
			Me.KeyPreview = True
			_appPath = Path
		End Sub

        Private wizardControl As MigrationWizard = Nothing
        ''' <summary>
        ''' _initialized keeps later activations from adding a second wizard. DoEvents lets the form
        ''' paint before the control is built.
        ''' </summary>
        Private Sub MigrationWizardDialogDialog_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated
            If Not _initialized Then
                _initialized = True

                System.Windows.Forms.Application.DoEvents()

                Dim prevState As Cursor = Cursor.Current
                Cursor.Current = Cursors.WaitCursor

                ' Create wizard content.
                wizardControl = New MigrationWizard(Me)

                wizardControl.Dock = DockStyle.Fill
                Me.Controls.Add(wizardControl)

                Dim controls As System.Windows.Forms.Control.ControlCollection
                controls = wizardControl.Controls
                ' Pressing Enter on the form triggers the wizard's Next button.
                Me.AcceptButton = wizardControl.WizardNextButton

                Cursor.Current = prevState
            End If

        End Sub

        Private Sub Dialog_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
            If e.KeyData = Keys.F1 AndAlso Not e.Shift AndAlso Not e.Control AndAlso Not e.Alt Then
                wizardControl.RequestHelp(Nothing)
            End If
        End Sub

        Private Const WM_SYSCOMMAND As Integer = &H112
        Private Const SC_CLOSE As Integer = &HF060
        Protected Overloads Overrides Sub WndProc(ByRef m As Message)
            If m.Msg = WM_SYSCOMMAND Then
                Dim command As Integer = m.WParam.ToInt32
                ' The system uses the low four bits of the command word, so they are masked off
                ' before comparing with SC_CLOSE. Before the wizard exists, the close goes ahead
                ' normally.
                If (command And &HFFF0) = SC_CLOSE AndAlso wizardControl IsNot Nothing Then
                    wizardControl.CancelClicked()
                    Exit Sub
                End If
            End If
            MyBase.WndProc(m)
        End Sub

	End Class
End Namespace
