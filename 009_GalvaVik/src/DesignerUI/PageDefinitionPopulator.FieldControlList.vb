' Fills a panel control's FieldValues and FieldLabels arrays from the columns of TableDef, using
' the prototype panel's first field value and first field label as templates. GetFieldControlList
' first settles the layout settings from app-info page options and the prototype: fields layout,
' table fields layout, field order and a budget of sortable labels. It then picks the columns
' through GetDefaultFieldValueColumns and GetColumnToInclude. Each picked column yields at most
' one value and one or two labels, gathered in local ArrayLists; the gallery-with-overlaid-text
' style then folds all values into one formula-driven value. The lists are sorted, merged and
' pruned before being written back to the panel, and FiltersGoInPopup helps set the sort-label
' budget.
Imports GalvaVik.Designer
Imports GalvaVik.Designer.SchemaManagement

Namespace DesignerUI
Partial Friend Class PageDefinitionPopulator

    ''' <summary>
    ''' Builds the value and label controls for panelCtrl and assigns them to it, overwriting
    ''' panelCtrl.FieldValues and FieldLabels and possibly changing FieldsLayout, TableFieldsLayout
    ''' and HasColumnHeaders; panelPrototype is only read.
    ''' </summary>
    Private Shared Sub GetFieldControlList(ByVal panelCtrl As PanelControl, _
                                           ByVal panelPrototype As PanelControl, _
                                           ByVal AppInfoOptionGroup As String, _
                                           ByVal AppInfoPageOptionGroup As String, _
                                           ByVal schemaMgr As SchemaManager, _
                                           Optional ByVal deviceSize As Cdf.Constants.DeviceSizeEnum = Cdf.Constants.DeviceSizeEnum.Large, _
                                           Optional ByVal fldDir As FieldDirection = FieldDirection.Down)
        ' sortableLabels is how many labels may still receive a sort icon or a colspan; each
        ' qualifying label uses up one. Outside the modern family it starts unlimited at
        ' Integer.MaxValue.
        Dim isModern As Boolean = SharedUtils.IsModernFamily()
        Dim sortableLabels As Integer = Integer.MaxValue
        If isModern Then
            Try
                sortableLabels = 10
                ' The budget is read from the "ModernMaxSorts" option. For example "5" gives 5 and
                ' "-2" is clamped to 0. Text that Integer.Parse rejects falls back to 10 through
                ' the Catch block.
                Dim maxsort As String = AppInfoSettings.Current.GetOptionString("ModernMaxSorts", "NewPageOptions/PageCommonOptions", "", Cdf.Constants.DeviceSizeEnum.Large)
                sortableLabels = Integer.Parse(maxsort)
                If (sortableLabels < 0) Then
                    sortableLabels = 0
                End If
            Catch ex As Exception
                ' if we fail, just use the old value.
                sortableLabels = 10
            End Try
        End If
        Dim labelCount As Integer = 0
        Dim countOfFields As Integer = 0
        Dim tmpFldLabels As New ArrayList()
        Dim fldRightLabels As New ArrayList()
        Dim tmpFldVals As New ArrayList()
        Dim fldLbl As FieldLabelControl = New FieldLabelControl()
        Dim fldVal As FieldValueControl = New FieldValueControl()
        Dim fieldsAreSyncs As New ArrayList()
        Dim fldRightFldVal As New ArrayList()
        Dim isRecHeading As Boolean
        Dim columnsWithoutDataTypes As ArrayList
        Dim includeSortIcon As Boolean
        ' isRecHeading decides from the style name whether labels sit in a repeater heading. It
        ' later gates gallery sort labels, hides labels over image values, and selects the
        ' two-label path for non-Large sizes.
        isRecHeading = DoFieldLabelsGoInRepeater(panelPrototype.StyleName.ToString)

        ' Both sides are upper-cased, so any casing of "Show Gallery" in PanelType counts as a
        ' gallery.
        Dim showGallery As Boolean = BaseClasses.Utils.StringUtils.InvariantUCase(panelPrototype.PanelType).Equals(BaseClasses.Utils.StringUtils.InvariantUCase("Show Gallery"))

        ' This first column list, with every column of TableDef, is only used to count columns for
        ' the automatic layout choice; it is replaced once the columns are filtered.
        Dim tableColumns() As ColumnDefinition = TableDef.GetColumns
        ' The stored option must be the name of a FieldsLayoutType member, because Enum.Parse
        ' throws on any other text.
        If Not IsNothing(AppInfoSettings.Current().GetPageOptionValue("FieldsLayout", AppInfoOptionGroup, Cdf.Constants.DeviceSizeEnum.Large)) Then
            panelCtrl.FieldsLayout = DirectCast([Enum].Parse(GetType(FieldsLayoutType), CStr(AppInfoSettings.Current.GetPageOptionValue("FieldsLayout", AppInfoOptionGroup, Cdf.Constants.DeviceSizeEnum.Large))), FieldsLayoutType)
        End If
        ' Automatic takes the prototype's layout but falls back to one column on narrow tables.
        ' For example, 7 columns keep TwoColumns (7 >= 6) but turn ThreeColumns into OneColumn (7
        ' < 9).
        If (panelCtrl.FieldsLayout.Equals(FieldsLayoutType.Automatic)) Then
            panelCtrl.FieldsLayout = panelPrototype.FieldsLayout
            If (panelCtrl.FieldsLayout.Equals(FieldsLayoutType.TwoColumns) AndAlso tableColumns.Length < 6) Then
                panelCtrl.FieldsLayout = FieldsLayoutType.OneColumn
            ElseIf (panelCtrl.FieldsLayout.Equals(FieldsLayoutType.ThreeColumns) AndAlso tableColumns.Length < 9) Then
                panelCtrl.FieldsLayout = FieldsLayoutType.OneColumn
            End If
        End If

        ' Maps the resolved layout to 1, 2 or 3; any other layout keeps 1.
        Dim colSpanCount As Integer = 1
        If panelCtrl.FieldsLayout = FieldsLayoutType.OneColumn Then
            colSpanCount = 1
        ElseIf panelCtrl.FieldsLayout = FieldsLayoutType.TwoColumns Then
            colSpanCount = 2
        ElseIf panelCtrl.FieldsLayout = FieldsLayoutType.ThreeColumns Then
            colSpanCount = 3
        End If
        ' These flags are passed to GetDefaultFieldValueColumns. Three of them are only set for
        ' Large prototypes, chosen by panel type, while the gallery flag ignores device size.
        ' isParentRecInTableMultiRowDupFi also drives label promotion and the routing of labels to
        ' the right-hand list.
        Dim isParentRecInTableMultiRowDupFi As Boolean = False
        Dim isParentTableMultiRowDupFi As Boolean = False
        Dim isChildRecInTableMultiRowDupFi As Boolean = False
        Dim isParentTableVertical1DupFi As Boolean = False
        If panelPrototype.DeviceSizeEnum = Cdf.Constants.DeviceSizeEnum.Large Then
            If panelPrototype.PanelType = "Show Multiple Records" Then
                isParentRecInTableMultiRowDupFi = True
            End If

            If panelPrototype.PanelType = "Add One Record" Then
                isParentTableMultiRowDupFi = True
            End If

            If panelPrototype.PanelType = "Edit One Record" Then
                isChildRecInTableMultiRowDupFi = True
            End If
        End If
        If panelPrototype.PanelStyle = "Gallery" AndAlso panelPrototype.PanelType = "Show Gallery" Then
            isParentTableVertical1DupFi = True
        End If

        ''''' checking if you are generating the Table Fields in Vertical or Horizontal layout
        Dim tableFieldsLayout As TableFieldsLayoutType = TableFieldsLayoutType.Automatic
        ' The TableFieldsLayout option is only read for table panels; every other panel keeps
        ' Automatic.
        If (PanelTemplateManager.IsTablePanel(panelCtrl.PanelType) AndAlso Not IsNothing(AppInfoSettings.Current.GetPageOptionValue("TableFieldsLayout", AppInfoOptionGroup, Cdf.Constants.DeviceSizeEnum.Large))) Then
            tableFieldsLayout = DirectCast([Enum].Parse(GetType(TableFieldsLayoutType), CStr(AppInfoSettings.Current.GetPageOptionValue("TableFieldsLayout", AppInfoOptionGroup, Cdf.Constants.DeviceSizeEnum.Large))), TableFieldsLayoutType)
        End If

        panelCtrl.TableFieldsLayout = tableFieldsLayout

        ' Styles without order sort get a budget of 0, so no label receives a sort icon or
        ' colspan. In the modern family, inline filters cap the budget at 3; in all other cases
        ' the value from the top of the method stays.
        If Not AppWizardUtils.ShouldGenerateOrderSort(panelCtrl.StyleName.ToString) Then
            sortableLabels = 0
        ElseIf Not FiltersGoInPopup(panelCtrl, deviceSize) AndAlso SharedUtils.IsModernFamily() Then
            sortableLabels = 3
        End If

        ' Only a table panel other than "Edit Multiple Records" may include columns without data
        ' types. The RecInTable_RISepC_Child style also allows them, whatever its panel type.
        Dim includeOnlyColumnsWithDataTypes As Boolean = Not (PanelTemplateManager.IsTablePanel(panelCtrl.PanelType) AndAlso panelCtrl.PanelType <> "Edit Multiple Records")
        includeOnlyColumnsWithDataTypes = includeOnlyColumnsWithDataTypes AndAlso panelCtrl.StyleName <> StyleNameEnum.RecInTable_RISepC_Child

        ' If the "GeneratePanelTableFieldsLayout" property is set, we need to change it temporarily in the panelCtrl because 
        ' for now in the panel properties, we don't have the option to choose the table fields layouot for every style.
        ' Once we have the right style chosen in the left project pane, the table fields layout will be chosen and set for the corresponding panel.
        If (panelPrototype.TableFieldsLayout <> TableFieldsLayoutType.Automatic) Then
            ' A non-Automatic layout on the prototype overrides the page option assigned just
            ' above.
            panelCtrl.TableFieldsLayout = panelPrototype.TableFieldsLayout
        End If
        Dim isEditable As Boolean = PanelTemplateManager.IsPanelEditable(panelCtrl.PanelType)
        ' The returned list is the working set of columns for the rest of the method. Despite its
        ' name, it holds ColumnDefinition items that may or may not have data types, depending on
        ' includeOnlyColumnsWithDataTypes.
        columnsWithoutDataTypes = GetDefaultFieldValueColumns(TableDef, panelCtrl, AppInfoOptionGroup, isParentRecInTableMultiRowDupFi, isParentTableMultiRowDupFi, isChildRecInTableMultiRowDupFi, isParentTableVertical1DupFi, includeOnlyColumnsWithDataTypes, isEditable, schemaMgr, fldDir)
        If (panelCtrl.PanelType = "View And Edit Multiple Records" _
            AndAlso panelCtrl.HasSearch) Then
            ' Only for "View And Edit Multiple Records" panels with search, the column list is
            ' handed to MatchFieldsWithSearchFields before any controls are built from it.
            PageDefinitionPopulator.MatchFieldsWithSearchFields(columnsWithoutDataTypes, panelCtrl, schemaMgr)
        End If

        Dim panelFieldOrder As FieldOrder = FieldOrder.BestFit
        ' Field order defaults to BestFit unless the PanelFieldOrder option names another
        ' FieldOrder member.
        If Not IsNothing(AppInfoSettings.Current.GetPageOptionValue("PanelFieldOrder", AppInfoOptionGroup, Cdf.Constants.DeviceSizeEnum.Large)) Then
            panelFieldOrder = DirectCast([Enum].Parse(GetType(FieldOrder), CStr(AppInfoSettings.Current.GetPageOptionValue("PanelFieldOrder", AppInfoOptionGroup, Cdf.Constants.DeviceSizeEnum.Large))), FieldOrder)
        End If

        If isParentTableVertical1DupFi Then
            If ContainsImageOrCurrencyField(columnsWithoutDataTypes) Then
            End If
        Else
            If Not isParentRecInTableMultiRowDupFi Then
                If (isModern AndAlso (panelFieldOrder.Equals(FieldOrder.BestFit))) Then
                End If
            End If
        End If
        ' Getting the number of columns we have to consider 
        tableColumns = DirectCast(columnsWithoutDataTypes.ToArray(GetType(ColumnDefinition)), ColumnDefinition())
        Dim isTablePrototype As Boolean = PanelTemplateManager.IsTablePanel(panelPrototype.PanelType)

        ' Three ways to emit labels: sort labels for a gallery with sortable columns and repeater
        ' headings, column-header labels for non-gallery table prototypes with headers, and
        ' per-field labels for non-table prototypes without the "No Labels" style. If none
        ' applies, the label step is skipped for every column.
        Dim shouldIncludeSortLabels As Boolean = showGallery AndAlso panelCtrl.HasSortableColumn AndAlso isRecHeading
        Dim shouldIncludeLabels As Boolean = isTablePrototype AndAlso (Not showGallery) AndAlso panelCtrl.HasColumnHeaders
        Dim shouldIncludeFieldLabel As Boolean = (Not isTablePrototype) AndAlso (panelCtrl.PanelStyle <> "No Labels")

        ' Add one field label and field value for each column
        Dim includeSearchAndSort As Boolean
        Dim includeColspan As Boolean
        labelCount = 0
        countOfFields = 0
        Dim firstImageLabelFieldValueNotAssigned As Boolean = False
        ' A prototype with ID 1 is capped at the parent column limit and any other ID at the child
        ' limit; GetColumnToInclude applies the cap to the column list.
        Dim maxColumns As Integer = DesignerSettings.Current.MaxColsOnParentPanel
        If Not panelPrototype.ID = 1 Then
            maxColumns = DesignerSettings.Current.MaxColsOnChildPanel
        End If

        Dim includedColumns = GetColumnToInclude(tableColumns, maxColumns)

        Dim columnToInclude As ColumnDefinition
        For Each columnToInclude In includedColumns
            Dim tmpFldVal As FieldValueControl = New FieldValueControl()
            Dim includeInUI As Boolean
            Dim includeLabel As Boolean
            Dim tmpFldLabel2 As FieldLabelControl
            Dim tmpFldLabel As FieldLabelControl

            ' countOfFields also counts columns that are later skipped, and it is passed to
            ' InitialiseFldVal together with the total column count.
            countOfFields = countOfFields + 1
            ' When panel 1 sits on a page whose prototype also has panel 4, columns with explicit
            ' in-use foreign keys get neither a value nor a label here.
            If (panelCtrl.ID = 1 AndAlso Not IsNothing(PageDefPrototype) AndAlso PageDefPrototype.HasPanelID(4)) Then
                ' if there is a child (recPopup) on the screen - don't include that field on the add screen
                If columnToInclude.GetInUsedFKs(schemaMgr, False, GalvaVik.Designer.SchemaManagement.ForeignKey.ForeignKeyType.Explicit).Count > 0 Then
                    Continue For
                End If
            End If

            ' The value step runs only when the prototype has field values, and the first one
            ' serves as the template for every column.
            If Not (panelPrototype.FieldValues Is Nothing) AndAlso (panelPrototype.FieldValues.Length > 0) Then
                fldVal = panelPrototype.FieldValues(0)
                If (AppWizardUtils.ShouldExcludeFromUI(columnToInclude)) Then
                    ' An excluded column skips only the value step. The label step then meets the
                    ' same ShouldExcludeFromUI check and moves on to the next column.
                    GoTo SkipFieldValue
                End If
                tmpFldVal.Name = GetUniqueName(BaseClasses.Data.BaseColumn.GetVbName(columnToInclude.UniqueName))
                tmpFldVal.InitialiseFldVal(columnToInclude, panelCtrl, fldVal, fieldsAreSyncs, fldRightFldVal, AppInfoOptionGroup, _
                                           AppInfoPageOptionGroup, schemaMgr, True, deviceSize, countOfFields, columnsWithoutDataTypes.Count)

                ' For multi-record parents on Large, the first non-image value is turned from
                ' Literal into Label, and so are up to two more Literal values whose column name
                ' contains "name", "Name" or "NAME". The first value that can't be promoted sets
                ' firstImageLabelFieldValueNotAssigned and ends promotion. For example, Id,
                ' FirstName and Email (all Literal) give Id and FirstName as Label and stop at
                ' Email.
                If (panelPrototype.DeviceSizeEnum = Cdf.Constants.DeviceSizeEnum.Large) Then
                    If isParentRecInTableMultiRowDupFi AndAlso (labelCount <= 2) AndAlso Not tmpFldVal.HasImage AndAlso Not firstImageLabelFieldValueNotAssigned Then
                        If labelCount > 0 AndAlso labelCount <= 2 Then
                            If columnToInclude.UniqueName.IndexOf("name") >= 0 OrElse columnToInclude.UniqueName.IndexOf("Name") >= 0 OrElse columnToInclude.UniqueName.IndexOf("NAME") >= 0 Then
                                If tmpFldVal.FieldValueStyle = "Literal" Then
                                    tmpFldVal.FieldValueStyle = "Label"
                                    labelCount += 1
                                Else
                                    firstImageLabelFieldValueNotAssigned = True
                                End If
                            Else
                                firstImageLabelFieldValueNotAssigned = True
                            End If
                        Else
                            If tmpFldVal.FieldValueStyle = "Literal" Then
                                tmpFldVal.FieldValueStyle = "Label"
                                labelCount += 1
                            Else
                                firstImageLabelFieldValueNotAssigned = True
                            End If
                        End If
                    End If

                End If
                ' QuickAdd button names derive from the value name, so they stay unique as long as
                ' the value name is.
                If (tmpFldVal.HasQuickAddButton) Then
                    ' Giving a unique name to the QuickAdd Button
                    tmpFldVal.QuickAddButton.Name = GetUniqueName(tmpFldVal.Name + "AddRecordLink")
                End If
                If tmpFldVal.HasImage Then
                    tmpFldVal.ImageField = GetUniqueName(BaseClasses.Data.BaseColumn.GetVbName(columnToInclude.UniqueName + "Image"))
                End If
                'First make sure we exclude the foreign keys on the relating field. Then we don't wan't to show fields of type Auto_Increment and Created Modified etc.
                includeInUI = (Not String.Equals(columnToInclude.UniqueName, ForeignKey)) AndAlso (AppWizardUtils.DisplayInUi(columnToInclude))
                If (includeInUI) Then
                    ' If the parent panel has child panels (recPopup), assign Panel
                    ' fieldValueStyle to the lookup fields that are in the
                    ' primary table. 
                    If panelCtrl.ID = 1 AndAlso Not IsNothing(PageDefPrototype) AndAlso PageDefPrototype.HasPanelID(4) AndAlso columnToInclude.GetInUsedFKs(schemaMgr, False, GalvaVik.Designer.SchemaManagement.ForeignKey.ForeignKeyType.Explicit).Count > 0 Then
                        ' it has a fk - it is a lookup. Since there is a child - assign panel.
                        tmpFldVal.FieldValueStyle = "Panel"
                    End If
                    ' Only collected values reach the panel, the overlaid-text gallery and
                    ' RemoveFileCompanionFields.
                    tmpFldVals.Add(tmpFldVal)
                End If
            End If
