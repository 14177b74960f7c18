' Builds one checkbox row for each column of the wizard dialog's tables, letting the user pick
' table filters, column filters and sorts, and then turns those picks into filter controls and
' field labels on the current panel. PopulateFieldPanel rebuilds the rows and calls AddRow for
' each column. AddRow seeds each row from dictionaries of earlier choices keyed "table.field", or
' from existing filter and sort objects, and then narrows them by panel type and device size.
' OnValidateStep reads the choices back, creates controls through GenerateFilterControl, rebuilds
' the panel's field labels with sort links, and stores Filters and HasFilter.
' LastRefreshedPanelStyle is shared by OnShowStep and OnValidateStep, so InitializeUI runs again
' only when the panel style has changed since the last refresh.
Imports GalvaVik.Designer

Namespace DesignerUI
Friend Class ConfigureWizardFilterStep
    Inherits FilterStep

    ''' <summary>
    ''' Panel style seen at the last UI refresh. OnValidateStep compares it with the wizard's
    ''' current style to decide whether InitializeUI must run again.
    ''' </summary>
    Private _lastRefreshedPanelStyle As String = ""

    ''' <summary>
    ''' Returns the base step's CurrentWizard as a ConfigureWizard so this step can reach its panel
    ''' members. The conversion is implicit.
    ''' </summary>
    Private ReadOnly Property ConfigureWizard() As ConfigureWizard
        Get
            Return CurrentWizard
        End Get
    End Property

    ''' <summary>
    ''' The base handler runs first, then InitializeUI. The style is recorded afterwards, so a
    ''' validation with the same style does not reinitialize the UI.
    ''' </summary>
    Public Overrides Sub OnShowStep(ByVal e As TSWizards.ShowStepEventArgs)
        MyBase.OnShowStep(e)
        InitializeUI()

        'To prevent repopulate caused by OnFilterLvRowChanged.
        LastRefreshedPanelStyle = ConfigureWizard.CurrentPanelStyle

    End Sub

    Friend Property LastRefreshedPanelStyle() As String
        Get
            Return _lastRefreshedPanelStyle
        End Get
        Set(ByVal value As String)
            _lastRefreshedPanelStyle = value
        End Set
    End Property

    ''' <summary>
    ''' Disposing a Windows Forms control removes it from its parent's Controls collection, so this
    ''' loop shrinks the collection until it is empty. The Clear after it only guards against
    ''' leftovers. Resetting _currentY makes the new rows stack from the top again.
    ''' </summary>
    Friend Overrides Sub PopulateFieldPanel()
        Do While pnlFieldRows.Controls.Count > 0
            pnlFieldRows.Controls(0).Dispose()
        Loop
        pnlFieldRows.Controls.Clear()
        _currentY = 10

        ' Make the sortable/filterable all checkboxes visible and invisible as the case may be
        cbxSortableAll.Enabled = ConfigureWizard.CurrentPanelControl.HasColumnHeaders
        ' The select-all boxes start enabled only when the panel has column headers. The gallery
        ' and record-panel checks below, and AddRow, may disable them again.
        cbxFilterableAllColumn.Enabled = ConfigureWizard.CurrentPanelControl.HasColumnHeaders

        ' For every table in the panel, add its fields.
        Dim colDef As GalvaVik.Designer.AliasColumnDefinition
        For Each entry As DictionaryEntry In Me.CurrentWizardDialog.DBTables
            Dim dbTable As DatabaseTable
            dbTable = entry.Value
            ' Each table's definition is resolved against the current connection. A table with no
            ' definition adds no rows.
            Dim tableDef As Designer.SchemaManagement.XmlTableDefinition = GetLinkedOrUnlinkedTableDef(dbTable.TableName, Me.CurrentWizardDialog.CurrentDBConnection)

            If tableDef IsNot Nothing Then
                For Each columnDef As Designer.SchemaManagement.ColumnDefinition In tableDef.GetColumns
                    colDef = New GalvaVik.Designer.AliasColumnDefinition(columnDef)

                    ' The alias is applied only when it is set and differs from the real table
                    ' name, so a table listed under its own name keeps plain column names.
                    If dbTable.TableAlias IsNot Nothing AndAlso Not dbTable.TableAlias = "" AndAlso Not dbTable.TableAlias = colDef.TableDef.TableName Then
                        colDef.AliasName = dbTable.TableAlias
                    End If

                    AddRow(colDef)

                    ' Keys take the form "alias.displayName", for example "o.Id" for column Id
                    ' under alias o. The existence check keeps the first definition seen for a
                    ' repeated key. AddRequiredColumnsForAboveFilter later looks up its checked
                    ' keys here.
                    If Me._allColumnsDef(dbTable.TableAlias + "." + colDef.DisplayName) Is Nothing Then
                        Me._allColumnsDef.Add(dbTable.TableAlias + "." + colDef.DisplayName, colDef)
                    End If
                Next
            End If
        Next

        Dim disableAllFilters As Boolean = False
        Dim disableAllSorts As Boolean = False

        ' Small devices never get filters, whatever the panel type.
        Select Case ConfigureWizard.CurrentPanelControl.DeviceSizeEnum
            Case GalvaVik.Designer.Cdf.Constants.DeviceSizeEnum.Small
                disableAllFilters = True
        End Select

        ' Gallery panels always lose filters. Outside the modern family they also lose sorts, and
        ' the sort select-all is switched off.
        If ConfigureWizard.CurrentPanelControl.PanelType = "Show Gallery" Then
            disableAllFilters = True
            If Not Designer.SharedUtils.IsModernFamily() Then
                disableAllSorts = True
                Me.cbxSortableAll.Enabled = False
            End If
            'Sort by and filter by options are disabled for Show Gallery Wizard
        End If

        ' These four record-style panel types are compared case-insensitively under the current
        ' culture, and each one disables filtering.
        If ConfigureWizard.CurrentPanelControl.PanelType.Equals("SelectRecord", StringComparison.CurrentCultureIgnoreCase) OrElse
           ConfigureWizard.CurrentPanelControl.PanelType.Equals("SearchRecord", StringComparison.CurrentCultureIgnoreCase) OrElse
           ConfigureWizard.CurrentPanelControl.PanelType.Equals("Show One Record", StringComparison.CurrentCultureIgnoreCase) OrElse
           ConfigureWizard.CurrentPanelControl.PanelType.Equals("Edit One Record", StringComparison.CurrentCultureIgnoreCase) Then

            disableAllFilters = True

        End If

        ' This pass changes rows that already exist. Every control in pnlFieldRows is cast to
        ' FieldRow, which holds because AddRow adds only FieldRow controls.
        If (disableAllFilters) Then
            cbxFilterableAllColumn.Enabled = False

            For Each c As Control In pnlFieldRows.Controls
                Dim row = CType(c, FieldRow)
                row.FilterableColumnEnabled = False
                ' Sorts are unchecked and disabled only in the gallery case outside the modern
                ' family.
                If (disableAllSorts) Then
                    row.SortableChecked = False
                    row.SortableEnabled = False
                End If
            Next
        End If

        Return

    End Sub

    ''' <summary>
    ''' Places one FieldRow at the current Y position. It then sets, in order, the table-filter,
    ''' column-filter and sort checkboxes. Each checkbox uses an earlier user choice when one
    ''' exists, and otherwise whether a matching filter or sort object already exists. The panel's
    ''' flags and the column type can then force a box off.
    ''' </summary>
    Private Sub AddRow(ByVal colDef As GalvaVik.Designer.AliasColumnDefinition)
        Dim pageDialog As PageBuilderWizardDialog = PageBuilderWizardDialog.Instance

        Dim lbFieldLabel As New Label
        Dim fieldRowControl As New FieldRow(colDef, Me)
        fieldRowControl.Name = FIELDROW_PREFIX & rowCount
        fieldRowControl.Location = New Point(_startingX, _currentY)
        pnlFieldRows.Controls.Add(fieldRowControl)

        Dim currentPanel As Designer.PanelControl = ConfigureWizard.CurrentPanelControl
        ' Without a panel all three features are allowed. With a panel they copy its HasFilter,
        ' HasSortableColumn and HasColumnHeaders flags.
        Dim createFilters As Boolean = True
        Dim createSorts As Boolean = True
        Dim createColumnHeaders As Boolean = True
        If Not currentPanel Is Nothing Then
            createFilters = currentPanel.HasFilter
            createSorts = currentPanel.HasSortableColumn
            createColumnHeaders = currentPanel.HasColumnHeaders
        End If

        ' Record panels disable filtering and sorting on the row and on both select-all boxes.
        ' Filter creation then follows whether the template supports search. The panel's three
        ' flags are cleared here, after this row has already read them above, so later rows read
        ' False from the panel.
        If GalvaVik.Designer.PanelTemplateManager.IsRecordPanel(ConfigureWizard.CurrentPanelControl.PanelType) Then
            fieldRowControl.FilterableColumnEnabled = False
            fieldRowControl.SortableEnabled = False
            cbxFilterableAllColumn.Enabled = False
            cbxSortableAll.Enabled = False

            ' The type step is cast to ConfigureWizardTypeStep to get the template chosen there.
            Dim template As PanelTemplate = CType(CurrentWizard._typeStep, ConfigureWizardTypeStep).GetTemplate()
            createFilters = template.IsSearchSupported
            createSorts = False

            If (Not currentPanel Is Nothing) Then
                currentPanel.HasFilter = False
                currentPanel.HasSortableColumn = False
                currentPanel.HasColumnHeaders = False
            End If
        End If

        ' A column whose type cannot be filtered gets both filter boxes disabled, and its checked
        ' state is left untouched.
        If Not AppWizardUtils.isFilterable(colDef.Type) Then
            fieldRowControl.FilterableTableEnabled = False
            fieldRowControl.FilterableColumnEnabled = False
        Else
            ' Set the initial state of the filterable table field
            fieldRowControl.FilterableTableEnabled = True
            fieldRowControl.FilterableColumnEnabled = True

            ' An earlier user choice takes precedence over whether an above-table filter already
            ' exists. The createFilters check below still forces the box off, even over a
            ' remembered choice.
            If Me.FieldsFilterableTableChecked.ContainsKey(fieldRowControl.TableName + "." + fieldRowControl.FieldName) = True Then
                fieldRowControl.FilterableCheckedTable = FieldsFilterableTableChecked.Item(fieldRowControl.TableName + "." + fieldRowControl.FieldName)
            Else
                fieldRowControl.FilterableCheckedTable = FilterObjectExists(colDef, PageBuilder.FilterInfo.FilterFormatType.AboveTable)
            End If

            If Not createFilters Then
                fieldRowControl.FilterableCheckedTable = False
            End If

            ' Set the initial state of the filterable column field
            Dim columnDefn As AliasColumnDefinition = _
                PageBuilderWizardDialog.Instance.FindColumnDef(fieldRowControl.TableName, fieldRowControl.FieldName, PageBuilderWizardDialog.Instance.ColumnDefs, Designer.Cdf.Generated.SQLOperationType.None)
            ' The column filter is offered only when the field is among the dialog's ColumnDefs
            ' and column headers are being created.
            If Not columnDefn Is Nothing AndAlso createColumnHeaders <> False Then
                fieldRowControl.FilterableColumnEnabled = True

                ' Unlike the table filter, createFilters forces the column box off only when there
                ' is no remembered choice, so a remembered True survives.
                If Me.FieldsFilterableColumnChecked.ContainsKey(fieldRowControl.TableName + "." + fieldRowControl.FieldName) = True Then
                    fieldRowControl.FilterableCheckedColumn = FieldsFilterableColumnChecked.Item(fieldRowControl.TableName + "." + fieldRowControl.FieldName)
                Else
                    fieldRowControl.FilterableCheckedColumn = FilterObjectExists(colDef, PageBuilder.FilterInfo.FilterFormatType.AboveColumn)

                    If Not createFilters Then
                        fieldRowControl.FilterableCheckedColumn = False
                    End If
                End If
            Else
                fieldRowControl.FilterableColumnEnabled = False
            End If

        End If

        ' Record panels never create column headers. The sort branch below handles record panels
        ' on its own and does not read this flag.
        If GalvaVik.Designer.PanelTemplateManager.IsRecordPanel(ConfigureWizard.CurrentPanelControl.PanelType) Then
            createColumnHeaders = False
        End If

        ' Set the initial state of the sortable field
        If GalvaVik.Designer.PanelTemplateManager.IsRecordPanel(ConfigureWizard.CurrentPanelControl.PanelType) Then
            fieldRowControl.SortableEnabled = False
            fieldRowControl.SortableChecked = False
        Else
            ' Sorting is offered only with column headers, a sortable type, and the field present
            ' in the dialog's ColumnDefs. Otherwise the sort box is disabled.
            If createColumnHeaders AndAlso AppWizardUtils.isSortable(colDef.Type) AndAlso Not PageBuilderWizardDialog.Instance.FindColumnDef(fieldRowControl.TableName, _
                fieldRowControl.FieldName, PageBuilderWizardDialog.Instance.ColumnDefs, Designer.Cdf.Generated.SQLOperationType.None) Is Nothing Then
                ' On the first visit the initial sort state is stored in FieldsSortableChecked, so
                ' a later rebuild restores it instead of recomputing it. OnValidateStep reads this
                ' dictionary to decide which labels get sort links.
                If Not FieldsSortableChecked.ContainsKey(fieldRowControl.TableName + "." + fieldRowControl.FieldName) Then
                    fieldRowControl.SortableChecked = SortObjectExists(colDef)

                    If Not createSorts Then
                        fieldRowControl.SortableChecked = False
                    End If
                    FieldsSortableChecked.Add(fieldRowControl.TableName + "." + fieldRowControl.FieldName, fieldRowControl.SortableChecked)
                Else
                    fieldRowControl.SortableChecked = FieldsSortableChecked.Item(fieldRowControl.TableName + "." + fieldRowControl.FieldName)
                End If
            Else
                fieldRowControl.SortableEnabled = False
            End If
        End If

        ' Record panels clear the sort dictionary after every row, so OnValidateStep finds no
        ' sortable fields and gives their labels no sort links.
        If GalvaVik.Designer.PanelTemplateManager.IsRecordPanel(ConfigureWizard.CurrentPanelControl.PanelType) Then
            FieldsSortableChecked.Clear()
        End If

        ' Rows are 25 pixels apart. Starting from 10, the third row sits at 60.
        _currentY += 25

        Return
    End Sub

    ''' <summary>
    ''' Builds one FilterControl from a filter object. It returns Nothing for a Nothing input or for
    ''' any exception, and callers skip Nothing results. The filter style is decided in layers, and
    ''' later rules win. The default is a dropdown, which a panel setting can override. Non-time
    ''' dates become a text box. Setting names are then normalized. A range filter forces a text
    ''' box, and a quick selector overrides everything. updateMD is passed through to every
    ''' GetUniqueName call.
    ''' </summary>
    Friend Function GenerateFilterControl(ByVal filterobj As FilterObject, ByVal panel As PanelControl,
                                          ByVal tableName As String, ByVal schemaManager As Designer.SchemaManagement.SchemaManager,
                                          ByVal tableDef As Designer.SchemaManagement.XmlTableDefinition, Optional ByVal updateMD As Boolean = True) As GalvaVik.Designer.FilterControl
        If (filterobj Is Nothing) Then
            Return Nothing
        End If
        Dim filter As GalvaVik.Designer.FilterControl
        Try
            filter = New Designer.FilterControl()
            ' The currently linked definition is preferred. The passed-in tableDef is used only
            ' when the schema manager has none for this table.
            Dim tableDefinition As Designer.SchemaManagement.XmlTableDefinition =
                schemaManager.GetCurrentlyLinkedTableDefinition(filterobj.TableName)

            'in case table is not in the database check the passed-in tableDef
            If tableDefinition Is Nothing Then
                tableDefinition = tableDef
            End If
            Dim columnDef As GalvaVik.Designer.SchemaManagement.ColumnDefinition
            columnDef = tableDefinition.GetColumnByAnyName(filterobj.FieldName)
            ' Options are read under the style's panel option path plus "/Filters", always at
            ' Large device size.
            Dim defaultPagPath As String = AppInfoSettings.Current.GetPanelOptionPath(ConfigureWizard.CurrentPanelStyle) & "/Filters"
            filter.FieldName = filterobj.FieldName

            ' The label and name get unique VB names built from the field name plus a suffix, so
            ' filters on the same field do not collide.
            filter.FilterLabel = ConfigureWizard.GetUniqueName(BaseClasses.Data.BaseColumn.GetVbName(filterobj.FieldName & "Label"), updateMD)
            filter.FilterStyle = "DropDownList"
            If Not IsNothing(AppInfoSettings.Current.GetPageOptionValue("FieldFilterType", defaultPagPath, GalvaVik.Designer.Cdf.Constants.DeviceSizeEnum.Large)) Then
                filter.FilterStyle = AppInfoSettings.Current.GetPageOptionValue("FieldFilterType", defaultPagPath, GalvaVik.Designer.Cdf.Constants.DeviceSizeEnum.Large)
            End If
            filter.FilterType = "FieldFilter"
            filter.Format = filterobj.FormatType
            ' Date columns become text-box date filters, except when the database type is a time
            ' type.
            If AppWizardUtils.isDate(columnDef.Type) AndAlso Not BaseClasses.Data.DataTypes.IsDbTypeTime(columnDef.DatabaseType) Then
                filter.FilterStyle = "TextBox"
                filter.FilterType = "DateFilter"

            End If
            filter.Name = ConfigureWizard.GetUniqueName(BaseClasses.Data.BaseColumn.GetVbName(filterobj.FieldName & "Filter"), updateMD)
            filter.ParentName = panel.Name
            filter.TableName = filterobj.TableName

            ' Setting values written as friendly names are mapped to control styles. Both list-box
            ' choices need the MultiSelectListBoxFilter license feature and fall back to a
            ' dropdown without it. Any other value is kept as it is.
            If Not IsNothing(filter.FilterStyle) Then
                Select Case filter.FilterStyle
                    Case "Dropdown list"
                        filter.FilterStyle = "DropDownList"
                    Case "Multi-select list box"
                        If LicenseFeatures.IsFeatureEnabled(LicenseFeatures.Features.MultiSelectListBoxFilter) Then
                            filter.FilterStyle = "ListBox"
                            filter.ListBoxMode = "Multiple"
                        Else
                            filter.FilterStyle = "DropDownList"
                        End If
                    Case "Single-select list box"
                        If LicenseFeatures.IsFeatureEnabled(LicenseFeatures.Features.MultiSelectListBoxFilter) Then

                            filter.FilterStyle = "ListBox"
                            filter.ListBoxMode = "Single"
                        Else
                            filter.FilterStyle = "DropDownList"

                        End If
                End Select
            End If

            ' Generate Range Filter if Meta data supports range filter.
            If AppWizardUtils.CanHaveRangeFilter(tableDefinition, columnDef) Then
                filter.IsRangeFilter = True
                filter.FromFilterName = ConfigureWizard.GetUniqueName(BaseClasses.Data.BaseColumn.GetVbName(columnDef.UniqueName & "FromFilter"), updateMD)
                filter.RangeFilterText = ConfigureWizard.GetUniqueName(BaseClasses.Data.BaseColumn.GetVbName(columnDef.UniqueName & "RangeFilterText"), updateMD)
                filter.ToFilterName = ConfigureWizard.GetUniqueName(BaseClasses.Data.BaseColumn.GetVbName(columnDef.UniqueName & "ToFilter"), updateMD)
                filter.FilterStyle = "TextBox"

            End If

            ' The quick selector check comes last, so it overrides every earlier style. The four
            ' parent record styles allow multiple selection, and any mode still unset becomes
            ' Single.
            If AppWizardUtils.ShouldGenerateQuickSelector(columnDef, panel.DeviceSizeEnum, schemaManager) Then
                filter.FilterStyle = "QuickSelector"
                If (panel.StyleName = StyleNameEnum.SearchShowRec_DTB_Parent _
                    OrElse panel.StyleName = StyleNameEnum.SearchEditRec_EDTB_Parent _
                    OrElse panel.StyleName = StyleNameEnum.SelectShowRec_DTB_Parent _
                    OrElse panel.StyleName = StyleNameEnum.SelectEditRec_EDTB_Parent) Then
                    filter.ListBoxMode = "Multiple"
                End If
                If (filter.ListBoxMode = "") Then
                    filter.ListBoxMode = "Single"
                End If
            End If
        Catch ex As Exception
            Return Nothing
        End Try

        Return filter
    End Function

    ''' <summary>
    ''' Collects the keys of the dialog's current ColumnDefs. A column without an alias uses the
    ''' incoming table name. It then appends every checked above-table field whose key is missing.
    ''' For example, a checked "Orders.CustomerId" absent from ColumnDefs is added from
    ''' _allColumnsDef, which PopulateFieldPanel must have filled.
    ''' </summary>
    Private Sub AddRequiredColumnsForAboveFilter()
        Dim columnsHash As New Hashtable()
        Dim columnDef As AliasColumnDefinition
        Dim tableName As String
        For Each columnDef In PageBuilderWizardDialog.Instance.ColumnDefs
            tableName = columnDef.AliasName
            If (tableName Is Nothing) OrElse (tableName = "") Then
                tableName = PageBuilderWizardDialog.Instance.IncomingTableName
            End If
            If (columnsHash.Item(tableName & "." & columnDef.DisplayName) Is Nothing) Then
                columnsHash.Add(tableName & "." & columnDef.DisplayName, columnDef)
            End If
        Next columnDef

        ' Now check if the above column fields table name (the 1st part of the table name.fld key) 
        ' is in the columns list.  If not, then add the columnDef to the list.
        Dim val As DictionaryEntry
        Dim key As String
        Dim isChecked As Boolean
        For Each val In FieldsFilterableTableChecked
            key = CType(val.Key, String)
            isChecked = CBool(val.Value)
            ' Unchecked entries and keys already present are skipped. A key with no stored
            ' definition is skipped as well.
            If (isChecked AndAlso Information.IsNothing(columnsHash.Item(key))) Then
                If (Me._allColumnsDef(key) IsNot Nothing) Then
                    PageBuilderWizardDialog.Instance.ColumnDefs.Add(Me._allColumnsDef(key))
                End If
            End If
        Next val
    End Sub

    Private Function DoFieldLabelsGoInRepeater() As Boolean
        Return GalvaVik.Designer.SharedUtils.DoFieldLabelsGoInRepeater(ConfigureWizard.CurrentPanelControl.StyleName.ToString())
    End Function

    Private Function ShouldGenerateOrderSort() As Boolean
        Return GalvaVik.Designer.AppWizardUtils.ShouldGenerateOrderSort(ConfigureWizard.CurrentPanelControl.StyleName.ToString())
    End Function

    ''' <summary>
    ''' Runs in this order: refresh the UI if the style changed, build above-table filters, wire
    ''' their filter buttons, add above-column filters, add the show-selected filter where needed,
    ''' rebuild the field labels, and store the filters. Exceptions are passed on to the caller.
    ''' </summary>
    Public Overrides Sub OnValidateStep(ByVal e As System.ComponentModel.CancelEventArgs)
        MyBase.OnValidateStep(e)

        Try
            If ConfigureWizard.CurrentPanelStyle <> LastRefreshedPanelStyle Then
                InitializeUI()
            End If
            LastRefreshedPanelStyle = ConfigureWizard.CurrentPanelStyle

            Dim panel As PanelControl = ConfigureWizard.CurrentPanelControl
            Dim tableDef As Designer.SchemaManagement.XmlTableDefinition = CurrentWizardDialog.TableDefinition
            Dim tableName As String = tableDef.TableCodeName

            Dim list As New ArrayList
            ' Without a panel, nothing is written.
            If Information.IsNothing(panel) Then
                Return
            End If

            Dim pbwd As PageBuilderWizardDialog = Me.CurrentWizardDialog
            For Each filterobj As FilterObject In Me.GetAboveTableFilteredColumnsList()
                Dim filterCtrl As New FilterControl
                filterCtrl = GenerateFilterControl(filterobj, panel, tableDef.TableName, CurrentWizardDialog.SchemaManager, CurrentWizardDialog.TableDefinition, True)
                If (filterCtrl IsNot Nothing) Then
                    list.Add(filterCtrl)
                End If
            Next

            ' The filter-button consumers are set while the list holds only above-table filters.
            ' Above-column filters are added afterwards, each with its own button and sort-by
            ' names.
            SetFilterButtonConsumers(panel, list)

            For Each filterobj As FilterObject In Me.GetAboveColumnFilteredColumnsList()

                Dim aboveColumnFilter As New FilterControl
                aboveColumnFilter = GenerateFilterControl(filterobj, panel, tableDef.TableName, CurrentWizardDialog.SchemaManager, CurrentWizardDialog.TableDefinition, True)

                If Not aboveColumnFilter Is Nothing Then
                    aboveColumnFilter.AboveColumnFilterButtonName = ConfigureWizard.GetUniqueName(BaseClasses.Data.BaseColumn.GetVbName(filterobj.FieldName & "FilterButton"), True)
                    aboveColumnFilter.SortByName = ConfigureWizard.GetUniqueName(BaseClasses.Data.BaseColumn.GetVbName(filterobj.FieldName & "SortBy"), True)
                    list.Add(aboveColumnFilter)
                End If

            Next

            pbwd = Nothing

            ' Editable multi-record panels keep a show-selected checkbox filter. A new one is made
            ' when the panel has no filters; otherwise the existing show-selected filters are
            ' carried over. All other existing filters are replaced by the list built above.
            If panel.PanelType = "View And Edit Multiple Records" Then
                If Information.IsNothing(panel.Filters) Then
                    Dim newSelectedFilter As New FilterControl
                    Dim defaultPagPath As String = AppInfoSettings.Current.GetPanelOptionPath(ConfigureWizard.CurrentPanelStyle) & "/Filters"
                    newSelectedFilter.FilterType = "Selection"
                    newSelectedFilter.FilterStyle = "CheckBox"
                    If Not IsNothing(AppInfoSettings.Current.GetPageOptionValue("ShowFilterType", defaultPagPath, GalvaVik.Designer.Cdf.Constants.DeviceSizeEnum.Large)) Then
                        newSelectedFilter.FilterStyle = AppInfoSettings.Current.GetPageOptionValue("ShowFilterType", defaultPagPath, GalvaVik.Designer.Cdf.Constants.DeviceSizeEnum.Large)
                    End If
                    newSelectedFilter.Name = ConfigureWizard.GetUniqueName(BaseClasses.Data.BaseColumn.GetVbName("ShowSelectedFilter"), True)
                    ' The label name is the unique filter name plus "Label". It does not get a
                    ' GetUniqueName call of its own.
                    newSelectedFilter.FilterLabel = newSelectedFilter.Name + "Label"
                    newSelectedFilter.IsShowSelectedFilter = True
                    newSelectedFilter.Format = GalvaVik.Designer.FilterFormatType.AboveColumn

                    list.Add(newSelectedFilter)

                Else

                    For Each filter As Designer.FilterControl In panel.Filters
                        ' What happens when a user removes the Checkbox ?
                        If filter.IsShowSelectedFilter Then
                            list.Add(filter)
                        End If
                    Next

                End If
            End If

            ' Kept labels collect in fieldLabelControls. Separate sort labels made for repeater
            ' layouts collect in hdFieldLabelControls and are merged below only for table panels.
            If Not Information.IsNothing(panel.FieldLabels) Then
                Dim fieldLabelControls As New ArrayList
                Dim hdFieldLabelControls As New ArrayList
                Dim fieldLabelOrderSortControl As GalvaVik.Designer.FieldLabelControl

                Dim isApp As Boolean = Designer.SharedUtils.IsModernFamily()
                For Each fieldLabelCtrl As GalvaVik.Designer.FieldLabelControl In panel.FieldLabels
                    ' The FieldLabel for gallery is always empty. However this is a right choice here.
                    If panel.PanelType <> "Show Gallery" Then
                        ' Outside the modern family every label is kept; in it, hyperlink labels
                        ' are dropped here when header labels are rebuilt in the repeater, and sort
                        ' links are set again below. Gallery labels are never kept.
                        If (Not Designer.SharedUtils.IsModernFamily() OrElse (fieldLabelCtrl.Hyperlink = False) OrElse
                            Not (panel.DeviceSizeEnum <> Designer.Cdf.Constants.DeviceSizeEnum.Small AndAlso DoFieldLabelsGoInRepeater())) Then
                            fieldLabelControls.Add(fieldLabelCtrl)
                        End If
                    End If
                    ' We should not generate any orderby link label or sort label for objects
                    'which cannot be filtered or sorted. Previously there was only checks for filters on a column
                    'but none for sorts. So fields like Current_Date which could not be sorted were also given order
                    'by sort option and a corresponding link label. 
                    Dim isSortable As Object = Me.FieldsSortableChecked(fieldLabelCtrl.TableName + "." + fieldLabelCtrl.FieldName)
                    If Not Information.IsNothing(isSortable) AndAlso isSortable Then
                        ' When labels go in a repeater and the device is not Small, a new sort
                        ' label is built. Its suffix is OrderSort when order sort applies in the
                        ' modern family, and SortLabel otherwise. In every other case the existing
                        ' label is just flagged.
                        If panel.DeviceSizeEnum <> Designer.Cdf.Constants.DeviceSizeEnum.Small AndAlso DoFieldLabelsGoInRepeater() Then
                            fieldLabelOrderSortControl = New GalvaVik.Designer.FieldLabelControl()
                            Dim lf As New GalvaVik.Designer.FieldLabelControl()
                            ' order to keyFieldLabel to use the template font
                            lf = Me.ConfigureWizard.CurrentPanelControl.FieldLabels(0)
                            Dim currentTableDef As Designer.SchemaManagement.XmlTableDefinition =
                                CurrentWizardDialog.SchemaManager.GetCurrentlyLinkedTableDefinition(fieldLabelCtrl.TableName)
                            Dim columnDefinition As Designer.SchemaManagement.ColumnDefinition = Nothing
                            If currentTableDef IsNot Nothing Then
                                columnDefinition = currentTableDef.GetColumnByAnyName(fieldLabelCtrl.FieldName)
                            End If
                            ' If the column cannot be resolved in the linked table definition, no
                            ' sort label is added.
                            If Not Information.IsNothing(columnDefinition) Then
                                If ShouldGenerateOrderSort() AndAlso isApp <> False Then
                                    fieldLabelOrderSortControl.Name = ConfigureWizard.GetUniqueName(BaseClasses.Data.BaseColumn.GetVbName(columnDefinition.UniqueName & "OrderSort"), True)
                                    fieldLabelOrderSortControl.InitialiseFldLbl(columnDefinition, ConfigureWizard.CurrentPanelControl, lf, False, True, True)
                                Else
                                    fieldLabelOrderSortControl.Name = ConfigureWizard.GetUniqueName(BaseClasses.Data.BaseColumn.GetVbName(columnDefinition.UniqueName & "SortLabel"), True)
                                    fieldLabelOrderSortControl.InitialiseFldLbl(columnDefinition, ConfigureWizard.CurrentPanelControl, lf, True, False, True)
                                End If
                                hdFieldLabelControls.Add(fieldLabelOrderSortControl)
                            End If
                        Else
                            If ShouldGenerateOrderSort() AndAlso isApp <> False Then
                                fieldLabelCtrl.OrderSort = True
                                fieldLabelCtrl.Hyperlink = False
                            Else
                                fieldLabelCtrl.Hyperlink = True
                                fieldLabelCtrl.OrderSort = False
                            End If
                        End If
                    Else
                        fieldLabelCtrl.OrderSort = False
                        fieldLabelCtrl.Hyperlink = False
                    End If

                Next

                ' Only table panels merge the separate sort labels. Small devices sort them by
                ' label or default column, and other sizes by label or primary key. For any other
                ' panel type the labels in hdFieldLabelControls are dropped.
                If GalvaVik.Designer.PanelTemplateManager.IsTablePanel(panel.PanelType) Then
                    If DoFieldLabelsGoInRepeater() OrElse (panel.DeviceSizeEnum = Designer.Cdf.Constants.DeviceSizeEnum.Small) Then
                        If (panel.DeviceSizeEnum = Designer.Cdf.Constants.DeviceSizeEnum.Small) Then
                            PageDefinitionPopulator.SortFieldLabelList(hdFieldLabelControls, PageDefinitionPopulator.SortOption.ByLabelOrDefaultColumn)
                        Else
                            PageDefinitionPopulator.SortFieldLabelList(hdFieldLabelControls, PageDefinitionPopulator.SortOption.ByLabelOrPrimaryKey)
                        End If

                        For Each fieldLabelbyTableView As GalvaVik.Designer.FieldLabelControl In hdFieldLabelControls
                            fieldLabelControls.Add(fieldLabelbyTableView)
                        Next
                        hdFieldLabelControls.Clear()
                    End If
                End If

                ' The rebuilt array replaces the panel's field labels.
                panel.FieldLabels = fieldLabelControls.ToArray(GetType(GalvaVik.Designer.FieldLabelControl))
            End If

            ' An empty list clears the panel's filters and sets HasFilter to False.
            If list.Count <> 0 Then
                panel.Filters = list.ToArray(GetType(GalvaVik.Designer.FilterControl))
                panel.HasFilter = True
            Else
                panel.Filters = Nothing
                panel.HasFilter = False
            End If

            ' If query is used, add fields that are not included in the query but used in above field filters
            If Not (PageBuilderWizardDialog.Instance.MultipleTablesUsed() = False OrElse PageBuilderWizardDialog.Instance.QueryName = "") _
                 AndAlso GalvaVik.Designer.PanelTemplateManager.IsRecordPanel(ConfigureWizard.CurrentPanelControl.PanelType) AndAlso IsEditMode Then
                ' Extra columns are added only for record panels in edit mode, when multiple
                ' tables are used and a query name is set.
                AddRequiredColumnsForAboveFilter()
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

End Class
End Namespace
