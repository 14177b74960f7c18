' Holds the settings of one designer panel as an XML-serializable object and fills them from
' page-builder record information. The main Initialise first reads the linked table definition. It
' then derives the panel path and style from the record's panel path and fetches a prototype panel
' for that style. After that it builds buttons, fields, filters, totals, the header, the parent
' link, the query definition and search controls in a fixed order, taking unique control names
' from the page definition. Parent, child and driver relationships are all kept in the Querys
' array, and its first entry supplies the driver control name and foreign key name. Clone copies
' the panel by writing it to XML and reading it back, so only serialized members carry over.
Imports System.IO
Imports System.Xml
Imports System.Xml.Serialization
Imports System.ComponentModel
Imports GalvaVik.Designer.SchemaManagement
Imports GalvaVik.Designer.Cdf
Imports GalvaVik.Designer.Cdf.Constants
Imports GalvaVik.Designer.Extensibility.Associate.Controls
Imports GalvaVik.DesignerUI
Imports BaseClasses.Utils

Namespace Designer
    ''' <summary>
    ''' Serializable allows runtime serialization of the class, and DesignerCategory("code") makes
    ''' Visual Studio open the file as code instead of in a visual designer.
    ''' </summary>
    <Serializable(), DesignerCategory("code"), System.CodeDom.Compiler.GeneratedCode("xsd", "2.0.50727.42")>
    Public Class PanelControl

