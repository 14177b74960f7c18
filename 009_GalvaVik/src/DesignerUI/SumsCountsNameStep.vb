' Wizard step where the user names a sums/counts function and sees a live LOOKUP formula example
' built from that name and the context radio button. Keystrokes in the name box are filtered, and
' on validation the name is checked for being empty or containing spaces, swapped for a unique
' alternative if the user agrees, and then checked against the Valid flag. The initializing flag
' stays set until the step is shown, so radio changes made during setup neither refresh the
' example nor call back into the wizard through the delegate given to the constructor.
Namespace DesignerUI
Public Class SumsCountsNameStep
    Inherits TSWizards.BaseStep

    ''' <summary>
    ''' When False, Validate cancels the step, shows ErrorMsg and resets this to True, so the error
    ''' blocks only one attempt.
    ''' </summary>
    Private _Valid As Boolean = True
    Public ReadOnly Property ErrorMsg() As String = ""
    Public ReadOnly Property Valid() As Boolean
        Get
            Return _Valid
        End Get
    End Property

    ''' <summary>
    ''' Cleared by NameSelectionDialog_Shown and temporarily set again by rbtnContext_CheckedChanged
    ''' to block re-entry.
    ''' </summary>
    Private initializing As Boolean = True

    Private _RaiseSelectionCompleted As SumsCountsWizard.RaiseSelectionCompletedDelegate
    Private _fieldName As String = ""

    ''' <summary>
    ''' A resolved name is cached in _fieldName, but the "ID" fallbacks (no wizard, an exception, or
    ''' an empty result) are not cached, so later calls try again.
    ''' </summary>
    Private ReadOnly Property FieldName() As String
        Get
            If String.IsNullOrEmpty(_fieldName) Then
                Try
                    Dim wizard = SumsCountsWizardDialog.Instance.CurrentWizard
                    If wizard Is Nothing Then
                        Return "ID"
                    End If

                    ' Check if there are any joins
                    If wizard.Payload.Joins Is Nothing Then
                        ' With no joins the cached value is two double-quote characters, so the
                        ' example shows "" in the field position.
                        _fieldName = """" + """"  'i,e "" 
                    Else
                        Dim tableDef As GalvaVik.Designer.SchemaManagement.XmlTableDefinition = GalvaVik.Designer.SchemaManagement.Common.SchemaMgr.GetCurrentlyLinkedTableDefinition(wizard.CurrentTableName)
                        _fieldName = GalvaVik.Designer.CommonUtils.GetIndexFieldForRepeater(tableDef)
                    End If

                Catch ex As Exception
                    Return "ID"
                End Try

                If String.IsNullOrEmpty(_fieldName) Then
                    Return "ID"
                End If
            End If

            Return _fieldName
        End Get

    End Property

    Friend Sub New(ByVal raiseSelectionCompleted As SumsCountsWizard.RaiseSelectionCompletedDelegate)

        _RaiseSelectionCompleted = raiseSelectionCompleted

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    Public Sub NameSelectionDialog_Shown(ByVal sender As Object, ByVal e As TSWizards.ShowStepEventArgs)
        initializing = False
        tbxDSName.Focus()
    End Sub

    Friend Sub SaveSettings()
    End Sub

    Private Sub UpdateExample()
        If rbtnContext.Checked = True Then
            ' For name Totals and field ID this yields: Formula usage: = LOOKUP(Totals, ID,"" ).
            lblExamples.Text = "Formula usage: = LOOKUP(" & tbxDSName.Text & ", " & FieldName & ",""" & """ )"
        Else
            ' For name Totals this yields: Formula usage: = LOOKUP(Totals, "","" ).
            lblExamples.Text = "Formula usage: = LOOKUP(" & tbxDSName.Text & ", """ & """,""" & """ )"
        End If
    End Sub

    Private Sub DeploymentTypeStep_InitializeStep(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.InitializeStep
        UpdateExample()
    End Sub

    ''' <summary>
    ''' Shadows the base member and runs the same checks as the ValidateStep handler, so either path
    ''' cancels through e.Cancel.
    ''' </summary>
    Public Shadows Sub OnValidateStep(ByVal e As System.ComponentModel.CancelEventArgs)
        Validate(e)
    End Sub
    Private Overloads Sub Validate(ByVal e As System.ComponentModel.CancelEventArgs)
        If String.IsNullOrEmpty(tbxDSName.Text.Trim) Then
            MessageBox.Show("Empty name is not allowed.", "Select unique name", MessageBoxButtons.OK, MessageBoxIcon.Error)
            e.Cancel = True
            Exit Sub
        End If
        ' Checked here as well because the key filter acts only on typed keystrokes.
        If tbxDSName.Text.Trim.Contains(" ") Then
            MessageBox.Show("Space character is not allowed in the function's name.", "Select unique name", MessageBoxButtons.OK, MessageBoxIcon.Error)
            e.Cancel = True
            Exit Sub
        End If
        Dim actualName As String = DesignerUI.Main.MainForm.Instance.CurrentDesignAndPreviewPage.blockEditor.GetUniqueName(tbxDSName.Text.Trim, False, True)
        ' The comparison ignores case, so a suggestion that differs only in letter case does not
        ' prompt the user.
        If Not String.Equals(actualName, tbxDSName.Text.Trim, StringComparison.InvariantCultureIgnoreCase) Then
            If MessageBox.Show(tbxDSName.Text + " is already used. Use " + actualName + " instead?", "Select unique name", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1) = Windows.Forms.DialogResult.No Then
                e.Cancel = True
                Exit Sub
            Else
                ' Setting the text raises TextChanged, which refreshes the formula example.
                tbxDSName.Text = actualName
            End If
        End If

        If Valid = False Then
            e.Cancel = True
            MessageBox.Show(ErrorMsg, "", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            _Valid = True
        Else
            SaveSettings()
        End If

    End Sub
    Private Sub DeploymentTypeStep_ValidateStep(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.ValidateStep
        Validate(e)
    End Sub

    ''' <summary>
    ''' Suppresses every key except letters, unshifted top-row or numpad digits, Shift, Caps Lock,
    ''' Backspace, Delete, the Left and Right arrows, and Shift+OemMinus for the underscore.
    ''' </summary>
    Private Sub tbxDSName_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles tbxDSName.KeyDown
        ' accept only alphanumeric characters or underscore(_)
        If _
            e.KeyCode <> Keys.Capital AndAlso _
            e.KeyCode <> Keys.ShiftKey AndAlso _
            e.KeyCode <> Keys.Capital AndAlso _
            (e.KeyCode < Keys.A OrElse e.KeyCode > Keys.Z) AndAlso _
            ((e.KeyCode < Keys.D0 OrElse e.KeyCode > Keys.D9) AndAlso (e.KeyCode < Keys.NumPad0 OrElse e.KeyCode > Keys.NumPad9) OrElse e.Shift) AndAlso _
            e.KeyCode <> Keys.Back AndAlso e.KeyCode <> Keys.Delete AndAlso _
            e.KeyCode <> Keys.Right AndAlso _
            e.KeyCode <> Keys.Left AndAlso _
            (e.KeyCode <> Keys.OemMinus OrElse Not e.Shift) Then
            e.SuppressKeyPress = True
        End If
    End Sub

    Private Sub tbxFuncName_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tbxDSName.TextChanged
        UpdateExample()
    End Sub

    Private Sub rbtnContext_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbtnContext.CheckedChanged
        If Not initializing Then
            Try
                ' Setting the flag during the update and callback makes any nested CheckedChanged
                ' skip its work; Finally clears it even if the callback throws, and the exception
                ' is discarded.
                initializing = True
                UpdateExample()
                ' Passes this step to the wizard's callback after the example has been refreshed.
                _RaiseSelectionCompleted(Me)
            Catch ex As Exception

            Finally
                initializing = False
            End Try

        End If
    End Sub
End Class
End Namespace
