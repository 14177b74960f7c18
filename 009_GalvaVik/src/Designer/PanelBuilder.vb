' Builds panel output from an HTML template. Each builder parses the template file or its
' in-memory content with FastImlParser and turns the parse tree into an XmlNode through
' LanrodexXmlSerializer. It keeps that node as RootNode, together with a namespace manager that
' maps the GEN prefix. Every construction path ends in the four-argument Initialize, which also
' stores the PanelProperties and creates a PanelBinder for the component definition. The constants
' supply the tag names, suffixes, command names, resource keys and image paths the builder works
' with. GetHTML with only a device size forwards to its Hashtable overload and passes no table.
Imports System.Xml
Imports System.Collections
Imports System.Collections.Generic
Imports BaseClasses.Utils
Imports ElementsByTagNameEnumerator = System.Collections.IEnumerator

Namespace Designer
Partial Friend Class PanelBuilder

#Region "Constants"

    ''' <summary>
    ''' Prefix bound to LanrodexXmlSerializer.NameSpaceUri in every namespace manager built below. XPath
    ''' queries over the template must use "GEN:" for that namespace to resolve.
    ''' </summary>
    Friend Const ImlNameSpace As String = "GEN"

    'Request Tag names for predefined components

    ' Workareas
    Friend Const ComponentNameRecord          As String = "RecordControl"
    Friend Const ComponentNameRecordForEach   As String = "RecordForEach"
    Friend Const ComponentNameOneToMany       As String = "OneToManyTable"

    'Table
    Friend Const ComponentNameTableIcon       As String = "TableIcon"
    Friend Const ComponentNameTableTitle      As String = "TableTitle"
    Friend Const ComponentNameButtonBar       As String = "ButtonBar"
    Friend Const ComponentNameButtonBarForEach As String = "ButtonBarForEach"
    Friend Const ComponentNameFieldFilterBar  As String = "FieldFilterBar"
    Friend Const ComponentNameTable           As String = "TableControl"
    ''' <summary>
    ''' Holds the same text as ComponentNamePanelButton, so a string comparison against either
    ''' constant matches the same "Button" name.
    ''' </summary>
    Friend Const ComponentNameButton          As String = "Button"

    Friend Const ComponentNameTableHeaderForEach    As String = "HeaderRowForEach"
    ''' <summary>
    ''' The item template constants use the name "RecordRow", which is also the text of
    ''' ComponentNameItemTemplateSuffix further down.
    ''' </summary>
    Friend Const ComponentNameItemTemplate          As String = "RecordRow"
    Friend Const ComponentNameHeaderRow             As String = "HeaderRow"
    Friend Const ComponentNameItemTemplateForEach   As String = "RecordRowForEach"
    Friend Const ComponentNameRecordRowEditButton   As String = "RecordRowEditButton"
    Friend Const ComponentNameRecordRowDeleteButton As String = "RecordRowDeleteButton"
    Friend Const ComponentNameRecordRowViewButton   As String = "RecordRowViewButton"
    Friend Const ComponentNameRecordRowCopyButton   As String = "RecordRowCopyButton"
    Friend Const ComponentNameRecordRowSelection    As String = "SelectRow"
    Friend Const ComponentNamePageTotalRow          As String = "PageTotalRow"
    Friend Const ComponentNameGrandTotalRow         As String = "GrandTotalRow"
    Friend Const ComponentNamePageTotal             As String = "PageTotal"
    Friend Const ComponentNameGrandTotal            As String = "GrandTotal"

    'Page
    Friend Const ComponentNameLogo              As String = "Logo"
    Friend Const ComponentNameCopyright         As String = "Copyright"

    'Record
    Friend Const ComponentNameFieldLabel        As String = "FieldLabel"
    Friend Const ComponentNameFieldValue        As String = "FieldValue"
    Friend Const ComponentNameFieldValueStyle   As String = "FieldValueStyle"
    Friend Const ComponentNamePopupDisplay      As String = "PopupDisplay"
    Friend Const ComponentNameFieldMaxLength    As String = "FieldMaxLength"
    Friend Const ComponentNameRecordFieldValueLabel  As String = "FieldValueLabel"
    ''' <summary>
    ''' Same text as ComponentNameFieldValue, so the two constants cannot be told apart by value.
    ''' </summary>
    Friend Const ComponentNameRecordFieldValue   As String = "FieldValue"
    Friend Const ComponentNameTableFieldValue   As String = "TableFieldValue"

    'Dialog
    Friend Const ComponentNameDialogIcon        As String = "DialogIcon"
    Friend Const ComponentNameDialogTitle       As String = "DialogTitle"
    Friend Const ComponentNamePageButtonsGroup  As String = "PageButtons"
    Friend Const ComponentNameOkButton          As String = "OKButton"
    Friend Const ComponentNameForgetSignInButton As String = "ForgetSignInButton"
    Friend Const ComponentNameRecordSaveButton  As String = "SaveButton"
    Friend Const ComponentNameCancelButton      As String = "CancelButton"
    Friend Const ComponentNamePrintButton       As String = "PrintButton"

    'Search
    Friend Const ComponentNameSearch            As String = "Search"
    Friend Const ComponentNamePanelButton       As String = "Button"
    Friend Const ComponentNamePanelSearchArea   As String = "SearchArea"

    Friend Const ComponentNameFieldFilter       As String = "FieldFilter"
    Friend Const ComponentNameFieldFilterLabel  As String = "FieldFilterLabel"
    Friend Const ComponentNameCategoryFilter    As String = "CategoryFilter"
    Friend Const ComponentNameCategoryGroup     As String = "CategoryGroup"
    Friend Const ComponentNameSearchGroup       As String = "Filters"

    Friend Const ComponentNameOrderSortName     As String = "OrderSort"
    Friend Const ComponentNameSortByLabelName   As String = "SortByLabel"
    Friend Const ComponentNameSearchArea        As String = "SearchText"
    Friend Const ComponentNameSearchButton      As String = "SearchButton"
    Friend Const ComponentNameSearchCaptureBegin As String = "SearchButtonBegin"
    ''' <summary>
    ''' Begin/End name pairs like these two also exist for the filter button and for the save,
    ''' cancel, print and OK buttons further down.
    ''' </summary>
    Friend Const ComponentNameSearchCaptureEnd As String = "SearchButtonEnd"

    'Pagination
    Friend Const ComponentNamePagination As String = "Pagination"
    Friend Const ComponentNamePaginationCurrentPage As String = "CurrentPage"
    Friend Const ComponentNamePaginationFirstPage As String = "FirstPage"
    Friend Const ComponentNamePaginationLastPage As String = "LastPage"
    Friend Const ComponentNamePaginationNextPage As String = "NextPage"
    Friend Const ComponentNamePaginationPageSize As String = "PageSize"
    Friend Const ComponentNamePaginationPreviousPage As String = "PreviousPage"
    Friend Const ComponentNamePaginationTotalPages As String = "TotalPages"
    ''' <summary>
    ''' The four pagination button names repeat the values of the FirstPage, LastPage, NextPage and
    ''' PreviousPage field names above and of the pagination command names below, so comparing
    ''' strings cannot tell these roles apart.
    ''' </summary>
    Friend Const ComponentNamePaginationFirstPageButton As String = "FirstPage"
    Friend Const ComponentNamePaginationLastPageButton As String = "LastPage"
    Friend Const ComponentNamePaginationNextPageButton As String = "NextPage"
    Friend Const ComponentNamePaginationPreviousPageButton As String = "PreviousPage"
    ''' <summary>
    ''' Unlike the other pagination buttons, this name differs from its field counterpart
    ''' ComponentNamePaginationPageSize ("PageSize"), so the page-size field and its button keep
    ''' distinct names.
    ''' </summary>
    Friend Const ComponentNamePaginationPageSizeButton As String = "PageSizeButton"

    Friend Const ComponentNameNewButton         As String = "New"
    Friend Const ComponentNameAddButton         As String = "Add"
    Friend Const ComponentNameEditButton        As String = "Edit"
    Friend Const ComponentNameCopyButton        As String = "Copy"
    Friend Const ComponentNameViewButton        As String = "View"
    Friend Const ComponentNameShowButton        As String = "Show"
    Friend Const ComponentNameSelectionButton   As String = "Selection"
    Friend Const ComponentNameDeleteButton      As String = "Delete"
    Friend Const ComponentNameSaveButton        As String = "Save"
    Friend Const ComponentNamePDFButton         As String = "PDF"
    Friend Const ComponentNameExportExcelButton   As String = "ExportExcel"
    Friend Const ComponentNameExportButton      As String = "Export"
    Friend Const ComponentNameImportButton      As String = "Import"
    Friend Const ComponentNameRefreshButton     As String = "Refresh"
    Friend Const ComponentNameResetButton       As String = "Reset"

    'Menu
    Friend Const ComponentNameMenuHorizantal    As String = "Menu"
    Friend Const ComponentNameMenuVertical      As String = "MenuV"
    Friend Const ComponentNameMenuForEach       As String = "MenuTabs"
    Friend Const ComponentNameMenuItem          As String = "MenuItem"
    ''' <summary>
    ''' MenuItem followed by HighlightedMenuItemTrailingName ("Hilited") gives exactly this name,
    ''' "MenuItemHilited".
    ''' </summary>
    Friend Const ComponentNameMenuItemHighlighted As String = "MenuItemHilited"

    Friend Const ComponentNameAlignTableFieldValue As String = "AlignTableFieldValue"

    'Fixed
    Friend Const ComponentNameFooter            As String = "PageFooter"
    Friend Const ComponentNameHeader            As String = "PageHeader"
    Friend Const ComponentNameSkipNavigationLink As String = "SkipNavigationLinks"

    'Total
    Friend Const ComponentNamePageTotalGroup As String = "PageTotalGroup"
    Friend Const ComponentNameGrandTotalGroup As String = "GrandTotalGroup"

    'Security
    Friend Const ComponentNameSignIn            As String = "SignInControl"

    Friend Const ComponentNameSignOutMessage    As String = "SignOutMessage"

    'Filter
    Friend Const ComponentNameFilterButton As String = "FilterButton"
    Friend Const ComponentNameFilterSortByField As String = "SortBy"
    Friend Const ComponentNameFilterCaptureBegin As String = "FilterButtonBegin"
    Friend Const ComponentNameFilterCaptureEnd As String = "FilterButtonEnd"

    'Get Append Suffix for each component
    Friend Const ComponentNameFieldLabelSuffix  As String = "Label"
    Friend Const ComponentNameFieldValueSuffix  As String = ""
    Friend Const ComponentNameTableTitleSuffix  As String = "Title"
    Friend Const ComponentNameButtonBarSuffix  As String = "ButtonBar"
    Friend Const ComponentNameSearchGroupSuffix As String = "Search"
    Friend Const ComponentNameFieldFilterBarSuffix  As String = "FilterBar"
    Friend Const ComponentNameFilterButtonSuffix As String = "FilterButton"
    Friend Const ComponentNameCategoryGroupSuffix As String = "Category"

    Friend Const ComponentNamePaginationSuffix As String = "Pagination"
    Friend Const ComponentNameTableSuffix   As String = "Table"


    Friend Const ComponentNameButtonSuffix      As String = "Button"

    Friend Const ComponentNameFilterSuffix      As String = "Filter"
    Friend Const ComponentNameFilterGroupSuffix As String = "DropDownFilters"

    'DataGrid Group
    Friend Const ComponentNameDataGridGroupSuffix As String = "Fields"

    'Header
    Friend Const ComponentNamePanelHeaderSuffix As String = "Header"

    'Regions
    Friend Const ComponentNamePanelHeaderMobileSuffix As String = "Header"
    ''' <summary>
    ''' The mobile header suffix repeats the desktop "Header". The icon, collapsible region, panel
    ''' extender and panel suffixes below each have a separate Mobile form.
    ''' </summary>
    Friend Const ComponentNameIconSuffix        As String = "Icon"
    Friend Const ComponentNameIconMobileSuffix  As String = "IconMobile"
    Friend Const ComponentNameTitleRegionSuffix As String = "TitleRegion"
    Friend Const ComponentNameCollapsibleRegionSuffix As String = "CollapsibleRegion"
    Friend Const ComponentNameCollapsibleRegionMobileSuffix As String = "CollapsibleRegionMobile"
    Friend Const ComponentNamePanelExtenderSuffix As String = "PanelExtender"
    Friend Const ComponentNamePanelExtenderMobileSuffix As String = "PanelExtenderMobile"
    Friend Const ComponentNamePanelCollapsibleGroupSuffix As String = "Panel"
    Friend Const ComponentNamePanelCollapsibleGroupMobileSuffix As String = "PanelMobile"

    'Category
    Friend Const ComponentNameCategoryFilterSuffix As String = "CategoryFilter"
    Friend Const ComponentNameSearchSuffix As String = "Search"
    Friend Const ComponentNameSearchButtonSuffix As String = "SearchButton"
    Friend Const ComponentNameSearchForTextSuffix As String = "SearchLabel"
    Friend Const ComponentNameItemTemplateSuffix As String = "RecordRow"

    'Align
    Friend Const ComponentNameAlignSuffix As String = "Align"

    'Total Field
    Friend Const ComponentNamePageTotalSuffix As String = "PageTotal"
    Friend Const ComponentNameGrandTotalSuffix As String = "GrandTotal"
    ''' <summary>
    ''' The group suffixes repeat the text of the PageTotal and GrandTotal field suffixes above, so
    ''' a name built with either ends the same way.
    ''' </summary>
    Friend Const ComponentNamePageTotalGroupSuffix As String = "PageTotal"
    Friend Const ComponentNameGrandTotalGroupSuffix As String = "GrandTotal"
    Friend Const ComponentNamePageTotalTextSuffix As String = "PageTotalLabel"
    Friend Const ComponentNameGrandTotalTextSuffix As String = "GrandTotalLabel"

    'Template
    Friend Const ComponentNameTemplate As String = "Template"

    ''' <summary>
    ''' "OneToManyTable" followed by "Panel" gives this name. Its suffix holds the same "TablePanel"
    ''' text as the table panel constants below.
    ''' </summary>
    Friend Const ComponentNameOneToManyPanel As String = "OneToManyTablePanel"
    Friend Const ComponentNameOneToManyPanelSuffix As String = "TablePanel"

    'Suffix name of the record group in a form
    Friend Const ComponentNameRecordGroup As String = "RecordGroup"
    Friend Const ComponentNameRecordGroupSuffix As String = "Panel"

    ' suffix name of record panel
    Friend Const ComponentNameRecordPanelGroup As String = "RecordPanel"
    ''' <summary>
    ''' Name and suffix hold identical text here and for the table panel below. For the record group
    ''' above, the name "RecordGroup" and suffix "Panel" differ.
    ''' </summary>
    Friend Const ComponentNameRecordPanelGroupSuffix As String = "RecordPanel"

    'Suffix name of the table group in a form
    Friend Const ComponentNameTablePanelGroup As String = "TablePanel"
    Friend Const ComponentNameTablePanelGroupSuffix As String = "TablePanel"

    'Total
    Friend Const ComponentNameTotalItems As String = "TotalItems"
    Friend Const ComponentNameTotalItemsText As String = "TotalItemsText"

    ' capture button suffix
    Friend Const ComponentNameCaptureSaveButtonBegin As String = "SaveButtonBegin"
    Friend Const ComponentNameCaptureSaveButtonEnd As String = "SaveButtonEnd"
    Friend Const ComponentNameCaptureCancelButtonBegin As String = "CancelButtonBegin"
    Friend Const ComponentNameCaptureCancelButtonEnd As String = "CancelButtonEnd"
    Friend Const ComponentNameCapturePrintButtonBegin As String = "PrintButtonBegin"
    Friend Const ComponentNameCapturePrintButtonEnd As String = "PrintButtonEnd"
    Friend Const ComponentNameCaptureOkButtonBegin As String = "OKButtonBegin"
    Friend Const ComponentNameCaptureOkButtonEnd As String = "OKButtonEnd"

    Friend Const ComponentNameToggleAll As String = "ToggleAll"

    Friend Const ComponentFromDateFilter As String = "From"
    Friend Const ComponentToDateFilter As String = "To"

    Friend Const ComponentRangeFilterText As String = "RangeFilterText"

    Friend Const ComponentSortBy As String = "DataReaderSortBy"
    Friend Const ComponentAlwaysSortBy As String = "DataReaderAlwaysSortBy"

    Friend Const ComponentHideDataUntilSearched As String = "HideDataUntilSearched"

    'Show Selected Filter Suffix
    Friend Const ComponentNameShowSelectedFilterSuffix As String = "ShowSelectedFilter"

    ''' <summary>
    ''' These values name component types rather than components. ComponentTypeTemplate holds the
    ''' same "Template" as ComponentNameTemplate.
    ''' </summary>
    Friend Const ComponentTypeTemplate As String = "Template"
    Friend Const ComponentTypeForEach As String = "ForEach"
    Friend Const ComponentTypeHeaderTemplate As String = "HeaderTemplate"
    Friend Const ComponentTypeItemTemplate As String = "ItemTemplate"
    Friend Const ComponentTypeFooterTemplate As String = "FooterTemplate"
    Friend Const ComponentTypeGroup As String = "Group"

    Friend Const ComponentAttributeCausesValidation As String = "CausesValidation"
    Friend Const ComponentAttributeCommandName As String = "CommandName"
    Friend Const ComponentAttributeCommandArgument As String = "CommandArgument"
    Friend Const ComponentAttributeConsumers As String = "Consumers"
    Friend Const ComponentAttributeRedirectURL As String = "RedirectURL"
    Friend Const ComponentAttributeRedirectArgument As String = "RedirectArgument"
    Friend Const ComponentAttributeButtonText As String = "Text"
    Friend Const ComponentAttributeImageURL As String = "ImageURL"
    Friend Const ComponentAttributeCssClass As String = "CssClass"
    Friend Const ComponentAttributeToolTip As String = "ToolTip"

    Friend Const ComponentAttributeInternalUseTableControl As String = "InternalUse:TableControl"

    'Common constants for button component
    Friend Const ButtonRedirectCommandName As String = "Redirect"
    Friend Const ButtonUpdateCommandName As String = "UpdateData"
    Friend Const ButtonAddCommandName As String = "AddRecord"
    Friend Const ButtonResetCommandName As String = "ResetData"
    Friend Const ButtonResetFilterCommandName As String = "ResetFilters"
    Friend Const ButtonDeleteCommandName As String = "DeleteRecord"
    Friend Const ButtonLoginCommmandName As String = "Login"
    Friend Const ButtonExportCommandName As String = "ExportData"
    Friend Const ButtonExportExcelCommandName As String = "ExportDataExcel"
    Friend Const ButtonReportCommanName As String = "ReportData"
    Friend Const ButtonExpandCollapseRowCommandName As String = "ExpandCollapseRow"
    Friend Const ButtonUpdatePanelsCommandName As String = "UpdatePanels"
    Friend Const ButtonSearchCommandName As String = "Search"
    Friend Const ButtonDeleteCommandArgument As String = "DeleteOnUpdate"

    'Pagination Command Name
    Friend Const FirstPageCommandName As String = "FirstPage"
    Friend Const LastPageCommandName As String = "LastPage"
    Friend Const NextPageCommandName As String = "NextPage"
    Friend Const PreviousPageCommandName As String = "PreviousPage"
    Friend Const PageSizeCommandName As String = "PageSize"

    'Common constants for consumer attribute
    Friend Const ParentPageConsumers As String = "page"
    Friend Const ParentRecordConsumers As String = "parent:record"
    Friend Const ParentTableConsumers As String = "parent:table"

    'Common constants for button redirect attribute
    Friend Const ButtonRedirectURL As String = "Back"
    ''' <summary>
    ''' "{PK}" has no numeric index, so passing this value to String.Format as a format string would
    ''' throw FormatException rather than leave the token in place.
    ''' </summary>
    Friend Const ButtonRedirectArgument As String = "{PK}"
    Friend Const ButtonRedirectArgumentUpdateData As String = "updatedata"

    ' pagination min and max
    Friend Const minPaginationValue As Integer = 1
    ''' <summary>
    ''' Inclusive bounds together with minPaginationValue: a check from 1 to 999 accepts both 1 and
    ''' 999 and rejects 0 and 1000.
    ''' </summary>
    Friend Const maxPaginationValue As Integer = 999

    'Resource prefixes and button texts
    Private Const ButtonResourcePrefix As String = "Btn:"
    ''' <summary>
    ''' Button keys start with "Btn:" and text keys with "Txt:". The constants below spell the
    ''' prefix out in full rather than concatenating these, so editing either prefix leaves them
    ''' unchanged.
    ''' </summary>
    Private Const TextResourcePrefix As String = "Txt:"
    Friend Const NewButtonText As String = "Btn:New"
    Friend Const AddButtonText As String = "Btn:Add"
    Friend Const EditButtonText As String = "Btn:Edit"
    Friend Const CopyButtonText As String = "Btn:Copy"
    Friend Const DeleteButtonText As String = "Btn:Delete"
    Friend Const ExportButtonText As String = "Btn:Export"
    Friend Const ExportExcelButtonText As String = "Btn:ExportExcel"
    Friend Const ReportButtonText As String = "Btn:PDF"
    Friend Const RefreshButtonText As String = "Btn:Refresh"
    Friend Const ResetButtonText As String = "Btn:Reset"
    Friend Const SaveButtonText As String = "Btn:Save"
    Friend Const PrintButtonText As String = "Btn:Print"
    Friend Const CancelButtonText As String = "Btn:Cancel"
    Friend Const OKButtonText As String = "Btn:OK"
    Friend Const GoButtonText As String = "Btn:Go"
    Friend Const SearchGoButtonText As String = "Btn:SearchGoButtonText"
    Friend Const SkiphyperLinkText As String = "Txt:SkipNavigation"

    'Pagination resources
    Friend Const FirstPageText As String = "Btn:FirstPage"
    Friend Const PreviousPageText As String = "Btn:PreviousPage"
    Friend Const NextPageText As String = "Btn:NextPage"
    Friend Const LastPageText As String = "Btn:LastPage"

    ''' <summary>
    ''' Tool tip keys use the "Txt:" prefix even when they belong to a button, as with
    ''' ForgetButtonToolTip beside the "Btn:" key ForgetButtonText.
    ''' </summary>
    Friend Const ForgetButtonText As String = "Btn:ForgetSignInButton"
    Friend Const EditRecordToolTip As String = "Txt:EditRecord"
    Friend Const ViewRecordToolTip As String = "Txt:ViewRecord"
    Friend Const DeleteRecordToolTip As String = "Txt:DeleteRecord"
    Friend Const CopyRecordToolTip As String = "Txt:CopyRecord"
    Friend Const ForgetButtonToolTip As String = "Txt:ForgetSignInButton"
    Friend Const ExpandCollapseRowToolTip As String = "Txt:ExpandCollapseRow"
    Friend Const UpdatePanelsToolTip As String = "Txt:UpdatePanels"

    Friend Const PageText As String = "Txt:Page"
    Friend Const OfText As String = "Txt:Of"

    Friend Const PageSizeText As String = "Txt:PageSize"
    Friend Const TotalItemsText As String = "Txt:TotalItems"

    'Common constants for paginaiton text field
    Friend Const ComponentNameSearchForText As String = "SearchforText"
    Friend Const ComponentNamePageTotalText As String = "PageTotalLabel"
    Friend Const ComponentNameGrandTotalText As String = "GrandTotalLabel"
    Friend Const ComponentNameCurrentPage As String = "CurrentPage"
    Friend Const ComponentNameToText As String = "ToText"
    Friend Const ComponentNameTotalPages As String = "TotalPages"
    Friend Const ComponentNamePageText As String = "PageText"
    Friend Const ComponentNameOfText As String = "OfText"
    Friend Const ComponentNamePageSize As String = "PageSize"
    Friend Const ComponentNamePageSizeText As String = "PageSizeText"

    ' PrintButton Place Holder Value 
    Friend Const PrintButtonPlaceHolder As String = "<!-- InsertPrintButtonHere -->"
    ''' <summary>
    ''' A table cell whose link calls a printPage() script function and shows the ButtonPrint image;
    ''' each doubled quote is a VB escape for one quote in the HTML. PrintButtonPlaceHolder is an
    ''' HTML comment, so output that still contains it renders nothing in its place.
    ''' </summary>
    Friend Const PrintButtonContent As String = "<td class=""dhpei""><a href=""javascript:printPage();""><img src=""../Images/ButtonPrint.gif"" alt="""" border=""0""></a></td>"

    ' rollover images in the buttons
    Friend Const NewButtonImageOver As String = "../Images/ButtonBarNewOver.gif"
    ''' <summary>
    ''' Each rollover path pairs with the plain image of the same button in the next group and
    ''' differs only by "Over" before ".gif", for example ButtonBarCSVExportOver.gif and
    ''' ButtonBarCSVExport.gif.
    ''' </summary>
    Friend Const AddButtonImageOver As String = "../Images/ButtonBarAddOver.gif"
    Friend Const EditButtonImageOver As String = "../Images/ButtonBarEditOver.gif"
    Friend Const CopyButtonImageOver As String = "../Images/ButtonBarCopyOver.gif"
    Friend Const DeleteButtonImageOver As String = "../Images/ButtonBarDeleteOver.gif"
    Friend Const ExportButtonImageOver As String = "../Images/ButtonBarCSVExportOver.gif"
    Friend Const ExportExcelButtonImageOver As String = "../Images/ButtonBarExcelExportOver.gif"
    Friend Const ReportButtonImageOver As String = "../Images/ButtonBarPDFExportOver.gif"
    Friend Const RefreshButtonImageOver As String = "../Images/ButtonBarRefreshOver.gif"
    Friend Const ResetButtonImageOver As String = "../Images/ButtonBarResetOver.gif"
    Friend Const SaveButtonImageOver As String = "../Images/ButtonBarSaveOver.gif"

    ' images in the buttons
    Friend Const NewButtonImage As String = "../Images/ButtonBarNew.gif"
    Friend Const AddButtonImage As String = "../Images/ButtonBarAdd.gif"
    Friend Const EditButtonImage As String = "../Images/ButtonBarEdit.gif"
    Friend Const CopyButtonImage As String = "../Images/ButtonBarCopy.gif"
    Friend Const DeleteButtonImage As String = "../Images/ButtonBarDelete.gif"
    Friend Const ExportButtonImage As String = "../Images/ButtonBarCSVExport.gif"
    Friend Const ExportExcelButtonImage As String = "../Images/ButtonBarExcelExport.gif"
    Friend Const ReportButtonImage As String = "../Images/ButtonBarPDFExport.gif"
    Friend Const RefreshButtonImage As String = "../Images/ButtonBarRefresh.gif"
    Friend Const ResetButtonImage As String = "../Images/ButtonBarReset.gif"
    Friend Const SaveButtonImage As String = "../Images/ButtonBarSave.gif"

    ' Images for the record row icons
    Friend Const EditIconPath As String = "../Images/icon_edit.gif"
    Friend Const ViewIconPath As String = "../Images/icon_view.gif"
    Friend Const DeleteIconPath As String = "../Images/icon_delete.gif"
    Friend Const CopyIconPath As String = "../Images/icon_copy.gif"
    Friend Const ExpandCollapseRowIconPath As String = "../Images/icon_expandcollapserow.gif"
    Friend Const UpdatePanelsIconPath As String = "../Images/icon_updatepanels.gif"

    ' Panel control naming nomenclature id
    Friend Const PanelControlName As String = "{0}-{1}"
    ''' <summary>
    ''' Composite format strings: PanelControlName with "Orders" and "Table" gives "Orders-Table",
    ''' while this one with the same arguments gives "Orders:Table".
    ''' </summary>
    Private Const PaginationControlName As String = "{0}:{1}"

    ' Hover Images for Pagination 
    Friend Const FirstButtonMouse As String = "../Images/ButtonBarFirst.gif"
    ''' <summary>
    ''' Unlike the rollover paths above, these hover image names carry no "Over" suffix.
    ''' </summary>
    Friend Const PreviousButtonMouse As String = "../Images/ButtonBarPrevious.gif"
    Friend Const NextButtonMouse As String = "../Images/ButtonBarNext.gif"
    Friend Const LastButtonMouse As String = "../Images/ButtonBarLast.gif"

    ' Header and description container constants in Search Tree
    Friend Const PathContainerCssClass As String = "{0}PathContainer:CssClass"
    ''' <summary>
    ''' {0} takes a leading name: formatting the first string with "Category" gives
    ''' "CategoryPathContainer:CssClass".
    ''' </summary>
    Friend Const SubcategoryContainerCssClass As String = "{0}SubcategoryContainer:CssClass"

    ' CssClass for pagination textboxes
    Friend Const PaginationPageSizeCssClass As String = "Pagination_Input"

    Friend Const CategoryPathCssClass As String = "category"
    Friend Const SubCategoryCssClass As String = "subcategory"

    'TextBox  attributes
    Friend Const TextBoxControlSize As String = "{0}TextBox:Size"
    ''' <summary>
    ''' Same pattern as the container class keys: formatting with "Search" yields
    ''' "SearchTextBox:Size" and "SearchTextBox:MaxLength".
    ''' </summary>
    Friend Const TextBoxControlMaxLength As String = "{0}TextBox:MaxLength"

    'MenuItemControl Css class 
    Friend Const MenuCssClass As String = "menu"
    Friend Const HighligtedMenuCssClass As String = "menu_on"
    Friend Const LinkButtonCssClass As String = "button_link"

    ' Menu items highlighted name suffix 
    Friend Const HighlightedMenuItemTrailingName As String = "Hilited"

    'skipNavigation elements
    Friend Const SkipNavigationLinkCssClass As String = "skipNavigationLinks"
    ''' <summary>
    ''' A fragment link: it moves to the element in the same page whose id or anchor name is
    ''' StartOfPageContent.
    ''' </summary>
    Friend Const SkipNavigationLinkUrl As String = "#StartOfPageContent"


    ' new,update and view,edit ,copyupdate page url constant
    Friend Const EditPageURLNonEditable As String = "../Shared/ConfigureSpecialEditRecord.aspx"
    Friend Const ViewPageURLNonViewable As String = "../Shared/ConfigureSpecialViewRecord.aspx"

    ''' <summary>
    ''' Relative URLs resolve against the requesting page's folder, so each "../Shared/" path, like
    ''' the "../Images/" paths above, points to a folder beside that one.
    ''' </summary>
    Friend Const NewPageRedirectURL As String = "../Shared/ConfigureAddRecord.aspx"
    Friend Const QuickAddPageRedirectURL As String = "../Shared/ConfigureAddRecordPopup.aspx"
    Friend Const EditPageRedirectURL As String = "../Shared/ConfigureEditRecord.aspx"
    Friend Const ViewPageRedirectURL As String = "../Shared/ConfigureViewRecord.aspx"
    Friend Const SelectorPageRedirectURL As String = "../Shared/ConfigureSelector.aspx"

    Friend Const SelectFileToImportRedirectURL As String = "../Shared/SelectFileToImport.aspx"

#End Region

#Region " Data Members "

    ' set of properties applicable only in this class
    Private _RootNode As XmlNode
    ''' <summary>
    ''' Every path that parses a template assigns a fresh instance before calling Visit, and the
    ''' node-taking constructor assigns one too.
    ''' </summary>
    Private _XmlSerializer As ImlParser.LanrodexXmlSerializer

    ''' <summary>
    ''' Built from the owner document's NameTable, so it belongs to one document. The final
    ''' Initialize rebuilds it whenever RootNode is set.
    ''' </summary>
    Private _NameSpaceMgr As XmlNamespaceManager

    ' stores the panel properties
    Private _PanelProps As PanelProperties

    ''' <summary>
    ''' The RecordInfo constructor assigns this before initializing. The constructors that take
    ''' PanelProperties directly leave it Nothing.
    ''' </summary>
    Private _recordInformation As DesignerUI.PageBuilder.RecordInfo

    ''' <summary>
    ''' Created anew for the component definition in every final Initialize call, and carries the
    ''' placeholder flag passed there.
    ''' </summary>
    Private _PanelBinderObj As PanelBinder

    ' hash table to keep track of control names used in panel builder
    Private _AccessedControlNamesTracker As New Hashtable(200, 0.75F)

    Private _RecordComponentName As String
    Private _TableComponentName As String

    ''' <summary>
    ''' Shared, so one value is common to all PanelBuilder instances in the application domain, and
    ''' it starts as Nothing.
    ''' </summary>
    Private Shared _tableDefinitionString As String = Nothing

#End Region

#Region " Properties "

    ''' <summary>
    ''' Holds the whole template, or only the element found for a template tag name when one was
    ''' given. It is set near the end of the final Initialize.
    ''' </summary>
    Private Property RootNode() As XmlNode
        Get
            Return _RootNode
        End Get
        Set(ByVal Value As XmlNode)
            _RootNode = Value
        End Set
    End Property

    Private Property XmlSerializer() As ImlParser.LanrodexXmlSerializer
        Get
            Return _XmlSerializer
        End Get
        Set(ByVal Value As ImlParser.LanrodexXmlSerializer)
            _XmlSerializer = Value
        End Set
    End Property


    Private Property NameSpaceMgr() As XmlNamespaceManager
        Get
            Return _NameSpaceMgr
        End Get
        Set(ByVal Value As XmlNamespaceManager)
            _NameSpaceMgr = Value
        End Set
    End Property

    ''' <summary>
    ''' Set first in the final Initialize. Its IsFirstPanel decides whether that method registers
    ''' the component's control names in UsedControlNames.
    ''' </summary>
    Private Property PanelProps() As PanelProperties
        Get
            Return _PanelProps
        End Get
        Set(ByVal Value As PanelProperties)
            _PanelProps = Value
        End Set
    End Property

    Friend ReadOnly Property RecordInformation() As DesignerUI.PageBuilder.RecordInfo
        Get
            Return _recordInformation
        End Get
    End Property

    Private Property PanelBinderObj() As PanelBinder
        Get
            Return _PanelBinderObj
        End Get
        Set(ByVal Value As PanelBinder)
            _PanelBinderObj = Value
        End Set
    End Property

    ''' <summary>
    ''' The backing Hashtable comes from the field initializer with capacity 200 and load factor
    ''' 0.75. Each instance therefore starts with its own empty table before any constructor body
    ''' runs, and the setter replaces it outright.
    ''' </summary>
    Private Property AccessedControlNamesTracker() As Hashtable
        Get
            Return _AccessedControlNamesTracker
        End Get
        Set(ByVal Value As Hashtable)
            _AccessedControlNamesTracker = Value
        End Set
    End Property

    Private Property RecordComponentName() As String
        Get
            Return _RecordComponentName
        End Get
        Set(ByVal Value As String)
            _RecordComponentName = Value
        End Set
    End Property

    Private Property TableComponentName() As String
        Get
            Return _TableComponentName
        End Get
        Set(ByVal Value As String)
            _TableComponentName = Value
        End Set
    End Property

