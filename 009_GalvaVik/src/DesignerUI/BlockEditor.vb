' Backs the block editor control that edits the layout of the current panel. RefreshBlockEditor
' takes a DataLayout, records its panel and layout table, and rebuilds the grid, data source tree
' and tabs only when the XML file, layout type or layout name changed or a rebuild is forced.
' RefreshTabs builds the navigator pages from the layout manager's TabsList, or refreshes just the
' selected page when the page set already matches. _ProgrammaticTabChange makes the selection
' handler ignore changes made while pages are mutated. masterDictionary holds the upper-cased
' names already taken, which GetUniqueName checks new names against.
Imports BaseClasses.Configuration

Imports GalvaVik.Designer
Imports GalvaVik.Designer.Cdf
Imports GalvaVik.DesignerUI.Main
Imports GalvaVik.DesignerUI.PageBuilder
Imports GalvaVik.DesignerUI.CatapultControls
Imports GalvaVik.Designer.SchemaManagement

Namespace DesignerUI
Partial Friend Class BlockEditor
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' The _Prev fields snapshot the last layout RefreshBlockEditor handled, and a full rebuild is
    ''' skipped while all three still match. ResetBlockEditor clears them to force the next rebuild.
    ''' </summary>
    Private _PrevComponentType As LayoutType
    Private _PrevPanelName As String
    Private _PrevXMLPath As String

    Private _prevPageDef As String


    ''' <summary>
    ''' When set and its code editor page is selected, CommitCodeAndConfigureTabChanges saves its
    ''' pending code.
    ''' </summary>
    Friend _CurrentCodeTabs As CodeTabs
    Private _CurrentFormulaTab As FormulaTabInPagesTab

    ''' <summary>
    ''' Used as a set: keys are names upper-cased with the invariant culture and values are empty
    ''' strings, so lookups ignore case. It is rebuilt on every RefreshBlockEditor call.
    ''' </summary>
    Private masterDictionary As Hashtable

    ''' <summary>
    ''' Set by ResetPanelProtoType from the panel's PanelStyle attribute. It stays Nothing when the
    ''' panel is missing or has no style, and then no layout location is chosen.
    ''' </summary>
    Friend PanelProtoType As PanelControl

    REM *****************************************************
    REM *****************  Blockl Editor Tabs ***************
    REM *****************************************************


    Private _ProgrammaticTabChange As Boolean
    ''' <summary>
    ''' When True, RefreshBlockEditor only repopulates the data source tree and the tabs, leaving
    ''' the grid, snapshot and master dictionary as they were.
    ''' </summary>
    Private NewControlDropping As Boolean

    ''' <summary>
    ''' Cleared at the start of every RefreshBlockEditor call that gets past the control-drop path.
    ''' </summary>
    Friend Shared ForceBlockEditorRefresh As Boolean

    ''' <summary>
    ''' Holds the page Name, not the display Text, and is Shared, so every instance of the editor
    ''' sees the same value.
    ''' </summary>
    Private Shared _selectedTabPageName As String

    Friend WithEvents TabControl1 As ComponentFactory.Krypton.Navigator.KryptonNavigator
    Friend WithEvents DataGridEditor1 As GalvaVik.Designer.CustomDataGrid.DataGridEditor
    Friend WithEvents PropertySheet As GalvaVik.DesignerUI.PropertySheet
    ''' <summary>
    ''' These tab fields are created by InitializeTabs. ResetTabs skips any that are Nothing, while
    ''' RefreshTabs uses them directly.
    ''' </summary>
    Friend WithEvents FTab As FieldTab
    Friend WithEvents FBTab As FilterButtonsTab
    Friend WithEvents PTab As ReportFormTab
    Friend WithEvents GTab As Global.GalvaVik.OthersTab
    Friend WithEvents HeaderFooterMenuTab As Global.GalvaVik.HeaderFooterMenuTab
    Friend WithEvents Ntab As Global.GalvaVik.NoObjectTab
    Friend WithEvents FilterTab As FiltersTab
    Friend WithEvents BTab As ButtonsTab
    Friend WithEvents RTab As RowButtonsTab
    Friend WithEvents AboveFilterTab As AboveColumnFiltersTab
    Friend WithEvents PBTab As PageButtonsTab
    Friend WithEvents CTab As ChartsTab

    '******************************************************
    '****************  Refresh the Block Editor ***********
    '******************************************************
    Friend Sub RefreshBlockEditor(ByRef dL As DataLayout, ByVal position As GalvaVik.Designer.CustomDataGrid.Position, Optional ByVal forceInit As Boolean = False)
        ' On the drop path dL is not checked or stored, so the tabs refresh against the previously
        ' stored CurrentDataLayout.
        If NewControlDropping = True Then
            ' Otherwise the selected tables are not added under the master data layout on the Datatsource Tab.     
            ' Refresh the Datasource under the master data layout when new control is dropped
            PopulateSelectedTablesTree()
            RefreshTabs()
            Exit Sub
        End If
        ' Cleared before the Nothing check, so even a call without a layout consumes the forced
        ' refresh.
        ForceBlockEditorRefresh = False
        If dL Is Nothing Then
            Return
        End If

        ' Everything below reads these: ResetPanelProtoType and GetLayoutTableName use the panel
        ' name, and RefreshTabs uses CurrentDataLayout.
        Me.CurrentDataLayout = dL
        Me.CurrentPanelName = dL.PanelControlName

        ' The state of CurLayoutTable creates a table context (this layout has table xyz).
        ' All  tables used for a layout derive from this layoutTable.
        Me.CurLayoutTable = GetLayoutTableName(CurrentPanelName, CompDef)

        DataGridEditor1.Visible = True

        ' Must run before the layout location is chosen, because that choice depends on the
        ' prototype for the current panel's style.
        ResetPanelProtoType()

        Dim forcerefresh As Boolean
        ' A rebuild is skipped only if a previous call recorded an XML path, the path, layout type
        ' and layout name all equal the recorded ones, and forceInit is False. The first call
        ' always rebuilds because _PrevXMLPath is still Nothing. Switching to a layout with a
        ' different name also rebuilds, even if it has the same type.
        If Not _PrevXMLPath Is Nothing AndAlso _
            _PrevXMLPath = MainForm.Instance.CurrentStateManager.XMLFilePath AndAlso _
            _PrevComponentType = dL.Type AndAlso _
            _PrevPanelName = dL.Name AndAlso _
            Not forceInit Then
            forcerefresh = False
        Else
            forcerefresh = True
        End If

        If forcerefresh Then
            ' Configure the Data Grid
            Dim blocksModified As Boolean = False
            Dim pageStructureChanged As Boolean = False
            Dim layoutManager As BaseLayout = Nothing
            ' The checks below run in order and a later match overwrites an earlier one, so a
            ' workflow data source wins over a record or table panel. With no prototype or no
            ' match, this keeps the enum's default value.
            Dim layoutLocation As GalvaVik.Designer.BaseLayout.LayoutLocationType = Nothing

            If Not (PanelProtoType Is Nothing) Then
                If (GalvaVik.Designer.PanelTemplateManager.IsRecordPanel(PanelProtoType.PanelType)) Then
                    layoutLocation = BaseLayout.LayoutLocationType.SingleRecordPanel
                End If

                If (GalvaVik.Designer.PanelTemplateManager.IsTablePanel(PanelProtoType.PanelType)) Then
                    layoutLocation = BaseLayout.LayoutLocationType.TablePanel
                End If

                If (GalvaVik.Designer.PanelTemplateManager.IsWorkFlowPanel(PanelProtoType.PanelDataSourceType)) Then
                    layoutLocation = BaseLayout.LayoutLocationType.WorkflowData
                End If
            End If


            layoutManager = Nothing

            ' The type comparison ignores case, so "master" and "MASTER" both make the layout
            ' manager treat the component as a master.
            If (String.Equals(Me.CompDef.GetSelfAttribute("Type", Nothing), "Master", StringComparison.InvariantCultureIgnoreCase)) Then
                layoutManager = Me.CurrentDataLayout.LayoutManager(True, layoutLocation, DeviceSize())
            Else
                layoutManager = Me.CurrentDataLayout.LayoutManager(False, layoutLocation, DeviceSize())
            End If
            ' set the layour manager's look up context
            layoutManager.ParentDataLayout = MainForm.Instance.CurrentDesignAndPreviewPage.GetPanelParentLayout()
            ' Re-points the property sheet at the current component definition, keeping the
            ' control name it already had selected.
            Me.PropertySheet.SetPropertyGridListItem(Me.CompDef, Me.PropertySheet.SelectedControlName)

            ' The grid must be initialised before the data source step below, because that step
            ' reads CurrentGrid.CurrentTagID.
            Me.DataGridEditor1.Initialize(layoutManager, position)

            PopulateSelectedTablesTree()

            ' Every page currently in the navigator is marked to reset on its next visit before
            ' RefreshTabs either reuses or rebuilds the page set. Each page is expected to be a
            ' BaseToolBoxTab.
            For Each booTab As BaseToolBoxTab In Me.TabControl1.Pages
                booTab.ResetOnNextVisit()
            Next
            RefreshTabs()
        End If

        ' This runs on every call, even when the grid was not rebuilt, so the data source tab
        ' follows the grid's current tag. There is no data source tab until a control's row is shown.
        Dim booFlexCrud As ComponentAttributeGroup
        booFlexCrud = CompDef.GetCompositor(DataGridEditor1.CurrentGrid.CurrentTagID, True)
        DataSourceTab?.ResetOnNextVisit(booFlexCrud, True)

        ' The snapshot is recorded after a rebuild, so the next call with the same file, type and
        ' name takes the cheaper path.
        _PrevXMLPath = MainForm.Instance.CurrentStateManager.XMLFilePath
        _PrevPanelName = CurrentDataLayout.Name
        _PrevComponentType = CurrentDataLayout.Type

        ' Starts from the names in the state manager's LD and then adds each compositor name and
        ' the container name. For example, a compositor "Panel1" becomes the key "PANEL1".
        Me.masterDictionary = PageUtils.GetMasterDictionary(MainForm.Instance.CurrentStateManager.LD)


        Dim compositors() As ComponentAttributeGroup = Me.CompDef.GetCompositors("")
        For Each compositor As ComponentAttributeGroup In compositors
            ' The Contains check keeps Hashtable.Add from throwing on a key already present.
            If Not masterDictionary.Contains(BaseClasses.Utils.StringUtils.InvariantUCase(compositor.Name)) Then
                masterDictionary.Add(BaseClasses.Utils.StringUtils.InvariantUCase(compositor.Name), "")
            End If
        Next compositor

        Dim containerName As String = ""
        ' The container name is added only when the CDF has a non-empty Name attribute.
        If MainForm.Instance.CurrentStateManager.CDF.IsSelfAttributeExisting("Name") Then
            containerName = MainForm.Instance.CurrentStateManager.CDF.GetSelfAttribute("Name", Nothing)
        End If
        If containerName <> "" Then
            If Not masterDictionary.ContainsKey(BaseClasses.Utils.StringUtils.InvariantUCase(containerName)) Then
                masterDictionary.Add(BaseClasses.Utils.StringUtils.InvariantUCase(containerName), "")
            End If
        End If

    End Sub

    Private Sub ResetBlockEditor()
        ' With _PrevXMLPath set to Nothing, the first test in RefreshBlockEditor fails, so the
        ' next refresh rebuilds everything. _PrevComponentType goes back to the enum's default.
        _PrevXMLPath = Nothing
        _PrevComponentType = Nothing
        _prevPageDef = Nothing
        _PrevPanelName = Nothing

    End Sub


    '******************************************************
    '****************  Reset Prototype Panel **************
    '******************************************************
    Private Sub ResetPanelProtoType()
        ' Cleared first so that a panel without a style leaves the prototype as Nothing, not the
        ' previous panel's prototype.
        Me.PanelProtoType = Nothing
        Dim panelCAG As ComponentAttributeGroup = GetPanelCAG(CurrentPanelName, CompDef)
        If Not (panelCAG Is Nothing) AndAlso panelCAG.IsAttributePresent("PanelStyle") Then
            Dim panelStyle As String = panelCAG.GetAttribute("PanelStyle", Nothing)
            Me.PanelProtoType = PageBuilder.PageUtils.GetPanelProtoTypeForStyle(panelStyle)
        End If
    End Sub

    ''' <summary>
    ''' Returns Nothing when compDef is Nothing, the name is blank, or the compositor no longer
    ''' exists. panelName must not be Nothing, since Trim is called on it.
    ''' </summary>
    Friend Shared Function GetPanelCAG(ByVal panelName As String, ByVal compDef As GalvaVik.Designer.Cdf.ComponentDefinition) As ComponentAttributeGroup
        If Not (compDef Is Nothing) AndAlso panelName.Trim <> "" Then
            If compDef.IsCompositorExisting(panelName) Then
                Dim pnlCAG As ComponentAttributeGroup = compDef.GetCompositor(panelName, False)
                Return pnlCAG
            Else
                Return Nothing ' some one just deleted this outside of ID (a bad thing to do, but we should take care of), We will soon refresh.
            End If
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Saves code only if the code editor page is currently selected, then saves any formula tab,
    ''' passing False.
    ''' </summary>
    Public Sub CommitCodeAndConfigureTabChanges()
        ' update Code Tab views and commit configure tab changes
        If (Not _CurrentCodeTabs Is Nothing) AndAlso _CurrentCodeTabs.tpgCodeEditorTab.Selected Then
            ' capture a pending code change so no message is raised.
            _CurrentCodeTabs.SaveUpdatedCode()
        End If

        If Not _CurrentFormulaTab Is Nothing Then
            ' do not give GetValues a chance to run.
            _CurrentFormulaTab.Save(False)
        End If
    End Sub

    ' this is called when browser screen is switching, and we want to re-create the tabs
    Private Sub InitializeTabs()
        ' Creates fresh instances of all twelve tab fields. Pages already in the navigator are not
        ' replaced here; RefreshTabs adds these new instances when it next rebuilds.
        FTab = New FieldTab()
        PTab = New ReportFormTab()
        GTab = New OthersTab()
        Me.HeaderFooterMenuTab = New HeaderFooterMenuTab()
        Ntab = New NoObjectTab()
        FilterTab = New FiltersTab()
        BTab = New ButtonsTab()
        FBTab = New FilterButtonsTab()
        RTab = New RowButtonsTab()
        AboveFilterTab = New AboveColumnFiltersTab()
        PBTab = New PageButtonsTab()
        CTab = New ChartsTab()

        ' The navigator font is made bold first. Each tab's tree, and the no-object label, then
        ' gets a regular font derived from that bold font, so headers are bold while tab contents
        ' keep the same family and size in regular style.
        Me.TabControl1.Font = New System.Drawing.Font(Me.TabControl1.Font, Drawing.FontStyle.Bold)
        Me.FTab.trFields.Font = New System.Drawing.Font(Me.TabControl1.Font, Drawing.FontStyle.Regular)
        Me.PTab.trFields.Font = New System.Drawing.Font(Me.TabControl1.Font, Drawing.FontStyle.Regular)
        Me.GTab.trFields.Font = New System.Drawing.Font(Me.TabControl1.Font, Drawing.FontStyle.Regular)
        Me.Ntab.lblNoObject.Font = New System.Drawing.Font(Me.TabControl1.Font, Drawing.FontStyle.Regular)
        Me.FilterTab.trFields.Font = New System.Drawing.Font(Me.TabControl1.Font, Drawing.FontStyle.Regular)
        Me.BTab.trFields.Font = New System.Drawing.Font(Me.TabControl1.Font, Drawing.FontStyle.Regular)
        Me.RTab.trFields.Font = New System.Drawing.Font(Me.TabControl1.Font, Drawing.FontStyle.Regular)
        Me.AboveFilterTab.trFields.Font = New System.Drawing.Font(Me.TabControl1.Font, Drawing.FontStyle.Regular)
        Me.HeaderFooterMenuTab.trFields.Font = New System.Drawing.Font(Me.TabControl1.Font, Drawing.FontStyle.Regular)
        Me.FBTab.trFields.Font = New System.Drawing.Font(Me.TabControl1.Font, Drawing.FontStyle.Regular)
        Me.PBTab.trFields.Font = New System.Drawing.Font(Me.TabControl1.Font, Drawing.FontStyle.Regular)
        Me.CTab.trFields.Font = New System.Drawing.Font(Me.TabControl1.Font, Drawing.FontStyle.Regular)

    End Sub

    ''' <summary>
    ''' Example with isBaseName False and "BUTTON3" taken: trimming digits from both ends of
    ''' "Button3" gives "Button", then "Button1" is tried, then "Button2", until a free key turns
    ''' up. Next, a counter is appended to the initial name while it is a reserved word. The last
    ''' loop starts from name, not the reserved-word result: with "LABEL" and "LABEL1" taken,
    ''' "Label" becomes "Label1" and then "Label2". With updateMD set, the result is recorded, so
    ''' the next call cannot return it again.
    ''' </summary>
    Friend Function GetUniqueName(ByVal name As String, Optional ByVal updateMD As Boolean = False, Optional ByVal isBaseName As Boolean = True) As String
        Dim intCount As Integer
        Dim strNewName, strInitialName As String

        intCount = 1

        ' if name is not empty, implies it is a base name, so we do not want to 
        ' start with a random numebr suffix.
        ' base name here means name is designers display name like Server Monitor.
        If Not isBaseName Then
            Dim i As Integer = 1
            While masterDictionary.Contains(BaseClasses.Utils.StringUtils.InvariantUCase(name))
                name = name.Trim("0"c, "1"c, "2"c, "3"c, "4"c, "5"c, "6"c, "7"c, "8"c, "9"c) + i.ToString()
                i = i + 1
            End While
        End If

        strInitialName = name
        strNewName = name

        While GalvaVik.Designer.ReservedWords.Instance.IsReserved(strNewName)
            strNewName = strInitialName + intCount.ToString ' cant have the component variable name same as a .net keyword
            intCount = intCount + 1
        End While

        GetUniqueName = strNewName

        intCount = 1

        While Me.masterDictionary.Contains(BaseClasses.Utils.StringUtils.InvariantUCase(GetUniqueName))
            GetUniqueName = name + intCount.ToString
            intCount = intCount + 1
        End While

        If updateMD Then
            Me.masterDictionary.Add(BaseClasses.Utils.StringUtils.InvariantUCase(GetUniqueName), "")
        End If

    End Function

    ''' <summary>
    ''' Returns True only when the navigator has pages, TabsList is non-empty, both have the same
    ''' count, and every page Name is in the list and every list entry names a page. Order is not
    ''' compared, so pages {Filters, Buttons} match the list {Buttons, Filters}.
    ''' </summary>
    Private Function TabsMatch(ByVal layManager As BaseLayout) As Boolean
        If TabControl1 Is Nothing OrElse TabControl1.Pages Is Nothing OrElse TabControl1.Pages.Count() = 0 Then
            Return False
        End If

        Dim arrTabs As ArrayList = layManager.TabsList
        If arrTabs Is Nothing OrElse arrTabs.Count() = 0 Then
            Return False
        End If

        If arrTabs.Count <> TabControl1.Pages.Count Then
            Return False
        End If

        For Each tbpage As ComponentFactory.Krypton.Navigator.KryptonPage In TabControl1.Pages
            If Not arrTabs.Contains(tbpage.Name) Then
                Return False
            End If
        Next tbpage

        For Each tabName As String In arrTabs
            Dim found As Boolean = False
            For Each tbpage As ComponentFactory.Krypton.Navigator.KryptonPage In TabControl1.Pages
                If tbpage.Name = tabName Then
                    found = True
                End If
            Next tbpage

            If found = False Then
                Return False
            End If
        Next tabName

        Return True
    End Function

    Friend Sub ResetTabs()

        If TabControl1 Is Nothing Then Exit Sub

        ' Raising the flag makes TabControl1_SelectedPageChanged ignore selection events while the
        ' tabs are touched. Finally lowers it again, and because exceptions are caught,
        ' ResumeLayout is still reached.
        _ProgrammaticTabChange = True

        Me.TabControl1.SuspendLayout() ' do not remove this, it speeds up the loading of many tabs of the block editor

        Try

            If Not PTab Is Nothing Then
                PTab.ResetOnNextVisit()
            End If

            If Not FTab Is Nothing Then
                FTab.ResetOnNextVisit()
            End If

            If Not FilterTab Is Nothing Then
                FilterTab.ResetOnNextVisit()
            End If
            If Not BTab Is Nothing Then
                BTab.ResetOnNextVisit()
            End If

            If Not PBTab Is Nothing Then
                PBTab.ResetOnNextVisit()
            End If

            If Not FBTab Is Nothing Then
                FBTab.ResetOnNextVisit()
            End If
            If Not AboveFilterTab Is Nothing Then
                AboveFilterTab.ResetOnNextVisit()
            End If
            If Not RTab Is Nothing Then
                RTab.ResetOnNextVisit()
            End If

            If Not Me.HeaderFooterMenuTab Is Nothing Then
                Me.HeaderFooterMenuTab.ResetOnNextVisit()
            End If
            If Not GTab Is Nothing Then
                GTab.ResetOnNextVisit()
            End If

            If Not CTab Is Nothing Then
                CTab.ResetOnNextVisit()
            End If

        Catch ex As Exception

        Finally
            _ProgrammaticTabChange = False
        End Try
        Me.TabControl1.ResumeLayout()

    End Sub

    Private Sub RefreshTabs()
        ' The selected page's display Text is captured before any rebuild, and Finally uses it to
        ' find the page again. When nothing is selected, the Fields tab caption is used.
        Dim selectedTabName As String = ""

        _ProgrammaticTabChange = True

        Me.TabControl1.SuspendLayout() ' do not remove this, it speeds up the loading of many tabs of the block editor

        Try
            Dim layManager As GalvaVik.Designer.BaseLayout = Nothing

            If Me.TabControl1.SelectedPage Is Nothing Then
                selectedTabName = "Fields, Labels, Sums && Counts"
            Else
                selectedTabName = Me.TabControl1.SelectedPage.Text
            End If

            Dim pageStructureChanged As Boolean = False
            Dim blocksModified As Boolean = False
            Dim layoutLocation As GalvaVik.Designer.BaseLayout.LayoutLocationType = Nothing

            ' The layout location is chosen the same way as in RefreshBlockEditor, so both methods
            ' get a layout manager for the same panel kind.
            If Not (PanelProtoType Is Nothing) Then
                If (GalvaVik.Designer.PanelTemplateManager.IsRecordPanel(PanelProtoType.PanelType)) Then
                    layoutLocation = BaseLayout.LayoutLocationType.SingleRecordPanel
                End If

                If (GalvaVik.Designer.PanelTemplateManager.IsTablePanel(PanelProtoType.PanelType)) Then
                    layoutLocation = BaseLayout.LayoutLocationType.TablePanel
                End If

                If (GalvaVik.Designer.PanelTemplateManager.IsWorkFlowPanel(PanelProtoType.PanelDataSourceType)) Then
                    layoutLocation = BaseLayout.LayoutLocationType.WorkflowData
                End If
            End If


            If (String.Equals(Me.CompDef.GetSelfAttribute("Type", Nothing), "Master", StringComparison.InvariantCultureIgnoreCase)) Then
                layManager = Me.CurrentDataLayout.LayoutManager(True, layoutLocation, DeviceSize())
            Else
                layManager = Me.CurrentDataLayout.LayoutManager(False, layoutLocation, DeviceSize())
            End If
            ' set the layout manager's look up context
            layManager.ParentDataLayout = MainForm.Instance.CurrentDesignAndPreviewPage.GetPanelParentLayout()

            ' if  there are no updates to the page structure, and tabs are already present, then simply refresh the tabs
            ' and avoid the page building (which causes selected tab to reset-trouble for the user)

            If Me.TabsMatch(layManager) Then

                ' In the fast path, the stored page name falls back to the first page's Name when
                ' it is blank or no longer in TabsList. Only the tab whose name is matched below
                ' is refreshed; other names refresh nothing here.
                If SelectedTabPageName Is Nothing OrElse SelectedTabPageName.Trim() = "" OrElse Not layManager.TabsList.Contains(SelectedTabPageName) Then
                    _selectedTabPageName = Me.TabControl1.Pages(0).Name
                End If

                Select Case SelectedTabPageName
                    Case "Fields, Labels, Sums && Counts"
                        FTab.RefreshTab(Me)
                    Case "Reports && Forms"
                        PTab.RefreshTab(Me)
                    Case "Filters"
                        FilterTab.RefreshTab(Me)
                    Case "Buttons"
                        BTab.RefreshTab(Me)
                    Case "PageButtons"
                        PBTab.RefreshTab(Me)
                    Case "FilterButtons"
                        FBTab.RefreshTab(Me)
                    Case "AboveColumnFilters"
                        AboveFilterTab.RefreshTab(Me)
                    Case "RowButtons"
                        RTab.RefreshTab(Me)
                    Case "Header, Footer && Menu"
                        Me.HeaderFooterMenuTab.RefreshTab(Me)
                    Case "ASPX && Other Controls"
                        GTab.RefreshTab(Me)
                    Case "Charts"
                        CTab.RefreshTab(Me)
                End Select

                ' avoid painting the page in the design pane
                Me.TabControl1.PerformNeedPagePaint(True)

                ' Exit Try skips the rebuild, but Finally still runs. It resizes the selected
                ' page, reselects it by Text and refreshes it.
                Exit Try

            End If

            ' In the rebuild path, pages are added in TabsList order and each is marked to reset
            ' on its next visit. A list entry matched by no Case adds no page.
            If Not (layManager.TabsList Is Nothing) AndAlso layManager.TabsList.Count > 0 Then

                Me.TabControl1.Pages.Clear()

                ' The first list entry is used only when nothing is stored. Finally overwrites the
                ' value with the Name of the page that ends up selected.
                If SelectedTabPageName Is Nothing OrElse SelectedTabPageName.Trim() = "" Then
                    _selectedTabPageName = layManager.TabsList(0).ToString()
                End If

                For Each tabname As String In layManager.TabsList
                    Select Case tabname
                        Case "Reports && Forms"
                            Me.TabControl1.Pages.Add(PTab)
                            Me.PTab.ResetOnNextVisit()
                        Case "Fields, Labels, Sums && Counts"
                            Me.TabControl1.Pages.Add(FTab)
                            Me.FTab.ResetOnNextVisit()
                        Case "Filters"
                            Me.TabControl1.Pages.Add(FilterTab)
                            Me.FilterTab.ResetOnNextVisit()
                        Case "Buttons"
                            Me.TabControl1.Pages.Add(BTab)
                            Me.BTab.ResetOnNextVisit()
                        Case "PageButtons"
                            Me.TabControl1.Pages.Add(PBTab)
                            Me.PBTab.ResetOnNextVisit()
                        Case "FilterButtons"
                            Me.TabControl1.Pages.Add(FBTab)
                            Me.FBTab.ResetOnNextVisit()
                        Case "AboveColumnFilters"
                            Me.TabControl1.Pages.Add(AboveFilterTab)
                            Me.AboveFilterTab.ResetOnNextVisit()
                        Case "RowButtons"
                            Me.TabControl1.Pages.Add(RTab)
                            Me.RTab.ResetOnNextVisit()
                        Case "Header, Footer && Menu"
                            Me.TabControl1.Pages.Add(Me.HeaderFooterMenuTab)
                            Me.HeaderFooterMenuTab.ResetOnNextVisit()
                        Case "ASPX && Other Controls"
                            Me.TabControl1.Pages.Add(GTab)
                            Me.GTab.ResetOnNextVisit()
                        Case "Charts"
                            Me.TabControl1.Pages.Add(CTab)
                            Me.CTab.ResetOnNextVisit()
                    End Select
                Next tabname
            Else
                ' With no tabs in the list, the navigator shows only the no-object page, filled
                ' with a message for the current layout.
                Me.TabControl1.Pages.Clear()
                Me.Ntab.DisplayNoObjectToDrop(Me.CurrentDataLayout)
                Me.TabControl1.Pages.Add(Ntab)
            End If
        Catch ex As Exception

        Finally
            ' The flag is lowered here, before the selected page is sized and reselected below.
            _ProgrammaticTabChange = False

            'This is for setting the selected page width to tabcontrol width
            Me.TabControl1.SelectedPage.Width = Me.TabControl1.Width
            Me.TabControl1.SelectedPage.Height = Me.TabControl1.Height

            ' The selection is restored by the display Text captured before the rebuild, while
            ' _selectedTabPageName stores the page Name. The selected tab is then built, whether
            ' restored or, when no tab keeps that Text, the one the control selected.
            For Each ts As BaseToolBoxTab In Me.TabControl1.Pages
                If ts.Text = selectedTabName Then
                    Me.TabControl1.SelectedPage = ts
                End If
            Next
            CType(Me.TabControl1.SelectedPage, BaseToolBoxTab).RefreshTab(Me)
            _selectedTabPageName = Me.TabControl1.SelectedPage.Name
        End Try

        Me.TabControl1.ResumeLayout()        ' do not remove this, it speeds up the loading of many tabs of the block editor
    End Sub

    Private Sub TabControl1_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles TabControl1.Resize
        If (Me.TabControl1.Pages.Count = 0) OrElse (Me.TabControl1.SelectedPage Is Nothing) Then Exit Sub
        If (_ProgrammaticTabChange) Then Exit Sub
    End Sub

    ''' <summary>
    ''' A user switch to another tab stores the new page's Name and runs RefreshTabs. Changes made
    ''' while ResetTabs or RefreshTabs hold the flag are ignored.
    ''' </summary>
    Private Sub TabControl1_SelectedPageChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TabControl1.SelectedPageChanged
        If (Me.TabControl1.SelectedPage Is Nothing) Then Exit Sub
        If (_ProgrammaticTabChange) Then Exit Sub
        _selectedTabPageName = Me.TabControl1.SelectedPage.Name
        RefreshTabs()
    End Sub

    ''' <summary>
    ''' Returns "" when the panel name is blank, the definition is Nothing, the compositor does not
    ''' exist, or it has no Table attribute. panelName must not be Nothing, because Trim is called
    ''' on it.
    ''' </summary>
    Private Shared Function GetLayoutTableName(ByVal panelName As String, ByVal cbf As GalvaVik.Designer.Cdf.ComponentDefinition) As String
        Dim LayoutTable As String = ""
        If Not (panelName.Trim = "") AndAlso Not (cbf Is Nothing) AndAlso (cbf.IsCompositorExisting(panelName)) Then
            Dim panelCAG As ComponentAttributeGroup = cbf.GetCompositor(panelName, False)
            If (panelCAG.IsAttributePresent("Table")) Then LayoutTable = panelCAG.GetAttribute("Table", Nothing)
        End If
        Return LayoutTable
    End Function

    REM *****************************************************
    REM ***************** DATASOURCE TAB ********************
    REM *****************************************************


    Private Sub PopulateSelectedTablesTree()
        ' The schema manager is assigned first because InitializeDBConnections reads it. The
        ' connection is then chosen before the tables and fields are loaded.
        Me.SchemaManager = Common.SchemaMgr
        InitializeDBConnections()
        InitializeDBTablesAndFields()
    End Sub

    Private Sub InitializeDBConnections()
        Dim xmlTableDefinition As XmlTableDefinition = Nothing

        Dim connectionName As String
        ' The layout table's linked definition supplies the name of the connection it uses.
        If (Not Me.CurLayoutTable Is Nothing) Then
            xmlTableDefinition = SchemaManager.GetCurrentlyLinkedTableDefinition(Me.CurLayoutTable)
        End If
        If Not xmlTableDefinition Is Nothing Then
            connectionName = xmlTableDefinition.ConnectionName
        End If

        Dim dbconnList As New DatabaseConnectionList()

        ' Takes the first connection in the list whose name equals the linked table's connection
        ' name. If none matches, the list's default connection is used.
        For Each dbconn As DatabaseConnection In dbconnList.GetArrayList()
            If dbconn.ConnectionName = connectionName Then
                Me.CurrentDBConnection = dbconn
                Return
            End If
        Next
        Me.CurrentDBConnection = dbconnList.GetDefault()
    End Sub


End Class
End Namespace