SkipFieldValue:
            ' The label step runs only when the prototype has field labels, and the first one is
            ' the template.
            If Not (panelPrototype.FieldLabels Is Nothing) AndAlso (panelPrototype.FieldLabels.Length > 0) Then
                If Not shouldIncludeSortLabels Then
                    If Not shouldIncludeLabels AndAlso Not shouldIncludeFieldLabel Then
                        Continue For
                    End If
                End If
                fldLbl = panelPrototype.FieldLabels(0)

                ' Panel 4 is treated as the child panel; its foreign-key columns get no label.
                If panelCtrl.ID = 4 Then ' child
                    If columnToInclude.GetInUsedFKs(schemaMgr, False, GalvaVik.Designer.SchemaManagement.ForeignKey.ForeignKeyType.Explicit).Count > 0 Then ' ignoring the foreign key if it is in a table panel on a popup
                        Continue For
                    End If
                End If

                If Not (AppWizardUtils.ShouldExcludeFromUI(columnToInclude)) Then
                    Dim labelType As String = "Label"
                    tmpFldLabel = New FieldLabelControl()
                    'First make sure we exclude the foreign keys on the relating field.
                    includeLabel = (Not String.Equals(columnToInclude.UniqueName, ForeignKey)) AndAlso (AppWizardUtils.DisplayInUi(columnToInclude))
                    If isRecHeading AndAlso PanelTemplateManager.IsTablePanel(panelPrototype.PanelType) Then
                        If tmpFldVal.FieldValueStyle = "Image" Then
                            includeLabel = False
                        End If
                    End If
                    ' In table prototypes on Large, the suffix of the label name changes from
                    ' "Label" to "" or "SortLabel", which keeps sort labels apart from plain ones
                    ' in GetUniqueName.
                    If panelCtrl.DeviceSizeEnum = Cdf.Constants.DeviceSizeEnum.Large AndAlso PanelTemplateManager.IsTablePanel(panelPrototype.PanelType) Then
                        If AppWizardUtils.ShouldGenerateOrderSort(panelPrototype.StyleName.ToString) Then
                            If isModern OrElse panelCtrl.DeviceSizeEnum = Cdf.Constants.DeviceSizeEnum.Large Then
                                labelType = ""
                            Else
                                labelType = "SortLabel"
                            End If
                        Else
                            labelType = "SortLabel"
                        End If
                    End If
                    tmpFldLabel.Name = GetUniqueName(BaseClasses.Data.BaseColumn.GetVbName(columnToInclude.UniqueName + labelType))
                    ' The ColumnSorting option, when present, overrides the prototype's
                    ' HasSortableColumn. For example, a budget of 3 across 5 sortable columns
                    ' gives the first 3 labels a sort icon or colspan and leaves the last 2 plain.
                    includeSearchAndSort = panelPrototype.HasSortableColumn
                    includeSortIcon = True
                    includeColspan = True
                    If sortableLabels <= 0 Then
                        includeSortIcon = False
                        includeColspan = False
                    Else
                        If Not IsNothing(AppInfoSettings.Current().GetPageOptionValue("ColumnSorting", AppInfoOptionGroup, Cdf.Constants.DeviceSizeEnum.Large)) Then
                            includeSearchAndSort = CBool(AppInfoSettings.Current().GetPageOptionValue("ColumnSorting", AppInfoOptionGroup, Cdf.Constants.DeviceSizeEnum.Large))
                        End If

                        If (includeSearchAndSort AndAlso AppWizardUtils.isSortable(columnToInclude.Type)) Then
                            ' don't have a sorticon if you already have an arrow next to the field label
                            If AppWizardUtils.ShouldGenerateOrderSort(panelPrototype.StyleName.ToString) Then
                                If isModern OrElse panelCtrl.DeviceSizeEnum = Cdf.Constants.DeviceSizeEnum.Large Then
                                    includeColspan = True
                                    includeSortIcon = False
                                    GoTo CheckColspan
                                End If
                            End If
                            includeSortIcon = True
                            includeColspan = False
