' Runs a multi-step wizard that edits the query of one control in a page definition: its database
' connection, FROM table, up to two join paths, the selected fields, a TOP limit, WHERE settings
' and ORDER BY. When the base wizard raises LoadSteps, InitializeMasterList creates every step
' object. UpdateJoinEnabling, UpdateTOPAndWHEREEnabling and UpdateOrderByEnabling then rewire the
' steps' NextStep and PreviousStep links so that steps which do not apply are skipped.
' InitializeWizardStructures copies the control's stored definition into the shared state of
' PageBuilderWizardDialog.Instance, which the steps edit: tables, column definitions, TOP, sort
' orders, cluster and parent or child key. On Finish, PrepareForFinishStep writes that state back
' into CurrentControlCBF as Joins, Selects, Top and Cluster. OnFinishClicked then realigns a
' paired chart, stores the control in PageCBF, and saves and records an undo step when the page
' XML changed and writing is allowed.
Imports System.IO
Imports GalvaVik.DesignerUI.PageBuilder
Imports GalvaVik.DesignerUI.Main

Imports TSWizards

Imports GalvaVik.Designer
Imports GalvaVik.Designer.SchemaManagement
Imports GalvaVik.Designer.Cdf
Imports GalvaVik.DesignerUI.BlockEditor

Imports System.Windows.Forms.DataVisualization


Namespace DesignerUI

Partial Friend Class QueryWizard

