' Implements the wizard step where the user picks the field or fields a control or data source
' draws from, then writes that choice back into the current control's configuration. InitializeUI
' builds the step: it adds a TableQueryPanel for "Table" controls, links the PopulateFrom table,
' and rebuilds the field lists only when PopulateFrom or the table selection has changed, using
' prevPopulateFromFormula as the cache. OnValidateStep re-initializes when needed, requires a
' selection, and for editable controls writes Table, Field, PopulateFrom and PopulateValue from
' the selected item. It then derives PopulateDisplayAs and the first sort order. The shared
' GetSelectedTableDefAndColDef resolves the table and column that the configuration points at, and
' both paths use it.
Imports GalvaVik.Designer
Imports GalvaVik.Designer.SchemaManagement
Imports GalvaVik.Designer.Cdf
Imports GalvaVik.Designer.Cdf.Generated
Imports BaseClasses
Imports BaseClasses.Utils
Imports BaseClasses.Utils.MiscUtils

Imports System.Xml.Serialization
Imports System.ComponentModel

Imports System.Data.SqlClient
Imports System.Data.Odbc
Imports System.Data.OleDb

Imports System.Xml.XPath


Namespace DesignerUI

Partial Friend Class QueryWizardFieldStep

    ''' <summary>
    ''' Casts the base step's CurrentWizard, so this step must be hosted by a QueryWizard; any other
    ''' wizard makes the CType throw an InvalidCastException.
    ''' </summary>
    Private ReadOnly Property QueryWizard() As QueryWizard
        Get
            Return CType(CurrentWizard, QueryWizard)
        End Get
    End Property

    Friend Sub New()
        MyBase.New()

        ' Removing the bulb image and pinning the description panel to the top-left leaves room
        ' for the 15-point heading set below.
        Controls.Remove(pbxBulb)

        pnlStepDescription.Location = New Point(0, 0)


        lblSelectedTablesViewsFields.Text = "Available:"
        Label1.Text = "Selected:"

        lblStepDescription.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.0F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        lblStepDescription.Size = New System.Drawing.Size(437, 25)
        ' The heading depends on the mode. A data source that is not a filter chooses fields and
        ' calculations. For any other control, multi-selection is turned off when
        ' IsSingleFieldSelection is true, and non-editable controls are told their fields are
        ' fixed.
        If CurrentWizardDialog.IsDataSource AndAlso Not IsFilter() Then
            lblStepDescription.Text = "Choose which fields and calculations to include"
        Else
            tvLeft.MultiSelection = Not IsSingleFieldSelection()
            If IsEditable() Then
                lblStepDescription.Text = "Choose an index field for the list items of this control"
            Else
                lblStepDescription.Text = "Table and record controls automatically return all fields. Fields cannot be added or removed"
            End If
            pnlStepDescription.Location = New Point(0, 0)
            pnlStepDescription.Anchor = AnchorStyles.Top Or AnchorStyles.Left
            pnlStepDescription.Size = New Size(549, 16)
        End If
    End Sub

    ''' <summary>
    ''' Created at most once per step instance, and only for controls whose Type is "Table". When it
    ''' is set, OnValidateStep also requires its SaveData to succeed.
    ''' </summary>
    Dim _TablePanel As TableQueryPanel
    Friend Overloads Overrides Sub InitializeUI()
        Dim bInitPropertyGrid As Boolean = False


        Dim wizdialog As PageBuilderWizardDialog = PageBuilderWizardDialog.Instance

        ' The Is Nothing check stops repeated InitializeUI calls from adding a second panel.
        If QueryWizard().CurrentControlCBF.Type = "Table" AndAlso _TablePanel Is Nothing Then
            _TablePanel = New TableQueryPanel(wizdialog.CBF, QueryWizard.CurrentControlCBF.Name)
            _TablePanel.Location = New Point(0, 50)
            _TablePanel.Dock = DockStyle.Fill
            _TablePanel.TabIndex = 0
            _TablePanel.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font

            Me.Controls.Add(_TablePanel)

            ' The order matters: the docked fill panel comes to the front first, then the
            ' description panel is brought in front of it so the heading stays visible.
            _TablePanel.BringToFront()
            pnlStepDescription.BringToFront()
            pnlStepDescription.Location = New Point(0, 0)

            Me.Controls.Remove(pbxBulb)

            lblStepDescription.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.0F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            lblStepDescription.Size = New System.Drawing.Size(437, 25)
            lblStepDescription.Text = "Choose fields to be included in the SELECT statement"
        End If

        ' The rebuild runs only when the PopulateFrom formula differs from the cached value or the
        ' table selection changed. For example, on the first call PopulateFrom "Orders" differs
        ' from the cached "", so the rebuild runs and caches "Orders". A later call with the same
        ' value and no table change skips the rebuild.
        If prevPopulateFromFormula <> QueryWizard().CurrentControlCBF.GetPropertyString("InternalUse:PopulateFrom", True, "") OrElse HasTableSelectionChangedOrJustInitialize() Then
            bInitPropertyGrid = True

            prevPopulateFromFormula = QueryWizard().CurrentControlCBF.GetPropertyString("InternalUse:PopulateFrom", True, "")

            Dim comp As ComponentAttributeGroup = QueryWizard().CurrentControlCBF


            Dim tableFromLivePageHierarchy As String

            If comp.IsPropertyExists("InternalUse:PopulateFrom", True) Then
                tableFromLivePageHierarchy = comp.GetPropertyString("InternalUse:PopulateFrom", True, Nothing)

                'link table to DB

                Dim tableFromCurrentDB As SchemaManagement.XmlTableDefinition = PageBuilderBaseWizardStep.GetLinkedOrUnlinkedTableDef(tableFromLivePageHierarchy, PageBuilderWizardDialog.Instance.CurrentDBConnection)

                ' The table is linked to the current connection only when a definition for it was
                ' found, so EnsureAllTablesAreLinked is only given a known table name.
                If Not IsNothing(tableFromCurrentDB) Then
                    PageBuilderWizardDialog.Instance.EnsureAllTablesAreLinked(New ArrayList(New String() {tableFromLivePageHierarchy}))
                End If
            End If

            Dim tbf As SchemaManagement.XmlTableDefinition = Nothing
            Dim colDef As SchemaManagement.ColumnDefinition = Nothing
            GetSelectedTableDefAndColDef(tbf, colDef, comp, wizdialog.SchemaManager)

            Me.InitializeUIForField(bInitPropertyGrid)
        End If

        Dim isEditableComponent As Boolean = IsEditable()
        If isEditableComponent Then
            tvLeft.Focus()
        Else
            ' For non-editable controls, every top-level node of tvLeft, not its children, is
            ' selected and added through btnAdd_ClickForField. The right list therefore mirrors
            ' all fields. Layout is suspended so the batch add redraws once.
            lbRight.SuspendLayout()
            tvLeft.SuspendLayout()

            lbRight.Focus()
            'trigger selected index changed to init property grid
            lbRight.SelectedIndex = -1
            Dim SelectedNodes As ArrayList = New ArrayList
            For Each node As TreeNode In tvLeft.Nodes
                SelectedNodes.Add(node)
            Next

            ' An empty tree adds nothing, leaving lbRight empty.
            If SelectedNodes.Count > 0 Then
                tvLeft.SelectedNode = CType(SelectedNodes(0), TreeNode)
                tvLeft.SelectedNodes = SelectedNodes
                btnAdd_ClickForField(Nothing, Nothing)
            End If

            tvLeft.ResumeLayout()
            lbRight.ResumeLayout()
        End If

        ' The list-editing buttons and both lists are enabled only for editable components, so the
        ' auto-filled list of a non-editable control stays read-only.
        btnAdd.Enabled = isEditableComponent
        btnRemove.Enabled = isEditableComponent
        btnMoveBottom.Enabled = isEditableComponent
        btnMoveDown.Enabled = isEditableComponent
        btnMoveTop.Enabled = isEditableComponent
        btnMoveUp.Enabled = isEditableComponent
        lbRight.Enabled = isEditableComponent
        tvLeft.Enabled = isEditableComponent

        ' Whenever the tree has nodes, one is always selected, falling back to the first node if
        ' nothing was selected above.
        If IsNothing(tvLeft.SelectedNode) AndAlso tvLeft.Nodes.Count > 0 Then
            tvLeft.SelectedNode = tvLeft.Nodes(0)
        End If

    End Sub

    ''' <summary>
    ''' Resolves the configured column and its table. The starting table is PopulateFrom when
    ''' present; otherwise it is the control's TableName, replaced by the Field column's
    ''' ForeignKeyTable when that is non-empty. If PopulateValue is empty, the control's own column
    ''' is used, or the column it references when it is a foreign key to that table. If
    ''' PopulateValue is set, that column is looked up instead. tbf and colDef are left untouched
    ''' when nothing resolves, so callers pass them in as Nothing.
    ''' </summary>
    Friend Shared Sub GetSelectedTableDefAndColDef(ByRef tbf As SchemaManagement.XmlTableDefinition, ByRef colDef As SchemaManagement.ColumnDefinition, ByVal comp As ComponentAttributeGroup, ByVal schmgr As SchemaManagement.SchemaManager)

        Dim field As String = ""
        Dim tableName As String = ""

        If comp.IsPropertyExists("InternalUse:PopulateFrom", True) Then
            tableName = comp.GetPropertyString("InternalUse:PopulateFrom", True, Nothing)

        Else
            field = comp.FieldName
            Dim table As String = comp.TableName
            tableName = table

            ' A foreign key is followed only when both the table and the field are non-empty;
            ' otherwise tableName keeps comp.TableName, which may be "".
            If table <> "" AndAlso field <> "" Then

                Dim tbfXML As SchemaManagement.XmlTableDefinition = schmgr.GetCurrentlyLinkedTableDefinition(table) 'based on TableName in Config
                If tbfXML IsNot Nothing Then
                    Dim fieldCBF As SchemaManagement.ColumnDefinition = tbfXML.GetColumnByAnyName(field)
                    If fieldCBF IsNot Nothing Then
                        Dim colDefCBF As ColumnDefinition = fieldCBF
                        If colDefCBF.ForeignKeyTable <> "" Then
                            tableName = colDefCBF.ForeignKeyTable
                        Else
                            tableName = table
                        End If
                    End If
                End If
            End If
        End If

        Dim fieldValue As String = comp.GetPropertyString("InternalUse:PopulateValue", True, "")

        ' Example: Table "Orders", Field "CustomerID" referencing "Customers", no PopulateFrom or
        ' PopulateValue. tableName becomes "Customers", which matches ForeignKeyTable, so the
        ' referenced Customers column and its table are returned.
        If fieldValue = "" Then

            Dim linkedColDef As ColumnDefinition = schmgr.GetCurrentlyLinkedColumnDefinition(comp.TableName, comp.FieldName)

            If linkedColDef IsNot Nothing Then
                If linkedColDef.ForeignKeyTable = tableName Then
                    Dim foreignKeyFieldColDef As ColumnDefinition = schmgr.GetCurrentlyLinkedColumnDefinition(linkedColDef.ForeignKeyTable, linkedColDef.ForeignKeyColumn)
                    If foreignKeyFieldColDef IsNot Nothing Then
                        tbf = foreignKeyFieldColDef.TableDef
                        colDef = foreignKeyFieldColDef
                    End If
                Else
                    'if table and col are the same but the field is not a ForeignKey to another table, use the column's own table
                    tbf = linkedColDef.TableDef
                    colDef = linkedColDef
                End If
            End If
        Else
            Dim tbname As String = tableName

            'we are getting tablename now in the first place
            If comp.Type = "DataSource" Then
                tbname = comp.TableName
            End If

            Dim fealdDef As ColumnDefinition = schmgr.GetCurrentlyLinkedColumnDefinition(tbname, fieldValue)
            If fealdDef IsNot Nothing Then
                tbf = fealdDef.TableDef
                colDef = fealdDef
            End If
        End If
    End Sub

    Public Overrides Sub OnValidateStep(ByVal e As System.ComponentModel.CancelEventArgs)

        ' The step is initialized first when it has not been initialized yet or the table
        ' selection changed, so the checks below see a populated lbRight.
        If Not Me.IsInitialized OrElse Me.HasTableSelectionChangedOrJustInitialize() Then
            InitializeUI()
        End If
        MyBase.OnValidateStep(e)

        ' If the table panel's SaveData fails, the step is cancelled before any selection check
        ' runs.
        If Not _TablePanel Is Nothing Then
            If Not _TablePanel.SaveData() Then
                e.Cancel = True
            End If
        End If

        If e.Cancel Then
            Exit Sub
        End If

        ' Data sources always need at least one item; other controls need one only when editable.
        ' On failure the wizard jumps back to this step, shows an error and cancels.
        If Me.CurrentWizardDialog.IsDataSource Then
            If Me.lbRight.Items.Count = 0 Then
                CurrentWizard.JumpToStep(Me)
                WizardUtils.ShowError(PageBuilderWizardDialog.Instance, "Please select", "Please select a column or calculation.")
                e.Cancel = True
                Exit Sub
            End If
        Else
            If Me.IsEditable Then
                If Me.lbRight.Items.Count = 0 Then
                    CurrentWizard.JumpToStep(Me)
                    WizardUtils.ShowError(PageBuilderWizardDialog.Instance, "Please select", "Please select a column.")
                    e.Cancel = True
                    Exit Sub
                End If
            End If
        End If


        ' Non-editable controls stop here: their list was auto-filled and the configuration is not
        ' rewritten.
        If Not IsEditable() Then
            Exit Sub
        End If

        Dim comp As ComponentAttributeGroup
        Dim cdf As PageBuilderWizardDialog = PageBuilderWizardDialog.Instance

        '--------modify the CBF based on what the user selected in the UI--------

        'if this control is single select and no item is selected, Then return
        If Not CurrentWizardDialog.IsDataSource Then
            ' Only non-data-source controls with a selected item in lbRight are written here; data
            ' sources go straight to the defaults below.
            If Not IsNothing(Me.lbRight.SelectedItem) Then

                Dim InternalUseDisplayField As String = ""
                Dim InternalUseDisplayTable As String = ""
                Dim InternalUseDisplayTableUniqueName As String = ""
                Dim InternalUseDisplayFieldUniqueName As String = ""
                Dim InternalUseDisplayFieldDisplayName As String = ""
                Dim sqlOp As SQLOperationType = SQLOperationType.None

                'get the user select in the selected list on data tab

                Dim li As System.Web.UI.WebControls.ListItem = CType(Me.lbRight.SelectedItem, System.Web.UI.WebControls.ListItem)
                ' The item's Value is split into display name, table unique name, table, field
                ' unique name, field and SQL operation. Of these, the code below reads only the
                ' table unique name, the field unique name and the table.
                PageBuilderBaseWizardStep.ParseFieldIdentifier(DirectCast(li.Value, String), InternalUseDisplayFieldDisplayName, InternalUseDisplayTableUniqueName, InternalUseDisplayTable, InternalUseDisplayFieldUniqueName, InternalUseDisplayField, sqlOp)

                'if this control is based on an Aspx page, do one thing. Otherwise, do the other things
                If QueryWizard.CurrentControlCBF.IsAttributePresent("Type") AndAlso StringUtils.InvariantEquals(QueryWizard.CurrentControlCBF.GetAttribute("Type", Nothing), "Aspx", True) Then
                    QueryWizard.CurrentControlCBF.CreateOrUpdatePassthroughAttribute("InternalUse:PopulateFrom", InternalUseDisplayTableUniqueName)
                    QueryWizard.CurrentControlCBF.CreateOrUpdatePassthroughAttribute("InternalUse:PopulateValue", InternalUseDisplayFieldUniqueName)
                    QueryWizard.CurrentControlCBF.CreateOrUpdatePassthroughAttribute("InternalUse:ApplyQuery", "True")
                Else
                    'build orderby based on DFKA and return the first string of the DFKA - long live to DFKA.
                    Dim returnedDFKA As String = ""
                    Dim buildOrderBys As OrderByType() = PageBuilderQueryPanel.BuildOrderBysFromDFKA(CurrentWizard.CurrentControlCBF, CurrentWizard.CurrentControlCBF.TableName, CurrentWizard.CurrentControlCBF.FieldName, returnedDFKA)

                    ' An empty returnedDFKA takes the plain table and field path; a non-empty one
                    ' is written as PopulateFrom in the Else branch.
                    If returnedDFKA = "" Then
                        'use the user-selected field and ignore whatever is in the formula if the control does not below to a web service and if control's table does not equal the selected table on the data tab 
                        'page builder the user selects a table. off the table, the control selects either a parent, child or the table itself. for example, the control chooses the lead_id from another table as the root table. In this case we shall use the selected table at the data tab
                        Dim hasSetTable As Boolean = False
                        ' The Field and Table attributes are overwritten only when the DataSource
                        ' property is neither "Parent" nor "TableOrQuery". Table is overwritten
                        ' only when a single table is in use, and hasSetTable records that.
                        If QueryWizard.CurrentControlCBF.GetPropertyString("InternalUse:DataSource", True, "") <> "Parent" _
                           AndAlso QueryWizard.CurrentControlCBF.GetPropertyString("InternalUse:DataSource", True, "") <> "TableOrQuery" Then

                            If QueryWizard.CurrentControlCBF.IsAttributePresent("Field") Then
                                'other wise set table and field
                                QueryWizard.CurrentControlCBF.CreateOrUpdateAttribute("Field", InternalUseDisplayFieldUniqueName)
                            End If

                            If QueryWizard.CurrentControlCBF.IsAttributePresent("Table") AndAlso Not CurrentWizardDialog.MultipleTablesUsed() Then
                                hasSetTable = True
                                QueryWizard.CurrentControlCBF.CreateOrUpdateAttribute("Table", InternalUseDisplayTableUniqueName)
                            End If

                        End If

                        ' When the Table attribute was not set, the selection goes into properties
                        ' instead. Filters keep their Field property unchanged but still receive
                        ' PopulateValue.
                        If Not hasSetTable Then
                            If QueryWizard.CurrentControlCBF.IsPropertyExists("Table", True) Then
                                QueryWizard.CurrentControlCBF.AddOrModifyProperty("Table", InternalUseDisplayTableUniqueName, False) 'here the table is the unique name
                            End If

                            If QueryWizard.CurrentControlCBF.IsPropertyExists("Field", True) Then
                                'in case of a Filter, we shouldn't set control's "Field" property
                                If Not IsFilter() Then
                                    QueryWizard.CurrentControlCBF.AddOrModifyProperty("Field", InternalUseDisplayFieldUniqueName, False)
                                End If
                                QueryWizard.CurrentControlCBF.CreateOrUpdatePassthroughAttribute("InternalUse:PopulateValue", InternalUseDisplayFieldUniqueName)
                            ElseIf QueryWizard.CurrentControlCBF.IsPropertyExists("InternalUse:PopulateValue", False) Then 'this is string editor
                                QueryWizard.CurrentControlCBF.CreateOrUpdatePassthroughAttribute("InternalUse:PopulateValue", InternalUseDisplayFieldUniqueName)
                            End If
                        End If
                    Else
                        'business as usual: build dfka
                        Dim popValue As String = InternalUseDisplayFieldUniqueName
                        ' The table prefix is stripped from the field name. For example, with
                        ' table "Orders", "Orders.Total" gives popValue "Total"; a name without
                        ' that prefix is kept whole.
                        If InternalUseDisplayFieldUniqueName.StartsWith(InternalUseDisplayTable + ".") Then popValue = InternalUseDisplayFieldUniqueName.Substring((InternalUseDisplayTable + ".").Length)

                        ' PopulateFrom is replaced by the DFKA value only when it differs from the
                        ' selected table's unique name.
                        If QueryWizard.CurrentControlCBF.GetPropertyString("InternalUse:PopulateFrom", True, "") <> InternalUseDisplayTableUniqueName Then
                            QueryWizard.CurrentControlCBF.CreateOrUpdatePassthroughAttribute("InternalUse:PopulateFrom", returnedDFKA)
                        End If
                        QueryWizard.CurrentControlCBF.CreateOrUpdatePassthroughAttribute("InternalUse:PopulateValue", popValue)
                    End If
                End If

            End If
        End If


        'apply defaults
        If QueryWizard.CurrentControlCBF.IsPropertyExists("InternalUse:PopulateFrom", True) Then
            ' The same linking step as in InitializeUI is repeated here because the branch above
            ' may have just changed PopulateFrom.
            Dim tableFromLivePageHierarchy As String = QueryWizard.CurrentControlCBF.GetPropertyString("InternalUse:PopulateFrom", True, Nothing)


            'link table to DB
            Dim tableFromCurrentDB As SchemaManagement.XmlTableDefinition = PageBuilderBaseWizardStep.GetLinkedOrUnlinkedTableDef(tableFromLivePageHierarchy, PageBuilderWizardDialog.Instance.CurrentDBConnection)

            If Not IsNothing(tableFromCurrentDB) Then
                PageBuilderWizardDialog.Instance.EnsureAllTablesAreLinked(New ArrayList(New String() {tableFromLivePageHierarchy}))
            End If
        End If

        Dim tbfCBF As SchemaManagement.XmlTableDefinition = Nothing
        Dim colDefCBF As SchemaManagement.ColumnDefinition = Nothing
        ' Resolved again so the defaults below see the configuration as just updated.
        GetSelectedTableDefAndColDef(tbfCBF, colDefCBF, QueryWizard.CurrentControlCBF, cdf.SchemaManager)

        comp = QueryWizard.CurrentControlCBF
        ' Defaults are applied only when PopulateDisplayAs is still empty and a table was
        ' resolved.
        If comp.GetPropertyString("InternalUse:PopulateDisplayAs", True, "") = "" AndAlso tbfCBF IsNot Nothing Then

            Dim colDefXML As ColumnDefinition = PageBuilderWizardDialog.Instance.SchemaManager.GetCurrentlyLinkedColumnDefinition(comp.TableName, comp.FieldName)
            ' Foreign-key case: the control's own column references the resolved table, and its
            ' ForeignKeyColumn matches the resolved column's display or unique name.
            If colDefXML IsNot Nothing AndAlso colDefXML.ForeignKeyTable = tbfCBF.TableName Then
                If colDefXML.ForeignKeyColumn = colDefCBF.DisplayName OrElse colDefXML.ForeignKeyColumn = colDefCBF.UniqueName Then

                    Dim popDisplay As String = NamingPolicy.GetColumnCodeName(colDefXML.ForeignKeyTable, colDefXML.ForeignKeyColumnDisplay)
                    Dim popTableUniqueName As String = comp.GetPropertyString("InternalUse:PopulateFrom", True, "")

                    If popDisplay <> "" OrElse popTableUniqueName <> colDefXML.ForeignKeyTable OrElse colDefXML.ForeignKeyTable = "" OrElse colDefXML.ForeignKeyColumnDisplay = "" Then
                        If colDefXML.ForeignKeyColumnDisplay <> "" AndAlso colDefXML.ForeignKeyTable <> "" Then
                            ' The display formula is written only when the foreign-key table is a
                            ' unique name and both the table and the display column are present.
                            ' For example, table code name "Customers" with display column "Name"
                            ' gives "= Customers.Name".
                            If TableNamingManager.IsTableUniqueName(colDefXML.ForeignKeyTable) Then

                                Dim tblCodeName As String = TableNamingManager.GetTableCodeNameFromTableUniqueName(colDefXML.ForeignKeyTable)
                                popDisplay = "= " + tblCodeName + "." + colDefXML.ForeignKeyColumnDisplay
                                comp.CreateOrUpdatePassthroughAttribute("InternalUse:PopulateDisplayAs", popDisplay)
                            End If
                        End If
                        comp.CreateOrUpdatePassthroughAttribute("InternalUse:PopulateFrom", colDefXML.ForeignKeyTable)
                    End If
                    ' Sorts ascending on the foreign-key display column, then returns early,
                    ' skipping the generic defaults and the order-by step update below.
                    PageBuilderWizardDialog.Instance.SortOrder1 = colDefXML.ForeignKeyColumnDisplay
                    PageBuilderWizardDialog.Instance.SortOrder1Dir = "Asc"
                    Exit Sub

                End If
            End If
            'if we have primary key checked
            'Populate From should be the table that the PK belongs to
            '"Populate Value" should be the field, and 
            'Populate Display As should be the string field most likely to be the very first natural string field on that table in "= TableCodeName.displayname" format.
            'that is VERY important for the Customer Panel Pop-up as it triggers lookup-service calls.
            Dim stringColumnDef As ColumnDefinition = Nothing
            ' For a primary-key column, the first non-key column whose Type is "String"
            ' (case-insensitive) is used, in the table's column order. Otherwise the resolved
            ' column itself is used.
            If colDefCBF.PrimaryKey Then

                For Each cdef As ColumnDefinition In tbfCBF.GetColumns
                    If StringUtils.InvariantEquals(cdef.Type, "String", True) AndAlso Not cdef.PrimaryKey Then
                        stringColumnDef = cdef
                        Exit For
                    End If
                Next

            End If


            If stringColumnDef Is Nothing Then
                stringColumnDef = colDefCBF
            End If

            ' Overwrites all three Populate values. For example, with primary key ID in
            ' "Customers" and first string column "Name", PopulateFrom is "Customers",
            ' PopulateValue is ID's unique name, and the sort is "Customers.Name" ascending.
            Dim popDisplayAs As String = NamingPolicy.GetColumnCodeName(stringColumnDef.TableDef.TableName, stringColumnDef.UniqueName)
            comp.CreateOrUpdatePassthroughAttribute("InternalUse:PopulateFrom", stringColumnDef.TableDef.TableName)
            comp.CreateOrUpdatePassthroughAttribute("InternalUse:PopulateValue", colDefCBF.UniqueName)
            comp.CreateOrUpdatePassthroughAttribute("InternalUse:PopulateDisplayAs", popDisplayAs)

            PageBuilderWizardDialog.Instance.SortOrder1 = stringColumnDef.TableDef.TableName + "." + stringColumnDef.DisplayName
            PageBuilderWizardDialog.Instance.SortOrder1Dir = "Asc"


            ' For filter controls whose display column lives in another table: unless the
            ' control's Field column is already a foreign key to that table, Field is pointed at
            ' the first column of the bound table that is.
            If comp.Type.EndsWith("Filter") Then 'Set NOT SET for the first condition
                If stringColumnDef.TableDef.TableName <> comp.TableName Then
                    Dim bindingtable As XmlTableDefinition = PageBuilderBaseWizardStep.GetLinkedOrUnlinkedTableDef(comp.TableName, PageBuilderWizardDialog.Instance.CurrentDBConnection)

                    If Not IsNothing(bindingtable) Then
                        Dim foreignkeyCol As ColumnDefinition = bindingtable.GetColumnByDisplayName(comp.FieldName)

                        If IsNothing(foreignkeyCol) OrElse IsNothing(foreignkeyCol.ForeignKey) _
                                OrElse foreignkeyCol.ForeignKeyTable <> stringColumnDef.TableDef.TableName Then
                            For Each colDefFK As ColumnDefinition In bindingtable.GetColumns
                                If Not IsNothing(colDefFK.ForeignKey) AndAlso colDefFK.ForeignKeyTable = stringColumnDef.TableDef.TableName Then
                                    comp.AddOrModifyProperty("Field", colDefFK.UniqueName, False)
                                    Exit For
                                End If
                            Next
                        End If
                    End If
                End If
            End If

            ' When the order-by step exists, its first sort combo is repopulated and the matching
            ' "Table.DisplayName" entry is selected. FindStringExact returns -1 when there is no
            ' match, and the selection is then left unchanged.
            If Not IsNothing(QueryWizard._orderByStep) Then
                QueryWizard._orderByStep.PopulateSortList(QueryWizard._orderByStep.cmbSort1, stringColumnDef.DisplayName, "", "", "", "")
                Dim index As Integer = QueryWizard._orderByStep.cmbSort1.FindStringExact(stringColumnDef.TableDef.TableName + "." + stringColumnDef.DisplayName)

                If index >= 0 Then
                    QueryWizard._orderByStep.cmbSort1.SelectedIndex = index
                End If


            End If

        End If
    End Sub


    ''' <summary>
    ''' Holds the PopulateFrom value from the last rebuild. It starts as "", so the first
    ''' InitializeUI rebuilds whenever PopulateFrom is non-empty.
    ''' </summary>
    Dim prevPopulateFromFormula As String = ""

End Class
End Namespace
