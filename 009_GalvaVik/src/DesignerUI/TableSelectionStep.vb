' Lets the user pick database tables and the page templates to build for each, then checks the
' picks before the wizard moves on. OnShowStep loads the page templates and, on first display or a
' forced refresh, calls Initialize to fill the selection control. OnValidateStep rebuilds
' _tableProcessList and _pageTypesPerTable from the control. It then checks licence limits,
' duplicate names, schema access and, when editing an existing app, clashes with tables the app
' already has. Table definitions are cached in two case-insensitive hashtables that OnValidateStep
' and GetOneTableDefinition share. ShouldValidate is set by showing the step or changing the
' selection, and cleared only after a full validation passes.
Imports System.ComponentModel
Imports GalvaVik.Designer
Imports GalvaVik.Designer.SchemaManagement
Imports GalvaVik.DesignerUI.Main
Imports BaseClasses.Configuration
Imports BaseClasses.Utils.StringUtils
Imports GalvaVik.Designer.Logging

Namespace DesignerUI
''' <summary>
''' Derives from BaseAppWizardStep and overrides its navigation, show, validate and processing-done
''' hooks, calling the base version in each.
''' </summary>
Friend Class TableSelectionStep
    Inherits BaseAppWizardStep

    ''' <summary>
    ''' Location tag passed to every Tracking.SaveTrack call here, so each tracked action and error
    ''' is filed under this step.
    ''' </summary>
    Private Shared myLocation As String = "TableSelectionStep"

    ''' <summary>
    ''' InitializeComponent must run first, because InitializeUI sets properties on the
    ''' userDatabaseTableSelection control, which has to exist by then.
    ''' </summary>
    Friend Sub New(ByVal editMode As Boolean)
        InitializeComponent()

        Me.IsEditMode = editMode

        InitializeUI()
    End Sub

    ''' <summary>
    ''' Starting state of the selection control: the custom query node is shown but not expanded,
    ''' the control is not in panel-wizard mode, and no tables are preselected.
    ''' </summary>
    Private Sub InitializeUI()
        userDatabaseTableSelection.ExpandCustomQuery = False
        userDatabaseTableSelection.HideCustomQueryNode = False
        userDatabaseTableSelection.InsidePanelWizard = False
        userDatabaseTableSelection.SelectedTables = Nothing
    End Sub

    ''' <summary>
    ''' Two definition caches share one key from DatabaseTuningStep.GetTableDefinitionHashkey. The
    ''' linked map holds definitions found through SchemaMgr.GetCurrentlyLinkedTableDefinition, and
    ''' the unlinked map holds those fetched live by ApplicationFunctions.GetTableDefinition. Keys
    ''' are compared case-insensitively, so keys that differ only in letter case hit the same entry.
    ''' </summary>
    Private _unlinkedTableDefinitionMap As Hashtable = New Hashtable(StringComparer.InvariantCultureIgnoreCase)
    Private _linkedTableDefinitionMap As Hashtable = New Hashtable(StringComparer.InvariantCultureIgnoreCase)

    ''' <summary>
    ''' Taken from the wizard's DefaultConnections each time Initialize runs. OnValidateStep uses
    ''' its first entry to pick the server for the single-database check.
    ''' </summary>
    Private connections() As DatabaseConnection

    ''' <summary>
    ''' Setting this swaps the instance that later lookups, Add calls and SyncLock blocks all work
    ''' on.
    ''' </summary>
    Friend Property UnlinkedTableDefinitionMap() As Hashtable
        Get
            Return _unlinkedTableDefinitionMap
        End Get
        Set(ByVal value As Hashtable)
            _unlinkedTableDefinitionMap = value
        End Set
    End Property

    ''' <summary>
    ''' Same contract as UnlinkedTableDefinitionMap, for definitions already linked in the project.
    ''' </summary>
    Friend Property LinkedTableDefinitionMap() As Hashtable
        Get
            Return _linkedTableDefinitionMap
        End Get
        Set(ByVal value As Hashtable)
            _linkedTableDefinitionMap = value
        End Set
    End Property

    Protected Overrides Sub OnBack()
        Tracking.SaveTrack(myLocation, TrackItem.UserAction.Back, "")
        MyBase.OnBack()
    End Sub

    ''' <summary>
    ''' Clearing StepToJumpTo and NextStepIsJump before the base navigation stops a leftover jump
    ''' target from steering this move. The wizard stays disabled while the base call runs.
    ''' </summary>
    Protected Overrides Sub OnNext()
        Dim theWizard As AppWizard = Wizard

        theWizard.Enabled = False
        theWizard.StepToJumpTo = Nothing
        theWizard.NextStepIsJump = False

        MyBase.OnNext()

        theWizard.Enabled = True

        ' The loop counts the same items as _tableProcessList.Count, and pageCount adds up the
        ' template array lengths. For example, two tables with 3 and 2 templates give "Tables: 2,
        ' Pages: 5".
        If Tracking.IsTrackingActive Then
            Dim tableCount As Integer = 0
            For Each t As SchemaManagement.TableToManage In _tableProcessList
                tableCount += 1
            Next t

            Dim pageCount As Integer = 0
            For Each pageTemplate() As PanelTemplate In GetPagesPerTableToBuild.Values
                pageCount += pageTemplate.Length
            Next

            Dim tableCountStr As String = "Tables: " & tableCount & ", " & "Pages: " & pageCount
            Tracking.SaveTrack(myLocation, TrackItem.UserAction.Next, tableCountStr)
        End If

    End Sub

    ''' <summary>
    ''' Layout of the step and both trees is suspended while templates load and nodes refresh.
    ''' Errors are tracked and shown in a dialog instead of being rethrown, and the Finally block
    ''' always ends the tree update, resumes layout and restores the cursor.
    ''' </summary>
    Public Overrides Sub OnShowStep(ByVal e As TSWizards.ShowStepEventArgs)
        Try
            MyBase.OnShowStep(e)

            Wizard.Cursor = System.Windows.Forms.Cursors.WaitCursor

            Me.SuspendLayout()
            DatabaseTableSelection.trPanelTypes.SuspendLayout()
            DatabaseTableSelection.trvAvailableTables.SuspendLayout()
            ' Showing the step always marks it for a full check, so leaving it again reruns
            ' OnValidateStep's checks.
            ShouldValidate = True
            GetPageTemplateList()
            If Not IsVisibleOnce Or Me.ForceInitialize Then
                Initialize()
            End If
            Dim theWizard As AppWizard = Wizard
            ' Finish is enabled only when editing an existing app; while creating a new one it is
            ' left as the base step set it.
            If Not theWizard.CreatingNewApp Then
                Me.Wizard.FinishEnabled = True
            End If
            ' BeginUpdate is paired with the EndUpdate in Finally, so the tree redraws once after
            ' all nodes are updated.
            Me.userDatabaseTableSelection.trvAvailableTables.BeginUpdate()
            userDatabaseTableSelection.SelectAvailableTablesTree()
            ' Needs the available-tables tree to have at least one root node; if it has none, the
            ' exception is caught below and shown as an error.
            userDatabaseTableSelection.UpdateAllTableNodes(userDatabaseTableSelection.trvAvailableTables.Nodes(0), False)
            userDatabaseTableSelection.EnablePages()
            userDatabaseTableSelection.ShowPageWarnings()
        Catch ex As Exception
            Tracking.SaveTrack(myLocation, TrackItem.UserAction.Error, ex.Message)
            WizardUtils.ShowError(Wizard.Parent, "Application Wizard", ex.Message)
        Finally
            Me.userDatabaseTableSelection.trvAvailableTables.EndUpdate()
            Me.userDatabaseTableSelection.trPanelTypes.ResumeLayout(True)
            Me.userDatabaseTableSelection.trvAvailableTables.ResumeLayout(True)
            Me.ResumeLayout(True)
            Wizard.Cursor = System.Windows.Forms.Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Reentrancy guard: a call to Initialize made while one is already running returns at once. It
    ''' is reset in Finally, so an exception cannot leave it set.
    ''' </summary>
    Private _isInitializing As Boolean = False

    ''' <summary>
    ''' On first use or when forced, rebuilds the table list through UpdateDatabaseList and
    ''' initializes the control with a True first flag. It then sets IsVisibleOnce and clears
    ''' ForceInitialize, so later calls take the lighter branch that passes False.
    ''' </summary>
    Private Sub Initialize()
        If _isInitializing Then
            Return
        End If

        'when step is hit the first time this function is called upon
        Dim theWizard As AppWizard = Wizard
        Me.connections = theWizard.DefaultConnections

        Try
            _isInitializing = True
            If Not IsVisibleOnce Or Me.ForceInitialize Then
                ' UpdateDatabaseList has side effects: it consumes Step2.ConnectionRemoveList and
                ' prunes _tableAddList, so it must run before the control is initialized.
                Dim dbTables As DatabaseTable() = UpdateDatabaseList()
                DatabaseTableSelection.Initialize(theWizard, connections, theWizard.SchemaMgr, True, False, False)

                userDatabaseTableSelection.EnablePages()
                userDatabaseTableSelection.ShowPageWarnings()

                IsVisibleOnce = True
                ForceInitialize = False
                ShouldValidate = True

            Else
                DatabaseTableSelection.Initialize(theWizard, connections, theWizard.SchemaMgr, False, False, False)
            End If
        Finally
            _isInitializing = False
        End Try
    End Sub

    ''' <summary>
    ''' The standard templates come from the selected theme. The defaults differ by mode: editing
    ''' derives them from the standard list alone, while a new app also uses the wizard's
    ''' AISettings. Both lists go to the control, and the previous cursor is restored in Finally.
    ''' </summary>
    Private Sub GetPageTemplateList()
        Dim oldCursor As Cursor = Wizard.Cursor

        Dim designerDefaultRecordAndPanelTemplates() As PanelTemplate
        Try
            Wizard.Cursor = Cursors.WaitCursor
            Dim theWizard As AppWizard = Wizard

            Dim allPageTypes() As PanelTemplate = PanelTemplateManager.GetStandardPageDefinitionTemplates(theWizard.SelectedTheme)

            If designerDefaultRecordAndPanelTemplates Is Nothing Then
                If Not theWizard.CreatingNewApp Then
                    designerDefaultRecordAndPanelTemplates = PanelTemplateManager.GetDesignerDefaultRecordAndPanelTemplates(allPageTypes)
                Else
                    designerDefaultRecordAndPanelTemplates = PanelTemplateManager.GetDesignerDefaultRecordAndPanelTemplatesForNewApp(allPageTypes, theWizard.AISettings)
                End If
            End If

            DatabaseTableSelection.InitializePanelTypes(allPageTypes, designerDefaultRecordAndPanelTemplates, theWizard)
        Finally
            Wizard.Cursor = oldCursor
        End Try
    End Sub

    ''' <summary>
    ''' Returns the same control as userDatabaseTableSelection; the code uses both names for it.
    ''' </summary>
    Friend ReadOnly Property DatabaseTableSelection() As DatabaseTableSelectionAW
        Get
            Return userDatabaseTableSelection
        End Get
    End Property

    ''' <summary>
    ''' Looks a definition up in this order: linked cache, unlinked cache, the schema manager's
    ''' linked definition (then cached as linked), and a live fetch (then cached as unlinked).
    ''' Returns Nothing when the node has no table name, when no source yields a schema, or when any
    ''' step throws. tblNode.Tag must hold a DatabaseTable, since that cast sits outside the Try.
    ''' </summary>
    Friend Function GetOneTableDefinition(ByVal tblNode As TreeNode) As XmlTableDefinition

        Dim tableName As String = DatabaseTableSelection.GetNodeTableName(tblNode)
        If String.IsNullOrEmpty(tableName) Then
            Return Nothing
        End If

        Dim theWizard As AppWizard = Wizard

        Dim dbTable As DatabaseTable = CType(tblNode.Tag, DatabaseTable)

        Dim tableToMan As TableToManage = Nothing
        Dim conn As DatabaseConnection = theWizard.DefaultConnection(dbTable)
        ' The connection returned for the table has its DatabaseName set to the table's database,
        ' so the TableToManage points at the database the table actually lives in.
        conn.DatabaseName = dbTable.DatabaseName
        tableToMan = New TableToManage(dbTable.TableName, conn, False)

        Dim schema As XmlTableDefinition = Nothing

        Dim errorMessages As New List(Of String)
        Try
            ' OnValidateStep builds the same key for the same table, so a definition fetched here
            ' is reused there and the reverse.
            Dim key As String = DatabaseTuningStep.GetTableDefinitionHashkey(tableToMan)
            schema = CType(_linkedTableDefinitionMap(key), XmlTableDefinition)
            If schema Is Nothing Then
                schema = CType(_unlinkedTableDefinitionMap(key), XmlTableDefinition)
            End If

            If schema Is Nothing Then
                schema = theWizard.SchemaMgr.GetCurrentlyLinkedTableDefinition(tableToMan.TableName)
                If schema IsNot Nothing Then
                    SyncLock _linkedTableDefinitionMap
                        _linkedTableDefinitionMap.Add(key, schema)
                    End SyncLock
                End If

                If schema Is Nothing Then
                    schema = ApplicationFunctions.GetTableDefinition(tableToMan.TableName, tableToMan.Connection, True)
                    If schema IsNot Nothing Then
                        SyncLock _unlinkedTableDefinitionMap
                            _unlinkedTableDefinitionMap.Add(key, schema)
                        End SyncLock
                    Else
                        ' Recorded as server.database.table. Only the count of collected messages
                        ' decides the result; their text is not returned.
                        errorMessages.Add(tableToMan.Connection.DatabaseServerDisplayName & "." & tableToMan.Connection.DatabaseName & "." & tableToMan.TableName)
                    End If
                End If
            End If
        Catch e As Exception
            errorMessages.Add(e.Message)
        End Try

        If errorMessages.Count > 0 Then
            Return Nothing
        End If

        Return schema
    End Function

    ''' <summary>
    ''' A failed check sets e.Cancel and clears IsValidated. Most checks stop the step early with a
    ''' dialog, so later checks run only on a selection that passed the earlier ones. A full pass
    ''' ends by clearing ShouldValidate.
    ''' </summary>
    Public Overrides Sub OnValidateStep(ByVal e As CancelEventArgs)
        IsValidated = True

        Dim savedCursor As Object = Wizard.Cursor
        Try
            Wizard.Cursor = Cursors.WaitCursor

            ' Nothing has changed since the last full pass, so the earlier results stand. If the
            ' step was never shown, the lists are emptied so callers read no tables and no pages.
            If Not ShouldValidate Then
                If Not IsVisibleOnce Then
                    _tableProcessList.Clear()
                    _pageTypesPerTable.Clear()
                End If
                Return
            End If

            Dim mf As MainForm = MainForm.Instance
            mf.objMainStatusBar.Text = ""
            Dim ourWizard As AppWizard = Wizard

            ' Validation can run while another step is current, so the control is initialized here
            ' if this step was never shown, or if a forced refresh is pending and this step is not
            ' the current one.
            If (Not IsVisibleOnce) Or (Me.ForceInitialize AndAlso (Me.Name <> ourWizard.CurrentStep.Name)) Then
                Me.Initialize()
            End If

            _tableProcessList.Clear()
            ' Replaced with a fresh list of the tables now checked in the control; the Clear above
            ' only empties the old list object.
            _tableProcessList = Me.GetTablesToMan()

            _pageTypesPerTable.Clear()

            For Each t As TableToManage In _tableProcessList
                Dim tableName As String = t.TableName
                ' Page choices are looked up by table name. The cast needs the stored value to be
                ' a PanelTemplate array or Nothing.
                Dim pages As PanelTemplate() = DirectCast(DatabaseTableSelection.TablePageSelections(tableName), PanelTemplate())

                ' 3/23/07: During the application wizard, the options listed in the page type menu were not being respected, so force an update here.
                If (Not SharedUtils.IsModernFamily(ourWizard.SelectedTheme)) AndAlso (pages IsNot Nothing) Then
                    ' A new array is built only when some templates were dropped. For example, 4
                    ' chosen pages with 1 disabled for the theme give a 3-element array.
                    Dim enabledPages As ArrayList = New ArrayList
                    For Each pt As PanelTemplate In pages
                        If (ourWizard.IsPageTypeEnabledForTheme(pt.DisplayName)) Then
                            enabledPages.Add(pt)
                        End If
                    Next
                    If (enabledPages.Count <> pages.Length) Then
                        pages = DirectCast(enabledPages.ToArray(GetType(PanelTemplate)), PanelTemplate())
                    End If
                End If

                ' Only tables with at least one page are recorded. This Hashtable uses default key
                ' comparison, and the first entry for a name is kept when the name appears twice.
                If (Not IsNothing(pages)) AndAlso (pages.Length > 0) AndAlso (Not _pageTypesPerTable.Contains(tableName)) Then
                    _pageTypesPerTable.Add(tableName, pages)
                End If
            Next

            Dim newErrors As New ArrayList(25)
            Dim tableLimitValue As Integer = LicenseFeatures.GetCurrentLimitValue(LicenseFeatures.LimitType.Tables)

            ' A selection whose tables have no pages counts as an error only when creating a new
            ' app; editing can add tables without pages.
            If _tableProcessList.Count > 0 Then
                If _pageTypesPerTable Is Nothing Then
                    newErrors.Add("Page types are missing.")
                    IsValidated = False
                    e.Cancel = True
                ElseIf ((_pageTypesPerTable.Count = 0) AndAlso (ourWizard.CreatingNewApp)) Then
                    newErrors.Add("There are no page types selected.")
                    IsValidated = False
                    e.Cancel = True
                End If
            End If

            ' A new app must start with at least one table.
            If _tableProcessList.Count = 0 AndAlso ourWizard.CreatingNewApp Then
                newErrors.Add("Please select tables and pages for your application.")
                IsValidated = False
                e.Cancel = True
            ElseIf tableLimitValue > 0 Then
                'Discontinue limiting the number of table in reporting app.
            End If

            ' Multiple databases check for standard edition license
            Dim node As TreeNode = userDatabaseTableSelection.GetFirstCheckedNode(userDatabaseTableSelection.trvAvailableTables.Nodes, True)
            ' This call may set _multipleDBErr on the control. The flag is read and then reset
            ' here, so the next validation starts clean; _tooManytables below works the same way.
            userDatabaseTableSelection.MultipleDatabaseSupportedNew(node)
            If userDatabaseTableSelection._multipleDBErr Then
                userDatabaseTableSelection._multipleDBErr = False 'fix the value as needed.
                Dim multipleDBStr As Object = "Multiple Databases are not allowed in this edition."
                newErrors.Add(multipleDBStr)
                IsValidated = False
                e.Cancel = True
            End If

            'Number of Tables allowed checks for standard edition license
            If userDatabaseTableSelection._tooManytables = True Then
                userDatabaseTableSelection._tooManytables = False 'fix the value as needed.
                ' The limit message is built from the control's count of checked tables.
                Dim numOfTables As String = LicenseFeatures.LimitMessage(LicenseFeatures.LimitType.Tables, userDatabaseTableSelection.CheckedTablesCount)
                newErrors.Add(numOfTables)
                IsValidated = False
                e.Cancel = True
            End If

            If _tableProcessList.Count > 1 Then
                ' now check if there are duplicate tables selected, for instance "Orders" exists twice with different names
                ' since we only check for table names being the same, duplicates would not like the same
                Dim tableNamesChecked As New List(Of String)
                ' optimization detail: check first to only up to Count-2 to avoid comparing last element with itself
                Dim smallerNum As Integer = _tableProcessList.Count - 1
                ' Pairwise scan in which tableNamesChecked stops a name from being reported twice.
                ' For [A, B, A, A], i=0 finds A at j=2 and records it, and i=2 skips A, so one
                ' message results. IsValidated is cleared with the other errors below.
                For i As Integer = 0 To _tableProcessList.Count - 2
                    Dim table As SchemaManagement.TableToManage = CType(_tableProcessList(i), TableToManage)
                    Dim tableName As String = table.TableName

                    'only if we haven't checked a table for dups, then check
                    If Not tableNamesChecked.Contains(tableName) Then
                        ' optimization detail: check only from next item to end since previous have already been compared
                        Dim biggerNum As Integer = i + 1
                        For j As Integer = biggerNum To smallerNum
                            Dim otherTable As SchemaManagement.TableToManage = CType(_tableProcessList(j), TableToManage)
                            If otherTable.TableName = tableName Then
                                ' table was found multiple times in the selection
                                ' check that it has been added to collecting list already, if not add it now with the error
                                tableNamesChecked.Add(tableName)
                                newErrors.Add("Table/View '" & tableName & "' cannot be selected more than once.")
                                e.Cancel = True

                                'break from loop - found a dup table, no need
                                Exit For
                            End If
                        Next
                    End If
                Next
            End If

            ' All errors so far are shown in one box, one per line, and the step stops before any
            ' database access.
            If newErrors.Count > 0 Then
                Dim newMsg As String = ""
                For Each errorItem As String In newErrors
                    Dim errorStr As String = errorItem
                    newMsg &= errorStr & Environment.NewLine
                Next
                MessageBox.Show(newMsg, "Application Wizard", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Logging.Tracking.SaveTrack(myLocation, TrackItem.UserAction.Error, newMsg & " No")
                e.Cancel = True
                IsValidated = False
                Return
            End If

            ' Verify the current number of pages (need to know if max allowed value is exceeded).
            Dim pageLimitValue As Integer = LicenseFeatures.GetCurrentLimitValue(LicenseFeatures.LimitType.Pages)
            ' Page count is the sum of the chosen template arrays plus the estimated report pages.
            ' For example, 3 tables with 2 pages each and 4 estimated report pages give 10, which
            ' is then checked against the licence. The error is only added to newErrors here and
            ' is shown by the e.Cancel block further down.
            If pageLimitValue > 0 Then
                Dim numPages As Integer = 0
                For Each pageTemplate() As PanelTemplate In _pageTypesPerTable.Values
                    numPages += pageTemplate.Length
                Next
                Dim numReportPages As Object = ApplicationFunctions.EstimateNumberOfPages
                numPages += numReportPages
                If Not LicenseFeatures.IsWithinLimit(LicenseFeatures.LimitType.Pages, numPages) Then
                    Dim message As String = LicenseFeatures.LimitMessage(LicenseFeatures.LimitType.Pages, CInt(numReportPages))
                    newErrors.Add((message))
                    IsValidated = False
                    e.Cancel = True
                End If
            End If

            Dim errorMessages As List(Of String) = New List(Of String)
            Dim schemaGetErrMessages As List(Of String) = New List(Of String)
            Dim dtStart As DateTime = System.DateTime.Now
            ' Same lookup order and caching as GetOneTableDefinition. A database name containing
            ' "=" adds a message, but the fetch still goes ahead. A table that cannot be read adds
            ' its server.database text, and an exception also adds its message to errorMessages.
            For Each t As TableToManage In _tableProcessList

                Try     'schemaProvider.GetTableDefinition seems might get a exception or expcetion if any special char in database name 
                    For Each spstr As String In New String() {"="}
                        If t.Connection.DatabaseName.Contains(spstr) = True Then
                            errorMessages.Add("Database name contains special characters.")
                        End If
                    Next

                    Dim key As String = DatabaseTuningStep.GetTableDefinitionHashkey(t)

                    Dim schema As XmlTableDefinition = CType(_linkedTableDefinitionMap(key), XmlTableDefinition)

                    If schema Is Nothing Then
                        schema = CType(_unlinkedTableDefinitionMap(key), XmlTableDefinition)
                    End If

                    If schema Is Nothing Then
                        schema = ourWizard.SchemaMgr.GetCurrentlyLinkedTableDefinition(t.TableName)
                        If schema IsNot Nothing Then
                            SyncLock _linkedTableDefinitionMap
                                _linkedTableDefinitionMap.Add(key, schema)
                            End SyncLock
                        End If

                        If schema Is Nothing Then
                            schema = ApplicationFunctions.GetTableDefinition(t.TableName, t.Connection, True)
                            If schema IsNot Nothing Then
                                SyncLock _unlinkedTableDefinitionMap
                                    _unlinkedTableDefinitionMap.Add(key, schema)
                                End SyncLock
                            Else
                                Dim serverAndDBName As String = t.Connection.DatabaseServerDisplayName
                                ' The database name is appended only when the server display name
                                ' does not already end with it, ignoring case. For example, "srv"
                                ' and "Sales" give "srv.Sales", while "srv.Sales" stays as it is.
                                If Not serverAndDBName.EndsWith(t.Connection.DatabaseName, StringComparison.InvariantCultureIgnoreCase) Then
                                    serverAndDBName &= "." & t.Connection.DatabaseName
                                End If
                                Dim table As String = serverAndDBName & "." & t.TableName
                                schemaGetErrMessages.Add(serverAndDBName)
                            End If
                        End If
                    End If
                Catch ex As Exception
                    Dim serverAndDBName As String = t.Connection.DatabaseServerDisplayName
                    If Not serverAndDBName.EndsWith(t.Connection.DatabaseName, StringComparison.InvariantCultureIgnoreCase) Then
                        serverAndDBName &= "." & t.Connection.DatabaseName
                    End If
                    Dim table As String = serverAndDBName & "." & t.TableName
                    schemaGetErrMessages.Add(serverAndDBName)
                    errorMessages.Add(ex.Message)
                End Try
            Next
            Dim dtEnd As DateTime = System.DateTime.Now

            Dim dtSpan As TimeSpan = dtEnd.Subtract(dtStart)

            ' Shows exception and special-character messages. This dialog and the one below can
            ' both appear in the same validation.
            If errorMessages.Count > 0 Then
                Dim errStr As String
                errStr = "GalvaVik Designer could not access your database because of the following error:" & vbCrLf
                Dim cfmButtons() As String = New String(2) {"OK", "", ""}
                Dim cfmButtonsVar As New ButtonsForOverwriteMessageBox(CType(cfmButtons, String()))
                Dim cfmMessageBox As OverwriteMessageBox = New OverwriteMessageBox(errStr, "", CType(errorMessages, List(Of String)), "Database Access Failed", cfmButtonsVar)
                Tracking.SaveTrack(myLocation, TrackItem.UserAction.Error, "Database Access Failed " & errStr)
                Tracking.SaveTrack(myLocation, TrackItem.UserAction.Error, errorMessages)
                cfmMessageBox.ShowDialog()
                IsValidated = False
                e.Cancel = True
            End If

            ' Lists the server.database entries whose tables could not be read, with the advice
            ' text.
            If schemaGetErrMessages.Count > 0 Then
                Dim errStr As String
                errStr = "GalvaVik Designer could not access these database tables:" & vbCrLf
                Dim solution As String
                solution = "Please verify your database connection and database access permissions."
                Dim cfmButtons() As String = New String(2) {"OK", "", ""}
                Dim cfmButtonsVar As New ButtonsForOverwriteMessageBox(CType(cfmButtons, String()))
                Dim cfmMessageBox As OverwriteMessageBox = New OverwriteMessageBox(errStr, solution, schemaGetErrMessages, "Database Access Failed", cfmButtonsVar)
                Logging.Tracking.SaveTrack(myLocation, TrackItem.UserAction.Error, "Database Access Failed " & errStr & solution)
                Logging.Tracking.SaveTrack(myLocation, TrackItem.UserAction.Error, schemaGetErrMessages)

                cfmMessageBox.ShowDialog()
                IsValidated = False
                e.Cancel = True
            End If

            ' UI Error Reporting
            Wizard.Cursor = Cursors.Default
            ' When any check so far has cancelled, newErrors can only hold the page-limit message,
            ' since earlier errors already returned. It is shown here, and the edit-mode checks
            ' are skipped.
            If e.Cancel Then
                If newErrors.Count > 0 Then
                    Tracking.SaveTrack(myLocation, TrackItem.UserAction.Error, newErrors)
                    WizardUtils.ShowErrors(Wizard.Parent, "Application Wizard", newErrors)
                End If
                Return
            End If


            ' multiDatabaseSupported starts from the licence. In edit mode it is also set True
            ' when the app has no existing tables, since there is then no database to conflict
            ' with.
            Dim hasMultiDatabaseProblem As Boolean = False
            Dim multiDatabaseSupported As Boolean = False

            ' Multiple databases licenses checking.
            If WizardUtils.IsMultipleDatabaseSupported Then
                multiDatabaseSupported = True
            End If

            Dim tablesToManInUse As List(Of String) = New List(Of String)

            ' These checks run only when editing an existing app.
            If (Not ourWizard.CreatingNewApp) Then
                Dim tablesWithWarning As List(Of TableToManage) = New List(Of TableToManage)()

                tablesWithWarning.Clear()
                Dim existingComponents As List(Of XmlTableDefinition) = ourWizard.SchemaMgr.GetCurrentlyLinkedTableDefinitions(False)

                ' Check for multiple databases (need only check tables that are to be added since the existing ones must be in the same database).
                ' In edit mode, we only need to check for multiple database problems for tables that are explicitly added
                '  via the AW. If a table's def does NOT currently exist in the project AND was not deleted by the user,
                '  then it must have been deleted remotely and it will be fixed when the project is saved.

                Dim selectedDB As String = ""
                Dim selectedServer As String = ""
                ' Picks the baseline database: the server comes from the first default connection,
                ' or else from the first existing table. The database is the alphabetically first
                ' one among existing tables on that server. For example, Sales and Archive on that
                ' server give Archive. If no existing table is on that server, the first existing
                ' table's server and database are used.
                If (Not multiDatabaseSupported) Then
                    If Not IsNothing(existingComponents) AndAlso (existingComponents.Count > 0) Then
                        If Not IsNothing(connections) AndAlso (connections.Length > 0) Then
                            selectedServer = connections(0).DatabaseServer
                        Else
                            selectedServer = existingComponents(0).Connection.DatabaseServer
                        End If

                        Dim dbList As List(Of String) = New List(Of String)
                        For Each existingTable As XmlTableDefinition In existingComponents
                            If existingTable.Connection.DatabaseServer = selectedServer Then
                                dbList.Add(existingTable.Connection.DatabaseName)
                            End If
                        Next

                        If dbList.Count > 0 Then
                            dbList.Sort()
                            selectedDB = dbList(0)
                        Else
                            selectedDB = existingComponents(0).Connection.DatabaseName
                            selectedServer = existingComponents(0).Connection.DatabaseServer
                        End If

                    Else
                        multiDatabaseSupported = True
                    End If
                End If

                ' Flags a selected table whose name, ignoring case, matches an existing table on a
                ' different database or server, and adds its display text to newErrors. In
                ' single-database mode, the first selected table outside the baseline sets the
                ' problem flag, and the GoTo skips the rest of the inner loop.
                For Each existingTable As XmlTableDefinition In existingComponents
                    For Each tableToMan As TableToManage In _tableProcessList
                        If ((InvariantUCase(tableToMan.TableName) = InvariantUCase(existingTable.TableName)) AndAlso
                            ((InvariantUCase(tableToMan.Connection.DatabaseName) <> InvariantUCase(existingTable.Connection.DatabaseName)) OrElse
                            (InvariantUCase(tableToMan.Connection.DatabaseServer) <> InvariantUCase(existingTable.Connection.DatabaseServer)))) Then
                            tablesWithWarning.Add(tableToMan)
                            newErrors.Add(TableNamingManager.GetDatabaseAndTableDisplayText(tableToMan.TableName))
                        End If

                        If Not multiDatabaseSupported Then
                            If ((InvariantUCase(tableToMan.Connection.DatabaseName) <> InvariantUCase(selectedDB)) OrElse
                                (InvariantUCase(tableToMan.Connection.DatabaseServer) <> InvariantUCase(selectedServer))) Then
                                hasMultiDatabaseProblem = True
                                GoTo TableLoopEnd
                            End If
                        End If
                    Next
TableLoopEnd:
                    ' Collects the names of existing tables marked InUse, each only once. They
                    ' count toward the table licence below.
                    If Not tablesToManInUse.Contains(existingTable.TableName) AndAlso (existingTable.InUse) Then
                        tablesToManInUse.Add(existingTable.TableName)
                    End If
                Next

                If hasMultiDatabaseProblem Then
                    GalvaVik.Tools.LicenseManager.ShowFeatureMessage(LicenseFeatures.Features.MultipleDB)
                    e.Cancel = True
                    IsValidated = False
                    Return
                End If

                ' newErrors holds only the display texts added above, because any earlier error
                ' would already have returned.
                If tablesWithWarning.Count > 0 Then

                    Dim warningText As String
                    warningText = "You are not allowed to use more than one table with the same name in an application. "
                    warningText &= " The following tables cannot be added to this application:" & Environment.NewLine

                    For Each warningItem As String In newErrors
                        Dim item As String = warningItem
                        warningText &= item & Environment.NewLine
                    Next
                    warningText &= "You must remove these tables before continuing."

                    ' Any result other than OK removes each flagged table from _tableProcessList
                    ' by its first name match and clears it in the control. OK cancels the step so
                    ' the user can deselect the tables.
                    If MessageBox.Show(warningText, "Application Wizard", MessageBoxButtons.OK, MessageBoxIcon.Exclamation) <> System.Windows.Forms.DialogResult.OK Then
                        Logging.Tracking.SaveTrack(myLocation, TrackItem.UserAction.Error, warningText & " OK")
                        For Each tableToDeselect As TableToManage In tablesWithWarning
                            Dim found As Boolean = False
                            Dim index As Integer
                            For index = 0 To _tableProcessList.Count - 1
                                If (CType(_tableProcessList(index), TableToManage)).TableName = tableToDeselect.TableName Then
                                    found = True
                                    Exit For
                                End If
                            Next

                            If (found) Then
                                _tableProcessList.RemoveAt(index)
                            End If
                        Next

                        DatabaseTableSelection.ClearSelections(tablesWithWarning.ToArray)
                    Else
                        Logging.Tracking.SaveTrack(myLocation, TrackItem.UserAction.Error, warningText & " No")
                        e.Cancel = True
                        IsValidated = False
                        Return
                    End If
                End If
            End If

            ' Check the current number of tables (i.e. the tables to add, compared with the license).
            If LicenseFeatures.DoesLimitApply(LicenseFeatures.LimitType.Tables) Then
                Dim tablesInUseAfterBuilding As ArrayList = GetTableProcessList()
                If tablesInUseAfterBuilding.Count > 0 Then
                    Dim databaseName As String = CType(tablesInUseAfterBuilding(0), TableToManage).Connection.DatabaseName
                    Dim serverName As String = CType(tablesInUseAfterBuilding(0), TableToManage).Connection.DatabaseServer
                    Dim tablesDefinitions As List(Of XmlTableDefinition) = GetTableDefinition(GetTablesToMan(databaseName, serverName).ToArray(GetType(TableToManage)))
                    For Each t As TableToManage In tablesInUseAfterBuilding
                        If Not tablesToManInUse.Contains(t.TableName) Then
                            tablesToManInUse.Add(t.TableName)
                        End If
                    Next
                    If Not LicenseFeatures.IsWithinLimit(LicenseFeatures.LimitType.Tables, tablesToManInUse.Count) Then
                        MessageBox.Show(LicenseFeatures.LimitMessage(LicenseFeatures.LimitType.Tables, tablesToManInUse.Count), "Table Selection", MessageBoxButtons.OK)
                        e.Cancel = True
                        IsValidated = False
                        Return
                    End If
                End If
            End If

            ' Reached only after every check passes; until the selection changes or the step is
            ' shown again, later validations take the early return.
            ShouldValidate = False
        Finally
            ' The cursor is restored even on the early returns above.
            Wizard.Cursor = CType(savedCursor, Cursor)
        End Try
    End Sub

    ''' <summary>
    ''' Walks up fkTablesLookUp, a table-to-parents map, adding the table and each parent in turn.
    ''' For example, A→[B], B→[C], C→[] gives [A, B, C]. The Contains checks stop loops on cyclic
    ''' keys. Each visited table must be a key in the map, because Item throws KeyNotFoundException
    ''' for a missing key.
    ''' </summary>
    Private Sub GetAncestorTablesAndMySelf(ByVal table As String, ByVal fkTablesLookUp As Dictionary(Of String, List(Of String)), ByRef ancestorList As List(Of String))
        If table = "" AndAlso fkTablesLookUp.ContainsKey(table) Then
            Return
        End If
        If (Not ancestorList.Contains(table)) Then
            ancestorList.Add(table)
        End If
        Dim parentList As List(Of String) = fkTablesLookUp.Item(table)
        For Each parentTable As String In parentList
            If (Not ancestorList.Contains(parentTable)) Then
                ancestorList.Add(parentTable)
                GetAncestorTablesAndMySelf(parentTable, fkTablesLookUp, ancestorList)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Prefers the shared SchemaMgr's linked definition and falls back to
    ''' SchemaLookup.GetTableSchema. Tables with no schema are left out, so the result can be
    ''' shorter than the input. The step's caches are not used here.
    ''' </summary>
    Private Function GetTableDefinition(ByVal tablesToMan As TableToManage()) As List(Of XmlTableDefinition)
        Dim schemaList As New List(Of XmlTableDefinition)
        For Each tableToMan As TableToManage In tablesToMan
            Dim schema As XmlTableDefinition = Nothing
            If (SchemaManagement.Common.SchemaMgr IsNot Nothing) Then
                schema = SchemaManagement.Common.SchemaMgr.GetCurrentlyLinkedTableDefinition(tableToMan.TableName)
            End If
            If schema Is Nothing Then
                schema = SchemaLookup.GetTableSchema(tableToMan.TableName, tableToMan.Connection, False)
            End If
            If (schema IsNot Nothing) Then
                schemaList.Add(schema)
            End If
        Next
        Return schemaList
    End Function

    Protected Friend Overrides Sub HandleProcessingDone(ByVal success As Boolean, ByVal errors As ArrayList)
        Dim theWizard As AppWizard = Wizard
        ' On failure, scanned tables are cleared, and any exception from this cleanup is swallowed
        ' so the rest of the handler still runs.
        If (Not success) Then
            Try
                Dim connections() As DatabaseConnection = theWizard.DefaultConnections
                theWizard.SchemaMgr.ClearScannedTables()
                Dim tables As ArrayList = GetTablesToMan(False)
            Catch ex As Exception

            End Try
        End If

        ' Status callbacks are detached before the base handler runs; PredefinedMgr's callback is
        ' detached only in edit mode.
        theWizard.SchemaMgr.ReportStatusProc = Nothing
        If theWizard.BuildMode = AppWizard.EditMode.EditAppliction Then
            theWizard.PredefinedMgr.ReportStatusProc = Nothing
        End If
        MyBase.HandleProcessingDone(success, errors)
    End Sub

    ''' <summary>
    ''' _tableAddList and _tableRemoveList hold pending DatabaseTable changes that
    ''' UpdateDatabaseList applies. _tableProcessList holds the TableToManage items built by
    ''' OnValidateStep, and _pageTypesPerTable maps table names to PanelTemplate arrays.
    ''' </summary>
    Private _tableAddList As New ArrayList
    Private _tableRemoveList As New ArrayList
    Private _tableProcessList As New ArrayList
    Private _pageTypesPerTable As New Hashtable

    'Get given database's tables
    Private Function GetTablesToMan(ByVal databaseName As String, ByVal severName As String) As ArrayList
        Dim tablesToMan As New ArrayList(25)
        Dim theWizard As AppWizard = Wizard
        Dim tables As DatabaseTable() = GetTables(databaseName, severName)
        For Each table As DatabaseTable In tables
            Dim conn As DatabaseConnection = Nothing
            conn = theWizard.DefaultConnection(table)
            conn.DatabaseName = table.DatabaseName
            Dim tableToMan As New TableToManage(table.TableName, conn, False)
            tablesToMan.Add(tableToMan)
        Next
        Return tablesToMan
    End Function


    ''' <summary>
    ''' With allTables True it takes every table from the selected connection; otherwise it takes
    ''' only the checked ones. It returns an empty list when the control gives Nothing.
    ''' </summary>
    Friend Function GetTablesToMan(Optional ByVal allTables As Boolean = False) As ArrayList
        Dim tablesToMan As New ArrayList(25)
        Dim theWizard As AppWizard = Wizard
        Dim tables As DatabaseTable()
        If allTables Then
            tables = Me.userDatabaseTableSelection.GetAllTablesFromSelectedDatabaeConnection()
        Else
            tables = userDatabaseTableSelection.GetSelectedTablesNew
        End If

        If Not IsNothing(tables) Then
            For Each table As DatabaseTable In tables
                Dim conn As DatabaseConnection = Nothing
                conn = theWizard.DefaultConnection(table)
                conn.DatabaseName = table.DatabaseName
                Dim tableToMan As New TableToManage(table.TableName, conn, False)
                tablesToMan.Add(tableToMan)
            Next
        End If
        Return tablesToMan
    End Function

    Private Function GetTables(ByVal databaseName As String, ByVal severName As String) As DatabaseTable()
        Return userDatabaseTableSelection.GetTables(databaseName, severName)
    End Function

    ''' <summary>
    ''' Changes to all entities, connections or servers raised by another sender mark the wizard for
    ''' reinitializing. Changes this step raises itself are ignored.
    ''' </summary>
    Protected Overrides Function ShouldEntityChangeForceReinitalize(ByVal sender As Object, ByVal e As EntityChangeEventArgs) As Boolean
        If (sender IsNot Me) Then
            Select Case (e.Type)
                Case EntityChangeEventArgs.EntityType.All, EntityChangeEventArgs.EntityType.DBConnection, EntityChangeEventArgs.EntityType.DBServer
                    Dim theWizard As AppWizard = Wizard
                    theWizard.ShouldReinitialize = True
                    Return True
            End Select
        End If

        Return False
    End Function

    ''' <summary>
    ''' Enter acts as Next, and the key is marked handled so it is not processed further.
    ''' </summary>
    Friend Sub GenericEnterHandler(ByVal sender As Object, ByVal e As KeyEventArgs) Handles MyBase.KeyDown
        If (e.KeyCode = Keys.Enter) Then
            Me.OnNext()
            e.Handled = True
        End If
    End Sub
    ''' <summary>
    ''' Exposes ClearTableToBeRemoveListSub as a delegate; the AutoResetEvent passed in is signalled
    ''' once both lists are empty, so a waiting thread can continue.
    ''' </summary>
    Public Delegate Sub ClearTableToBeRemoveListDelegate(ByRef done As System.Threading.AutoResetEvent)
    Friend ReadOnly Property ClearTableToBeRemoveList() As ClearTableToBeRemoveListDelegate
        Get
            Return AddressOf ClearTableToBeRemoveListSub
        End Get
    End Property

    Private Sub ClearTableToBeRemoveListSub(ByRef done As System.Threading.AutoResetEvent)
        _tableAddList.Clear()
        _tableRemoveList.Clear()
        done.Set()
    End Sub

    ''' <summary>
    ''' Starts from the app's current tables in edit mode, or an empty list for a new app. It drops
    ''' pending adds whose server is in Step2.ConnectionRemoveList, which is then set to Nothing so
    ''' it is used only once. It skips adds that already exist, removes entries matching
    ''' _tableRemoveList, and appends the rest. For example, [A, B] with remove [B] and adds [C, A]
    ''' gives [A, C].
    ''' </summary>
    Private Function UpdateDatabaseList() As DatabaseTable()
        Dim theWizard As AppWizard = Wizard
        Dim dbTables() As DatabaseTable
        If (theWizard.BuildMode = AppWizard.EditMode.EditAppliction) Then
            dbTables = theWizard.PredefinedMgr.GetSelectedDatabaseTables(theWizard.SchemaMgr)
        Else
            Dim list As ArrayList = New ArrayList
            dbTables = CType(list.ToArray(GetType(DatabaseTable)), GalvaVik.Designer.DatabaseTable())
        End If
        Dim removeQueue As ArrayList = New ArrayList
        Dim addQueue As ArrayList = New ArrayList
        Dim conRemoveList As ArrayList = theWizard.Step2.ConnectionRemoveList
        For Each tbl As DatabaseTable In Me._tableAddList
            For Each conn As String In conRemoveList
                If tbl.DatabaseServer = conn Then
                    removeQueue.Add(tbl)
                End If
            Next
        Next
        theWizard.Step2.ConnectionRemoveList = Nothing
        For Each t As DatabaseTable In removeQueue
            Me._tableAddList.Remove(t)
        Next

        For Each tbl As DatabaseTable In _tableAddList
            Dim dupe As Boolean = False
            For Each componentTable As DatabaseTable In dbTables
                ' A table counts as present only when server, database, name and alias all match.
                If componentTable.DatabaseServer = tbl.DatabaseServer AndAlso _
                   componentTable.DatabaseName = tbl.DatabaseName AndAlso _
                   componentTable.TableName = tbl.TableName AndAlso _
                   componentTable.TableAlias = tbl.TableAlias Then
                    dupe = True
                    Exit For
                End If
            Next
            If Not dupe Then
                addQueue.Add(tbl)
            End If
        Next

        Dim returnArray As DatabaseTable()
        Dim returnList As ArrayList = New ArrayList

        For Each sDTable As DatabaseTable In dbTables
            returnList.Add(sDTable)
        Next

        removeQueue = New ArrayList

        ' Each pending removal drops only the first matching entry.
        For Each tTable As DatabaseTable In _tableRemoveList
            For Each aTable As DatabaseTable In returnList
                If (aTable.DatabaseServer = tTable.DatabaseServer AndAlso _
                              aTable.DatabaseName = tTable.DatabaseName AndAlso _
                              aTable.TableName = tTable.TableName AndAlso _
                              aTable.TableAlias = tTable.TableAlias) Then
                    removeQueue.Add(aTable)
                    Exit For
                End If
            Next
        Next

        For Each t As DatabaseTable In removeQueue
            returnList.Remove(t)
        Next

        returnList.AddRange(addQueue)
        returnArray = CType(returnList.ToArray(GetType(DatabaseTable)), GalvaVik.Designer.DatabaseTable())

        Return returnArray

    End Function

    Public Delegate Sub TableRemoveDoneDelegate(ByRef done As System.Threading.AutoResetEvent)

    Friend ReadOnly Property TableRemoveListIsFinalized() As TableRemoveDoneDelegate
        Get
            Return AddressOf TableRemoveListIsFinalizedSub
        End Get
    End Property

    ''' <summary>
    ''' Clears only the add list; the remove list stays readable through GetTableToBeRemoveList. The
    ''' event is signalled afterwards.
    ''' </summary>
    Private Sub TableRemoveListIsFinalizedSub(ByRef done As System.Threading.AutoResetEvent)
        _tableAddList.Clear()
        done.Set()
    End Sub

    ''' <summary>
    ''' Returns a shallow copy, so callers can change the list without touching the step's own list;
    ''' the elements are shared.
    ''' </summary>
    Friend Function GetTableToBeRemoveList() As ArrayList
        Dim rList As New ArrayList(_tableRemoveList)
        Return rList
    End Function

    ''' <summary>
    ''' Same content as GetTableProcessList: a shallow copy of the tables from the last validation.
    ''' </summary>
    Friend Function GetTableListedOnTheRightTree() As ArrayList
        Dim list As ArrayList = New ArrayList(_tableProcessList)
        Return list
    End Function

    Friend Function GetTableProcessList() As ArrayList
        Dim list As ArrayList = New ArrayList(_tableProcessList)
        Return list
    End Function

    ''' <summary>
    ''' Returns the live Hashtable rather than a copy, so a caller's changes affect what the step
    ''' itself reads.
    ''' </summary>
    Friend Function GetPagesPerTableToBuild() As Hashtable
        Return _pageTypesPerTable
    End Function

    ''' <summary>
    ''' Any change to the selection forces the next validation to run every check.
    ''' </summary>
    Private Sub TablesChanging() Handles userDatabaseTableSelection.TablesSelectionChanging
        ShouldValidate = True

        Dim theWizard As AppWizard = Wizard

    End Sub

    ''' <summary>
    ''' Empties both definition caches, so the next lookups fetch definitions again from the schema
    ''' manager or the database.
    ''' </summary>
    Friend Sub clearKeysList()
        _unlinkedTableDefinitionMap.Clear()
        _linkedTableDefinitionMap.Clear()
    End Sub
End Class
End Namespace