#End Region

    ' constructor for the panel builder that does not require a table definition
    Friend Sub New(ByVal panelProperties As PanelProperties, ByVal cdf As Cdf.ComponentDefinition)
        ' Parses the whole template rather than a named sub-template, and marks the binder as not
        ' a placeholder.
        Initialize(panelProperties, cdf, False)
    End Sub

    ' constructor for panel builder uses a record info
    Friend Sub New(ByVal recInfo As DesignerUI.PageBuilder.RecordInfo, ByVal cdf As Cdf.ComponentDefinition, ByVal schemaMgr As SchemaManagement.SchemaManager)
        ' All four arguments are checked before anything is built, so a bad call throws
        ' ArgumentNullException without reading any template.
        If recInfo Is Nothing Then
            Throw New ArgumentNullException("recInfo")
        End If
        ' A missing TableDefinition is accepted when ParentRecord is set. The exception fires only
        ' when both are Nothing, and it reports TableDefinition as the parameter.
        If recInfo.TableDefinition Is Nothing AndAlso recInfo.ParentRecord Is Nothing Then
            Throw New ArgumentNullException("recInfo.TableDefinition")
        End If
        If cdf Is Nothing Then
            Throw New ArgumentNullException("cdf")
        End If
        If schemaMgr Is Nothing Then
            Throw New ArgumentNullException("schemaMgr")
        End If

        ' Derived from the record info and schema manager, and passed to whichever Initialize
        ' overload is chosen below.
        Dim panelProperties As PanelProperties = InstantiatePanelProps(recInfo, schemaMgr)

        'Initialize the record info that we will use to in the dynamic data binding in panel builder methods.
        Me._recordInformation = recInfo

        'Add explict template if part of the tag name in the Gen:Template
        'If the explicit template is not defined, then take the default template.
        If (Not recInfo.TemplateName Is Nothing) AndAlso recInfo.TemplateName.Trim <> "" Then
            ' A TemplateName that is Nothing, empty or only spaces takes the Else branch, so " "
            ' trims to "" and the whole template is used. This branch reads the file at FilePath,
            ' while the Else branch prefers PanelTemplateObj.Content when it is set.
            Initialize(panelProperties, cdf, recInfo.TemplateName, False)
        Else
            Initialize(panelProperties, cdf, False)
        End If
    End Sub

    Friend Sub New(ByVal panelProperties As PanelProperties, ByVal cdf As Cdf.ComponentDefinition, ByVal templateTagName As String, ByVal isPlaceHolder As Boolean)

        ' Selects the element named by templateTagName inside the template file and uses it as the
        ' root.
        Initialize(panelProperties, cdf, templateTagName, isPlaceHolder)

    End Sub

    ' constructor for Panel builder
    Friend Sub New(ByVal panelProperties As PanelProperties, ByVal cdf As Cdf.ComponentDefinition, ByVal isPlaceHolder As Boolean)
        ' Same as the two-argument constructor, but lets the caller mark the binder as a
        ' placeholder.
        Initialize(panelProperties, cdf, isPlaceHolder)

    End Sub

    ' main constructor that does all the job of initialization 
    Private Sub New(ByVal panelProperties As PanelProperties, ByVal cdf As Cdf.ComponentDefinition, ByVal isPlaceHolder As Boolean, ByVal rootElement As XmlNode)
        ' No parsing happens because the root node is supplied. The serializer is still created,
        ' so XmlSerializer is set on this path just as on the parsing paths.
        XmlSerializer = New ImlParser.LanrodexXmlSerializer
        Initialize(panelProperties, cdf, isPlaceHolder, rootElement)

    End Sub

    ''' <summary>
    ''' Parses the template, converts it to XML and narrows the root to the element for
    ''' templateTagName, then hands that element to the final Initialize.
    ''' </summary>
    Friend Sub Initialize(ByVal panelProperties As PanelProperties, ByVal cdf As Cdf.ComponentDefinition, ByVal templateTagName As String, ByVal isPlaceHolder As Boolean)

        Dim parser As New ImlParser.FastImlParser
        ' Reads only from FilePath; unlike the three-argument Initialize, this overload never
        ' looks at PanelTemplateObj.Content.
        Dim rootElement As ImlParser.LanrodexRootElement = parser.ParseFile(panelProperties.PanelTemplateObj.FilePath)
        XmlSerializer = New ImlParser.LanrodexXmlSerializer
        Dim templateNode As XmlNode = CType(XmlSerializer.Visit(rootElement), XmlNode)
        ' The GEN namespace manager exists on the instance before GetSubTemplateRoot runs. The
        ' final Initialize then rebuilds it from the chosen element's owner document.
        NameSpaceMgr = New XmlNamespaceManager(templateNode.OwnerDocument.NameTable)
        NameSpaceMgr.AddNamespace(ImlNameSpace, ImlParser.LanrodexXmlSerializer.NameSpaceUri)
        templateNode = GetSubTemplateRoot(templateNode, templateTagName)
        ' An unknown tag name ends construction here with a message naming the tag and the
        ' template path, instead of reaching the final Initialize's ArgumentNullException.
        If (templateNode Is Nothing) Then
            Throw New InvalidOperationException("Cannot find template tag with the name " & templateTagName & ". The template was " & panelProperties.PanelTemplateObj.FilePath)
        End If

        Initialize(panelProperties, cdf, isPlaceHolder, templateNode)

    End Sub

    ''' <summary>
    ''' Parses from PanelTemplateObj.Content when it is not Nothing, otherwise from the file at
    ''' FilePath, and hands the serialized XML to the final Initialize.
    ''' </summary>
    Private Sub Initialize(ByVal panelProperties As PanelProperties, ByVal cdf As Cdf.ComponentDefinition, ByVal isPlaceHolder As Boolean)

        ' Checked here as well as in the final overload, because panelProperties is dereferenced
        ' below before that overload runs.
        If panelProperties Is Nothing Then
            Throw New ArgumentNullException("panelProps")
        End If
        If cdf Is Nothing Then
            Throw New ArgumentNullException("cdf")
        End If

        Dim parser As New ImlParser.FastImlParser
        Dim rootElement As ImlParser.LanrodexRootElement
        If (panelProperties.PanelTemplateObj.Content Is Nothing) Then
            rootElement = parser.ParseFile(panelProperties.PanelTemplateObj.FilePath)
        Else
            Dim fileContent As String = panelProperties.PanelTemplateObj.Content
            ' No file is read on this branch even if FilePath is set; the string is parsed with
            ' ".html" passed alongside it.
            rootElement = parser.Parse(fileContent, ".html")
        End If
        XmlSerializer = New ImlParser.LanrodexXmlSerializer
        ' If Visit returns anything that is not an XmlNode, the CType throws InvalidCastException
        ' here.
        Initialize(panelProperties, cdf, isPlaceHolder, CType(XmlSerializer.Visit(rootElement), XmlNode))
    End Sub

    ''' <summary>
    ''' Ends every construction path. PanelBinderObj has to be created before the name loop, because
    ''' the loop reads the component definition through its CdfComponent.
    ''' </summary>
    Private Sub Initialize(ByVal panelProperties As PanelProperties, ByVal cdf As Cdf.ComponentDefinition, ByVal isPlaceHolder As Boolean, ByVal rootElement As XmlNode)
        If panelProperties Is Nothing Then
            Throw New ArgumentNullException("panelProps")
        End If
        If cdf Is Nothing Then
            Throw New ArgumentNullException("cdf")
        End If
        If rootElement Is Nothing Then
            Throw New ArgumentNullException("rootElement")
        End If

        PanelProps = panelProperties

        PanelBinderObj = New PanelBinder(cdf)

        PanelBinderObj.IsPlaceHolder = isPlaceHolder

        ' get the list of control names in the template
        ' we will exclude these list of control names from appended to it when
        ' we duplicate the dropdownfilters panel belonging to the main template.

        If PanelProps.IsFirstPanel = False Then
            ' Walks every attribute group of the component definition. A Nothing entry is skipped,
            ' while a value of another type throws InvalidCastException at the cast below.
            Dim attributes As IDictionary = PanelBinderObj.CdfComponent.GetAttributeGroups()
            Dim [eNum] As IDictionaryEnumerator = attributes.GetEnumerator
            While [eNum].MoveNext()
                Dim entryType As DictionaryEntry = CType([eNum].Current, DictionaryEntry)
                Dim attrGroup As Cdf.ComponentAttributeGroup = CType(entryType.Value, Cdf.ComponentAttributeGroup)
                If attrGroup Is Nothing Then
                    Continue While
                End If
                ' The Name attribute defaults to Nothing when a group lacks it. The Contains check
                ' keeps a name that two groups share from being added twice, and the stored value
                ' is only the marker "Used".
                Dim nameValue As String = attrGroup.GetAttribute("Name", Nothing)
                If Not PanelProps.UsedControlNames.Contains(StringUtils.InvariantUCase(nameValue)) Then
                    PanelProps.UsedControlNames.Add(StringUtils.InvariantUCase(nameValue), "Used")
                End If
            End While
        End If

        ' Initialize is Friend and can run again on an existing builder. If anything above throws,
        ' PanelProps and PanelBinderObj already hold new values while RootNode and NameSpaceMgr
        ' keep the old ones.
        RootNode = rootElement

        ' Rebuilt for RootNode's own document, so XPath queries over RootNode resolve the GEN
        ' prefix against the same name table.
        NameSpaceMgr = New XmlNamespaceManager(RootNode.OwnerDocument.NameTable)
        NameSpaceMgr.AddNamespace(ImlNameSpace, ImlParser.LanrodexXmlSerializer.NameSpaceUri)

    End Sub

    '-------------------------------------------------------------------------
    Friend Function GetHTML(ByVal deviceSize As GalvaVik.Designer.Cdf.Constants.DeviceSizeEnum) As String
        ' CType(Nothing, Hashtable) gives Nothing a type, so overload resolution picks the
        ' overload whose first parameter is a Hashtable instead of reporting an ambiguous call.
        Return GetHTML(CType(Nothing, Hashtable), deviceSize)
    End Function

End Class

End Namespace
