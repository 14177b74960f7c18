' Lets the user pick the database connection for the application the wizard builds, by hosting a
' server-selection control and wrapping it with wizard behaviour. In trial mode outside edit mode,
' extra radio buttons let the user choose between bundled sample databases (Access .mdb and SQL CE
' .sdf files) and their own database; otherwise those buttons are hidden. OnShowStep calls
' Initialize, which lays out the controls once, guarded by _alreadyInitialized, and initializes
' the selection control on first display or when forced. InitializeDatasourceButtons keeps the
' sample buttons in line with the file chosen in the current connection control. OnValidateStep
' validates the selection and sends the wizard back here on failure. It also clears key data on
' later steps when the server changes, while events from the selection control toggle the cursor
' and mark the step for revalidation.
#Region "Imports statements"

Imports System.Collections.Generic
Imports System.IO
Imports System.Text
Imports BaseClasses.Configuration
Imports GalvaVik.Designer
Imports GalvaVik.Designer.Logging
Imports GalvaVik.Tools
Imports TSWizards


#End Region

Namespace DesignerUI


Friend Class DatabaseServerStep
  Inherits BaseAppWizardStep

  ''' <summary>
  ''' Set by OnShowStep after its first Initialize call, so the layout branch in Initialize and the
  ''' InitializeDatasourceButtons call in its Finally block run only on the first display.
  ''' </summary>
  Private _alreadyInitialized As Boolean = False
    ''' <summary>
    ''' Lazily built cache of sample database paths, read through SampleDatabaseList; Nothing means
    ''' it has not been built yet.
    ''' </summary>
    Private _sampleDbList As List(Of String) = Nothing

    ''' <summary>
    ''' Creates the two tips and the selection control before InitializeComponent runs, and resets
    ''' the selection control's state afterwards.
    ''' </summary>
    Friend Sub New(ByVal editMode As Boolean)
        MyBase.New()

        Me.IsEditMode = editMode
    Me.databaseCETip = New GalvaVik.DesignerUI.InfoTip
    Me.databaseCETip2 = New GalvaVik.DesignerUI.InfoTip
    Me.userDatabaseServerSelection1 = New GalvaVik.DesignerUI.DatabaseServerSelection

    ' This call is required by the Windows Form Designer.
    InitializeComponent()

    ' Add any initialization after the InitializeComponent() call
    Me.userDatabaseServerSelection1.ConnectionInfoControl = Nothing
      Me.userDatabaseServerSelection1.ConnectionInformationChanged = False
    Me.userDatabaseServerSelection1.CurrentListIndex = -2
  End Sub

  ''' <summary>
  ''' Location label used for the error and back-navigation entries written to Tracking.
  ''' </summary>
  Private Shared myLocation As String = "DatabaseServerStep"


  ''' <summary>
  ''' Runs the base handler, then Initialize with layout suspended. Exceptions are tracked and shown
  ''' to the user, not propagated. OnValidateStep also calls this with Nothing when the step has
  ''' never been shown.
  ''' </summary>
  Public Overrides Sub OnShowStep(ByVal e As TSWizards.ShowStepEventArgs)
    Try
      MyBase.OnShowStep(e)

      SuspendLayout()
      Initialize()

      ' Set only after Initialize returns, so the first Initialize call, including its Finally
      ' block, still sees False.
      _alreadyInitialized = True

      Dim appWiz As AppWizard = Wizard
      ' When editing an existing application, Finish becomes available from this step.
      If Not appWiz.CreatingNewApp Then
        Wizard.FinishEnabled = True
      End If
      ScrollControlIntoView(lblStepDescription)
      ResumeLayout(True)
    Catch ex As Exception
      Tracking.SaveTrack(myLocation, TrackItem.UserAction.[Error], ex.Message)
      WizardUtils.ShowError(Wizard.Parent, "Application Wizard", ex.Message)
    End Try
  End Sub

  ''' <summary>
  ''' Has three stages: one-time layout that depends on trial and edit mode, initialization of the
  ''' selection control on first display or when ForceInitialize is set, and a final resync of the
  ''' sample buttons on the first run. The wait cursor is always restored in Finally.
  ''' </summary>
  Private Sub Initialize()

    Try
      If Not _alreadyInitialized Then
        ' Sample databases are offered only in a trial licence and only when creating, not
        ' editing.
        If LicenseManager.IsTrial(Nothing) AndAlso Not Me.IsEditMode Then
            'Trial: Display control
            Me.rbtnSample.Visible = True
            Me.pnlSampleDB.Visible = True
            Me.rbtnYour.Visible = True

            ' When the saved database type is Access, the sample option is preselected and the
            ' selection control is disabled; otherwise the user's own database is preselected.
            ' Both branches move the control below the sample panel and shrink it, so a 600x400
            ' control becomes 568x300 at (32,132).
            If DesignerSettings.Current.DatabaseType = DesignerSettings.WhichDatabaseTypeValue.MSAccess Then
              Me.rbtnSample.Checked = True
              Me.pnlSampleDB.Enabled = True
              Me.rbtnYour.Checked = False
                Me.userDatabaseServerSelection1.Location = New System.Drawing.Point(32, 132)
                Me.userDatabaseServerSelection1.Size = New System.Drawing.Size(Me.userDatabaseServerSelection1.Width - 32, Me.userDatabaseServerSelection1.Height - 100)
              Me.userDatabaseServerSelection1.Enabled = False
                InitializeDatasourceButtons()

            Else
              Me.rbtnSample.Checked = False
              Me.pnlSampleDB.Enabled = False
              Me.rbtnYour.Checked = True
                Me.userDatabaseServerSelection1.Location = New System.Drawing.Point(32, 132)
                Me.userDatabaseServerSelection1.Size = New System.Drawing.Size(Me.userDatabaseServerSelection1.Width - 32, Me.userDatabaseServerSelection1.Height - 100)
              Me.userDatabaseServerSelection1.Enabled = True
                InitializeDatasourceButtons()

            End If

            ' Both tips appear after 100 ms and stay up for 30 seconds.
            Me.databaseCETip.AutomaticDelay = 100
            Me.databaseCETip.AutoPopDelay = 30000
            Me.databaseCETip.InitialDelay = 100
            Me.databaseCETip.InfoText = "Requires installation of Microsoft SQL Server CE 4.0 support."

            Me.databaseCETip2.AutomaticDelay = 100
            Me.databaseCETip2.AutoPopDelay = 30000
            Me.databaseCETip2.InitialDelay = 100
            Me.databaseCETip2.InfoText = "Requires installation of Microsoft SQL Server CE 4.0 support."


          Else
            'Full licensed product or edit mode

            Me.rbtnSample.Visible = False
            Me.pnlSampleDB.Visible = False
            Me.rbtnYour.Visible = False
            ' Without sample choices, the selection control moves to the top of the step at (0,29)
            ' and keeps its size.
            Me.userDatabaseServerSelection1.Location = New System.Drawing.Point(0, 29)
            Me.userDatabaseServerSelection1.Enabled = True

        End If

      End If

      Wizard.Cursor = Cursors.WaitCursor

      Dim appWiz As AppWizard = Wizard
      ' The wizard reference is handed over on every call, before the selection control is
      ' initialized.
      Me.userDatabaseServerSelection1.appWiz = appWiz
      ' Initializes the selection control only on the first display or when forced. ShouldValidate
      ' then makes the next OnValidateStep do a real validation.
      If Not IsVisibleOnce OrElse ForceInitialize Then
        IsVisibleOnce = True

        Me.userDatabaseServerSelection1.Initialize(True)

        ShouldValidate = True
      End If
    Catch ex As Exception
      Tracking.SaveTrack(myLocation, TrackItem.UserAction.[Error], ex.Message)
      WizardUtils.ShowError(Wizard.Parent, "Application Wizard", ex.Message)
    Finally
      Wizard.Cursor = Cursors.Default
      ' On the first run this resyncs the sample buttons after the selection control has been
      ' initialized, and it runs even if initialization threw.
      If Not _alreadyInitialized Then
        InitializeDatasourceButtons()
      End If

    End Try

  End Sub

  ''' <summary>
  ''' Chooses between sample and own database from the file name in the current Access or SQL CE
  ''' connection control. All of these must hold: trial licence, not edit mode, Access or SQL CE
  ''' checked on the selection control, and a matching connection control present. Otherwise the
  ''' else branch forces the "your database" choice. For example, "C:\d\Southwind.mdb" in the sample
  ''' list with the file on disk enables, checks and focuses rbtnSoutwind.
  ''' </summary>
  Private Sub InitializeDatasourceButtons()
    Dim cn As String
    If LicenseManager.IsTrial(Nothing) AndAlso Not Me.IsEditMode AndAlso (Me.userDatabaseServerSelection1.rbtnMicrosoftAccess.Checked OrElse Me.userDatabaseServerSelection1.rbtnSqlServerCE.Checked) AndAlso Not Me.userDatabaseServerSelection1.ConnectionInfoControl Is Nothing AndAlso (TypeOf (Me.userDatabaseServerSelection1.ConnectionInfoControl) Is ConnectionInfoAccess OrElse TypeOf (Me.userDatabaseServerSelection1.ConnectionInfoControl) Is ConnectionInfoSqlServerCE) Then
        ' If Access is already chosen then check what db does it has
        If TypeOf (Me.userDatabaseServerSelection1.ConnectionInfoControl) Is ConnectionInfoAccess Then
          Dim ci As ConnectionInfoAccess = Me.userDatabaseServerSelection1.ConnectionInfoControl
          cn = ci.cbxDbFileList.Text
        ElseIf TypeOf (Me.userDatabaseServerSelection1.ConnectionInfoControl) Is ConnectionInfoSqlServerCE Then
          Dim ci As ConnectionInfoSqlServerCE = Me.userDatabaseServerSelection1.ConnectionInfoControl
          cn = ci.cbxDbFileList.Text
        End If

        ' With no file name chosen, the radio buttons are left exactly as they are.
        If String.IsNullOrEmpty(cn) Then
          Exit Sub
        End If

        Dim databaseNames As List(Of String) = Me.SampleDatabaseList
        ' Exact, case-sensitive match against the cached list from SampleDatabaseList; any other
        ' file counts as the user's own database.
        If Not databaseNames.Contains(cn) Then
          'The indicated db is a custom database, radio buttons must point to custom database
          Me.rbtnYour.Checked = True
          Me.rbtnSample.Checked = False
          Me.pnlSampleDB.Enabled = False
          Me.userDatabaseServerSelection1.Enabled = True
          Me.userDatabaseServerSelection1.Focus()
          Exit Sub
        Else
          Me.rbtnYour.Checked = False
          Me.rbtnSample.Checked = True
          Me.pnlSampleDB.Enabled = True
          ' All four sample buttons are reset first, so only those whose files exist are
          ' re-enabled below.
          Me.rbtnSoutwind.Enabled = False
          Me.rbtnJobapp.Enabled = False
          Me.rbtnSoutwindCE.Enabled = False
          Me.rbtnJobappCE.Enabled = False
          Me.rbtnSoutwind.Checked = False
          Me.rbtnJobapp.Checked = False
          Me.rbtnSoutwindCE.Checked = False
          Me.rbtnJobappCE.Checked = False
          Me.userDatabaseServerSelection1.Enabled = False
          ' Each sample path is matched by a case-sensitive substring. A button is enabled if its
          ' file exists and checked only when the chosen file name contains the same file name.
          For Each dbn As String In databaseNames
            If File.Exists(dbn) Then
              If dbn.Contains("Southwind.mdb") Then
                Me.rbtnSoutwind.Enabled = True
                If cn.Contains("Southwind.mdb") Then
                  Me.rbtnSoutwind.Checked = True
                  Me.rbtnSoutwind.Focus()
                End If
              ElseIf dbn.Contains("JobApplication.mdb") Then
                Me.rbtnJobapp.Enabled = True
                If cn.Contains("JobApplication.mdb") Then
                  Me.rbtnJobapp.Checked = True
                  Me.rbtnJobapp.Focus()
                End If
              ElseIf dbn.Contains("Southwind.sdf") Then
                Me.rbtnSoutwindCE.Enabled = True
                If cn.Contains("Southwind.sdf") Then
                  Me.rbtnSoutwindCE.Checked = True
                  Me.rbtnSoutwindCE.Focus()
                End If
              ElseIf dbn.Contains("JobApplication.sdf") Then
                Me.rbtnJobappCE.Enabled = True
                If cn.Contains("JobApplication.sdf") Then
                  Me.rbtnJobappCE.Checked = True
                  Me.rbtnJobappCE.Focus()
                End If
              End If
            End If
          Next
        End If

      Else
        Me.rbtnYour.Checked = True
        Me.rbtnSample.Checked = False
        Me.rbtnSample.Enabled = True
        Me.pnlSampleDB.Enabled = False
        Me.userDatabaseServerSelection1.Enabled = True
        Me.userDatabaseServerSelection1.Focus()
    End If

  End Sub


    ''' <summary>
    ''' The first read collects GetServerList results from the Access control and then the SQL CE
    ''' control. Later reads return the same list until the setter replaces it, and setting Nothing
    ''' makes the next read rebuild it.
    ''' </summary>
    Friend Property SampleDatabaseList() As List(Of String)
        Get
            If IsNothing(_sampleDbList) Then
                _sampleDbList = New List(Of String)
                Dim ciAccess As ConnectionInfoAccess = Me.userDatabaseServerSelection1.ConnectionInfoControlAccess
                Dim serverList As String() = Nothing
                serverList = ciAccess.GetServerList()
                ' Empty server lists add nothing.
                If serverList.Count > 0 Then
                    _sampleDbList.AddRange(serverList)
                End If

                Dim ciSqlServerCE As ConnectionInfoSqlServerCE = Me.userDatabaseServerSelection1.ConnectionInfoControlSqlServerCE
                serverList = ciSqlServerCE.GetServerList()
                If serverList.Count > 0 Then
                    _sampleDbList.AddRange(serverList)
                End If
            End If
            Return _sampleDbList
        End Get
        Set(ByVal value As List(Of String))
            _sampleDbList = value
        End Set
    End Property

  ''' <summary>
  ''' Returns True at once if the sample option is checked. Otherwise it needs exactly one default
  ''' connection, of type Access with the Jet 4.0 provider or of type SQL CE, whose lowercased
  ''' database name is in CommonUtils.SAMPLE_DBS. Two default connections give False even if both
  ''' are sample files.
  ''' </summary>
  Friend Function IsSampleDbSelected() As Boolean
    If Not IsNothing(Me.rbtnSample) AndAlso Me.rbtnSample.Checked Then Return True

    Dim dconn As DatabaseConnection
    Dim conns() As DatabaseConnection = Me.userDatabaseServerSelection1.DefaultConnections(False)
    If IsNothing(conns) OrElse conns.Length <> 1 Then
      Return False
    End If

    dconn = conns(0)
    Select Case dconn.TypeOfServer
      Case DatabaseConnection.ServerType.MS_ACCESS
        If dconn.Provider <> "Microsoft.Jet.OLEDB.4.0" Then
          'Can't have two types of Access providers, remove later
          Return False
        End If

      ' SQL CE connections have no provider condition and go straight to the name check.
      Case DatabaseConnection.ServerType.MS_SQL_SERVER_CE
      Case Else
        'Rest of the database types are not sample databases!
        Return False

    End Select

    Dim dbName As String = dconn.DatabaseName
    Dim sample_dbs As New List(Of String)(CommonUtils.SAMPLE_DBS)

    ' Only the database name is lowercased before the lookup.
    If Not sample_dbs.Contains(dbName.ToLowerInvariant) Then
      Return False
    End If

    Return True
  End Function


  ''' <summary>
  ''' IsValidated starts True and is cleared only on failure. Nothing is checked unless
  ''' ShouldValidate is set. If the step was never shown, OnShowStep runs first so the selection
  ''' control is initialized.
  ''' </summary>
  Public Overrides Sub OnValidateStep(ByVal e As System.ComponentModel.CancelEventArgs)
    Me.IsValidated = True
    Try
      Wizard.Cursor = Cursors.WaitCursor


      If Me.ShouldValidate Then
        If Not Me.IsVisibleOnce Then
          Me.OnShowStep(Nothing)
        End If

        Dim appWiz As AppWizard = Wizard
        Me.userDatabaseServerSelection1.appWiz = appWiz

        ' Full validation runs when forced or when editing an existing application; new
        ' applications get the non-updating check. On either failure the step cancels, re-enables
        ' the wizard and jumps back here.
        If Me.ForceInitialize Or Not appWiz.CreatingNewApp Then
          If Not Me.userDatabaseServerSelection1.ValidateSelection(False) Then
            Me.IsValidated = False

            e.Cancel = True
            appWiz.Enabled = True
            If appWiz.CurrentStep IsNot Me Then
              appWiz.JumpToStep(Me)
            End If
            Exit Sub
          End If
          ' ShouldValidate is cleared only on the full-validation path, so the new-application
          ' path validates again on every call.
          Me.ShouldValidate = False
        Else
          If Not Me.userDatabaseServerSelection1.ValidateNotUpdateSelection() Then
            Me.IsValidated = False

            e.Cancel = True
            appWiz.Enabled = True
            If appWiz.CurrentStep IsNot Me Then
              appWiz.JumpToStep(Me)
            End If
            Exit Sub

          End If

        End If

        ' Runs only after validation succeeds, so later steps are cleared only for a server the
        ' user can actually move on with.
        ClearKeyLinks(Me.userDatabaseServerSelection1.CurrentServer)

        LogCurrentConnection()

      End If

    Finally
      Wizard.Cursor = Cursors.Default
    End Try
  End Sub

  ''' <summary>
  ''' Writes a trace line such as "Application Wizard:&lt;control
  ''' name&gt;:MS_ACCESS,&lt;server&gt;", using the current connection's server type and server.
  ''' </summary>
  Private Sub LogCurrentConnection()

    Dim connectString As String = Me.userDatabaseServerSelection1.CurrentConnection.TypeOfServer.ToString + "," + Me.userDatabaseServerSelection1.CurrentConnection.DatabaseServer

    TracingUtils.LogTracingMessage("Application Wizard:" & Me.Name & ":" & connectString, False, 1)

  End Sub


  Protected Overrides Sub OnBack()
    ' Records the Back action, with no detail, before base navigation.
    Tracking.SaveTrack(myLocation, TrackItem.UserAction.Back, "")
    MyBase.OnBack()
  End Sub


  ''' <summary>
  ''' The first call only records the server name. A later call with a different name
  ''' (case-sensitive Equals) clears the key lists of Step3 and Step4 and Step4's trees, then
  ''' remembers the new name. For example, "A", then "A", then "B" clears once, on "B".
  ''' </summary>
  Private Sub ClearKeyLinks(ByVal databaseServerName As String)
    If String.IsNullOrEmpty(Me.OldDatabaseServerName) Then
      Me.OldDatabaseServerName = databaseServerName
    End If

    If Not databaseServerName.Equals(OldDatabaseServerName) Then
      Dim appWiz As AppWizard = Wizard

      appWiz.Step4.clearKeysList()
      appWiz.Step4.clearTrees()
      appWiz.Step3.clearKeysList()
      Me.OldDatabaseServerName = databaseServerName
    End If


  End Sub

  Protected Overrides Sub OnNext()

    ' Base navigation runs first, then the Next action is tracked with the connection summary.
    MyBase.OnNext()

    Tracking.SaveTrack("DatabaseServerStep", TrackItem.UserAction.Next, GetConnectionSummary())

  End Sub

  ''' <summary>
  ''' Builds "SampleDB, " or "YourDB, " from the sample option, then appends GetConnectInfo of the
  ''' current control if it is Access, MySQL, Oracle, SQL Server or Azure. Select Case True takes
  ''' the first matching TypeOf. Any other control, or none, leaves only the prefix.
  ''' </summary>
  Private Function GetConnectionSummary() As String

    Dim summary As New StringBuilder()


    If Me.rbtnSample.Checked Then
      summary.Append("SampleDB, ")
    Else
      summary.Append("YourDB, ")
    End If

    Select Case True
      Case TypeOf userDatabaseServerSelection1.ConnectionInfoControl Is ConnectionInfoAccess
        Dim cic As ConnectionInfoAccess = Me.userDatabaseServerSelection1.ConnectionInfoControl

        summary.Append(cic.GetConnectInfo())
      Case TypeOf userDatabaseServerSelection1.ConnectionInfoControl Is ConnectionInfoMySQL
        Dim cic As ConnectionInfoMySQL = Me.userDatabaseServerSelection1.ConnectionInfoControl

        summary.Append(cic.GetConnectInfo())
      Case TypeOf userDatabaseServerSelection1.ConnectionInfoControl Is ConnectionInfoOracle
        Dim cic As ConnectionInfoOracle = Me.userDatabaseServerSelection1.ConnectionInfoControl

        summary.Append(cic.GetConnectInfo())
      Case TypeOf userDatabaseServerSelection1.ConnectionInfoControl Is ConnectionInfoSqlServer
        Dim cic As ConnectionInfoSqlServer = Me.userDatabaseServerSelection1.ConnectionInfoControl

        summary.Append(cic.GetConnectInfo())
      Case TypeOf userDatabaseServerSelection1.ConnectionInfoControl Is ConnectionInfoSqlAzure
        Dim cic As ConnectionInfoSqlAzure = Me.userDatabaseServerSelection1.ConnectionInfoControl

        summary.Append(cic.GetConnectInfo())
      Case Else

    End Select
    Return summary.ToString()

  End Function
  Protected Overrides Sub SuccessfulProcessingCleanup()

  End Sub

  ''' <summary>
  ''' Asks for reinitialization only for changes raised by another sender, and only for server,
  ''' connection, table or All entity types.
  ''' </summary>
  Protected Overrides Function ShouldEntityChangeForceReinitalize(ByVal sender As Object, ByVal e As EntityChangeEventArgs) As Boolean
    If (Not sender Is Me) Then
      ' Local change by this screen, don't reinit
      Select Case e.Type
        Case EntityChangeEventArgs.EntityType.DBServer, _
             EntityChangeEventArgs.EntityType.DBConnection, _
             EntityChangeEventArgs.EntityType.Table, _
             EntityChangeEventArgs.EntityType.All
          Return True
        Case Else

      End Select
    End If

    Return False
  End Function

  ''' <summary>
  ''' The selection control's processing events show the wait cursor while it works and restore it
  ''' afterwards.
  ''' </summary>
  Friend Sub StartProcessing(ByVal sender As Object, ByVal e As EventArgs) Handles userDatabaseServerSelection1.StartProcessing
    Wizard.Cursor = Cursors.WaitCursor
  End Sub

  Friend Sub EndProcessing(ByVal sender As Object, ByVal e As EventArgs) Handles userDatabaseServerSelection1.EndProcessing
    Wizard.Cursor = Cursors.Default
  End Sub

    ''' <summary>
    ''' Ends with a sample connection control selected: a non-sample control is switched to
    ''' Access, and a SQL CE control is kept.
    ''' </summary>
    Private Sub rbtnSample_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbtnSample.Click
        Me.pnlSampleDB.Enabled = True
        Me.rbtnYour.Checked = False

        Dim infoControl As BaseConnectionInfoControl = Me.userDatabaseServerSelection1.ConnectionInfoControl
        If IsNothing(infoControl) Then Exit Sub

        ' After Access is checked on the selection control, this waits until its
        ' ConnectionInfoControl reports an Access control.
        If TypeOf (infoControl) IsNot ConnectionInfoAccess AndAlso TypeOf (infoControl) IsNot ConnectionInfoSqlServerCE Then
            Me.userDatabaseServerSelection1.rbtnMicrosoftAccess.Checked = True
            While TypeOf (infoControl) IsNot ConnectionInfoAccess
                infoControl = Me.userDatabaseServerSelection1.ConnectionInfoControl
            End While
        End If

        Dim cn As String = ""
        If TypeOf (Me.userDatabaseServerSelection1.ConnectionInfoControl) Is ConnectionInfoAccess Then
            Dim ci As ConnectionInfoAccess = Me.userDatabaseServerSelection1.ConnectionInfoControl
            cn = ci.cbxDbFileList.Text
        ElseIf TypeOf (Me.userDatabaseServerSelection1.ConnectionInfoControl) Is ConnectionInfoSqlServerCE Then
            Dim ci As ConnectionInfoSqlServerCE = Me.userDatabaseServerSelection1.ConnectionInfoControl
            cn = ci.cbxDbFileList.Text
        End If
        ' A lowercase match, so the sample button is picked whatever the case of the file name.
        If cn.ToLowerInvariant.Contains("southwind.mdb") Then
            Me.rbtnSoutwind.Checked = True
        ElseIf cn.ToLowerInvariant.Contains("jobapplication.mdb") Then
            Me.rbtnJobapp.Checked = True
        ElseIf cn.ToLowerInvariant.Contains("southwind.sdf") Then
            Me.rbtnSoutwindCE.Checked = True
        ElseIf cn.ToLowerInvariant.Contains("jobapplication.sdf") Then
            Me.rbtnJobappCE.Checked = True
        End If

        Me.userDatabaseServerSelection1.Enabled = False
    End Sub


    ''' <summary>
    ''' Acts only when the click leaves the button checked. It switches the selection control to
    ''' Access, then puts the first server-list entry containing "JobApplication.mdb" into the file
    ''' combo. If no entry matches, the combo is unchanged.
    ''' </summary>
    Private Sub rbtnJobapp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbtnJobapp.Click
        If Not Me.rbtnJobapp.Checked Then Exit Sub

        Dim infoControl As BaseConnectionInfoControl = Me.userDatabaseServerSelection1.ConnectionInfoControl
        If IsNothing(infoControl) Then Exit Sub

        If Not TypeOf (infoControl) Is ConnectionInfoAccess Then
            Me.userDatabaseServerSelection1.rbtnMicrosoftAccess.Checked = True
            While Not TypeOf (infoControl) Is ConnectionInfoAccess
                infoControl = Me.userDatabaseServerSelection1.ConnectionInfoControl
            End While
        End If

        Dim ci As ConnectionInfoAccess = Me.userDatabaseServerSelection1.ConnectionInfoControl
        If IsNothing(ci) Then Exit Sub

        Dim s As String
        For Each s In ci.GetServerList()
            If s.Contains("JobApplication.mdb") Then
                ci.cbxDbFileList.Text = s
                Exit For
            End If
        Next
    End Sub

    ''' <summary>
    ''' Same as the JobApplication handler, but for "Southwind.mdb". If the control is not Access,
    ''' the Access option is checked and ConnectionInfoControl is read again for the cast.
    ''' </summary>
    Private Sub rbtnSoutwind_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbtnSoutwind.Click
        If Not Me.rbtnSoutwind.Checked Then Exit Sub

        Dim infoControl As BaseConnectionInfoControl = Me.userDatabaseServerSelection1.ConnectionInfoControl
        If IsNothing(infoControl) Then Exit Sub

        If Not TypeOf (infoControl) Is ConnectionInfoAccess Then
            Me.userDatabaseServerSelection1.rbtnMicrosoftAccess.Checked = True
        End If

        Dim ci As ConnectionInfoAccess = Me.userDatabaseServerSelection1.ConnectionInfoControl
        If IsNothing(ci) Then Exit Sub

        Dim s As String
        For Each s In ci.GetServerList()
            If s.Contains("Southwind.mdb") Then
                ci.cbxDbFileList.Text = s
                Exit For
            End If
        Next
    End Sub

    ''' <summary>
    ''' For "JobApplication.sdf": assigns the SQL CE connection control directly and also checks the
    ''' SQL CE option before searching its server list.
    ''' </summary>
    Private Sub rbtnJobappCE_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbtnJobappCE.Click
        If Not Me.rbtnJobappCE.Checked Then Exit Sub

        Dim infoControl As BaseConnectionInfoControl = Me.userDatabaseServerSelection1.ConnectionInfoControl
        If IsNothing(infoControl) Then Exit Sub

        If Not TypeOf (infoControl) Is ConnectionInfoSqlServerCE Then
            Me.userDatabaseServerSelection1.ConnectionInfoControl = Me.userDatabaseServerSelection1.ConnectionInfoControlSqlServerCE
            Me.userDatabaseServerSelection1.rbtnSqlServerCE.Checked = True
            While Not TypeOf (infoControl) Is ConnectionInfoSqlServerCE
                infoControl = Me.userDatabaseServerSelection1.ConnectionInfoControl
            End While
        End If

        Dim ci As ConnectionInfoSqlServerCE = Me.userDatabaseServerSelection1.ConnectionInfoControl
        If IsNothing(ci) Then Exit Sub

        Dim s As String
        For Each s In ci.GetServerList()
            If s.Contains("JobApplication.sdf") Then
                ci.cbxDbFileList.Text = s
                Exit For
            End If
        Next
    End Sub

    ''' <summary>
    ''' For "Southwind.sdf": checks the SQL CE option, waits for the SQL CE control, then picks the
    ''' first matching server-list entry.
    ''' </summary>
    Private Sub rbtnSoutwindCE_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbtnSoutwindCE.Click
        If Not Me.rbtnSoutwindCE.Checked Then Exit Sub

        Dim infoControl As BaseConnectionInfoControl = Me.userDatabaseServerSelection1.ConnectionInfoControl
        If IsNothing(infoControl) Then Exit Sub

        If Not TypeOf (infoControl) Is ConnectionInfoSqlServerCE Then
            Me.userDatabaseServerSelection1.rbtnSqlServerCE.Checked = True
            While Not TypeOf (infoControl) Is ConnectionInfoSqlServerCE
                infoControl = Me.userDatabaseServerSelection1.ConnectionInfoControl
            End While
        End If

        Dim ci As ConnectionInfoSqlServerCE = Me.userDatabaseServerSelection1.ConnectionInfoControl
        If IsNothing(ci) Then Exit Sub

        Dim s As String
        For Each s In ci.GetServerList()
            If s.Contains("Southwind.sdf") Then
                ci.cbxDbFileList.Text = s
                Exit For
            End If
        Next
    End Sub

    ''' <summary>
    ''' Mirrors rbtnSample_Click: disables the sample panel and re-enables the selection control,
    ''' without changing the chosen connection control.
    ''' </summary>
    Private Sub rbtnYour_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbtnYour.Click
        Me.rbtnSample.Checked = False
        Me.pnlSampleDB.Enabled = False
        Me.userDatabaseServerSelection1.Enabled = True
    End Sub


  ''' <summary>
  ''' A database change inside a connection makes the whole wizard reinitialize.
  ''' </summary>
  Friend Sub DatabaseChangingInConnection(ByVal sender As Object, ByVal e As EventArgs) Handles userDatabaseServerSelection1.ChangingDatabaseInConnection
    Dim appWiz As AppWizard = Wizard
    appWiz.ShouldReinitialize = True
  End Sub

  ''' <summary>
  ''' Any connection change forces the next OnValidateStep to validate. Only EntityChangeEventArgs
  ''' are passed on as entity change events; other argument types just mark revalidation.
  ''' </summary>
  Friend Sub ConnectionInformationChanged(ByVal sender As Object, ByVal e As EventArgs) Handles userDatabaseServerSelection1.ConnectionChanged
    ShouldValidate = True

    If Not e Is Nothing AndAlso TypeOf e Is EntityChangeEventArgs Then
      Dim ece As EntityChangeEventArgs = e

      RaiseEntityChangeEvent(ece.Type, ece.Action, ece.Name, ece.Defer)
    End If
  End Sub

  ''' <summary>
  ''' A failed connection validation brings the wizard back to this step unless it is already
  ''' showing.
  ''' </summary>
  Friend Sub ConnectionValidationFailed(ByVal sender As Object, ByVal e As EventArgs) Handles userDatabaseServerSelection1.ConnectionValidationFailed
    Dim appWiz As AppWizard = Wizard

    If appWiz.CurrentStep IsNot Me Then
      appWiz.JumpToStep(Me)
    End If
  End Sub


  ''' <summary>
  ''' Passes menu commands straight to the selection control.
  ''' </summary>
  Friend Sub MenuHandler(ByVal createNewConnection As Boolean)
    Me.userDatabaseServerSelection1.MenuHandler(createNewConnection)
  End Sub

  ''' <summary>
  ''' Exposes the selection control's default connections; showList is passed through unchanged.
  ''' </summary>
  Friend ReadOnly Property DefaultConnections(Optional ByVal showList As Boolean = True) As DatabaseConnection()
    Get
      Return Me.userDatabaseServerSelection1.DefaultConnections(showList)
    End Get
  End Property

  ''' <summary>
  ''' Reads and replaces the selection control's list of connections to remove.
  ''' </summary>
  Friend Property ConnectionRemoveList() As System.Collections.ArrayList
    Get
      Return Me.userDatabaseServerSelection1.ConnectionRemoveLst
    End Get
    Set(ByVal value As System.Collections.ArrayList)
      Me.userDatabaseServerSelection1.ConnectionRemoveLst = value
    End Set
  End Property

End Class

End Namespace