CheckColspan:
                        Else
                            includeColspan = False
                            includeSortIcon = False
                        End If
                        ' Either feature uses up one unit of the budget; plain labels leave it
                        ' unchanged.
                        If (includeSortIcon Or includeColspan) Then
                            sortableLabels = sortableLabels - 1
                        End If
                    End If
                    ' In a gallery, a column without a sort icon or colspan, or without repeater
                    ' headings, gets no label and goes straight to the next column.
                    If showGallery Then
                        ' only displaying a label if it is needed for a colspan or an icon on the right hand side
                        If Not (includeSortIcon Or includeColspan) Then
                            GoTo ContinueWithNextLabelAndFieldValue
                        End If

                        If Not (isRecHeading) Then
                            GoTo ContinueWithNextLabelAndFieldValue
                        End If

                    End If
                    If (isTablePrototype) Then
                        ' Repeater-heading labels of table prototypes below Large are placed
                        ' inside the item template.
                        If isRecHeading AndAlso (panelPrototype.DeviceSizeEnum <> Cdf.Constants.DeviceSizeEnum.Large) Then
                            tmpFldLabel.InsideItemTemplate = True
                        End If
                    End If
                    Select Case panelPrototype.DeviceSizeEnum
                        Case Cdf.Constants.DeviceSizeEnum.Large
                            ' For Large table prototypes this replaces the includeLabel value
                            ' worked out above: a label is kept only if it carries a sort icon or
                            ' colspan and the panel has a filter.
                            If (PanelTemplateManager.IsTablePanel(panelPrototype.PanelType)) Then
                                ' only display filter info on the field if it doesn't go in a filter box.
                                includeLabel = (includeSortIcon Or includeColspan) AndAlso panelCtrl.HasFilter
                            End If
                    End Select
                    If includeLabel Then
                        ' Below Large with repeater headings, a plain label goes to the main list
                        ' (except in galleries). A second right-hand label then carries either the
                        ' sort icon, with a "SortLabel" name, or the colspan, with the bare column
                        ' name.
                        If (includeSortIcon Or includeColspan) AndAlso isRecHeading AndAlso deviceSize <> Cdf.Constants.DeviceSizeEnum.Large Then
                            If Not showGallery Then
                                tmpFldLabel.InitialiseFldLbl(columnToInclude, panelCtrl, fldLbl, False, False, True)
                                tmpFldLabels.Add(tmpFldLabel)
                            End If
                            'Here we need to foce create this heading so that we can hide it where needed
                            If panelPrototype.StyleName <> StyleNameEnum.TableTable_DSepRow_Child Then
                                tmpFldLabel2 = New FieldLabelControl()
                                If includeSortIcon Then
                                    tmpFldLabel2.Name = GetUniqueName(BaseClasses.Data.BaseColumn.GetVbName(columnToInclude.UniqueName + "SortLabel"))
                                    tmpFldLabel2.InitialiseFldLbl(columnToInclude, panelCtrl, fldLbl, True, False, True)
                                ElseIf includeColspan Then
                                    tmpFldLabel2.Name = GetUniqueName(BaseClasses.Data.BaseColumn.GetVbName(columnToInclude.UniqueName))
                                    tmpFldLabel2.InitialiseFldLbl(columnToInclude, panelCtrl, fldLbl, False, True, True)
                                End If
                                fldRightLabels.Add(tmpFldLabel2)
                            End If
                        Else
                            ' Every other case builds one label carrying both flags. Multi-record
                            ' parents route it to the right-hand list so that it is sorted there.
                            tmpFldLabel.InitialiseFldLbl(columnToInclude, panelCtrl, fldLbl, includeSortIcon, includeColspan, True)
                            If isParentRecInTableMultiRowDupFi Then
                                fldRightLabels.Add(tmpFldLabel)
                            Else
                                tmpFldLabels.Add(tmpFldLabel)
                            End If
                        End If
                    End If
                Else
                    Continue For
                End If
            End If