#Region " Attributes "
        ''' <summary>
        ''' Role number read by GetOption: 1 picks the Parent option path, 2 Child and 4
        ''' Grandparent, and any other value gives an empty path. Both the constructor and the main
        ''' Initialise set it to 1.
        ''' </summary>
        Private idField As Integer
        Private nameField As String
        Private aboveTableFilterButtonNameField As String
        ''' <summary>
        ''' Starts empty and is updated through PageDefinitionPopulator.SetFilterButtonConsumers,
        ''' which InitialiseFilters calls for each above-table filter whose style ends up as
        ''' TextBox.
        ''' </summary>
        Private abvTblFilterButtonConsumersField As String
        ''' <summary>
        ''' Stays Nothing until InitialiseButtons matches at least one prototype button. When
        ''' nothing matches, that method clears both button flags but leaves this array as it was.
        ''' </summary>
        Private buttonsField() As ButtonControl
        Private buttonGroupNameField As String
        Private causesSaveField As Boolean
        Private columnSpanField As Integer
        Private dataGridGroupField As String
        Private dataSourceField As String
        Private dataSourceArgField As String
        Private defaultSortOrderField As String
        Private deviceSizeField As String
        ''' <summary>
        ''' Wrapped in an element whose children are named EditedRegion. The constructor gives no
        ''' value, so it serializes only after something assigns it.
        ''' </summary>
        Private editedPanelRegionsField() As EditedRegionsType
        Private fieldLabelsField() As FieldLabelControl
        Private fieldsLayoutField As FieldsLayoutType
        Private tableFieldsLayoutField As TableFieldsLayoutType
        ''' <summary>
        ''' Companion flag used by XmlSerializer's Specified pattern. TableFieldsLayout is written
        ''' only while this is True, and the serializer sets it to True when it reads that element
        ''' back.
        ''' </summary>
        Private tableFieldsLayoutFieldSpecified As Boolean
        Private fieldsInBestFitField As Boolean
        ''' <summary>
        ''' Filled by InitialiseFields. The grand and page total builders walk this array, so they
        ''' must run after it is populated.
        ''' </summary>
        Private fieldValuesField() As FieldValueControl
        Private filtersField() As FilterControl
        Private grandTotalGroupField As String
        Private grandTotalLabelField As String
        Private grandTotalsField() As GrandTotalControl
        Private hasButtonPaginationBarField As Boolean
        Private hasColumnHeadersField As Boolean
        Private hasFilterField As Boolean
        Private hasGrandTotalsField As Boolean
        Private hasPageTotalsField As Boolean
        Private hasPaginationField As Boolean
        Private hasPanelButtonsField As Boolean
        Private hasPanelHeaderField As Boolean
        Private hasQueryDefinitionField As Boolean
        Private hasRowButtonsField As Boolean
        Private hasRowSelectionCheckboxField As Boolean
        Private hasSearchField As Boolean
        Private hasSortableColumnField As Boolean
        Private headerRowNameField As String
        Private hideDataUntilSearchedField As Boolean
        Private insideControlField As String
        Private insideItemTemplateField As Boolean
        Private isLayoutProformaField As Boolean
        Private isPlaceHolderField As Boolean
        ''' <summary>
        ''' Unsigned, so a negative page size cannot be stored. The default is 10, and the main
        ''' Initialise replaces it with the record's PageSize.
        ''' </summary>
        Private pageSizeField As UInteger
        ''' <summary>
        ''' Default of 3. In the non-modern Show Gallery branch of the column-based InitialiseFields
        ''' it is the number of blank labels created.
        ''' </summary>
        Private numberOfColumnsField As UInteger
        Private pageTotalsField() As PageTotalControl
        Private pageTotalGroupField As String
        Private pageTotalLabelField As String
        Private paginationField As String
        Private paginationLayoutField As String
        Private panelCollapseGroupField As String
        Private panelCollapseGroupMobileField As String
        Private panelDataSourceTypeField As String
        Private panelHeaderField As PanelHeader
        Private panelHeaderGroupField As String
        Private panelExtenderField As String
        Private panelExtenderMobileField As String
        Private collapsibleRegionField As String
        Private collapsibleRegionMobileField As String
        Private iconField As String
        Private iconMobileField As String
        Private titleRegionField As String
        Private panelPathField As String
        Private panelStyleField As String
        Private panelTypeField As String
        ''' <summary>
        ''' Relationship rows. Entry 0 supplies the driver control name (RightQueryContent.Prefix)
        ''' and the foreign key name. SetParent and SetChild replace the whole array, and SetQuery
        ''' appends to it.
        ''' </summary>
        Private querysField() As QueryType
        Private queryDefinitionField As QueryDefinitionType
        Private recordRowNameField As String
        Private searchControlsField() As PageSearchControl
        Private sortByLabelNameField As String
        Private orderSortNameField As String
        Private searchGroupNameField As String
        Private secondarySortOrderField As String
        Private sortOrder3Field As String
        Private sortOrder4Field As String
        Private sortOrder5Field As String
        Private selectRowCheckBoxNameField As String
        Private tableNameField As String
        Private tabContainerNameField As String
        Private tabPanelNameField As String
        Private toggleAllNameField As String
        Private toolTipField As String
        Private xSLTemplateNameField As String
        Private placeHolderNameField As String
        ''' <summary>
        ''' Defaults to None. The main Initialise replaces it with the value PanelTemplateManager
        ''' computes from the style prototype.
        ''' </summary>
        Private childDefaultLocationField As PanelsLocationType
        Private initialRowDisplayStyleField As InitialRowDisplayStyleType
        Private rowDisplayActionField As RowDisplayActionType
        Private parentField As ParentControl
        Private tabContainersListField() As TabContainer
        Private tabPanelsListField() As TabPanel
        ''' <summary>
        ''' Used as the driver name by GetDriverControlName and HasDriver when Querys is Nothing or
        ''' empty.
        ''' </summary>
        Private manyToManyParentField As String
        Private joinsField() As JoinsListType
        ''' <summary>
        ''' Fields listed here count as already present in the column-based InitialiseFields, so no
        ''' new field value is built from the prototype for them.
        ''' </summary>
        Private listOfFieldsInCustomPropertyField() As FieldValueControl
        Private customPropertiesField() As CustomPropertyType
        Private rowButtonOrientationField As OrientationEnum
        ''' <summary>
        ''' Set from the record's panel path by SetPanelStyleFromRecordinfo, and used to pick the
        ''' prototype panel. It is serialized as an XML attribute, not an element.
        ''' </summary>
        Private styleNameField As StyleNameEnum

        ''' <summary>
        ''' Where a property carries a DefaultValue attribute, the value set here matches it, so
        ''' XmlSerializer leaves those members out of a freshly built panel. Arrays, the header, the
        ''' query definition, the parent and the layout stay Nothing until an Initialise step or a
        ''' caller fills them.
        ''' </summary>
        Public Sub New()
            ' Setting defaults in the constructor.
            Me.idField = 1
            Me.nameField = ""
            Me.aboveTableFilterButtonNameField = ""
            Me.abvTblFilterButtonConsumersField = ""
            Me.buttonGroupNameField = ""
            Me.causesSaveField = False
            Me.columnSpanField = 0
            Me.dataGridGroupField = ""
            Me.dataSourceField = ""
            Me.dataSourceArgField = ""
            Me.defaultSortOrderField = ""
            ' DeviceSizeEnum reads this string: "Small" in any letter case means small, and every
            ' other value means large.
            Me.deviceSizeField = "Large"
            Me.fieldsInBestFitField = False
            Me.grandTotalGroupField = ""
            Me.grandTotalLabelField = ""
            Me.hasButtonPaginationBarField = False
            Me.hasColumnHeadersField = False
            Me.hasFilterField = False
            Me.hasGrandTotalsField = False
            Me.hasPageTotalsField = False
            Me.hasPaginationField = False
            Me.hasPanelButtonsField = False
            Me.hasPanelHeaderField = False
            Me.hasQueryDefinitionField = False
            Me.hasRowButtonsField = False
            Me.hasRowSelectionCheckboxField = False
            Me.hasSearchField = False
            Me.hasSortableColumnField = False
            Me.headerRowNameField = ""
            Me.hideDataUntilSearchedField = False
            Me.insideControlField = ""
            Me.insideItemTemplateField = False
            Me.isLayoutProformaField = False
            Me.isPlaceHolderField = False
            Me.pageSizeField = 10UI
            Me.numberOfColumnsField = 3UI
            Me.pageTotalGroupField = ""
            Me.pageTotalLabelField = ""
            ' Relative path to the shared pagination layout. The main Initialise writes the same
            ' path again.
            Me.paginationLayoutField = "..\Shared\Pagination.html"
            Me.panelCollapseGroupField = ""
            Me.panelCollapseGroupMobileField = ""
            Me.panelDataSourceTypeField = ""
            Me.panelHeaderGroupField = ""
            Me.panelExtenderField = ""
            Me.panelExtenderMobileField = ""
            Me.collapsibleRegionField = ""
            Me.collapsibleRegionMobileField = ""
            Me.iconField = ""
            Me.iconMobileField = ""
            Me.titleRegionField = ""
            Me.panelPathField = ""
            Me.panelStyleField = ""
            Me.panelTypeField = ""
            Me.recordRowNameField = ""
            Me.sortByLabelNameField = ""
            Me.orderSortNameField = ""
            Me.searchGroupNameField = ""
            Me.secondarySortOrderField = ""
            Me.sortOrder3Field = ""
            Me.sortOrder4Field = ""
            Me.sortOrder5Field = ""
            Me.selectRowCheckBoxNameField = ""
            Me.tableNameField = ""
            ' The {TABLE_NAME} text is kept as written here. The main Initialise replaces both tab
            ' names with unique names built by pgDef.GetUniqueName from the prototype panel's
            ' values.
            Me.tabContainerNameField = "{TABLE_NAME}TabContainer"
            Me.tabPanelNameField = "{TABLE_NAME}TabPanel"
            Me.toggleAllNameField = ""
            Me.toolTipField = ""
            Me.xSLTemplateNameField = ""
            Me.placeHolderNameField = ""
            ' These enum defaults are the starting row behaviour. The main Initialise copies the
            ' child location and both row display settings from the style prototype.
            Me.childDefaultLocationField = PanelsLocationType.None
            Me.initialRowDisplayStyleField = InitialRowDisplayStyleType.FirstRowExpanded
            Me.rowDisplayActionField = RowDisplayActionType.ExpandSelectedRowAndCollapseOtherRows
            Me.manyToManyParentField = ""
            Me.rowButtonOrientationField = OrientationEnum.Horizontal
            Me.styleNameField = StyleNameEnum.None
        End Sub

        ''' <summary>
        ''' Read by GetOption to choose the Parent, Child or Grandparent option path.
        ''' </summary>
        Public Property ID() As Integer
            Get
                Return Me.idField
            End Get
            Set(ByVal value As Integer)
                Me.idField = value
            End Set
        End Property

        Public Property Name() As String
            Get
                Return Me.nameField
            End Get
            Set(ByVal value As String)
                Me.nameField = value
            End Set
        End Property

        Public Property AboveTableFilterButtonName() As String
            Get
                Return Me.aboveTableFilterButtonNameField
            End Get
            Set(ByVal value As String)
                Me.aboveTableFilterButtonNameField = value
            End Set
        End Property

        Public Property AbvTblFilterButtonConsumers() As String
            Get
                Return Me.abvTblFilterButtonConsumersField
            End Get
            Set(ByVal value As String)
                Me.abvTblFilterButtonConsumersField = value
            End Set
        End Property

        ''' <summary>
        ''' Serialized as a Buttons element with one Button child per entry. With IsNullable False,
        ''' Nothing entries are written without xsi:nil markers.
        ''' </summary>
        <XmlArrayItem("Button", IsNullable:=False)>
        Public Property Buttons() As ButtonControl()
            Get
                Return Me.buttonsField
            End Get
            Set(ByVal value As ButtonControl())
                Me.buttonsField = value
            End Set
        End Property

        Public Property ButtonGroupName() As String
            Get
                Return Me.buttonGroupNameField
            End Get
            Set(ByVal value As String)
                Me.buttonGroupNameField = value
            End Set
        End Property

        Public Property CausesSave() As Boolean
            Get
                Return Me.causesSaveField
            End Get
            Set(ByVal value As Boolean)
                Me.causesSaveField = value
            End Set
        End Property

        Public Property ColumnSpan() As Integer
            Get
                Return Me.columnSpanField
            End Get
            Set(ByVal value As Integer)
                Me.columnSpanField = value
            End Set
        End Property

        Public Property DataGridGroup() As String
            Get
                Return Me.dataGridGroupField
            End Get
            Set(ByVal value As String)
                Me.dataGridGroupField = value
            End Set
        End Property

        Public Property DataSource() As String
            Get
                Return Me.dataSourceField
            End Get
            Set(ByVal value As String)
                Me.dataSourceField = value
            End Set
        End Property

        Public Property DataSourceArg() As String
            Get
                Return Me.dataSourceArgField
            End Get
            Set(ByVal value As String)
                Me.dataSourceArgField = value
            End Set
        End Property

        ''' <summary>
        ''' XmlSerializer leaves this element out while the value equals "", which is also the
        ''' constructor default.
        ''' </summary>
        <DefaultValue("")>
        Public Property DefaultSortOrder() As String
            Get
                Return Me.defaultSortOrderField
            End Get
            Set(ByVal value As String)
                Me.defaultSortOrderField = value
            End Set
        End Property

        ''' <summary>
        ''' Left out of the XML while it is "Large". The main Initialise copies the page
        ''' definition's device size at its very end.
        ''' </summary>
        <DefaultValue("Large")>
        Public Property DeviceSize() As String
            Get
                Return Me.deviceSizeField
            End Get
            Set(ByVal value As String)
                Me.deviceSizeField = value
            End Set
        End Property

        <XmlArrayItem("EditedRegion", IsNullable:=False)>
        Public Property EditedPanelRegions() As EditedRegionsType()
            Get
                Return Me.editedPanelRegionsField
            End Get
            Set(ByVal value As EditedRegionsType())
                Me.editedPanelRegionsField = value
            End Set
        End Property

        ''' <summary>
        ''' Assigned by both Initialise overloads and by the column-based InitialiseFields. In table
        ''' panels an empty array here goes together with HasColumnHeaders False.
        ''' </summary>
        <XmlArrayItem("FieldLabel", IsNullable:=False)>
        Public Property FieldLabels() As FieldLabelControl()
            Get
                Return Me.fieldLabelsField
            End Get
            Set(ByVal value As FieldLabelControl())
                Me.fieldLabelsField = value
            End Set
        End Property

        Public Property FieldsLayout() As FieldsLayoutType
            Get
                Return Me.fieldsLayoutField
            End Get
            Set(ByVal value As FieldsLayoutType)
                Me.fieldsLayoutField = value
            End Set
        End Property

        ''' <summary>
        ''' Written only while TableFieldsLayoutSpecified is True. Otherwise it is left out even
        ''' when it holds a non-default value.
        ''' </summary>
        Public Property TableFieldsLayout() As TableFieldsLayoutType
            Get
                Return Me.tableFieldsLayoutField
            End Get
            Set(ByVal value As TableFieldsLayoutType)
                Me.tableFieldsLayoutField = value
            End Set
        End Property

        ''' <summary>
        ''' XmlIgnore keeps the flag itself out of the XML, and it only controls whether
        ''' TableFieldsLayout is emitted.
        ''' </summary>
        <XmlIgnore()>
        Public Property TableFieldsLayoutSpecified() As Boolean
            Get
                Return Me.tableFieldsLayoutFieldSpecified
            End Get
            Set(ByVal value As Boolean)
                Me.tableFieldsLayoutFieldSpecified = value
            End Set
        End Property

        <DefaultValue(False)>
        Public Property FieldsInBestFit() As Boolean
            Get
                Return Me.fieldsInBestFitField
            End Get
            Set(ByVal value As Boolean)
                Me.fieldsInBestFitField = value
            End Set
        End Property

        ''' <summary>
        ''' Each entry's TableName and FieldName are the keys that InitialiseGrandTotals and
        ''' InitialisePageTotals use to look up totals in the record.
        ''' </summary>
        <XmlArrayItem("FieldValue", IsNullable:=False)>
        Public Property FieldValues() As FieldValueControl()
            Get
                Return Me.fieldValuesField
            End Get
            Set(ByVal value As FieldValueControl())
                Me.fieldValuesField = value
            End Set
        End Property

        ''' <summary>
        ''' Filled by InitialiseFilters, which leaves this array as it was when no filter survives.
        ''' GetAboveTableFilterCount and GetAboveColumnFilterCount read it only while HasFilter is
        ''' True.
        ''' </summary>
        <XmlArrayItem("Filter", IsNullable:=False)>
        Public Property Filters() As FilterControl()
            Get
                Return Me.filtersField
            End Get
            Set(ByVal value As FilterControl())
                Me.filtersField = value
            End Set
        End Property

        Public Property GrandTotalGroup() As String
            Get
                Return Me.grandTotalGroupField
            End Get
            Set(ByVal value As String)
                Me.grandTotalGroupField = value
            End Set
        End Property

        Public Property GrandTotalLabel() As String
            Get
                Return Me.grandTotalLabelField
            End Get
            Set(ByVal value As String)
                Me.grandTotalLabelField = value
            End Set
        End Property

        ''' <summary>
        ''' Either one entry per field value in field order, including "&amp;nbsp;" shells, or left
        ''' unchanged when the record defines no grand totals.
        ''' </summary>
        <XmlArrayItem("GrandTotal", IsNullable:=False)>
        Public Property GrandTotals() As GrandTotalControl()
            Get
                Return Me.grandTotalsField
            End Get
            Set(ByVal value As GrandTotalControl())
                Me.grandTotalsField = value
            End Set
        End Property

        ''' <summary>
        ''' Computed in the main Initialise from the prototype's value combined with HasPagination
        ''' and HasPanelButtons.
        ''' </summary>
        Public Property HasButtonPaginationBar() As Boolean
            Get
                Return Me.hasButtonPaginationBarField
            End Get
            Set(ByVal value As Boolean)
                Me.hasButtonPaginationBarField = value
            End Set
        End Property

        Public Property HasColumnHeaders() As Boolean
            Get
                Return Me.hasColumnHeadersField
            End Get
            Set(ByVal value As Boolean)
                Me.hasColumnHeadersField = value
            End Set
        End Property

        Public Property HasFilter() As Boolean
            Get
                Return Me.hasFilterField
            End Get
            Set(ByVal value As Boolean)
                Me.hasFilterField = value
            End Set
        End Property

        Public Property HasGrandTotals() As Boolean
            Get
                Return Me.hasGrandTotalsField
            End Get
            Set(ByVal value As Boolean)
                Me.hasGrandTotalsField = value
            End Set
        End Property

        Public Property HasPageTotals() As Boolean
            Get
                Return Me.hasPageTotalsField
            End Get
            Set(ByVal value As Boolean)
                Me.hasPageTotalsField = value
            End Set
        End Property

        Public Property HasPagination() As Boolean
            Get
                Return Me.hasPaginationField
            End Get
            Set(ByVal value As Boolean)
                Me.hasPaginationField = value
            End Set
        End Property

        ''' <summary>
        ''' Set by InitialiseButtons from the count of buttons that
        ''' PageDefinitionPopulator.IsPanelButton classifies as panel buttons.
        ''' </summary>
        Public Property HasPanelButtons() As Boolean
            Get
                Return Me.hasPanelButtonsField
            End Get
            Set(ByVal value As Boolean)
                Me.hasPanelButtonsField = value
            End Set
        End Property

        Public Property HasPanelHeader() As Boolean
            Get
                Return Me.hasPanelHeaderField
            End Get
            Set(ByVal value As Boolean)
                Me.hasPanelHeaderField = value
            End Set
        End Property

        ''' <summary>
        ''' InitialiseQueryDef only ever sets this to True, when the record supplies aliases or
        ''' where clauses. It never resets it to False.
        ''' </summary>
        Public Property HasQueryDefinition() As Boolean
            Get
                Return Me.hasQueryDefinitionField
            End Get
            Set(ByVal value As Boolean)
                Me.hasQueryDefinitionField = value
            End Set
        End Property

        ''' <summary>
        ''' Set by InitialiseButtons from the count of buttons that
        ''' PageDefinitionPopulator.IsRowButton classifies as row buttons.
        ''' </summary>
        Public Property HasRowButtons() As Boolean
            Get
                Return Me.hasRowButtonsField
            End Get
            Set(ByVal value As Boolean)
                Me.hasRowButtonsField = value
            End Set
        End Property

        Public Property HasRowSelectionCheckbox() As Boolean
            Get
                Return Me.hasRowSelectionCheckboxField
            End Get
            Set(ByVal value As Boolean)
                Me.hasRowSelectionCheckboxField = value
            End Set
        End Property

        Public Property HasSearch() As Boolean
            Get
                Return Me.hasSearchField
            End Get
            Set(ByVal value As Boolean)
                Me.hasSearchField = value
            End Set
        End Property

        ''' <summary>
        ''' Temporarily forced to False while labels for modern-family panels are initialised, then
        ''' restored, in the column-based InitialiseFields.
        ''' </summary>
        Public Property HasSortableColumn() As Boolean
            Get
                Return Me.hasSortableColumnField
            End Get
            Set(ByVal value As Boolean)
                Me.hasSortableColumnField = value
            End Set
        End Property

        Public Property HeaderRowName() As String
            Get
                Return Me.headerRowNameField
            End Get
            Set(ByVal value As String)
                Me.headerRowNameField = value
            End Set
        End Property

        Public Property HideDataUntilSearched() As Boolean
            Get
                Return Me.hideDataUntilSearchedField
            End Get
            Set(ByVal value As Boolean)
                Me.hideDataUntilSearchedField = value
            End Set
        End Property

        Public Property InsideControl() As String
            Get
                Return Me.insideControlField
            End Get
            Set(ByVal value As String)
                Me.insideControlField = value
            End Set
        End Property

        Public Property InsideItemTemplate() As Boolean
            Get
                Return Me.insideItemTemplateField
            End Get
            Set(ByVal value As Boolean)
                Me.insideItemTemplateField = value
            End Set
        End Property

        Public Property IsLayoutProforma() As Boolean
            Get
                Return Me.isLayoutProformaField
            End Get
            Set(ByVal value As Boolean)
                Me.isLayoutProformaField = value
            End Set
        End Property

        Public Property IsPlaceHolder() As Boolean
            Get
                Return Me.isPlaceHolderField
            End Get
            Set(ByVal value As Boolean)
                Me.isPlaceHolderField = value
            End Set
        End Property

        ''' <summary>
        ''' Copied from the record in the main Initialise. It is unsigned, so the record value must
        ''' be non-negative to convert.
        ''' </summary>
        Public Property PageSize() As UInteger
            Get
                Return Me.pageSizeField
            End Get
            Set(ByVal value As UInteger)
                Me.pageSizeField = value
            End Set
        End Property

        Public Property NumberOfColumns() As UInteger
            Get
                Return Me.numberOfColumnsField
            End Get
            Set(ByVal value As UInteger)
                Me.numberOfColumnsField = value
            End Set
        End Property

        <XmlArrayItem("PageTotal", IsNullable:=False)>
        Public Property PageTotals() As PageTotalControl()
            Get
                Return Me.pageTotalsField
            End Get
            Set(ByVal value As PageTotalControl())
                Me.pageTotalsField = value
            End Set
        End Property

        Public Property PageTotalGroup() As String
            Get
                Return Me.pageTotalGroupField
            End Get
            Set(ByVal value As String)
                Me.pageTotalGroupField = value
            End Set
        End Property

        Public Property PageTotalLabel() As String
            Get
                Return Me.pageTotalLabelField
            End Get
            Set(ByVal value As String)
                Me.pageTotalLabelField = value
            End Set
        End Property

        Public Property Pagination() As String
            Get
                Return Me.paginationField
            End Get
            Set(ByVal value As String)
                Me.paginationField = value
            End Set
        End Property

        Public Property PaginationLayout() As String
            Get
                Return Me.paginationLayoutField
            End Get
            Set(ByVal value As String)
                Me.paginationLayoutField = value
            End Set
        End Property

        Public Property PanelCollapseGroup() As String
            Get
                Return Me.panelCollapseGroupField
            End Get
            Set(ByVal value As String)
                Me.panelCollapseGroupField = value
            End Set
        End Property

        Public Property PanelCollapseGroupMobile() As String
            Get
                Return Me.panelCollapseGroupMobileField
            End Get
            Set(ByVal value As String)
                Me.panelCollapseGroupMobileField = value
            End Set
        End Property

        Public Property PanelDataSourceType() As String
            Get
                Return Me.panelDataSourceTypeField
            End Get
            Set(ByVal value As String)
                Me.panelDataSourceTypeField = value
            End Set
        End Property

        ''' <summary>
        ''' Replaced as a whole by PopulatePanelHeader. No field is merged from an earlier header.
        ''' </summary>
        Public Property PanelHeader() As PanelHeader
            Get
                Return Me.panelHeaderField
            End Get
            Set(ByVal value As PanelHeader)
                Me.panelHeaderField = value
            End Set
        End Property

        Public Property PanelHeaderGroup() As String
            Get
                Return Me.panelHeaderGroupField
            End Get
            Set(ByVal value As String)
                Me.panelHeaderGroupField = value
            End Set
        End Property

        Public Property PanelExtender() As String
            Get
                Return Me.panelExtenderField
            End Get
            Set(ByVal value As String)
                Me.panelExtenderField = value
            End Set
        End Property

        Public Property PanelExtenderMobile() As String
            Get
                Return Me.panelExtenderMobileField
            End Get
            Set(ByVal value As String)
                Me.panelExtenderMobileField = value
            End Set
        End Property

        Public Property CollapsibleRegion() As String
            Get
                Return Me.collapsibleRegionField
            End Get
            Set(ByVal value As String)
                Me.collapsibleRegionField = value
            End Set
        End Property

        Public Property CollapsibleRegionMobile() As String
            Get
                Return Me.collapsibleRegionMobileField
            End Get
            Set(ByVal value As String)
                Me.collapsibleRegionMobileField = value
            End Set
        End Property

        Public Property Icon() As String
            Get
                Return Me.iconField
            End Get
            Set(ByVal value As String)
                Me.iconField = value
            End Set
        End Property

        Public Property IconMobile() As String
            Get
                Return Me.iconMobileField
            End Get
            Set(ByVal value As String)
                Me.iconMobileField = value
            End Set
        End Property

        Public Property TitleRegion() As String
            Get
                Return Me.titleRegionField
            End Get
            Set(ByVal value As String)
                Me.titleRegionField = value
            End Set
        End Property

        Public Property PanelPath() As String
            Get
                Return Me.panelPathField
            End Get
            Set(ByVal value As String)
                Me.panelPathField = value
            End Set
        End Property

        Public Property PanelStyle() As String
            Get
                Return Me.panelStyleField
            End Get
            Set(ByVal value As String)
                Me.panelStyleField = value
            End Set
        End Property

        Public Property PanelType() As String
            Get
                Return Me.panelTypeField
            End Get
            Set(ByVal value As String)
                Me.panelTypeField = value
            End Set
        End Property

        ''' <summary>
        ''' Serialized as Query children. Keep it an empty array instead of Nothing before calling
        ''' SetQuery, because that method copies the current array into an ArrayList.
        ''' </summary>
        <XmlArrayItem("Query", IsNullable:=False)>
        Public Property Querys() As QueryType()
            Get
                Return Me.querysField
            End Get
            Set(ByVal value As QueryType())
                Me.querysField = value
            End Set
        End Property

        ''' <summary>
        ''' Replaced by a new instance in InitialiseQueryDef only when the record supplies table
        ''' aliases or where clauses.
        ''' </summary>
        Public Property QueryDefinition() As QueryDefinitionType
            Get
                Return Me.queryDefinitionField
            End Get
            Set(ByVal value As QueryDefinitionType)
                Me.queryDefinitionField = value
            End Set
        End Property

        Public Property RecordRowName() As String
            Get
                Return Me.recordRowNameField
            End Get
            Set(ByVal value As String)
                Me.recordRowNameField = value
            End Set
        End Property

        <XmlArrayItem("Search", IsNullable:=False)>
        Public Property SearchControls() As PageSearchControl()
            Get
                Return Me.searchControlsField
            End Get
            Set(ByVal value As PageSearchControl())
                Me.searchControlsField = value
            End Set
        End Property

        Public Property SortByLabelName() As String
            Get
                Return Me.sortByLabelNameField
            End Get
            Set(ByVal value As String)
                Me.sortByLabelNameField = value
            End Set
        End Property

        Public Property OrderSortName() As String
            Get
                Return Me.orderSortNameField
            End Get
            Set(ByVal value As String)
                Me.orderSortNameField = value
            End Set
        End Property

        Public Property SearchGroupName() As String
            Get
                Return Me.searchGroupNameField
            End Get
            Set(ByVal value As String)
                Me.searchGroupNameField = value
            End Set
        End Property

        ''' <summary>
        ''' This and SortOrder3 to SortOrder5 carry DefaultValue(""), so the serializer writes them
        ''' only when they are non-empty.
        ''' </summary>
        <DefaultValue("")>
        Public Property SecondarySortOrder() As String
            Get
                Return Me.secondarySortOrderField
            End Get
            Set(ByVal value As String)
                Me.secondarySortOrderField = value
            End Set
        End Property

        <DefaultValue("")>
        Public Property SortOrder3() As String
            Get
                Return Me.sortOrder3Field
            End Get
            Set(ByVal value As String)
                Me.sortOrder3Field = value
            End Set
        End Property

        <DefaultValue("")>
        Public Property SortOrder4() As String
            Get
                Return Me.sortOrder4Field
            End Get
            Set(ByVal value As String)
                Me.sortOrder4Field = value
            End Set
        End Property

        <DefaultValue("")>
        Public Property SortOrder5() As String
            Get
                Return Me.sortOrder5Field
            End Get
            Set(ByVal value As String)
                Me.sortOrder5Field = value
            End Set
        End Property

        Public Property SelectRowCheckBoxName() As String
            Get
                Return Me.selectRowCheckBoxNameField
            End Get
            Set(ByVal value As String)
                Me.selectRowCheckBoxNameField = value
            End Set
        End Property

        Public Property TableName() As String
            Get
                Return Me.tableNameField
            End Get
            Set(ByVal value As String)
                Me.tableNameField = value
            End Set
        End Property

        ''' <summary>
        ''' Built in the main Initialise as a unique name derived from the prototype's
        ''' TabContainerName, replacing the {TABLE_NAME} default.
        ''' </summary>
        Public Property TabContainerName() As String
            Get
                Return Me.tabContainerNameField
            End Get
            Set(ByVal value As String)
                Me.tabContainerNameField = value
            End Set
        End Property

        Public Property TabPanelName() As String
            Get
                Return Me.tabPanelNameField
            End Get
            Set(ByVal value As String)
                Me.tabPanelNameField = value
            End Set
        End Property

        Public Property ToggleAllName() As String
            Get
                Return Me.toggleAllNameField
            End Get
            Set(ByVal value As String)
                Me.toggleAllNameField = value
            End Set
        End Property

        Public Property ToolTip() As String
            Get
                Return Me.toolTipField
            End Get
            Set(ByVal value As String)
                Me.toolTipField = value
            End Set
        End Property

        Public Property XSLTemplateName() As String
            Get
                Return Me.xSLTemplateNameField
            End Get
            Set(ByVal value As String)
                Me.xSLTemplateNameField = value
            End Set
        End Property

        Public Property PlaceHolderName() As String
            Get
                Return Me.placeHolderNameField
            End Get
            Set(ByVal value As String)
                Me.placeHolderNameField = value
            End Set
        End Property

        Public Property ChildDefaultLocation() As PanelsLocationType
            Get
                Return Me.childDefaultLocationField
            End Get
            Set(ByVal value As PanelsLocationType)
                Me.childDefaultLocationField = value
            End Set
        End Property

        Public Property InitialRowDisplayStyle() As InitialRowDisplayStyleType
            Get
                Return Me.initialRowDisplayStyleField
            End Get
            Set(ByVal value As InitialRowDisplayStyleType)
                Me.initialRowDisplayStyleField = value
            End Set
        End Property

        Public Property RowDisplayAction() As RowDisplayActionType
            Get
                Return Me.rowDisplayActionField
            End Get
            Set(ByVal value As RowDisplayActionType)
                Me.rowDisplayActionField = value
            End Set
        End Property

        ''' <summary>
        ''' Separate from the Querys-based parent link. The relationship methods here neither read
        ''' nor write it.
        ''' </summary>
        Public Property Parent() As ParentControl
            Get
                Return Me.parentField
            End Get
            Set(ByVal value As ParentControl)
                Me.parentField = value
            End Set
        End Property

        ''' <summary>
        ''' The item name TabContainers is used for every child element inside the wrapper element.
        ''' </summary>
        <XmlArrayItem("TabContainers", IsNullable:=False)>
        Public Property TabContainersList() As TabContainer()
            Get
                Return Me.tabContainersListField
            End Get
            Set(ByVal value As TabContainer())
                Me.tabContainersListField = value
            End Set
        End Property

        <XmlArrayItem("TabPanels", IsNullable:=False)>
        Public Property TabPanelsList() As TabPanel()
            Get
                Return Me.tabPanelsListField
            End Get
            Set(ByVal value As TabPanel())
                Me.tabPanelsListField = value
            End Set
        End Property

        ''' <summary>
        ''' Consulted only when Querys is empty, and then it stands in as the driver.
        ''' </summary>
        <DefaultValue("")>
        Public Property ManyToManyParent() As String
            Get
                Return Me.manyToManyParentField
            End Get
            Set(ByVal value As String)
                Me.manyToManyParentField = value
            End Set
        End Property

        ''' <summary>
        ''' Set by SetJoins as one JoinsListType per foreign key. Each holds a single join built
        ''' from that key's first column.
        ''' </summary>
        <XmlArrayItem("JoinList", IsNullable:=False)>
        Public Property Joins() As JoinsListType()
            Get
                Return Me.joinsField
            End Get
            Set(ByVal value As JoinsListType())
                Me.joinsField = value
            End Set
        End Property

        ''' <summary>
        ''' Uses the same FieldValue item name as FieldValues but in its own wrapper element, so the
        ''' two lists stay apart in the XML.
        ''' </summary>
        <XmlArrayItem("FieldValue", IsNullable:=False)>
        Public Property ListOfFieldsInCustomProperty() As FieldValueControl()
            Get
                Return Me.listOfFieldsInCustomPropertyField
            End Get
            Set(ByVal value As FieldValueControl())
                Me.listOfFieldsInCustomPropertyField = value
            End Set
        End Property

        <XmlArrayItem("CustomProperty", IsNullable:=False)>
        Public Property CustomProperties() As CustomPropertyType()
            Get
                Return Me.customPropertiesField
            End Get
            Set(ByVal value As CustomPropertyType())
                Me.customPropertiesField = value
            End Set
        End Property

        ''' <summary>
        ''' Horizontal matches the constructor default, so the element is written only for other
        ''' orientations.
        ''' </summary>
        <DefaultValue(OrientationEnum.Horizontal)>
        Public Property RowButtonOrientation() As OrientationEnum
            Get
                Return Me.rowButtonOrientationField
            End Get
            Set(ByVal value As OrientationEnum)
                Me.rowButtonOrientationField = value
            End Set
        End Property

        ''' <summary>
        ''' Written as an XML attribute of the panel element, and left out while it equals None.
        ''' </summary>
        <DefaultValue(StyleNameEnum.None), XmlAttributeAttribute()>
        Public Property StyleName() As StyleNameEnum
            Get
                Return Me.styleNameField
            End Get
            Set(ByVal value As StyleNameEnum)
                Me.styleNameField = value
            End Set
        End Property
