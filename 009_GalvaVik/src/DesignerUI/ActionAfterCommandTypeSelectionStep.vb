' A wizard step where the user picks what happens after a command runs: stay, go back, go back and
' refresh, close the window, go to a URL, open a new window or popup, or send an email. The
' checked radio button decides the routing: it sets NextStep, tells the finish step which step
' comes before it, and turns the URL, email addresses, email content and finish steps and the
' Finish button on or off. OnShowStep does this routing when the step is displayed, and
' rbtnChanged runs SetStepsOrder again when a button that changes the routing is toggled.
' OnValidateStep writes the finish summary for the simple actions. The step also records the
' chosen action and control-to-update each time it is shown, and fills the control-to-update
' dropdown from the current binding control's component definition.
Imports System.ComponentModel

Namespace DesignerUI
    Friend Class ActionAfterCommandTypeSelectionStep

        Friend Sub New()
            MyBase.New()

            'This call is required by the Windows Form Designer.
            InitializeComponent()

            'Add any initialization after the InitializeComponent() call.

        End Sub

        ''' <summary>
        ''' Makes no changes while any of the five step fields of the current wizard is still
        ''' Nothing, so routing only happens once every step it switches exists.
        ''' </summary>
        Private Sub SetStepsOrder()

            Dim currentWizard As ActionAfterCommandWizard = ActionAfterCommandWizardDialog.Instance.CurrentWizard


            If (currentWizard._actionTypeSelectionStep Is Nothing Or _
                                    currentWizard._spesificURLSetupStep Is Nothing Or _
                                    currentWizard._emailAddressesSetupStep Is Nothing Or _
                                    currentWizard._emailContentSetupStep Is Nothing Or _
                                    currentWizard._finishStep Is Nothing) Then
                Exit Sub
            End If

            ' The email route enables only the addresses step, and the finish step's back target
            ' becomes the content step. Content, finish and the Finish button stay off here.
            If Me.rbtnSendEmail.Checked Then
                Me.NextStep = "ActionAfterComandEmailAddressesSetupStep"
                Me.SetPreviousStepOfFinishStep("ActionAfterComandEmailContentSetupStep")
                Me.EnableSpesificURLSetupStep(False)
                Me.EnableEmailAddressesSetupStep(True)
                Me.EnableEmailContentSetupStep(False)
                Me.EnableFinishStep(False)
                Me.EnableFinishButton(False)
            ElseIf Me.rbtnGoToURL.Checked OrElse Me.rbtnNewWindow.Checked OrElse Me.rbtnPopup.Checked Then
                Me.NextStep = "ActionAfterComandSpesificURLSetupStep"
                Me.SetPreviousStepOfFinishStep("ActionAfterComandSpesificURLSetupStep")
                Me.EnableSpesificURLSetupStep(True)
                Me.EnableEmailAddressesSetupStep(False)
                Me.EnableEmailContentSetupStep(False)
                Me.EnableFinishStep(False)
                Me.EnableFinishButton(False)
            Else
                Me.NextStep = "ActionAfterComandFinishStep"
                Me.SetPreviousStepOfFinishStep("ActionAfterCommandTypeSelectionStep")
                Me.EnableSpesificURLSetupStep(False)
                Me.EnableEmailAddressesSetupStep(False)
                Me.EnableEmailContentSetupStep(False)
                Me.EnableFinishStep(True)
                Me.EnableFinishButton(True)
            End If

        End Sub

        ''' <summary>
        ''' Select Case True takes the first listed button that is checked. For the email and URL
        ''' actions no case matches, so the summary text is left as it was.
        ''' </summary>
        Public Overrides Sub OnValidateStep(ByVal e As System.ComponentModel.CancelEventArgs)
            MyBase.OnValidateStep(e)


            Select Case True
                Case Me.rbtnStay.Checked
                    Me.SetSummaryTextOfFinishStep("Stay on the current page.")
                Case Me.rbtnGoBack.Checked
                    Me.SetSummaryTextOfFinishStep("Go back to the previous page.")
                Case Me.rbtnGoBackRefresh.Checked
                    Me.SetSummaryTextOfFinishStep("Go back to the previous page and refresh its data.")
                Case Me.rbtnCloseWindow.Checked
                    Me.SetSummaryTextOfFinishStep("Close the browser window.")
            End Select

        End Sub

        ''' <summary>
        ''' Radio button that was checked when the step was last shown, or Nothing if none was.
        ''' </summary>
        Private _previousRedirectMethod As RadioButton
        Friend ReadOnly Property PreviousRedirectMethod() As RadioButton
            Get
                Return Me._previousRedirectMethod
            End Get
        End Property

        ''' <summary>
        ''' Combo selection when the step was last shown: the "None" string, a
        ''' ComponentAttributeGroup, or Nothing.
        ''' </summary>
        Private _previousCtrlToUpdate As Object
        Friend ReadOnly Property PreviousCtrlToUpdate() As Object
            Get
                Return Me._previousCtrlToUpdate
            End Get
        End Property

        Public Overrides Sub OnShowStep(ByVal e As TSWizards.ShowStepEventArgs)

            MyBase.OnShowStep(e)

            ' In edit mode, when the existing action does not start with "SendEmail"
            ' (case-insensitive), every non-email action button is enabled again. rbtnSendEmail
            ' itself is not changed here.
            If ActionAfterCommandWizardDialog.Instance.WizardMode = "MODE_EDIT" _
                    AndAlso Not ActionAfterCommandWizardDialog.Instance.SelectedActionAfterCommand.Value.StartsWith("SendEmail", StringComparison.InvariantCultureIgnoreCase) Then
                Me.rbtnStay.Enabled = True
                Me.rbtnGoBack.Enabled = True
                Me.rbtnGoBack.Enabled = True
                Me.rbtnGoBackRefresh.Enabled = True
                Me.rbtnCloseWindow.Enabled = True
                Me.rbtnGoToURL.Enabled = True
                Me.rbtnNewWindow.Enabled = True
                Me.rbtnPopup.Enabled = True
            End If

            ' Same three routes as SetStepsOrder, but without its check for missing steps. In any
            ' mode other than MODE_ADD, the email route also enables the content step, the finish
            ' step and Finish, so an existing email action can be completed straight away.
            If Me.rbtnSendEmail.Checked Then
                Me.NextStep = "ActionAfterComandEmailAddressesSetupStep"
                Me.SetPreviousStepOfFinishStep("ActionAfterComandEmailContentSetupStep")
                Me.EnableSpesificURLSetupStep(False)
                Me.EnableEmailAddressesSetupStep(True)
                If ActionAfterCommandWizardDialog.Instance.WizardMode = "MODE_ADD" Then
                    Me.EnableEmailContentSetupStep(False)
                    Me.EnableFinishStep(False)
                    Me.EnableFinishButton(False)
                Else
                    Me.EnableEmailContentSetupStep(True)
                    Me.EnableFinishStep(True)
                    Me.EnableFinishButton(True)
                End If
            ElseIf Me.rbtnGoToURL.Checked OrElse Me.rbtnNewWindow.Checked OrElse Me.rbtnPopup.Checked Then
                Me.NextStep = "ActionAfterComandSpesificURLSetupStep"
                Me.SetPreviousStepOfFinishStep("ActionAfterComandSpesificURLSetupStep")
                Me.EnableSpesificURLSetupStep(True)
                Me.EnableEmailAddressesSetupStep(False)
                Me.EnableEmailContentSetupStep(False)
                Me.EnableFinishStep(False)
                Me.EnableFinishButton(False)
            Else
                Me.NextStep = "ActionAfterComandFinishStep"
                Me.SetPreviousStepOfFinishStep("ActionAfterCommandTypeSelectionStep")
                Me.EnableSpesificURLSetupStep(False)
                Me.EnableEmailAddressesSetupStep(False)
                Me.EnableEmailContentSetupStep(False)
                Me.EnableFinishStep(True)
                Me.EnableFinishButton(True)
            End If


            ' The snapshot is taken after routing and before the small-device check. It can
            ' therefore still hold rbtnPopup or rbtnNewWindow even when the next lines disable
            ' them.
            Me._previousRedirectMethod = Me.GetCurrentSelectedRadioButton()
            Me._previousCtrlToUpdate = Me.cmbCtrlToUpdate.SelectedItem
            If Main.MainForm.Instance.CurrentDesignAndPreviewPage.GetDeviceSize() = Designer.Cdf.Constants.DeviceSizeEnum.Small Then
                Me.rbtnPopup.Enabled = False
                Me.rbtnNewWindow.Enabled = False
            End If
        End Sub

        ''' <summary>
        ''' Scans pnlGoToPageButtons in collection order and returns the first checked button, or
        ''' Nothing if none is checked. Every control in that panel must be a RadioButton, because
        ''' DirectCast throws for any other type.
        ''' </summary>
        Friend Function GetCurrentSelectedRadioButton() As RadioButton

            For Each ctrl As Object In Me.pnlGoToPageButtons.Controls
                Dim rbtn As RadioButton = DirectCast(ctrl, RadioButton)
                If Not rbtn Is Nothing Then
                    If rbtn.Checked Then
                        Return rbtn
                    End If
                End If
            Next
            Return Nothing
        End Function

        ''' <summary>
        ''' CheckedChanged fires both for the button being unchecked and for the one being checked,
        ''' so one switch runs this handler for both buttons.
        ''' </summary>
        Private Sub rbtnChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbtnCloseWindow.CheckedChanged, _
            rbtnGoBack.CheckedChanged, _
            rbtnGoBack.CheckedChanged, _
            rbtnGoBackRefresh.CheckedChanged, _
            rbtnGoBackRefresh.CheckedChanged, _
            rbtnGoToURL.CheckedChanged, _
            rbtnSendEmail.CheckedChanged, _
            rbtnStay.CheckedChanged, _
            rbtnPopup.CheckedChanged, _
            rbtnNewWindow.CheckedChanged, _
            rbtnNewWindow.CheckedChanged

            Dim rbtn As RadioButton = DirectCast(sender, RadioButton)

            ' Popup and new window enable the control-to-update panel while checked. Any other
            ' button enables it when unchecked. For example, Stay to Popup: the Stay event gives
            ' Not False = True and the Popup event gives True. Popup to Stay: both events give
            ' False.
            If rbtn Is Me.rbtnPopup OrElse rbtn Is Me.rbtnNewWindow Then
                Me.pnlCtrlToUpdate.Enabled = rbtn.Checked
            Else
                Me.pnlCtrlToUpdate.Enabled = Not rbtn.Checked
            End If

            ' Routing is only recomputed when email, URL, new window or popup changes. Because the
            ' unchecking event counts too, moving from one of these buttons to a simple action
            ' also reroutes.
            If rbtn Is Me.rbtnSendEmail OrElse _
                rbtn Is Me.rbtnGoToURL OrElse _
                rbtn Is Me.rbtnNewWindow OrElse _
                rbtn Is Me.rbtnPopup Then
                Me.SetStepsOrder()
            End If
        End Sub

        ''' <summary>
        ''' Rebuilds the combo with "None" first, then the compositor named by the InsideControl
        ''' attribute, then the fields of the listed list-like types. Groups are kept unique by Name
        ''' through the dictionary keys.
        ''' </summary>
        Friend Sub PopulateCtrlToUpdateDropdown()

            Me.cmbCtrlToUpdate.Items.Clear()

            Dim panelnames As New Dictionary(Of String, Designer.Cdf.ComponentAttributeGroup)
            Dim cppName As String

            Dim cpp As Designer.Cdf.ComponentDefinition = ActionAfterCommandWizardDialog.Instance.CurrentBindingControl.ComponentDef
            Dim panels As Designer.Cdf.ComponentAttributeGroup() = cpp.GetPanels()
            Dim panel As Designer.Cdf.ComponentAttributeGroup
            cppName = ActionAfterCommandWizardDialog.Instance.CurrentBindingControl.GetAttribute("InsideControl")
            ' When InsideControl is empty, no compositor is looked up and only field values are
            ' listed.
            If cppName <> "" Then
                panel = cpp.GetCompositor(cppName, True)
                If Not panel Is Nothing Then
                    ' The dictionary is still empty here, so this Add cannot hit a duplicate key.
                    ' The later loop checks ContainsKey because Add throws on a repeated Name.
                    panelnames.Add(panel.Name, panel)
                End If
            End If

            panels = cpp.GetFieldValues(ActionAfterCommandWizardDialog.Instance.CurrentBindingControl.GetAttribute("InsideControl"), New String() {"DropDownList", "ListBox", "RadioButtonList", "QuickSelector"})
            For Each panel In panels
                If Not panelnames.ContainsKey(panel.Name) Then
                    panelnames.Add(panel.Name, panel)
                End If
            Next

            Dim currentPanelname As System.Collections.Generic.Dictionary(Of String, Designer.Cdf.ComponentAttributeGroup).Enumerator = panelnames.GetEnumerator()
            ' "None" is always at index 0, which the empty-passthrough case selects.
            Me.cmbCtrlToUpdate.Items.Add("None")
            While currentPanelname.MoveNext()
                Me.cmbCtrlToUpdate.Items.Add(currentPanelname.Current.Value)
            End While

            Dim currentselectedControlToUpdate As String
            currentselectedControlToUpdate = _
                ActionAfterCommandWizardDialog.Instance.CurrentBindingControl.GetPassthrough("ControlToUpdate")
            ' An empty ControlToUpdate passthrough selects "None". If the value is non-empty but
            ' matches no group, no item is selected, since Items.Clear reset the selection.
            If currentselectedControlToUpdate = "" Then
                Me.cmbCtrlToUpdate.SelectedIndex = 0
                Return
            End If

            For Each item As Object In Me.cmbCtrlToUpdate.Items
                ' The exact type check skips the "None" string, and it also skips any subclass of
                ' ComponentAttributeGroup.
                If item.GetType() Is GetType(Designer.Cdf.ComponentAttributeGroup) Then
                    Dim cag As Designer.Cdf.ComponentAttributeGroup = DirectCast(item, Designer.Cdf.ComponentAttributeGroup)
                    If cag.Name = currentselectedControlToUpdate Then
                        Me.cmbCtrlToUpdate.SelectedItem = item
                        Return
                    End If
                End If
            Next
        End Sub

    End Class

End Namespace
