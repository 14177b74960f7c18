' Builds the per-column default settings that the application wizard offers for a table panel:
' whether each field is shown, editable, required, sortable, searchable, categorized or filtered,
' and which of those options the UI shows or enables. Both GetDefaultTableProps overloads read
' default switches from AppInfoSettings, pass each column through DisplayInUi and IsEditable and
' then through type tests, and return one TableProperties per column in a TablePropertiesList.
' When the defaults call for automatic search or filter picks, GetSearchColumnList supplies the
' names of searchable columns, and a FilterColumnInfo gathers filter candidates that are flagged
' only after the column loop ends. The overload taking a PanelControl also hides file companion
' columns through HideFileCompanionField, which must run after the list is complete because it
' matches entries back to columns by FieldName.
Imports System.Collections.Generic
Imports GalvaVik.Designer.Cdf
Imports GalvaVik.Designer.SchemaManagement
Imports GalvaVik.DesignerUI
Imports GalvaVik.PageDefinition
Imports Microsoft.VisualBasic


Namespace Designer

    Partial Friend Class AppWizardUtils

        ''' <summary>
        ''' Returns a list of column names that can be chosen from the UI for search
        ''' </summary>
        ''' <param name="tableDef">The table in which to find the list</param>
        ''' <returns>The list of names</returns>
        Friend Shared Function GetSearchColumnList(ByVal tableDef As XmlTableDefinition, ByVal schemaMgr As SchemaManager) As ArrayList

            'Make sure enough columns are Searchable 
            Dim searchColumnList As New ArrayList()
            Dim col, col2 As ColumnDefinition
            Dim linkedtabledef As XmlTableDefinition
            ' First pass: a plain column qualifies when it is indexed, has a string type that is
            ' also searchable, and has no explicit foreign key. Foreign-key columns are left to
            ' the second pass, so that the linked column they display decides instead of their own
            ' key type.
            For Each col In tableDef.GetColumns()
                If col.Index AndAlso IsString(col.Type) AndAlso IsSearchable(col.Type) AndAlso col.GetForeignKeys(False, ForeignKey.ForeignKeyType.Explicit).Count = 0 Then
                    'normal field
                    searchColumnList.Add(col.DisplayName)
                End If
            Next col

            'A field with foreign key - check DFKA search fields inside that linked table
            For Each col In tableDef.GetColumns()
                ' A foreign-key column qualifies only through the column it displays from the
                ' linked table, and only when a display setting exists. If no linked table
                ' definition is found, the column is skipped without error.
                If col.GetForeignKeys(False, ForeignKey.ForeignKeyType.Explicit).Count > 0 AndAlso col.ForeignKeyColumnDisplay IsNot Nothing Then

                    ' The linked table is looked up on the same server and database as tableDef,
                    ' by the column's ForeignKeyTable.
                    linkedtabledef = schemaMgr.GetCurrentlyLinkedTableDefinition(tableDef.Connection.DatabaseServer, tableDef.Connection.DatabaseName, col.ForeignKeyTable)
                    If Not IsNothing(linkedtabledef) Then

                        ' A display setting that starts with "=" after trimming is an expression
                        ' over several linked columns. Any other setting names a single column,
                        ' which is matched by any of its names.
                        If Not col.ForeignKeyColumnDisplay.Trim().StartsWith("=") Then
                            col2 = linkedtabledef.GetColumnByAnyName(col.ForeignKeyColumnDisplay)
                            If col2 IsNot Nothing AndAlso IsString(col2.Type) AndAlso IsSearchable(col2.Type) AndAlso col2.Index Then
                                searchColumnList.Add(col.DisplayName)
                            End If
                        Else
                            Dim columnList As SortedList(Of Integer, String)
                            ' The expression is split into its column names, keyed by integer, and
                            ' those names are resolved to ColumnDefinitions of the foreign-key
                            ' table. Entries that are Nothing are passed over by the test below.
                            columnList = ColumnDefinition.GetAllColumnsFromDFKA(col)
                            Dim columnDefinitionArray() As ColumnDefinition = ColumnDefinition.GetAllColumnDefinitionsForDFKAColumns(columnList, col.ForeignKeyTable)

                            ' The foreign-key column's own DisplayName is added once for every
                            ' qualifying linked column, so the list can hold the same name more
                            ' than once. Callers only test membership with Contains, so the
                            ' repeats do not change their result.
                            For Each col2 In columnDefinitionArray
                                If col2 IsNot Nothing AndAlso IsString(col2.Type) AndAlso IsSearchable(col2.Type) AndAlso col2.Index Then
                                    searchColumnList.Add(col.DisplayName)
                                End If
                            Next

                        End If
                    End If
                End If
            Next col

            ' The list holds DisplayName values, which GetDefaultTableProps compares against
            ' TableProperties.FieldName when it decides Searchable.
            Return searchColumnList

        End Function

        ''' <summary>
        ''' Builds the defaults for a panel described by a PanelTemplate. template.PanelType selects
        ''' the option nodes to read and the visibility rules to apply, and the template's support
        ''' flags gate sorting, search and filters. manyToManyForeignKey, when given, hides its key
        ''' column in the same way as oneToManyForeignKey. When tableDef is Nothing, the function
        ''' reaches its end without a Return, so the caller gets Nothing.
        ''' </summary>
        Friend Shared Function GetDefaultTableProps(ByVal tableDef As XmlTableDefinition, _
                                               ByVal template As PanelTemplate, _
                                               ByVal oneToManyForeignKey As ForeignKey, _
                                               ByVal useDefaultSettings As Boolean, _
                                               ByVal isRightToLeftTheme As Boolean,
                                               ByVal schemaMgr As SchemaManager,
                                               Optional ByVal manyToManyForeignKey As ForeignKey = Nothing) As TablePropertiesList

            ' PagePath holds the upper-cased FieldFilters option value, read for the Large device
            ' size from the node that matches the panel type. Only its comparison with NONE is
            ' used below. Panel type names are compared with ordinal, case-sensitive Equals.
            Dim PagePath As String
            If template.PanelType.Equals("Edit Multiple Records") Then
                PagePath = BaseClasses.Utils.StringUtils.InvariantUCase(CStr(AppInfoSettings.Current.GetOptionValue("FieldFilters", "NewPageOptions/Table/EditTable/Parent/Filters", Cdf.Constants.DeviceSizeEnum.Large)))
            ElseIf template.PanelType.Equals("View And Edit Multiple Records") Then
                PagePath = BaseClasses.Utils.StringUtils.InvariantUCase(CStr(AppInfoSettings.Current.GetOptionValue("FieldFilters", "NewPageOptions/WebPageOptions/DataEntryForms/AddRecord/ShowManyToMany_Child/Filters", Cdf.Constants.DeviceSizeEnum.Large)))
            Else
                PagePath = BaseClasses.Utils.StringUtils.InvariantUCase(CStr(AppInfoSettings.Current.GetOptionValue("FieldFilters", "NewPageOptions/Table/ShowTable/Parent/Filters", Cdf.Constants.DeviceSizeEnum.Large)))
            End If


            ' These flags start False. So when useDefaultSettings is False, the branches below
            ' mark no column sortable, searchable or filtered, and they build no search list and
            ' no filter collector.
            Dim categorySupported As Boolean = False
            Dim filterChecked As Boolean = False
            Dim searchChecked As Boolean = False
            Dim sortingChecked As Boolean = False
            Dim filterEnabled As Boolean = False
            Dim searchEnabled As Boolean = False
            Dim categoryEnabled As Boolean = False

            ' Any FieldFilters value other than NONE enables filters. Because PagePath was
            ' upper-cased, "none" in any letter case also disables them.
            If PagePath = "NONE" Then
                filterEnabled = False
            Else
                filterEnabled = True
            End If

            'set defaults from Inspector -> App Info -> Label File, Page Definitions.
            If useDefaultSettings Then
                ' Each panel type reads ColumnSorting from its table node and SearchControl from
                ' the matching Filters node, both for the Large device size. CBool requires the
                ' stored values to convert to Boolean.
                If template.PanelType.Equals("Edit Multiple Records") Then
                    sortingChecked = CBool(AppInfoSettings.Current.GetOptionValue("ColumnSorting", "NewPageOptions/Table/EditTable/Parent", Cdf.Constants.DeviceSizeEnum.Large))
                    searchChecked = CBool(AppInfoSettings.Current.GetOptionValue("SearchControl", "NewPageOptions/Table/EditTable/Parent/Filters", Cdf.Constants.DeviceSizeEnum.Large))
                ElseIf template.PanelType.Equals("View And Edit Multiple Records") Then
                    ' For View And Edit Multiple Records, sorting is read from the EditTable node,
                    ' while search is read from the many-to-many child node.
                    sortingChecked = CBool(AppInfoSettings.Current.GetOptionValue("ColumnSorting", "NewPageOptions/Table/EditTable/Parent", Cdf.Constants.DeviceSizeEnum.Large))
                    searchChecked = CBool(AppInfoSettings.Current.GetOptionValue("SearchControl", "NewPageOptions/WebPageOptions/DataEntryForms/AddRecord/ShowManyToMany_Child/Filters", Cdf.Constants.DeviceSizeEnum.Large))
                Else
                    sortingChecked = CBool(AppInfoSettings.Current.GetOptionValue("ColumnSorting", "NewPageOptions/Table/ShowTable/Parent", Cdf.Constants.DeviceSizeEnum.Large))
                    searchChecked = CBool(AppInfoSettings.Current.GetOptionValue("SearchControl", "NewPageOptions/Table/ShowTable/Parent/Filters", Cdf.Constants.DeviceSizeEnum.Large))
                End If

                filterChecked = filterEnabled
                ' searchEnabled is True only when filters are enabled and the search control is
                ' set. When either one is off, the else branch further down turns the remaining
                ' choice into an automatic per-column pick.
                searchEnabled = filterEnabled And searchChecked

                'Note that if both 'enable filters' and 'enable search' are enabled in 
                ' Inspector -> App Info -> Label File, Page Definitions (("NewPageOptions/Table/ShowTable/Parent/Filters" or "NewPageOptions/WebPageOptions/DataEntryForms/AddRecord/AddManyToMany_Child/Filters")
                ' then both 'enable filters' and 'enable search' controls should be visible, but the "enable filters" choice should be turned off

                If searchEnabled Then
                    ' On every panel type except View And Edit Multiple Records, both choices are
                    ' cleared, so filters and search are picked per column through
                    ' FilterColumnInfo and GetSearchColumnList. The View And Edit panel keeps both
                    ' choices, so every shown filterable and searchable column gets the flag
                    ' directly where the template supports it.
                    If Not template.PanelType.Equals("View And Edit Multiple Records") Then
                        filterChecked = False
                        searchChecked = False
                    End If
                End If

            End If

            ' With no table definition, nothing is built.
            If Not (tableDef Is Nothing) Then

                Dim tablePropsList As New TablePropertiesList()

                Dim col As ColumnDefinition
                Dim filterInfo As AppWizardUtils.FilterColumnInfo = Nothing
                Dim searchColumnList As ArrayList = Nothing
                ' totalFiltersAdded counts automatic sort picks. While it equals 2, the fallback
                ' sort branch in the loop stays closed.
                Dim totalFiltersAdded As Integer = 2
                If searchEnabled Then
                    ' When both choices were cleared above, this branch creates the collector for
                    ' filter candidates and fetches the list of indexed string columns for search.
                    If Not filterChecked Then
                        filterInfo = New AppWizardUtils.FilterColumnInfo()
                    End If
                    If Not searchChecked Then
                        searchColumnList = GetSearchColumnList(tableDef, schemaMgr)
                    End If
                    ' Not applied to the Integer 2 is bitwise and gives -3, which converts to
                    ' True. So whenever searchEnabled holds, the counter drops to 0, and the loop
                    ' makes the first two shown sortable columns Sortable even with ColumnSorting
                    ' off.
                    If Not totalFiltersAdded Then
                        totalFiltersAdded = 0
                    End If
                Else
                    ' Only one of the two defaults can be on here. Example: filters enabled with
                    ' SearchControl False gives filterChecked True and searchChecked False. A
                    ' collector is then created and filterChecked is cleared, which leaves the
                    ' per-column pick to FilterColumnInfo; the search test that follows stays
                    ' False.
                    If filterChecked And Not searchChecked Then
                        filterInfo = New AppWizardUtils.FilterColumnInfo()
                        filterChecked = False
                    End If
                    ' Example: FieldFilters NONE with SearchControl True leaves filterChecked
                    ' False. The search list is then fetched and searchChecked is cleared, so
                    ' Searchable depends on that list alone.
                    If searchChecked And Not filterChecked Then
                        searchColumnList = GetSearchColumnList(tableDef, schemaMgr)
                        searchChecked = False
                    End If
                End If

                ' Next to the per-column entries, the list records the table's server, database
                ' and name, the schema manager and the one-to-many key.
                tablePropsList.DatabaseServer = tableDef.Connection.DatabaseServer
                tablePropsList.DatabaseName = tableDef.Connection.DatabaseName
                tablePropsList.TableName = tableDef.TableName
                tablePropsList.SchemaMgr = schemaMgr
                tablePropsList.OneToManyForeignKey = oneToManyForeignKey

                ' Each column yields exactly one TableProperties, added in GetColumns order
                ' whether or not it ends up shown.
                For Each col In tableDef.GetColumns
                    Dim tableProps As New TableProperties()
                    tableProps.FieldName = col.DisplayName

                    'For composite field we store field name with full virtual path. For example, Orders.OrderID would be store as ColName = $ROOT.Orders.OrderID.
                    If tableDef.Type = Definition.TABLETYPES.VIRTUAL Then
                        tableProps.FieldName = col.TableAliasName + "." + col.DisplayName
                    End If

                    tableProps.DisplayName = col.DefaultUiName
                    ' When DefaultUiName equals the marker %LANRODEX_DEFAULT%, the label is
                    ' derived from the column's database name with ConvertDBNameToUIName. On
                    ' virtual tables the alias is placed before the name, separated by a space.
                    If col.DefaultUiName = "%LANRODEX_DEFAULT%" Then
                        tableProps.DisplayName = CommonUtils.ConvertDBNameToUIName(col.DisplayName, True)
                        If tableDef.Type = Definition.TABLETYPES.VIRTUAL Then
                            tableProps.DisplayName = CommonUtils.ConvertDBNameToUIName(col.TableAliasName + " " + col.DisplayName, True)
                        End If
                    End If
                    ' The tests that follow partly overwrite these starting values. Their order
                    ' matters, because later steps read ShowField, Editable and the Required
                    ' options as the earlier steps left them.
                    tableProps.ShowField = True
                    tableProps.ShowFieldEnabled = True
                    tableProps.Editable = True
                    tableProps.EditableEnabled = True
                    tableProps.EditableVisible = True
                    tableProps.Required = False
                    tableProps.RequiredEnabled = True
                    tableProps.RequiredVisible = True
                    tableProps.Justification = TableProperties.JustificationChoices.Left

                    ' ShowField comes from DisplayInUi and Editable from IsEditable, which itself
                    ' requires DisplayInUi. So at this point a hidden column is never editable.
                    tableProps.ShowField = DisplayInUi(col)
                    tableProps.Editable = IsEditable(col, template.PanelType)

                    ' A non-editable column also has its Editable and Required options hidden and
                    ' disabled in the UI.
                    If Not tableProps.Editable Then
                        tableProps.EditableEnabled = False
                        tableProps.EditableVisible = False

                        tableProps.Required = False
                        tableProps.RequiredEnabled = False
                        tableProps.RequiredVisible = False
                    End If

                    ' A read-only column is made non-editable with its Editable option disabled.
                    ' If IsEditable had allowed it, its Editable and Required options stay
                    ' visible.
                    If col.ReadOnlyColumn Then
                        tableProps.Editable = False
                        tableProps.EditableEnabled = False
                    End If

                    ' This overrides the False set above for non-editable columns, so Required can
                    ' be True while its option is hidden and disabled.
                    tableProps.Required = col.Required

                    ' Every explicit foreign key of the column is checked. Key names are compared
                    ' upper-cased in the invariant culture, so the match ignores letter case.
                    If oneToManyForeignKey IsNot Nothing Then
                        ' If the column is a foreign key to the one side of the 1 to * relationship, remove it from the table control
                        If tableProps.ShowField Then
                            Dim colForeignKeys As ArrayList = col.GetForeignKeys(False, ForeignKey.ForeignKeyType.Explicit)
                            Dim colForeignKey As ForeignKey
                            For Each colForeignKey In colForeignKeys
                                If BaseClasses.Utils.StringUtils.InvariantUCase(colForeignKey.Name).Equals(BaseClasses.Utils.StringUtils.InvariantUCase(oneToManyForeignKey.Name)) Then
                                    tableProps.ShowField = False
                                    tableProps.Required = False
                                End If
                            Next
                        End If
                    End If

                    ' Same test for the key of the many-to-many relationship, which only this
                    ' overload receives.
                    If manyToManyForeignKey IsNot Nothing Then
                        ' If the column is a foreign key to the one side of the * to * relationship, remove it from the table control
                        If tableProps.ShowField Then
                            Dim colForeignKeys As ArrayList = col.GetForeignKeys(False, ForeignKey.ForeignKeyType.Explicit)
                            Dim colForeignKey As ForeignKey
                            For Each colForeignKey In colForeignKeys
                                If BaseClasses.Utils.StringUtils.InvariantUCase(colForeignKey.Name).Equals(BaseClasses.Utils.StringUtils.InvariantUCase(manyToManyForeignKey.Name)) Then
                                    tableProps.ShowField = False
                                    tableProps.Required = False
                                End If
                            Next
                        End If
                    End If

                    If tableProps.Editable AndAlso tableProps.Required AndAlso Not tableProps.RequiredEnabled AndAlso tableProps.RequiredVisible Then
                        tableProps.ShowField = True
                        tableProps.EditableEnabled = False
                    End If

                    ' The label follows the final visibility, and a hidden column cannot stay
                    ' editable.
                    tableProps.ShowLabel = tableProps.ShowField

                    If Not tableProps.ShowField Then
                        tableProps.Editable = False
                    End If

                    ' GetJustification replaces the Left default per column, using the table, the
                    ' column's unique name and the schema manager.
                    tableProps.Justification = GetJustification(tableDef, col.UniqueName, schemaMgr)
                    ' Page and grand totals can stay enabled only for number types.
                    If Not isNumber(col.Type) Then
                        tableProps.PageTotalEnabled = False
                        tableProps.GrandTotalEnabled = False
                    End If

                    ' Sorting is set only when the template supports search, above-table filters
                    ' and fields, and only on shown columns. With ColumnSorting on, every such
                    ' column becomes Sortable; otherwise the counter limits the automatic picks.
                    If IsSortable(col.Type) Then
                        If template.IsSearchSupported AndAlso template.AreAboveTableFiltersSupported AndAlso template.AreFieldsSupported Then
                            If tableProps.ShowField Then
                                If sortingChecked Then
                                    tableProps.Sortable = True
                                ElseIf totalFiltersAdded <> 2 Then
                                    tableProps.Sortable = True
                                    totalFiltersAdded += 1
                                End If
                            End If
                        End If
                    Else
                        ' Types that cannot be sorted get the option turned off and disabled. The
                        ' search, category and filter blocks below follow the same pattern for
                        ' their own types.
                        tableProps.Sortable = False
                        tableProps.SortableEnabled = False
                    End If

                    ' When searchChecked survives, every shown searchable column becomes
                    ' Searchable. Otherwise only columns whose FieldName appears in the search
                    ' list do, and with no list none do.
                    If template.IsSearchSupported AndAlso IsSearchable(col.Type) Then
                        If tableProps.ShowField Then
                            If searchChecked Then
                                tableProps.Searchable = True
                            ElseIf searchColumnList IsNot Nothing AndAlso searchColumnList.Contains(tableProps.FieldName) Then
                                tableProps.Searchable = True
                            End If
                        End If
                    Else
                        tableProps.Searchable = False
                        tableProps.SearchableEnabled = False
                    End If

                    If IsCategorizeable(col.Type) Then
                        If tableProps.ShowField Then
                            If categorySupported Then
                                tableProps.Categorize = True
                            End If
                        End If
                    Else
                        tableProps.Categorize = False
                        tableProps.CategorizeEnabled = False
                    End If

                    ' A shown filterable column is either flagged at once or handed to filterInfo.
                    ' Only the entries that filterInfo exposes through ColumnProps are flagged,
                    ' after the loop.
                    If template.AreAboveTableFiltersSupported AndAlso IsFilterable(col.Type) Then
                        If tableProps.ShowField Then
                            If filterChecked Then
                                tableProps.Filter = True
                            ElseIf filterInfo IsNot Nothing Then
                                filterInfo.Add(col, tableProps)
                            End If
                        End If
                    Else
                        tableProps.Filter = False
                        tableProps.FilterEnabled = False
                    End If

                    ' Grid-style panels, including the subform panel, hide the ShowLabel and
                    ' ShowNull options. Single-record panels hide ShowNull and every list option
                    ' instead. Any other panel type keeps all options visible.
                    If (template.PanelType.Equals("Edit Multiple Records") OrElse template.PanelType.Equals("Show Multiple Records") OrElse template.PanelType.Equals("Show Gallery") OrElse template.PanelType.Equals("View And Edit Multiple Records")) Then
                        'For BulkEdit page, Show multiple records page, Gallery grid, Subform
                        tableProps.ShowLabelVisible = False
                        tableProps.ShowNullVisible = False
                    ElseIf (template.PanelType.Equals("Add One Record") OrElse template.PanelType.Equals("Edit One Record") OrElse template.PanelType.Equals("Show One Record")) Then
                        'For Add Record, Edit Record page, Show single record page
                        tableProps.ShowNullVisible = False
                        tableProps.SearchableVisible = False
                        tableProps.FilterVisible = False
                        tableProps.CategorizeVisible = False
                        tableProps.SortableVisible = False
                        tableProps.JustificationVisible = False
                        tableProps.PageTotalVisible = False
                        tableProps.GrandTotalVisible = False
                    End If

                    ' At this point, Password columns have sort, search, category and filter
                    ' cleared, overriding what the blocks above set.
                    Select Case col.Type
                        Case "Password"
                            tableProps.Sortable = False
                            tableProps.Searchable = False
                            tableProps.Categorize = False
                            tableProps.Filter = False

                    End Select

                    tablePropsList.Add(tableProps)
                Next col

                ' Filter flags chosen through FilterColumnInfo are applied only after every column
                ' has been offered to the collector.
                If filterInfo IsNot Nothing Then
                    For Each tableProps As TableProperties In filterInfo.ColumnProps
                        tableProps.Filter = True
                    Next
                End If

                Return tablePropsList

            End If

        End Function

        ''' <summary>
        ''' Builds the same defaults from a PanelControl. The panel type comes from
        ''' pnlCtrl.PanelType, and all options are read beneath PagePath, which defaults to the
        ''' show-table node for every panel type. Search and filter do not depend on template
        ''' support flags here, the many-to-many key is not handled, and file companion columns are
        ''' hidden at the end. When tableDef is Nothing, the caller gets Nothing.
        ''' </summary>
        Friend Shared Function GetDefaultTableProps(ByVal tableDef As XmlTableDefinition, _
                                               ByVal pnlCtrl As PanelControl, _
                                               ByVal oneToManyForeignKey As ForeignKey, _
                                               ByVal useDefaultSettings As Boolean,
                                              ByVal isRightToLeftTheme As Boolean,
                                               ByVal schemaMgr As SchemaManager,
                                               Optional ByVal PagePath As String = "NewPageOptions/Table/ShowTable/Parent") As TablePropertiesList

            Dim categorySupported As Boolean = False
            Dim filterChecked As Boolean = False
            Dim searchChecked As Boolean = False
            Dim sortingChecked As Boolean = False
            Dim filterEnabled As Boolean = False
            Dim searchEnabled As Boolean = False
            Dim categoryEnabled As Boolean = False
            Dim panelType As String = pnlCtrl.PanelType

            ' The FieldFilters option is read from PagePath plus /Filters. Only NONE, in any
            ' letter case, disables filters.
            Dim defaultFilterSetting As String = AppInfoSettings.Current.GetOptionString("FieldFilters", PagePath + "/Filters", "", Cdf.Constants.DeviceSizeEnum.Large)

            If BaseClasses.Utils.StringUtils.InvariantUCase(defaultFilterSetting) = "NONE" Then
                filterEnabled = False
            Else
                filterEnabled = True
            End If

            'set defaults from Inspector -> App Info -> Label File, Page Definitions.
            If useDefaultSettings Then
                ' Unlike the template overload, the same PagePath node serves every panel type,
                ' and the sorting and search switches are read as Booleans directly.
                sortingChecked = AppInfoSettings.Current.GetOptionBoolean("ColumnSorting", PagePath, True)
                searchChecked = AppInfoSettings.Current.GetOptionBoolean("SearchControl", PagePath + "/Filters", True)

                filterChecked = filterEnabled
                searchEnabled = filterEnabled And searchChecked

                'Note that if both 'enable filters' and 'enable search' are enabled in 
                ' Inspector -> App Info -> Label File, Page Definitions (("NewPageOptions/Table/ShowTable/Parent/Filters" or "NewPageOptions/WebPageOptions/DataEntryForms/AddRecord/AddManyToMany_Child/Filters")
                ' then both 'enable filters' and 'enable search' controls should be visible, but the "enable filters" choice should be turned off

                If searchEnabled Then
                    ' Here both choices are cleared whenever search is enabled, with no exception
                    ' for any panel type. So in that case picks go through FilterColumnInfo and
                    ' GetSearchColumnList.
                    filterChecked = False
                    searchChecked = False
                End If
            End If


            If Not (tableDef Is Nothing) Then

                Dim tablePropsList As New TablePropertiesList()

                Dim col As ColumnDefinition
                Dim filterInfo As AppWizardUtils.FilterColumnInfo = Nothing
                Dim searchColumnList As ArrayList = Nothing
                Dim totalFiltersAdded As Integer = 2
                If searchEnabled Then
                    If Not filterChecked Then
                        filterInfo = New AppWizardUtils.FilterColumnInfo()
                    End If
                    If Not searchChecked Then
                        searchColumnList = GetSearchColumnList(tableDef, schemaMgr)
                    End If
                    ' As in the template overload, Not 2 evaluates to -3, which is True. So the
                    ' counter becomes 0 whenever searchEnabled holds, opening two automatic sort
                    ' picks.
                    If Not totalFiltersAdded Then
                        totalFiltersAdded = 0
                    End If
                Else
                    If filterChecked And Not searchChecked Then
                        filterInfo = New AppWizardUtils.FilterColumnInfo()
                        filterChecked = False
                    End If
                    If searchChecked And Not filterChecked Then
                        searchColumnList = GetSearchColumnList(tableDef, schemaMgr)
                        searchChecked = False
                    End If
                End If

                tablePropsList.DatabaseServer = tableDef.Connection.DatabaseServer
                tablePropsList.DatabaseName = tableDef.Connection.DatabaseName
                tablePropsList.TableName = tableDef.TableName
                tablePropsList.SchemaMgr = schemaMgr
                tablePropsList.OneToManyForeignKey = oneToManyForeignKey

                For Each col In tableDef.GetColumns
                    Dim tableProps As New TableProperties()
                    tableProps.FieldName = col.DisplayName

                    'For composite field we store field name with full virtual path. For example, Orders.OrderID would be store as ColName = $ROOT.Orders.OrderID.
                    If tableDef.Type = Definition.TABLETYPES.VIRTUAL Then
                        tableProps.FieldName = col.TableAliasName + "." + col.DisplayName
                    End If

                    tableProps.DisplayName = col.DefaultUiName
                    If col.DefaultUiName = "%LANRODEX_DEFAULT%" Then
                        tableProps.DisplayName = CommonUtils.ConvertDBNameToUIName(col.DisplayName, True)
                        If tableDef.Type = Definition.TABLETYPES.VIRTUAL Then
                            tableProps.DisplayName = CommonUtils.ConvertDBNameToUIName(col.TableAliasName + " " + col.DisplayName, True)
                        End If
                    End If
                    tableProps.ShowField = True
                    tableProps.ShowFieldEnabled = True
                    tableProps.Editable = True
                    tableProps.EditableEnabled = True
                    tableProps.EditableVisible = True
                    tableProps.Required = False
                    tableProps.RequiredEnabled = True
                    tableProps.RequiredVisible = True
                    tableProps.Justification = TableProperties.JustificationChoices.Left

                    tableProps.ShowField = DisplayInUi(col)
                    ' Editability is judged from the panel control's type, with the same rules as
                    ' the template overload.
                    tableProps.Editable = IsEditable(col, panelType)

                    If Not tableProps.Editable Then
                        tableProps.EditableEnabled = False
                        tableProps.EditableVisible = False

                        tableProps.Required = False
                        tableProps.RequiredEnabled = False
                        tableProps.RequiredVisible = False
                    End If

                    If col.ReadOnlyColumn Then
                        tableProps.Editable = False
                        tableProps.EditableEnabled = False
                    End If

                    ' Required comes from the column here as well, even for columns whose Required
                    ' option was hidden and disabled above.
                    tableProps.Required = col.Required

                    If oneToManyForeignKey IsNot Nothing Then
                        ' If the column is a foreign key to the one side of the 1 to * relationship, remove it from the table control
                        If tableProps.ShowField Then
                            Dim colForeignKeys As ArrayList = col.GetForeignKeys(False, ForeignKey.ForeignKeyType.Explicit)
                            Dim colForeignKey As ForeignKey
                            For Each colForeignKey In colForeignKeys
                                If BaseClasses.Utils.StringUtils.InvariantUCase(colForeignKey.Name).Equals(BaseClasses.Utils.StringUtils.InvariantUCase(oneToManyForeignKey.Name)) Then
                                    tableProps.ShowField = False
                                    tableProps.Required = False
                                End If
                            Next
                        End If
                    End If

                    If tableProps.Editable AndAlso tableProps.Required AndAlso Not tableProps.RequiredEnabled AndAlso tableProps.RequiredVisible Then
                        tableProps.ShowField = True
                        tableProps.EditableEnabled = False
                    End If

                    tableProps.ShowLabel = tableProps.ShowField

                    If Not tableProps.ShowField Then
                        tableProps.Editable = False
                    End If

                    tableProps.Justification = GetJustification(tableDef, col.UniqueName, schemaMgr)
                    If Not isNumber(col.Type) Then
                        tableProps.PageTotalEnabled = False
                        tableProps.GrandTotalEnabled = False
                    End If

                    ' Sorting here depends only on the column type and visibility, with no
                    ' template support check.
                    If isSortable(col.Type) Then
                        If tableProps.ShowField Then
                            If sortingChecked Then
                                tableProps.Sortable = True
                            ElseIf totalFiltersAdded <> 2 Then
                                tableProps.Sortable = True
                                totalFiltersAdded += 1
                            End If
                        End If
                    Else
                        tableProps.Sortable = False
                        tableProps.SortableEnabled = False
                    End If

                    ' Search and filter likewise depend only on the column type and visibility.
                    ' The search list and the collector play the same roles as in the template
                    ' overload.
                    If isSearchable(col.Type) Then
                        If tableProps.ShowField Then
                            If searchChecked Then
                                tableProps.Searchable = True
                            ElseIf searchColumnList IsNot Nothing AndAlso searchColumnList.Contains(tableProps.FieldName) Then
                                tableProps.Searchable = True
                            End If
                        End If
                    Else
                        tableProps.Searchable = False
                        tableProps.SearchableEnabled = False
                    End If

                    If isCategorizeable(col.Type) Then
                        If tableProps.ShowField Then
                            If categorySupported Then
                                tableProps.Categorize = True
                            End If
                        End If
                    Else
                        tableProps.Categorize = False
                        tableProps.CategorizeEnabled = False
                    End If

                    If isFilterable(col.Type) Then
                        If tableProps.ShowField Then
                            If filterChecked Then
                                tableProps.Filter = True
                            ElseIf filterInfo IsNot Nothing Then
                                filterInfo.Add(col, tableProps)
                            End If
                        End If
                    Else
                        tableProps.Filter = False
                        tableProps.FilterEnabled = False
                    End If

                    ' Grid panels hide ShowLabel and ShowNull. Edit-one or show-one panels whose
                    ' XSL template name contains SearchRecord or SelectRecord (ordinal,
                    ' case-sensitive) are treated the same way and keep their list options
                    ' visible. Because that branch is tested first, only the remaining
                    ' single-record panels hide the list options.
                    If (panelType.Equals("Edit Multiple Records") OrElse panelType.Equals("Show Multiple Records") OrElse panelType.Equals("Show Gallery")) Then
                        'For BulkEdit page, Show multiple records page, Gallery grid
                        tableProps.ShowLabelVisible = False
                        tableProps.ShowNullVisible = False
                    ElseIf (panelType.Equals("Edit One Record") OrElse panelType.Equals("Show One Record")) AndAlso (pnlCtrl.XSLTemplateName.IndexOf("SearchRecord", StringComparison.InvariantCulture) >= 0 OrElse pnlCtrl.XSLTemplateName.IndexOf("SelectRecord", StringComparison.InvariantCulture) >= 0) Then
                        'Select Record Page, Search Record Page should allow FieldLabel
                        tableProps.ShowLabelVisible = False
                        tableProps.ShowNullVisible = False
                    ElseIf (panelType.Equals("Add One Record") OrElse panelType.Equals("Edit One Record") OrElse panelType.Equals("Show One Record")) Then
                        'For Add Record, Edit Record page, Show single record page
                        tableProps.ShowNullVisible = False
                        tableProps.SearchableVisible = False
                        tableProps.FilterVisible = False
                        tableProps.CategorizeVisible = False
                        tableProps.SortableVisible = False
                        tableProps.JustificationVisible = False
                        tableProps.PageTotalVisible = False
                        tableProps.GrandTotalVisible = False
                    End If

                    Select Case col.Type
                        Case "Password"
                            tableProps.Sortable = False
                            tableProps.Searchable = False
                            tableProps.Categorize = False
                            tableProps.Filter = False

                    End Select

                    tablePropsList.Add(tableProps)
                Next col

                ' Collected filter entries are flagged after the loop, before companion fields are
                ' hidden.
                If filterInfo IsNot Nothing Then
                    For Each tableProps As TableProperties In filterInfo.ColumnProps
                        tableProps.Filter = True
                    Next
                End If

                'For File column, we should not display a file companion field. / 
                'This file companion field contains information about the file that is getting uploaded. 
                'It is not something that is stored in the table / 
                'but it is stored with the image field (in case of IIS7 virtual path provider use).
                HideFileCompanionField(tablePropsList, tableDef, schemaMgr)

                ' At this point, entries for file companion columns have ShowField False, but
                ' their label and edit settings remain as the loop set them.
                Return tablePropsList

            End If

        End Function


        ''' <summary>
        ''' Hides, in place, the entry for each file companion column. For each entry whose column
        ''' is Binary, or is an Image column that ConfigurationOptions accepts as a File column, it
        ''' asks PageDefinitionPopulator for the companion column name. It then sets ShowField False
        ''' on the entry of that companion column. A list that is Nothing or empty, or a missing
        ''' table definition, returns at once.
        ''' </summary>
        Private Shared Sub HideFileCompanionField(ByRef tablePropsList As TablePropertiesList, ByVal tableDef As XmlTableDefinition, ByVal schemaMgr As SchemaManager)

            If tablePropsList Is Nothing Then
                Return
            End If

            If tablePropsList.Count <= 0 Then
                Return
            End If

            If tableDef Is Nothing Then
                Return
            End If

            ' Any exception ends the pass quietly. Entries hidden before the exception stay
            ' hidden, and the caller keeps the list either way.
            Try
                'For File column, we should not display a file companion field. / 
                'This file companion field contains information about the file that is getting uploaded. 
                'It is not something that is stored in the table / 
                'but it is stored with the image field (in case of IIS7 virtual path provider use).
                Dim NeedToHideFileCompanion As Boolean = False
                Dim companionColumnList As New ArrayList()
                Dim fileColumnList As New ArrayList()
                Dim companion As String = ""

                ' The first pass gathers companion names. Each lookup receives the companion and
                ' file lists found so far, and both lists grow only when a non-blank companion
                ' comes back.
                For Each tableProp As TableProperties In tablePropsList
                    ' Entries are matched back to columns by FieldName through GetColumnByAnyName.
                    ' An entry with no matching column is skipped.
                    Dim column As ColumnDefinition = tableDef.GetColumnByAnyName(tableProp.FieldName)
                    companion = ""

                    If column IsNot Nothing Then
                        ' Image columns count only when the configuration marks them as File
                        ' columns. Binary columns, matched ignoring case, count in every case.
                        If column.Type = "Image" Then
                            If ConfigurationOptions.Instance.IsValidFileColElement(column.UniqueName, "File") Then
                                NeedToHideFileCompanion = True
                                companion = GalvaVik.DesignerUI.PageDefinitionPopulator.GetFileCompanionField(tableDef.GetColumns(), column.UniqueName, companionColumnList, fileColumnList, schemaMgr)
                                If companion.Trim() <> "" Then
                                    companionColumnList.Add(companion)
                                    fileColumnList.Add(column.UniqueName)
                                End If
                            End If
                        ElseIf column.Type.Equals("Binary", StringComparison.InvariantCultureIgnoreCase) Then
                            NeedToHideFileCompanion = True
                            companion = GalvaVik.DesignerUI.PageDefinitionPopulator.GetFileCompanionField(tableDef.GetColumns(), column.UniqueName, companionColumnList, fileColumnList, schemaMgr)
                            If companion.Trim() <> "" Then
                                companionColumnList.Add(companion)
                                fileColumnList.Add(column.UniqueName)
                            End If
                        End If
                    End If
                Next

                ' Each companion name hides at most one entry, the first whose column UniqueName
                ' matches ignoring case. Exit For leaves only the inner loop, so the next
                ' companion name is still processed.
                If NeedToHideFileCompanion = True Then
                    For Each fieldNextToFile As String In companionColumnList
                        If fieldNextToFile IsNot Nothing Then
                            If fieldNextToFile.Trim() <> "" Then
                                For Each tableProp As TableProperties In tablePropsList
                                    Dim column As ColumnDefinition = tableDef.GetColumnByAnyName(tableProp.FieldName)
                                    If column IsNot Nothing AndAlso column.UniqueName.Equals(fieldNextToFile, StringComparison.InvariantCultureIgnoreCase) Then
                                        tableProp.ShowField = False
                                        Exit For
                                    End If
                                Next
                            End If
                        End If
                    Next
                End If

            Catch ex As Exception

            End Try

        End Sub

        ''' <summary>
        ''' A column is editable only on add, edit-one and edit-multiple panels, and only if it is
        ''' shown at all and not an identity column, whose value the database generates. Every other
        ''' panel type, including "View And Edit Multiple Records", gets False.
        ''' </summary>
        Friend Shared Function IsEditable(ByVal col As ColumnDefinition, ByVal panelType As String) As Boolean
            ' Panel type names are compared with ordinal, case-sensitive Equals, so any other
            ' spelling or casing counts as a non-editing panel.
            If (panelType.Equals("Add One Record") OrElse panelType.Equals("Edit One Record") OrElse panelType.Equals("Edit Multiple Records")) Then
                If DisplayInUi(col) AndAlso Not col.Identity Then
                    Return True
                End If
            End If
            Return False
        End Function

        ''' <summary>
        ''' Decides whether a column is shown by default. The checks run in order and the first one
        ''' that returns wins: an identity column without database computation is shown; any
        ''' remaining identity or computed column is hidden; a primary key of type Unique Identifier
        ''' with a non-blank default or database default is hidden; an Image column is shown; then
        ''' some database and logical types without an explicit foreign key or primary key are
        ''' hidden; everything else is shown.
        ''' </summary>
        Friend Shared Function DisplayInUi(ByVal col As ColumnDefinition) As Boolean
            If col.Identity AndAlso Not col.ComputedInDataBase Then
                Return True
            ElseIf col.Identity OrElse col.ComputedInDataBase Then
                Return False
            ElseIf col.PrimaryKey AndAlso (col.ComputedInDataBase OrElse col.Type = "Unique Identifier") Then
                If col.DefaultValue IsNot Nothing AndAlso col.DefaultValue.Trim().Length > 0 _
                OrElse (col.DBDefaultValue IsNot Nothing AndAlso col.DBDefaultValue.Trim().Length > 0) Then
                    Return False
                End If
            End If

            If col.Type = "Image" Then
                Return True
            End If

            ' The declared database type is mapped to an OleDbType using the server type of the
            ' column's own table connection.
            Dim oleDbType As System.Data.OleDb.OleDbType = BaseClasses.Data.DataTypes.DbTypeToOleDbType(col.DatabaseType, col.TableDef.Connection.TypeOfServer)

            Select Case oleDbType
                Case System.Data.OleDb.OleDbType.Variant, System.Data.OleDb.OleDbType.PropVariant, System.Data.OleDb.OleDbType.DBTimeStamp, System.Data.OleDb.OleDbType.Guid
                    ' Variant, PropVariant and DBTimeStamp columns are hidden unless they have an
                    ' explicit foreign key or are the primary key. The last test excludes Guid, so
                    ' a Guid column passes this block. Example: a DBTimeStamp column that is
                    ' neither kind of key returns False.
                    If col.GetForeignKeys(False, ForeignKey.ForeignKeyType.Explicit).Count = 0 AndAlso Not col.PrimaryKey AndAlso oleDbType <> System.Data.OleDb.OleDbType.Guid Then
                        Return False
                    End If
            End Select

            ' foreign keys may not have a relationship defined
            Select Case col.Type
                Case "ID", "Unique Identifier", "User ID", "Workflow ID"
                    ' Logical ID, User ID and Workflow ID columns are hidden unless they carry an
                    ' explicit foreign key or are the primary key; the last test excludes Unique
                    ' Identifier. Example: a non-key column of type ID with no explicit foreign
                    ' key returns False, while the same column with one returns True.
                    If col.GetForeignKeys(False, ForeignKey.ForeignKeyType.Explicit).Count = 0 AndAlso Not col.PrimaryKey AndAlso col.Type <> "Unique Identifier" Then
                        Return False
                    End If
            End Select

            Return True
        End Function


    End Class

End Namespace