#Region " Class Variables "

    ''' <summary>
    ''' Each step has an enabled image and a disabled image. The pairs are loaded when the wizard
    ''' instance is created and handed out by StepEnableImg and StepDisableImg. Both join steps
    ''' share the imgJoin pair, and the show step uses imgShow.
    ''' </summary>
    Private imgDBServer As System.Drawing.Image = MainForm.LoadImageResource("DatabaseSelection.gif")
    Private imgDBServerDisabled As System.Drawing.Image = MainForm.LoadImageResource("DatabaseSelectionDisabled.gif")

    Private imgTables As System.Drawing.Image = MainForm.LoadImageResource("TableSelection.gif")
    Private imgTablesDisabled As System.Drawing.Image = MainForm.LoadImageResource("TableSelectionDisabled.gif")

    Private imgJoin As System.Drawing.Image = MainForm.LoadImageResource("SumsCountsJoins.png")
    Private imgJoinDisabled As System.Drawing.Image = MainForm.LoadImageResource("SumsCountsJoinsDisabled.png")

    Private imgFields As System.Drawing.Image = MainForm.LoadImageResource("fields.gif")
    Private imgFieldsDisabled As System.Drawing.Image = MainForm.LoadImageResource("fieldsDisabled.gif")

    Private imgQuery As System.Drawing.Image = MainForm.LoadImageResource("panelwizard_query.png")
    Private imgQueryDisabled As System.Drawing.Image = MainForm.LoadImageResource("panelwizard_queryDisabled.jpg")

    Private imgButtons As System.Drawing.Image = MainForm.LoadImageResource("panelwizard_button.png")
    Private imgButtonsDisabled As System.Drawing.Image = MainForm.LoadImageResource("panelwizard_buttonDisabled.jpg")

    Private imgSearch As System.Drawing.Image = MainForm.LoadImageResource("find.png")
    Private imgSearchDisabled As System.Drawing.Image = MainForm.LoadImageResource("findDisabled.jpg")

    Private imgFilter As System.Drawing.Image = MainForm.LoadImageResource("funnel.png")
    Private imgFilterDisabled As System.Drawing.Image = MainForm.LoadImageResource("funnelDisabled.jpg")

    Private imgOrderBy As System.Drawing.Image = MainForm.LoadImageResource("sort_descending.png")
    Private imgOrderByDisabled As System.Drawing.Image = MainForm.LoadImageResource("sort_descendingDisabled.jpg")

    Private imgTotals As System.Drawing.Image = MainForm.LoadImageResource("tablewizard_totals.png")
    Private imgTotalsDisabled As System.Drawing.Image = MainForm.LoadImageResource("tablewizard_totalsDisabled.jpg")

    Private imgMasterDetail As System.Drawing.Image = MainForm.LoadImageResource("recordwizard_masterdetail.png")
    Private imgMasterDetailDisabled As System.Drawing.Image = MainForm.LoadImageResource("recordwizard_masterdetailDisabled.jpg")

    Private imgFinish As System.Drawing.Image = MainForm.LoadImageResource("FinishStep.gif")
    Private imgFinishDisabled As System.Drawing.Image = MainForm.LoadImageResource("FinishStepDisabled.gif")

    Private imgShow As System.Drawing.Image = MainForm.LoadImageResource("Show.png")
    Private imgShowDisabled As System.Drawing.Image = MainForm.LoadImageResource("ShowDisabled.png")

    ''' <summary>
    ''' True while the first join step is the one shown and false while the second is; the two Shown
    ''' handlers set it. RaiseSelectionCompletedEventHandler reruns UpdateJoinEnabling only when
    ''' this is true. Only a change to the first join path changes the input of
    ''' IsSecondJoinStepEnabled, which reads _joinStep.SelectedModifiedJoinList.
    ''' </summary>
    Private _joinIsFirst As Boolean = False

#End Region

    ''' <summary>
    ''' startingStepName names the step to open on, currentControlName names the control whose query
    ''' is edited, and cbf is kept as the page definition that holds that control.
    ''' </summary>
    Friend Sub New(ByVal startingStepName As String, ByVal currentControlName As String, ByVal cbf As Cdf.ComponentDefinition)
        MyBase.New(True)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' OnLoadSteps builds all step objects the first time the base wizard raises LoadSteps, so
        ' every step exists before any is shown.
        AddHandler LoadSteps, AddressOf OnLoadSteps

        ' set pageCBF before creating steps instances
        _pageCBF = cbf
        ' The page definition and control name are both set before the JoinStep check below, which
        ' reads the control's definition through IsDataSource, FromTable and ToTable.
        Me._CurrentControlName = currentControlName

        ' If there are no tables, then don't start out at this step.
        If (startingStepName = "JoinStep") Then
            ' A data source with no FROM table, or with no stored join lists (ToTable returns
            ' Nothing), gives the join step nothing to show, so the wizard opens on SELECT
            ' instead. Example: a data source with no PopulateFrom property and TableName "" makes
            ' FromTable() return "" and starts on the field step. Other controls keep the
            ' requested step.
            If (IsDataSource()) Then
                If (Me.FromTable() = "" OrElse Me.ToTable() Is Nothing) Then
                    startingStepName = FieldStepName
                End If
            End If
        End If

        _startingStepName = startingStepName
        ' The ampersand makes F the access key, so Alt+F triggers Finish. A caption already
        ' changed from the plain text is left alone.
        If Me.finish.Text = "Finish" Then
            Me.finish.Text = "&Finish"
        End If
    End Sub

    ''' <summary>
    ''' Concatenates the chosen join chains of both join steps, the first step's joins before the
    ''' second's. A step that was never created, or has no selection, adds nothing, so the result is
    ''' an empty list rather than Nothing.
    ''' </summary>
    Friend ReadOnly Property Joins() As List(Of BlockEditor.Join)
        Get
            Dim joins1 As New List(Of BlockEditor.Join)()
            If Not IsNothing(_joinStep) AndAlso Not IsNothing(_joinStep.SelectedModifiedJoinList) Then
                For Each selectedJoin As BlockEditor.Join In _joinStep.SelectedModifiedJoinList
                    joins1.Add(selectedJoin)
                Next
            End If
            If Not IsNothing(_joinStep2) AndAlso Not IsNothing(_joinStep2.SelectedModifiedJoinList) Then
                For Each selectedJoin As BlockEditor.Join In _joinStep2.SelectedModifiedJoinList
                    joins1.Add(selectedJoin)
                Next
            End If
            Return joins1
        End Get
    End Property

    ' ---------------------------------------------------------------------
    '  Returns true if the current control is a data source.
    ' ---------------------------------------------------------------------
    Friend Function IsDataSource() As Boolean
        ' Delegates to the shared check so that callers without a wizard instance, such as
        ' HasSecondJoin, use the same rule.
        Return SharedIsDataSource(Me.CurrentControlCBF)
    End Function

    ''' <summary>
    ''' A component counts as a data source either because its Type attribute is "DataSource" or
    ''' because it already holds at least one join list. A control of another type that carries
    ''' joins is therefore treated like a data source throughout the wizard.
    ''' </summary>
    Friend Shared Function SharedIsDataSource(cbf As Cdf.ComponentAttributeGroup) As Boolean
        If Not IsNothing(cbf) AndAlso cbf.Type = "DataSource" Then Return True
        If Not IsNothing(cbf.Joins) AndAlso cbf.Joins.Length > 0 Then Return True
        Return False
    End Function

    ''' <summary>
    ''' True only for a data source whose definition holds exactly two join lists, one for each join
    ''' step. Zero, one or three lists give False.
    ''' </summary>
    Friend Shared Function HasSecondJoin(cbf As Cdf.ComponentAttributeGroup) As Boolean
        Dim tableName As String = cbf.TableName
        Dim numJoins As Integer = 0
        If cbf.Joins IsNot Nothing AndAlso cbf.Joins.Length > 0 Then numJoins = cbf.Joins.Length
        If SharedIsDataSource(cbf) AndAlso (numJoins = 2) Then Return True
        Return False
    End Function

    ''' <summary>
    ''' Chooses the table in priority order. A panel always uses its stored TableName. Other
    ''' controls use a data source's TableName, then FromTable(), then TableName, then the
    ''' PopulateFrom property. Example: a plain record control bound to ORDERS.CUST_ID, where
    ''' CUST_ID references CUSTOMER, gets CUSTOMER from FromTable(). A control with no definition
    ''' gives "".
    ''' </summary>
    Friend ReadOnly Property CurrentTableName() As String
        Get
            If Me.CurrentControlCBF Is Nothing Then Return ""
            Dim tName As String = FromTable()
            If Me.CurrentControlIsPanel Then
                ' If panel is populated from a data source, need to get table name from data source, not from the returned tname.
                Return Me.CurrentControlCBF.TableName
            Else
                If Me.IsDataSource() Then Return Me.CurrentControlCBF.TableName
                If tName <> "" Then Return tName

                ' do the existing table name if we don't have a verifed table name.
                ' An existing table name may be valid, in this case, we can save the value
                ' or invalid, in this case, we will ignore this value. we always
                ' set the current table name to be verifed table name, thus in other
                ' wizard steps, we can safely use the _pageWizardDialog.CurrentTableName
                If Me.CurrentControlCBF.TableName <> "" Then Return Me.CurrentControlCBF.TableName
                ' if nothing, then default to PanelPopulation value
                Return Me.CurrentControlCBF.GetPropertyString("InternalUse:PopulateFrom", True, "")
            End If
        End Get
    End Property

    ''' <summary>
    ''' A control is a panel exactly when CurrentPanelType is non-empty, that is, when its
    ''' definition carries a PanelStyle attribute.
    ''' </summary>
    Friend ReadOnly Property CurrentControlIsPanel() As Boolean
        Get
            If (Me.CurrentPanelType = "") Then Return False
            Return True
        End Get
    End Property

    ''' <summary>
    ''' Maps the PanelStyle attribute to a prototype panel control and reports that prototype's
    ''' PanelType. A missing definition or a missing PanelStyle gives "", which makes
    ''' CurrentControlIsPanel False.
    ''' </summary>
    Friend Overrides ReadOnly Property CurrentPanelType() As String
        Get
            If Me.CurrentControlCBF Is Nothing Then Return ""
            If (Not Me.CurrentControlCBF.IsAttributePresent("PanelStyle")) Then Return ""

            Dim panelCtl As PanelControl = PageUtils.GetPanelProtoTypeForStyle(Me.CurrentControlCBF.GetAttribute("PanelStyle", Nothing))
            Return panelCtl.PanelType
        End Get
    End Property

    ''' <summary>
    ''' Gives the name of the control this one is placed inside, or "" when the InsideControl
    ''' attribute is absent.
    ''' </summary>
    Friend Overrides ReadOnly Property CurrentInsideControl() As String
        Get
            If Me.CurrentControlCBF.IsAttributePresent("InsideControl") Then
                'Panel object.
                Return Me.CurrentControlCBF.GetAttribute("InsideControl", Nothing)
            End If
            Return ""
        End Get
    End Property

    ''' <summary>
    ''' stepNamesList is filled from GetStepList in InitializeMasterList, so the answer reflects the
    ''' steps offered for the current control's definition.
    ''' </summary>
    Friend Overloads Function HasStep(ByVal stepName As String) As Boolean
        If stepNamesList.Contains(stepName) Then Return True
        Return False
    End Function

    ''' <summary>
    ''' Records that the first join step is on screen, so completed join selections rerun
    ''' UpdateJoinEnabling.
    ''' </summary>
    Private Sub JoinsSelectionDialog1_Shown(ByVal sender As Object, ByVal e As ShowStepEventArgs)
        _joinIsFirst = True
    End Sub

    ''' <summary>
    ''' Records that the second join step is on screen; its selections do not change whether it is
    ''' itself enabled.
    ''' </summary>
    Private Sub JoinsSelectionDialog2_Shown(ByVal sender As Object, ByVal e As ShowStepEventArgs)
        _joinIsFirst = False
    End Sub

#Region " Finish Step "

    ' ---------------------------------------------------------------------
    '  Prepare for the Finish step by doing the following:
    '
    '   * populate the _selectedFieldsTab of the DBSession with the column objects
    '     selected in the Fields Step.
    '   * Update the CBDF with the current Selects, ...
    ' ---------------------------------------------------------------------
    Friend Sub PrepareForFinishStep()
        ' Each ORDER BY row is a string array whose first two entries name a column and its name.
        ' A sort column must reach the query even if it was not ticked in SELECT, so each row with
        ' both entries filled is registered as required but unselected. Rows with either entry
        ' empty are skipped.
        Dim tempArray As ArrayList = _orderByStep.SortValuesTable
        For Each tempArr2 As String() In tempArray
            Dim queryColumn As String = tempArr2(0)
            Dim queryColName As String = tempArr2(1)
            If (queryColumn <> "") AndAlso (queryColName <> "") Then
                PageBuilderWizardDialog.Instance.AddRequiredButUnselectedColumn(queryColumn, queryColName, "")
            End If
        Next

        Dim pageCBFPath As String = Me.PageCBF.GetCdfPath()
        Dim d As PageBuilderWizardDialog = PageBuilderWizardDialog.Instance

        'Set the joins to be JOINS.
        If Not _joinStep2.SelectedModifiedJoinList Is Nothing AndAlso _joinStep2.SelectedModifiedJoinList.Count > 0 Then
            ' When the second join step has a selection, two join lists are written: slot 0 from
            ' the first join step and slot 1 from the second. Inside each list the joins keep
            ' their selection order and are converted by GetJoinCdf with their index. Joins that
            ' convert to Nothing are dropped, so a list can be shorter than the selection.
            Dim joinsListTypes(1) As Cdf.Generated.JoinsListType

            'save first Join step
            Dim joinList As List(Of Cdf.Generated.JoinType) = New List(Of Cdf.Generated.JoinType)()
            ' If the first step has no selection, slot 0 stays Nothing while slot 1 is still
            ' filled.
            If Not IsNothing(_joinStep.SelectedModifiedJoinList) Then
                For cb As Integer = 0 To _joinStep.SelectedModifiedJoinList.Count - 1
                    If Not (_joinStep.SelectedModifiedJoinList.Item(cb).GetJoinCdf(cb) Is Nothing) Then
                        joinList.Add(_joinStep.SelectedModifiedJoinList.Item(cb).GetJoinCdf(cb))
                    End If
                Next
                joinsListTypes(0) = New Cdf.Generated.JoinsListType
                joinsListTypes(0).Join = joinList.ToArray()
                If Me.CurrentControlCBF.Joins Is Nothing Then
                    If _joinStep.SelectedModifiedJoinList.Count > 0 Then
                        ' With no joins stored yet, list 0 targets the ToTable of the last join in
                        ' the chosen chain; for example, a chain ending in a join to table B gives
                        ' TableToJoin B and B's alias. If joins were stored before, the earlier
                        ' target and alias of list 0 are kept unchanged.
                        joinsListTypes(0).TableToJoin = _joinStep.SelectedModifiedJoinList.Item(_joinStep.SelectedModifiedJoinList.Count - 1).ToTable.TableName
                        joinsListTypes(0).TableToJoinAlias = _joinStep.SelectedModifiedJoinList.Item(_joinStep.SelectedModifiedJoinList.Count - 1).ToTableAlias
                    End If
                Else
                    joinsListTypes(0).TableToJoin = Me.CurrentControlCBF.Joins(0).TableToJoin
                    joinsListTypes(0).TableToJoinAlias = Me.CurrentControlCBF.Joins(0).TableToJoinAlias
                End If
            End If

            'save second Join step
            Dim joinList2 As List(Of Cdf.Generated.JoinType) = New List(Of Cdf.Generated.JoinType)()
            If Not IsNothing(_joinStep2.SelectedModifiedJoinList) Then
                ' The second list is built with the same filtering and index rule as the first.
                For cb As Integer = 0 To _joinStep2.SelectedModifiedJoinList.Count - 1
                    If Not (_joinStep2.SelectedModifiedJoinList.Item(cb).GetJoinCdf(cb) Is Nothing) Then
                        joinList2.Add(_joinStep2.SelectedModifiedJoinList.Item(cb).GetJoinCdf(cb))
                    End If
                Next
                joinsListTypes(1) = New Cdf.Generated.JoinsListType
                joinsListTypes(1).Join = joinList2.ToArray()

                'For the second join, "Table" is the table name of the layout table.
                joinsListTypes(1).TableToJoin = d.SchemaManager.GetCurrentlyLinkedTableDefinition(Me.GetLayoutTableName()).TableName
                ' The alias of list 1 comes from the second step's joined-table alias, while its
                ' table is the linked layout table named in the control's query links.
                joinsListTypes(1).TableToJoinAlias = _joinStep2.JoinedTableAlias
            End If

            ' Replaces all joins stored before; the array here always has two slots.
            Me.CurrentControlCBF.Joins = joinsListTypes

        ElseIf Not IsNothing(_joinStep.SelectedModifiedJoinList) AndAlso _joinStep.SelectedModifiedJoinList.Count > 0 Then
            ' Only the first step has a selection, so a single join list is written with the same
            ' rules as slot 0 above.
            Dim joinsListTypes(0) As Cdf.Generated.JoinsListType
            Dim joinList As List(Of Cdf.Generated.JoinType) = New List(Of Cdf.Generated.JoinType)()
            For cb As Integer = 0 To _joinStep.SelectedModifiedJoinList.Count - 1
                If Not (_joinStep.SelectedModifiedJoinList.Item(cb).GetJoinCdf(cb) Is Nothing) Then
                    joinList.Add(_joinStep.SelectedModifiedJoinList.Item(cb).GetJoinCdf(cb))
                End If
            Next
            joinsListTypes(0) = New Cdf.Generated.JoinsListType
            joinsListTypes(0).Join = joinList.ToArray()

            If Me.CurrentControlCBF.Joins Is Nothing Then
                joinsListTypes(0).TableToJoin = _joinStep.SelectedModifiedJoinList.Item(_joinStep.SelectedModifiedJoinList.Count - 1).ToTable.TableName
                joinsListTypes(0).TableToJoinAlias = _joinStep.SelectedModifiedJoinList.Item(_joinStep.SelectedModifiedJoinList.Count - 1).ToTableAlias
            Else
                joinsListTypes(0).TableToJoin = Me.CurrentControlCBF.Joins(0).TableToJoin
                joinsListTypes(0).TableToJoinAlias = Me.CurrentControlCBF.Joins(0).TableToJoinAlias
            End If

            Me.CurrentControlCBF.Joins = joinsListTypes

        Else
            ' Neither step chose a path, so any joins stored on the control are removed. Later
            ' calls to ToTable then return Nothing.
            Me.CurrentControlCBF.Joins = Nothing

        End If

        'Set DateCluster attributes directly from DialogBox.QueryPanel since DateCluster property was not saved into CBF yet
        If Not _queryStep.PageBuilderQueryPanel1 Is Nothing _
            AndAlso _queryStep.PageBuilderQueryPanel1.pnlCluster.Visible _
            AndAlso Not Me.CurrentControlCBF.Cluster Is Nothing Then

            ' The cluster fields are copied as the text typed in the panel, with no parsing or
            ' range checks here, and only when the cluster panel is visible and the control
            ' already has a Cluster object.
            Me.CurrentControlCBF.Cluster.FirstStartDate = _queryStep.PageBuilderQueryPanel1.tbStartDate.Text
            Me.CurrentControlCBF.Cluster.Interval = _queryStep.PageBuilderQueryPanel1.cbInterval.Text
            Me.CurrentControlCBF.Cluster.PeriodsShown = _queryStep.PageBuilderQueryPanel1.tbPeriodsShows.Text
        End If

        'OK, now, just like in PageBuilderWizardStep.vb (the class which the ORDER BY and WHERE classes 
        'derive from), massage the data into the CBF.
        Dim aliasLeftToName As New SortedList()
        Dim listAdditionalAttrs1 As New ArrayList()
        listAdditionalAttrs1.AddRange(New String() {"InternalUse:Table", "Table"})

        Dim listAdditionalAttrs2 As New ArrayList()
        listAdditionalAttrs2.AddRange(New String() {"InternalUse:Field", "Field"})

        ' A missing or empty TOP value removes the Top property, so no row limit is stored. Any
        ' other value, for example "10", is stored exactly as entered.
        If IsNothing(PageBuilderWizardDialog.Instance.TopRecords) OrElse (PageBuilderWizardDialog.Instance.TopRecords = "") Then
            If Me.CurrentControlCBF.IsPropertyExists("Top", False) Then
                Me.CurrentControlCBF.RemoveProperty("Top", False)
            End If
        Else
            Me.CurrentControlCBF.AddOrModifyProperty("Top", PageBuilderWizardDialog.Instance.TopRecords, False)
        End If

        ' For a data source the Selects are rebuilt entirely from the dialog's column definitions,
        ' in list order. For a non-data-source whose incoming table was not virtual and that uses
        ' several tables, the child compositors inside the control are updated instead. Every
        ' other control keeps its Selects as they were.
        If Me.IsDataSource Then
            ' Copy over the data in the column objects to the new Selects structure.
            Dim coldefs As ArrayList = PageBuilderWizardDialog.Instance.ColumnDefs
            ' The array is sized to the column count, so an empty ColumnDefs produces a
            ' zero-length array and the control ends up with no selects.
            Dim selects(coldefs.Count - 1) As Cdf.Generated.SelectType
            Dim i As Integer = 0
            For Each col As AliasColumnDefinition In coldefs
                Dim sel As New Cdf.Generated.SelectType()

                Dim tabName As String = col.TableDef.TableName
                Dim tabAlias As String = col.TableAliasName

                ' Position is the column's zero-based order, stored as text: "0", "1", "2" and so
                ' on.
                sel.Position = i.ToString

                ' When the column reports no table name, the name and alias are both taken from
                ' the column's table definition instead.
                If tabName = "" Then
                    tabName = col.TableDef.TableName
                    tabAlias = col.TableDef.TableAliasName
                End If

                ' Set tabAlias = "" in case this is a column in the table referred to by FK.
                If (col.UniqueName = tabAlias & "." & col.DisplayName) Then
                    tabAlias = ""
                End If


                ' Jump out of my nested _selects data structure.
                sel.Table = tabName
                sel.TableAlias = tabAlias
                ' A COUNT selects no particular field, so Field stays Nothing. Every other
                ' operation, including none, keeps the column's unique name.
                If col.Calculation = Cdf.Generated.SQLOperationType.CountOf Then
                    sel.Field = Nothing
                Else
                    sel.Field = col.UniqueName
                End If
                sel.SQLOperation = col.Calculation
                ' SelectAs carries the column's alias name, and the chart check in OnFinishClicked
                ' matches the chart's value field against it.
                sel.SelectAs = col.AliasName

                selects(i) = sel
                i = i + 1
            Next

            Me.CurrentControlCBF.Selects = selects

        ElseIf d.IncomingTableWasVirtual = False AndAlso PageBuilderWizardDialog.Instance.MultipleTablesUsed() Then

            Dim allComps() As Cdf.ComponentAttributeGroup = Me.PageCBF.GetInsideControls(Me.CurrentControlName)
            ' Every compositor placed inside the current control is passed with the dialog's table
            ' definition, so the children follow the multi-table query.
            PageUtils.UpdateChildCompositorForCustomQuery(allComps, d.TableDefinition)

        End If

    End Sub

    ''' <summary>
    ''' Lets the base class handle the click first. It then continues only if the dialog produced a
    ''' result: it writes the wizard state into the control, realigns a paired chart with the new
    ''' selects, stores the control in the page definition and saves if anything changed.
    ''' </summary>
    Protected Overrides Sub OnFinishClicked(ByVal e As System.EventArgs)
        'Save off the current ownerControl for the debug messages at the end.
        Dim oldOwnerControlComp As Cdf.ComponentAttributeGroup = _
                    MainForm.Instance.CurrentDesignAndPreviewPage.blockEditor.DataSourceTab?.SelectedDataSourceComp

        ' The DialogResult checked next is read after the base handling has run.
        MyBase.OnFinishClicked(e)

        If PageBuilderWizardDialog.Instance.DialogResult = Windows.Forms.DialogResult.None Then
            ' Don't write out CBF if user clicked Cancel or the X upper right button.
            Return
        End If

        ' Must run before anything below reads CurrentControlCBF.Selects, because it rebuilds them
        ' from the dialog state.
        PrepareForFinishStep()

        Dim pageDialog As PageBuilderWizardDialog = PageBuilderWizardDialog.Instance
        ' A chart is checked only for data sources in the query wizard whose control name ends in
        ' "Query". The chart is found by swapping "Query" for "Chart" in that name; for example,
        ' "SalesQuery" pairs with "SalesChart".
        If pageDialog.IsDataSource AndAlso Me.CurrentControlName.EndsWith("Query") AndAlso pageDialog.CurrentWizardType = PageBuilderWizardDialog.WizardType.QueryWizard Then
            'Check if chart fields exist in query fields
            Dim chartControlName As String = Me.CurrentControlName.Replace("Query", "Chart")
            If Me.PageCBF.IsCompositorExisting(chartControlName) Then
                Dim chartcbf As Cdf.ComponentAttributeGroup = Me.PageCBF.GetCompositor(chartControlName, False)
                Dim chartDataField As String = chartcbf.GetPropertyString("Formula:IndexLabel", False, Nothing)
                Dim chartValueField As String = chartcbf.GetPropertyString("Formula:ValueData", False, Nothing)
                Dim firstDataField As String = ""
                Dim firstValueField As String = ""
                Dim hasDataField As Boolean = False
                Dim hasValueField As Boolean = False
                ' The first pass looks for the chart's value field among aggregated selects
                ' (SQLOperation not None), matched by SelectAs, and remembers the first aggregated
                ' alias as a fallback. Example: SUM as "Total" and COUNT as "Cnt" with ValueData
                ' "Amount" leave hasValueField False and firstValueField "Total".
                For Each _select As Cdf.Generated.SelectType In Me.CurrentControlCBF.Selects
                    If _select.SQLOperation <> Cdf.Generated.SQLOperationType.None Then
                        'Check Selects for ValueData
                        If _select.SelectAs = chartValueField Then
                            hasValueField = True
                            Exit For
                        Else ' Save the first field
                            If firstValueField = "" Then
                                firstValueField = _select.SelectAs
                            End If
                        End If
                    End If
                Next

                ' When the chart's value field is gone, the chart is pointed at the first
                ' aggregate. ValueData gets the database name and ValueTitle the quoted UI name.
                ' Any quoted old UI name inside the chart title is replaced. With no aggregate at
                ' all, the chart is left as it was.
                If Not hasValueField AndAlso firstValueField <> "" Then 'Update ValueData in Chart CBF 
                    Dim uiChartValueField As String = GalvaVik.Designer.CommonUtils.ConvertDBNameToUIName(chartValueField, True)
                    Dim uiFirstValueField As String = GalvaVik.Designer.CommonUtils.ConvertDBNameToUIName(firstValueField, True)
                    Dim chartTitle As String = chartcbf.GetPropertyString("Formula:ChartTitle", False, Nothing)
                    chartcbf.CreateOrUpdatePassthroughAttribute("Formula:ValueData", firstValueField)
                    chartcbf.CreateOrUpdatePassthroughAttribute("Formula:ValueTitle", """" & uiFirstValueField & """")
                    If chartTitle IsNot Nothing Then
                        chartcbf.CreateOrUpdatePassthroughAttribute("Formula:ChartTitle", chartTitle.Replace("""" & uiChartValueField & """", """" & uiFirstValueField & """"))
                    End If
                End If

                ' The second pass matches the chart's IndexLabel against Field rather than
                ' SelectAs and remembers the first non-aggregated field as a fallback. A match on
                ' any select, aggregated or not, ends the search.
                For Each _select As Cdf.Generated.SelectType In Me.CurrentControlCBF.Selects
                    'Check Selects for ChartLabel
                    If _select.Field = chartDataField Then
                        hasDataField = True
                        Exit For
                    ElseIf _select.SQLOperation = Cdf.Generated.SQLOperationType.None AndAlso firstDataField = "" Then
                        firstDataField = _select.Field
                    End If
                Next

                ' Same repair for the label axis: IndexLabel and IndexTitle move to the first
                ' plain field, and the title text is updated when present.
                If Not hasDataField AndAlso firstDataField <> "" Then 'Update IndexLabel in Chart CBF
                    Dim uiChartDataField As String = GalvaVik.Designer.CommonUtils.ConvertDBNameToUIName(chartDataField, True)
                    Dim uiFirstDataField As String = GalvaVik.Designer.CommonUtils.ConvertDBNameToUIName(firstDataField, True)
                    Dim chartTitle As String = chartcbf.GetPropertyString("Formula:ChartTitle", False, Nothing)
                    chartcbf.CreateOrUpdatePassthroughAttribute("Formula:IndexLabel", firstDataField)
                    chartcbf.CreateOrUpdatePassthroughAttribute("Formula:IndexTitle", """" & uiFirstDataField & """")
                    If chartTitle IsNot Nothing Then
                        chartcbf.CreateOrUpdatePassthroughAttribute("Formula:ChartTitle", chartTitle.Replace("""" & uiChartDataField & """", """" & uiFirstDataField & """"))
                    End If
                End If

            End If
        End If

        ' The edited control is written back under its own name whether or not anything changed.
        ' The comparison below decides whether a save is needed.
        Me.PageCBF.AddOrUpdateCompositor(Me.CurrentControlCBF.Name, Me.CurrentControlCBF)

        ' Keep track of changes to the Query.
        If (Me.PageCBF.ToStrXml() <> MainForm.Instance.CurrentStateManager.CDF.ToStrXml) Then
            Dim pageCBFPath As String = Me.PageCBF.GetCdfPath
            ' If the page file may not be written, the changes remain only in PageCBF and the
            ' state manager keeps its previous definition.
            If (PageUtils.IsWriteAllowed(pageCBFPath, False, True, "saved", False) = True) Then

                ' The state manager takes the new page before storing it. If storing fails, the
                ' method returns immediately and skips the undo entry, the dirty flag, the refresh
                ' and the data source tab reset.
                MainForm.Instance.CurrentStateManager.CDF = Me.PageCBF
                If (MainForm.Instance.CurrentStateManager.StoreStateToFiles(True, "") = False) Then Return

                ' One undo entry covers the whole wizard session and is recorded at the grid
                ' editor's current position.
                MainForm.Instance.CurrentStateManager.UpdateUndoBuffer("Query Wizard Changes", MainForm.Instance.CurrentDesignAndPreviewPage.blockEditor.DataGridEditor1.Position, True, False, False)

                ' The dirty flag is set both before and after RefreshTree, so it is true while the
                ' refresh runs and after it returns.
                DesignAndPreviewPage.IsDirty = True
                MainForm.Instance.CurrentDesignAndPreviewPage.RefreshTree(False, True)
                DesignAndPreviewPage.IsDirty = True
            End If
        End If

        'Make sure the Query property get refreshed for the CurrentObject.
        'Don't call InitializeCurrentControlCBF since that method calls SelectTab on the DataSourceTab which results in focus changes being discarded.

        MainForm.Instance.CurrentDesignAndPreviewPage.blockEditor.DataSourceTab?.ResetOnNextVisit(oldOwnerControlComp, False)

    End Sub

#End Region

#Region " Initialization Procedures "

    'InitialzeWizardStructures is called when a step's OnSetActive method is called.
    'It calls the Initialize<StepName> methods for all associated steps.
    Friend Overrides Sub InitializeWizardStructures()
        'Fill in the _selectedTables List with the tables selected in the Database Table Selection page.
        Dim pageDialog As PageBuilderWizardDialog = PageBuilderWizardDialog.Instance

        ' The table name is read once and used for both the connection and the table setup, so
        ' both work on the same table.
        Dim tableName As String = Me.CurrentTableName

        ' The connection is chosen first, because SetDBSessionVars and InitializeDBTablesAndFields
        ' both depend on it. InitializeDBTablesAndFields does nothing when the dialog has no
        ' CurrentDBConnection.
        InitializeDBConnections(tableName)

        pageDialog.SetDBSessionVars()

        'Initalize _selectedTablesTab based upon the Joins.
        InitializeDBTablesAndFields(tableName)

        ' TOP, ORDER BY and query settings are read after tables and columns are rebuilt.
        ' InitializePageOrderBy returns early without ColumnDefs, and InitializePageQuery reads
        ' the TableDefinition that the table setup stores.
        InitializeShow()
        InitializePageOrderBy()
        InitializePageQuery()

    End Sub

    ''' <summary>
    ''' Builds default table properties for the named table from the current panel style and the
    ''' options path of the current panel type. The table may be linked or unlinked.
    ''' </summary>
    Protected Overrides Function GetTableProps(ByVal tableName As String) As TablePropertiesList
        Dim d As PageBuilderWizardDialog = PageBuilderWizardDialog.Instance

        Dim tabDef As SchemaManagement.XmlTableDefinition = GetLinkedOrUnlinkedTableDef(tableName, d.CurrentDBConnection)
        Dim panel As PanelControl = PageUtils.GetPanelProtoTypeForStyle(Me.CurrentControlCBF.GetAttribute("PanelStyle", Nothing))

        Dim tps As TablePropertiesList = AppWizardUtils.GetDefaultTableProps(tabDef, panel, Nothing, True, False, d.SchemaManager, "NewPageOptions/" & AppInfoSettings.Current.GetPanelOptionPath(CurrentPanelType))
        Return tps
    End Function
    ' ---------------------------------------------------------------------
    ' Adds columns to _selectedFields if the table there was not already a
    ' primary key column in the table.  These columns to add are determined
    ' in this routine.
    '
    ' Initializes PageBuilderWizardDialog.DBTables, _selectedFields,.
    ' It initializes _selectedFields by following the structure
    '
    'In this method, we initialize the following data structures:
    '
    '   * _selectedTables - this is an ArrayList of tables whose columns we will use.
    '   * _includeColumnNames - this ArrayList contains a list of columns which have
    '           to be included in the query even when they are not checked.
    '
    ' ---------------------------------------------------------------------
    Friend Sub InitializeDBTablesAndFields(ByVal tabName As String)
        ' Clears all table and column collections in the dialog first, so each call rebuilds them
        ' from the control's definition rather than adding to an earlier pass. It then fills them
        ' from one of several sources: the incoming table, the current record, panel children or
        ' the bound column, and stored Selects. Finally it makes sure the current table and every
        ' join target are listed.
        Dim d As PageBuilderWizardDialog = PageBuilderWizardDialog.Instance

        Dim selectsSpecified As Boolean = False

        ' IncomingTableWasVirtual is reset here and set again only in the virtual branch below;
        ' PrepareForFinishStep relies on its value.
        d.RequiredButUnselectedColumns = New ArrayList()
        d.VPKColumns = New ArrayList()
        d.DBTables.Clear()
        d.AdditionalDBTables.Clear()
        d.ColumnDefs = New ArrayList()
        d.IncomingTableWasVirtual = False

        'Create the basic table info.
        Dim tableDef As SchemaManagement.XmlTableDefinition
        ' Without a connection nothing is rebuilt, and the collections stay empty from the reset
        ' above.
        If Not IsNothing(d.CurrentDBConnection) Then
            ' If the table is not linked on the current connection, the method returns before any
            ' table or column is added.
            If IsNothing(d.SchemaManager.GetCurrentlyLinkedTableDefinition(tabName, d.CurrentDBConnection.ConnectionName, Nothing)) Then Return
            'Get the table information for this tab
            If (tabName <> "") Then
                d.IncomingTableName = tabName
                tableDef = d.SchemaManager.GetCurrentlyLinkedTableDefinition(tabName, d.CurrentDBConnection.ConnectionName, Nothing)

                ' Never go back to the table link here because that causes big problems in the panel wizard.
                If Not tableDef Is Nothing Then
                    d.TableDefinition = tableDef

                    ' A virtual table is added to DBTables as a single table under its own name,
                    ' using its connection details and alias.
                    If (d.TableDefinition.Type = Definition.TABLETYPES.VIRTUAL) Then
                        ' ofcourse, we will set virtual key with QueryDefinition
                        Dim qd As Cdf.ComponentDefinitionTypes.QueryDefinition = _
                            Tbf.TableDefinitionRoutines.GetQueryDefinitionFromXmlStr(d.TableDefinition.GetQueryDefinition)

                        Dim table As New DatabaseTable( _
                            d.TableDefinition.Connection.DatabaseServer, d.TableDefinition.Connection.DatabaseServerDisplayName, d.TableDefinition.Connection.DatabaseName, _
                            d.TableDefinition.TableAliasName, d.TableDefinition.TableName, d.TableDefinition.Type)

                        d.AddTableName(d.TableDefinition.TableName, table)

                        'The panel wizard now gives all a virtual table's fields selected by default.
                        If Me.CurrentControlIsPanel Then
                            'Pre-check and select all the columns in the table.
                            Dim virtualTableDefinition As SchemaManagement.XmlTableDefinition = Common.SchemaMgr.GetCurrentlyLinkedTableDefinition(d.TableDefinition.TableName)
                            If Not IsNothing(virtualTableDefinition) Then
                                Dim selects(virtualTableDefinition.GetColumns().Count - 1) As Cdf.Generated.SelectType
                                For Each col As SchemaManagement.ColumnDefinition In virtualTableDefinition.GetColumns()
                                    d.InsertColumnDef(d.TableDefinition.TableName, col.DisplayName, "", -1, Cdf.Generated.SQLOperationType.None, col.TableAliasName)
                                Next
                            End If
                        End If

                        ' Marks the incoming table as virtual, which stops PrepareForFinishStep
                        ' from updating child compositors. The query is named after the table.
                        d.IncomingTableWasVirtual = True
                        d.QueryName = d.TableDefinition.TableName

                        ' define VPK columns
                        For Each c As SchemaManagement.ColumnDefinition In tableDef.GetColumns
                            If c.VirtualPrimayKey Then
                                Dim tableFound As DatabaseTable = CType(d.DBTables(c.TableAliasName), DatabaseTable)
                                If Not tableFound Is Nothing Then
                                    d.AddVPKColumn(tableFound.TableName, c.UniqueName, "")
                                End If
                            End If
                        Next
                    ElseIf IsDataSource() AndAlso Not IsNothing(Me.CurrentControlCBF.Selects) Then
                        ' We need to put back all the fields in the "tablesAndFields" object
                        ' so the fields list will show all the previously checked fields again.
                        For Each sel As Cdf.Generated.SelectType In Me.CurrentControlCBF.Selects
                            ' For a non-virtual data source, the stored Selects are replayed into
                            ' ColumnDefs so the field list shows them ticked again. The alias is
                            ' filled only for fields of a virtual table, from the column's
                            ' TableAliasName; ordinary tables get "". selectsSpecified then keeps
                            ' the later passes from adding the same fields twice.
                            Dim tabAlias As String = ""
                            Dim tabDef0 As SchemaManagement.XmlTableDefinition = GetLinkedOrUnlinkedTableDef(sel.Table, d.CurrentDBConnection)
                            If Not IsNothing(sel.Field) AndAlso Not IsNothing(tabDef0) AndAlso tabDef0.Type = Definition.TABLETYPES.VIRTUAL Then
                                Dim column As SchemaManagement.ColumnDefinition = tabDef0.GetColumnByAnyName(sel.Field)
                                If Not IsNothing(column) Then tabAlias = column.TableAliasName
                            End If

                            d.InsertColumnDef(sel.Table, sel.Field, sel.SelectAs, -1, sel.SQLOperation, tabAlias)
                        Next
                        selectsSpecified = True
                    End If
                End If
            End If


            'Insert all the record finds into the list of the DBTables.
            Dim j As Integer = 0
            ' With a current record, its field values are read by index, starting at 0, until
            ' GetFieldValue returns Nothing. Values without a table alias are skipped.
            If Not d.record Is Nothing Then
                While True
                    Dim fV As PageBuilder.FieldValueInfo = d.record.GetFieldValue(j)

                    ' Drop out of the loop if we have no more rows to extract.
                    If fV Is Nothing Then Exit While

                    If fV.TableAlias <> "" Then
                        ' Make sure we are not re-adding tables.
                        If Not d.TableNameExists(fV.TableAlias) Then
                            Dim tabDef0 As SchemaManagement.XmlTableDefinition = PageBuilderBaseWizardStep.GetLinkedOrUnlinkedTableDef(fV.TableAlias, d.CurrentDBConnection)
                            If Not IsNothing(tabDef0) Then
                                Dim tabName0 As String = tabDef0.Connection.DatabaseName & "." & fV.TableAlias
                                Dim fkDatabaseTable As New DatabaseTable(tabDef0.Connection.DatabaseServer, tabDef0.Connection.DatabaseServerDisplayName, tabDef0.Connection.DatabaseName, fV.TableAlias, fV.TableAlias, tabDef0.Type)
                                If d.TableDefinition Is Nothing OrElse d.TableDefinition.Type <> Definition.TABLETYPES.VIRTUAL Then
                                    d.AddTableName(fV.TableAlias, fkDatabaseTable)
                                End If
                            End If
                        End If

                        'The following logic will actually make sure we insert a Column into DbTables if it is not already.
                        If Not IsNothing(d.TableDefinition) AndAlso d.TableDefinition.Type = Definition.TABLETYPES.VIRTUAL Then
                            'Get the column for the fieldName.  Then, check DBTables to see if the column is already there.
                            Dim column As SchemaManagement.ColumnDefinition = d.TableDefinition.GetColumnByAnyName(fV.FieldName)
                            ' For a virtual main table, the record field is mapped to its column
                            ' and inserted only if no Selects were replayed and the column's alias
                            ' is already a table in DBTables.
                            If Not selectsSpecified AndAlso Not column Is Nothing Then
                                If d.DBTables.ContainsKey(column.TableAliasName) Then
                                    Dim table As DatabaseTable = CType(d.DBTables(column.TableAliasName), DatabaseTable)
                                    d.InsertColumnDef(table.TableName, column.DisplayName, column.TableAliasName, -1, Cdf.Generated.SQLOperationType.None, "")
                                End If
                            End If
                        Else
                            ' For ordinary tables, the field is inserted under the record's table
                            ' alias with no aggregation.
                            d.InsertColumnDef(fV.TableAlias, fV.FieldName, "", -1, Cdf.Generated.SQLOperationType.None, "")
                        End If
                    End If

                    j = j + 1
                End While

            ElseIf (Not Me.CurrentControlCBF Is Nothing) Then
                ' Without a record, a panel pre-selects the FROM table's columns, unless it is a
                ' virtual data source, and then the table fields of controls inside it that belong
                ' to the FROM table. compsAdded holds keys such as
                ' "tablename=ORDERS,fieldname=ID", so a column used by several controls is added
                ' once.
                If Me.CurrentControlIsPanel Then
                    Dim compsAdded As Hashtable = New Hashtable
                    Dim comps() As Cdf.ComponentAttributeGroup = Me.PageCBF.GetCompositors("")
                    If Not IsDataSource() OrElse d.TableDefinition.Type <> Definition.TABLETYPES.VIRTUAL Then
                        ' Pre-check all the columns of the FROM table.
                        Dim fromTableDef As SchemaManagement.XmlTableDefinition = Common.SchemaMgr.GetCurrentlyLinkedTableDefinition(Me.FromTable())
                        If Not IsNothing(fromTableDef) Then
                            Dim fromSelects(fromTableDef.GetColumns().Count - 1) As Cdf.Generated.SelectType
                            For Each col As SchemaManagement.ColumnDefinition In fromTableDef.GetColumns()
                                Dim colKey As String = "tablename=" & col.TableDef.TableName & ",fieldname=" & col.DisplayName
                                If Not compsAdded.Contains(colKey) Then
                                    AddColumnToQuery(col.TableDef.TableName, col.DisplayName)
                                    compsAdded.Add(colKey, "")
                                End If
                            Next
                        End If
                    End If

                    ' Pre-check all the columns which are in the FK_Panel query.
                    For Each comp As Cdf.ComponentAttributeGroup In comps
                        ' Only controls inside this panel that draw from the FROM table and name
                        ' both a table and a field are counted.
                        If comp.InsideControl = Me.CurrentControlName Then
                            If comp.TableName = Me.FromTable AndAlso _
                               comp.TableName <> "" AndAlso comp.FieldName <> "" Then

                                Dim tName As String = comp.TableName
                                Dim fName As String = comp.FieldName

                                Dim key As String = "tablename=" & tName & ",fieldname=" & fName
                                If Not compsAdded.Contains(key) Then
                                    AddColumnToQuery(tName, fName)
                                    compsAdded.Add(key, "")
                                End If

                                Dim href As String = comp.GetPropertyString("FilenameField", True, "")
                                If href <> "" Then
                                    'Include the href field too, if one is defined (If the field is suppressed in design, pageserver
                                    ' will have to manually include it
                                    key = "tablename=" & tName & ",fieldname=" & href
                                    If Not compsAdded.Contains(key) Then
                                        ' The FilenameField column shares the duplicate check, so
                                        ' it is skipped if it was already added as a field.
                                        AddColumnToQuery(tName, href)
                                        compsAdded.Add(key, "")
                                    End If
                                End If

                            End If
                            j = j + 1
                        End If
                    Next

                Else
                    'We need to add the columns to the Query for this RecordPanel FormObject based on
                    'what has already been specified at design time.
                    Dim tableDef0 As SchemaManagement.XmlTableDefinition
                    Dim colDef As SchemaManagement.ColumnDefinition
                    ' A non-panel control has a single bound table and column. A virtual main
                    ' table adds that column under the query name; otherwise the column's table is
                    ' added as an additional table and the column inserted with its alias.
                    QueryWizardFieldStep.GetSelectedTableDefAndColDef(tableDef0, colDef, Me.CurrentControlCBF, d.SchemaManager)

                    If Not IsNothing(tableDef0) AndAlso Not IsNothing(colDef) Then
                        If (d.TableDefinition.Type = Definition.TABLETYPES.VIRTUAL) Then
                            d.InsertColumnDef(d.QueryName, colDef.DisplayName, "", -1, Cdf.Generated.SQLOperationType.None, colDef.TableAliasName)
                        Else
                            Dim tabDef0 As SchemaManagement.XmlTableDefinition = PageBuilderBaseWizardStep.GetLinkedOrUnlinkedTableDef(tableDef0.TableName, d.CurrentDBConnection)
                            Dim tabName0 As String = tableDef0.TableName
                            Dim tabAlias As String = tableDef0.TableAliasName
                            Dim fieldName As String = colDef.DisplayName
                            Dim fieldCDef As SchemaManagement.ColumnDefinition = tabDef0.GetColumnByAnyName(fieldName)

                            ' The alias is cleared when the bound table's alias equals the alias
                            ' of the table found by name, so an unaliased table is inserted with
                            ' alias "".
                            If Not IsNothing(tabDef0) AndAlso (tableDef0.TableAliasName = tabDef0.TableAliasName) Then
                                tabAlias = ""
                            End If

                            Dim fkDatabaseTable As New DatabaseTable(d.TableDefinition.Connection.DatabaseServer, d.TableDefinition.Connection.DatabaseServerDisplayName, d.TableDefinition.Connection.DatabaseName, tabAlias, tabName0, d.TableDefinition.Type)
                            ' The bound table goes into AdditionalDBTables, not DBTables.
                            d.AddAdditionalTableName(tabName0, fkDatabaseTable)
                            d.InsertColumnDef(tabName0, fieldName, "", -1, Cdf.Generated.SQLOperationType.None, tabAlias)
                        End If
                    ElseIf IsDataSource() AndAlso Not selectsSpecified AndAlso Not IsNothing(Me.CurrentControlCBF.Selects) Then
                        ' We need to put back all the fields in the "tablesAndFields" object
                        ' so the fields list will show all the previously checked fields again.
                        For Each sel As Cdf.Generated.SelectType In Me.CurrentControlCBF.Selects
                            ' Replays stored Selects only when they were not already replayed in
                            ' the branch above, using the same alias rule.
                            Dim tabAlias As String = ""
                            Dim tabDef0 As SchemaManagement.XmlTableDefinition = GetLinkedOrUnlinkedTableDef(sel.Table, d.CurrentDBConnection)
                            If Not IsNothing(sel.Field) AndAlso Not IsNothing(tabDef0) AndAlso tabDef0.Type = Definition.TABLETYPES.VIRTUAL Then
                                Dim column As SchemaManagement.ColumnDefinition = tabDef0.GetColumnByAnyName(sel.Field)
                                If Not IsNothing(column) Then tabAlias = column.TableAliasName
                            End If

                            d.InsertColumnDef(sel.Table, sel.Field, sel.SelectAs, -1, sel.SQLOperation, tabAlias)
                        Next
                    End If

                End If
            End If

            ' Whichever path ran above, the current table and every join target are then made sure
            ' to be in DBTables, so the join and field steps can see them. Virtual tables are
            ' never added here.
            If (Not IsNothing(Me.CurrentControlCBF)) Then
                'This comes from the Query object and FK_Panel - both have a TableName attribute.
                Dim tName As String = Me.CurrentTableName
                ' CurrentTableName is the key, so a table already added by the passes above is not
                ' added again.
                If (d.TableNameExists(tName) = False) Then
                    Dim tabDef0 As SchemaManagement.XmlTableDefinition = PageBuilderBaseWizardStep.GetLinkedOrUnlinkedTableDef(tName, d.CurrentDBConnection)
                    If Not IsNothing(tabDef0) AndAlso tabDef0.Type <> Definition.TABLETYPES.VIRTUAL AndAlso Not IsNothing(tabDef0) Then
                        Dim tabName0 As String = tabDef0.Connection.DatabaseName & "." & tName
                        Dim fkDatabaseTable As New DatabaseTable(tabDef0.Connection.DatabaseServer, tabDef0.Connection.DatabaseServerDisplayName, tabDef0.Connection.DatabaseName, tabDef0.TableAliasName, tName, tabDef0.Type)
                        If d.TableDefinition Is Nothing OrElse d.TableDefinition.Type <> Definition.TABLETYPES.VIRTUAL Then
                            d.AddTableName(tName, fkDatabaseTable)
                        End If
                    End If
                End If

                If Not IsNothing(Me.CurrentControlCBF.Joins) Then
                    For Each joinList As Cdf.Generated.JoinsListType In Me.CurrentControlCBF.Joins
                        If Not IsNothing(joinList.Join) Then
                            For Each joinItem As Cdf.Generated.JoinType In joinList.Join
                                Dim tabDef0 As SchemaManagement.XmlTableDefinition = PageBuilderBaseWizardStep.GetLinkedOrUnlinkedTableDef(joinItem.TableToJoin, d.CurrentDBConnection)
                                If Not IsNothing(tabDef0) AndAlso tabDef0.Type <> Definition.TABLETYPES.VIRTUAL AndAlso Not IsNothing(tabDef0) Then

                                    ' The alias is the join target's name unless a side of the
                                    ' join names that same table with an explicit alias. When both
                                    ' sides do, the right side wins because it is checked last.
                                    ' Example: TableToJoin "CUSTOMER" with a right side on table
                                    ' "CUSTOMER", alias "C2", gives "C2".
                                    Dim tabAlias As String = joinItem.TableToJoin
                                    If joinItem.LeftJoinContent.TableAlias <> "" AndAlso joinItem.TableToJoin = joinItem.LeftJoinContent.Table Then
                                        tabAlias = joinItem.LeftJoinContent.TableAlias
                                    End If
                                    If joinItem.RightJoinContent.TableAlias <> "" AndAlso joinItem.TableToJoin = joinItem.RightJoinContent.Table Then
                                        tabAlias = joinItem.RightJoinContent.TableAlias
                                    End If

                                    Dim tabName0 As String = tabDef0.Connection.DatabaseName & "." & tabAlias
                                    Dim fkDatabaseTable As New DatabaseTable(tabDef0.Connection.DatabaseServer, tabDef0.Connection.DatabaseServerDisplayName, tabDef0.Connection.DatabaseName, tabAlias, joinItem.TableToJoin, tabDef0.Type)
                                    If d.TableDefinition Is Nothing OrElse d.TableDefinition.Type <> Definition.TABLETYPES.VIRTUAL Then
                                        ' The entry is added under TableToJoin, while the
                                        ' DatabaseTable carries the alias worked out above.
                                        d.AddTableName(joinItem.TableToJoin, fkDatabaseTable)
                                    End If

                                End If
                            Next
                        End If
                    Next
                End If
            End If

        End If

    End Sub

    ' --------------------------------------------------------------------
    ' If the table is not in the query yet, add it.  Then, add the field
    ' name to the query.  
    ' --------------------------------------------------------------------
    Private Sub AddColumnToQuery(ByVal tableName As String, ByVal fieldName As String)
        ' Used by the panel pre-selection in InitializeDBTablesAndFields, which already prevents
        ' duplicate calls through its compsAdded keys.
        Dim d As PageBuilderWizardDialog = PageBuilderWizardDialog.Instance

        'Part 1.) add the table if it is not in the query...

        If (d.TableNameExists(tableName) = False) Then
            ' A missing table is added under its plain name, with an alias equal to that name. No
            ' table is added while the main table is virtual.
            Dim tabDef0 As SchemaManagement.XmlTableDefinition = PageBuilderBaseWizardStep.GetLinkedOrUnlinkedTableDef(tableName, d.CurrentDBConnection)
            If Not IsNothing(tabDef0) Then
                Dim tabName0 As String = tabDef0.Connection.DatabaseName & "." & tableName
                Dim fkDatabaseTable As New DatabaseTable(tabDef0.Connection.DatabaseServer, tabDef0.Connection.DatabaseServerDisplayName, tabDef0.Connection.DatabaseName, tableName, tableName, tabDef0.Type)
                If (d.TableDefinition Is Nothing OrElse d.TableDefinition.Type <> Definition.TABLETYPES.VIRTUAL) Then
                    d.AddTableName(tableName, fkDatabaseTable)
                End If
            End If
        End If

        'Part 2.) add column to query..
        If (d.TableDefinition IsNot Nothing AndAlso d.TableDefinition.Type = Definition.TABLETYPES.VIRTUAL) Then
            ' For a virtual main table, the column is first looked up by name and table, then by
            ' any name. It is inserted only if its alias is a table in DBTables, so an unknown
            ' field is skipped without error.
            Dim column As SchemaManagement.ColumnDefinition = d.TableDefinition.GetColumn(fieldName, tableName)

            If (column Is Nothing) Then
                column = d.TableDefinition.GetColumnByAnyName(fieldName)
            End If

            If (column IsNot Nothing) Then
                If d.DBTables.ContainsKey(column.TableAliasName) Then
                    Dim table As DatabaseTable = CType(d.DBTables(column.TableAliasName), DatabaseTable)
                    d.InsertColumnDef(table.TableName, column.DisplayName, "", -1, Cdf.Generated.SQLOperationType.None, column.TableAliasName)
                End If
            End If
        Else
            ' Ordinary tables take the field exactly as given, with no alias and no aggregation.
            d.InsertColumnDef(tableName, fieldName, "", -1, Cdf.Generated.SQLOperationType.None, "")
        End If

    End Sub

    Friend Sub InitializePageQuery()
        Dim d As PageBuilderWizardDialog = PageBuilderWizardDialog.Instance

        ' Without a page or a current control, the method returns before touching the dialog, so
        ' earlier Cluster and QueryDef values stay.
        If (Me.PageCBF Is Nothing) Then Return
        Dim compositor As Cdf.ComponentAttributeGroup = Me.CurrentControlCBF
        If (compositor Is Nothing) Then Return

        d.Cluster = Me.CurrentControlCBF.Cluster
        ' The control's stored query definition is the default, and a non-empty query definition
        ' on the linked table replaces it. With an empty table name, tabDef stays Nothing and the
        ' control's value is kept.
        d.QueryDef = Me.CurrentControlCBF.QueryDefinition

        ' In case we also have a fresher QueryDefinition value from Table, use the Table one
        If Not IsNothing(d.CurrentDBConnection) Then
            Dim tabDef As SchemaManagement.XmlTableDefinition
            If Me.CurrentTableName <> "" Then
                tabDef = d.SchemaManager.GetCurrentlyLinkedTableDefinition(Me.CurrentTableName, d.CurrentDBConnection.ConnectionName, Nothing)
            End If
            If Not tabDef Is Nothing AndAlso tabDef.GetQueryDefinition() <> "" Then
                d.QueryDef = Tbf.TableDefinitionRoutines.GetQueryDefinitionFromXmlStr(tabDef.GetQueryDefinition)
            End If
        End If

        ' Both values are cleared first, so a control without these properties does not keep
        ' values left from an earlier control.
        d.DataSource = ""
        d.DataSourceArg = ""

        If Me.CurrentControlCBF.IsPropertyExists("InternalUse:DataSource", True) Then
            d.DataSource = Me.CurrentControlCBF.GetPropertyString("InternalUse:DataSource", True, Nothing)
        End If

        If Me.CurrentControlCBF.IsPropertyExists("InternalUse:DataSourceArg", True) Then
            d.DataSourceArg = Me.CurrentControlCBF.GetPropertyString("InternalUse:DataSourceArg", True, Nothing)
        End If

        If Not IsNothing(d.TableDefinition) Then

            ' A parent link is checked before a child link. GetChildIdField returns "" whenever a
            ' parent exists, so only one ParentForeignKey source applies.
            If HasParent() Then
                ' The foreign key named by GetParentIdField is taken from the current table. Only
                ' its first column is used to find the alias, and True marks the parent direction.
                Dim fk As SchemaManagement.ForeignKey = d.TableDefinition.GetForeignKey(GetParentIdField)
                If Not IsNothing(fk) Then
                    Dim fkc As SchemaManagement.ForeignKeyColumn = CType(fk.Columns(0), SchemaManagement.ForeignKeyColumn)
                    Dim colDef As SchemaManagement.ColumnDefinition = fk.ChildTable.GetColumnByAnyName(fkc.Name)
                    Dim pForKey As New RecordPanelForeignKey(colDef.TableAliasName, fk, True, Me.CurrentControlCBF.GetQueryControlName)
                    d.ParentForeignKey = pForKey
                End If
            ElseIf HasChild() Then
                ' For a child link every linked table is searched for the named foreign key.
                ' ParentForeignKey is overwritten on each match, so the last matching table wins.
                ' False marks the child direction.
                Dim tableDefList As List(Of SchemaManagement.XmlTableDefinition) = d.SchemaManager.GetCurrentlyLinkedTableDefinitions(False)
                For Each tableDef As SchemaManagement.XmlTableDefinition In tableDefList
                    Dim fk As SchemaManagement.ForeignKey = tableDef.GetForeignKey(GetChildIdField)
                    If Not IsNothing(fk) Then
                        Dim fkc As SchemaManagement.ForeignKeyColumn = CType(fk.Columns(0), SchemaManagement.ForeignKeyColumn)
                        Dim colDef As SchemaManagement.ColumnDefinition = tableDef.GetColumnByAnyName(fkc.Name)
                        Dim pForKey As New RecordPanelForeignKey(colDef.TableAliasName, fk, False, Me.CurrentControlCBF.GetQueryControlName)
                        d.ParentForeignKey = pForKey
                    End If
                Next
            End If

        End If

    End Sub

    Friend Sub InitializeShow()
        ' A missing Top property becomes Nothing, which PrepareForFinishStep treats like an empty
        ' value and removes.
        Dim p As Cdf.PassthroughValue = Me.CurrentControlCBF.GetProperty("Top", False)

        If IsNothing(p) Then
            PageBuilderWizardDialog.Instance.TopRecords = Nothing
        Else
            PageBuilderWizardDialog.Instance.TopRecords = p.Value
        End If
    End Sub

    Friend Sub InitializePageOrderBy()
        'select all
        Dim d As PageBuilderWizardDialog = PageBuilderWizardDialog.Instance
        ' Returns before touching any sort setting if column definitions were never built.
        If IsNothing(d.ColumnDefs) Then
            Return
        End If

        Dim c As Cdf.ComponentAttributeGroup = Me.CurrentControlCBF
        If IsNothing(c) Then Return

        'initially set them to '', then if problem solved, update them.
        'Set the sort buttons.
        d.SortOrder1 = ""
        d.SortOrder2 = ""
        d.SortOrder3 = ""
        d.SortOrder4 = ""
        d.SortOrder5 = ""

        'Set the sort values and radio buttons.
        Dim prefix As String = ""

        ' initialize OrderBys from Table if needed 
        If IsNothing(c.OrderBys) Then
            Dim tabName As String = ""
            c.OrderBys = PageBuilderQueryPanel.GetOrderBy(c, c.TableName, tabName)
            If tabName <> "" Then prefix = tabName & "."
        End If

        ' Up to five stored sort entries fill the slots in order. A sixth entry or later is not
        ' shown.
        If Not IsNothing(c.OrderBys) AndAlso c.OrderBys.Length > 0 Then
            d.SortOrder1 = prefix & c.OrderBys(0).ColumnName
            d.SortOrder1Dir = c.OrderBys(0).Direction
            If c.OrderBys.Length > 1 Then
                d.SortOrder2 = prefix & c.OrderBys(1).ColumnName
                d.SortOrder2Dir = c.OrderBys(1).Direction
                If c.OrderBys.Length > 2 Then
                    d.SortOrder3 = prefix & c.OrderBys(2).ColumnName
                    d.SortOrder3Dir = c.OrderBys(2).Direction
                    If c.OrderBys.Length > 3 Then
                        d.SortOrder4 = prefix & c.OrderBys(3).ColumnName
                        d.SortOrder4Dir = c.OrderBys(3).Direction
                        If c.OrderBys.Length > 4 Then
                            d.SortOrder5 = prefix & c.OrderBys(4).ColumnName
                            d.SortOrder5Dir = c.OrderBys(4).Direction
                        End If
                    End If
                End If
            End If
        End If

        ' Falls back to an ascending sort on the control's own field only when OrderBys is still
        ' Nothing after the default lookup. An empty array is not Nothing and leaves the sort
        ' blank.
        If (d.SortOrder1 = "" AndAlso (IsNothing(c.OrderBys))) Then
            d.SortOrder1 = CurrentControlCBF.FieldName()
            d.SortOrder1Dir = "Asc"
        End If
    End Sub

#End Region

    ' Find the table that this panel uses.  For a find panel this is the
    ' name of the table passed to us as an input parameter, otherwise it
    ' is just the popoulate from value.
    Friend Overrides Function GetPanelTableName(ByVal panelName As String) As String
        ' Returns the Table attribute of the named compositor in PageCBF, for any kind of panel.
        Return PageCBF.GetCompositor(panelName, False).GetAttribute("Table", Nothing)
    End Function

#Region " Specify Child/Parent Table "

    ''' <summary>
    ''' A child link exists when GetChildIdField finds a key name. That function throws if the
    ''' current table name is empty.
    ''' </summary>
    Friend Function HasChild() As Boolean
        Return GetChildControlName() <> ""
    End Function

    ' Given a table name and a valid foreign key on this table, find
    ' returns the name ob the control that uses the table this foreign key
    ' is pointing to
    Friend Function GetChildControlName() As String
        If (Me.CurrentControlCBF Is Nothing) Then Return ""

        If (GetChildIdField() = "") Then Return ""

        ' Child and parent control names both come from the control's query links; the id-field
        ' checks decide which role those links play.
        Return CurrentControlCBF.GetQueryControlName()
    End Function

    ' Return the name of the foreign key on this table that will
    ' be used to link the table of the control specified by
    ' GetChildControlName().  Will return "" if there are no
    ' children selected for this table.
    Friend Function GetChildIdField() As String
        If Me.CurrentControlCBF Is Nothing Then Return ""

        Dim sm As SchemaManagement.SchemaManager = Common.SchemaMgr
        Dim tName As String = Me.CurrentTableName

        ' An empty table name is treated as an error rather than returning "".
        If (tName = "" OrElse tName Is Nothing) Then
            Throw New Exception("Table name is undefined.")
        End If

        If (HasParent()) Then
            'parent and child cannot exist at the same time.
            'if they do, we ignore it.
            Return ""
        End If


        ' With no parent match, any stored query link counts as a child link, and the foreign key
        ' name stored with it is returned.
        If (Me.CurrentControlCBF.HasQuerys()) Then
            'first try to get from attribute
            Return Me.CurrentControlCBF.GetQueryFK()
        End If

        Return ""
    End Function

    ' For a given parent table and foreign key, sets the table that
    ' childIdField points to as the child for this table.
    Friend Sub SetChild(ByVal childControlName As String, ByVal childIdField As String)
        'Remove current Child
        Me.CurrentControlCBF.RemoveQuerys()

        Dim tabName As String = Me.CurrentTableName
        If tabName = "" Or tabName = Nothing Then
            Throw New Exception("Table name is undefined.")
        End If

        'Find the Foreign Key.
        Dim sm As SchemaManagement.SchemaManager = Common.SchemaMgr
        Dim tableDefList As List(Of SchemaManagement.XmlTableDefinition) = sm.GetCurrentlyLinkedTableDefinitions(False)
        Dim fk As SchemaManagement.ForeignKey = Nothing

        ' The first linked table whose definition has a foreign key named childIdField supplies
        ' the key. Each key column becomes one query link, from this table's referenced column to
        ' the child control's column.
        For Each tableDef As SchemaManagement.XmlTableDefinition In tableDefList
            fk = tableDef.GetForeignKey(childIdField)
            If Not IsNothing(fk) Then
                Exit For
            End If
        Next

        Dim colnames As New ArrayList
        Dim fkc As SchemaManagement.ForeignKeyColumn
        For Each fkc In fk.Columns
            Me.CurrentControlCBF.AddQuery(fk.Name, tabName, fkc.ParentName, childControlName, fkc.Name)
        Next

    End Sub

    'Is there a table in _selectedtables that has a foreign key that points to this table
    Friend Function HasParent() As Boolean
        ' Parent detection validates every stored link against the table's foreign key; see
        ' GetParentIdField.
        Return GetParentControlName() <> ""
    End Function

    ' Check for a linked children, return its name is not "" if there is one.
    ' use the first children we found.
    Friend Function GetParentControlName() As String
        If GetParentIdField() = "" Then Return "" ' no linked parent, so no linked child control name
        Return CurrentControlCBF.GetQueryControlName()
    End Function

    ' For the given child this table points to, what is the name of the foreign key
    ' that we use to find the child.  Will return "" in the child does not point to anyone.
    Friend Function GetParentIdField() As String
        If (Me.CurrentControlCBF Is Nothing) Then Return ""

        Dim sm As SchemaManagement.SchemaManager = Common.SchemaMgr
        Dim tabName As String = Me.CurrentTableName
        If (tabName = "" OrElse tabName Is Nothing) Then
            Throw New Exception("Table name is undefined.")
        End If

        ' Without query links there is no parent.
        If (Not Me.CurrentControlCBF.HasQuerys()) Then Return ""

        Dim tableDef As SchemaManagement.XmlTableDefinition = sm.GetCurrentlyLinkedTableDefinition(tabName)
        ' The foreign key named in the links must exist on the current table itself. A key defined
        ' only on another table gives "".
        Dim fk As SchemaManagement.ForeignKey = tableDef.GetForeignKey(Me.CurrentControlCBF.GetQueryFK())
        If IsNothing(fk) Then Return ""

        Dim found As Boolean ' we use this flag to check if the same query exist in CBF
        Dim leftQuery As Hashtable
        ' Every stored link must match one column pair of that key: the left Suffix must equal a
        ' key column name and the right Suffix its parent column name. A single mismatched link
        ' makes the result "". With the link in the example below, the key needs a column
        ' ROLE_BASED whose parent column is Id.
        For Each query As Hashtable In Me.CurrentControlCBF.GetQuerys()

            found = False
            'query should represent the value like
            '<query LeftQueryContent="CONTACT.ROLE_BASED" RightQueryContent="HOST_ROLE.Id" />
            leftQuery = CType(query("LeftQueryContent"), Hashtable)
            Dim rightQuery As Hashtable = CType(query("RightQueryContent"), Hashtable)
            Dim fkColumn As String = leftQuery("Suffix").ToString
            Dim fkParentColumn As String = rightQuery("Suffix").ToString

            Dim fkc As SchemaManagement.ForeignKeyColumn
            For Each fkc In fk.Columns
                If fkc.Name = fkColumn AndAlso fkc.ParentName = fkParentColumn Then
                    found = True
                End If
            Next
            'Only break if the current Query cannot be found in the FK's column list
            If Not found Then
                Return "" ' cannot find one. So, we just give up. In other 
                ' words, we always use the linked single query
            End If
        Next
        ' All links matched, so the key name stored in the links is the parent id field.
        Return Me.CurrentControlCBF.GetQueryFK()

    End Function

    ' For a given parent table and foreign key, set the
    ' childIdField is the parent id field for this table.
    Friend Sub SetParent(ByVal parentControlName As String, ByVal parentIdField As String)
        Dim tabName As String = Me.CurrentTableName
        If tabName = "" OrElse tabName Is Nothing Then
            Throw New Exception("Table name is undefined.")
        End If

        'Remove current Parent
        Me.CurrentControlCBF.RemoveQuerys()

        'Find the Foreign Key.
        Dim sm As SchemaManagement.SchemaManager = Common.SchemaMgr
        Dim tableDefList As List(Of SchemaManagement.XmlTableDefinition) = sm.GetCurrentlyLinkedTableDefinitions(False)
        ' The key is looked up on the current table only. Each of its columns becomes one link
        ' from this table's column to the parent control's referenced column, the mirror image of
        ' SetChild.
        Dim fk As SchemaManagement.ForeignKey = sm.GetCurrentlyLinkedTableDefinition(tabName).GetForeignKey(parentIdField)

        Dim colnames As New ArrayList
        Dim fkc As SchemaManagement.ForeignKeyColumn
        For Each fkc In fk.Columns
            Me.CurrentControlCBF.AddQuery(fk.Name, tabName, fkc.Name, parentControlName, fkc.ParentName)
        Next
    End Sub

#End Region

#Region " Master Steps List "

    ' If the user doesn't click next although in the next several steps, the
    ' master list of all step is not initialized
    Private Sub OnLoadSteps(ByVal sender As Object, ByVal e As EventArgs)
        InitializeMasterList()
    End Sub

    Private Sub InitializeMasterList()
        ' Runs once per wizard. Later LoadSteps events find masterStepList set and return without
        ' recreating steps.
        If Not IsNothing(masterStepList) Then Exit Sub

        ' Steps are created and added in this order: server, FROM, JOIN, 2nd JOIN, SELECT, TOP,
        ' WHERE, ORDER BY, Finish.
        masterStepList = New ArrayList
        masterStepList.Add(DatabaseServerStepName)
        masterStepList.Add(TablesStepName)
        masterStepList.Add(JoinStepName)
        masterStepList.Add(JoinStepName2)
        masterStepList.Add(FieldStepName)
        masterStepList.Add(ShowStepName)
        masterStepList.Add(QueryStepName)
        masterStepList.Add(OrderByStepName)
        masterStepList.Add(FinishStepName)
        ' The steps this panel's wizard validates and offers as breadcrumbs.
        stepNamesList = GetStepList(Me.CurrentControlCBF)

        Dim stepName As String
        ' A failure while creating one step is reported inside SetStepObject, and the loop goes on
        ' with the rest.
        For Each stepName In masterStepList
            SetStepObject(stepName)
        Next

        ' Enabling runs after all steps exist, because it rewires NextStep and PreviousStep across
        ' several steps and loads the second join step's lists. UpdateTOPAndWHEREEnabling reads
        ' d.Cluster, which is whatever the dialog holds at this point.
        UpdateJoinEnabling()
        UpdateTOPAndWHEREEnabling()
        UpdateOrderByEnabling()
    End Sub

#End Region

    Friend Overrides Function GetOptionalStepBreadcrumbs() As ArrayList
        ' Offers breadcrumbs in stepNamesList order. Before InitializeMasterList has run, the list
        ' is Nothing and the result is empty.
        Dim steps As ArrayList = New ArrayList()
        If Not IsNothing(stepNamesList) Then
            For Each stepName As String In stepNamesList
                AddBreadCrumbIfExisting(stepName, steps)
            Next
        End If

        Return steps
    End Function 'GetOptionalStepBreadcrumbs

    Protected Overrides Sub ValidateWizardSteps(ByRef e As System.ComponentModel.CancelEventArgs)
        ' Steps are validated in wizard order. The first one that cancels becomes the current
        ' step, and later steps are not validated. Steps that were not created, or are not in
        ' stepNamesList, are skipped.
        Dim steps() As PageBuilderBaseWizardStep = _
            New PageBuilderBaseWizardStep() _
                {Me._databaseServerStep, _
                Me._tableStep, _
                Me._joinStep, _
                Me._joinStep2, _
                Me._fieldsStep, _
                Me._showStep, _
                Me._queryStep, _
                Me._orderByStep, _
                Me._finishStep}

        For Each s As PageBuilderBaseWizardStep In steps

            If Not IsNothing(s) AndAlso Me.stepNamesList.Contains(s.Name) Then
                s.OnValidateStep(e)
                If e.Cancel Then
                    JumpToStep(s)
                    Exit For ' no need to validate rest of steps
                End If
            End If

        Next

        'after validation the steps, if no other problems, validate if there is multiple join path. if there is,
        'make sure, the join step is marked as being complete.
        If Not e.Cancel _
            AndAlso Not IsNothing(_joinStep) _
            AndAlso _joinStep.Enabled _
            AndAlso _joinStep.IsMultipleJoinLists() _
            AndAlso _joinStep.IsInitialized _
            AndAlso _tableStep.NextStep = JoinStepName Then

            ' After the per-step checks, the first join path is required when the first join step
            ' is enabled, initialized, offers more than one path and is reached from FROM. Leaving
            ' it unset cancels Finish, jumps to that step and shows a message.
            If IsNothing(_joinStep.SelectedModifiedJoinList) Then
                'the join path is incomplete
                e.Cancel = True
                JumpToStep(_joinStep)
                MessageBox.Show(Me, "Please specify a complete path to join the field on the left with the table on the right, or press the Reset Path button.", "Incomplete Joins Path", MessageBoxButtons.OK)
            End If
        End If

        If Not e.Cancel _
            AndAlso Not IsNothing(_joinStep2) _
            AndAlso _joinStep2.Enabled _
            AndAlso _joinStep2.IsMultipleJoinLists() _
            AndAlso _joinStep2.IsInitialized Then

            ' The second join step is on the route when FROM leads straight to it, or leads to the
            ' first join step that leads on to it. Only then does a missing second path cancel.
            If (_tableStep.NextStep = JoinStepName2) OrElse ((_tableStep.NextStep = JoinStepName) AndAlso (_joinStep.NextStep = JoinStepName2)) Then
                If IsNothing(_joinStep2.SelectedModifiedJoinList) Then
                    'the join path is incomplete
                    e.Cancel = True
                    JumpToStep(_joinStep2)
                    MessageBox.Show(Me, "Please specify a complete path to join the field on the left with the table on the right, or press the Reset Path button.", "Incomplete Joins Path", MessageBoxButtons.OK)
                End If
            End If
        End If
    End Sub

    Protected Overrides Sub OnVideoClicked(ByVal e As EventArgs)
        ' Opens the help video for multi-table joins.
        HelpMenuHandler.ShowVideo("Video:MultiTableJoin")
    End Sub

    ''' <summary>
    ''' Every component with a Type attribute gets all nine steps, whatever the type. Nothing, or a
    ''' component without Type, gets an empty list, so ValidateWizardSteps validates no step and no
    ''' optional breadcrumbs are offered.
    ''' </summary>
    Friend Shared Function GetStepList(ByVal comp As GalvaVik.Designer.Cdf.ComponentAttributeGroup) As ArrayList

        Dim stepList As ArrayList = New ArrayList()

        If Not comp Is Nothing Then
            If comp.IsAttributePresent("Type") Then

                Dim controlType As String = comp.GetAttribute("Type", Nothing)
                stepList.Add(DatabaseServerStepName)
                stepList.Add(TablesStepName)
                stepList.Add(JoinStepName)
                stepList.Add(JoinStepName2)
                stepList.Add(FieldStepName)
                stepList.Add(ShowStepName)
                stepList.Add(QueryStepName)
                stepList.Add(OrderByStepName)
                stepList.Add(FinishStepName)
            End If
        End If

        Return stepList
    End Function

    ''' <summary>
    ''' Returns the Prefix of the first query link whose left side has Type "TableField", compared
    ''' case-sensitively. Links missing either key are skipped, and "" means no layout table, which
    ''' disables the second join step.
    ''' </summary>
    Private Function GetLayoutTableName() As String
        'Retrieve from query .. JOINS .. TableToJoin
        If Not CurrentControlCBF.querys Is Nothing Then
            For Each col As Hashtable In CurrentControlCBF.GetQuerys()
                If Not col.ContainsKey("LeftQueryContent") Then
                    Continue For
                End If
                Dim leftQuery As Hashtable = CType(col("LeftQueryContent"), Hashtable)
                If Not leftQuery.ContainsKey("Type") Then
                    Continue For
                End If

                If leftQuery("Type").ToString.Equals("TableField", StringComparison.InvariantCulture) Then
                    If leftQuery.ContainsKey("Prefix") Then
                        Dim tableName As String = leftQuery("Prefix").ToString
                        Return tableName
                    End If
                End If
            Next
        End If
        Return ""
    End Function

    ''' <summary>
    ''' The second join step is enabled only when a layout table exists and more than one join path
    ''' leads to it. Building the answer also reloads that step's lists and diagrams.
    ''' </summary>
    Private Function IsSecondJoinStepEnabled() As Boolean
        Dim d As PageBuilderWizardDialog = PageBuilderWizardDialog.Instance
        Dim toTableName As String
        Dim layoutTableName As String = Me.GetLayoutTableName()
        Dim tableList As New List(Of String)
        Dim tabName As String = ""
        Dim modifiedJoin As BlockEditor.Join = Nothing

        ' Clearing the selection here means PrepareForFinishStep writes a single join list for
        ' this control.
        If layoutTableName = "" Then
            _joinStep2.SelectedModifiedJoinList = Nothing
            Return False
        End If
        Dim tabDef11 As SchemaManagement.XmlTableDefinition = GetLinkedOrUnlinkedTableDef(layoutTableName, d.CurrentDBConnection)
        If Not IsNothing(tabDef11.GetPrimaryColumns) AndAlso tabDef11.GetPrimaryColumns().Count > 0 Then
            tabName = CType(tabDef11.GetPrimaryColumns()(0), String)
        End If
        If Not IsNothing(_joinStep) AndAlso _joinStep.SelectedModifiedJoinList IsNot Nothing AndAlso _joinStep.SelectedModifiedJoinList.Count > 0 Then 'could be enabled
            ' The sources are every table on the first step's chosen path, each listed once. For
            ' example, a path A to B and B to C gives A, B, C.
            For Each modifiedJoin In _joinStep.SelectedModifiedJoinList
                If Not tableList.Contains(modifiedJoin.FromTable.TableName) Then
                    tableList.Add(modifiedJoin.FromTable.TableName)
                End If
                If Not tableList.Contains(modifiedJoin.ToTable.TableName) Then
                    tableList.Add(modifiedJoin.ToTable.TableName)
                End If
            Next
            ' The value 6 and the following flags match those passed to the JoinsSelectionStep
            ' constructors in SetStepObject.
            _joinStep2.ApplyToLists(tableList, layoutTableName, Nothing, Nothing, 6, True, Nothing, False)
            _joinStep2.InitializeDiagrams(True)
            If _joinStep2.IsMultipleJoinLists Then
                Return True
            Else
                Return False
            End If
        ElseIf (Me.FromTable() <> "") AndAlso (IsDataSource()) Then
            ' With no first-step selection, a data source falls back to its FROM table alone as
            ' the source. Any other control leaves the step disabled.
            toTableName = Me.FromTable()
            tableList.Add(toTableName)
            _joinStep2.ApplyToLists(tableList, layoutTableName, Nothing, Nothing, 6, True, Nothing, False)
            _joinStep2.InitializeDiagrams(True)
            If _joinStep2.IsMultipleJoinLists Then
                Return True
            Else
                Return False
            End If
        End If
        Return False
    End Function

    Friend Sub UpdateJoinEnabling()
        'Determine if number of joins exists.  If there is a single path exists, no reason to go to JoinsStep[1]
        Dim isJoinStepEnabled As Boolean = False
        ' The first join step is offered only when more than one join path exists. With a single
        ' path there is nothing to choose, and the step is bypassed.
        If (Not IsNothing(_joinStep)) AndAlso (_joinStep.IsMultipleJoinLists) Then
            isJoinStepEnabled = True
        End If

        ' Evaluated on every call because it also reloads the second join step's lists and may
        ' clear its selection.
        Dim isSecondJoinStepEnabled As Boolean = Me.IsSecondJoinStepEnabled()

        'Update the Enabling of the BreadCrumbs.
        Dim breadCrumb1 As TSWizards.BreadCrumb = CType(BreadCrumbs(Me.JoinStepName), TSWizards.BreadCrumb)
        Dim breadCrumb2 As TSWizards.BreadCrumb = CType(BreadCrumbs(Me.JoinStepName2), TSWizards.BreadCrumb)

        'If the second JoinStep has been initialized, must update the chain of joins (setting the next project).
        If isJoinStepEnabled Then
            ' Three routes result: FROM, JOIN, 2nd JOIN, SELECT; or FROM, JOIN, SELECT; or FROM,
            ' SELECT. When the first join step is bypassed, the second is not on the route either,
            ' even if its breadcrumb is enabled.
            If isSecondJoinStepEnabled Then
                _tableStep.NextStep = Me.JoinStepName
                _joinStep.NextStep = Me.JoinStepName2
                _fieldsStep.PreviousStep = Me.JoinStepName2
            Else
                _tableStep.NextStep = Me.JoinStepName
                _joinStep.NextStep = Me.FieldStepName
                _fieldsStep.PreviousStep = Me.JoinStepName
            End If
        Else
            _tableStep.NextStep = Me.FieldStepName
            _joinStep.NextStep = Me.JoinStepName2
            _fieldsStep.PreviousStep = Me.TablesStepName
        End If

        breadCrumb1.SetEnabled(isJoinStepEnabled)
        breadCrumb2.SetEnabled(isSecondJoinStepEnabled)
    End Sub

    Friend Sub UpdateTOPAndWHEREEnabling()
        Dim d As PageBuilderWizardDialog = PageBuilderWizardDialog.Instance

        ' TOP applies only to data sources, and only when the show step is not in filter mode and
        ' no date cluster is set.
        Dim isShowStepEnabled As Boolean = (IsDataSource() AndAlso Not _showStep.IsFilter AndAlso d.Cluster Is Nothing)

        'Update the Enabling of the QueryStep.
        Dim tableDef As SchemaManagement.XmlTableDefinition = Nothing
        If Me.CurrentControlCBF.TableName <> "" Then
            tableDef = GetLinkedOrUnlinkedTableDef(Me.CurrentControlCBF.TableName, d.CurrentDBConnection)
        End If
        ' WHERE is dropped only for a virtual table while the show step is in filter mode.
        Dim isQueryStepEnabled As Boolean = True
        If Not IsNothing(tableDef) AndAlso tableDef.Type = Definition.TABLETYPES.VIRTUAL AndAlso _showStep.IsFilter Then
            isQueryStepEnabled = False
        End If

        ' If TOP is off, SELECT leads directly to WHERE. When WHERE is off as well, the block
        ' below overrides this, so SELECT leads to ORDER BY.
        If Not isShowStepEnabled Then
            'Included "_showStep.NextStep = _orderByStep.Name" since ShowStep may have been disabled earlier
            _fieldsStep.NextStep = Me.QueryStepName
            _queryStep.PreviousStep = Me.FieldStepName

            Me.EnableBreadCrumb(Me.ShowStepName, False)
        End If

        If Not isQueryStepEnabled Then
            ' If WHERE is the current step when it gets disabled, the wizard moves to ORDER BY
            ' before rewiring.
            If CurrentStep Is _queryStep Then
                JumpToStep(_orderByStep)
            End If

            'order must be changed back when query step is disabled
            If isShowStepEnabled Then
                _showStep.NextStep = Me.OrderByStepName
                _orderByStep.PreviousStep = Me.ShowStepName
            Else
                _fieldsStep.NextStep = Me.OrderByStepName
                _orderByStep.PreviousStep = Me.FieldStepName
            End If

            Me.EnableBreadCrumb(Me.QueryStepName, False)
        End If
    End Sub

    Friend Sub UpdateOrderByEnabling()
        'Update the Enabling of the OrderByStep.
        Dim d As PageBuilderWizardDialog = PageBuilderWizardDialog.Instance
        ' ORDER BY applies only without a date cluster. With a cluster, WHERE leads straight to
        ' Finish.
        Dim isOrderByEnabled As Boolean = IsNothing(d.Cluster)
        If isOrderByEnabled Then
            _queryStep.NextStep = Me.OrderByStepName
            _orderByStep.PreviousStep = Me.QueryStepName
        Else
            _queryStep.NextStep = Me.FinishStepName
            _finishStep.PreviousStep = Me.QueryStepName
        End If

        ' The ORDER BY breadcrumb is disabled in both cases; only the Next and Previous links
        ' differ.
        Me.EnableBreadCrumb(Me.OrderByStepName, False)
    End Sub

    Public Event SelectionCompleted(ByVal sender As TSWizards.BaseStep)
    Public Delegate Sub RaiseSelectionCompletedDelegate(ByVal sender As TSWizards.BaseStep)
    Public Delegate Sub RaiseSelectionStartedDelegate()

    ''' <summary>
    ''' Set to true whenever a join selection completes, whichever join step raised it.
    ''' </summary>
    Friend JoinChangedForSelectStep As Boolean = False
    ''' <summary>
    ''' Guards against reentry. A completion raised while the handler is still running skips the
    ''' join update but still raises SelectionCompleted.
    ''' </summary>
    Private _joinSelectionHandlingInProgress As Boolean = False

    ''' <summary>
    ''' Handed to both join steps in SetStepObject. It is typed as the SumsCountsWizard delegate but
    ''' points to this class's handler.
    ''' </summary>
    Public RaiseSelectionCompletedEvent As SumsCountsWizard.RaiseSelectionCompletedDelegate = New SumsCountsWizard.RaiseSelectionCompletedDelegate(AddressOf RaiseSelectionCompletedEventHandler)

    Private Sub RaiseSelectionCompletedEventHandler(ByVal sender As TSWizards.BaseStep)
        ' Runs UpdateJoinEnabling only for the first join step; the event is raised in every case.
        If Not _joinSelectionHandlingInProgress Then
            _joinSelectionHandlingInProgress = True
            JoinChangedForSelectStep = True
            If _joinIsFirst Then
                UpdateJoinEnabling()
            End If
            _joinSelectionHandlingInProgress = False
        End If
        RaiseEvent SelectionCompleted(sender)
    End Sub

    Public Event SelectionStarted()

    ''' <summary>
    ''' Handed to both join steps together with the completion delegate and simply forwards the
    ''' start of a selection.
    ''' </summary>
    Public RaiseSelectionStartedEvent As SumsCountsWizard.RaiseSelectionStartedDelegate = New SumsCountsWizard.RaiseSelectionStartedDelegate(AddressOf RaiseSelectionStartedEventHandler)

    Private Sub RaiseSelectionStartedEventHandler()
        RaiseEvent SelectionStarted()
    End Sub

    'Returns all tables referred to by FROM and Joins
    Public Function FromTable() As String
        ' Table precedence is as follows. First, the PopulateFrom property, when it names a table
        ' known on the current connection. Next, when the control is bound to a table and a
        ' foreign-key field, the referenced table. Otherwise, the control's TableName. Example:
        ' TableName ORDERS and FieldName CUST_ID referencing CUSTOMER give CUSTOMER.
        Dim panelCBF As Cdf.ComponentAttributeGroup = CurrentControlCBF
        If panelCBF.IsPropertyExists("InternalUse:PopulateFrom", True) Then
            Dim d As PageBuilderWizardDialog = PageBuilderWizardDialog.Instance
            Dim fromTableName As String = panelCBF.GetPropertyString("InternalUse:PopulateFrom", False, Nothing)
            If Not IsNothing(d) AndAlso Not IsNothing(d.CurrentDBConnection) Then
                Dim tabDef As SchemaManagement.XmlTableDefinition = GetLinkedOrUnlinkedTableDef(fromTableName, d.CurrentDBConnection)
                If Not IsNothing(tabDef) Then
                    Return fromTableName
                End If
            End If
        End If
        If Not panelCBF.TableName = "" AndAlso Not panelCBF.FieldName = "" Then 'Return master record of DS
            Dim d As PageBuilderWizardDialog = PageBuilderWizardDialog.Instance
            Dim tabDef2 As SchemaManagement.XmlTableDefinition = GetLinkedOrUnlinkedTableDef(panelCBF.TableName, d.CurrentDBConnection)
            If Not IsNothing(tabDef2) Then
                Dim colDef As SchemaManagement.ColumnDefinition = tabDef2.GetColumnByAnyName(panelCBF.FieldName)
                If Not IsNothing(colDef) AndAlso colDef.ForeignKeyTable <> "" Then
                    Return colDef.ForeignKeyTable
                End If
            End If
        End If
        Return panelCBF.TableName
    End Function

    'Returns all tables referred to by Joins
    Public Function ToTable() As String()
        ' Returns one entry per stored join list, its TableToJoin, in list order. It returns
        ' Nothing when there are no joins, so callers check for Nothing before reading Length.
        Dim panelCBF As Cdf.ComponentAttributeGroup = CurrentControlCBF
        If Not panelCBF.Joins Is Nothing AndAlso panelCBF.Joins.Length > 0 Then
            Dim tableNames(panelCBF.Joins.Length - 1) As String
            For i As Integer = 0 To panelCBF.Joins.Length - 1
                tableNames(i) = panelCBF.Joins(i).TableToJoin
            Next
            Return tableNames
        Else
            Return Nothing
        End If
    End Function
    ''' <summary>
    ''' Creates the step object for one name and registers it under that name with its images,
    ''' caption and flag. An unknown name still reaches AddStep.
    ''' </summary>
    Private Sub SetStepObject(ByVal stepName As String)
        Try
            Dim inSumStep As Boolean = True

            'Either need to check if !this.stepNameList.Contains(stepName).
            'Or I need to set the stepName to nothing before I loop.
            If stepName = Me.DatabaseServerStepName Then
                _databaseServerStep = New PageBuilderDatabaseServerStep
            ElseIf stepName = Me.TablesStepName Then
                _tableStep = New TablesStep
            ElseIf stepName = Me.JoinStepName Then
                ' Both join steps start from the FROM table as their only source. Each takes its
                ' target and preselected joins from the stored join list of the same index: list 0
                ' for JOIN, list 1 for 2nd JOIN. With fewer stored lists, the target is "" and no
                ' joins are preselected.
                Dim controlCBF As Cdf.ComponentAttributeGroup = Me.CurrentControlCBF
                Dim selectedTables As List(Of String) = New List(Of String)
                If selectedTables.Count = 0 AndAlso FromTable() <> "" Then
                    selectedTables.Add(FromTable())
                End If

                Dim toTableName As String = ""
                If Not IsNothing(Me.ToTable) AndAlso Me.ToTable.Length > 0 Then _
                   toTableName = Me.ToTable(0)
                Dim joinsTable1 As Cdf.Generated.JoinsListType = Nothing
                If Not controlCBF Is Nothing AndAlso Not controlCBF.Joins Is Nothing AndAlso controlCBF.Joins.Length > 0 Then
                    joinsTable1 = controlCBF.Joins(0)
                End If
                ' Each join step gets the shared completion and start delegates, so selections in
                ' either step reach RaiseSelectionCompletedEventHandler.
                _joinStep = New JoinsSelectionStep(selectedTables, _
                                                toTableName, _
                                                Nothing, Nothing, _
                                                RaiseSelectionCompletedEvent, RaiseSelectionStartedEvent, _
                                                True, _
                                                joinsTable1, 6, False)
                ' The Name must equal the step name, because ValidateWizardSteps checks steps
                ' against stepNamesList by Name.
                _joinStep.Name = JoinStepName
                If (selectedTables.Count > 0) AndAlso (toTableName <> "") Then
                    inSumStep = True
                End If
            ElseIf stepName = Me.JoinStepName2 Then
                Dim controlCBF As Cdf.ComponentAttributeGroup = Me.CurrentControlCBF
                Dim selectedTables As List(Of String) = New List(Of String)
                If selectedTables.Count = 0 AndAlso FromTable() <> "" Then
                    selectedTables.Add(FromTable())
                End If

                Dim toTableName As String = ""
                If Not IsNothing(Me.ToTable) AndAlso Me.ToTable.Length > 1 Then _
                   toTableName = Me.ToTable(1)
                Dim joinsTable2 As Cdf.Generated.JoinsListType = Nothing
                If Not controlCBF Is Nothing AndAlso Not controlCBF.Joins Is Nothing AndAlso controlCBF.Joins.Length > 1 Then
                    joinsTable2 = controlCBF.Joins(1)
                End If
                ' Same construction as the first join step, but with the second stored join list
                ' and its target.
                _joinStep2 = New JoinsSelectionStep(selectedTables, _
                                                toTableName, _
                                                Nothing, Nothing, _
                                                RaiseSelectionCompletedEvent, RaiseSelectionStartedEvent, _
                                                True, _
                                                joinsTable2, 6, False)
                _joinStep2.Name = JoinStepName2
                If (selectedTables.Count > 0) AndAlso (toTableName <> "") Then
                    inSumStep = True
                End If
            ElseIf stepName = Me.QueryStepName Then
                _queryStep = New QueryWizardQueryStep
            ElseIf stepName = Me.OrderByStepName Then
                _orderByStep = New QueryWizardOrderByStep
            ElseIf stepName = Me.FieldStepName Then
                _fieldsStep = New QueryWizardFieldStep
            ElseIf stepName = Me.FinishStepName Then
                _finishStep = New QueryFinishStep
            ElseIf stepName = Me.ShowStepName Then
                _showStep = New ShowStep()
            End If

            ' The step just made is added under its step name. Exceptions are reported and
            ' swallowed, so one failing step does not stop InitializeMasterList from creating
            ' the rest.
            AddStep(stepName, Me(stepName), Me.StepEnableImg(stepName), Me.StepDisableImg(stepName), Me.StepDescription(stepName), inSumStep)
        Catch ex As Exception
            ' Reports the exception and returns, leaving this step unregistered while the other
            ' steps are still created.
            PagePropertiesPageUtils.HandleException(ex)
        End Try
    End Sub

    Private ReadOnly Property StepEnableImg(ByVal stepName As String) As Image
        Get
            ' Both join steps share one image; an unknown name gets Nothing.
            Select Case stepName
                Case Me.DatabaseServerStepName : Return imgDBServer
                Case Me.TablesStepName : Return imgTables
                Case Me.JoinStepName : Return imgJoin
                Case Me.JoinStepName2 : Return imgJoin
                Case Me.QueryStepName : Return imgQuery
                Case Me.OrderByStepName : Return imgOrderBy
                Case Me.FieldStepName : Return imgFields
                Case Me.ShowStepName : Return imgShow
                Case Me.FinishStepName : Return imgFinish
            End Select
            Return Nothing
        End Get
    End Property

    Private ReadOnly Property StepDisableImg(ByVal stepName As String) As Image
        Get
            Select Case stepName
                Case Me.DatabaseServerStepName : Return imgDBServerDisabled
                Case Me.TablesStepName : Return imgTablesDisabled
                Case Me.JoinStepName : Return imgJoinDisabled
                Case Me.JoinStepName2 : Return imgJoinDisabled
                Case Me.QueryStepName : Return imgQueryDisabled
                Case Me.OrderByStepName : Return imgOrderByDisabled
                Case Me.FieldStepName : Return imgFieldsDisabled
                Case Me.ShowStepName : Return imgShowDisabled
                Case Me.FinishStepName : Return imgFinishDisabled
            End Select
            Return Nothing
        End Get
    End Property

    Private ReadOnly Property StepDescription(ByVal stepName As String) As String
        Get
            ' Each caption names the SQL clause its step edits: FROM for tables, SELECT for
            ' fields, TOP for show, WHERE for the query step.
            Select Case stepName
                Case Me.DatabaseServerStepName : Return "Database Server"
                Case Me.TablesStepName : Return "FROM"
                Case Me.JoinStepName : Return "JOIN"
                Case Me.JoinStepName2 : Return "2nd JOIN"
                Case Me.FieldStepName : Return "SELECT"
                Case Me.QueryStepName : Return "WHERE"
                Case Me.ShowStepName : Return "TOP"
                Case Me.OrderByStepName : Return "ORDER BY"
                Case Me.FinishStepName : Return "Finish"
            End Select
            Return Nothing
        End Get
    End Property

#Region " Query Wizard Related "

    ''' <summary>
    ''' Resolves a column name to the schema's unique name for default Group By and compile values.
    ''' A blank name or an unknown table gives "". For a virtual table with a non-blank alias, the
    ''' lookup by name and alias replaces the lookup by any name. If no column is found, the name is
    ''' returned unchanged.
    ''' </summary>
    Public Function GetTableAliasFieldValue(ByVal TableName As String, ByVal TableAlias As String, ByVal ColumnName As String) As String
        'this function is used for default Group By and compile value
        Try
            Dim d As PageBuilderWizardDialog = PageBuilderWizardDialog.Instance
            'input there are 2 scenarios right now,
            '1. single table, columnName is from database
            '2. virtual table, columnName could be Column DisplayName or UniqueName
            If (ColumnName Is Nothing) OrElse (ColumnName.Trim() = "") Then
                Return ""
            End If

            'always try to find the tableDefinition
            Dim tableDef As XmlTableDefinition = d.SchemaManager.GetCurrentlyLinkedTableDefinition(TableName)
            If (tableDef Is Nothing) Then
                Return ""
            End If

            ' try to find the real column from schema
            Dim column As ColumnDefinition = tableDef.GetColumnByAnyName(ColumnName)
            If (tableDef.Type = Definition.TABLETYPES.VIRTUAL And Not TableAlias.Trim = "") Then
                column = tableDef.GetColumn(ColumnName, TableAlias)
            End If

            If (column Is Nothing) Then
                Return ColumnName
            Else
                Return column.UniqueName
            End If
        Catch ex As Exception
            ' Any failure is rethrown as a new exception. Its message is the inner exception's
            ' text when there is one, else the full text of the caught exception, and the caught
            ' exception is attached as its cause.
            Throw New Exception(If(ex.InnerException Is Nothing, ex.ToString(), ex.InnerException.ToString()), ex)
        End Try
    End Function

#End Region

End Class

End Namespace
