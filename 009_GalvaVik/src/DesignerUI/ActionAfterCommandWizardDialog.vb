Imports System.Web.UI.WebControls

Namespace DesignerUI

    ''' <summary>
    ''' Hosts the wizard that adds or edits one action a button takes after its command: stay, go
    ''' back, go back and refresh, close the window, go to a URL (in place, in a pop-up or a new
    ''' window) or send an e-mail. The wizard writes the button's passthroughs; the buttons panel
    ''' rebuilds its action list from them when the dialog closes.
    ''' </summary>
    Friend Class ActionAfterCommandWizardDialog
        Inherits System.Windows.Forms.Form

        Friend Const MODE_ADD As String = "MODE_ADD"
        Friend Const MODE_EDIT As String = "MODE_EDIT"

        Private Shared _instance As ActionAfterCommandWizardDialog
        Private _currentWizard As ActionAfterCommandWizard
        Private _currentBindingControl As TagBinderBase
        Private _buttonType As String
        Private _wizardMode As String
        Private _selectedActionAfterCommand As ListItem

        ''' <summary>
        ''' The dialog opened last; the steps reach the wizard and the button through it.
        ''' </summary>
        Friend Shared ReadOnly Property Instance() As ActionAfterCommandWizardDialog
            Get
                Return _instance
            End Get
        End Property

        Friend ReadOnly Property CurrentWizard() As ActionAfterCommandWizard
            Get
                Return _currentWizard
            End Get
        End Property

        Friend ReadOnly Property CurrentBindingControl() As TagBinderBase
            Get
                Return _currentBindingControl
            End Get
        End Property

        ''' <summary>
        ''' MODE_ADD adds an e-mail action; MODE_EDIT edits SelectedActionAfterCommand.
        ''' </summary>
        Friend ReadOnly Property WizardMode() As String
            Get
                Return _wizardMode
            End Get
        End Property

        Friend ReadOnly Property SelectedActionAfterCommand() As ListItem
            Get
                Return _selectedActionAfterCommand
            End Get
        End Property

        Friend Sub New(ByVal bindingControl As TagBinderBase, ByVal buttonType As String, ByVal wizardMode As String, ByVal selectedAction As ListItem)
            MyBase.New()
            _instance = Me
            _currentBindingControl = bindingControl
            _buttonType = buttonType
            _wizardMode = wizardMode
            _selectedActionAfterCommand = selectedAction

            Me.Text = "Action After Command Wizard"
            Me.Size = New System.Drawing.Size(640, 480)
            Me.StartPosition = FormStartPosition.CenterParent
            Me.ShowInTaskbar = False
            Me.MinimizeBox = False
            _currentWizard = New ActionAfterCommandWizard()
            _currentWizard.Dock = DockStyle.Fill
            Me.Controls.Add(_currentWizard)
        End Sub

        ''' <summary>
        ''' Redirect passthroughs of a "Button" carry the button prefix, as the buttons panel names
        ''' them; e-mail passthroughs and ControlToUpdate do not.
        ''' </summary>
        Friend Function GetPropertyName(ByVal propName As String) As String
            If _buttonType = "Button" Then
                Return ButtonPropertiesPanel.BUTTON_PREFIX & propName
            End If
            Return propName
        End Function

        Friend Shared Sub InvokeActionAfterCommandWizard(ByVal bindingControl As TagBinderBase, ByVal buttonType As String, ByVal wizardMode As String, ByVal selectedAction As ListItem)
            Using dialog As New ActionAfterCommandWizardDialog(bindingControl, buttonType, wizardMode, selectedAction)
                dialog.ShowDialog()
            End Using
        End Sub

    End Class

End Namespace