#End Region

#Region " Initialise "

        ' Populate the panelcontrol with information from the RecordInfo passed in
        Friend Sub Initialise(ByVal recInfo As DesignerUI.PageBuilder.RecordInfo, ByVal pgDef As PageDefinition, ByVal compDefinition As Cdf.ComponentDefinition)
            ' 1. if recInfo is Nothing return
            If recInfo Is Nothing OrElse recInfo.IsPlaceHolder Then
                ' A placeholder record leaves the panel exactly as it was, including ID,
                ' IsPlaceHolder and every array.
                Return
            End If

            ' An exception in any step is caught and discarded at the end of this method. The
            ' panel keeps whatever the steps before the failing one had set.
            Try

                ' A new SchemaManager is built for the current application on each call and is
                ' passed on to InitialiseParentControl.
                Dim schemaMgr As New SchemaManager(ApplicationFunctions.GetApplicationName())
                Dim ptxTableDef As XmlTableDefinition = Nothing
                If schemaMgr IsNot Nothing AndAlso recInfo IsNot Nothing Then
                    ' The record's TableAlias is resolved to the table definition that is
                    ' currently linked.
                    ptxTableDef = schemaMgr.GetCurrentlyLinkedTableDefinition(recInfo.TableAlias)
                End If
                ' TableName must be set before the helpers that follow. Buttons, filters, labels,
                ' values and total shells copy Me.TableName, and SetParent throws while it is
                ' empty.
                Me.TableName = ptxTableDef.TableName  'Set the table name first

                ' Sets PanelPath, XSLTemplateName and PanelStyle when the path's file name matches
                ' one of the known panel names.
                Me.GetPanelPathFromRecordinfo(Me, recInfo.PanelPath)
                ' StyleName has to be known before the next line, because the style prototype is
                ' looked up by it.
                Me.SetPanelStyleFromRecordinfo(Me, recInfo.PanelPath)

                ' Template panel for the chosen style. Its buttons, header, style, tab names and
                ' row display settings seed this panel.
                Dim panelPrototype As PanelControl = DesignerUI.PageBuilder.PageUtils.GetPanelProtoTypeForStyle(Me.StyleName)

                Me.AboveTableFilterButtonName = recInfo.AboveTableFilterButtonName
                ' A blank record value is replaced by a unique name built from "FilterButton".
                If recInfo.AboveTableFilterButtonName.Trim() = "" Then
                    Me.AboveTableFilterButtonName = pgDef.GetUniqueName("FilterButton", True)
                End If
                ' Each GetUniqueName call with True draws a fresh name from the page definition,
                ' so the order of these calls decides which suffix each control gets.
                Me.ButtonGroupName = pgDef.GetUniqueName("Buttons", True)

                ' Record buttons are matched against the prototype's buttons by action type. This
                ' also sets HasPanelButtons and HasRowButtons, which ColumnSpan and the pagination
                ' bar rule read afterwards.
                InitialiseButtons(panelPrototype.Buttons, recInfo, compDefinition, ptxTableDef)
                ' Worked out from the panel's current state, after buttons and before fields are
                ' added.
                Me.ColumnSpan = (PageDefinitionPopulator.GetColumnSpan(Me))

                Me.DataSource = recInfo.DataSource
                Me.DataSourceArg = recInfo.DataSourceArg
                Me.DefaultSortOrder = recInfo.DefaultSortOrder

                ' NOTE: Initialise the fields after the style has been set.
                ' so that it has the correct paginationtype
                InitialiseFields(recInfo, pgDef, compDefinition, DeviceSizeEnum)
                ' Runs after the fields are built. Filter label names are drawn from the same page
                ' definition, so the ordering also fixes which unique suffixes they receive.
                InitialiseFilters(recInfo, ptxTableDef, pgDef)

                ' QUERYS. We need to empty the list of querys here, because when
                ' it was the parent of an earlier panelcontrol (e.g. in the case
                ' of the header), we were leaving the parent querys in place.
                Me.Querys = CType(New ArrayList().ToArray(GetType(QueryType)), QueryType())

                ' The group name is drawn before the totals, and InitialiseGrandTotals can run now
                ' because FieldValues was just filled.
                Me.GrandTotalGroup = pgDef.GetUniqueName("GrandTotal", True)
                Me.InitialiseGrandTotals(recInfo)
                Me.GrandTotalLabel = pgDef.GetUniqueName("GrandTotalLabel", True)
                ' Set after InitialiseGrandTotals, so this True replaces whatever that method
                ' chose.
                Me.HasGrandTotals = True

                Me.HasPagination = recInfo.PaginationType

                Me.HasPanelHeader = True

                Me.HasRowSelectionCheckbox = recInfo.SelectRowCheckBox
                Me.HasSortableColumn = True

                Me.HeaderRowName = pgDef.GetUniqueName("HeaderRow", True)

                ' Role 1 makes GetOption read options from the Parent path.
                Me.ID = 1
                Me.InsideControl = recInfo.InsideControl
                Me.InsideItemTemplate = recInfo.InsideItemTemplate
                Me.IsPlaceHolder = False
                Me.Name = recInfo.Name
                ' The record's PageSize is converted to the unsigned property type here.
                Me.PageSize = recInfo.PageSize

                Me.PageTotalGroup = pgDef.GetUniqueName("PageTotal", True)
                ' Runs after InitialiseFields for the same reason as the grand totals: it walks
                ' FieldValues.
                InitialisePageTotals(recInfo)
                ' Only Nothing triggers a generated name. An empty string from the record is kept
                ' as it is.
                If recInfo.PageTotalControlName Is Nothing Then
                    Me.PageTotalLabel = pgDef.GetUniqueName("PageTotalLabel", True)
                Else
                    Me.PageTotalLabel = recInfo.PageTotalControlName
                End If
                ' Replaces the GrandTotalLabel set above. The generated fallback uses the
                ' "GrandTotalLabel" base.
                If recInfo.GrandTotalControlName Is Nothing Then
                    Me.GrandTotalLabel = pgDef.GetUniqueName("GrandTotalLabel", True)
                Else
                    Me.GrandTotalLabel = recInfo.GrandTotalControlName
                End If

                ' Keeps the PanelStyle that GetPanelPathFromRecordinfo set from the panel path;
                ' the prototype's style is used only when none was set.
                If Me.PanelStyle Is Nothing OrElse Me.PanelStyle.Trim() = "" Then
                    Me.PanelStyle = panelPrototype.PanelStyle
                End If
                Me.Pagination = recInfo.Pagination
                ' Always the shared pagination layout, whatever value the panel had before.
                Me.PaginationLayout = "..\Shared\Pagination.html"

                ' The header is stored on Me.PanelHeader inside the call. The function's return
                ' value is not used.
                PopulatePanelHeader(ptxTableDef, pgDef, panelPrototype.PanelHeader, recInfo)

                Me.PanelType = recInfo.PanelType
                ' Rebuilds Querys only when the record has a foreign key name and a named parent
                ' record. Otherwise the empty array set just before stays.
                InitialiseParentControl(schemaMgr, recInfo)
                InitialiseQueryDef(recInfo)
                ' Record row, search group and sort label names are each drawn as fresh unique
                ' names here.
                Me.RecordRowName = pgDef.GetUniqueName("RecordRow", True)
                ' SEARCH
                InitialiseSearch(recInfo, ptxTableDef, pgDef)
                ' Note that the search group's base name is "Filters", while the field collapse
                ' group uses "Fields".
                Me.SearchGroupName = pgDef.GetUniqueName("Filters", True)
                Me.SortByLabelName = pgDef.GetUniqueName("SortByLabel", True)

                ' Only the secondary sort order is copied from the record. SortOrder3 to
                ' SortOrder5 keep their earlier values.
                Me.SecondarySortOrder = recInfo.SecondarySortOrder
                Me.SelectRowCheckBoxName = recInfo.SelectionRowCheckBoxName
                Me.ToggleAllName = recInfo.SelectionAllRowCheckboxName

                ' And and Or on Booleans evaluate every operand. The bar is kept only when the
                ' prototype has one and the panel either paginates or has panel buttons. Example:
                ' prototype True, HasPagination False and HasPanelButtons True give True.
                Me.HasButtonPaginationBar = panelPrototype.HasButtonPaginationBar And (Me.HasPagination Or Me.HasPanelButtons)

                ' The prototype decides the default location of child panels and both row display
                ' settings.
                Me.ChildDefaultLocation = PanelTemplateManager.GetChildDefaultLocation(panelPrototype)
                Me.RowDisplayAction = panelPrototype.RowDisplayAction
                Me.InitialRowDisplayStyle = panelPrototype.InitialRowDisplayStyle

                '--------------------------------------------------
                '' GENERIC TAB SUPPORT
                '--------------------------------------------------
                Me.TabContainerName = pgDef.GetUniqueName(panelPrototype.TabContainerName, True)
                Me.TabPanelName = pgDef.GetUniqueName(panelPrototype.TabPanelName, True)

                ' Generate Collapse Group Name
                Me.DataGridGroup = pgDef.GetUniqueName("Fields", True)
                Me.PanelCollapseGroup = pgDef.GetUniqueName("Panel", True)
                Me.PanelCollapseGroupMobile = pgDef.GetUniqueName("PanelMobile", True)
                If Me.DeviceSizeEnum = DeviceSizeEnum.Small Then
                    Me.PanelHeaderGroup = pgDef.GetUniqueName("Header", True)
                Else
                    Me.PanelHeaderGroup = pgDef.GetUniqueName("Header", True)
                End If
                Me.PanelExtender = pgDef.GetUniqueName("PanelExtender", True)
                Me.PanelExtenderMobile = pgDef.GetUniqueName("PanelExtenderMobile", True)
                Me.CollapsibleRegion = pgDef.GetUniqueName("CollapsibleRegion", True)
                Me.CollapsibleRegionMobile = pgDef.GetUniqueName("CollapsibleRegionMobile", True)
                Me.TitleRegion = pgDef.GetUniqueName("TitleRegion", True)
                Me.Icon = pgDef.GetUniqueName("Icon", True)
                Me.IconMobile = pgDef.GetUniqueName("IconMobile", True)

                ' The page's device size is copied last, after every step that reads
                ' DeviceSizeEnum.
                Me.DeviceSize = pgDef.Self.DeviceSize

            Catch ex As Exception

            End Try

        End Sub

        ''' <summary>
        ''' Copies each given label through FieldLabelControl.Initialise into a new array of the
        ''' same length. Nothing input leaves FieldLabels as Nothing, and an empty input gives an
        ''' empty array.
        ''' </summary>
        Friend Sub Initialise(ByVal bctrl() As FieldLabelControl)
            ' FieldLabels
            Me.FieldLabels = Nothing
            If Not IsNothing(bctrl) Then
                ' The array is created at full length before the loop, so position intT in the
                ' input maps to position intT in the result.
                Me.FieldLabels = CType(Array.CreateInstance(GetType(FieldLabelControl), bctrl.Length), FieldLabelControl())
                If bctrl.Length > 0 Then
                    For intT As Integer = 0 To bctrl.Length - 1
                        Dim fldValue As New FieldLabelControl
                        fldValue.Initialise(bctrl(intT))
                        Me.FieldLabels(intT) = fldValue
                    Next
                End If
            End If
        End Sub

        ''' <summary>
        ''' Derived each time from the DeviceSize string with an invariant upper-case compare, so
        ''' "small", "Small" and "SMALL" all give Small. Every other value gives Large.
        ''' </summary>
        Public ReadOnly Property DeviceSizeEnum() As Cdf.Constants.DeviceSizeEnum
            Get
                If StringUtils.InvariantUCase(Me.DeviceSize) = StringUtils.InvariantUCase("Small") Then
                    Return Cdf.Constants.DeviceSizeEnum.Small
                Else
                    Return Cdf.Constants.DeviceSizeEnum.Large
                End If
            End Get
        End Property

#End Region

        ''' <summary>
        ''' Backing store for LayoutDef, set only through the property.
        ''' </summary>
        Private _layoutDef As LayoutDefinition

        ''' <summary>
        ''' With IsNullable True, a Nothing layout is still written as a LayoutDef element marked
        ''' xsi:nil instead of being left out.
        ''' </summary>
        <XmlElementAttribute("LayoutDef", IsNullable:=True)>
        Public Property LayoutDef() As LayoutDefinition
            Get
                Return Me._layoutDef
            End Get
            Set(ByVal value As LayoutDefinition)
                _layoutDef = value
            End Set
        End Property

