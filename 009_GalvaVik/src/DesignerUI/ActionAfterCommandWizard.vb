' Defines the action-after-command wizard's five steps, links their Back and Next routes,
' preselects the edited action and, on Finish, writes the choice into the button's passthroughs
' through the dialog's binding control. Steps find each other through the Friend step fields
' filled by OnLoadSteps and through the dialog's shared Instance, so the wizard works only inside
' ActionAfterCommandWizardDialog. The type step's radio buttons pick the branch: SaveEmailAction
' for an e-mail, SaveRedirectAction for every other type.
Imports System.ComponentModel
Imports System.Web
Imports GalvaVik.Designer.Cdf

Namespace DesignerUI

    ''' <summary>
    ''' The steps of the action-after-command wizard: the action type, then either the URL or the
    ''' e-mail addresses and content, then the summary. Finish writes the action into the button's
    ''' passthroughs: RedirectURL, RedirectArgument, RedirectStyle and ControlToUpdate for the page
    ''' actions, the SendEmailN group for an e-mail.
    ''' </summary>
    Friend Class ActionAfterCommandWizard
        Inherits TSWizards.BaseWizard

        ''' <summary>
        ''' AddStep registers the steps under these names, and PreviousStep and NextStep refer to
        ''' them, so a renamed constant must match in both places.
        ''' </summary>
        Friend Const TypeSelectionStepName As String = "ActionAfterCommandTypeSelectionStep"
        Friend Const SpesificURLSetupStepName As String = "ActionAfterComandSpesificURLSetupStep"
        Friend Const EmailAddressesSetupStepName As String = "ActionAfterComandEmailAddressesSetupStep"
        Friend Const EmailContentSetupStepName As String = "ActionAfterComandEmailContentSetupStep"
        Friend Const FinishStepName As String = "ActionAfterComandFinishStep"

        ''' <summary>
        ''' These are filled once the steps load, and the steps reach one another through them via
        ''' CurrentWizard.
        ''' </summary>
        Friend _actionTypeSelectionStep As ActionAfterCommandTypeSelectionStep
        Friend _spesificURLSetupStep As ActionAfterComandSpesificURLSetupStep
        Friend _emailAddressesSetupStep As ActionAfterComandEmailAddressesSetupStep
        Friend _emailContentSetupStep As ActionAfterComandEmailContentSetupStep
        Friend _finishStep As ActionAfterComandFinishStep

        Friend Sub New()
            MyBase.New()
            FirstStepName = TypeSelectionStepName
            ' The steps are created when the base wizard raises LoadSteps, not in this
            ' constructor.
            AddHandler LoadSteps, AddressOf OnLoadSteps
        End Sub

        Private Sub OnLoadSteps(ByVal sender As Object, ByVal e As EventArgs)
            Dim typeStep As New ActionAfterCommandTypeSelectionStep()
            Dim urlStep As New ActionAfterComandSpesificURLSetupStep()
            Dim addressesStep As New ActionAfterComandEmailAddressesSetupStep()
            Dim contentStep As New ActionAfterComandEmailContentSetupStep()
            Dim finishStep As New ActionAfterComandFinishStep()
            AddStep(TypeSelectionStepName, typeStep, Nothing, Nothing, "Action", True)
            AddStep(SpesificURLSetupStepName, urlStep, Nothing, Nothing, "URL", False)
            AddStep(EmailAddressesSetupStepName, addressesStep, Nothing, Nothing, "E-mail Addresses", False)
            AddStep(EmailContentSetupStepName, contentStep, Nothing, Nothing, "E-mail Content", False)
            AddStep(FinishStepName, finishStep, Nothing, Nothing, "Finish", False)
            ' The type step gets no NextStep here. The URL branch goes straight to Finish, the
            ' e-mail branch goes through addresses and then content, and the finish step's back
            ' link is left to SetPreviousStepOfFinishStep.
            urlStep.PreviousStep = TypeSelectionStepName
            urlStep.NextStep = FinishStepName
            addressesStep.PreviousStep = TypeSelectionStepName
            addressesStep.NextStep = EmailContentSetupStepName
            contentStep.PreviousStep = EmailAddressesSetupStepName
            contentStep.NextStep = FinishStepName
            finishStep.IsFinish = True
            _spesificURLSetupStep = urlStep
            _emailAddressesSetupStep = addressesStep
            _emailContentSetupStep = contentStep
            _finishStep = finishStep
            _actionTypeSelectionStep = typeStep

            ' The control-to-update list is filled before the edited action is selected.
            typeStep.PopulateCtrlToUpdateDropdown()
            SelectEditedAction(typeStep)
        End Sub

        ''' <summary>
        ''' In edit mode the type step starts at the action being edited.
        ''' </summary>
        Private Sub SelectEditedAction(ByVal typeStep As ActionAfterCommandTypeSelectionStep)
            Dim dlg As ActionAfterCommandWizardDialog = ActionAfterCommandWizardDialog.Instance
            If dlg.WizardMode <> ActionAfterCommandWizardDialog.MODE_EDIT OrElse dlg.SelectedActionAfterCommand Is Nothing Then Return
            Dim value As String = dlg.SelectedActionAfterCommand.Value
            ' E-mail actions are tested first by prefix, because their values carry a group
            ' number, such as SendEmail2, that no Case below matches.
            If value.StartsWith("SendEmail", StringComparison.InvariantCultureIgnoreCase) Then
                typeStep.rbtnSendEmail.Checked = True
                Return
            End If
            Select Case value
                Case ButtonPropertiesPanel.AFC_STAY
                    typeStep.rbtnStay.Checked = True
                Case ButtonPropertiesPanel.AFC_GOBACK
                    typeStep.rbtnGoBack.Checked = True
                Case ButtonPropertiesPanel.AFC_GOBACKREFRESH
                    typeStep.rbtnGoBackRefresh.Checked = True
                Case ButtonPropertiesPanel.PASSTHROUGH_CLOSE
                    typeStep.rbtnCloseWindow.Checked = True
                Case ButtonPropertiesPanel.AFC_GOTO
                    ' A go-to action is split by its stored RedirectStyle: Popup, NewWindow, or
                    ' anything else, including no style at all, which means a plain URL.
                    Select Case dlg.CurrentBindingControl.GetPassthrough(dlg.GetPropertyName("RedirectStyle"))
                        Case "Popup"
                            typeStep.rbtnPopup.Checked = True
                        Case "NewWindow"
                            typeStep.rbtnNewWindow.Checked = True
                        Case Else
                            typeStep.rbtnGoToURL.Checked = True
                    End Select
            End Select
        End Sub

        ''' <summary>
        ''' The e-mail group being edited, or the first free SendEmailN when adding.
        ''' </summary>
        Friend Function EmailTagPrefix() As String
            Dim dlg As ActionAfterCommandWizardDialog = ActionAfterCommandWizardDialog.Instance
            ' In edit mode the selected e-mail item's value is itself the prefix, for example
            ' SendEmail2, so the edit overwrites that group.
            If dlg.WizardMode = ActionAfterCommandWizardDialog.MODE_EDIT AndAlso dlg.SelectedActionAfterCommand IsNot Nothing AndAlso _
                    dlg.SelectedActionAfterCommand.Value.StartsWith("SendEmail", StringComparison.InvariantCultureIgnoreCase) Then
                Return dlg.SelectedActionAfterCommand.Value
            End If
            Dim index As Integer = 1
            ' Otherwise the first number with an empty From passthrough is taken. With
            ' SendEmail1From and SendEmail2From set, the result is SendEmail3. A missing
            ' passthrough also ends the loop, since VB compares Nothing as equal to an empty
            ' string. From marks a group as used because the address step never lets an e-mail be
            ' saved without it.
            While dlg.CurrentBindingControl.GetPassthrough("SendEmail" & index.ToString() & "From") <> ""
                index += 1
            End While
            Return "SendEmail" & index.ToString()
        End Function

        ''' <summary>
        ''' The current step is validated first; a failure keeps the dialog open on it.
        ''' </summary>
        Protected Overrides Sub OnFinishClicked(ByVal e As EventArgs)
            Dim form As Form = FindForm()
            Dim args As New CancelEventArgs()
            ' The current step is checked here because Finish can be pressed on a step whose Next
            ' was never clicked; the URL step, for one, enables Finish as soon as it is shown.
            If CurrentStep IsNot Nothing Then CurrentStep.OnValidateStep(args)
            If args.Cancel Then
                If form IsNot Nothing Then form.DialogResult = DialogResult.None
                Return
            End If
            ' The e-mail radio picks the e-mail save; every other type, Stay included, goes
            ' through the redirect save.
            If _actionTypeSelectionStep.rbtnSendEmail.Checked Then
                SaveEmailAction()
            Else
                SaveRedirectAction()
            End If
            If form IsNot Nothing Then
                form.DialogResult = DialogResult.OK
                form.Close()
            End If
        End Sub

        Private Sub SaveRedirectAction()
            Dim dlg As ActionAfterCommandWizardDialog = ActionAfterCommandWizardDialog.Instance
            Dim binder As TagBinderBase = dlg.CurrentBindingControl
            Dim typeStep As ActionAfterCommandTypeSelectionStep = _actionTypeSelectionStep
            ' For a button of type "Button", these names carry the button prefix.
            Dim urlName As String = dlg.GetPropertyName(ButtonPropertiesPanel.PASSTHROUGH_REDIRECT_URL)
            Dim argsName As String = dlg.GetPropertyName(ButtonPropertiesPanel.PASSTHROUGH_REDIRECT_ARGS)
            Dim styleName As String = dlg.GetPropertyName("RedirectStyle")
            Dim url As String = _spesificURLSetupStep.txtURL.Text.Trim()

            ' Arguments and style are cleared first, so switching from a pop-up to Go Back, for
            ' example, leaves no stale RedirectStyle; only the branches that need them write them
            ' again.
            binder.RemovePassthrough(argsName)
            binder.RemovePassthrough(styleName)
            If typeStep.rbtnStay.Checked Then
                ' Stay is stored as the absence of a redirect URL.
                binder.RemovePassthrough(urlName)
            ElseIf typeStep.rbtnGoBack.Checked Then
                binder.SetPassthrough(urlName, ButtonPropertiesPanel.PASSTHROUGH_BACK, True)
            ElseIf typeStep.rbtnGoBackRefresh.Checked Then
                ' Go back and refresh is stored as Go Back plus the update-back argument.
                binder.SetPassthrough(urlName, ButtonPropertiesPanel.PASSTHROUGH_BACK, True)
                binder.SetPassthrough(argsName, ButtonPropertiesPanel.GOTOACTION_UPDATEBACK_ARG, True)
            ElseIf typeStep.rbtnCloseWindow.Checked Then
                binder.SetPassthrough(urlName, ButtonPropertiesPanel.PASSTHROUGH_CLOSE, True)
            ElseIf typeStep.rbtnPopup.Checked Then
                binder.SetPassthrough(urlName, url, True)
                binder.SetPassthrough(styleName, "Popup", True)
            ElseIf typeStep.rbtnNewWindow.Checked Then
                binder.SetPassthrough(urlName, url, True)
                binder.SetPassthrough(styleName, "NewWindow", True)
            ElseIf typeStep.rbtnGoToURL.Checked Then
                binder.SetPassthrough(urlName, url, True)
            End If

            ' Only a pop-up or new window updates a control of this page when it closes.
            Dim controlToUpdate As ComponentAttributeGroup = TryCast(typeStep.cmbCtrlToUpdate.SelectedItem, ComponentAttributeGroup)
            ' An empty selection removes ControlToUpdate even for a pop-up, and this key never
            ' gets the button prefix.
            If (typeStep.rbtnPopup.Checked OrElse typeStep.rbtnNewWindow.Checked) AndAlso controlToUpdate IsNot Nothing Then
                binder.SetPassthrough("ControlToUpdate", controlToUpdate.Name, True)
            Else
                binder.RemovePassthrough("ControlToUpdate")
            End If
        End Sub

        ''' <summary>
        ''' The values are stored URL-encoded, as the buttons panel decodes them for its list.
        ''' </summary>
        Private Sub SaveEmailAction()
            Dim binder As TagBinderBase = ActionAfterCommandWizardDialog.Instance.CurrentBindingControl
            ' This is the same prefix the steps loaded from, so an edit rewrites its own group and
            ' an add fills a new one.
            Dim prefix As String = EmailTagPrefix()
            SetEmailValue(binder, prefix & "From", _emailAddressesSetupStep.txtFrom.Text)
            SetEmailValue(binder, prefix & "To", _emailAddressesSetupStep.txtTo.Text)
            SetEmailValue(binder, prefix & "CC", _emailAddressesSetupStep.txtCC.Text)
            SetEmailValue(binder, prefix & "BCC", _emailAddressesSetupStep.txtBCC.Text)
            SetEmailValue(binder, prefix & "Subject", _emailContentSetupStep.txtSubject.Text)
            SetEmailValue(binder, prefix & "ContentURL", _emailContentSetupStep.txtContentURL.Text)
            ' EmbedImages is always written as the plain text True or False, so the content step
            ' reads it back without decoding.
            binder.SetPassthrough(prefix & "EmbedImages", _emailContentSetupStep.cbxEmbedImages.Checked.ToString(), False)
        End Sub

        Private Shared Sub SetEmailValue(ByVal binder As TagBinderBase, ByVal name As String, ByVal value As String)
            ' An empty or whitespace-only value removes the key, so clearing CC on an edit drops
            ' it. Other values are trimmed and URL-encoded; for example, Order shipped becomes
            ' Order+shipped.
            If value.Trim() = "" Then
                binder.RemovePassthrough(name)
            Else
                binder.SetPassthrough(name, HttpUtility.UrlEncode(value.Trim()), False)
            End If
        End Sub

    End Class

End Namespace
