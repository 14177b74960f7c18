Imports GalvaVik.Designer

Namespace DesignerUI

Partial Public Class AssemblyInfoStep
    Inherits TSWizards.BaseStep

#Region "Class Variables"
    ''' <summary>
    ''' Set when any text box loses focus, or to the active control after a successful validation,
    ''' and focused again by OnShowStep.
    ''' </summary>
    Private focusControl As Control
    Private _infoEditor As AssemblyInfoEditor
    ''' <summary>
    ''' Overwritten by Valid, InfoText, GetValidVersionString and InitializeDefaultValues;
    ''' SaveSettings writes this value, not the text box, into the editor.
    ''' </summary>
    Private _strVersion As String = ""
    ''' <summary>
    ''' Only assigned when Valid fails and never cleared, so it keeps the last failure message.
    ''' </summary>
    Private _errorMsg As String = ""
#End Region

#Region "Class Constructor"
    Friend Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        InitializeInfoTip()

        '
        ' Initialize the Assembly Info Editor
        '
        _infoEditor = New AssemblyInfoEditor()
    End Sub

#End Region

#Region "AssemblyInfoEditor Class Properties 'Wrappers'"
    ''' <summary>
    ''' Returns the editor-normalized version only when Valid passes, otherwise an empty string;
    ''' calling it can move focus to the version box.
    ''' </summary>
    Public ReadOnly Property VersionString() As String
        Get

            If Not IsInitialized Then
                InitializeDefaultValues()
            End If

            If Valid Then
                _strVersion = GetValidVersionString()
                Return _strVersion
            Else
                Return ""
            End If
        End Get
    End Property

#End Region

#Region "wiz.BaseWizardStep Class Properties"

    Public ReadOnly Property Title() As String
        Get
            Return "Assembly Information"
        End Get
    End Property

    Public ReadOnly Property InfoText() As String
        Get

            ' A blank cached version reloads every field from the editor, discarding any unsaved
            ' edits in the text boxes.
            If _strVersion.Trim() = "" Then
                InitializeDefaultValues()
            End If

            _strVersion = GetValidVersionString()


            Dim forString As String = "Assembly Information:" + vbCrLf
            forString += "    " + lblProduct.Text + ": " + tbxProduct.Text + vbCrLf
            forString += "    " + lblVersion.Text + ": " + _strVersion

            Return forString
        End Get
    End Property

    ''' <summary>
    ''' Rereads the version box on every call, so it reflects the current user input rather than the
    ''' cached value.
    ''' </summary>
    Public ReadOnly Property Valid() As Boolean
        Get
            Dim isValid As Boolean = True

            If Not IsInitialized Then
                InitializeDefaultValues()
            End If

            _strVersion = tbxVersion.Text

            isValid = _infoEditor.CheckVersionNumber(_strVersion)

            If isValid Then
                _strVersion = GetValidVersionString()
            End If

            If Not isValid Then
                ' The message is stored for ErrorMsg, and focus is moved so the user lands on the
                ' bad field.
                _errorMsg = "Please enter a valid version number string, such as: 1.0.*. Valid version number format is 0-255.0-255.0-65534"
                tbxVersion.Focus()
            End If

            Return isValid
        End Get
    End Property

    Public ReadOnly Property ErrorMsg() As String
        Get
            Return _errorMsg
        End Get
    End Property

#End Region

#Region "InfoTip Initialization"

    Private Sub InitializeInfoTip()
        infoTipVersion.AutomaticDelay = 500
        infoTipVersion.AutoPopDelay = 5000
        infoTipVersion.InfoText = "Version can be the following format: 0-255.0-255.0-65534 Example : 1.0.* or 255.255.65534"
        infoTipVersion.InitialDelay = 500
    End Sub

#End Region

#Region "Other Step Class Events"

    Private Sub control_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles tbxProduct.LostFocus, tbxVersion.LostFocus, tbxCompany.LostFocus, tbxDescription.LostFocus, tbxCopyright.LostFocus, tbxTrademark.LostFocus
        focusControl = DirectCast(sender, Control)
    End Sub

    ' When user clicks on prev / next button, we shift focus to this control.
    Public Overrides Sub OnShowStep(ByVal e As TSWizards.ShowStepEventArgs)
        MyBase.OnShowStep(e)

        If (focusControl IsNot Nothing) Then
            focusControl.Focus()
        End If
    End Sub

#End Region

#Region "Initialize Form Functionality"

    ''' <summary>
    ''' Copies the editor's current values into the text boxes and syncs the cached version with the
    ''' version box.
    ''' </summary>
    Private Sub InitializeDefaultValues()
        tbxVersion.Text = _infoEditor.Version
        tbxProduct.Text = _infoEditor.Product
        tbxCompany.Text = _infoEditor.Company
        tbxDescription.Text = _infoEditor.Description
        tbxCopyright.Text = _infoEditor.Copyright
        tbxTrademark.Text = _infoEditor.Trademark
        _strVersion = tbxVersion.Text
    End Sub

    Private Sub AssemblyInfoStep_InitializeStep(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.InitializeStep
        InitializeDefaultValues()

        MoveInfoTip()

        tbxVersion.Focus()
    End Sub

#End Region

#Region "Step0 Validations"
    Private Sub AssemblyInfoStep_ValidateStep(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.ValidateStep
        Dim strVersion As String = tbxVersion.Text

        If Not Me.Valid Then
            ' A required step cancels the move, shows the error and jumps back here; an optional
            ' step silently restores the editor's version instead.
            If DeploymentWizardDialog.Instance.CurrentWizard.IsRquired(Me) Then
                e.Cancel = True
                MessageBox.Show(ErrorMsg, Me.Title, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                DeploymentWizardDialog.Instance.CurrentWizard.SetCurrentStep(DirectCast(Me, TSWizards.BaseStep), TSWizards.BaseWizard.StepDirection.Jump)
                tbxVersion.Focus()
            Else
                tbxVersion.Text = _infoEditor.Version
            End If
        Else
            ' Settings are saved only after the version passed the editor's check.
            SaveSettings()
            If (Me.ActiveControl IsNot Nothing) Then
                focusControl = Me.ActiveControl
            End If
        End If


    End Sub

#End Region

#Region "Save Settings Functionality"

    Public Sub SaveSettings()
        If IsInitialized Then

            _infoEditor.Version = _strVersion
            _infoEditor.Product = tbxProduct.Text
            _infoEditor.Company = tbxCompany.Text
            _infoEditor.Description = tbxDescription.Text
            _infoEditor.Copyright = tbxCopyright.Text
            _infoEditor.Trademark = tbxTrademark.Text


            ' Changes are persisted only when IsInitialized is true; otherwise the whole method
            ' does nothing.
            _infoEditor.Save()
        End If
    End Sub

#End Region
#Region "Other Help Function"

    Private Sub MoveInfoTip()
        ' Places the tip 45 pixels past the version box's right edge at the same top, e.g. a box
        ' at X=100 with width 150 puts it at X=295.
        infoTipVersion.Location = New System.Drawing.Point(tbxVersion.Location.X + tbxVersion.Size.Width + 45, tbxVersion.Location.Y)
    End Sub

    Private Function GetValidVersionString() As String
        ' The field keeps the raw text box value, while the caller receives the editor's
        ' normalized form.
        _strVersion = tbxVersion.Text
        Return _infoEditor.GetValidVersionString(_strVersion)
    End Function

#End Region
End Class

End Namespace