#Region " Populate Panelheader "

        ' populate the panel header
        Private Function PopulatePanelHeader(ByVal tableDef As XmlTableDefinition, ByVal pageDef As PageDefinition, _
            ByVal pnlHeaderProtoType As GalvaVik.Designer.PanelHeader, ByVal recInfo As DesignerUI.PageBuilder.RecordInfo) As PanelHeader

            ' 1. Get the panelheader respective to the prototype

            Dim pnlheader As New PanelHeader
            ' Without a prototype header, the display text and the expand/collapse icon flag keep
            ' the defaults of a new PanelHeader.
            If pnlHeaderProtoType IsNot Nothing Then
                ' The prototype's display text is the base for a unique name, not copied
                ' literally.
                pnlheader.PanelHeaderDisplayText = pageDef.GetUniqueName(pnlHeaderProtoType.PanelHeaderDisplayText, True)
                pnlheader.HasExpandCollapseIcon = pnlHeaderProtoType.HasExpandCollapseIcon
            End If
            ' The title comes straight from the record, while the two total-item names are fresh
            ' unique names.
            pnlheader.PanelTitle = recInfo.TitleName
            pnlheader.TotalItems = pageDef.GetUniqueName("TotalItems", True)
            pnlheader.TotalItemsText = pageDef.GetUniqueName("TotalItemsText", True)
            ' The temporary empty header is replaced at once. Only pnlheader remains on the panel.
            Me.PanelHeader = New PanelHeader
            Me.PanelHeader = pnlheader

            ' Callers read the result from Me.PanelHeader, not from this return value.
            Return Nothing

        End Function
#End Region

#Region " Initialise Buttons "
        '--------------------------------------------------------------------------------
        ' Initialises the Buttons that will go into this Panel From the PanelPrototype
        ' and the Recordinfo with which this Panel is being created
        '--------------------------------------------------------------------------------
        Private Sub InitialiseButtons(ByVal buttonsProtoType As System.Array, ByVal recInfo As DesignerUI.PageBuilder.RecordInfo, ByVal compDefinition As GalvaVik.Designer.Cdf.ComponentDefinition, ByVal tableDef As XmlTableDefinition)

            ' Collects the built buttons in prototype-then-record order, while two counters record
            ' how many are panel buttons and how many are row buttons.
            Dim buttonsArray As ArrayList = New ArrayList
            Dim panelButtonCount As Integer = 0
            Dim rowButtonCount As Integer = 0

            ' Without prototype buttons, Buttons and both button flags keep their previous values.
            If buttonsProtoType Is Nothing Then
                Return
            End If
            Try
                ' The outer loop runs over prototype buttons and the inner loop over record
                ' buttons. A record button is used once for each prototype entry with the same
                ' action type, so two such prototype entries would add it twice.
                For Each buttonCtrl As ButtonControl In buttonsProtoType
                    For iInd As Integer = 0 To recInfo.GetButtonsArray.Count - 1

                        ' Record buttons are read by index, and the action types are compared as
                        ' text through ToString on both sides.
                        Dim btnInfo As DesignerUI.PageBuilder.ButtonInfo = recInfo.GetButton(iInd)
                        ' If button is not shown(in the dotnetproperties file) then do not add it to the button array
                        ' otherwise it will appear in all the html pages.
                        If Not (buttonCtrl.ButtonActionType.ToString().Equals(btnInfo.ButtonActionType.ToString())) _
                                OrElse Not btnInfo.WasOriginallyShown Then Continue For
                        ' At this point The buttoninfo that we have is the one
                        ' that we have to add to the array but we need to check 
                        ' that it is a button that we should show as some dotnetproperties
                        ' entries will be cleared.
                        '--------------------------------------------------------------- 
                        Dim buttonCompositor As ComponentAttributeGroup = Nothing
                        ' Options come from the component definition entry that has the button's
                        ' name. Without such an entry the button is skipped entirely.
                        If compDefinition.IsCompositorExisting(btnInfo.Name) Then
                            buttonCompositor = compDefinition.GetCompositor(btnInfo.Name, False)
                        End If

                        'if compositor is  existed then 
                        If Not (buttonCompositor Is Nothing) Then
                            ' Only the action type comes from the prototype unconditionally. Every
                            ' other member is either a prototype default that options may replace,
                            ' or an options-only value.
                            Dim buttonInfoproperty As New ButtonControl
                            buttonInfoproperty.ButtonActionType = buttonCtrl.ButtonActionType

                            'option values should replace the default values read from the syntax file

                            '-- get option values from compositor(from options file)
                            If buttonCompositor.IsPropertyExists("CausesValidation", False) Then
                                ' The plain key wins over the "Button-" prefixed key. With
                                ' neither, the value keeps ButtonControl's own default. The string
                                ' is converted to Boolean, so "True", "False" or numeric text
                                ' work.
                                buttonInfoproperty.CausesValidation = CType(buttonCompositor.GetPropertyString("CausesValidation", False, Nothing), Boolean)
                            Else
                                If buttonCompositor.IsPropertyExists("Button-CausesValidation", False) Then
                                    buttonInfoproperty.CausesValidation = CType(buttonCompositor.GetPropertyString("Button-CausesValidation", False, Nothing), Boolean)
                                End If

                            End If

                            ' CommandName follows the same rule: the plain key first, then the
                            ' "Button-" prefixed key, otherwise unchanged.
                            If buttonCompositor.IsPropertyExists("CommandName", False) Then
                                buttonInfoproperty.CommandName = buttonCompositor.GetPropertyString("CommandName", False, Nothing)
                            Else
                                If buttonCompositor.IsPropertyExists("Button-CommandName", False) Then
                                    buttonInfoproperty.CommandName = buttonCompositor.GetPropertyString("Button-CommandName", False, Nothing)
                                End If

                            End If

                            ' Consumers follows the same two-key lookup as CausesValidation and
                            ' CommandName.
                            If buttonCompositor.IsPropertyExists("Consumers", False) Then
                                buttonInfoproperty.Consumers = buttonCompositor.GetPropertyString("Consumers", False, Nothing)
                            Else
                                If buttonCompositor.IsPropertyExists("Button-Consumers", False) Then
                                    buttonInfoproperty.Consumers = buttonCompositor.GetPropertyString("Button-Consumers", False, Nothing)
                                End If

                            End If

                            ' The prototype's image URL is the fallback, and an ImageURL option
                            ' replaces it.
                            buttonInfoproperty.ImageURL = buttonCtrl.ImageURL
                            If buttonCompositor.IsPropertyExists("ImageURL", False) Then
                                buttonInfoproperty.ImageURL = buttonCompositor.GetPropertyString("ImageURL", False, Nothing)
                            End If

                            ' Every button that reaches this point is marked shown and named after
                            ' the record button.
                            buttonInfoproperty.IsShown = True
                            buttonInfoproperty.Name = btnInfo.Name
                            ' The mouseout / mousever are also string values that can be set in the options file. Hence we need
                            ' to get the values from compositor
                            ' Image buttons need onmouseover/out
                            buttonInfoproperty.Onmouseout = buttonCtrl.Onmouseout
                            If buttonCompositor.IsPropertyExists("onmouseout", False) Then
                                buttonInfoproperty.Onmouseout = buttonCompositor.GetPropertyString("onmouseout", False, Nothing)
                            End If
                            buttonInfoproperty.Onmouseover = buttonCtrl.Onmouseover
                            If buttonCompositor.IsPropertyExists("onmouseover", False) Then
                                buttonInfoproperty.Onmouseover = buttonCompositor.GetPropertyString("onmouseover", False, Nothing)
                            End If
                            ' The parent name is whatever Me.Name holds when this method runs.
                            buttonInfoproperty.ParentName = Me.Name
                            ' Redirect targets come only from options and have no prototype
                            ' fallback.
                            If buttonCompositor.IsPropertyExists("RedirectURL", False) Then
                                buttonInfoproperty.RedirectURL = buttonCompositor.GetPropertyString("RedirectURL", False, Nothing)
                            End If
                            ' Every button is stamped with the linked table's name, not with the
                            ' record alias.
                            buttonInfoproperty.TableName = tableDef.TableName

                            ' The prototype tooltip is the fallback for the ToolTip option.
                            buttonInfoproperty.ToolTip = buttonCtrl.ToolTip
                            If buttonCompositor.IsPropertyExists("ToolTip", False) Then
                                buttonInfoproperty.ToolTip = buttonCompositor.GetPropertyString("ToolTip", False, Nothing)
                            End If
                            buttonsArray.Add(buttonInfoproperty)

                            ' Each button counts toward at most one group. A button that is
                            ' neither a panel button nor a row button is stored without changing
                            ' either count.
                            If PageDefinitionPopulator.IsPanelButton(buttonInfoproperty.ButtonActionType.ToString()) Then
                                panelButtonCount += 1
                            ElseIf PageDefinitionPopulator.IsRowButton(buttonInfoproperty.ButtonActionType.ToString()) Then
                                rowButtonCount += 1
                            End If
                        End If
                    Next
                Next

                ' The Integer count is read as a Boolean, so any non-zero count takes this branch.
                If buttonsArray.Count Then

                    'add the buttoninfo to the panel required.
                    'not forgetting to give its name and referencing here as well as in the editor.js


                    ' The custom button options read from the Grammar file do not have a name which would have
                    ' been equal to the default control's name. A name is created here in the format ControlName + "Button"
                    ' Ex: PanelHeaderButton. These controls need to show up in the ASPX page and the go into the
                    ' code behind.


                    Me.Buttons = CType(buttonsArray.ToArray(GetType(ButtonControl)), ButtonControl())

                    ' Both flags start True and are cleared by zero counts. Example: two panel
                    ' buttons and no row buttons give HasPanelButtons True and HasRowButtons
                    ' False.
                    Me.HasPanelButtons = True
                    Me.HasRowButtons = True
                    If panelButtonCount = 0 Then
                        Me.HasPanelButtons = False
                    End If
                    If rowButtonCount = 0 Then
                        Me.HasRowButtons = False
                    End If

                Else
                    ' No matched buttons clears both flags but keeps the earlier Buttons array.
                    Me.HasPanelButtons = False
                    Me.HasRowButtons = False
                End If
            Catch ex As Exception
                ' Passed on to the caller. When reached from the main Initialise, that method's
                ' handler discards it.
                Throw ex
            End Try

        End Sub
#End Region

#Region " Initialise GrandTotals "
        ' Initialise GrandTotals information
        ' Need to do it separately because we need the FieldValues already populated
        Private Sub InitialiseGrandTotals(ByVal recInfo As DesignerUI.PageBuilder.RecordInfo)
            ' Emits one grand total per FieldValue in the same order, so totals line up with the
            ' value columns. A field without a configured total gets a "&nbsp;" placeholder.
            ' With FieldValues Nothing or empty, nothing is built. When the record
            ' has no grand totals at all, GrandTotals and HasGrandTotals are left unchanged.
            If recInfo Is Nothing Then
                ' Without a record, or without field values, totals are left untouched.
                Return
            End If

            If Me.FieldValues Is Nothing OrElse Me.FieldValues.Length = 0 Then
                Return
            End If

            Try

                ' The record must define at least one grand total before any shell entries are
                ' built.
                If recInfo.GetGrandTotalsArray.Count <> 0 Then
                    Dim grandTotals As New ArrayList
                    For Each fieldValue As GalvaVik.Designer.FieldValueControl In Me.FieldValues
                        Dim grandTotal As New GalvaVik.Designer.GrandTotalControl
                        ' Looked up by the field value's own table and field name. Example: field
                        ' values A, B and C with a total only on B give the entries "&nbsp;", B's
                        ' total and "&nbsp;".
                        Dim infoGrandTotal As DesignerUI.PageBuilder.GrandTotalInfo = recInfo.GetGrandTotal(fieldValue.TableName, fieldValue.FieldName)
                        If Not IsNothing(infoGrandTotal) Then
                            grandTotal.FieldName = infoGrandTotal.FieldName
                            grandTotal.Name = infoGrandTotal.Name
                            ' A found total takes its table from the record's alias, while a shell
                            ' uses the panel's TableName.
                            grandTotal.TableName = infoGrandTotal.TableAlias
                        Else
                            ' Create the grandtotal item anyway (just an empty shell though, with "&nbsp;" as the text)
                            grandTotal.FieldName = ""
                            grandTotal.Name = "&nbsp;"
                            grandTotal.TableName = Me.TableName
                        End If
                        grandTotals.Add(grandTotal)
                    Next

                    If Not grandTotals Is Nothing AndAlso grandTotals.Count <> 0 Then
                        ' Converted to a typed array so it can be serialized as GrandTotal items.
                        Me.GrandTotals = CType(grandTotals.ToArray(GetType(GalvaVik.Designer.GrandTotalControl)), GalvaVik.Designer.GrandTotalControl())
                        Me.HasGrandTotals = True
                    Else
                        Me.HasGrandTotals = False
                    End If
                End If

            Catch ex As Exception
                Throw ex
            End Try
        End Sub
#End Region

#Region " Initialise PageTotals "

        ' Initialise PageTotals information
        ' Need to do it separately because we need the FieldValues already populated
        Private Sub InitialisePageTotals(ByVal recInfo As DesignerUI.PageBuilder.RecordInfo)
            ' Same scheme as InitialiseGrandTotals: one entry per FieldValue in order, "&nbsp;"
            ' shells for fields without a page total, and no change when the record has none.
            If recInfo Is Nothing Then
                ' Both guards match InitialiseGrandTotals, so page totals also need FieldValues to
                ' be filled first.
                Return
            End If

            If Me.FieldValues Is Nothing OrElse Me.FieldValues.Length = 0 Then
                Return
            End If

            Try

                ' No page totals in the record leaves PageTotals and HasPageTotals as they were.
                If recInfo.GetPageTotalsArray.Count <> 0 Then
                    Dim pageTotals As New ArrayList
                    For Each fieldValue As GalvaVik.Designer.FieldValueControl In Me.FieldValues
                        Dim pageTotal As New GalvaVik.Designer.PageTotalControl
                        ' The key pair is the same table name and field name used for grand
                        ' totals, looked up in the record's page total list.
                        Dim infoPageTotal As DesignerUI.PageBuilder.PageTotalInfo = recInfo.GetPageTotal(fieldValue.TableName, fieldValue.FieldName)
                        If Not IsNothing(infoPageTotal) Then
                            pageTotal.FieldName = infoPageTotal.FieldName
                            pageTotal.Name = infoPageTotal.Name
                            pageTotal.TableName = infoPageTotal.TableAlias
                        Else
                            ' Create the pagetotal item anyway (just an empty shell though, with "&nbsp;" as the text)
                            pageTotal.FieldName = ""
                            pageTotal.Name = "&nbsp;"
                            pageTotal.TableName = Me.TableName
                        End If
                        pageTotals.Add(pageTotal)
                    Next

                    If Not pageTotals Is Nothing AndAlso pageTotals.Count <> 0 Then
                        ' Entries line up one-to-one with FieldValues, in the same order.
                        Me.PageTotals = CType(pageTotals.ToArray(GetType(GalvaVik.Designer.PageTotalControl)), GalvaVik.Designer.PageTotalControl())
                        Me.HasPageTotals = True
                    Else
                        Me.HasPageTotals = False
                    End If
                End If

            Catch ex As Exception
                Throw ex
            End Try
        End Sub

