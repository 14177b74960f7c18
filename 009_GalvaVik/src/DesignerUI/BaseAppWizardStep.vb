Namespace DesignerUI


    ''' <summary>
    ''' Base class for the steps of the application wizard. The constructor subscribes each step to
    ''' entity change notifications and Dispose removes them. Derived steps customise behaviour by
    ''' overriding ShouldEntityChangeForceReinitalize, SuccessfulProcessingCleanup,
    ''' SaveCurrentChanges and HandleProcessingDone.
    ''' </summary>
    Friend Class BaseAppWizardStep
        Inherits TSWizards.BaseStep

        Friend Event ProcessingSuccessFull(ByVal currentlyProcessedStep As BaseAppWizardStep, ByVal nextStepName As String)
        Friend Event ProcessingFailed(ByVal stepFailed As BaseAppWizardStep)

        Private _ProcessingDone As ProcessingDoneDelegate

        '\============================================================================
        ' Description:	Boolean property that determines if the wizard step
        '				is opened in the EditMode.
        ' Any property or method which is not used as base common to all property
        ' MUST not be declared in this base class but needs to be declared in the 
        ' derived class.
        '\============================================================================
        Friend Property IsEditMode() As Boolean

        '\============================================================================
        ' Description:	This proptery sets to true after the control is visible for
        '				the first time.
        '\============================================================================
        Protected Friend Property IsVisibleOnce() As Boolean

        '\============================================================================
        ' Description:      This proptery if set "true", will reinitialize the controls 
        '                   which are rendered only once.
        '\============================================================================
        Protected Friend Property ForceInitialize() As Boolean

        '\============================================================================
        ' Description:  This proptery if set "true", will force change in Links tab dropdown 
        '               to change while updating the template.
        '\============================================================================
        Protected Friend Property ForceChange() As Boolean

        '\============================================================================
        ' Description:  This proptery will force change in Application Page controls 
        '               while changing theme of the application.
        '\============================================================================
        Protected Friend Property AppChangeTheme() As Boolean

        '\============================================================================
        ' Description:	This proptery is set to true when the control needs to 
        '               validate after the control is visible again.
        '\============================================================================
        Protected Friend Property ShouldValidate() As Boolean

        '\============================================================================
        ' Description:	This property will return if the step is validated before 
        '				wizard moves to the next step.
        '\============================================================================
        Protected Friend Property IsValidated() As Boolean

        '\============================================================================
        ' Description:	This property will return if the step is current step on which
        '               finish is clicked.
        '\============================================================================
        Protected Friend Property IsFinishProcess() As Boolean

        '\============================================================================
        ' Description:   To store old database server instance name.
        '\============================================================================
        Protected Friend Property OldDatabaseServerName() As String

        Friend ReadOnly Property ProcessingDone() As ProcessingDoneDelegate
            Get
                Return _ProcessingDone
            End Get
        End Property

        '\============================================================================
        ' Description:	This is the delegate in the step class that is used to 
        '				callback when the thread completes execution. 
        '\============================================================================
        Public Delegate Sub ProcessingDoneDelegate(ByVal success As Boolean, ByVal errors As ArrayList)

        Friend Sub New()
            IsEditMode = False
            IsVisibleOnce = False
            ForceInitialize = False
            ForceChange = False
            AppChangeTheme = False
            ShouldValidate = True
            IsValidated = False
            IsFinishProcess = False
            ' Built once, so ProcessingDone hands out the same delegate instance on every call.
            _ProcessingDone = New ProcessingDoneDelegate(AddressOf HandleProcessingDone)

            'Set up entity change notifications. Every Wizard Step 
            'will handle and raise entity changes.
            Dim mainForm As Main.MainForm = Main.MainForm.Instance
            ' Without a main form no subscription is made, and the step never sees entity changes.
            If mainForm Is Nothing Then
                Return
            End If

            AddHandler mainForm.MainEntityChangeHandler.EntityChangeEvent, _
                New EntityChangeEventHandler.EntityChangeEventEventHandler(AddressOf HandleEntityChange)
            ' The delegate is registered under the full type name of the derived step. Dispose
            ' removes it by the same key, so both calls must build the key the same way.
            EntityChangeEventHandler.AddEntityChangeEventDelegate(Me.[GetType]().ToString(), _
                New EntityChangeEventHandler.EntityChangeEventDelegate(AddressOf HandleEntityChange))
        End Sub


        Protected Overrides Sub OnNext()
            If IsEditMode Then
                Dim appFolder As String = GalvaVik.Designer.SharedUtils.GetApplicationDirectory()
                ' OrElse stops before Trim when appFolder is Nothing. The folder is only checked
                ' in edit mode.
                If appFolder Is Nothing OrElse appFolder.Trim = "" OrElse Not System.IO.Directory.Exists(appFolder) Then
                    'App folder does not exist
                    Designer.WizardUtils.ShowError(Me.Wizard.Parent, "Application Wizard", _
                        "The application directory " & appFolder & " does not exist.")
                    Dim wiz As AppWizard = Me.Wizard
                    ' A missing folder sends the user to Step5, and the base OnNext is not run.
                    wiz.JumpToStep(wiz.Step5)
                    Return
                End If
            End If

            'If wizard steps change the cursor, we need to take care of it here
            If Not Cursor.Equals(Cursors.WaitCursor) Then
                ' Reached only when the step's cursor is not the wait cursor, so a Next click
                ' during processing does nothing.
                Designer.Logging.TracingUtils.LogTracingMessage("Application Wizard:" & Me.Name & ": Next Clicked", False, 1)

                Dim wiz As AppWizard = Me.Wizard
                ' The wizard is disabled while the base OnNext runs, which blocks further clicks
                ' until it returns.
                wiz.Enabled = False

                'Turn it off. The code running on Next should decide if this is 
                'to be true or false
                wiz.StepToJumpTo = Nothing
                ' Both jump fields are cleared before each Next. A jump requested earlier cannot
                ' carry over into HandleProcessingDone.
                wiz.NextStepIsJump = False

                MyBase.OnNext()

                wiz.Enabled = True
            End If
        End Sub

        Public Overrides Sub OnShowStep(ByVal e As TSWizards.ShowStepEventArgs)
            MyBase.OnShowStep(e)

            Dim wiz As AppWizard = Me.Wizard

            If (wiz IsNot Nothing AndAlso wiz.appWizOpt IsNot Nothing) Then
                ' Steps are matched by control Name, so renaming either step changes whether
                ' appWizOpt is enabled.
                If (Me.Name <> "ApplicationIntroStep" AndAlso Me.Name <> "PageStyleStep") Then
                    wiz.appWizOpt.Enabled = True
                Else
                    wiz.appWizOpt.Enabled = False
                End If
            End If
            wiz.lmsg.Visible = False
            wiz.lblSupportLink.Visible = True

            ' Re-enables the wizard in case the previous step's Next processing left it disabled.
            wiz.Enabled = True
            Designer.Logging.TracingUtils.LogTracingMessage("Application Wizard:" & Me.Name, False, 1)
        End Sub

        '\============================================================================
        ' Description:	This function is called just before the successfull callback
        '				happens for every step. This function will implement the 
        '				Cleanup instructions that are specific to every step.
        '\============================================================================
        Protected Overridable Sub SuccessfulProcessingCleanup()

        End Sub

        '\============================================================================
        ' Description:	This is used to persist changes made in UI. This is specific
        '		        to UI. To persist changes we call this method.
        '\============================================================================
        Friend Overridable Sub SaveCurrentChanges()

        End Sub

        '\============================================================================
        ' Description:	This function will be called when the processing in the background thread
        '				is complete. It will also show any errors that might have 
        '				been returned by the background thread.
        '\============================================================================
        Protected Friend Overridable Sub HandleProcessingDone(ByVal success As Boolean, ByVal errors As ArrayList)
            ' This sets control properties, so it has to run on the UI thread.
            Dim mainFrm As Main.MainForm = Main.MainForm.Instance
            mainFrm.objMainStatusBar.Text = ""

            'Processing is over now. So reset the static variable on BuildMenuHandler to null
            BuildMenuHandler.CancelableThread = Nothing

            Dim wiz As AppWizard = Wizard
            wiz.Cursor = Cursors.Default

            ' Status messages stop reaching the status bar once processing ends, whether it
            ' succeeded or failed.
            RemoveHandler Designer.StatusMessage.Instance.StatusMessageEvent, AddressOf StatusMessageHandler

            If success Then
                ' Step-specific cleanup runs before the wizard is re-enabled and before any jump
                ' or event.
                SuccessfulProcessingCleanup()
                'The call to Validation while interacting with the UI control, it disrupts
                'UI thread. This is happening for the thread based validation to get it off 
                'the UI thread. This is also adding race condition and leading the wiard 
                'to a state where NEXT, PREV button are disabled
                ShouldValidate = False

                wiz.Enabled = True
                ' While the wizard is finishing, success causes no navigation and no event.
                ' Otherwise a finish step raises ProcessingSuccessFull with NextStep, and any
                ' other step jumps only when its Next handling set NextStepIsJump.
                If Not wiz.FinishProcessing Then
                    If Not IsFinishProcess Then
                        If wiz.NextStepIsJump Then
                            wiz.JumpToStep(wiz.StepToJumpTo)
                        ElseIf (wiz.BuildMode = AppWizard.EditMode.EditAppliction) Then
                        End If
                    Else
                        RaiseEvent ProcessingSuccessFull(Me, NextStep)
                    End If
                End If

                Designer.Logging.TracingUtils.LogTracingMessage("Application Wizard:" & Me.Name & ": Processing Thread Successfull.", False, 1)
            Else
                'Inform user that thread failed and shift wizard back to this step
                wiz.Enabled = True
                ' On failure the wizard returns to this step. Errors are shown only when the list
                ' is non-empty, and ProcessingFailed is raised after both.
                wiz.JumpToStep(Me)
                If (errors IsNot Nothing AndAlso errors.Count > 0) Then
                    Designer.WizardUtils.ShowErrors(Wizard.Parent, "Application Wizard", errors)
                End If
                RaiseEvent ProcessingFailed(Me)
                Designer.Logging.TracingUtils.LogTracingMessage("Application Wizard:" & Me.Name & ": Processing Thread Failed.", False, 1)
            End If
        End Sub

        Protected Sub StatusMessageHandler(ByVal sender As Object, ByVal e As Designer.StatusMessageEventArgs)
            Dim mainFrm As Main.MainForm = Main.MainForm.Instance
            mainFrm.objMainStatusBar.Text = e.Message
        End Sub

        '\============================================================================
        ' Description:  Handles an entity change and signals the wait handle 
        '               when done.
        '\============================================================================
        Friend Sub HandleEntityChange(ByVal sender As Object, _
                                        ByVal e As EntityChangeEventArgs, _
                                        ByRef done As System.Threading.AutoResetEvent)
            ' done must be set on every path. Otherwise the WaitOne in RaiseEntityChangeEvent
            ' never returns.
            HandleEntityChange(sender, e)
            done.Set()
        End Sub

        '\============================================================================
        ' Description:  Catches entity changes and forces reinitialization 
        '               of the controls when required.
        '\============================================================================
        Protected Sub HandleEntityChange(ByVal sender As Object, ByVal e As EntityChangeEventArgs)
            Try
                ' This handler only ever sets the flag. An entity change never clears it.
                If (ShouldEntityChangeForceReinitalize(sender, e)) Then
                    ForceInitialize = True
                End If
            Catch ex As Exception
                ' The exception is logged and swallowed here, so the code that raised the change
                ' never sees it.
                Dim str As String

                str = "type:" & e.Type & _
                        " Action: " & e.Action & _
                        " Name:" & e.Name

                Designer.CommonUtils.LogEvent("Error while handling refresh event", str, "EntityChangeEventHandler.RaiseEntityChangeEvent", ex, EventLogEntryType.Error)
            End Try
        End Sub

        '\============================================================================
        ' Description:  The functions gets called which a reference to the sender,
        '               event args and on basis on the sender, arg returns a bool value
        '               If it returns True - force reinitialization of controls
        '\============================================================================
        Protected Overridable Function ShouldEntityChangeForceReinitalize(ByVal sender As Object, ByVal e As EntityChangeEventArgs) As Boolean
            ' An unassigned Boolean is False, so the base class never forces reinitialization.
            ' Steps that need it must override this.
            Dim tempCase As Boolean


            Return tempCase
        End Function

        '\============================================================================
        ' Description:  The functions raises entity change event 
        '\============================================================================
        Protected Sub RaiseEntityChangeEvent(ByVal type As EntityChangeEventArgs.EntityType, _
                                ByVal action As EntityChangeEventArgs.EntityAction, _
                                ByVal name As String, Optional ByVal defer As Boolean = False)
            ' Changes are only broadcast after the step has been shown once, so setup done before
            ' the first display notifies nobody.
            If IsVisibleOnce Then
                Dim e As New EntityChangeEventArgs(type, action, name, defer)
                Dim mainFrm As Main.MainForm = Main.MainForm.Instance
                If mainFrm IsNot Nothing Then
                    ' WaitOne has no timeout, so this call blocks until some handler calls Set on
                    ' done.
                    Using done As New Threading.AutoResetEvent(False)
                        EntityChangeEventHandler.ExecuteEntityChangeEventDelegate(Me, e, done)
                        done.WaitOne()
                    End Using
                End If
            End If
        End Sub

        ''' <summary>
        ''' Removes the same handler and the same type-name key that the constructor added.
        ''' </summary>
        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            If disposing Then
                Dim mainForm As Main.MainForm = Main.MainForm.Instance
                If mainForm IsNot Nothing AndAlso _
                    mainForm.MainEntityChangeHandler IsNot Nothing Then
                    RemoveHandler mainForm.MainEntityChangeHandler.EntityChangeEvent, _
                        AddressOf HandleEntityChange
                    EntityChangeEventHandler.RemoveEntityChangeEventDelegate(Me.[GetType]().ToString())
                End If
            End If
            MyBase.Dispose(disposing)
        End Sub
    End Class
End Namespace
