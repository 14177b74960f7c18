Imports System.ComponentModel

Imports System.Windows.Forms

Imports GalvaVik.Designer

Namespace DesignerUI
	''' <summary>
	''' Wizard Step Class for Mini-Wizard to set Database connection
    ''' Page Builder Best Practices Coding Manual (PBBPCM) Reference: 2.1.1.8
	''' </summary>
	Partial Friend Class PageBuilderDatabaseServerStep

		Private _connectedServerselectIndexChanged As Boolean = False
		Private _suspendChangeNotification As Integer = 0
		Private _lstConnectedServersJustGotClick As Boolean = True
		Private _completelyIgnoreServerSelect As Boolean = False

		Private _ConnectionInformationChanged As Boolean = False

        ''' <summary>
        ''' Set ConnectionInformationChanged on set.
        ''' </summary>
        ''' <value>Set to True if connection information has changed and we need to load new tables.</value>
        ''' <remarks></remarks>
		Friend Property ConnectionInformationChanged() As Boolean
			Get
				Return _ConnectionInformationChanged
			End Get
			Set(ByVal value As Boolean)
				_ConnectionInformationChanged = value
				' Any assignment, True or False, also makes the step validate again on the next
				' move.
				ShouldValidate = True
			End Set
		End Property

        ''' <summary>
        ''' Current server from DatabaseServerSelection1.CurrentServer
        ''' </summary>
        ''' <value>Read only. Gets CurrentServer from DatabaseServerSelection.CurrentServer.</value>
        ''' <returns>String</returns>
        ''' <remarks></remarks>
		Friend ReadOnly Property CurrentServer() As String
			Get
				Return DatabaseServerSelection1.CurrentServer
			End Get
		End Property

        ''' <summary>
        ''' Current connection information using DatabaseServerSelection.CurrentConnection method.
        ''' </summary>
        ''' <returns>current database connection.</returns>
        ''' <remarks></remarks>
		Friend Function CurrentConnection() As BaseClasses.Configuration.DatabaseConnection
			Return DatabaseServerSelection1.CurrentConnection
		End Function

        ''' <summary>
        ''' Suppresses notification by incrementing _suspendChangeNotification.
        ''' </summary>
        ''' <remarks>Used when DB information such as list of Controls and List of DB/DSBs is being manipulated sequentially which causes transient states to be created. Once this is called the caller would be responsible for setting _suspendChangeNotification back to the previous value by calling ResumeChangeNotification.</remarks>
		Friend Sub SuspendChangeNotification()
			' This is a counter, not a flag, so suspends can nest. Notifications stay suppressed
			' until every Suspend has a matching Resume.
			_suspendChangeNotification += 1
		End Sub

        ''' <summary>
        ''' Enables notifications by decrementing _suspendChangeNotification.
        ''' </summary>
        ''' <remarks>This function, when called, will decrement _suspendChangeNotification by one. It is never decremented below zero.</remarks>
		Friend Sub ResumeChangeNotification()
			' An unmatched Resume leaves the counter at zero instead of driving it negative.
			If _suspendChangeNotification > 0 Then
				_suspendChangeNotification -= 1
			End If
		End Sub

        ''' <summary>
        ''' Checks if change notifications are suppressed by checking if _suspendChangeNotification > 0.
        ''' </summary>
        ''' <returns>True if change notifications are suppressed i.e. _suspendChangeNotification > 0, False otherwise.</returns>
        ''' <remarks></remarks>
		Friend Function IsChangeNotificationSuspended() As Boolean
			Return (_suspendChangeNotification > 0)
		End Function

        ''' <summary>
        ''' Windows Form method.
        ''' </summary>
		Friend Sub New()
			MyBase.New()

            'This call is required by the Windows Form Designer.
            InitializeComponent()

            InitializeUI()
		End Sub

		#Region "Wizard Initialization"
        ''' <summary>
        ''' Initializes the Step UI.
        ''' </summary>
        ''' <remarks>Called by Constructor and OnShowStep event handler</remarks>
        Private Sub InitializeUI()
            ' This text is assigned to a local only and is not shown by this step.
            Dim userNameDesc As String = "The user name and password information is used by:<br><br>" & _
             "*    GalvaVik Designer to retrieve the database schema to help you<br>" & _
             "      create user interface pages containing database information. No<br>" & _
             "      changes to the database are made during this retrieval process.<br>" & _
             "*    GalvaVik Designer to create a set of stored procedures when<br>" & _
             "      generating the application.<br>" & _
             "*    The generated application to display and edit data."

            ' Any exception during initialization is swallowed. The cursor is always reset to
            ' Default, not to whatever it was before.
            Try
                'Make sure we disable the wizard form while doing the initialization.
				CurrentWizard.Cursor = Cursors.WaitCursor

				' initialize the server selection control
				' the ForceInitialize is used when a project is converted from an earlier
				' version of the Designer. There servers may exist in the project, but
				' not in the registry. If we don't capture and create them at this point,
				' they won't be 'connected' and won't appear in the downstream steps.
                If (Not (IsVisibleOnce)) OrElse ForceInitialize Then
				    ' The constructor also calls this method, so the flag is normally set before
				    ' the step is first shown. Later calls then take the Else branch unless
				    ' ForceInitialize is set again.
				    IsVisibleOnce = True
                    ForceInitialize = False
				    ' Rebuilding the list and reselecting the stored connection pass through
				    ' transient states. Suspending keeps those from raising change notifications.
				    ' Every Suspend must be paired with a Resume or the counter stays above zero.
				    SuspendChangeNotification()
				    Try
				        DatabaseServerSelection1.Initialize(True)
				        DatabaseServerSelection1.SelectSpecifiedServer(PageBuilderWizardDialog.Instance.CurrentDBConnection)
				    Finally
				        ResumeChangeNotification()
				    End Try
					' Forces the next move off this step to validate the server that was just
					' reselected.
					ShouldValidate = True
				Else
					SuspendChangeNotification()
					Try
						DatabaseServerSelection1.Initialize(False)
					Finally
						ResumeChangeNotification()
					End Try
				End If

				' Once any table has been picked, the server can no longer be changed here. With
				' no tables it stays editable.
				If PageBuilderWizardDialog.Instance.DBTables.Count > 0 Then
					DatabaseServerSelection1.Enabled = False
				Else
					DatabaseServerSelection1.Enabled = True
				End If

                ' make sure we only allow to connect to one server
				DatabaseServerSelection1.btnAdd.Visible = False
				DatabaseServerSelection1.btnRemove.Visible = False
				DatabaseServerSelection1.pnlHelpLinks.Visible = False
                ' The heights are fixed pixel values that keep the list 23 pixels shorter than its
                ' group box (268 - 245).
                DatabaseServerSelection1.gbxServers.Height = 268
                DatabaseServerSelection1.lstConnectedServers.Height = 245
			Catch ex As Exception
				' do nothing
			Finally
				'Now change the cursor back to the default pointer.
				CurrentWizard.Cursor = Cursors.Default
			End Try
        End Sub
        ''' <summary>
        ''' Initializes the Step for Showing the UI.
        ''' </summary>
        ''' <param name="e">ShowStepEventArgs </param>
        ''' <remarks>Page Builder Best Practices Coding Manual (PBBPCM) Reference: 5.8.1</remarks>
        Public Overrides Sub OnShowStep(ByVal e As TSWizards.ShowStepEventArgs)
            ' 5.8.1
            Try
                MyBase.OnShowStep(e)

				Me.SuspendLayout()

				InitializeUI()
				Dim myWizard As PageBuilderBaseWizard = DirectCast(Wizard, PageBuilderBaseWizard)

				' Finish is enabled only when at least one table has already been chosen.
				If (IsEditMode OrElse IsVisibleOnce) AndAlso CurrentWizardDialog.DBTables.Count > 0 Then
					' go ahead and change the finish state to enabled.  This is because when
					' we jump from the keywords window directly to the end of the wizard the
					' next button will be disabled.
					CurrentWizard.FinishEnabled = True
				Else
					CurrentWizard.FinishEnabled = False
				End If

				IsVisibleOnce = True

                PageBuilderWizardDialog.Instance.EndTime = Now()

                Dim diff As TimeSpan = PageBuilderWizardDialog.Instance.EndTime.Subtract(PageBuilderWizardDialog.Instance.StartTime)

				Me.ResumeLayout(True)

            Catch ex As Exception
                ' Errors are reported to the user and not rethrown, so the step is still shown.
                WizardUtils.ShowError(Me, CurrentWizardDialog.Text, ex.Message)
            End Try
        End Sub
#End Region


        ''' <summary>
        ''' Initializes the Step for Validation.
        ''' </summary>
        ''' <param name="e">CancelEventArgs </param>
        ''' <remarks>Page Builder Best Practices Coding Manual (PBBPCM) Reference: 5.7</remarks>
        Public Overrides Sub OnValidateStep(ByVal e As System.ComponentModel.CancelEventArgs)
            ' 5.7
            ' It is important to note that if the user does not move from one step to the next
            ' the validate and the initialize are NOT called.  This means that you should set
            ' your IsValidated flag to true in your initialize if you know the information is not
            ' going to change.

            IsValidated = True

			Try ' Set the wait cursor
				Wizard.Cursor = Cursors.WaitCursor
                ' Cancelling stops this method. The credentials below are not copied
                ' into the stored connection.
                If Not DatabaseServerSelection1.ValidateCurrentServer() Then
                    e.Cancel = True
                    Exit Sub
                End If

                Dim db As BaseClasses.Configuration.DatabaseConnection = DatabaseServerSelection1.GetCurrentConnectionWithCredentials()
                If db Is Nothing Then
                    e.Cancel = True
                    Exit Sub
                End If
                If Not PageBuilderWizardDialog.Instance.CurrentDBConnection Is Nothing Then
                    ' A different server replaces the stored connection object. The same server
                    ' keeps the existing object and only its credentials are refreshed below.
                    If db.DatabaseServer <> PageBuilderWizardDialog.Instance.CurrentDBConnection.DatabaseServer Then
                        PageBuilderWizardDialog.Instance.CurrentDBConnection = DatabaseServerSelection1.CurrentConnection
                    End If
                End If
                If Not PageBuilderWizardDialog.Instance.CurrentDBConnection Is Nothing Then
                    PageBuilderWizardDialog.Instance.CurrentDBConnection.UserName = db.UserName
                    PageBuilderWizardDialog.Instance.CurrentDBConnection.Password = db.Password
                    PageBuilderWizardDialog.Instance.CurrentDBConnection.IntegratedSecurity = db.IntegratedSecurity
                Else
                    ' With no stored connection yet, the credentialed connection itself becomes
                    ' the stored one.
                    PageBuilderWizardDialog.Instance.CurrentDBConnection = db
                End If
			Finally
				Wizard.Cursor = Cursors.Default
			End Try

        End Sub

        ''' <summary>
        ''' Returns the default DatabaseConnection on the server for the user.
        ''' </summary>
        ''' <returns>The default connection object.</returns>
        ''' <remarks>This property is used commonly on Servers Dialogs.</remarks>
		Friend Overloads ReadOnly Property DefaultConnections(Optional ByVal showList As Boolean = True) _
			As BaseClasses.Configuration.DatabaseConnection()
			Get
				Return DatabaseServerSelection1.DefaultConnections(showList)
			End Get
		End Property

        ''' <summary>
        ''' Handle when a key is typed on the Wizards NextStep() property.
        ''' </summary>
        ''' <param name="sender">Object</param>
        ''' <param name="e">KeyEventArgs </param>
        ''' <remarks>Currently is the Enter key is typed, then we go to the next step.</remarks>
		Friend Sub GenericEnterHandler(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
			If e.KeyCode = Keys.Enter Then
				' Marking the key handled keeps Enter from being processed further after moving
				' on.
				Me.OnNext()
                e.Handled = True
			End If
		End Sub

	End Class


End Namespace