#End Region

#Region " To and From "

        ''' <summary>
        ''' Turns panel XML back into an object. Any failure, such as malformed XML, an unexpected
        ''' root or a Nothing string, returns Nothing instead of throwing.
        ''' </summary>
        Friend Shared Function GePanelControlFromString(ByVal pnlCtrlInStr As String) As PanelControl
            Try
                Dim inStrReader As New StringReader(pnlCtrlInStr)
                Dim reader As New XmlTextReader(inStrReader)
                ' With no resolver, DTDs and external entities named in the text are not fetched
                ' while reading.
                reader.XmlResolver = Nothing
                ' The serializer is built for PanelControl, so the root element must match this
                ' class's serialized form.
                Dim xmlSerial As New XmlSerializer(GetType(GalvaVik.Designer.PanelControl))
                Dim pgDef As PanelControl = CType(xmlSerial.Deserialize(reader), PanelControl)
                Return pgDef
            Catch
                Return Nothing
            End Try
        End Function

        ' PanelControl.Save()
        Friend Function GetXMLstring() As String
            ' Save the pageFile as an xml string
            Dim writer As XmlSerializer
            ' Serializes the whole object graph with XmlSerializer. Public members are written,
            ' and XmlIgnore members and private caches are left out.
            Dim t As Type = GetType(PanelControl)
            writer = New XmlSerializer(t)
            Dim stWriter As New StringWriter
            ' Writing through a StringWriter makes the XML declaration state utf-16, the writer's
            ' encoding.
            writer.Serialize(stWriter, Me)
            ' Assigning to the function name sets the return value before the writer is closed.
            GetXMLstring = stWriter.ToString
            stWriter.Close()
        End Function

        ''' <summary>
        ''' Deep copy made by serializing and deserializing. The private relationship caches are not
        ''' copied, and Nothing comes back if reading fails.
        ''' </summary>
        Friend Function Clone() As PanelControl
            Dim panelCtrl As New PanelControl
            panelCtrl = GePanelControlFromString(GetXMLstring())
            Return panelCtrl
        End Function

        ''' <summary>
        ''' Converts the record's alias table and where-clause table into a QueryDefinitionType.
        ''' Nothing happens when the record has neither.
        ''' </summary>
        Private Sub InitialiseQueryDef(ByVal recInfo As DesignerUI.PageBuilder.RecordInfo)

            If recInfo Is Nothing Then
                Return
            End If

            Try
                ' Alias and clause entries are gathered first, so the definition is created only
                ' when at least one exists.
                Dim tableAlias As New ArrayList
                Dim whereClauses As New ArrayList

                If Not recInfo.QueryDef Is Nothing Then

                    ' Get all Table Alias
                    If Not IsNothing(recInfo.QueryDef.tableAliases) AndAlso recInfo.QueryDef.tableAliases.Count <> 0 Then
                        ' Entries are read by position with GetKey and GetByIndex. The key becomes
                        ' the alias name and the value becomes the table name.
                        For i As Integer = 0 To recInfo.QueryDef.tableAliases.Count - 1
                            Dim aliasEntry As New AliasType
                            aliasEntry.AliasName = CType(recInfo.QueryDef.tableAliases.GetKey(i), String)
                            aliasEntry.TableName = CType(recInfo.QueryDef.tableAliases.GetByIndex(i), String)
                            tableAlias.Add(aliasEntry)
                        Next
                    End If

                    ' Get all Where Clauses
                    If Not IsNothing(recInfo.QueryDef.whereClauses) AndAlso recInfo.QueryDef.whereClauses.Count <> 0 Then
                        Dim WhClauseHashTable As Hashtable
                        For i As Integer = 0 To recInfo.QueryDef.whereClauses.Count - 1
                            Dim WhClause As New WhereClauseType
                            ' Each where clause is a Hashtable keyed by "Field", "Operand.Type",
                            ' "Operand.Value", "Operator", "Position" and "TableAlias".
                            WhClauseHashTable = CType(recInfo.QueryDef.whereClauses.GetByIndex(i), Hashtable)

                            WhClause.Field = CType(WhClauseHashTable("Field"), String)

                            ' An operand is attached only when both its type and its value are
                            ' present. Otherwise Operand stays unset.
                            If Not WhClauseHashTable("Operand.Type") Is Nothing _
                                AndAlso Not WhClauseHashTable("Operand.Value") Is Nothing Then

                                WhClause.Operand = New OperandType
                                WhClause.Operand.Type = CType(WhClauseHashTable("Operand.Type"), String)
                                WhClause.Operand.Value = CType(WhClauseHashTable("Operand.Value"), String)
                            End If

                            ' Operators outside the supported list raise ArgumentException, which
                            ' is passed to the caller.
                            WhClause.Operator = GetXMLOperatorType(CType(WhClauseHashTable("Operator"), String))
                            ' A missing Position converts from Nothing to 0.
                            WhClause.Position = CType(WhClauseHashTable("Position"), Integer)
                            WhClause.TableAlias = CType(WhClauseHashTable("TableAlias"), String)

                            whereClauses.Add(WhClause)
                        Next
                    End If

                    ' if WhereClauses or TableAlias > 0 then create Query Definition
                    If whereClauses.Count > 0 OrElse tableAlias.Count > 0 Then
                        Me.HasQueryDefinition = True
                        ' A new definition replaces any earlier one, so earlier aliases and
                        ' clauses are not merged in.
                        Me.QueryDefinition = New QueryDefinitionType()

                        ' Set WhereClause
                        If whereClauses.Count <> 0 Then
                            Me.QueryDefinition.WhereClause = DirectCast(whereClauses.ToArray(GetType(GalvaVik.Designer.WhereClauseType)), WhereClauseType())
                        End If

                        ' Set TableAliases
                        If tableAlias.Count <> 0 Then
                            Me.QueryDefinition.TableAliases = DirectCast(tableAlias.ToArray(GetType(GalvaVik.Designer.AliasType)), AliasType())
                        End If

                    End If
                End If
            Catch ex As Exception
                Throw ex
            End Try

        End Sub

        ''' <summary>
        ''' Maps record operator text to the panel's query operator names. Comparison symbols pass
        ''' through unchanged, and the null, contains and like forms get short names, for example
        ''' "IS NOT NULL" becomes "!null". Any other text throws ArgumentException.
        ''' </summary>
        Private Function GetXMLOperatorType(ByVal ItemString As String) As String
            Select Case ItemString
                Case "="
                    Return ItemString

                Case "<"
                    Return ItemString

                Case "<="
                    Return ItemString

                Case ">"
                    Return ItemString

                Case "!="
                    Return ItemString

                Case ">="
                    Return ItemString

                Case "IS NULL"
                    Return "null"

                Case "IS NOT NULL"
                    Return "!null"

                Case "contains"
                    Return "contains"

                Case "does not contain"
                    Return "!contains"

                Case "LIKE START_WITH"
                    Return "startsWith"

                Case "LIKE END_WITH"
                    Return "endsWith"

                Case "LIKE"
                    Return "like"

                Case "NOT LIKE"
                    Return "!like"

                Case Else
                    ' The exception text names the unsupported operator, so callers can report it.
                    Throw New ArgumentException("Operator " & ItemString & " is not yet supported in ConvertToXmlOperatorType")
            End Select

        End Function

        Private Sub InitialiseParentControl(ByVal scmgr As SchemaManager, ByVal recInfo As DesignerUI.PageBuilder.RecordInfo)

            ' Returns quietly for a missing record and leaves Querys unchanged.
            If recInfo Is Nothing Then
                Return
            End If

            ' Node: for Panel, we use Parent/Child; for DataObjects and DataGridView, we use ParentName/ChildName
            If recInfo.ForeignKeyName <> "" AndAlso Not recInfo.ParentRecord Is Nothing AndAlso recInfo.ParentRecord.Name <> "" Then
                ' The record's foreign key name becomes parentIdField, and SetParent rebuilds
                ' Querys from that key's columns.
                SetParent(scmgr, recInfo.ParentRecord.Name, recInfo.ForeignKeyName)
            End If

        End Sub


#End Region

#Region " Search Working now "

        ''' <summary>
        ''' Builds one PageSearchControl per record search that has at least one non-blank field. It
        ''' assumes a record is given, as the main Initialise guarantees.
        ''' </summary>
        Private Sub InitialiseSearch(ByVal recInfo As DesignerUI.PageBuilder.RecordInfo, ByVal tableDef As XmlTableDefinition, ByVal pageDef As PageDefinition)

            Dim searchs As New ArrayList

            For Each srchInfo As DesignerUI.PageBuilder.SearchInfo In recInfo.GetSearches()

                ' Create a new PageSearchControl
                Dim srchCtrlInformation As New GalvaVik.Designer.PageSearchControl
                srchCtrlInformation.IsCaseSensitive = srchInfo.IsCaseSensitive
                srchCtrlInformation.Name = srchInfo.Name
                srchCtrlInformation.Operator = srchInfo.Operator
                srchCtrlInformation.ParentName = Me.Name
                ' A search bound to a button takes that button's NAME attribute. Otherwise it gets
                ' a unique "SearchButton" name.
                If srchInfo.CorrespondingButton IsNot Nothing Then
                    srchCtrlInformation.SearchButtonName = srchInfo.CorrespondingButton.Attribute("NAME")
                Else
                    srchCtrlInformation.SearchButtonName = pageDef.GetUniqueName("SearchButton", True)
                End If
                'skip if it is iscroll type page
                If Not SharedUtils.IsModernFamily Then
                    ' Search label names are generated only outside the modern family, so modern
                    ' panels keep SearchForText unset.
                    srchCtrlInformation.SearchForText = pageDef.GetUniqueName("SearchLabel", True)
                End If
                ' Every search is tied to the panel's table and named parent.
                srchCtrlInformation.TableName = Me.TableName

                ' For this particular Search, get all the fields that we want to 
                ' search on
                Dim fieldss As New ArrayList
                ' A search whose Fields is Nothing is dropped. Blank entries are removed. Example:
                ' "Name", " " and "" leave only "Name", so the search is kept.
                If Not srchInfo.Fields Is Nothing Then
                    For Each fld As String In srchInfo.Fields
                        If fld.Trim <> "" Then
                            fieldss.Add(fld)
                        End If
                    Next
                    srchCtrlInformation.Fields = CType(fieldss.ToArray(GetType(String)), String())
                    ' The array length is read as a Boolean, so only non-empty field lists add the
                    ' search.
                    If srchCtrlInformation.Fields.Length Then
                        searchs.Add(srchCtrlInformation)
                    End If
                End If

            Next
            ' With no kept searches HasSearch becomes False, while SearchControls keeps whatever
            ' array it held before.
            If searchs.Count Then
                Me.SearchControls = CType(searchs.ToArray(GetType(GalvaVik.Designer.PageSearchControl)), GalvaVik.Designer.PageSearchControl())
                Me.HasSearch = True
            Else
                Me.HasSearch = False
            End If
        End Sub

#End Region

#Region " Initialise Filters General "

        'filter support for ref-param and ref-filter, xq filters
        Private Sub InitialiseFilters(ByVal recInfo As DesignerUI.PageBuilder.RecordInfo, ByVal TableDef As XmlTableDefinition, ByVal pageDef As PageDefinition)

            ' Builds FilterControl entries in record order. Each one's style and type depend on
            ' the column type and on whether it can be a range filter.
            Dim filterInfoList As New ArrayList
            Try
                For Each fltrInfo As DesignerUI.PageBuilder.FilterInfo In recInfo.GetFiltersArray
                    ' skip all the place holder fields
                    If fltrInfo.Name.IndexOf("PlaceholderFilter") < 0 Then
                        ' Reached only for filters whose name does not contain
                        ' "PlaceholderFilter". Those names are skipped without building anything.
                        Dim flInfo As New GalvaVik.Designer.FilterControl
                        Dim ColDef As ColumnDefinition

                        ' ColDef stays Nothing when there is no table definition or the field name
                        ' does not resolve to a column.
                        If TableDef IsNot Nothing Then
                            ColDef = TableDef.GetColumnByAnyName(fltrInfo.FieldName)
                        End If

                        flInfo.AboveColumnFilterButtonName = fltrInfo.AboveColumnFilterButtonName
                        flInfo.SortByName = fltrInfo.SortByName
                        flInfo.FieldName = fltrInfo.FieldName
                        ' The column's DisplayName is used when the field resolves to a column,
                        ' otherwise the field name. Example: a column shown as "Order Date"
                        ' gives the base "Order DateLabel" before GetVbName and GetUniqueName.
                        flInfo.FilterLabel = pageDef.GetUniqueName(BaseClasses.Data.BaseColumn.GetVbName(If(ColDef IsNot Nothing, ColDef.DisplayName, fltrInfo.FieldName) + "Label"), True)
                        ' Drop-down field filters are the default. Date columns switch to a text
                        ' box date filter.
                        flInfo.FilterStyle = "DropDownList"
                        flInfo.FilterType = "FieldFilter"
                        If Not ColDef Is Nothing AndAlso AppWizardUtils.isDate(ColDef.Type) Then
                            flInfo.FilterStyle = "TextBox"
                            flInfo.FilterType = "DateFilter"
                        End If

                        ' The record format is compared by its text form, so any value other than
                        ' AboveTable or AboveColumn maps to None.
                        Select Case fltrInfo.Format.ToString
                            Case "AboveTable"
                                flInfo.Format = FilterFormatType.AboveTable
                            Case "AboveColumn"
                                flInfo.Format = FilterFormatType.AboveColumn
                            Case Else
                                flInfo.Format = FilterFormatType.None
                        End Select
                        flInfo.FromFilterName = fltrInfo.FromFilterName
                        flInfo.Name = fltrInfo.Name
                        flInfo.ParentName = Me.Name
                        flInfo.RangeFilterText = fltrInfo.RangeFilterText
                        ' The filter's table is the table definition's name, so a table definition
                        ' is required here.
                        flInfo.TableName = TableDef.TableName
                        flInfo.ToFilterName = fltrInfo.ToFilterName

                        flInfo.IsRangeFilter = False
                        ' A range filter needs a column that allows ranges and non-blank From and
                        ' To filter names. It then uses a text box whatever the column type.
                        If AppWizardUtils.CanHaveRangeFilter(TableDef, ColDef) AndAlso _
                           Not IsNothing(flInfo.FromFilterName) AndAlso _
                           Not IsNothing(flInfo.ToFilterName) AndAlso _
                           flInfo.FromFilterName.Trim() <> "" AndAlso _
                           flInfo.ToFilterName.Trim() <> "" Then
                            flInfo.IsRangeFilter = True
                            flInfo.FilterStyle = "TextBox"
                        End If
                        ' In VB a Nothing string also equals "" here, so both get a unique "To"
                        ' name.
                        If (flInfo.IsRangeFilter AndAlso flInfo.RangeFilterText = "") Then
                            flInfo.RangeFilterText = pageDef.GetUniqueName("To", True)
                        End If

                        ' Checked after the range decision, so above-table date filters and range
                        ' filters are both registered as consumers of the filter button.
                        If flInfo.Format.ToString.Equals("AboveTable") AndAlso _
                           flInfo.FilterStyle.Equals("TextBox") Then
                            PageDefinitionPopulator.SetFilterButtonConsumers(Me, flInfo.Name)

                        End If


                        filterInfoList.Add(flInfo)
                    End If
                Next

                ' The list count is read as a Boolean. With no filters HasFilter becomes False and
                ' Filters keeps its previous value.
                If filterInfoList.Count Then
                    Me.Filters = CType(filterInfoList.ToArray(GetType(GalvaVik.Designer.FilterControl)), GalvaVik.Designer.FilterControl())
                    Me.HasFilter = True
                Else
                    Me.HasFilter = False
                End If
            Catch ex As Exception
                Throw ex
            End Try
        End Sub
#End Region

#Region " Get Sets based on PanelControls "

        ''' <summary>
        ''' Caches written by SetParent, SetChild and the Get...ControlName functions. They are not
        ''' serialized, so a clone starts with them Nothing.
        ''' </summary>
        Private _parentControlName As String = Nothing
        Private _parentIdField As String = Nothing
        Private _childControlName As String = Nothing
        Private _childIdField As String = Nothing

        ' Does this Panel have a parent?
        Public Function HasParent() As Boolean
            ' OrElse stops at the first true test. An empty TableName returns False before
            ' GetParentIdField could throw for it.
            If TableName = "" OrElse _
                IsNothing(GetParentControlName()) OrElse _
                GetParentControlName() = "" Then
                Return False
            End If
            Return True
        End Function


        ' Gets the name of the parent panel
        Public Function GetParentControlName() As String
            ' Recomputed on each call, and the cache is overwritten with the result.
            If GetParentIdField() = "" Then
                _parentControlName = ""
            Else
                ' The parent control's name is the right-hand prefix of the first query, as
                ' SetParent builds it.
                _parentControlName = Me.Querys(0).RightQueryContent.Prefix
            End If
            Return _parentControlName
        End Function

        ' Get the field name that associates this to its parent
        Public Function GetParentIdField() As String

            ' Uses the shared schema manager, not one passed in by the caller.
            Dim schemaMgr As SchemaManager = Common.SchemaMgr

            ' In VB, TableName = "" is also True for Nothing, so both cases raise the exception.
            If TableName = "" Or TableName = Nothing Then
                Throw New Exception("Table name is undefined.")
            End If

            ' An empty relationship list means there is no parent.
            If IsNothing(Querys) OrElse Me.Querys.Length = 0 Then
                Return ""                                 ' no parent
            End If

            ' get the fk name for Parent/Child relationship
            Dim ptxTableDef As XmlTableDefinition = schemaMgr.GetCurrentlyLinkedTableDefinition(Me.Querys(0).LeftQueryContent.Prefix)
            ' The foreign key is resolved on the table named by the first query's left prefix,
            ' using that query's ForeignKeyName.
            Dim fkObj As ForeignKey = ptxTableDef.GetInUsedFK(schemaMgr, Me.Querys(0).ForeignKeyName)
            If IsNothing(fkObj) Then
                Return ""
            End If

            ' Every query must match a key column pair, with the left suffix as the child column
            ' and the right suffix as the parent column. Child-shaped queries from SetChild swap
            ' these suffixes, so they usually fail here and read as not a parent.
            For Each query As QueryType In Querys
                Dim found As Boolean = False
                For Each fkColumn As ForeignKeyColumn In fkObj.Columns
                    If fkColumn.Name = query.LeftQueryContent.Suffix AndAlso fkColumn.ParentName = query.RightQueryContent.Suffix Then
                        found = True
                    End If
                Next

                If Not found Then
                    Return ""
                End If
            Next
            ' Succeeds only when every query matched, and returns the first query's key name.
            Return Me.Querys(0).ForeignKeyName

        End Function

        ' Set the Parent of this panel. Basically add the Id fields to the Query collection
        Friend Sub SetParent(ByVal schemaMgr As SchemaManager, ByVal parentControlName As String, ByVal parentIdField As String)

            ' before we set the Parent, remove all parents and children
            RemoveParent()

            ' RemoveParent has already emptied Querys before this check, so a failure still leaves
            ' the relationship cleared.
            If TableName = "" Or TableName = Nothing Then
                Throw New Exception("Table name is undefined.")
            End If

            ' The caches keep the parent name and key, and the child values are blanked.
            _parentControlName = parentControlName
            _parentIdField = parentIdField
            _childControlName = ""
            _childIdField = ""

            Dim allTableDefs As List(Of XmlTableDefinition) = schemaMgr.GetCurrentlyLinkedTableDefinitions(False)
            Dim ptxTableDef As XmlTableDefinition = schemaMgr.GetCurrentlyLinkedTableDefinition(Me.TableName)
            ' Precondition: parentIdField must name a foreign key in use on this panel's own
            ' table, because its columns are read directly.
            Dim fkObj As ForeignKey = ptxTableDef.GetInUsedFK(schemaMgr, parentIdField)

            Dim updatedQuerys As New ArrayList
            ' One query per key column, with this table's child column on the left and the parent
            ' control's matching column on the right. Example: a two-column key gives two queries
            ' that share one ForeignKeyName.
            For Each fkColumn As ForeignKeyColumn In fkObj.Columns
                Dim newQuery As New QueryType
                Dim leftQueryContent As New QueryContentType
                leftQueryContent.Type = QueryContentTypeType.TableField
                leftQueryContent.Prefix = Me.TableName
                leftQueryContent.Suffix = fkColumn.Name

                Dim rightQueryContent As New QueryContentType
                rightQueryContent.Type = QueryContentTypeType.Control
                rightQueryContent.Prefix = parentControlName
                rightQueryContent.Suffix = fkColumn.ParentName

                newQuery.LeftQueryContent = leftQueryContent
                newQuery.RightQueryContent = rightQueryContent
                newQuery.ForeignKeyName = parentIdField
                updatedQuerys.Add(newQuery)
            Next
            ' The built list replaces Querys as a whole.
            Me.Querys = CType(updatedQuerys.ToArray(GetType(QueryType)), QueryType())

        End Sub

        'this method is needed for creating Joins for Grandparent/Grandchild/Grandparent resources
        'dependency driver, translations, comments
        Friend Sub SetJoins(ByVal schemaMgr As SchemaManager, ByVal toTable As String, ByVal listOfFKs As ArrayList)

            ' The array is declared with upper bound 1, giving two slots filled in listOfFKs
            ' order. With a single key the second slot stays Nothing.
            Dim index As Integer = 0
            Dim joinLists(1) As JoinsListType

            For Each fk As ForeignKey In listOfFKs
                Dim joinList As New List(Of JoinType)
                Dim jnType As New JoinType
                Dim iCtype As New JoinContentType
                ' Only the key's first column is used. The child side goes into LeftJoinContent
                ' and the parent side into RightJoinContent.
                iCtype.Field = CType(fk.Columns(0), ForeignKeyColumn).Name
                iCtype.Table = fk.ChildTableName
                Dim oCtype As New JoinContentType
                oCtype.Field = CType(fk.Columns(0), ForeignKeyColumn).ParentName
                oCtype.Table = fk.ParentTable
                ' Position is the zero-based order of the key in listOfFKs, stored as text.
                jnType.Position = index.ToString
                jnType.LeftJoinContent = iCtype
                jnType.RightJoinContent = oCtype
                jnType.TableToJoin = fk.ParentTable
                joinList.Add(jnType)

                joinLists(index) = New JoinsListType
                joinLists(index).Join = joinList.ToArray
                joinLists(index).TableToJoin = fk.ParentTable
                index += 1
            Next

            ' The prepared array replaces any earlier Joins.
            Me.Joins = joinLists

        End Sub

        ' Set the Query based on the Arraylist containing a series of querys
        ' to handle many to many relationship
        Public Sub SetQuery(querys As ArrayList)

            ' Each item is a Hashtable with a "ForeignKeyName" entry and nested "LeftQueryContent"
            ' and "RightQueryContent" tables. Each of those nested tables holds "Prefix", "Suffix"
            ' and "Type".
            If querys IsNot Nothing AndAlso querys.Count > 0 Then
                Dim QueryArray(querys.Count - 1) As QueryType

                For index As Integer = 0 To querys.Count - 1
                    Dim hash As Hashtable = DirectCast(querys(index), Hashtable)
                    Dim fk As String = hash.Item("ForeignKeyName").ToString()
                    'leftpart
                    Dim leftQueryContenttable As Hashtable = DirectCast(hash.Item("LeftQueryContent"), Hashtable)
                    Dim leftPrefix As String = leftQueryContenttable.Item("Prefix").ToString()
                    Dim leftSuffix As String = leftQueryContenttable.Item("Suffix").ToString()
                    ' Enum.Parse is called with ignoreCase True, so "control" and "Control" both
                    ' give QueryContentTypeType.Control.
                    Dim leftType As QueryContentTypeType = CType([Enum].Parse(GetType(QueryContentTypeType), leftQueryContenttable.Item("Type").ToString(), True), QueryContentTypeType)
                    'right part
                    Dim rightQueryContenttable As Hashtable = DirectCast(hash.Item("RightQueryContent"), Hashtable)
                    Dim rightPrefix As String = rightQueryContenttable.Item("Prefix").ToString()
                    Dim rightSuffix As String = rightQueryContenttable.Item("Suffix").ToString()
                    Dim rightType As QueryContentTypeType = CType([Enum].Parse(GetType(QueryContentTypeType), rightQueryContenttable.Item("Type").ToString(), True), QueryContentTypeType)

                    ' Each row is appended to the existing Querys, so call RemoveParent or
                    ' RemoveChild first to start from an empty list.
                    SetQuery(leftType, leftPrefix, leftSuffix, rightType, rightPrefix, rightSuffix, fk)

                Next

            End If

        End Sub

        Public Sub RemoveParent()
            ' Uses an empty array rather than Nothing, so later code that copies or loops over
            ' Querys still works. RemoveChild does exactly the same thing.
            Me.Querys = CType(New ArrayList().ToArray(GetType(QueryType)), QueryType())
        End Sub

        ' Does this Panel have a child?
        Public Function HasChild() As Boolean
            ' Shares HasParent's short-circuit on an empty TableName. GetChildControlName is
            ' evaluated up to twice.
            If TableName = "" OrElse _
                IsNothing(GetChildControlName()) OrElse _
                GetChildControlName() = "" Then
                Return False
            End If
            Return True
        End Function

        ' Gets the name of the child panel
        Public Function GetChildControlName() As String
            ' Recomputed on each call, and the cache is overwritten with the result.
            If GetChildIdField() = "" Then
                _childControlName = ""
            Else
                ' The child control name is the right-hand prefix of the first query, as SetChild
                ' builds it.
                _childControlName = Me.Querys(0).RightQueryContent.Prefix
            End If
            Return _childControlName
        End Function

        ' Gets the field name that associates this to its child
        Public Function GetChildIdField() As String

            ' Read from the shared schema manager here as well.
            Dim schemaMgr As SchemaManager = Common.SchemaMgr

            If TableName = "" Or TableName = Nothing Then
                Throw New Exception("Table name is undefined.")
            End If

            ' A panel whose queries pass the parent check is treated as having no child, even
            ' though the same array holds its queries.
            If HasParent() Then
                Return ""                                 ' has parent, no child
            End If

            ' An empty relationship list means there is no child.
            If IsNothing(Querys) OrElse Me.Querys.Length = 0 Then
                Return ""                                 ' no grandparent or child
            End If

            ' get the fk name for Grandparent/Grandchild relationship
            Return Me.Querys(0).ForeignKeyName

        End Function

        ' Set the Child of this panel
        Friend Sub SetChild(ByVal schemaMgr As SchemaManager, ByVal childControlName As String, ByVal childIdField As String)

            ' remove all parents and children
            RemoveChild()

            If TableName = "" Or TableName = Nothing Then
                Throw New Exception("Table name is undefined.")
            End If

            ' The caches keep the child name and key, and the parent values are blanked.
            _childControlName = childControlName
            _childIdField = childIdField
            _parentControlName = ""
            _parentIdField = ""

            Dim allTableDefs As List(Of XmlTableDefinition) = schemaMgr.GetCurrentlyLinkedTableDefinitions(False)
            Dim fkObj As ForeignKey = Nothing

            ' Searches every linked table and takes the first whose in-use foreign key has the
            ' name childIdField. The order of GetCurrentlyLinkedTableDefinitions decides which one
            ' that is.
            For Each tableDef As XmlTableDefinition In allTableDefs
                fkObj = tableDef.GetInUsedFK(schemaMgr, childIdField)
                If Not IsNothing(fkObj) Then
                    Exit For
                End If
            Next

            Dim updatedQuerys As New ArrayList
            ' Suffixes are the reverse of SetParent: the left side holds this table's parent
            ' column and the right side the child control's column.
            For Each fkColumn As ForeignKeyColumn In fkObj.Columns
                Dim newQuery As New QueryType
                Dim leftQueryContent As New QueryContentType
                leftQueryContent.Type = QueryContentTypeType.TableField
                leftQueryContent.Prefix = Me.TableName
                leftQueryContent.Suffix = fkColumn.ParentName

                Dim rightQueryContent As New QueryContentType
                rightQueryContent.Type = QueryContentTypeType.Control
                rightQueryContent.Prefix = childControlName
                rightQueryContent.Suffix = fkColumn.Name

                newQuery.LeftQueryContent = leftQueryContent
                newQuery.RightQueryContent = rightQueryContent
                newQuery.ForeignKeyName = childIdField
                updatedQuerys.Add(newQuery)
            Next


            ' The built list replaces Querys as a whole, so earlier parent queries are gone.
            Me.Querys = CType(updatedQuerys.ToArray(GetType(QueryType)), QueryType())

        End Sub

        Public Sub SetQuery(ByVal leftType As QueryContentTypeType, _
            ByVal leftPrefix As String, ByVal leftSuffix As String, ByVal rightType As QueryContentTypeType, _
            ByVal rightPrefix As String, ByVal rightSuffix As String, ByVal fkName As String)

            ' Copies the current queries into a new list, so Querys must be an array, not Nothing,
            ' before this is called.
            Dim updatedQuerys As New ArrayList(Me.Querys)

            Dim newQuery As New QueryType
            Dim leftQueryContent As New QueryContentType
            leftQueryContent.Type = leftType
            leftQueryContent.Prefix = leftPrefix
            leftQueryContent.Suffix = leftSuffix

            Dim rightQueryContent As New QueryContentType
            rightQueryContent.Type = rightType
            rightQueryContent.Prefix = rightPrefix
            rightQueryContent.Suffix = rightSuffix

            newQuery.LeftQueryContent = leftQueryContent
            newQuery.RightQueryContent = rightQueryContent
            newQuery.ForeignKeyName = fkName
            ' The new query goes at the end, so any existing entry 0 still decides the driver name
            ' and key.
            updatedQuerys.Add(newQuery)

            Me.Querys = CType(updatedQuerys.ToArray(GetType(QueryType)), QueryType())

        End Sub

        Public Sub RemoveChild()
            Me.Querys = CType(New ArrayList().ToArray(GetType(QueryType)), QueryType())
        End Sub

#Region " Driver POPULATING "

        ''' <summary>
        ''' An empty relationship list falls back to ManyToManyParent. Otherwise the first query's
        ''' right prefix names the driving control.
        ''' </summary>
        Public Function GetDriverControlName(Optional ByVal pageDef As PageDefinition = Nothing) As String
            If IsNothing(Querys) OrElse Me.Querys.Length = 0 Then
                If ManyToManyParent <> "" Then
                    Return ManyToManyParent
                Else
                    Return ""
                End If
            End If
            Return Me.Querys(0).RightQueryContent.Prefix
        End Function

        ''' <summary>
        ''' Unlike GetDriverControlName, there is no ManyToManyParent fallback here, so it returns
        ''' "" for an empty list.
        ''' </summary>
        Public Function GetDriverIdField() As String
            If IsNothing(Querys) OrElse Me.Querys.Length = 0 Then
                Return ""
            End If
            Return Me.Querys(0).ForeignKeyName
        End Function

        ''' <summary>
        ''' Renames in place, touching only right sides of type Control whose prefix exactly matches
        ''' oldName. Table-field sides are never changed.
        ''' </summary>
        Public Sub RenameDriverControlName(ByVal oldName As String, ByVal newName As String)
            For Each queryDef As QueryType In Me.Querys
                If queryDef.RightQueryContent.Type = QueryContentTypeType.Control AndAlso queryDef.RightQueryContent.Prefix = oldName Then
                    queryDef.RightQueryContent.Prefix = newName
                End If
            Next
        End Sub
#End Region

#Region " HasDriver "
        ''' <summary>
        ''' True when there is at least one query, or when the list is empty but ManyToManyParent is
        ''' set. This agrees with GetDriverControlName returning a non-empty name.
        ''' </summary>
        Public Function HasDriver() As Boolean
            If IsNothing(Querys) OrElse Me.Querys.Length = 0 Then
                If ManyToManyParent <> "" Then
                    Return True
                End If
                Return False
            Else
                Return True
            End If
        End Function
#End Region

        ''' <summary>
        ''' Counts AboveTable filters. AndAlso reads Filters only when HasFilter is True.
        ''' </summary>
        Public Function GetAboveTableFilterCount() As Integer
            Dim count As Integer = 0
            If HasFilter AndAlso Me.Filters.Length > 0 Then
                For Each Filter As FilterControl In Me.Filters
                    If Filter.Format = FilterFormatType.AboveTable Then
                        count += 1
                    End If
                Next
            End If
            Return count
        End Function

        ''' <summary>
        ''' Counts AboveColumn filters under the same HasFilter guard.
        ''' </summary>
        Public Function GetAboveColumnFilterCount() As Integer
            Dim count As Integer = 0
            If HasFilter AndAlso Me.Filters.Length > 0 Then
                For Each Filter As FilterControl In Me.Filters
                    If Filter.Format = FilterFormatType.AboveColumn Then
                        count += 1
                    End If
                Next
            End If
            Return count
        End Function

        ''' <summary>
        ''' Matches names with a case-insensitive compare. The first match has its value replaced.
        ''' Otherwise a new entry is appended, and the first entry ever creates the array.
        ''' </summary>
        Friend Sub CreateOrUpdateCustomProperty(ByVal name As String, ByVal value As String)

            Dim newArray() As CustomPropertyType

            If Me.CustomProperties Is Nothing Then
                ' Upper bound 0 gives a single slot for the first property.
                newArray = New CustomPropertyType(0) {}
                Me.CustomProperties = newArray

                Me.CustomProperties(0) = New CustomPropertyType
                Me.CustomProperties(0).Name = name
                Me.CustomProperties(0).Value = value

            Else
                For Each prop As CustomPropertyType In Me.CustomProperties
                    ' With a case-insensitive match, "Width" and "WIDTH" refer to the same
                    ' property.
                    If StringUtils.InvariantEquals(name, prop.Name, True) Then
                        prop.Value = value
                        Return
                    End If
                Next

                newArray = Me.CustomProperties
                ' ReDim Preserve to upper bound Length adds exactly one slot. Example: two
                ' properties grow to three, and the new one goes at index 2.
                ReDim Preserve newArray(Me.CustomProperties.Length)
                Me.CustomProperties = newArray

                Me.CustomProperties(Me.CustomProperties.Length - 1) = New CustomPropertyType
                Me.CustomProperties(Me.CustomProperties.Length - 1).Name = name
                Me.CustomProperties(Me.CustomProperties.Length - 1).Value = value

            End If

        End Sub

        ''' <summary>
        ''' Takes the file name without extension, applies PageUtils.ReplacePanelPath, then matches
        ''' the lower-cased name. Example: "Show Table - Scrolling.xml" sets Show Table.xml,
        ''' ShowTable and Scrolling. Unmatched names leave the three members unchanged.
        ''' </summary>
        Private Sub GetPanelPathFromRecordinfo(ByVal pnlCtrl As PanelControl, ByVal PanelPath As String)
            If PanelPath Is Nothing Then
                Return
            End If
            ' Construct the panel path from the recordinfo
            If PanelPath.Trim = "" Then
                Return
            End If
            ' Only the file name part counts, so folders in the path do not affect the match.
            Dim panelName As String = System.IO.Path.GetFileNameWithoutExtension(FileUtils.GetFileName(PanelPath))

            ' PageUtils.ReplacePanelPath receives the panel name and the panel before the known
            ' names are matched.
            DesignerUI.PageBuilder.PageUtils.ReplacePanelPath(panelName, pnlCtrl)
            ' The invariant lower-case form makes the match ignore letter case. Label-on-side and
            ' label-on-top variants share a path and template and differ only in PanelStyle.
            Select Case StringUtils.InvariantLCase(panelName)
                Case "show table"
                    pnlCtrl.PanelPath = "Show Table.xml"
                    pnlCtrl.XSLTemplateName = "ShowTable"
                    pnlCtrl.PanelStyle = "Regular"

                Case "show table - scrolling"
                    pnlCtrl.PanelPath = "Show Table.xml"
                    pnlCtrl.XSLTemplateName = "ShowTable"
                    pnlCtrl.PanelStyle = "Scrolling"

                Case "edit table"
                    pnlCtrl.PanelPath = "Edit Table.xml"
                    pnlCtrl.XSLTemplateName = "EditTable"
                    pnlCtrl.PanelStyle = "Regular"

                Case "edit table - scrolling"
                    pnlCtrl.PanelPath = "Edit Table.xml"
                    pnlCtrl.XSLTemplateName = "EditTable"
                    pnlCtrl.PanelStyle = "Scrolling"

                Case "add record - label on side"
                    pnlCtrl.PanelPath = "Add Record - detail table below.xml"
                    pnlCtrl.XSLTemplateName = "AddRecord-detailtablebelow"
                    pnlCtrl.PanelStyle = "Label on Side"

                Case "add record - label on top"
                    pnlCtrl.PanelPath = "Add Record - detail table below.xml"
                    pnlCtrl.XSLTemplateName = "AddRecord-detailtablebelow"
                    pnlCtrl.PanelStyle = "Label on Top"

                Case "edit record - label on side"
                    pnlCtrl.PanelPath = "Edit Record - detail table below.xml"
                    pnlCtrl.XSLTemplateName = "EditRecord-detailtablebelow"
                    pnlCtrl.PanelStyle = "Label on Side"

                Case "edit record - label on top"
                    pnlCtrl.PanelPath = "Edit Record - detail table below.xml"
                    pnlCtrl.XSLTemplateName = "EditRecord-detailtablebelow"
                    pnlCtrl.PanelStyle = "Label on Top"

                Case "show record - label on side"
                    pnlCtrl.PanelPath = "Show Record - detail table below.xml"
                    pnlCtrl.XSLTemplateName = "ShowRecord-detailtablebelow"
                    pnlCtrl.PanelStyle = "Label on Side"

                Case "show record - label on top"
                    pnlCtrl.PanelPath = "Show Record - detail table below.xml"
                    pnlCtrl.XSLTemplateName = "ShowRecord-detailtablebelow"
                    pnlCtrl.PanelStyle = "Label on Top"

            End Select

        End Sub

        ''' <summary>
        ''' Chooses StyleName by searching the whole lower-cased path for the known names. No match
        ''' leaves StyleName as it was.
        ''' </summary>
        Private Sub SetPanelStyleFromRecordinfo(ByVal pnlCtrl As PanelControl, ByVal PanelPath As String)
            If PanelPath Is Nothing Then
                Return
            End If

            If PanelPath.Trim = "" Then
                Return
            End If

            'set PNC.StyleName
            Dim panelName As String = System.IO.Path.GetFileNameWithoutExtension(FileUtils.GetFileName(PanelPath))
            ' The panel name is used only for PageUtils.ReplacePanelPath. The tests that follow
            ' search the full path.
            DesignerUI.PageBuilder.PageUtils.ReplacePanelPath(panelName, pnlCtrl)
            Dim lowerPath As String = StringUtils.InvariantLCase(PanelPath)
            ' The scrolling forms are tested before the plain names they contain. Both give the
            ' same style, so a path such as "x/show table - scrolling.xml" becomes ShowTable
            ' through the first test.
            If lowerPath.IndexOf("show table - scrolling") >= 0 Then
                pnlCtrl.StyleName = StyleNameEnum.ShowTable
            ElseIf lowerPath.IndexOf("show table") >= 0 Then
                pnlCtrl.StyleName = StyleNameEnum.ShowTable
            ElseIf lowerPath.IndexOf("edit table - scrolling") >= 0 Then
                pnlCtrl.StyleName = StyleNameEnum.EditTable
            ElseIf lowerPath.IndexOf("edit table") >= 0 Then
                pnlCtrl.StyleName = StyleNameEnum.EditTable
            ElseIf lowerPath.IndexOf("add record - label on side") >= 0 Then
                pnlCtrl.StyleName = StyleNameEnum.AddRec_DTB_Parent
            ElseIf lowerPath.IndexOf("add record - label on top") >= 0 Then
                pnlCtrl.StyleName = StyleNameEnum.AddRec_DTB_Parent
            ElseIf lowerPath.IndexOf("edit record - label on side") >= 0 Then
                pnlCtrl.StyleName = StyleNameEnum.EditRec_DTB_Parent
            ElseIf lowerPath.IndexOf("edit record - label on top") >= 0 Then
                pnlCtrl.StyleName = StyleNameEnum.EditRec_DTB_Parent
            ElseIf lowerPath.IndexOf("show record - label on side") >= 0 Then
                pnlCtrl.StyleName = StyleNameEnum.ShowRec_DTB_Parent
            ElseIf lowerPath.IndexOf("show record - label on top") >= 0 Then
                pnlCtrl.StyleName = StyleNameEnum.ShowRec_DTB_Parent
            End If
        End Sub

        ' to return value according to the id of child/parent
        Public Function GetOption(ByVal optionname As String)

            ' Declared without As, so it returns Object. Any ID other than 1, 2 or 4 leaves the
            ' option path empty.
            Dim optionPath As String = ""
            Select Case Me.ID
                Case 1
                    ' Spaces are removed from the template path and the role folder is appended.
                    ' Example: "Show Table" with ID 2 becomes "ShowTable/Child".
                    optionPath = PanelTemplateManager.FindTemplatePathByFileName(Me.PanelPath, False).Replace(" ", "") + "/Parent"
                Case 2
                    optionPath = PanelTemplateManager.FindTemplatePathByFileName(Me.PanelPath, False).Replace(" ", "") + "/Child"
                Case 4
                    optionPath = PanelTemplateManager.FindTemplatePathByFileName(Me.PanelPath, False).Replace(" ", "") + "/Grandparent"
            End Select

            ' The option is always read for the Large device size, whatever the panel's DeviceSize
            ' is.
            Return AppInfoSettings.Current.GetPageOptionValue(optionname, optionPath, Cdf.Constants.DeviceSizeEnum.Large)

        End Function