ContinueWithNextLabelAndFieldValue:
        Next columnToInclude

        ' Assing graphics labels to the image view 
        If panelCtrl.StyleName = StyleNameEnum.ShowGallerywithOverlaidText Then
            Dim imageLabels As String = ""
            Dim count As Integer = 1
            Dim galleryFieldVal As New FieldValueControl()
            galleryFieldVal.Name = GetUniqueName("ImagewithOverlaidText")
            galleryFieldVal.FieldValueStyle = "Literal"
            Dim tdl As TableDefinitionLoader = CacheUtils.GetTableDefinitionLoader("primary")
            Dim tblDef As BaseClasses.Data.TableDefinition = tdl.GetTableDefinition(TableDef.TableName)
            ' The argument list starts with the quoted code name of the first Image or Binary
            ' value only; Exit For stops after that match.
            For Each fldValCtrl As FieldValueControl In tmpFldVals
                If (fldValCtrl.FieldColumnType = "Image") OrElse (fldValCtrl.FieldColumnType = "Binary") Then
                    imageLabels = imageLabels & """" & NamingPolicy.GetColumnCodeName(tblDef, fldValCtrl.FieldName) & """"
                    Exit For
                End If
            Next
            ' The full value list is recorded on the panel before the list is folded into the
            ' single gallery value.
            panelCtrl.ListOfFieldsInCustomProperty = DirectCast(tmpFldVals.ToArray(GetType(FieldValueControl)), FieldValueControl())
            ' With an image and several values, the first non-image value supplies the text
            ' argument and count stops later ones. For example, Photo(Image), Title and Price give
            ' "PhotoCol", TitleCol, "" where PhotoCol and TitleCol are their code names. With a
            ' single value, the arguments are filled with empty strings or built from that value
            ' itself.
            For Each fldValCtrl As FieldValueControl In tmpFldVals
                Dim galleryColumnName As String = NamingPolicy.GetColumnCodeName(tblDef, fldValCtrl.FieldName)
                'Gallery X is image gallery Value where X is something coming from the user; Generate Value only for the first Gallery and not for the rest
                If (imageLabels = "") AndAlso (tmpFldVals.Count = 1) Then
                    imageLabels = imageLabels & """"""
                    galleryFieldVal.FieldName = fldValCtrl.FieldName
                    If fldValCtrl.FieldValueStyle = "LinkButton" Then
                        ' For LinkButton values the text becomes an HTML anchor. A RedirectURL
                        ' containing "Configure" is put into href as literal text, while any other
                        ' URL is wrapped in a runtime ModifyRedirectUrl call; the final argument
                        ' always uses ModifyRedirectUrl.
                        If fldValCtrl.RedirectURL.Contains("Configure") Then
                            imageLabels = imageLabels & ", ""<a class=\""button_link\"" href=\""" & fldValCtrl.RedirectURL & "\"">"" + " & galleryColumnName & " + ""</a>"", " & panelCtrl.Name & "Row.ModifyRedirectUrl(""" & fldValCtrl.RedirectURL & """, """", True)"
                        Else
                            imageLabels = imageLabels & ", ""<a class=\""button_link\"" href=\"""" + " & panelCtrl.Name & "Row.ModifyRedirectUrl(""" & fldValCtrl.RedirectURL & """, """", True) + ""\"">"" + " & galleryColumnName & " + ""</a>"", " & panelCtrl.Name & "Row.ModifyRedirectUrl(""" & fldValCtrl.RedirectURL & """, """", True)"
                        End If
                    Else
                        imageLabels = imageLabels & ", " & galleryColumnName & ", """""
                    End If

                ElseIf (imageLabels = "") AndAlso (tmpFldVals.Count = 2) Then
                    imageLabels = imageLabels & """"""
                ElseIf (imageLabels <> "") AndAlso (tmpFldVals.Count = 1) Then
                    imageLabels = imageLabels & ", """", """""
                Else
                    If (fldValCtrl.FieldColumnType <> "Image" AndAlso fldValCtrl.FieldColumnType <> "Binary") AndAlso (count = 1) Then
                        If imageLabels = "" Then
                            imageLabels = """"""
                        End If
                        galleryFieldVal.FieldName = fldValCtrl.FieldName
                        If fldValCtrl.FieldValueStyle = "LinkButton" Then
                            If fldValCtrl.RedirectURL.Contains("Configure") Then
                                imageLabels = imageLabels & ", ""<a class=\""button_link\"" href=\""" & fldValCtrl.RedirectURL & "\"">"" + " & galleryColumnName & " + ""</a>"", " & panelCtrl.Name & "Row.ModifyRedirectUrl(""" & fldValCtrl.RedirectURL & """, """", True)"
                            Else
                                imageLabels = imageLabels & ", ""<a class=\""button_link\"" href=\"""" + " & panelCtrl.Name & "Row.ModifyRedirectUrl(""" & fldValCtrl.RedirectURL & """, """", True) + ""\"">"" + " & galleryColumnName & " + ""</a>"", " & panelCtrl.Name & "Row.ModifyRedirectUrl(""" & fldValCtrl.RedirectURL & """, """", True)"
                            End If
                        Else
                            imageLabels = imageLabels & ", " & galleryColumnName & ", """""
                        End If
                        count = count + 1
                    End If
                End If
            Next
            ' assigning the appropriate attributes to the imageGallery FieldValue Control
            For Each fldValCtrl As FieldValueControl In tmpFldVals
                galleryFieldVal.InsideItemTemplate = fldValCtrl.InsideItemTemplate
                galleryFieldVal.ParentName = fldValCtrl.Name
                galleryFieldVal.TableName = fldValCtrl.TableName
                galleryFieldVal.DefaultAlignment = fldValCtrl.DefaultAlignment
                Exit For
            Next
            Dim customPropertiesList As New ArrayList()
            Dim applyInitializeFormula As New CustomPropertyType
            applyInitializeFormula.Name = "InternalUse:ApplyInitializeFormula"
            Dim initializeFormula As New CustomPropertyType
            initializeFormula.Name = "InternalUse:InitializeFormula"
            ' Without any arguments, a placeholder call is emitted and ApplyInitializeFormula is
            ' "false", so the formula is not applied until it is edited.
            If imageLabels <> "" Then
                'set the image with overlaid text
                initializeFormula.Value = panelCtrl.Name & "Row.GetImageWithOverlaidText(" & imageLabels & ")"
                applyInitializeFormula.Value = "true"
                customPropertiesList.Add(applyInitializeFormula)
            Else
                ' leave it as is, let the dev fill mandatory parameters
                initializeFormula.Value = panelCtrl.Name & "Row.GetImageWithOverlaidText(""imageFieldName"", fieldName, ""redirectURL"")"
                applyInitializeFormula.Value = "false"
                customPropertiesList.Add(applyInitializeFormula)
            End If
            customPropertiesList.Add(initializeFormula)

            Dim treatAsImageField As New CustomPropertyType
            treatAsImageField.Name = "InternalUse:TreatAs"
            treatAsImageField.Value = "FieldValue"
            customPropertiesList.Add(treatAsImageField)

            ' The custom properties end up in this order: ApplyInitializeFormula,
            ' InitializeFormula, TreatAs=FieldValue.
            galleryFieldVal.CustomProperties = DirectCast(customPropertiesList.ToArray(GetType(CustomPropertyType)), CustomPropertyType())
            ' From here the gallery value is the only value on the panel.
            tmpFldVals.Clear()
            tmpFldVals.Add(galleryFieldVal)
        End If

        ' Right-hand labels are sorted with mode 1 on Large and mode 2 on modern smaller sizes;
        ' classic smaller sizes keep their insertion order.
        If deviceSize = Cdf.Constants.DeviceSizeEnum.Large Then
            SortFieldLabelList(fldRightLabels, 1)
        ElseIf SharedUtils.IsModernFamily() Then
            SortFieldLabelList(fldRightLabels, 2)
        End If

        ' Only tmpFldLabels is written to the panel below, so the right-hand labels must be handed
        ' to AppendList before that.
        AppendList(tmpFldLabels, fldRightLabels)

        ' Image reordering applies only to prototypes below Large.
        If panelPrototype.DeviceSizeEnum <> Cdf.Constants.DeviceSizeEnum.Large Then
            ReorderModernImages(tmpFldVals, panelPrototype.PanelType, panelPrototype.StyleName.ToString)
        End If

        ' RemoveFileCompanionFields gets both lists, so it can prune labels along with the values
        ' they belong to; it is called only when there is at least one value.
        If (tmpFldVals.Count <> 0) Then
            RemoveFileCompanionFields(tmpFldVals, tmpFldLabels)
        End If

        ' Galleries keep their labels even without column headers; other panels keep them only
        ' when HasColumnHeaders is set.
        If (showGallery) AndAlso tmpFldLabels.Count <> 0 Then
            panelCtrl.FieldLabels = DirectCast(tmpFldLabels.ToArray(GetType(FieldLabelControl)), FieldLabelControl())
        ElseIf (tmpFldLabels.Count <> 0) AndAlso panelCtrl.HasColumnHeaders Then
            panelCtrl.FieldLabels = DirectCast(tmpFldLabels.ToArray(GetType(FieldLabelControl)), FieldLabelControl())
        Else
            ' this line needs to be here otherwise column headers will not be assigned.
            panelCtrl.HasColumnHeaders = False
            ' Casting an empty ArrayList gives a zero-length array rather than Nothing, so later
            ' code can read Length safely.
            panelCtrl.FieldLabels = DirectCast(New ArrayList().ToArray(GetType(FieldLabelControl)), FieldLabelControl())
        End If

        ' Values follow the same rule, so FieldValues is never Nothing after this method runs.
        If (tmpFldVals.Count <> 0) Then
            panelCtrl.FieldValues = DirectCast(tmpFldVals.ToArray(GetType(FieldValueControl)), FieldValueControl())
        Else
            panelCtrl.FieldValues = DirectCast(New ArrayList().ToArray(GetType(FieldValueControl)), FieldValueControl())
        End If
    End Sub


    ''' <summary>
    ''' The page generator's rule: filters go in a popup only in the modern family, off mobile,
    ''' and not for the search and select styles below.
    ''' </summary>
    Private Shared Function FiltersGoInPopup(ByVal panelCtrl As PanelControl, ByVal deviceSize As Cdf.Constants.DeviceSizeEnum) As Boolean
        ' Returns False before the style check for the classic family and for Small devices; in
        ' GetFieldControlList, a False result in the modern family caps the sort-label budget at
        ' 3.
        If Not SharedUtils.IsModernFamily() OrElse deviceSize = Cdf.Constants.DeviceSizeEnum.Small Then
            Return False
        End If
        ' Any style other than the five listed returns True, so new styles put their filters in a
        ' popup unless they are added to the first case.
        Select Case panelCtrl.StyleName
            Case StyleNameEnum.SearchShowRec_DTB_Parent, StyleNameEnum.SearchEditRec_EDTB_Parent, _
                 StyleNameEnum.SelectShowRec_DTB_Parent, StyleNameEnum.SelectEditRec_EDTB_Parent, StyleNameEnum.SearchShowTable
                Return False
            Case Else
                Return True
        End Select
    End Function
End Class
End Namespace
