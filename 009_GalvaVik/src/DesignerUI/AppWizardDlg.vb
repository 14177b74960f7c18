Imports GalvaVik.Designer
Imports GalvaVik.Designer.Cdf.Constants

Namespace DesignerUI
''' <summary>
''' Hosts an AppWizard filling the client area. The step to show is chosen when the form becomes
''' visible, and closing through the title bar goes through the wizard's cancel path.
''' </summary>
Friend Class AppWizardDlg
    Inherits System.Windows.Forms.Form

    Private m_finishProcessing As Boolean = False

    Friend Property InitialVisibleStep() As String
    ''' <summary>
    ''' Keeps the value here and pushes it to the wizard when one exists, so a value set before
    ''' AppWiz is built is still returned by Get.
    ''' </summary>
    Friend Property FinishProcessing() As Boolean
        Set(Value As Boolean)
            m_finishProcessing = Value
            If Not AppWiz Is Nothing Then
                AppWiz.FinishProcessing = Value
            End If
        End Set
        Get
            Return m_finishProcessing
        End Get
    End Property
    Friend Property CreateNewConnection() As Boolean
    Friend Property AppWiz() As AppWizard
    Private Property Sd() As StatusDialog

    Friend Sub New(ByVal mode As AppWizard.EditMode, ByVal sd As StatusDialog)
        ' An empty step name means the starting step is picked in the VisibleChanged handler.
        Me.New(mode, "", False, sd)
    End Sub

    Friend Sub New(ByVal mode As AppWizard.EditMode, ByVal initialVisibleStep As String, ByVal createNewConnection As Boolean, _
                   ByVal sd As StatusDialog)
        Me.InitializeComponent()

        Me.InitialVisibleStep = initialVisibleStep
        Me.CreateNewConnection = createNewConnection
        Me.Sd = sd
        Me.AppWiz = New AppWizard(mode, initialVisibleStep, createNewConnection)
        Me.AppWiz.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Controls.Add(AppWiz)
        ' When the wizard starts its finish processing, the dialog records the current step and
        ' closes.
        AddHandler Me.AppWiz.FinishProcessingStarted, AddressOf Me.ExitDialog

        ' change the default button to be the AppWiz.NextButton
        Me.AcceptButton = AppWiz.NextButton
        ' Esc triggers the wizard's own Cancel button rather than a plain dialog close.
        Me.CancelButton = AppWiz.CancelButton

        ' Without key preview, F1 would go to the focused child control and never reach the form's
        ' KeyDown handler.
        Me.KeyPreview = True

        AddHandler Main.MainForm.Instance.MainEntityChangeHandler.EntityChangeEvent, _
                        AddressOf Me.HandleEntityChange

        ' Registered under the type name, and Dispose removes it under the same key, so only one
        ' registration per dialog type is tracked.
        EntityChangeEventHandler.AddEntityChangeEventDelegate(Me.GetType.ToString, New EntityChangeEventHandler.EntityChangeEventDelegate(AddressOf HandleEntityChange))

        ' If user edits app on existing model and chooses 'Rebuild all pages' option,
        ' then WebControls.xml CDF file must be parsed first to discover all the pages. Then auth tables and main tables 
        ' will be selected in step 2 automatically.
        If (Me.AppWiz.Mode <> AppWizard.EditMode.NewApplication) AndAlso (AppInfoSettings.Current.GetAppType = Designer.SharedUtils.ApplicationProjectType.AutoencodingAppType) AndAlso _
            (Me.InitialVisibleStep = "Step1") Then
            ' Autoencoding applications in edit mode never start on Step1; they start on Step2. The wizard's
            ' AISettings are the current ones in edit mode, set only once the dialog is shown.
            Me.InitialVisibleStep = "Step2"
        End If
    End Sub

    ''' <summary>
    ''' Compares by reference against each known step. Returns an empty string when there is no
    ''' current step or it is none of Step0 to Step7.
    ''' </summary>
    Friend Function CurrentStepName() As String
        If IsNothing(AppWiz.CurrentStep) Then Return ""

        If AppWiz.CurrentStep Is AppWiz.GetStep("Step0") Then Return "Step0"
        If AppWiz.CurrentStep Is AppWiz.GetStep("Step1") Then Return "Step1"
        If AppWiz.CurrentStep Is AppWiz.GetStep("Step2") Then Return "Step2"
        If AppWiz.CurrentStep Is AppWiz.GetStep("Step3") Then Return "Step3"
        If AppWiz.CurrentStep Is AppWiz.GetStep("Step4") Then Return "Step4"
        If AppWiz.CurrentStep Is AppWiz.GetStep("Step5") Then Return "Step5"
        If AppWiz.CurrentStep Is AppWiz.GetStep("Step6") Then Return "Step6"
        If AppWiz.CurrentStep Is AppWiz.GetStep("Step7") Then Return "Step7"

        Return ""
    End Function

    ' exit this dialog by first resetting my mode to the current step
    Private Sub ExitDialog()
        ' Only in edit mode and only when no step is pending, so the next opening resumes at the
        ' step that was showing.
        If AppWiz.Mode = AppWizard.EditMode.EditAppliction AndAlso Me.InitialVisibleStep = "" Then
            Me.InitialVisibleStep = CurrentStepName()
            ' If user edits app on existing model and chooses 'Rebuild all pages' option,
            ' then WebControls.xml CDF file must be parsed first to discover all the pages. Then auth tables and main tables 
            ' will be selected in step 2 automatically.
            If (AppWiz.AISettings.GetAppType = Designer.SharedUtils.ApplicationProjectType.AutoencodingAppType) AndAlso _
                (Me.InitialVisibleStep = "Step1") Then
                Me.InitialVisibleStep = "Step2"
            End If
        End If
        Close()
    End Sub

    ''' <summary>
    ''' Win32 system command message and its close command, sent by the title bar close button and
    ''' Alt+F4.
    ''' </summary>
    Const WM_SYSCOMMAND = &H112
    Const SC_CLOSE = &HF060

    Protected Overrides Sub WndProc(ByRef m As Message)
        If m.Msg = WM_SYSCOMMAND Then
            Select Case m.WParam.ToInt32() And &HFFF0
                Case SC_CLOSE
                    ' AndAlso binds tighter than OrElse. This holds when editing, or when a new
                    ' application is being built in edit mode.
                    If AppWiz.Mode = AppWizard.EditMode.EditAppliction OrElse AppWiz.Mode = AppWizard.EditMode.NewApplication AndAlso AppWiz.BuildMode = AppWizard.EditMode.EditAppliction Then
                        Dim message As String
                        ' With linked tables present, cancel proceeds without asking.
                        If Not DoesApplicationHaveLinkedTables() Then
                            message = "Cancelling the Application Wizard at this time may leave your application in an inconsistent state and your application may not compile properly." + Microsoft.VisualBasic.vbNewLine + "Would you still like to exit?"
                            Dim result As DialogResult = MessageBox.Show(Me, message, "Cancel Application Wizard", MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation)
                            If (result = DialogResult.Yes) And AppWiz.Enabled Then
                                AppWiz.CancelClicked()
                            End If
                        Else
                            If AppWiz.Enabled Then
                                AppWiz.CancelClicked()
                            End If
                        End If
                    Else
                        If AppWiz.Enabled Then
                            AppWiz.CancelClicked()
                        End If
                    End If

                    ' Trial installs record a close of a new-application wizard.
                    If GalvaVik.Tools.LicenseManager.IsTrial(Nothing) Then
                        If AppWiz.Mode = AppWizard.EditMode.NewApplication Then
                            Designer.Logging.Tracking.SaveTrack("AppWizardDialog", Designer.Logging.TrackItem.UserAction.Close, "")
                        End If
                    End If
                    ' Returning without calling the base keeps the default close from running; the
                    ' dialog closes only if the wizard's cancel path closes it.
                    Return

                Case Else
            End Select
        End If

        MyBase.WndProc(m)
    End Sub

    Private Function DoesApplicationHaveLinkedTables() As Boolean
        Dim schemaMgr As Designer.SchemaManagement.SchemaManager = Designer.SchemaManagement.Common.SchemaMgr
        Dim availableDatabaseLinks As List(Of Designer.SchemaManagement.XmlTableDefinition) = schemaMgr.GetCurrentlyLinkedTableDefinitions(False)
        If availableDatabaseLinks.Count > 0 Then
            Return True
        End If
        Return False
    End Function

    Private Sub AppWizardDlg_Deactivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Deactivate
        Main.MainForm.Instance.DoNotReloadCodeEditor()
    End Sub

    Private Sub AppWizardDlg_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.VisibleChanged
        Try
            ' Hiding also raises this event; only the change to visible picks a step.
            If Not Me.Visible Then
                Exit Try
            End If

            ' No need to refresh the form if user is Editing the existing app.
            If AppWiz.Mode = AppWizard.EditMode.NewApplication Then
                Exit Try
            End If

            ' Check to see whether or not a complete, named connection can be found.  If one
            ' is not available then display step 1 - DB Connection.
            If Me.InitialVisibleStep = "" Then
                ' If the base stylesheet is missing, Step0 is skipped and the wizard starts at
                ' Step1.
                Dim path As String = SharedUtils.GetApplicationPath("Styles", "BaseStyles.css", "")
                If Not System.IO.File.Exists(path) Then
                    ' ASPX files are being used, so Step0 won't be visible
                    Me.InitialVisibleStep = "Step1"
                Else
                    ' Verify if the connections exist..
                    Dim oAppConnectionList As GalvaVik.Designer.DatabaseConnectionList = WizardUtils.GetAppConnectionList()

                    ' Initialize variables to be evaluated in the following foreach statement.
                    Dim IsConnectionCompleteAndValid As Boolean = True
                    ' Cleared on every pass, so this stays True only when the connection list is
                    ' empty; an empty list leads to Step2.
                    Dim DoesDefaultOdbcConnectionExist As Boolean = True

                    For Each oDBConnection As BaseClasses.Configuration.DatabaseConnection In oAppConnectionList.GetArrayList
                        ' Reset this value to assume that the Default connection does not exist.
                        DoesDefaultOdbcConnectionExist = False

                        ' A single connection that fails to connect or lacks permissions sends the
                        ' user to Step2.
                        If (Not ((GalvaVik.Designer.SchemaLookup.VerifyConnection(oDBConnection, Nothing, True, False))) OrElse _
                            (Not GalvaVik.Designer.SchemaLookup.VerifyUserPermission(oDBConnection, Nothing))) Then
                            ' Could not successfully connect or the connection string exists but is not correct.
                            IsConnectionCompleteAndValid = False
                        End If
                    Next

                    ' If the Default ODBC connection does not exist or is invalid then user should 
                    ' be taken to the first page of the AppWizard (which allows users to create a new database connection)
                    If DoesDefaultOdbcConnectionExist OrElse (Not IsConnectionCompleteAndValid) Then
                        Me.InitialVisibleStep = "Step2"
                    Else
                        ' Reached only with at least one connection, all of them valid.
                        Me.InitialVisibleStep = "Step3"
                    End If
                End If
            End If

            ' If user edits app on existing model and chooses 'Rebuild all pages' option,
            ' then WebControls.xml CDF file must be parsed first to discover all the pages. Then auth tables and main tables 
            ' will be selected in step 2 automatically.
            If (AppWiz.Mode <> AppWizard.EditMode.NewApplication) AndAlso (AppWiz.AISettings.GetAppType = Designer.SharedUtils.ApplicationProjectType.AutoencodingAppType) AndAlso _
                (Me.InitialVisibleStep = "Step1") Then
                Me.InitialVisibleStep = "Step2"
            End If
            ' Rechecked here because the step may have been chosen above after the constructor's
            ' check.
            AppWiz.ViewStep(Me.InitialVisibleStep, Me.CreateNewConnection)

            ' NOTE: Resetting visibility forces us back to the default step and we don't want that when
            ' the [Back] button is clicked.  We also want to reset this variable in case the form VisibleChanged 
            ' event is fired again.
            Me.InitialVisibleStep = ""
            ' Cleared so a later VisibleChanged, such as after Back, does not force the wizard
            ' back to this step.
            Me.CreateNewConnection = False
        Catch ex As System.Exception
            ' no need to rethrow
            CommonUtils.LogEvent("Error while selecting the Application Wizard step", "Step: " & Me.InitialVisibleStep, "AppWizardDlg.AppWizardDlg_VisibleChanged", ex, EventLogEntryType.Error)
            Me.InitialVisibleStep = ""
            Me.CreateNewConnection = False
        Finally
            ' Runs on every path, including hidden, new-application and failed ones, so the
            ' progress dialog never stays open.
            If Sd Is Nothing = False Then
                Sd.Close()
            End If
        End Try
    End Sub

    Friend Function GetAlreadyUsedPageNames() As SortedList
        Return AppWiz.PredefinedMgr.AlreadyUsedPageNames
    End Function

    Friend Function GetMenuBuilder(ByVal deviceSize As DeviceSizeEnum) As PredefinedMenuBuilder
        Return AppWiz.PredefinedMgr.MenuBuilder(deviceSize)
    End Function

    Friend Sub HandleEntityChange(ByVal sender As Object, ByVal e As EntityChangeEventArgs, ByRef done As Threading.AutoResetEvent)
        Me.HandleEntityChange(sender, e)
        ' HandleEntityChange catches every exception, so the waiting thread is always released.
        done.Set()
    End Sub

    Protected Sub HandleEntityChange(ByVal sender As Object, ByVal e As EntityChangeEventArgs)
        Try
            ' Only a changed menu triggers a refresh; every other entity type and action is
            ' ignored.
            Select Case e.Type
                Case EntityChangeEventArgs.EntityType.Menu
                    Select Case e.Action
                        Case EntityChangeEventArgs.EntityAction.Changed
                            AppWiz.PredefinedMgr.RefreshMenuBuilder()
                        Case Else
                    End Select
                Case Else
            End Select
        Catch ex As Exception
            ' Failures are logged and not rethrown, so one bad refresh does not stop the event
            ' source.
            Dim message As String = "type:" & e.Type & " Action: " & e.Action & " Name:" & e.Name
            CommonUtils.LogEvent("Error while handling refresh event", message, "EntityChangeEventHandler.RaiseEntityChangeEvent", ex, EventLogEntryType.Error)
        End Try
    End Sub

    Private Sub Dialog_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        ' Plain F1 only; any modifier key suppresses help.
        If e.KeyData = Keys.F1 AndAlso e.Shift = False AndAlso e.Control = False AndAlso e.Alt = False Then
            AppWiz.InvokeHelp()
        End If
    End Sub

    Private Sub AppWizardDlg_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        ' Also set in Load; both flags are cleared together when the form closes.
        Main.MainForm.DialogIsOpen = True
        Main.MainForm.AppwizardDialogIsOpen = True

        ' Do first time init based on new app or edit app

        If AppWiz.CreatingNewApp Then
            ' We will not load the file right now (if it exists), the file will be loaded
            ' near the beginning of the FinishProcessing method of Step8
            AppWiz.AISettings = appInfoSettings.CreateApplicationSettings()
        Else
            ' Load existing file into the app info settings object
            AppWiz.AISettings = appInfoSettings.Current
            ' Now do something about the menus
            ' Set the properties in the colpageLocation collection clear since
            ' we want to use it to refresh the combo box
            AppWiz.Step6.cmbCreatePagesIn.Items.Clear()
            ' The combo box is emptied first so repopulating starts from an empty list.
            AppWiz.Step6.PopulatePageLocationList()
            AppWiz.RefreshObjects()
        End If
    End Sub

    Private Sub AppWizardDlg_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        ' The position and the shared table-selection state are reset on every close, so the next
        ' opening starts fresh.
        sizeLoc.SetValues(Me)
        AppWiz.ClearVisibleOnce()

        ' Let's clear out the saved pages list here for everytime the AppWizard opens up and closes
        DatabaseTableSelectionAW._savedPages = Nothing

        ' Let's clear out the userDatabaseTableSelection values here for everytime the AppWizard opens up and closes.
        AppWiz.Step3.userDatabaseTableSelection.TablePageSelections.Clear()

        ' Clear data dependency tables cache
        AppWiz.Step3.clearKeysList()
        AppWiz.Step4.clearKeysList()

        ' Read back in Load, so the next opening restores this client size.
        DesignerSettings.Current.AppWizardHeight = Me.ClientSize.Height
        DesignerSettings.Current.AppWizardWidth = Me.ClientSize.Width

        Main.MainForm.AppwizardDialogIsOpen = False
        Main.MainForm.DialogIsOpen = False
    End Sub

    ''' <summary>
    ''' Shared by all instances, so the stored location outlives a single dialog.
    ''' </summary>
    Private Shared sizeLoc As New SizeLocationUtils

    Private Sub AppWizardDlg_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Main.MainForm.DialogIsOpen = True
        Main.MainForm.AppwizardDialogIsOpen = True
        ' Saved size is applied before InitializeForm positions the form.
        Me.ClientSize = New System.Drawing.Size(DesignerSettings.Current.AppWizardWidth, DesignerSettings.Current.AppWizardHeight)
        sizeLoc.InitializeForm(Me)
        LicenseFeatures.SetFeatures(True)
    End Sub
End Class
End Namespace