#End Region

#Region " Initialise Fields "
        ''' <summary>
        ''' Builds one field value per record field and one label per field value. The label is
        ''' reused from the record when one exists for the panel's table and field, and generated
        ''' otherwise.
        ''' </summary>
        Friend Sub InitialiseFields(ByVal recInfo As DesignerUI.PageBuilder.RecordInfo, ByVal pgDef As PageDefinition, ByVal compDef As Cdf.ComponentDefinition, ByVal deviceSize As GalvaVik.Designer.Cdf.Constants.DeviceSizeEnum)

            ' A missing record leaves FieldLabels, FieldValues and HasColumnHeaders unchanged.
            If IsNothing(recInfo) Then
                Return
            End If

            Dim FieldLabelList As New ArrayList
            Dim FieldValueList As New ArrayList

            '  Iterate through all the fieldcolumns
            If recInfo.GetFieldValuesArray.Count() <> 0 Then
                ' Fields are read by index, so the output order follows the record's field order.
                ' Nothing entries are skipped and produce no label.
                For i As Integer = 0 To recInfo.GetFieldValuesArray.Count() - 1
                    Dim fldInfo As DesignerUI.PageBuilder.FieldValueInfo = recInfo.GetFieldValueByIndex(i)
                    If Not fldInfo Is Nothing Then

                        Dim fieldLabel As New GalvaVik.Designer.FieldValueControl
                        Dim schemaMgr As New SchemaManager(ApplicationFunctions.GetApplicationName())
                        Dim ptxTableDef As XmlTableDefinition = Nothing
                        Dim ptxColumnDef As ColumnDefinition = Nothing
                        If schemaMgr IsNot Nothing AndAlso recInfo IsNot Nothing Then
                            ' The record's alias is resolved for each field, the same way the main
                            ' Initialise resolves it.
                            ptxTableDef = schemaMgr.GetCurrentlyLinkedTableDefinition(recInfo.TableAlias)

                        End If
                        If ptxTableDef IsNot Nothing Then
                            ptxColumnDef = ptxTableDef.GetColumnByAnyName(fldInfo.FieldName)
                        End If

                        ' The column type is filled only when the field resolves to a column of
                        ' the linked table.
                        If Not IsNothing(ptxColumnDef) Then fieldLabel.FieldColumnType = ptxColumnDef.Type

                        fieldLabel.FieldName = fldInfo.FieldName
                        ' These defaults hold unless the component definition has an entry named
                        ' after the field that overrides them.
                        fieldLabel.FieldValueStyle = "Literal"
                        fieldLabel.PopupDisplay = "Default"
                        fieldLabel.FieldMaxLength = "Default"

                        ' Record panels place values outside the item template, and every other
                        ' panel type places them inside it.
                        If PanelTemplateManager.IsRecordPanel(recInfo.PanelType) Then
                            fieldLabel.InsideItemTemplate = False
                        Else
                            fieldLabel.InsideItemTemplate = True
                        End If

                        fieldLabel.Name = fldInfo.Name
                        fieldLabel.ParentName = Me.Name

                        ' Values use the panel's TableName, not the record alias.
                        fieldLabel.TableName = Me.TableName

                        ' get options from syntax file(vb + id files) ang genghis file, compDef file
                        If compDef.IsCompositorExisting(fldInfo.Name) Then
                            ' The compositor's attributes replace the defaults set just above.
                            Dim fieldCompositor As ComponentAttributeGroup = compDef.GetCompositor(fldInfo.Name, False)

                            '-- get option values from compAttrGroup(from options file)
                            'option values should replace the default values read from the syntax file
                            If fieldCompositor.IsAttributePresent("FieldValueStyle") Then
                                ' FieldValueStyle is preferred, and FieldDisplayStyle is used only
                                ' when it is absent.
                                fieldLabel.FieldValueStyle = fieldCompositor.GetAttribute("FieldValueStyle", Nothing)
                            ElseIf fieldCompositor.IsAttributePresent("FieldDisplayStyle") Then
                                fieldLabel.FieldValueStyle = fieldCompositor.GetAttribute("FieldDisplayStyle", Nothing)
                            End If

                            If fieldCompositor.IsAttributePresent("PopupDisplay") Then
                                fieldLabel.PopupDisplay = fieldCompositor.GetAttribute("PopupDisplay", Nothing)
                            ElseIf fieldCompositor.IsAttributePresent("PopupDisplay") Then
                                fieldLabel.PopupDisplay = fieldCompositor.GetAttribute("PopupDisplay", Nothing)
                            End If

                            If fieldCompositor.IsAttributePresent("FieldMaxLength") Then
                                fieldLabel.FieldMaxLength = fieldCompositor.GetAttribute("FieldMaxLength", Nothing)
                            ElseIf fieldCompositor.IsAttributePresent("FieldMaxLength") Then
                                fieldLabel.FieldMaxLength = fieldCompositor.GetAttribute("FieldMaxLength", Nothing)
                            End If

                            ' get values from option file
                            If fieldCompositor.IsPropertyExists("RedirectURL", False) Then
                                ' The redirect target comes only from a property named
                                ' RedirectURL.
                                fieldLabel.RedirectURL = fieldCompositor.GetPropertyString("RedirectURL", False, Nothing)
                                ' Consumer objects may have been removed when table and querystring were removed
                                ' leave only RediretcURL in path
                                If fieldLabel.RedirectURL IsNot Nothing AndAlso fieldLabel.RedirectURL.Trim <> "" Then
                                    Dim temppath As String = fieldLabel.RedirectURL
                                    ' Anything from the first "?" onward is removed. Example:
                                    ' "Detail.aspx?Id=5" becomes "Detail.aspx", while a URL
                                    ' without "?" is kept whole.
                                    Dim queryIndex As Integer = temppath.IndexOf("?")
                                    If queryIndex >= 0 Then
                                        fieldLabel.RedirectURL = temppath.Remove(queryIndex)
                                    End If
                                End If
                            End If

                            ' finish getting info from compDef file
                        End If

                        FieldValueList.Add(fieldLabel)

                        ' The label is looked up with the panel's TableName and the field name.
                        ' When there is none, a label named from GetVbName of the field plus
                        ' "Label" is made unique through the page definition.
                        Dim lblInfo As DesignerUI.PageBuilder.FieldLabelInfo = recInfo.GetFieldLabel(Me.TableName, fldInfo.FieldName)
                        If Not lblInfo Is Nothing Then
                            Dim fieldLabel2 As New GalvaVik.Designer.FieldLabelControl
                            fieldLabel2.FieldName = lblInfo.FieldName
                            fieldLabel2.Hyperlink = lblInfo.Hyperlink
                            fieldLabel2.OrderSort = lblInfo.OrderSort
                            fieldLabel2.Name = lblInfo.Name
                            fieldLabel2.ParentName = Me.Name
                            fieldLabel2.TableName = Me.TableName
                            FieldLabelList.Add(fieldLabel2)
                        Else
                            Dim fieldLabel2 As New GalvaVik.Designer.FieldLabelControl
                            fieldLabel2.FieldName = fldInfo.FieldName
                            fieldLabel2.Hyperlink = False
                            fieldLabel2.OrderSort = False
                            fieldLabel2.Name = pgDef.GetUniqueName(BaseClasses.Data.BaseColumn.GetVbName(fldInfo.FieldName + "Label"), True)
                            fieldLabel2.ParentName = Me.Name
                            fieldLabel2.TableName = Me.TableName
                            FieldLabelList.Add(fieldLabel2)
                        End If

                    End If
                Next
                ' Any label turns on column headers, and no labels turn them off.
                If FieldLabelList.Count() > 0 Then
                    Me.FieldLabels = CType(FieldLabelList.ToArray(GetType(GalvaVik.Designer.FieldLabelControl)), GalvaVik.Designer.FieldLabelControl())
                    Me.HasColumnHeaders = True
                Else
                    Me.HasColumnHeaders = False
                End If

                ' An empty list leaves the previous FieldValues in place.
                If FieldValueList.Count() <> 0 Then
                    Me.FieldValues = CType(FieldValueList.ToArray(GetType(GalvaVik.Designer.FieldValueControl)), GalvaVik.Designer.FieldValueControl())
                End If
            End If
        End Sub

        ''' <summary>
        ''' Passes the style name to SharedUtils and returns its answer.
        ''' </summary>
        Private Function DoFieldLabelsGoInRepeater(ByVal styleText As String) As Boolean
            Return SharedUtils.DoFieldLabelsGoInRepeater(styleText)
        End Function

        ''' <summary>
        ''' Passes the style name to AppWizardUtils and returns its answer.
        ''' </summary>
        Private Function ShouldGenerateOrderSort(ByVal styleText As String) As Boolean
            Return AppWizardUtils.ShouldGenerateOrderSort(styleText)
        End Function

        ' nested panels is the entire reverse from nested tables actually
        Friend Sub InitialiseFields(ByVal collst As ArrayList, ByVal pgDef As PageDefinition, ByVal panelPrototype As PanelControl, _
                                    ByVal AppInfoOptionPath As String, ByVal schemaMgr As SchemaManager, _
                                    ByVal deviceSize As GalvaVik.Designer.Cdf.Constants.DeviceSizeEnum, Optional ByVal useProtoFlg As Boolean = True)

            ' Nothing and empty column lists both return before anything is changed.
            If IsNothing(collst) Then
                Return
            End If
            If collst.Count() = 0 Then
                Return
            End If
            ' When the prototype is in use, it must carry at least one label. Otherwise nothing is
            ' built.
            If useProtoFlg Then
                If IsNothing(panelPrototype.FieldLabels) Then
                    Return
                End If
                If panelPrototype.FieldLabels.Length = 0 Then
                    Return
                End If
            End If
            Dim FieldLabelList As New ArrayList
            Dim FieldValueList As New ArrayList

            '  Prototypical elements [there is only one of these]
            '------------------------------
            Dim fieldLabelPrototypeElement As GalvaVik.Designer.FieldLabelControl
            Dim FieldValuePrototypeElement As GalvaVik.Designer.FieldValueControl
            If useProtoFlg Then
                ' Only the first prototype label and the first prototype value serve as templates
                ' for every new column. The prototype must also have a field value at index 0.
                fieldLabelPrototypeElement = panelPrototype.FieldLabels(0)
                FieldValuePrototypeElement = panelPrototype.FieldValues(0)
            End If

            ' skip fieldlabels
            If Not SharedUtils.IsModernFamily AndAlso StringUtils.InvariantUCase(Me.PanelType).Equals(StringUtils.InvariantUCase("Show Gallery")) Then
                ' Non-modern galleries get NumberOfColumns blank "&nbsp;" labels instead of one
                ' per column, all on the first column's table. Example: 3 columns give three
                ' blanks.
                Dim fieldInfo As ColumnDefinition = DirectCast(collst(0), ColumnDefinition)
                For iCount As Integer = 1 To CInt(NumberOfColumns)
                    Dim fieldLabel As New GalvaVik.Designer.FieldLabelControl
                    fieldLabel.FieldName = ""
                    fieldLabel.Hyperlink = False
                    fieldLabel.OrderSort = False
                    fieldLabel.TableName = fieldInfo.TableDef.TableName
                    fieldLabel.Name = "&nbsp;"
                    FieldLabelList.Add(fieldLabel)
                Next
            ElseIf HasColumnHeaders Then

                '  Actual FieldLabel elements
                '---------------------------
                Dim isMobilePanel As Boolean = SharedUtils.IsModernFamily
                ' Existing labels are reused by matching field and table name, and new ones are
                ' built only for columns without a match.
                If FieldLabels IsNot Nothing Then
                    For Each fieldInfo As ColumnDefinition In collst
                        Dim prototypeFldIndex As Integer = 0
                        Dim found As Boolean = False
                        While prototypeFldIndex < FieldLabels.Length
                            Dim fldLabel As GalvaVik.Designer.FieldLabelControl = FieldLabels(prototypeFldIndex)
                            ' If user unchecks the sort or hyperlink option in the popup menu then 
                            ' the option is changed in designed proto type and should not show up in the added record panel.
                            ' order sort NOT supported for mobile
                            If Not (fldLabel.Hyperlink Or fldLabel.OrderSort) OrElse Not isMobilePanel Then
                                ' On modern-family panels a label with Hyperlink or OrderSort set
                                ' is never reused, so a fresh label replaces it. Other panels
                                ' reuse any matching label.
                                If fldLabel.FieldName.Equals(fieldInfo.UniqueName) AndAlso fldLabel.TableName.Equals(fieldInfo.TableDef.TableName) Then
                                    FieldLabelList.Add(fldLabel)
                                    found = True
                                    Exit While
                                End If
                            End If
                            prototypeFldIndex += 1
                        End While
                        If Not found Then
                            ' On mobile panels whose labels go in the repeater, image columns get
                            ' no label at all.
                            If fieldInfo.Type = "Image" Then
                                If isMobilePanel AndAlso DoFieldLabelsGoInRepeater(panelPrototype.StyleName.ToString) Then
                                    Continue For
                                End If
                            End If

                            Dim fieldLabel As New GalvaVik.Designer.FieldLabelControl()
                            ' HasSortableColumn is saved, forced to False for mobile while
                            ' FieldLabelControl.Initialise runs with Me, and restored afterwards.
                            Dim isHLinkCopySetting As Boolean = HasSortableColumn
                            If isMobilePanel Then
                                HasSortableColumn = False
                            End If
                            fieldLabel.Initialise(fieldInfo, Me, pgDef, fieldLabelPrototypeElement, useProtoFlg, True)

                            ' Repeater styles put the new label inside the item template.
                            If SharedUtils.DoFieldLabelsGoInRepeater(panelPrototype.StyleName.ToString) Then
                                fieldLabel.InsideItemTemplate = True
                            End If
                            FieldLabelList.Add(fieldLabel)

                            HasSortableColumn = isHLinkCopySetting
                        End If

                    Next

                    ' in deviceLarge, table panel generate label header according to repeater zone only
                    If PanelTemplateManager.IsTablePanel(panelPrototype.PanelType) AndAlso (SharedUtils.DoFieldLabelsGoInRepeater(panelPrototype.StyleName.ToString) OrElse panelPrototype.DeviceSizeEnum = DeviceSizeEnum.Small) Then
                        'Placing horizontal FieldLabels under normal order
                        If panelPrototype.DeviceSizeEnum = DeviceSizeEnum.Small Then
                            'Placing vertical FieldLabels reverse order
                            PageDefinitionPopulator.SortFieldLabelList(FieldLabelList, 1)
                        Else
                            ' Mode 2 is used for large-device repeater labels. Small devices use
                            ' mode 1 instead.
                            PageDefinitionPopulator.SortFieldLabelList(FieldLabelList, 2)
                        End If
                    End If
                Else
                    '  Regular column/RcdFldValInfo
                    '-----------------------------
                    For Each fieldInfo As ColumnDefinition In collst

                        ' With no existing labels, every column gets a new label built from the
                        ' prototype.
                        Dim pgFieldLabel As New GalvaVik.Designer.FieldLabelControl
                        pgFieldLabel.Initialise(fieldInfo, Me, pgDef, fieldLabelPrototypeElement, useProtoFlg, True)

                        FieldLabelList.Add(pgFieldLabel)
                    Next
                End If
            End If

            '  Actual FieldValue elements
            '---------------------------
            Dim fieldValueList1 As New ArrayList
            ' The first list collects the file companion field names of reused values. Both lists
            ' go to every new value's Initialise.
            Dim fieldValueList2 As New ArrayList
            ' Existing values are reused by field and table name, and new ones are built only for
            ' columns with no match.
            If FieldValues IsNot Nothing Then
                For Each fieldInfo As ColumnDefinition In collst

                    Dim prototypeFldIndex As Integer = 0
                    Dim found As Boolean = False
                    While prototypeFldIndex < FieldValues.Length
                        Dim fldValue As GalvaVik.Designer.FieldValueControl = FieldValues(prototypeFldIndex)

                        ' A reused value is the same object, so later style changes also apply to
                        ' the panel's existing values.
                        If fldValue.FieldName.Equals(fieldInfo.UniqueName) AndAlso fldValue.TableName.Equals(fieldInfo.TableDef.TableName) Then
                            FieldValueList.Add(fldValue)

                            If Not (fldValue.FileCompanionFldName Is Nothing) AndAlso fldValue.FileCompanionFldName.Trim <> "" Then
                                fieldValueList1.Add(fldValue.FileCompanionFldName)
                            End If

                            found = True
                            Exit While
                        Else
                            ' A match in ListOfFieldsInCustomProperty marks the column as found
                            ' without adding it, but scanning continues, so a later FieldValues
                            ' entry can still add the value.
                            If Not IsNothing(Me.ListOfFieldsInCustomProperty) Then
                                For Each fldValue2 As GalvaVik.Designer.FieldValueControl In Me.ListOfFieldsInCustomProperty
                                    If fldValue2.FieldName.Equals(fieldInfo.UniqueName) AndAlso fldValue2.TableName.Equals(fieldInfo.TableDef.TableName) Then
                                        found = True
                                        Exit For
                                    End If
                                Next
                            End If
                        End If

                        prototypeFldIndex += 1
                    End While

                    ' if fieldValue is already found in ListInCustomProperty(need to show image), don't initialise fldvalue from prototype
                    If Not found Then
                        ' Built from the prototype value with both companion lists, the option
                        ' path and the schema manager.
                        Dim fieldValue As New GalvaVik.Designer.FieldValueControl
                        fieldValue.Initialise(fieldInfo, Me, pgDef, FieldValuePrototypeElement, fieldValueList1, fieldValueList2, AppInfoOptionPath, schemaMgr, useProtoFlg, True)

                        ' Add the field value here
                        FieldValueList.Add(fieldValue)
                    End If

                Next

            Else

                '  Regular column/RcdFldValInfo
                '-----------------------------
                For Each fieldInfo As ColumnDefinition In collst

                    ' Without existing values, every column gets a new value from the prototype.
                    Dim fieldValue As New GalvaVik.Designer.FieldValueControl
                    fieldValue.Initialise(fieldInfo, Me, pgDef, FieldValuePrototypeElement, fieldValueList1, fieldValueList2, AppInfoOptionPath, schemaMgr, useProtoFlg, True)
                    ' Add the field value here
                    FieldValueList.Add(fieldValue)
                Next

            End If

            ' Add the fieldlabels and values to the lists
            If PanelTemplateManager.IsTablePanel(Me.PanelType) Then
                ' Table panels keep labels only while headers are on. Otherwise they clear both
                ' the labels and the headers flag.
                If FieldLabelList.Count() <> 0 AndAlso HasColumnHeaders Then
                    Me.FieldLabels = CType(FieldLabelList.ToArray(GetType(GalvaVik.Designer.FieldLabelControl)), GalvaVik.Designer.FieldLabelControl())
                Else
                    Me.HasColumnHeaders = False
                    Me.FieldLabels = CType(New ArrayList().ToArray(GetType(GalvaVik.Designer.FieldLabelControl)), GalvaVik.Designer.FieldLabelControl())
                End If
            Else
                ' In non-table panels the "No Labels" style gives an empty label array, and every
                ' other style keeps all built labels.
                If Me.PanelStyle <> "No Labels" Then
                    Me.FieldLabels = CType(FieldLabelList.ToArray(GetType(GalvaVik.Designer.FieldLabelControl)), GalvaVik.Designer.FieldLabelControl())
                Else
                    ' empty fieldlabel list(no labels)
                    Me.FieldLabels = CType(New ArrayList().ToArray(GetType(GalvaVik.Designer.FieldLabelControl)), GalvaVik.Designer.FieldLabelControl())
                End If
            End If

            ' to make sure only 1 image & 1 label displayed in tmd td no header pnl small device
            If Not FieldValues Is Nothing Then
                ' On small devices with a table prototype, every Label value first becomes
                ' Literal. Then up to two name-bearing literals become Labels, or if none is found
                ' before a plain literal, that literal alone. Example: Photo (Image), Code and
                ' ProductName leave Code as the only Label.
                If deviceSize = DeviceSizeEnum.Small AndAlso PanelTemplateManager.IsTablePanel(panelPrototype.PanelType) Then
                    Dim continuousLableNum As Integer = 0
                    For Each field As FieldValueControl In FieldValueList
                        Select Case field.FieldValueStyle
                            Case "Image"
                                Continue For
                            Case "ImageButton"
                                Continue For
                            Case "Label"
                                field.FieldValueStyle = "Literal"
                            Case Else
                        End Select
                    Next

                    For Each field As FieldValueControl In FieldValueList
                        ' The loop stops once two labels exist, so at most two fields end up as
                        ' Labels.
                        If continuousLableNum >= 2 Then Exit For
                        Select Case field.FieldValueStyle
                            Case "Image"
                                Continue For
                            Case "ImageButton"
                                Continue For
                            Case "Literal"
                                ' Only the exact forms "name", "Name" and "NAME" are matched.
                                ' Example: ProductName matches and becomes a Label.
                                If field.FieldName.IndexOf("name") >= 0 OrElse _
                                   field.FieldName.IndexOf("Name") >= 0 OrElse _
                                   field.FieldName.IndexOf("NAME") >= 0 Then
                                    field.FieldValueStyle = "Label"
                                    continuousLableNum += 1
                                    Continue For
                                End If
                                ' A plain literal is promoted only when no label exists yet, and
                                ' then the loop stops. After a name label, plain literals stay
                                ' Literal.
                                If continuousLableNum = 0 Then
                                    field.FieldValueStyle = "Label"
                                    Exit For
                                End If
                            Case "Label"
                            Case Else
                        End Select
                    Next
                End If
            End If
            ' An empty list keeps the previous FieldValues. Otherwise the built list replaces them
            ' in column order.
            If FieldValueList.Count() <> 0 Then
                Me.FieldValues = CType(FieldValueList.ToArray(GetType(GalvaVik.Designer.FieldValueControl)), GalvaVik.Designer.FieldValueControl())
            End If
        End Sub

#End Region

    End Class

End Namespace
