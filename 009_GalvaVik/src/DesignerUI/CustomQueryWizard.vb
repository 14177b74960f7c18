' Runs a four-step query wizard (database server, FROM tables, SELECT fields, WHERE clause) that
' creates or edits a named query kept on the shared PageBuilderWizardDialog instance. The
' constructor stores the query name on that dialog and hooks LoadSteps, whose handler builds the
' steps, chains them in order and marks the last one created as the finish step.
' InitializeWizardStructures reads the stored name to load connections and then refills the
' dialog's table, column and virtual-key lists from the linked table definition. On Finish, steps
' are validated in order until one cancels; only if none does are the connection saved, the query
' written and the WHERE step's query definition updated.
Imports System.ComponentModel
Imports System.Windows.Forms
Imports BaseClasses.Utils
Imports GalvaVik.Designer
Imports GalvaVik.DesignerUI.Main

Imports GalvaVik.DesignerUI.DragDrop
Imports GalvaVik.DesignerUI.Controls
Imports GalvaVik.DesignerUI.Metadata
Imports GalvaVik.Designer.Cdf.Generated
Imports GalvaVik.Designer.Cdf.ComponentDefinitionTypes
Imports GalvaVik.Designer.SchemaManagement
Imports GalvaVik.Designer.Tbf

Namespace DesignerUI
Partial Class CustomQueryWizard

    ''' <summary>
    ''' The startingStepName argument plays no part here: the start step is chosen from isEditMode
    ''' alone. Any exception goes to HandleException, so construction never throws and the wizard
    ''' may be left partly set up.
    ''' </summary>
    Friend Sub New(ByVal isEditMode As Boolean, startingStepName As String, qryName As String)
        MyBase.New(isEditMode)

        Try
            InitializeComponent()
            FirstStepName = DatabaseServerStepName

            ' load the steps
            ' add a hidden handler to this event so that we can load the wizard steps on demand when
            ' initializing the base wizard form
            AddHandler LoadSteps, AddressOf OnLoadSteps
            ' An existing query opens on the WHERE step; a new one starts at table selection,
            ' after the database server step.
            If isEditMode Then
                _startingStepName = QueryStepName
            Else
                _startingStepName = TablesStepName
            End If
            ' Fix a bug reported by customers: when the dialog loaded again , load the query properly when in Edit mode. 
            PageBuilderWizardDialog.Instance.QueryName = qryName

            'The Finish button in the PBW doesn't have an accelerator, set it so that we can
            'finish using the keyboard.
            If finish.Text = "Finish" Then
                finish.Text = "&Finish"
            End If

            HideVideoButton()

        Catch ex As Exception
            PagePropertiesPageUtils.HandleException(ex)
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Hides the video button and shifts help, cancel, finish, next and back one slot each, with
    ''' each taking the position its neighbour had, so the gap closes.
    ''' </summary>
    Private Sub HideVideoButton()
        video.Visible = False
        Dim start As Point = video.Location
        ' All original positions are captured before any move, because each assignment below
        ' overwrites a location that the next button still needs.
        Dim helpLocation As Point = help.Location
        Dim cancelLocation As Point = cancel.Location
        Dim finishLocation As Point = finish.Location
        Dim nextLocation As Point = [next].Location
        Dim backLocation As Point = back.Location

        help.Location = video.Location
        cancel.Location = helpLocation
        finish.Location = cancelLocation
        [next].Location = finishLocation
        back.Location = nextLocation


    End Sub

    ''' <summary>
    ''' Raised by the base wizard through the handler added in the constructor, so steps are built
    ''' on demand rather than at construction.
    ''' </summary>
    Friend Sub OnLoadSteps(ByVal sender As Object, ByVal e As EventArgs)
        Dim themeImage As System.Drawing.Image = MainForm.LoadImageResource("ThemeSelection.gif")
        Dim disabledThemeImage As System.Drawing.Image = MainForm.LoadImageResource("ThemeSelectionDisabled.gif")
        Dim databaseImage As System.Drawing.Image = MainForm.LoadImageResource("DatabaseSelection.gif")
        Dim disabledDatabaseImage As System.Drawing.Image = MainForm.LoadImageResource("DatabaseSelectionDisabled.gif")
        Dim tableImage As System.Drawing.Image = MainForm.LoadImageResource("TableSelection.gif")
        Dim disabledTableImage As System.Drawing.Image = MainForm.LoadImageResource("TableSelectionDisabled.gif")
        Dim fieldsImage As System.Drawing.Image = MainForm.LoadImageResource("fields.gif")
        Dim disabledFieldsImage As System.Drawing.Image = MainForm.LoadImageResource("fieldsDisabled.gif")
        Dim queryImage As System.Drawing.Image = MainForm.LoadImageResource("panelwizard_query.png")
        Dim disabledQueryImage As System.Drawing.Image = MainForm.LoadImageResource("panelwizard_queryDisabled.jpg")
        Dim finishImage As System.Drawing.Image = MainForm.LoadImageResource("FinishStep.gif")
        Dim disabledFinishImage As System.Drawing.Image = MainForm.LoadImageResource("FinishStepDisabled.gif")

        Dim editMode As Boolean = Me.IsEditMode

        ' Enter advances to the next step and Escape cancels the dialog.
        PageBuilderWizardDialog.Instance.AcceptButton = [next]
        PageBuilderWizardDialog.Instance.CancelButton = cancel

        ' The first step created gets an empty PreviousStep. prevStep only tracks steps created in
        ' this call, so steps that already exist are not relinked.
        Dim prevStepName As String = ""
        Dim prevStep As PageBuilderBaseWizardStep = Nothing
        ' Each step is created only when its field is Nothing, so raising LoadSteps again adds no
        ' duplicate steps. On a first call, all four are created and linked: database server,
        ' tables, fields, query.
        If _databaseServerStep Is Nothing Then
            _databaseServerStep = New PageBuilderDatabaseServerStep
            Me.AddStep(PageBuilderBaseWizard.DatabaseServerStepName, _databaseServerStep, databaseImage, disabledDatabaseImage, "Database Server", editMode)
            If Not IsNothing(prevStep) Then
                prevStep.NextStep = PageBuilderBaseWizard.DatabaseServerStepName
            End If
            _databaseServerStep.PreviousStep = prevStepName
            prevStepName = PageBuilderBaseWizard.DatabaseServerStepName
            prevStep = _databaseServerStep
        End If

        If _tableStep Is Nothing Then
            _tableStep = New TablesStep
            _tableStep.StepDescriptionText = "Select the database tables to be included in this query."
            Me.AddStep(PageBuilderBaseWizard.TablesStepName, _tableStep, tableImage, disabledTableImage, "FROM", editMode)
            If Not IsNothing(prevStep) Then
                prevStep.NextStep = PageBuilderBaseWizard.TablesStepName
            End If
            _tableStep.PreviousStep = prevStepName
            prevStepName = PageBuilderBaseWizard.TablesStepName
            prevStep = _tableStep
        End If

        If _fieldsStep Is Nothing Then
            _fieldsStep = New FieldStep

            _fieldsStep.StepDescriptionText = "Select the fields in the query."
            Me.AddStep(PageBuilderBaseWizard.FieldStepName, _fieldsStep, fieldsImage, disabledFieldsImage, "SELECT", editMode)
            If Not IsNothing(prevStep) Then
                prevStep.NextStep = PageBuilderBaseWizard.FieldStepName
            End If
            _fieldsStep.PreviousStep = prevStepName
            prevStepName = PageBuilderBaseWizard.FieldStepName
            prevStep = _fieldsStep

        End If

        If _queryStep Is Nothing Then
            _queryStep = New QueryStep

            _queryStep.StepDescriptionText = "       Add where clause of the query."
            Me.AddStep(PageBuilderBaseWizard.QueryStepName, _queryStep, queryImage, disabledQueryImage, "WHERE", editMode)
            If Not IsNothing(prevStep) Then
                prevStep.NextStep = PageBuilderBaseWizard.QueryStepName
            End If
            _queryStep.PreviousStep = prevStepName
            prevStepName = PageBuilderBaseWizard.QueryStepName
            prevStep = _queryStep

        End If

        ' The last step created has no next step and carries the Finish action. On a first call,
        ' that is the query step. When no step was created, the existing links are left unchanged.
        If Not IsNothing(prevStep) Then
            prevStep.NextStep = ""
            prevStep.IsFinish = True
        End If

        ' An existing query already has all its parts, so the user may jump straight to any step.
        If Me.IsEditMode Then
            Me.EnableAllSteps(True)
        End If

    End Sub

    ''' <summary>
    ''' Steps run in the fixed order database server, tables, fields, query. The first one that sets
    ''' Cancel is shown to the user, and the steps after it are not validated.
    ''' </summary>
    Protected Overrides Sub ValidateWizardSteps(ByRef e As System.ComponentModel.CancelEventArgs)
        Dim wizardSteps() As PageBuilderBaseWizardStep = New PageBuilderBaseWizardStep() {_databaseServerStep, _tableStep, _fieldsStep, _queryStep}

        For Each [step] As PageBuilderBaseWizardStep In wizardSteps
            [step].OnValidateStep(e)

            If e.Cancel Then
                JumpToStep([step])
                Exit For
            End If

        Next
    End Sub

    ''' <summary>
    ''' The query name set in the constructor picks the connection and the table definition.
    ''' InitializeDBTablesAndFields loads nothing when the dialog has no CurrentDBConnection, so it
    ''' runs after the connection setup.
    ''' </summary>
    Friend Overrides Sub InitializeWizardStructures()
        InitializeDBConnections(PageBuilderWizardDialog.Instance.QueryName)
        InitializeDBTablesAndFields()
    End Sub

    Protected Overrides Function GetTableProps(ByVal tableName As String) As TablePropertiesList

    End Function

    ''' <summary>
    ''' Rebuilds the dialog's shared table and column state from the table definition currently
    ''' linked to the query name. The lists are reset first, so an early exit leaves them empty.
    ''' </summary>
    Friend Sub InitializeDBTablesAndFields()
        With PageBuilderWizardDialog.Instance
            .RequiredButUnselectedColumns = New ArrayList
            .VPKColumns = New ArrayList

            .DBTables.Clear()
            .AdditionalDBTables.Clear()
            .ColumnDefs = New ArrayList
            .IncomingTableWasVirtual = False
            Dim nq As XmlTableDefinition
            Dim nqName As String = ""
            nqName = PageBuilderWizardDialog.Instance.QueryName


            If Not IsNothing(.CurrentDBConnection) Then

                ' Get the table definition.

                If IsNothing(.SchemaManager.GetCurrentlyLinkedTableDefinition(nqName, .CurrentDBConnection.ConnectionName, Nothing)) Then
                    Exit Sub
                End If
                ' When the name is empty, the column loop below works on whatever TableDefinition
                ' the dialog already holds.
                If nqName <> "" Then
                    .IncomingTableName = nqName
                    nq = .SchemaManager.GetCurrentlyLinkedTableDefinition(nqName, .CurrentDBConnection.ConnectionName, Nothing)
                    If Not nq Is Nothing Then
                        .TableDefinition = nq
                        ' For a virtual table (a saved query), each joined alias other than the
                        ' primary table is resolved to its base table. It is then registered by
                        ' alias, so column lookups by TableAliasName can find it.
                        If .TableDefinition.Type = Definition.TABLETYPES.VIRTUAL Then
                            Dim q As QueryDefinition = TableDefinitionRoutines.GetQueryDefinitionFromXmlStr(.TableDefinition.GetQueryDefinition)
                            For Each sAlias As String In q.GetAllTableAliases().Keys
                                ' The alias is compared with the table name case-insensitively, so
                                ' the primary table is never added here.
                                If Not StringUtils.InvariantLCase(sAlias) = StringUtils.InvariantLCase(nq.TableName) Then ' if not primary table
                                    Dim baseName As String = q.GetAllTableAliases()(sAlias).ToString
                                    Dim t As XmlTableDefinition = ApplicationFunctions.GetTableDefinition(baseName, .CurrentDBConnection.ConnectionName, False)
                                    Dim db As New DatabaseTable(.TableDefinition.Connection.DatabaseServer, .TableDefinition.Connection.DatabaseServerDisplayName, .TableDefinition.Connection.DatabaseName, sAlias, baseName, t.Type)
                                    .AddTableName(db.TableAlias, db)

                                End If
                            Next
                            .IncomingTableWasVirtual = True
                            .QueryName = .TableDefinition.TableName

                            For Each col As ColumnDefinition In nq.GetColumns
                                ' Only columns marked as virtual primary keys, whose alias maps to
                                ' a registered table, are recorded with the base table name,
                                ' display name and alias.
                                If col.VirtualPrimayKey Then
                                    Dim dbb As DatabaseTable = CType(.DBTables(col.TableAliasName), DatabaseTable)
                                    If Not dbb Is Nothing Then
                                        .AddVPKColumn(dbb.TableName, col.DisplayName, col.TableAliasName)

                                    End If

                                End If
                            Next
                        End If
                    End If
                End If
                ' Only columns whose alias is a registered table become column definitions, so
                ' primary-table columns are skipped unless that alias was added to DBTables.
                For Each col As ColumnDefinition In .TableDefinition.GetColumns
                    If .DBTables.ContainsKey(col.TableAliasName) Then
                        Dim dbb As DatabaseTable = CType(.DBTables(col.TableAliasName), DatabaseTable)
                        .InsertColumnDef(PageBuilderWizardDialog.Instance.QueryName, col.DisplayName, "", -1, SQLOperationType.None, col.TableAliasName)

                    End If
                Next
                .QueryDef = TableDefinitionRoutines.GetQueryDefinitionFromXmlStr(.TableDefinition.GetQueryDefinition)
            End If
        End With
    End Sub

    ''' <summary>
    ''' The wait cursor is restored in Finally on every path. That includes a cancelled validation
    ''' and exceptions from the save calls, which are not caught here.
    ''' </summary>
    Protected Overrides Sub OnFinishClicked(ByVal e As System.EventArgs)

        Try
            Me.Cursor = Cursors.WaitCursor
            PageBuilderWizardDialog.Instance.LastWizardStepNameShownToUser = CType(Me.GetCurrentStep(), Control).Name
            ' If the current step is the last step in this wizard (and usually, it would be because the 
            ' finish button should have been enabled on the viewed step), close the dialog.


            Dim args As New System.ComponentModel.CancelEventArgs
            Try
                ValidateWizardSteps(args)
            Catch ex As Exception
                PagePropertiesPageUtils.HandleException(ex)
                ' A validation exception counts as a cancel, so nothing is saved.
                args.Cancel = True
            End Try

            If args.Cancel Then
                ' DialogResult None keeps the dialog open on the step that failed.
                PageBuilderWizardDialog.Instance.DialogResult = DialogResult.None
                Return
            End If

            SetTableDefinitionAndSchemaManager()

            PageBuilderWizardDialog.Instance.SaveNewDatabaseConnection(PageBuilderWizardDialog.Instance.CurrentDBConnection)
            CreateOrUpdateQuery()

            If IsEditMode Then
                CreateOrUpdateQuery()
            End If
            _queryStep.UpdateQueryDef()
            SaveSizeAndLocation()

        Finally
            Me.Cursor = Cursors.Default
        End Try

    End Sub

    ''' <summary>
    ''' Deletes from nq each column with no entry in aliasColumnList. Aliases match in any case, but
    ''' display names must match exactly. With a list holding (t1, Name): T1.Name is kept, while
    ''' t1.name and t2.Name are deleted. An empty list deletes all columns.
    ''' </summary>
    Protected Overrides Sub RemoveColumnsFromQuery(ByVal aliasColumnList As ArrayList, ByVal nq As XmlTableDefinition)
        Dim b As Boolean
        Dim definedInQuery As AliasColumnDefinition
        For Each columnDef In nq.GetColumns
            b = False
            For Each sortColTab In aliasColumnList
                ' if the query definition contains the table name
                definedInQuery = CType(sortColTab, AliasColumnDefinition)
                If StringUtils.InvariantUCase(definedInQuery.TableAliasName) = StringUtils.InvariantUCase(columnDef.TableAliasName) Then
                    If definedInQuery.DisplayName = columnDef.DisplayName Then
                        b = True
                        Exit For
                    End If
                End If
            Next
            If Not b Then nq.DeleteColumn(columnDef)
        Next
    End Sub

    ''' <summary>
    ''' The query step's name is the only one passed, so it is the sole optional breadcrumb this
    ''' wizard can offer.
    ''' </summary>
    Friend Overrides Function GetOptionalStepBreadcrumbs() As System.Collections.ArrayList
        Dim list As New ArrayList()

        AddBreadCrumbIfExisting(QueryStepName, list)

        Return list
    End Function

End Class
End Namespace
