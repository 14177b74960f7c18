Imports BaseClasses.Utils
Imports GalvaVik.Designer.Cdf

Namespace Designer
''' <summary>
''' The PanelBinder class is a component in the Application Wizards.
''' It allows an appwizard to bind and compose components on the page.
''' </summary>
''' <remarks></remarks>
Friend Class PanelBinder
#Region "Constants"

    ''' <summary>
    ''' The CssClass used in a Table panel's fields.
    ''' </summary>
    ''' <remarks>Borrowed from GalvaVik Engine.</remarks>
    Private Const FieldValueCssClass As String = "field_input"

    ''' <summary>
    ''' The CssClass used in a Table panel's field filters.
    ''' </summary>
    ''' <remarks>Borrowed from GalvaVik Engine.</remarks>
    Private Const FieldFilterCssClassValue As String = "Filter_Input"

    ''' <summary>
    ''' The cssClass pass-through name used in filters.
    ''' </summary>
    ''' <remarks>Borrowed from GalvaVik Engine.</remarks>
    Private Const FieldFilterCssClass As String = "CssClass"

    ''' <summary>
    ''' The textbox size pass-through name used in filters.
    ''' </summary>
    ''' <remarks>Borrowed from GalvaVik Engine.</remarks>
    Private Const FieldFilterTextBoxSize As String = "Columns"

    ''' <summary>
    ''' The textbox size value used in filters.
    ''' </summary>
    ''' <remarks>Borrowed from GalvaVik Engine.</remarks>
    Private Const FieldFilterTextBoxSizeValue As String = "30"

    ''' <summary>
    ''' The CssClass of a textbox.
    ''' </summary>
    Friend Const TextBoxCssClass As String = "CssClass"

    ''' <summary>
    ''' The CssClass used for Literals and Hyperlink.
    ''' </summary>
    ''' <remarks>Borrowed from GalvaVik Engine.</remarks>
    Private Const SearchCssClass As String = "Search_Input"

    ''' <summary>
    ''' Resource reference prefix
    ''' </summary>
    Private Const TextResourcePrefix As String = "Txt:"

    ''' <summary>
    ''' Resource Reference for Text "Search For:"
    ''' </summary>
    ''' <remarks>Borrowed from GalvaVik Engine.</remarks>
    Private Const SearchForText As String = "Txt:SearchFor"

    ''' <summary>
    ''' Panel control name template
    ''' </summary>
    Friend Const PanelControlName As String = "{0}-{1}"

    ''' <summary>
    ''' Panel control Id template
    ''' </summary>
    Friend Const PanelControlIdName As String = "{0}-{1}"

    ''' <summary>
    ''' Command for Search command button
    ''' </summary>
    ''' <remarks>Borrowed from GalvaVik Engine.</remarks>
    Private Const ButtonSearchCommandName As String = "Search"

    ''' <summary>
    ''' Button Resource Reference prefix
    ''' </summary>
    Private Const ButtonResourcePrefix As String = "Btn:"

    ''' <summary>
    ''' Resource Reference for Text of Go Button
    ''' </summary>
    ''' <remarks>Borrowed from GalvaVik Engine.</remarks>
    Private Const SearchGoButtonText As String = "Btn:SearchGoButtonText"

    ''' <summary>
    ''' Resource Reference for Text "Page Total:"
    ''' </summary>
    Private Const PageTotalText As String = "Txt:PageTotal"

    ''' <summary>
    ''' Resource Reference for Text "Grand Total:"
    ''' </summary>
    Private Const GrandTotalText As String = "Txt:GrandTotal"

    ''' <summary>
    ''' Resource Reference for Text "To:"
    ''' </summary>
    ''' <remarks>Borrowed from GalvaVik Engine.</remarks>
    Private Const ToText As String = "Txt:To"

    ''' <summary>
    ''' Sort by attribute
    ''' </summary>
    Private Const SortBy As String = "DataReaderSortBy"

    ''' <summary>
    ''' Always Sort by attribute
    ''' </summary>
    Private Const AlwaysSortBy As String = "DataReaderAlwaysSortBy"

    ''' <summary>
    ''' Resource references BindDialogTitle uses for the Sign In and Sign Out panel titles.
    ''' </summary>
    Private Const SignInDialogTitleText As String = "Txt:SignIn"
    Private Const SignOutDialogTitleText As String = "Txt:SignOut"

    ''' <summary>
    ''' This constant is used to as the attribute name for the field that will be
    ''' used as the primary key but is not visible. This happens in an Edit panel.
    ''' </summary>
    Friend Const ComponentAttributeInternalUseField As String = "InternalUse:Field"

    ''' <summary>
    ''' This constant is used to as the attribute name for the table that will be
    ''' used as the primary key but is not visible. This happens in an Edit panel.
    ''' </summary>
    Friend Const ComponentAttributeInternalUseTable As String = "InternalUse:Table"

    ''' <summary>
    ''' Mode Id attribute for panels
    ''' </summary>
    Friend Const ComponentAttributeVirtualId As String = "VirtualId"

    ''' <summary>
    ''' CssClass attribute for control
    ''' </summary>
    Friend Const ComponentAttributeCssClass As String = "CssClass"

    ''' <summary>
    ''' UncheckedValue attribute
    ''' </summary>
    ''' <remarks>Borrowed from GalvaVik Engine.</remarks>
    Friend Const ComponentAttributeUncheckedValue As String = "UncheckedValue"

    ''' <summary>
    ''' The name of the attribute used for specifying the URL of an image.
    ''' </summary>
    Friend Const ComponentAttributeImageURL As String = "ImageURL"

    ''' <summary>
    ''' The name of the attribute used for specifying if Validation will be performed.
    ''' </summary>
    Friend Const ComponentAttributeCausesValidation As String = "CausesValidation"

    ''' <summary>
    ''' The name of the attribute used for specifying the Command behavior.
    ''' </summary>
    Friend Const ComponentAttributeCommandName As String = "CommandName"

    ''' <summary>
    ''' The name of the attribute used for specifying the command event argument.
    ''' </summary>
    Friend Const ComponentAttributeCommandArgument As String = "CommandArgument"

    ''' <summary>
    ''' The name of the attribute used for specifying what panel events. This control affects.
    ''' </summary>
    ''' <remarks>Borrowed from GalvaVik Engine.</remarks>
    Friend Const ComponentAttributeConsumers As String = "Consumers"

    ''' <summary>
    ''' The name of the attribute used for specifying the URL that a page redirects to when this button is clicked.
    ''' </summary>
    ''' <remarks>Borrowed from GalvaVik Engine.</remarks>
    Friend Const ComponentAttributeRedirectURL As String = "RedirectURL"

    ''' <summary>
    ''' The name of the attribute used for specifying the argument that gets passed to the destination page.
    ''' </summary>
    ''' <remarks>Borrowed from GalvaVik Engine.</remarks>
    Friend Const ComponentAttributeRedirectArgument As String = "RedirectArgument"

    ''' <summary>
    ''' The name of the attribute used for specifying the tooltip.
    ''' </summary>
    Friend Const ComponentAttributeToolTip As String = "ToolTip"

    ''' <summary>
    ''' The name of the attribute used for specifying the button text.
    ''' </summary>
    ''' <remarks>Borrowed from GalvaVik Engine.</remarks>
    Friend Const ComponentAttributeButtonText As String = "Text"

    ''' <summary>
    ''' The name of the attribute used for specifying the text of the HtmlEncode.
    ''' </summary>
    Friend Const ComponentAttributeHtmlEncodeWhiteSpace As String = "HtmlEncodeWhiteSpace"

    ''' <summary>
    ''' The name of the attribute used for specifying the ParentIdField in the Record.
    ''' </summary>
    ''' <remarks>Borrowed from GalvaVik Engine.</remarks>
    Friend Const ComponentAttributeParentIdField As String = "ParentIdField"

    ''' <summary>
    ''' The name of the attribute used for specifying the ParentControlName.
    ''' </summary>
    ''' <remarks>Borrowed from GalvaVik Engine.</remarks>
    Friend Const ComponentAttributeParentControlName As String = "ParentControlName"

    ''' <summary>
    ''' The name of the attribute used for specifying the Childldfield in the Record.
    ''' </summary>
    ''' <remarks>Borrowed from GalvaVik Engine.</remarks>
    Friend Const ComponentAttributeChildIdField As String = "ChildIdField"

    ''' <summary>
    ''' The name of the attribute used for specifying the ChildControl Name.
    ''' </summary>
    ''' <remarks>Borrowed from GalvaVik Engine.</remarks>
    Friend Const ComponentAttributeChildControlName As String = "ChildControlName"

    ''' <summary>
    ''' The name of the attribute used for specifying the control that contains the control.
    ''' </summary>
    ''' <remarks>Borrowed from GalvaVik Engine.</remarks>
    Friend Const ComponentAttributeInsideControl As String = "InsideControl"

    ''' <summary>
    ''' The name of the attribute used for specifying whether the control is inside ItemTemplate. 
    ''' </summary>
    ''' <remarks>Borrowed from GalvaVik Engine.</remarks>
    Friend Const ComponentAttributeInsideItemTemplate As String = "InsideItemTemplate"

    ''' <summary>
    ''' The name of the attribute used for specifying the onmouseover attribute for Image Button. 
    ''' </summary>
    ''' <remarks>Borrowed from GalvaVik Engine.</remarks>
    Friend Const ComponentAttributeOnMouseOver As String = "onmouseover"

    ''' <summary>
    ''' The name of the attribute used for specifying the onmouseoutattribute for Image Button. 
    ''' </summary>
    ''' <remarks>Borrowed from GalvaVik Engine.</remarks>
    Friend Const ComponentAttributeOnMouseOut As String = "onmouseout"

    ''' <summary>
    ''' Names BindButton builds by prefixing 'Button-' to the base attribute names. RemoveEvents and
    ''' RenameEvents read ButtonConsumers, and UpdatePassthroughAttributeForRename reads
    ''' ButtonRedirectURL.
    ''' </summary>
    Friend Const ComponentAttributeButtonCausesValidation As String = "Button-CausesValidation"
    Friend Const ComponentAttributeButtonCommandName As String = "Button-CommandName"
    Friend Const ComponentAttributeButtonConsumers As String = "Button-Consumers"
    Friend Const ComponentAttributeButtonButtonText As String = "Button-Text"
    Friend Const ComponentAttributeButtonButtonToolTip As String = "Button-ToolTip"
    Friend Const ComponentAttributeButtonRedirectURL As String = "Button-RedirectURL"

    Friend Const ComponentNamePanelButton As String = "Button" ' Now this is only in Viewer compositor.
    ''' <summary>
    ''' Used as producer control names in BindEvents, giving lists such as
    ''' 'PageSizeButton-Consumers' on the pagination compositor.
    ''' </summary>
    Friend Const ComponentNamePageSizeButton As String = "PageSizeButton"
    Friend Const ComponentNameFirstPage As String = "FirstPage"
    Friend Const ComponentNamePreviousPage As String = "PreviousPage"
    Friend Const ComponentNameNextPage As String = "NextPage"
    Friend Const ComponentNameLastPage As String = "LastPage"

    Friend Const ComponentNameButton As String = "Button"

    ''' <summary>
    ''' Fields such as hyperlink CurrentPage used to index into the URL to be used in the hyperlink.
    ''' </summary>
    Friend Const ComponentNameCurrentPage As String = "CurrentPage"

    ''' <summary>
    ''' Fields such as HyperLink TotalItems are used to index into the URL to be used in the hyperlink.
    ''' </summary>
    Friend Const ComponentNameTotalItems As String = "TotalItems"

    ''' <summary>
    ''' Fields such as HyperLink TotalPages are used to index into the URL to be used in the hyperlink.
    ''' </summary>
    Friend Const ComponentNameTotalPages As String = "TotalPages"

    ''' <summary>
    ''' Fields such as HyperLink PageSize are used to index into the URL to be used in the hyperlink.
    ''' </summary>
    Friend Const ComponentNamePageSize As String = "PageSize"

    ''' <summary>
    ''' The name of the attribute used to store the Pagination Current page field info.
    ''' </summary>
    Friend Const PaginationCurrentPage As String = "PaginationCurrentPage"

    ''' <summary>
    ''' The name of the attribute used to store the Pagination Total Items field info.
    ''' </summary>
    Friend Const PaginationTotalItems As String = "PaginationTotalItems"

    ''' <summary>
    ''' The name of the attribute used to store the Pagination Total Pages field info.
    ''' </summary>
    Friend Const PaginationTotalPages As String = "PaginationTotalPages"

    ''' <summary>
    ''' The name of the attribute used to store the Pagination Page Size field info.
    ''' </summary>
    Friend Const PaginationPageSize As String = "PaginationPageSize"

    ''' <summary>
    ''' The name of the attribute used to store the DataSource name used by the page name.
    ''' </summary>
    Friend Const DataSourceName As String = "DataSourceName"

    ''' <summary>
    ''' TableControl Id template
    ''' </summary>
    Friend Const UserControlName As String = "{0}-{1}"

#End Region ' "Constants"

#Region " Local variable(s) / Property(s) "

    ''' <summary>
    ''' A Cdf component as a member, so that it holds an instance of the whole Cdf of the app wizards.
    ''' </summary>
    ''' <remarks></remarks>
    Friend Property CdfComponent() As ComponentDefinition

    ''' <summary>
    ''' Indicates whether the cdf is place holder or teh real cdf.
    ''' </summary>
    ''' <remarks></remarks>
    Friend Property IsPlaceHolder() As Boolean = False
#End Region ' "Local variable(s)"

#Region "Constructors"

    ''' <summary>
    ''' Constructor.
    ''' </summary>
    ''' <remarks></remarks>
    Friend Sub New(ByVal component As ComponentDefinition)
        ' A definition is required; every wrapper passes it to the shared methods.
        If component Is Nothing Then
            Throw New System.ArgumentNullException("cdfComponent")
        End If
        Me.CdfComponent = component
    End Sub

#End Region ' "Constructors"

#Region "Public wrappers"

    ''' <summary>
    ''' Bind table or record to column definition and query definition.
    ''' </summary>
    ''' <param name="name">Record name.</param>
    ''' <param name="tableName">Table name to bind.</param>
    ''' <param name="foreignKeyName">The record parent id field name.</param>
    ''' <param name="parentRecordName">The parent table name.</param>
    ''' <param name="isAddRecord">True if the record is for add instead of edit.</param>
    ''' <param name="queryDef">The record's corresponding table control's query definition.</param>
    ''' <param name="dataSource">The DataSource name</param>
    ''' <param name="dataSourceArg">The DataSource parameter name.</param>
    ''' <remarks></remarks>
    Friend Sub BindRecord(ByVal name As String, ByVal tableName As String, ByVal foreignKeyName As String, ByVal parentRecordName As String, ByVal isAddRecord As Boolean, ByVal queryDef As Cdf.ComponentDefinitionTypes.QueryDefinition, ByVal dataSource As String, ByVal dataSourceArg As String, ByVal insideControlName As String, ByVal isInsideItemTemplate As Boolean)
        ' The instance methods forward to the shared overloads with CdfComponent and, where the
        ' overload takes it, IsPlaceHolder. With IsPlaceHolder True, the bind methods create
        ' compositors and container attributes but skip tables, fields, queries and events.
        BindRecord(name, tableName, foreignKeyName, parentRecordName, isAddRecord, queryDef, dataSource, dataSourceArg, insideControlName, isInsideItemTemplate, Me.IsPlaceHolder, Me.CdfComponent)
    End Sub

    ''' <summary>
    ''' Bind table to column definition and query definition.
    ''' </summary>
    ''' <param name="name">Table name.</param>
    ''' <param name="tableName">The table name.</param>
    ''' <param name="foreignKeyName">The ForeignKey name.</param>
    ''' <param name="parentRecordName">The parent Record name.</param>
    ''' <param name="queryDef">The table control's query definition.</param>
    ''' <param name="dataSource">The DataSource name</param>
    ''' <param name="dataSourceArg">The DataSource parameter name.</param>
    ''' <remarks></remarks>
    Friend Sub BindTable(ByVal name As String, ByVal tableName As String, ByVal foreignKeyName As String, ByVal parentRecordName As String, ByVal queryDef As Cdf.ComponentDefinitionTypes.QueryDefinition, ByVal dataSource As String, ByVal dataSourceArg As String, ByVal insideControlName As String, ByVal isInsideItemTemplate As Boolean)
        BindTable(name, tableName, foreignKeyName, parentRecordName, queryDef, dataSource, dataSourceArg, insideControlName, isInsideItemTemplate, Me.IsPlaceHolder, Me.CdfComponent)
    End Sub

    ''' <summary>
    ''' Bind field label to column definition.
    ''' </summary>
    ''' <param name="name">Field label name.</param>
    ''' <param name="consumerName">Represents the producer-table or record - consumer-fieldlabel link.</param>
    ''' <param name="connectorName"></param>
    ''' <param name="sortable">Determinal whether the label will be a column header or tablesort link.</param>
    ''' <param name="labelText">Display name of the column.</param>
    ''' <param name="colDef">ColumnDefinition.</param>
    ''' <remarks></remarks>
    Friend Sub BindFieldLabel(ByVal name As String, ByVal consumerName As String, ByVal connectorName As String, ByVal sortable As Boolean, ByVal labelText As String, ByVal colDef As SchemaManagement.ColumnDefinition, ByVal insideControlName As String, ByVal isInsideItemTemplate As Boolean)
        BindFieldLabel(name, consumerName, connectorName, sortable, labelText, colDef, insideControlName, isInsideItemTemplate, Me.IsPlaceHolder, Me.CdfComponent)
    End Sub

    ''' <summary>
    ''' Bind FieldValue to ColumnDefinition.
    ''' </summary>
    ''' <param name="name">Field name.</param>
    ''' <param name="colDef">Column definition to bind.</param>
    ''' <remarks></remarks>
    Friend Sub BindFieldValue(ByVal name As String, ByVal colDef As SchemaManagement.ColumnDefinition, ByVal editable As Boolean, ByVal htmlEncode As Boolean, ByVal insideControlName As String, ByVal isInsideItemTemplate As Boolean)
        BindFieldValue(name, colDef, editable, insideControlName, isInsideItemTemplate, Me.IsPlaceHolder, htmlEncode, Me.CdfComponent)
    End Sub

    ''' <summary>
    ''' Bind FieldFilter to column definition.
    ''' </summary>
    ''' <param name="name">The filter name.</param>
    ''' <param name="consumerName">Represents the producer - consumer link.</param>
    ''' <param name="connectorName"></param>
    ''' <param name="colDef">column definition.</param>
    ''' <remarks></remarks>
    Friend Sub BindFieldFilter(ByVal name As String, ByVal consumerName As String, ByVal connectorName As String, _
                                ByVal colDef As SchemaManagement.ColumnDefinition, _
                                ByVal insideControlName As String, _
                                ByVal isInsideItemTemplate As Boolean, ByVal tableDef As SchemaManagement.XmlTableDefinition, Optional ByVal fromFilter As String = Nothing, _
                                Optional ByVal toFilter As String = Nothing, Optional ByVal filterText As String = Nothing)
        BindFieldFilter(name, consumerName, connectorName, colDef, insideControlName, isInsideItemTemplate, Me.IsPlaceHolder, Me.CdfComponent, tableDef, fromFilter, toFilter, filterText)
    End Sub

    ''' <summary>
    ''' Bind field filter button.
    ''' </summary>
    ''' <param name="name">The name of the button.</param>
    ''' <remarks></remarks>
    Friend Sub BindFieldFilterButton(ByVal name As String, ByVal type As String, ByVal imageUrl As String, ByVal relativePath As String, ByVal filters As Collections.ArrayList, ByVal consumerName As String, ByVal consumerType As String, ByVal insideControlName As String, ByVal isInsideItemTemplate As Boolean)
        BindFieldFilterButton(name, type, imageUrl, relativePath, filters, consumerName, consumerType, insideControlName, isInsideItemTemplate, Me.IsPlaceHolder, Me.CdfComponent)
    End Sub

    ''' <summary>
    ''' Bind to search filter.
    ''' </summary>
    ''' <param name="name">The search filter name.</param>
    ''' <param name="consumerName">Represents the consumer of the producer - consumer link.</param>
    ''' <param name="connectorName">Represents the name of the producer.</param>
    ''' <param name="searchLabelName">Name of the label of search filter.</param>
    ''' <param name="searchOperation">The search operation.</param>
    ''' <param name="isCaseSensitive">Ture is case sensitive is on, false otherwise.</param>
    ''' <param name="columnDefinitions">Array of column definitions.</param>
    ''' <param name="buttonName">The name of the go button.</param>
    ''' <param name="buttonType">The Type of the button.</param>
    ''' <param name="buttonImageUrl">The image url of the button if the type is ImageButton.</param>
    ''' <param name="buttonRelativeLayoutFileName">The relative layout path of the Layout attribute.</param>
    ''' <remarks></remarks>
    Friend Sub BindSearchFilter(ByVal name As String, ByVal consumerName As String, ByVal connectorName As String, ByVal searchLabelName As String, ByVal searchOperation As String, ByVal isCaseSensitive As Boolean, ByVal columnDefinitions() As SchemaManagement.ColumnDefinition, ByVal buttonName As String, ByVal buttonType As String, ByVal buttonImageUrl As String, ByVal buttonRelativeLayoutFileName As String, ByVal insideControlName As String, ByVal isInsideItemTemplate As Boolean)
        BindSearchFilter(name, consumerName, connectorName, searchLabelName, searchOperation, isCaseSensitive, columnDefinitions, buttonName, buttonType, buttonImageUrl, buttonRelativeLayoutFileName, insideControlName, isInsideItemTemplate, Me.IsPlaceHolder, Me.CdfComponent)
    End Sub

    ''' <summary>
    ''' Bind Button to Producer - Consumer
    ''' </summary>
    ''' <param name="name">Button name.</param>
    ''' <param name="type">Type of button.</param>
    ''' <param name="consumerName">Producer-consumer link.</param>
    ''' <param name="connectorName">Represents the producer.</param>
    ''' <param name="imageUrl">Image url.</param>
    ''' <param name="cssClass">Style sheet class.</param>
    ''' <param name="causesValidation">Affects the validation behavior.</param>
    ''' <param name="commandName">Command name.</param>
    ''' <param name="createEvents">Create events or not.</param>
    ''' <param name="commandArgument">Command argument.</param>
    ''' <param name="consumers">List of consumers.</param>
    ''' <param name="redirectURL">The redirect url.</param>
    ''' <param name="redirectArgument">The redirect field argument.</param>
    ''' <param name="toolTip">Tool tip.</param>
    ''' <param name="isToolTipFromResource">Whether the tool tip is from resource file.</param>
    ''' <param name="relativeLayoutFileName">The relative layout path of the Layout attribute.</param>
    ''' <param name="text">Button text.</param>
    ''' <param name="isTextFromResource">Whether the text is from the resource file.</param>
    ''' <remarks></remarks>
    Friend Sub BindButton(ByVal name As String, ByVal type As String, ByVal consumerName As String, ByVal consumerType As String, ByVal connectorName As String, ByVal imageUrl As String, ByVal cssClass As String, ByVal causesValidation As String, ByVal commandName As String, ByVal createEvents As Boolean, ByVal commandArgument As String, ByVal consumers As Collections.ArrayList, ByVal redirectURL As String, ByVal redirectArgument As String, ByVal toolTip As String, ByVal isToolTipFromResource As Boolean, ByVal text As String, ByVal isTextFromResource As Boolean, ByVal relativeLayoutFileName As String, ByVal insideControlName As String, ByVal isInsideItemTemplate As Boolean, Optional ByVal ConfirmMsg As String = Nothing, Optional ByVal onmouseover As String = Nothing, Optional ByVal onmouseout As String = Nothing)
        BindButton(name, type, consumerName, consumerType, connectorName, imageUrl, cssClass, causesValidation, commandName, createEvents, commandArgument, consumers, redirectURL, redirectArgument, toolTip, isToolTipFromResource, text, isTextFromResource, relativeLayoutFileName, insideControlName, isInsideItemTemplate, Me.CdfComponent, ConfirmMsg, onmouseover, onmouseout)
    End Sub

    ''' <summary>
    ''' Whether the display style is editable.
    ''' </summary>
    ''' <param name="name">The fieldValue name.</param>
    ''' <returns>True if the display style can be edited, false otherwise.</returns>
    ''' <remarks></remarks>
    Friend Function IsDisplayStyleEditable(ByVal name As String) As Boolean
        Return IsDisplayStyleEditable(name, Me.CdfComponent)
    End Function

    ''' <summary>
    ''' Binds page total to a column definition.
    ''' </summary>
    ''' <param name="name">Statistic name.</param>
    ''' <param name="colDef">Column definition.</param>
    ''' <remarks></remarks>
    Friend Sub BindPageTotal(ByVal name As String, ByVal colDef As SchemaManagement.ColumnDefinition, ByVal insideControlName As String, ByVal isInsideItemTemplate As Boolean)
        BindPageTotal(name, colDef, insideControlName, isInsideItemTemplate, Me.IsPlaceHolder, Me.CdfComponent)
    End Sub

    ''' <summary>
    ''' Bind PageTotal text
    ''' </summary>
    ''' <param name="name">Statistic name.</param>
    ''' <remarks></remarks>
    Friend Sub BindPageTotalText(ByVal name As String, ByVal insideControlName As String, ByVal isInsideItemTemplate As Boolean)
        BindPageTotalText(name, insideControlName, isInsideItemTemplate, Me.CdfComponent)
    End Sub

    ''' <summary>
    ''' Binds grand total to a column definition.
    ''' </summary>
    ''' <param name="name">Statistic name.</param>
    ''' <param name="colDef">Column definition.</param>
    ''' <remarks></remarks>
    Friend Sub BindGrandTotal(ByVal name As String, ByVal colDef As SchemaManagement.ColumnDefinition, ByVal insideControlName As String, ByVal isInsideItemTemplate As Boolean)
        BindGrandTotal(name, colDef, insideControlName, isInsideItemTemplate, Me.IsPlaceHolder, Me.CdfComponent)
    End Sub

    ''' <summary>
    ''' Bind GrandTotal text
    ''' </summary>
    ''' <param name="name">Statistic name.</param>
    ''' <remarks></remarks>
    Friend Sub BindGrandTotalText(ByVal name As String, ByVal insideControlName As String, ByVal isInsideItemTemplate As Boolean)
        BindGrandTotalText(name, insideControlName, isInsideItemTemplate, Me.CdfComponent)
    End Sub

    ''' <summary>
    ''' Bind FieldStatictic To Column Definition.
    ''' </summary>
    ''' <param name="name">Statistic name.</param>
    ''' <param name="fieldStatisticType">Field statistic type.</param>
    ''' <param name="fieldStatisticScope">Field statistic scope.</param>
    ''' <param name="colDef">Column definition.</param>
    ''' <param name="insideControlName">The inside control Id attribute.</param>
    ''' <param name="isInsideItemTemplate">Whether the control is inside livering layout of a repeating or tabular layout.</param>
    ''' <remarks></remarks>
    Friend Sub BindFieldStatistic(ByVal name As String, ByVal fieldStatisticType As String, ByVal fieldStatisticScope As String, ByVal colDef As SchemaManagement.ColumnDefinition, ByVal insideControlName As String, ByVal isInsideItemTemplate As Boolean)
        BindFieldStatistic(name, fieldStatisticType, fieldStatisticScope, colDef, insideControlName, isInsideItemTemplate, Me.IsPlaceHolder, Me.CdfComponent)
    End Sub

    ''' <summary>
    ''' Bind the dialog title to panel type.
    ''' </summary>
    ''' <param name="name">The dialog title name.</param>
    ''' <param name="tableName">The table name.</param>
    ''' <param name="panelType">The panel type. For example, record or table.</param>
    ''' <param name="isTableTitle">Whether the title text is in table panel or not.</param>
    ''' <param name="overwrite">True if the title text is overwriteen, false otherwise.</param>
    ''' <remarks></remarks>
    Friend Sub BindDialogTitle(ByVal name As String, ByVal tableName As String, ByVal panelType As String, ByVal isTableTitle As Boolean, ByVal overwrite As Boolean, ByVal insideControlName As String, ByVal isInsideItemTemplate As Boolean)
        BindDialogTitle(name, tableName, panelType, isTableTitle, overwrite, insideControlName, isInsideItemTemplate, Me.IsPlaceHolder, Me.CdfComponent)
    End Sub

    ''' <summary>
    ''' Bind table name as the title text of the panel type.
    ''' </summary>
    ''' <param name="name">The panel name.</param>
    ''' <remarks></remarks>
    Friend Sub BindSelection(ByVal name As String, ByVal insideControlName As String, ByVal isInsideItemTemplate As Boolean)
        BindSelection(name, insideControlName, isInsideItemTemplate, Me.CdfComponent)
    End Sub

    ''' <summary>
    ''' Bind the label text to the "Text" attribute of the "Html" type compositor.
    ''' </summary>
    ''' <param name="name">Compositor name.</param>
    ''' <param name="labelText">Label text.</param>
    ''' <remarks></remarks>
    Friend Sub BindText(ByVal name As String, ByVal labelText As String, ByVal isLabelTextResourceReference As Boolean, ByVal insideControlName As String, ByVal isInsideItemTemplate As Boolean)
        BindText(name, labelText, isLabelTextResourceReference, insideControlName, isInsideItemTemplate, CdfComponent)
    End Sub

    ''' <summary>
    ''' Bind the label text to the "Text" attribute of the "Html" type compositor.
    ''' </summary>
    ''' <param name="name">Compositor name.</param>
    ''' <param name="htmlText">HTML text.</param>
    ''' <remarks></remarks>
    Friend Sub BindHTML(ByVal name As String, ByVal htmlText As String, ByVal isResourceReference As Boolean, ByVal insideControlName As String, ByVal isInsideItemTemplate As Boolean)
        BindHTML(name, htmlText, isResourceReference, insideControlName, isInsideItemTemplate, CdfComponent)
    End Sub

    ''' <summary>
    ''' Bind the table order in the table.
    ''' </summary>
    ''' <param name="name">Table name.</param>
    ''' <param name="defaultSortOrder">Order direction for table or record panel.</param>
    ''' <param name="secondarySortOrder">Table sort order for tabular layout.</param>
    ''' <remarks></remarks>
    Friend Sub BindOrderBy(ByVal name As String, ByVal defaultSortOrder As String, ByVal secondarySortOrder As String)
        BindOrderBy(name, defaultSortOrder, secondarySortOrder, Me.IsPlaceHolder, Me.CdfComponent)
    End Sub

    ''' <summary>
    ''' Bind menu layout to a menu compositor.
    ''' </summary>
    ''' <param name="name">Menu name.</param>
    ''' <param name="layoutPath">Menu layout path.</param>
    ''' <remarks></remarks>
    Friend Sub BindMenu(ByVal name As String, ByVal layoutPath As String, ByVal insideControlName As String, ByVal isInsideItemTemplate As Boolean)
        BindMenu(name, layoutPath, insideControlName, isInsideItemTemplate, Me.CdfComponent)
    End Sub

    ''' <summary>
    ''' Bind footer layout to a Footer compositor.
    ''' </summary>
    ''' <param name="name">Footer name.</param>
    ''' <param name="layoutPath">Footer layout path.</param>
    ''' <remarks></remarks>
    Friend Sub BindFooter(ByVal name As String, ByVal layoutPath As String, ByVal insideControlName As String, ByVal isInsideItemTemplate As Boolean)
        BindFooter(name, layoutPath, insideControlName, isInsideItemTemplate, Me.CdfComponent)
    End Sub

    ''' <summary>
    ''' Bind header layout to a Header compositor.
    ''' </summary>
    ''' <param name="name">Header name.</param>
    ''' <param name="layoutPath">Header layout path.</param>
    ''' <remarks></remarks>
    Friend Sub BindHeader(ByVal name As String, ByVal layoutPath As String, ByVal insideControlName As String, ByVal isInsideItemTemplate As Boolean)
        BindHeader(name, layoutPath, insideControlName, isInsideItemTemplate, Me.CdfComponent)
    End Sub

    ''' <summary>
    ''' Bind hyper link.
    ''' </summary>
    ''' <param name="name">Hyper link name.</param>
    ''' <param name="url">URL.</param>
    ''' <param name="text">The display text.</param>
    ''' <param name="isTextFromResource">Whether the text is from the resource file.</param>
    ''' <param name="toolTip">Tool tip.</param>
    ''' <param name="isToolTipFromResource">Whether the tool tip is from resource file.</param>
    ''' <param name="cssClass">Style sheet class.</param>
    ''' <remarks></remarks>
    Friend Sub BindHyperLink(ByVal name As String, ByVal url As String, ByVal text As String, ByVal isTextFromResource As Boolean, ByVal toolTip As String, ByVal isToolTipFromResource As Boolean, ByVal cssClass As String, ByVal insideControlName As String, ByVal isInsideItemTemplate As Boolean)
        BindHyperLink(name, url, text, isTextFromResource, toolTip, isToolTipFromResource, cssClass, insideControlName, isInsideItemTemplate, Me.CdfComponent)
    End Sub

    ''' <summary>
    ''' Wrapper for hooking up pagination labels.
    ''' </summary>
    ''' <param name="name">The name of the compositor to hook up pagination labels.</param>
    ''' <param name="paginationName">The name of the pagination used for hookup.</param>
    ''' <remarks></remarks>
    Friend Sub HookupPaginationLabels(ByVal name As String, ByVal paginationName As String)
        HookupPaginationLabels(name, paginationName, Me.CdfComponent, False)
    End Sub

    Friend Sub CreateOrUpdateCommaSeperatedPassthroughAttribute(ByVal name As String, ByVal attributeName As String, ByVal attributeValue As String)
        CreateOrUpdateCommaSeperatedPassthroughAttribute(name, attributeName, attributeValue, Me.CdfComponent)
    End Sub

    ''' <summary>
    ''' The wrapper for binding events.
    ''' </summary>
    ''' <param name="producerName">The producer name.</param>
    ''' <param name="producerType">The producer type.</param>
    ''' <param name="consumerName">The consumer name.</param>
    ''' <param name="consumerType">The consumer type.</param>
    ''' <param name="connectorName">The connector name.</param>
    ''' <remarks></remarks>
    Friend Sub BindEvents(ByVal producerName As String, ByVal producerType As String, ByVal consumerName As String, ByVal consumerType As String, ByVal connectorName As String)
        BindEvents(producerName, producerType, consumerName, consumerType, Me.IsPlaceHolder, Me.CdfComponent)
    End Sub

    ''' <summary>
    ''' The wrapper of CompositorExists.
    ''' </summary>
    ''' <param name="name">The compositor name to check.</param>
    ''' <returns>True if the compositor exists. Otherwise, it returns false.</returns>
    ''' <remarks></remarks>
    Friend Function CompositorExists(ByVal name As String) As Boolean
        Return CompositorExists(name, Me.CdfComponent)
    End Function

    ''' <summary>
    ''' The wrapper of CompositorAttributeExists function.
    ''' </summary>
    Friend Function CompositorAttributeExists(ByVal name As String, ByVal attributeName As String) As Boolean
        Return CompositorAttributeExists(name, attributeName, CdfComponent)
    End Function

    ''' <summary>
    ''' The wrapper for GetCompositorAttribute.
    ''' </summary>
    ''' <param name="name">The compositor name.</param>
    ''' <param name="attributeName">The attribute name.</param>
    ''' <returns>The value of the attribute</returns>
    ''' <remarks></remarks>
    Friend Function GetCompositorAttribute(ByVal name As String, ByVal attributeName As String) As String
        Return GetCompositorAttribute(name, attributeName, Me.CdfComponent)
    End Function

    ''' <summary>
    ''' The wrapper for getting compositor type.
    ''' </summary>
    ''' <param name="name"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Function GetCompositorType(ByVal name As String) As String
        Return GetCompositorType(name, Me.CdfComponent)
    End Function

    ''' <summary>
    ''' Wrapper for removing a compositor.
    ''' </summary>
    ''' <param name="name">The compositor name to remove.</param>
    ''' <remarks></remarks>
    Friend Sub RemoveCompositor(ByVal name As String)
        RemoveCompositor(name, Me.CdfComponent)
    End Sub

    ''' <summary>
    ''' Wrapper for renaming a compositor.
    ''' </summary>
    ''' <param name="oldName">The old compositor name to change.</param>
    ''' <param name="newName">The new compositor name to replace.</param>
    ''' <remarks></remarks>
    Friend Sub RenameCompositor(ByVal oldName As String, ByVal newName As String)
        RenameCompositor(oldName, newName, Me.CdfComponent)
    End Sub

    ''' <summary>
    ''' Wrapper for creating compositor.
    ''' </summary>
    ''' <param name="name">Compositor name.</param>
    ''' <param name="type">Compositor type.</param>
    ''' <remarks></remarks>
    Friend Sub CreateCompositor(ByVal name As String, ByVal type As String)
        CreateCompositor(name, type, Me.CdfComponent)
    End Sub

    ''' <summary>
    ''' Wrapper for creating or updating compositor attribute.
    ''' </summary>
    ''' <param name="name">Compositor name.</param>
    ''' <param name="attributeName">Attribute name.</param>
    ''' <param name="attributeValue">Attribute value.</param>
    ''' <remarks></remarks>
    Friend Sub CreateOrUpdateCompositorAttribute(ByVal name As String, ByVal attributeName As String, ByVal attributeValue As String)
        CreateOrUpdateCompositorAttribute(name, attributeName, attributeValue, Me.CdfComponent)
    End Sub

    ''' <summary>
    ''' Wrapper for creating or updating compositor pass-through attribute.
    ''' </summary>
    ''' <param name="name">Compositor name.</param>
    ''' <param name="attributeName">Attribute name.</param>
    ''' <param name="attributeValue">Attribute value.</param>
    ''' <remarks></remarks>
    Friend Sub CreateOrUpdateCompositorPassthroughAttribute(ByVal name As String, ByVal attributeName As String, ByVal attributeValue As String)
        CreateOrUpdateCompositorPassthroughAttribute(name, attributeName, attributeValue, Me.CdfComponent)
    End Sub

    ''' <summary>
    ''' Wrapper for creating or updating compositor pass-through attribute.
    ''' </summary>
    ''' <param name="name">Compositor name.</param>
    ''' <param name="attributeName">Attribute name.</param>
    ''' <param name="attributeValue">Attribute value.</param>
    ''' <param name="attributeType">Atttribute type.</param>
    ''' <remarks></remarks>
    Friend Sub CreateOrUpdateCompositorTypedPassThroughAttribute(ByVal name As String, ByVal attributeName As String, ByVal attributeValue As String, ByVal attributeType As Cdf.Generated.PassThroughValueType)
        CreateOrUpdateCompositorTypedPassThroughAttribute(name, attributeName, attributeValue, attributeType, Me.CdfComponent)
    End Sub

    ''' <summary>
    ''' Wrapper for removing unwanted compositors.
    ''' </summary>
    ''' <param name="compositorsToKeep">The names of the compositors to keep.</param>
    ''' <remarks></remarks>
    Friend Sub CleanCompositors(ByVal compositorsToKeep As Hashtable)
        CleanCompositors(compositorsToKeep, Me.CdfComponent)
    End Sub

    Friend Sub SetInsideAttributes(ByVal name As String, ByVal insideControlName As String, ByVal isInsideItemTemplate As Boolean)
        SetInsideAttributes(name, insideControlName, isInsideItemTemplate, Me.CdfComponent)
    End Sub

#End Region ' "Public wrappers"

#Region "Public methods"


    ''' <summary>
    ''' Bind table or record to column definition and query definition.
    ''' </summary>
    ''' <param name="name">Record name.</param>
    ''' <param name="tableName">Table name to bind.</param>
    ''' <param name="foreignKeyName">The record parent id field name.</param>
    ''' <param name="parentRecordName">The parent table name.</param>
    ''' <param name="isAddRecord">True if the record is for add instead of edit.</param>
    ''' <param name="dataSource">The DataSource name</param>
    ''' <param name="dataSourceArg">The DataSource parameter name.</param>
    ''' <remarks></remarks>
    Friend Shared Sub BindRecord(ByVal name As String, ByVal tableName As String, ByVal foreignKeyName As String, ByVal parentRecordName As String, ByVal isAddRecord As Boolean, ByVal queryDef As Cdf.ComponentDefinitionTypes.QueryDefinition, ByVal dataSource As String, ByVal dataSourceArg As String, ByVal insideControlName As String, ByVal isInsideItemTemplate As Boolean, ByVal isPlaceHolder As Boolean, ByVal component As ComponentDefinition)

        ' validate input
        ValidateParams(name, component)

        ' A whitespace-only table name is rejected like an empty one.
        If tableName Is Nothing OrElse tableName.Trim() = "" Then
            Throw New Exception("The tablename cannot be nothing or empty string")
        End If

        ' set default values
        Dim compositor As ComponentAttributeGroup
        ' An existing compositor is reused whatever its type; only a missing one is created as a
        ' Record.
        Dim exists As Boolean = CompositorExists(name, component)

        ' is new compositor - if yes, don't set some attributes
        Dim newCompositor As Boolean = False

        ' if compositor doesn't exist, create it
        If Not exists Then
            ' create compositor
            CreateCompositor(name, "Record", component)
            newCompositor = True
        End If

        ' set InsideControl and InsideItemTemplate attributes
        SetInsideAttributes(name, insideControlName, isInsideItemTemplate, component)

        ' if place holder don't bind record specific data
        If isPlaceHolder = True Then
            ' Placeholders keep only the compositor and its container attributes. Table, parent,
            ' query, mode and data source settings stay as they were.
            Return
        End If

        ' set table name
        CreateOrUpdateCompositorAttribute(name, "Table", tableName, component)

        ' set persistent and paginated attributes

        If foreignKeyName IsNot Nothing AndAlso foreignKeyName.Trim() <> "" Then

            ' ParentIdField needs a non-blank foreign key, and ParentControlName is kept only
            ' alongside it. Without a foreign key, both are removed.
            component.CreateOrUpdateCompositorPassthroughAttribute(name, ComponentAttributeParentIdField, foreignKeyName, False)

            If parentRecordName IsNot Nothing AndAlso parentRecordName.Trim() <> "" Then
                component.CreateOrUpdateCompositorPassthroughAttribute(name, ComponentAttributeParentControlName, parentRecordName, False)
            Else
                If component.GetCompositor(name, False).IsPropertyExists(ComponentAttributeParentControlName, False) Then
                    component.RemoveCompositorPassthroughAttribute(name, ComponentAttributeParentControlName, False)
                End If
            End If
        Else
            If component.GetCompositor(name, False).IsPropertyExists(ComponentAttributeParentIdField, False) Then
                component.RemoveCompositorPassthroughAttribute(name, ComponentAttributeParentIdField, False)
            End If

            If component.GetCompositor(name, False).IsPropertyExists(ComponentAttributeParentControlName, False) Then
                component.RemoveCompositorPassthroughAttribute(name, ComponentAttributeParentControlName, False)
            End If
        End If

        ' set query definition
        If queryDef IsNot Nothing AndAlso queryDef.whereClauses.Count > 0 Then
            ' Only a query with at least one where clause is stored. Any other value clears the
            ' stored query by passing Nothing.
            component.setQueryDefinitionInCompositor(name, queryDef)
        Else
            'if new querydef is nothing, then remove the old querydef
            Dim oldqueryDef As Cdf.ComponentDefinitionTypes.QueryDefinition = Nothing
            component.setQueryDefinitionInCompositor(name, oldqueryDef)
        End If

        ' Add and edit modes are exclusive. An add record carries VirtualId '0' and no URL. An
        ' edit record carries URL, set to the table's class name, and no VirtualId.
        compositor = component.GetCompositor(name, False)

        ' set or remove ModeId / edit attributes
        If isAddRecord Then

            ' set ModeId to add panel in add mode
            CreateOrUpdateCompositorPassthroughAttribute(name, ComponentAttributeVirtualId, "0", component)

            ' remove edit mode attributes
            If compositor.IsPropertyExists("URL", False) Then
                component.RemoveCompositorPassthroughAttribute(name, "URL", False)
            End If
        Else
            ' set edit mode attributes
            CreateOrUpdateCompositorPassthroughAttribute(name, "URL", GalvaVik.Designer.NamingPolicy.GetClassName(tableName), component)

            ' remove ModeId from edit panel
            If compositor.IsPropertyExists(ComponentAttributeVirtualId, False) Then
                component.RemoveCompositorPassthroughAttribute(name, ComponentAttributeVirtualId, False)
            End If
        End If

        ' Nothing, empty or blank removes the data source and its argument. BindTable instead
        ' leaves them unchanged when Nothing is passed.
        If dataSource IsNot Nothing AndAlso dataSource.Trim <> "" Then
            CreateOrUpdateCompositorPassthroughAttribute(name, "InternalUse:DataSource", dataSource, component)
        Else
            component.RemoveCompositorPassthroughAttribute(name, "InternalUse:DataSource", False)
        End If

        If dataSourceArg IsNot Nothing AndAlso dataSourceArg.Trim <> "" Then
            CreateOrUpdateCompositorPassthroughAttribute(name, "InternalUse:DataSourceArg", dataSourceArg, component)
        Else
            component.RemoveCompositorPassthroughAttribute(name, "InternalUse:DataSourceArg", False)
        End If

    End Sub

    ''' <summary>
    ''' Bind table to column definition and query definition.
    ''' </summary>
    ''' <param name="name">Table name.</param>
    ''' <param name="tableName">Unique table name to bind.</param>
    ''' <param name="foreignKeyName">The ForeignKey name.</param>
    ''' <param name="parentRecordName">The parent Record name.</param>
    ''' <param name="queryDef">The table control's query definition.</param>
    ''' <param name="dataSource">The DataSource name</param>
    ''' <param name="dataSourceArg">The DataSource parameter name.</param>
    ''' <remarks></remarks>
    Friend Shared Sub BindTable(ByVal name As String, ByVal tableName As String, ByVal foreignKeyName As String, ByVal parentRecordName As String, ByVal queryDef As Cdf.ComponentDefinitionTypes.QueryDefinition, ByVal dataSource As String, ByVal dataSourceArg As String, ByVal insideControlName As String, ByVal isInsideItemTemplate As Boolean, ByVal isPlaceHolder As Boolean, ByVal component As ComponentDefinition)

        ValidateParams(name, component)

        If tableName Is Nothing OrElse tableName.Trim() = "" Then
            Throw New Exception("The tablename cannot be nothing or empty string")
        End If

        If tableName Is Nothing OrElse tableName.Trim() = "" Then
            Throw New ArgumentException("Table name cannot be empty or nothing.")
        End If

        Dim newCompositor As Boolean = False

        ' A new table gets PageSize 10, but only when it is not a placeholder. A table created as
        ' a placeholder has no page size when it is later bound for real.
        If Not CompositorExists(name, component) Then
            CreateCompositor(name, "Table", component)

            newCompositor = True

            If Not isPlaceHolder Then
                component.CreateOrUpdateCompositorPassthroughAttribute(name, ComponentNamePageSize, "10", False)
            End If
        End If

        ' set InsideControl and InsideItemTemplate attributes
        SetInsideAttributes(name, insideControlName, isInsideItemTemplate, component)

        ' Placeholders get only the compositor and its container attributes.
        If Not isPlaceHolder Then

            ' Nothing leaves the stored data source as it is. An empty or blank string removes it.
            If dataSource IsNot Nothing Then
                If dataSource.Trim <> "" Then
                    component.CreateOrUpdateCompositorPassthroughAttribute(name, "InternalUse:DataSource", dataSource, False)
                Else
                    component.RemoveCompositorPassthroughAttribute(name, "InternalUse:DataSource", False)
                End If
            End If

            ' Same rule for the data source argument: Nothing keeps it, and blank removes it.
            If dataSourceArg IsNot Nothing Then
                If dataSourceArg.Trim <> "" Then
                    component.CreateOrUpdateCompositorPassthroughAttribute(name, "InternalUse:DataSourceArg", dataSourceArg, False)
                Else
                    component.RemoveCompositorPassthroughAttribute(name, "InternalUse:DataSourceArg", False)
                End If
            End If

            ' set query definition
            If queryDef IsNot Nothing AndAlso queryDef.whereClauses.Count > 0 Then
                component.setQueryDefinitionInCompositor(name, queryDef)
            Else
                'if new querydef is nothing, then remove the old querydef
                Dim oldqueryDef As Cdf.ComponentDefinitionTypes.QueryDefinition = Nothing
                component.setQueryDefinitionInCompositor(name, oldqueryDef)
            End If

            ' set table name 
            component.CreateOrUpdateCompositorAttribute(name, "Table", tableName)

            If foreignKeyName IsNot Nothing AndAlso foreignKeyName.Trim() <> "" Then
                component.CreateOrUpdateCompositorPassthroughAttribute(name, ComponentAttributeParentIdField, foreignKeyName, False)

                If parentRecordName IsNot Nothing AndAlso parentRecordName.Trim() <> "" Then
                    component.CreateOrUpdateCompositorPassthroughAttribute(name, ComponentAttributeParentControlName, parentRecordName, False)
                Else
                    If component.GetCompositor(name, False).IsPropertyExists(ComponentAttributeParentControlName, False) Then
                        component.RemoveCompositorPassthroughAttribute(name, ComponentAttributeParentControlName, False)
                    End If
                End If
            Else
                If component.GetCompositor(name, False).IsPropertyExists(ComponentAttributeParentIdField, False) Then
                    component.RemoveCompositorPassthroughAttribute(name, ComponentAttributeParentIdField, False)
                End If

                If component.GetCompositor(name, False).IsPropertyExists(ComponentAttributeParentControlName, False) Then
                    component.RemoveCompositorPassthroughAttribute(name, ComponentAttributeParentControlName, False)
                End If
            End If
        End If


    End Sub

    ''' <summary>
    ''' Bind field label to column definition.
    ''' </summary>
    ''' <param name="name">Field label name.</param>
    ''' <param name="consumerName">Represents the producer - consumer link.</param>
    ''' <param name="connectorName"></param>
    ''' <param name="sortable">Determinal whether the label will be a column header or tablesort link.</param>
    ''' <param name="labelText">Display name of the column.</param>
    ''' <param name="colDef">ColumnDefinition.</param>
    ''' <remarks></remarks>
    Friend Shared Sub BindFieldLabel(ByVal name As String, ByVal consumerName As String, ByVal connectorName As String, ByVal sortable As Boolean, ByVal labelText As String, ByVal colDef As SchemaManagement.ColumnDefinition, ByVal insideControlName As String, ByVal isInsideItemTemplate As Boolean, ByVal isPlaceHolder As Boolean, ByVal component As ComponentDefinition)
        ValidateParams(name, component)

        ' A sortable label needs its table, because it becomes an event producer for it.
        If sortable Then
            If consumerName Is Nothing OrElse consumerName.Trim() = "" Then
                Throw New System.ArgumentException("The consumer name cannot be nulll or nothing becuse label is sortable.")
            End If
        End If

        If colDef Is Nothing Then
            Throw New ArgumentException("The column definition cannot be nothing.")
        End If

        ' Computed before the type check, so stored text can replace it when the compositor is
        ' rebuilt.
        Dim displayName As String = GetDisplayName(colDef, labelText)
        Dim compositorType As String = "Literal"
        If sortable Then
            compositorType = "FieldSort"
        End If

        ' Switching between sortable and not sortable changes the type (FieldSort or Literal) and
        ' rebuilds the compositor. Only its Text is carried over. Its other attributes and its
        ' events are dropped by RemoveCompositor.
        If CompositorExists(name, component) Then
            Dim existingType As String = GetCompositorType(name, component)

            ' if the compositor already exists but is not the same type, set the type
            If (BaseClasses.Utils.StringUtils.InvariantUCase(compositorType) <> BaseClasses.Utils.StringUtils.InvariantUCase(existingType)) Then

                If component.GetCompositor(name, False).IsPropertyExists(ComponentAttributeButtonText, False) Then
                    ' Keeps text already set on the label across the rebuild.
                    displayName = component.GetCompositorPassthroughAttribute(name, ComponentAttributeButtonText)
                End If

                RemoveCompositor(name, component)

                CreateCompositor(name, compositorType, component)
            End If
        Else
            CreateCompositor(name, compositorType, component)
        End If

        ' set InsideControl and InsideItemTemplate attributes
        SetInsideAttributes(name, insideControlName, isInsideItemTemplate, component)

        If isPlaceHolder Then
            Return
        End If

        ' Text is written only when absent, so an existing label text is never replaced by the
        ' column name.
        If component.GetCompositor(name, False).IsPropertyExists(ComponentAttributeButtonText, False) = False Then
            CreateOrUpdateCompositorPassthroughAttribute(name, ComponentAttributeButtonText, displayName, component)
        End If

        If sortable Then

            CreateOrUpdateCompositorPassthroughAttribute(name, "Field", colDef.UniqueName, component)

            ' The attribute name is the consumer compositor's Type, read at this point, and its
            ' value is the column's table name.
            CreateOrUpdateCompositorPassthroughAttribute(name, GetCompositorType(consumerName, component), colDef.TableDef.TableName, component)

            ' create only event bindings: table sort
            BindEvents(name, "FieldLabel", consumerName, "Table", isPlaceHolder, component)
        Else
            ' set attributes: e.g. table sort
            CreateOrUpdateCompositorPassthroughAttribute(name, ComponentAttributeInternalUseField, colDef.UniqueName, component)
            CreateOrUpdateCompositorPassthroughAttribute(name, ComponentAttributeInternalUseTable, colDef.TableDef.TableName, component)
        End If

    End Sub


    ''' <summary>
    ''' Bind FieldValue to ColumnDefinition.
    ''' </summary>
    ''' <param name="name">Field name.</param>
    ''' <param name="colDef">Column definition to bind.</param>
    ''' <remarks></remarks>
    Friend Shared Sub BindFieldValue(ByVal name As String, ByVal colDef As SchemaManagement.ColumnDefinition, ByVal editable As Boolean, ByVal insideControlName As String, ByVal isInsideItemTemplate As Boolean, ByVal isPlaceHolder As Boolean, ByVal htmlEncode As Boolean, ByVal component As ComponentDefinition)

        ' Reads the device size from the main form's current design page before any validation.
        ' This method therefore needs that page to be open, even for placeholders.
        Dim DeviceSize As Cdf.Constants.DeviceSizeEnum = DesignerUI.Main.MainForm.Instance.CurrentDesignAndPreviewPage.blockEditor.DeviceSize()

        ' validate input
        ValidateParams(name, component)

        If colDef Is Nothing Then
            Throw New System.ArgumentNullException("The column definition cannot be nothing.")
        End If

        ' set default values
        Dim exists As Boolean = component.IsCompositorExisting(name)

        ' 'exists' is captured before this call. The first-time defaults below (NullValueText,
        ' HtmlEncodeWhiteSpace, popup and image settings) are written only for a new field value,
        ' so user edits survive a rebind. CreateCompositor does nothing when the compositor
        ' exists, even if its type is not FieldValue.
        CreateCompositor(name, "FieldValue", component)

        ' don't set Table - just set the field name
        If Not isPlaceHolder Then
            ' The Table attribute is set at the end of the method, after the placeholder return.
            component.CreateOrUpdateCompositorAttribute(name, "Field", colDef.UniqueName)
        End If

        ' Don't overwrite existing display style
        Dim existingDisplayStyle As String = ""

        If component.IsCompositorAttributeExisting(name, "FieldDisplayStyle") Then
            existingDisplayStyle = component.GetCompositorAttribute(name, "FieldDisplayStyle")
        End If

        Dim isDisplayStyleValid As Boolean = True

        ' A stored display style is kept when it fits the editable flag. An empty or unfitting one
        ' is replaced by a style derived from the column below.
        If existingDisplayStyle IsNot Nothing AndAlso existingDisplayStyle <> "" Then
            isDisplayStyleValid = IsFieldValueDisplayStyleValid(existingDisplayStyle, editable)
        End If

        If existingDisplayStyle Is Nothing OrElse existingDisplayStyle = "" OrElse Not isDisplayStyleValid Then

            ' set type
            Dim hasFKs As Boolean = False

            ' Only explicit foreign keys lead to a DropDownList.
            hasFKs = colDef.GetForeignKeys(False, GalvaVik.Designer.SchemaManagement.ForeignKey.ForeignKeyType.Explicit).Count > 0

            existingDisplayStyle = GetFieldValueDisplayStyle(colDef.Type, hasFKs, colDef.Constraint, editable)

        End If

        ' A style that no longer fits is dropped together with the whole compositor, so every
        ' earlier pass-through attribute is lost. Only Field is restored. This uses the
        ' definition's own RemoveCompositor, not PanelBinder.RemoveCompositor, so RemoveEvents is
        ' not run. 'exists' is still True afterwards, so the first-time defaults below see the
        ' compositor as existing.
        If Not isDisplayStyleValid Then
            component.RemoveCompositor(name, False)
            CreateCompositor(name, "FieldValue", component)
            CreateOrUpdateCompositorAttribute(name, "Field", colDef.UniqueName, component)
        End If

        If editable Then

            ' special handling for different types of FieldValue compositors

            ' set max length for a text box - if the field is a string
            If existingDisplayStyle = "TextBox" Then
                Select Case colDef.Type
                    Case "Password"
                        ' TextMode is set to Password only the first time, so a user's later
                        ' change is kept.
                        If component.GetCompositor(name, False).IsPropertyExists("TextMode", False) = False Then
                            ' if this is the first time this is being set, then set it to the password mode
                            CreateOrUpdateCompositorPassthroughAttribute(name, "TextMode", "Password", component)
                        End If
                    Case "String", "Very Large String"

                        ' The sizing below runs only while FieldDisplayStyle is absent. That style
                        ' is written after this block, so it holds on the first binding or after
                        ' the compositor was rebuilt above. Sizes a user set later are kept on
                        ' rebinding.
                        Try

                            ' provide for rich text editing for large Fields
                            If (component.IsCompositorAttributeExisting(name, "FieldDisplayStyle") = False) Then

                                ' LengthSet must parse as a decimal. If it does not, the Catch
                                ' below skips all sizing and the TextBox keeps its defaults.
                                Dim lengthSet As Decimal = Decimal.Parse(colDef.LengthSet)
                                ' The width is 1.5 times the length, with the length capped at 40
                                ' first, so the width is 60 at most. Convert.ToInt32 rounds half
                                ' to even: length 5 gives 7.5, then 8; length 3 gives 4.5, then 4.
                                Dim textboxSize As Integer = Convert.ToInt32(1.5D * Math.Min(lengthSet, 40D))

                                ' A string goes multi-line only when its length exceeds the width,
                                ' which for ordinary strings means lengths over 60. Length 100
                                ' gives width 60 and ceiling(100/60) = 2 rows. Length 500 gives 9,
                                ' capped at 6 rows. A Very Large String always goes multi-line.
                                If lengthSet > textboxSize Or colDef.Type = "Very Large String" Then
                                    ' For a Very Large String with LengthSet 0, the width is 0 and
                                    ' this division throws. The Catch then skips all the
                                    ' multi-line settings.
                                    Dim rowCount As Integer = Convert.ToInt32(Math.Min(Math.Ceiling(lengthSet / textboxSize), 6D))

                                    ' A Very Large String ignores the computed size and always
                                    ' gets 60 columns by 6 rows.
                                    If colDef.Type = "Very Large String" Then
                                        textboxSize = 60
                                        rowCount = 6
                                    End If

                                    CreateOrUpdateCompositorPassthroughAttribute(name, "TextMode", "MultiLine", component)
                                    CreateOrUpdateCompositorPassthroughAttribute(name, "Rows", rowCount.ToString(), component)
                                    CreateOrUpdateCompositorPassthroughAttribute(name, FieldFilterTextBoxSize, textboxSize.ToString(), component)
                                    ' The rich text editor default depends on the device size read
                                    ' at the top of the method.
                                    CreateOrUpdateCompositorPassthroughAttribute(name, "RichTextEditorType", Cdf.ComponentDefinitionRoutines.getDefaultRTEValue("RichTextEditorType", DeviceSize), component)

                                End If
                            End If
                        Catch ex As Exception
                        End Try

                End Select

            ElseIf existingDisplayStyle = "DropDownList" Then
                'On the edit panel the DDL starts to resize when you selcet a value.
                CreateOrUpdateCompositorPassthroughAttribute(name, "onkeypress", "dropDownListTypeAhead(this,false)", component)
            End If

            ' Written after the TextBox sizing, which tests for the absence of this attribute to
            ' detect a first binding.
            CreateOrUpdateCompositorAttribute(name, "FieldDisplayStyle", existingDisplayStyle, component)

            ' set FieldValue CssClass & UncheckedValue

            If BaseClasses.Utils.StringUtils.InvariantUCase(colDef.Type) = "BOOLEAN" Then
                ' Boolean columns get UncheckedValue 'No' and no CssClass. The type test ignores
                ' case.
                CreateOrUpdateCompositorPassthroughAttribute(name, ComponentAttributeUncheckedValue, "No", component)
            Else
                CreateOrUpdateCompositorPassthroughAttribute(name, "CssClass", FieldValueCssClass, component)
            End If

            ' set server validator - must be set on page

            If Not isPlaceHolder Then

                ' Validator settings live on the field compositor under keys prefixed with its
                ' name. For 'Price' the key is 'PriceRequiredFieldValidator:Enabled'.
                ' UpdatePassthroughAttributeForRename moves these keys when the compositor is
                ' renamed.
                Dim validatorName As String = name + "RequiredFieldValidator"

                ' A required column always forces the validator on. A non-required one writes
                ' False only when no Enabled value exists yet, so a user's choice is kept.
                If colDef.Required Then

                    CreateOrUpdateCompositorPassthroughAttribute(name, validatorName + ":Enabled", Boolean.TrueString, component)

                    CreateOrUpdateCompositorPassthroughAttribute(name, validatorName + ":Text", "*", component)

                    If BaseClasses.Utils.StringUtils.InvariantUCase(existingDisplayStyle).Equals(BaseClasses.Utils.StringUtils.InvariantUCase("DropDownList")) Then
                        ' The required validator treats the '--PLEASE_SELECT--' item as no
                        ' selection, so leaving the list on it fails validation.
                        CreateOrUpdateCompositorPassthroughAttribute(name, validatorName + ":InitialValue", "--PLEASE_SELECT--", component)
                    End If
                Else
                    If Not component.IsCompositorPassThroughAttributeExisting(name, validatorName + ":Enabled") Then
                        CreateOrUpdateCompositorPassthroughAttribute(name, validatorName + ":Enabled", Boolean.FalseString, component)
                    End If
                End If

            End If

        Else
            ' Read-only branch: the style is written without the TextBox and validator handling
            ' above.
            CreateOrUpdateCompositorAttribute(name, "FieldDisplayStyle", existingDisplayStyle, component)

            ' Readonly controls need to have NullValueText set 
            If Not isPlaceHolder AndAlso Not exists Then
                ' Written only for new, non-placeholder field values. The Image block below
                ' removes it again for images.
                CreateOrUpdateCompositorPassthroughAttribute(name, "NullValueText", "&nbsp;", component)
            End If

            ' set FieldValue CssClass for readonly fields
            If existingDisplayStyle = "Literal" Then

                ' Clears the CssClass and UncheckedValue that an earlier editable binding of the
                ' same field may have left.
                If component.GetCompositor(name, False).IsPropertyExists("CssClass", False) Then
                    component.RemoveCompositorPassthroughAttribute(name, "CssClass", False)
                End If

                If component.GetCompositor(name, False).IsPropertyExists(ComponentAttributeUncheckedValue, False) Then
                    component.RemoveCompositorPassthroughAttribute(name, ComponentAttributeUncheckedValue, False)
                End If

            End If

            ' add HtmlEncodeWhiteSpace if it's true
            If htmlEncode AndAlso Not exists Then
                ' Set only on the first binding, so a later switch to off is kept.
                CreateOrUpdateCompositorPassthroughAttribute(name, ComponentAttributeHtmlEncodeWhiteSpace, "True", component)
            End If

            ' set popup attributes with defaults
            Dim defPopupThreshold As String = GalvaVik.Designer.AppInfoSettings.Current.GetOptionString("DisplayPopupThreshold", "GeneralAppOptions/TextControls", "", Cdf.Constants.DeviceSizeEnum.Large)
            Dim defFieldMaxLength As String = ""
            Dim mobileDefFieldMaxLength As String
            If DeviceSize = Cdf.Constants.DeviceSizeEnum.Small Then
                mobileDefFieldMaxLength = AppInfoSettings.Current.GetOptionString("LimitTextOnPage", "GeneralAppOptions/MobileTextControls", "", Cdf.Constants.DeviceSizeEnum.Large)
            Else
                defFieldMaxLength = AppInfoSettings.Current.GetOptionString("LimitTextOnPage", "GeneralAppOptions/TextControls", "", Cdf.Constants.DeviceSizeEnum.Large)
            End If


            Dim compositorPopup As ComponentAttributeGroup = component.GetCompositor(name, False)
            ' Popup defaults go only on a new Label or Literal. Values already present are never
            ' overwritten.
            If Not exists And (existingDisplayStyle = "Label" Or existingDisplayStyle = "Literal") Then
                If Not compositorPopup.IsPropertyExists("PopupThreshold", True) Then
                    CreateOrUpdateCompositorPassthroughAttribute(name, "PopupThreshold", "Default", component)
                End If
                If Not compositorPopup.IsPropertyExists("PopupDisplay", True) Then
                    CreateOrUpdateCompositorPassthroughAttribute(name, "PopupDisplay", "True", component)
                End If
                If Not compositorPopup.IsPropertyExists("FieldMaxLength", True) Then
                    CreateOrUpdateCompositorPassthroughAttribute(name, "FieldMaxLength", "Default", component)
                End If

                If Not compositorPopup.IsPropertyExists("PopupWindowTitle", True) Then
                    CreateOrUpdateCompositorPassthroughAttribute(name, "PopupWindowTitle", colDef.DefaultUiName, component)
                End If
                If Not compositorPopup.IsPropertyExists("PopupWindowPersist", True) Then
                    CreateOrUpdateCompositorPassthroughAttribute(name, "PopupWindowPersist", "False", component)
                End If
                If Not compositorPopup.IsPropertyExists("PopupWindowHeight", True) Then
                    CreateOrUpdateCompositorPassthroughAttribute(name, "PopupWindowHeight", "200", component)
                End If
                If Not compositorPopup.IsPropertyExists("PopupWindowWidth", True) Then
                    CreateOrUpdateCompositorPassthroughAttribute(name, "PopupWindowWidth", "300", component)
                End If
                If Not compositorPopup.IsPropertyExists("PopupWindowScrollBar", True) Then
                    CreateOrUpdateCompositorPassthroughAttribute(name, "PopupWindowScrollBar", "True", component)
                End If
            End If

        End If

        ' Runs for both editable and read-only bindings of a new Image field. It comes after the
        ' read-only block so it can remove the NullValueText that block just wrote.
        If existingDisplayStyle = "Image" And Not exists Then
            Dim compositorImage As ComponentAttributeGroup = component.GetCompositor(name, False)
            ' set popup attributes with defaults
            If Not compositorImage.IsPropertyExists("PopupDisplay", True) Then
                CreateOrUpdateCompositorPassthroughAttribute(name, "PopupDisplay", "True", component)
            End If
            If Not compositorImage.IsPropertyExists("ImagePercentSize", True) Then
                CreateOrUpdateCompositorPassthroughAttribute(name, "ImagePercentSize", "Default", component)
            End If

            If Not compositorImage.IsPropertyExists("PopupWindowTitle", True) Then
                CreateOrUpdateCompositorPassthroughAttribute(name, "PopupWindowTitle", colDef.DefaultUiName, component)
            End If
            If Not compositorImage.IsPropertyExists("PopupWindowPersist", True) Then
                CreateOrUpdateCompositorPassthroughAttribute(name, "PopupWindowPersist", "False", component)
            End If
            If Not compositorImage.IsPropertyExists("PopupWindowHeight", True) Then
                CreateOrUpdateCompositorPassthroughAttribute(name, "PopupWindowHeight", "200", component)
            End If
            If Not compositorImage.IsPropertyExists("PopupWindowWidth", True) Then
                CreateOrUpdateCompositorPassthroughAttribute(name, "PopupWindowWidth", "300", component)
            End If
            If Not compositorImage.IsPropertyExists("PopupWindowScrollBar", True) Then
                CreateOrUpdateCompositorPassthroughAttribute(name, "PopupWindowScrollBar", "True", component)
            End If
            If compositorImage.IsPropertyExists("NullValueText", True) Then
                compositorImage.RemoveProperty("NullValueText", True)
            End If
        End If

        ' set InsideControl and InsideItemTemplate attributes
        SetInsideAttributes(name, insideControlName, isInsideItemTemplate, component)

        ' Placeholders stop here, after the container attributes. They keep their placement but
        ' get no Table or data source.
        If isPlaceHolder Then
            Return
        End If

        ' set pass-through attributes 
        CreateOrUpdateCompositorAttribute(name, "Table", colDef.TableDef.TableName, component)
        ' Field values always get the fixed data source 'Parent'. BindRecord and BindTable store
        ' caller-given data sources under the same key.
        CreateOrUpdateCompositorPassthroughAttribute(name, "InternalUse:DataSource", "Parent", component)

    End Sub

    ''' <summary>
    ''' Bind FieldFilter to column definition.
    ''' </summary>
    ''' <param name="name">The filter name.</param>
    ''' <param name="consumerName">Represents the producer - consumer link.</param>
    ''' <param name="connectorName"></param>
    ''' <param name="colDef">column definition.</param>
    ''' <remarks></remarks>
    Friend Shared Sub BindFieldFilter(ByVal name As String, ByVal consumerName As String, ByVal connectorName As String, ByVal colDef As SchemaManagement.ColumnDefinition, ByVal insideControlName As String, ByVal isInsideItemTemplate As Boolean, ByVal isPlaceHolder As Boolean, ByVal component As ComponentDefinition, ByVal tableDef As SchemaManagement.XmlTableDefinition, ByVal FromFilter As String, ByVal ToFilter As String, ByVal FilterText As String)
        ' Columns that can take a range filter become a From/To pair named by fromFilter and
        ' toFilter. The name parameter and the checks below are then not used.
        If AppWizardUtils.CanHaveRangeFilter(tableDef, colDef) Then
            BindRangeFilter(name, consumerName, connectorName, colDef, insideControlName, isInsideItemTemplate, isPlaceHolder, component, FromFilter, ToFilter, FilterText)
        Else

            ValidateParams(name, component)

            ' validate query definition
            If consumerName Is Nothing OrElse consumerName.Trim() = "" Then
                Throw New ArgumentException("The consumer name cannot be nothing.")
            End If

            If colDef Is Nothing Then
                Throw New ArgumentNullException("The column definition cannot be null")
            End If

            ' Type, display style, CSS, operator and event are set only when the filter is
            ' created. An existing filter keeps them even if the column type has changed.
            If Not CompositorExists(name, component) Then
                ' create filter compositor

                Dim componentType As String = "FieldFilter"
                Dim componentDisplayStyle As String = "DropDownList"

                ' Date columns get a DateFilter with a TextBox; all others get a FieldFilter with
                ' a DropDownList.
                If AppWizardUtils.isDate(colDef.Type) Then
                    componentDisplayStyle = "TextBox"
                    componentType = "DateFilter"
                End If

                CreateCompositor(name, componentType, component)
                CreateOrUpdateCompositorAttribute(name, "FieldDisplayStyle", componentDisplayStyle, component)

                ' add CssClass for TextBox

                CreateOrUpdateCompositorPassthroughAttribute(name, String.Format(FieldFilterCssClass, name, componentDisplayStyle), FieldFilterCssClassValue, component)

                ' The format strings have no placeholders, so the keys are always 'CssClass' above
                ' and 'Columns' here.
                If componentDisplayStyle = "TextBox" Then
                    CreateOrUpdateCompositorPassthroughAttribute(name, String.Format(FieldFilterTextBoxSize, name, componentDisplayStyle), FieldFilterTextBoxSizeValue, component)
                Else
                    CreateOrUpdateCompositorPassthroughAttribute(name, "onkeypress", "dropDownListTypeAhead(this,false)", component)
                End If

                ' bind filter operator and producer / consumer event 
                If Not isPlaceHolder Then

                    ' DropDownList filters match with '=', and TextBox (date) filters with '>='.
                    Dim filterOperator As String = "="

                    If componentDisplayStyle = "TextBox" Then
                        ' if textbox is used, use the >= default filter operator
                        filterOperator = ">="
                    End If

                    CreateOrUpdateCompositorPassthroughAttribute(name, "FilterOperator", filterOperator, component)

                    ' bind producer / consumer event 
                    ' if the filter is in a TabularLayout then event bindings will be setup between the filter and 
                    ' the tableControl's TabularLayout. But this still points to event binding between filters and tables
                    BindEvents(name, "FieldFilter", consumerName, "Table", isPlaceHolder, component)
                End If
            End If

            ' set InsideControl and InsideItemTemplate attributes
            SetInsideAttributes(name, insideControlName, isInsideItemTemplate, component)

            ' Field and table are refreshed on every call, unlike the creation-time settings
            ' above.
            If Not isPlaceHolder Then
                ' set filter field and table - data readers are set during query definition / placeholders are set by pagedesigner
                CreateOrUpdateCompositorPassthroughAttribute(name, "Field", colDef.UniqueName, component)
                CreateOrUpdateCompositorPassthroughAttribute(name, ComponentAttributeInternalUseTable, colDef.TableDef.TableName, component)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Builds a From/To pair of TextBox filters on one column, with a 'Txt:To' text between them.
    ''' FilterText names that text compositor. It, fromFilter and toFilter must all be non-blank.
    ''' </summary>
    Private Shared Sub BindRangeFilter(ByVal name As String, ByVal consumerName As String, ByVal connectorName As String, ByVal colDef As SchemaManagement.ColumnDefinition, ByVal insideControlName As String, ByVal isInsideItemTemplate As Boolean, ByVal isPlaceHolder As Boolean, ByVal component As ComponentDefinition, ByVal fromFilter As String, ByVal toFilter As String, ByVal FilterText As String)
        ' The text is created before the checks below, so it stays in place if a later check
        ' throws. It is never marked as inside an item template.
        BindText(FilterText, ToText, True, insideControlName, False, component)

        Dim FromComponentName As String = fromFilter
        Dim ToComponentName As String = toFilter

        Dim compositorType As String = "FieldFilter"
        If AppWizardUtils.isDate(colDef.Type) Then
            compositorType = "DateFilter"
        End If

        Dim displayStyle As String = "TextBox"

        ' consumerName could be null and component shoudln't validates it.
        If consumerName Is Nothing OrElse consumerName.Trim() = "" Then
            Throw New ArgumentException("The consumer name cannot be nothing.")
        End If

        If colDef Is Nothing Then
            Throw New ArgumentNullException("The column definition cannot be null")
        End If

        ValidateParams(FromComponentName, component)

        If Not CompositorExists(FromComponentName, component) Then

            CreateCompositor(FromComponentName, compositorType, component)
            CreateOrUpdateCompositorAttribute(FromComponentName, "FieldDisplayStyle", displayStyle, component)
            CreateOrUpdateCompositorPassthroughAttribute(FromComponentName, String.Format(FieldFilterCssClass, FromComponentName, displayStyle), FieldFilterCssClassValue, component)
            CreateOrUpdateCompositorPassthroughAttribute(FromComponentName, String.Format(FieldFilterTextBoxSize, FromComponentName, displayStyle), FieldFilterTextBoxSizeValue, component)

            If AppWizardUtils.isDate(colDef.Type) Then
                CreateOrUpdateCompositorPassthroughAttribute(FromComponentName, "OnKeyUp", AppWizardUtils.CurrentCultureDateFormat(), component)
                ' The stored value includes its double quotes. The From box starts at midnight and
                ' the To box ends at 23:59:59, so a date-only range covers the whole last day.
                CreateOrUpdateCompositorPassthroughAttribute(FromComponentName, "TimeString", """00:00:00""", component)
            End If

            If Not isPlaceHolder Then
                ' Both ends are inclusive: From uses '>=' and To uses '<='.
                Dim filterOperator As String = ">="
                CreateOrUpdateCompositorPassthroughAttribute(FromComponentName, "FilterOperator", filterOperator, component)

                BindEvents(FromComponentName, "FieldFilter", consumerName, "Table", isPlaceHolder, component)

            End If

        End If

        ' set InsideControl and InsideItemTemplate attributes
        SetInsideAttributes(FromComponentName, insideControlName, isInsideItemTemplate, component)

        ' Field and table are refreshed on every call, even for an existing filter.
        If Not isPlaceHolder Then
            CreateOrUpdateCompositorPassthroughAttribute(FromComponentName, "Field", colDef.UniqueName, component)
            CreateOrUpdateCompositorPassthroughAttribute(FromComponentName, ComponentAttributeInternalUseTable, colDef.TableDef.TableName, component)
        End If

        ValidateParams(ToComponentName, component)
        If Not CompositorExists(ToComponentName, component) Then

            CreateCompositor(ToComponentName, compositorType, component)
            CreateOrUpdateCompositorAttribute(ToComponentName, "FieldDisplayStyle", displayStyle, component)
            CreateOrUpdateCompositorPassthroughAttribute(ToComponentName, String.Format(FieldFilterCssClass, ToComponentName, displayStyle), FieldFilterCssClassValue, component)
            CreateOrUpdateCompositorPassthroughAttribute(ToComponentName, String.Format(FieldFilterTextBoxSize, ToComponentName, displayStyle), FieldFilterTextBoxSizeValue, component)

            If AppWizardUtils.isDate(colDef.Type) Then
                CreateOrUpdateCompositorPassthroughAttribute(ToComponentName, "OnKeyUp", AppWizardUtils.CurrentCultureDateFormat(), component)
                CreateOrUpdateCompositorPassthroughAttribute(ToComponentName, "TimeString", """23:59:59""", component)
            End If

            If Not isPlaceHolder Then
                Dim filterOperator As String = "<="
                CreateOrUpdateCompositorPassthroughAttribute(ToComponentName, "FilterOperator", filterOperator, component)

                BindEvents(ToComponentName, "FieldFilter", consumerName, "Table", isPlaceHolder, component)
            End If


        End If
        SetInsideAttributes(ToComponentName, insideControlName, isInsideItemTemplate, component)

        If Not isPlaceHolder Then
            ' set filter field and table - data readers are set during query definition / placeholders are set by pagedesigner
            CreateOrUpdateCompositorPassthroughAttribute(ToComponentName, "Field", colDef.UniqueName, component)
            CreateOrUpdateCompositorPassthroughAttribute(ToComponentName, ComponentAttributeInternalUseTable, colDef.TableDef.TableName, component)

        End If
    End Sub


    ''' <summary>
    ''' False for any name starting with 'From' or 'To', compared ignoring case. 'FromPrice1' and
    ''' 'ToPrice1' return False, and 'Price1' returns True.
    ''' </summary>
    Friend Shared Function IsValidDateFilterName(ByVal filterName As String) As Boolean
        If StringUtils.InvariantUCase(filterName).StartsWith(StringUtils.InvariantUCase("From")) OrElse StringUtils.InvariantUCase(filterName).StartsWith(StringUtils.InvariantUCase("To")) Then
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Bind field filter button.
    ''' </summary>
    ''' <param name="name">The name of the button.</param>
    ''' <remarks></remarks>
    Friend Shared Sub BindFieldFilterButton(ByVal name As String, ByVal buttonType As String, ByVal imageUrl As String, ByVal relativeFilePath As String, ByVal filters As Collections.ArrayList, ByVal consumerName As String, ByVal consumerType As String, ByVal insideControlName As String, ByVal isInsideItemTemplate As Boolean, ByVal isPlaceHolder As Boolean, ByVal component As ComponentDefinition)
        ValidateParams(name, component)
        If filters Is Nothing Then
            Throw New ArgumentNullException("The filters list cannot be nothing.")
        End If

        ' With no filters, the button is removed along with its events. With filters, it is
        ' created, or kept if it exists.
        If filters.Count > 0 Then
            ' Convert the name of filters to control id.
            Dim validDateNames As Collections.ArrayList = New Collections.ArrayList(10)
            Dim filter As String
            For Each filter In filters
                If IsValidDateFilterName(filter) Then
                    ' The button's consumers are control IDs, while the events bound in the loop
                    ' below use the component names.
                    validDateNames.Add(NamingPolicy.GetControlIdFromComponentName(filter))
                End If
            Next

            ' Bound with the Search command, no validation, and the resource text
            ' 'Btn:SearchGoButtonText'. createEvents is False, so events come only from the
            ' consumers list. An existing button is left unchanged by BindButton.
            BindButton(name, buttonType, consumerName, consumerType, "", imageUrl, "", "False", ButtonSearchCommandName, False, "", validDateNames, "", "", "", False, SearchGoButtonText, True, relativeFilePath, insideControlName, isInsideItemTemplate, component, Nothing, Nothing, Nothing)
            ' set InsideControl and InsideItemTemplate attributes
            SetInsideAttributes(name, insideControlName, isInsideItemTemplate, component)

            ' add ProducerConsumer event for DateFilter buttons to open popup
            For Each filter In filters
                ' Runs on every call. BindConsumer skips a consumer already listed, so repeated
                ' calls add nothing.
                If IsValidDateFilterName(filter) Then
                    BindEvents(name, buttonType, filter, "FieldFilter", isPlaceHolder, component)
                End If
            Next
        Else
            If CompositorExists(name, component) Then
                RemoveCompositor(name, component)
            End If
        End If


    End Sub

    ''' <summary>
    ''' Bind to search filter.
    ''' </summary>
    ''' <param name="name">The search filter name.</param>
    ''' <param name="consumerName">Represents the consumer of the producer - consumer link.</param>
    ''' <param name="connectorName">Represents the name of the producer.</param>
    ''' <param name="searchLabelName">Name of the label of search filter.</param>
    ''' <param name="searchOperation">The search operation.</param>
    ''' <param name="isCaseSensitive">Ture is case sensitive is on, false otherwise.</param>
    ''' <param name="columnDefinitions">Array of column definitions.</param>
    ''' <param name="buttonName">The name of the go button.</param>
    ''' <param name="buttonType">The Type of the button.</param>
    ''' <param name="buttonImageUrl">The image url of the button if the type is ImageButton.</param>
    ''' <param name="buttonRelativeLayoutFileName">The relative layout path of the Layout attribute.</param>
    ''' <remarks></remarks>
    Friend Shared Sub BindSearchFilter(ByVal name As String, ByVal consumerName As String, ByVal connectorName As String, ByVal searchLabelName As String, ByVal searchOperation As String, ByVal isCaseSensitive As Boolean, ByVal columnDefinitions() As SchemaManagement.ColumnDefinition, ByVal buttonName As String, ByVal buttonType As String, ByVal buttonImageUrl As String, ByVal buttonRelativeLayoutFileName As String, ByVal insideControlName As String, ByVal isInsideItemTemplate As Boolean, ByVal isPlaceHolder As Boolean, ByVal component As ComponentDefinition)

        ValidateParams(name, component)

        ' Only Nothing is rejected. An empty array stores empty Fields and an empty table.
        If columnDefinitions Is Nothing Then
            Throw New ArgumentException("The column definition cannot be nothing or empty.")
        End If

        ' CSS and the event to the table are set only when the filter is created.
        If Not component.IsCompositorExisting(name) Then
            CreateCompositor(name, "SearchFilter", component)

            ' add pass-through properties
            component.CreateOrUpdateCompositorPassthroughAttribute(name, String.Format(FieldFilterCssClass, name), SearchCssClass, False)

            If Not isPlaceHolder Then
                ' bind producer / consumer event to tableControll
                BindEvents(name, "SearchFilter", consumerName, "Table", isPlaceHolder, component)
            End If
        End If

        ' set InsideControl and InsideItemTemplate attributes
        SetInsideAttributes(name, insideControlName, isInsideItemTemplate, component)

        ' Set pass-through attributes on search filter
        If (Not isPlaceHolder) Then
            component.CreateOrUpdateCompositorPassthroughAttribute(name, "CaseSensitive", isCaseSensitive.ToString(), False)
            component.CreateOrUpdateCompositorPassthroughAttribute(name, "FilterOperator", searchOperation, False)

            ' Set the Fields using a comma separated list of column names.
            Dim columnDef As SchemaManagement.ColumnDefinition

            Dim tableName As String = ""
            Dim fields As String = ""
            ' Fields becomes a comma list of column names, such as 'Name,City'. The table recorded
            ' is that of the last column.
            For Each columnDef In columnDefinitions
                If fields.Length > 0 Then
                    fields += ","
                End If
                fields += columnDef.UniqueName
                tableName = columnDef.TableDef.TableName
            Next
            component.CreateOrUpdateCompositorPassthroughAttribute(name, "Fields", fields, False)
            component.CreateOrUpdateCompositorPassthroughAttribute(name, ComponentAttributeInternalUseTable, tableName, False)
        End If

        ' bind search label
        If (searchLabelName IsNot Nothing AndAlso searchLabelName.Trim() <> "" AndAlso Not component.IsCompositorExisting(searchLabelName)) Then
            'if search lable exists use previously defined search label and set correct html atttributes
            'bind the search filter label with literal text label
            CreateCompositor(searchLabelName, ComponentAttributeButtonText, component)
            ' The search label is created only when absent. Its compositor type is 'Text', and its
            ' text is the resource 'Txt:SearchFor'. An existing label is left as it is.
            component.CreateOrUpdateCompositorPassthroughAttribute(searchLabelName, ComponentAttributeButtonText, SearchForText, Cdf.Generated.PassThroughValueType.Resource)
        End If

        ' bind go button
        If (buttonName IsNot Nothing AndAlso buttonName.Trim() <> "") Then
            ' The go button consumes the filter through its control ID. BindButton binds the
            ' events even for a placeholder, since it passes False for isPlaceHolder.
            Dim consumers As Collections.ArrayList = New Collections.ArrayList(1)

            consumers.Add(NamingPolicy.GetControlIdFromComponentName(name))

            BindButton(buttonName, buttonType, name, "SearchFilter", "", buttonImageUrl, "", Boolean.FalseString, ButtonSearchCommandName, False, "", consumers, "", "", "", False, SearchGoButtonText, True, buttonRelativeLayoutFileName, insideControlName, isInsideItemTemplate, component, Nothing, Nothing, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Binds page total to a column definition.
    ''' </summary>
    ''' <param name="name">Statistic name.</param>
    ''' <param name="colDef">Column definition.</param>
    ''' <remarks></remarks>
    Friend Shared Sub BindPageTotal(ByVal name As String, ByVal colDef As SchemaManagement.ColumnDefinition, ByVal insideControlName As String, ByVal isInsideItemTemplate As Boolean, ByVal isPlaceHolder As Boolean, ByVal component As ComponentDefinition)
        ' A page total is a Sum over the current page. BindGrandTotal uses the scope 'AllPages'.
        BindFieldStatistic(name, "Sum", ComponentNameCurrentPage, colDef, insideControlName, isInsideItemTemplate, isPlaceHolder, component)
    End Sub

    ''' <summary>
    ''' Bind PageTotalText
    ''' </summary>
    ''' <param name="name">Statistic name.</param>
    ''' <remarks></remarks>
    Friend Shared Sub BindPageTotalText(ByVal name As String, ByVal insideControlName As String, ByVal isInsideItemTemplate As Boolean, ByVal component As ComponentDefinition)
        BindText(name, PageTotalText, True, insideControlName, isInsideItemTemplate, component)
    End Sub

    ''' <summary>
    ''' Bind grand total to a column definition.
    ''' </summary>
    ''' <param name="name">Statistic name.</param>
    ''' <param name="colDef">Column definition.</param>
    ''' <remarks></remarks>
    Friend Shared Sub BindGrandTotal(ByVal name As String, ByVal colDef As SchemaManagement.ColumnDefinition, ByVal insideControlName As String, ByVal isInsideItemTemplate As Boolean, ByVal isPlaceHolder As Boolean, ByVal component As ComponentDefinition)
        BindFieldStatistic(name, "Sum", "AllPages", colDef, insideControlName, isInsideItemTemplate, isPlaceHolder, component)
    End Sub

    ''' <summary>
    ''' Bind GrandTotalText
    ''' </summary>
    ''' <param name="name">Statistic name.</param>
    ''' <remarks></remarks>
    Friend Shared Sub BindGrandTotalText(ByVal name As String, ByVal insideControlName As String, ByVal isInsideItemTemplate As Boolean, ByVal component As ComponentDefinition)
        BindText(name, GrandTotalText, True, insideControlName, isInsideItemTemplate, component)
    End Sub

    ''' <summary>
    ''' Binds field statistic to a column definition.
    ''' </summary>
    ''' <param name="name">Statistic name.</param>
    ''' <param name="fieldStatisticType">Field statistic type.</param>
    ''' <param name="fieldStatisticScope">Field statistic scope.</param>
    ''' <param name="colDef">Column definition.</param>
    ''' <remarks></remarks>
    Friend Shared Sub BindFieldStatistic(ByVal name As String, ByVal fieldStatisticType As String, ByVal fieldStatisticScope As String, ByVal colDef As SchemaManagement.ColumnDefinition, ByVal insideControlName As String, ByVal isInsideItemTemplate As Boolean, ByVal isPlaceHolder As Boolean, ByVal component As ComponentDefinition)

        ValidateParams(name, component)

        ' The type must be 'Sum' or empty, and the scope 'CurrentPage', 'AllPages' or empty. The
        ' comparisons are exact.
        If fieldStatisticType <> "Sum" AndAlso fieldStatisticType <> "" Then
            Throw New ArgumentException("The field statistics type can only be one Cdf.Constants.FieldStatisticType.")
        End If

        If (fieldStatisticScope <> ComponentNameCurrentPage AndAlso fieldStatisticScope <> "AllPages" AndAlso fieldStatisticScope <> "") Then
            Throw New ArgumentException("The field statistics scope can only be one Cdf.Constants.FieldStatisticScope.")
        End If

        If colDef Is Nothing Then
            Throw New ArgumentException("The columnd definition cannot be nothing.")
        End If

        ' Everything is set only when the statistic is created. An existing one keeps its type,
        ' scope, table and field even if another column is passed.
        If Not component.IsCompositorExisting(name) Then
            CreateCompositor(name, "FieldStatistic", component)
            component.CreateOrUpdateCompositorAttribute(name, "FieldStatisticType", fieldStatisticType)
            component.CreateOrUpdateCompositorAttribute(name, "FieldStatisticScope", fieldStatisticScope)

            ' set InsideControl and InsideItemTemplate attributes
            SetInsideAttributes(name, insideControlName, isInsideItemTemplate, component)

            If isPlaceHolder Then
                Return
            End If
            component.CreateOrUpdateCompositorPassthroughAttribute(name, "Table", colDef.TableDef.TableName, False)
            component.CreateOrUpdateCompositorPassthroughAttribute(name, "Field", colDef.UniqueName, False)
        End If

    End Sub

    ''' <summary>
    ''' Bind table name as the title text of the panel type.
    ''' </summary>
    ''' <param name="name">The panel name.</param>
    ''' <remarks></remarks>
    Friend Shared Sub BindSelection(ByVal name As String, ByVal insideControlName As String, ByVal isInsideItemTemplate As Boolean, ByVal component As ComponentDefinition)
        CreateCompositor(name, "Selection", component)
        SetInsideAttributes(name, insideControlName, isInsideItemTemplate, component)
    End Sub

    ''' <summary>
    ''' Bind the dialog title to panel type.
    ''' </summary>
    ''' <param name="name">The dialog title name.</param>
    ''' <param name="tableName">The table name.</param>
    ''' <param name="panelType">The panel type. For example, record or table.</param>
    ''' <param name="isTableTitle">Whether the title text is in table panel or not.</param>
    ''' <param name="overwrite">True if the title text is overwriteen, false otherwise.</param>
    ''' <remarks></remarks>
    Friend Shared Sub BindDialogTitle(ByVal name As String, ByVal tableName As String, ByVal panelType As String, ByVal isTableTitle As Boolean, ByVal overwrite As Boolean, ByVal insideControlName As String, ByVal isInsideItemTemplate As Boolean, ByVal isPlaceHolder As Boolean, ByVal component As ComponentDefinition)
        ValidateParams(name, component)

        ' if the compositor exits, and no overwrite is requested then return
        If component.IsCompositorExisting(name) = True AndAlso overwrite = False Then
            Return
        End If

        ' set for all other cases

        ' create the Html compositor
        CreateCompositor(name, "Html", component)

        ' set default text for the title
        Dim titleText As String = ""

        ' use AppFiles.Util instead of panelWizardUtils
        If (PanelTemplateManager.IsRecordPanel(panelType) OrElse PanelTemplateManager.IsTablePanel(panelType)) Then
            ' Only record and table panels get the table's UI name as the title. Other panel types
            ' start from an empty title.
            titleText = CommonUtils.ConvertDBNameToUIName(tableName, True)
        End If

        ' set the text type to "Literal"
        Dim textType As Cdf.Generated.PassThroughValueType = Cdf.Generated.PassThroughValueType.Literal

        ' set Add/Edit/Show/SignIn/SignOut record title text
        If (Not isTableTitle) Then
            ' The Add, Edit or Show prefix is added unless the title already starts with that
            ' word, ignoring case. A title already beginning with 'Edit' gets no second 'Edit '.
            ' Table titles skip this block.
            If (panelType = "Add One Record") AndAlso BaseClasses.Utils.StringUtils.InvariantUCase(titleText).StartsWith("ADD") = False Then
                titleText = "Add " + titleText
            ElseIf (panelType = "Edit One Record") AndAlso BaseClasses.Utils.StringUtils.InvariantUCase(titleText).StartsWith("EDIT") = False Then
                titleText = "Edit " + titleText
            ElseIf (panelType = "Show One Record") AndAlso BaseClasses.Utils.StringUtils.InvariantUCase(titleText).StartsWith("SHOW") = False Then
                titleText = "Show " + titleText
            ElseIf panelType = "Sign In" Then
                ' Sign In and Sign Out titles are resource references, not literal text.
                titleText = SignInDialogTitleText
                textType = Cdf.Generated.PassThroughValueType.Resource
            ElseIf panelType = "Sign Out" Then
                titleText = SignOutDialogTitleText
                textType = Cdf.Generated.PassThroughValueType.Resource
            End If

        End If

        If isPlaceHolder AndAlso textType = Cdf.Generated.PassThroughValueType.Literal Then
            Dim componentType As String = "Table"
            If (PanelTemplateManager.IsRecordPanel(panelType)) Then
                componentType = "Record"
            End If

            ' Placeholder titles get a hint, e.g. 'Orders (Click Configure... to use the Table
            ' Panel Wizard)'.
            titleText += String.Format(" (Click Configure... to use the {0} Panel Wizard)", componentType)
        End If

        ' set InsideControl and InsideItemTemplate attributes
        SetInsideAttributes(name, insideControlName, isInsideItemTemplate, component)

        ' set pass-trough attributes
        CreateOrUpdateCompositorTypedPassThroughAttribute(name, ComponentAttributeButtonText, titleText, textType, component)
        CreateOrUpdateCompositorPassthroughAttribute(name, ComponentAttributeHtmlEncodeWhiteSpace, Boolean.TrueString, component)

    End Sub

    ''' <summary>
    ''' Bind the label text to the "Text" attribute of the "Html" type compositor.
    ''' </summary>
    ''' <param name="name">Compositor name.</param>
    ''' <param name="labelText">Label text.</param>
    ''' <remarks></remarks>
    Friend Shared Sub BindText(ByVal name As String, ByVal labelText As String, ByVal isLabelTextResourceReference As Boolean, ByVal insideControlName As String, ByVal isInsideItemTemplate As Boolean, ByVal component As ComponentDefinition)
        ValidateParams(name, component)

        ' The compositor type is 'Text', the value of ComponentAttributeButtonText. An existing
        ' compositor keeps its type, but its text is always overwritten.
        CreateCompositor(name, ComponentAttributeButtonText, component)

        Dim text As String = labelText

        ' Nothing is stored as an empty text.
        If text Is Nothing Then
            text = ""
        End If

        Dim textType As Cdf.Generated.PassThroughValueType = Cdf.Generated.PassThroughValueType.Resource

        If (Not isLabelTextResourceReference) Then
            textType = Cdf.Generated.PassThroughValueType.Literal
        End If

        component.CreateOrUpdateCompositorPassthroughAttribute(name, ComponentAttributeButtonText, text, textType)

        ' set InsideControl and InsideItemTemplate attributes
        SetInsideAttributes(name, insideControlName, isInsideItemTemplate, component)
    End Sub

    ''' <summary>
    ''' Bind the label text to the "Text" attribute of the "Html" type compositor.
    ''' </summary>
    ''' <param name="name">Compositor name.</param>
    ''' <param name="htmlText">HTML text.</param>
    ''' <remarks></remarks>
    Friend Shared Sub BindHTML(ByVal name As String, ByVal htmlText As String, ByVal isResourceReference As Boolean, ByVal insideControlName As String, ByVal isInsideItemTemplate As Boolean, ByVal component As ComponentDefinition)
        ValidateParams(name, component)
        ' An existing compositor keeps its type, and its Text is always overwritten.
        CreateCompositor(name, "Html", component)

        Dim text As String = htmlText

        If text Is Nothing Then
            text = ""
        End If

        Dim textType As Cdf.Generated.PassThroughValueType = Cdf.Generated.PassThroughValueType.Resource

        If (Not isResourceReference) Then
            textType = Cdf.Generated.PassThroughValueType.Literal
        End If

        component.CreateOrUpdateCompositorPassthroughAttribute(name, ComponentAttributeButtonText, text, textType)
        ' set InsideControl and InsideItemTemplate attributes
        SetInsideAttributes(name, insideControlName, isInsideItemTemplate, component)

    End Sub

    ''' <summary>
    ''' Bind the table order in the table.
    ''' </summary>
    ''' <param name="name">Table name.</param>
    ''' <param name="defaultSortOrder">Order direction for table or record panel.</param>
    ''' <param name="secondarySortOrder">Table sort order for tabular layout.</param>
    ''' <remarks></remarks>
    Friend Shared Sub BindOrderBy(ByVal name As String, ByVal defaultSortOrder As String, ByVal secondarySortOrder As String, ByVal isPlaceHolder As Boolean, ByVal component As ComponentDefinition)
        ValidateParams(name, component)
        ' Returns silently for placeholders and for a missing compositor.
        If isPlaceHolder Then
            Return
        End If

        If Not component.IsCompositorExisting(name) Then
            Return
        End If

        If defaultSortOrder IsNot Nothing AndAlso defaultSortOrder.Trim() <> "" Then
            component.CreateOrUpdateCompositorPassthroughAttribute(name, SortBy, defaultSortOrder, False)
        Else
            ' remove sort order for table
            Dim compositor As ComponentAttributeGroup = component.GetCompositor(name, False)

            If compositor.IsPropertyExists(SortBy, False) Then
                component.RemoveCompositorPassthroughAttribute(name, SortBy, False)
            End If
        End If

        If secondarySortOrder IsNot Nothing AndAlso secondarySortOrder.Trim() <> "" Then
            component.CreateOrUpdateCompositorPassthroughAttribute(name, AlwaysSortBy, secondarySortOrder, False)
        Else
            ' remove always sort order for table
            Dim compositor As ComponentAttributeGroup = component.GetCompositor(name, False)

            If compositor.IsPropertyExists(AlwaysSortBy, False) Then
                component.RemoveCompositorPassthroughAttribute(name, AlwaysSortBy, False)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Bind menu layout to a menu compositor.
    ''' </summary>
    ''' <param name="name">Menu name.</param>
    ''' <param name="layoutPath">Menu layout path.</param>
    ''' <remarks></remarks>
    Friend Shared Sub BindMenu(ByVal name As String, ByVal layoutPath As String, ByVal insideControlName As String, ByVal isInsideItemTemplate As Boolean, ByVal component As ComponentDefinition)
        ValidateParams(name, component)
        CreateCompositor(name, "Menu", component)
        ' Layout paths are stored with backslashes, so 'Menus/Top.xml' becomes 'Menus\Top.xml'.
        ' layoutPath must not be Nothing. The same holds for BindFooter and BindHeader.
        component.CreateOrUpdateCompositorAttribute(name, "Layout", layoutPath.Replace("/", "\"))
        SetInsideAttributes(name, insideControlName, isInsideItemTemplate, component)
    End Sub

    ''' <summary>
    ''' Bind footer layout to a Footer compositor.
    ''' </summary>
    ''' <param name="name">Footer name.</param>
    ''' <param name="layoutPath">Footer layout path.</param>
    ''' <remarks></remarks>
    Friend Shared Sub BindFooter(ByVal name As String, ByVal layoutPath As String, ByVal insideControlName As String, ByVal isInsideItemTemplate As Boolean, ByVal component As ComponentDefinition)
        ValidateParams(name, component)
        CreateCompositor(name, "Footer", component)
        component.CreateOrUpdateCompositorAttribute(name, "Layout", layoutPath.Replace("/", "\"))
        SetInsideAttributes(name, insideControlName, isInsideItemTemplate, component)
    End Sub

    ''' <summary>
    ''' Bind header layout to a Header compositor.
    ''' </summary>
    ''' <param name="name">Header name.</param>
    ''' <param name="layoutPath">Header layout path.</param>
    ''' <remarks></remarks>
    Friend Shared Sub BindHeader(ByVal name As String, ByVal layoutPath As String, ByVal insideControlName As String, ByVal isInsideItemTemplate As Boolean, ByVal component As ComponentDefinition)
        ValidateParams(name, component)
        CreateCompositor(name, "Header", component)
        component.CreateOrUpdateCompositorAttribute(name, "Layout", layoutPath.Replace("/", "\"))
        SetInsideAttributes(name, insideControlName, isInsideItemTemplate, component)
    End Sub

    ''' <summary>
    ''' Bind hyper link.
    ''' </summary>
    ''' <param name="name">Hyper link name.</param>
    ''' <param name="url">URL.</param>
    ''' <param name="text">The display text.</param>
    ''' <param name="isTextFromResource">Whether the text is from the resource file.</param>
    ''' <param name="toolTip">Tool tip.</param>
    ''' <param name="isToolTipFromResource">Whether the tool tip is from resource file.</param>
    ''' <param name="cssClass">Style sheet class.</param>
    ''' <remarks></remarks>
    Friend Shared Sub BindHyperLink(ByVal name As String, ByVal url As String, ByVal text As String, ByVal isTextFromResource As Boolean, ByVal toolTip As String, ByVal isToolTipFromResource As Boolean, ByVal cssClass As String, ByVal insideControlName As String, ByVal isInsideItemTemplate As Boolean, ByVal component As ComponentDefinition)

        ValidateParams(name, component)
        CreateCompositor(name, "HyperLink", component)

        ' A blank url, text, tool tip or CSS class leaves any stored value in place; nothing here
        ' removes an attribute.
        If url IsNot Nothing AndAlso url.Trim() <> "" Then
            component.CreateOrUpdateCompositorPassthroughAttribute(name, "NavigateURL", url, False)
        End If

        If text IsNot Nothing AndAlso text.Trim() <> "" Then
            ' TextType
            Dim textType As Cdf.Generated.PassThroughValueType = Cdf.Generated.PassThroughValueType.Resource

            If (Not isTextFromResource) Then
                textType = Cdf.Generated.PassThroughValueType.Literal
            End If
            CreateOrUpdateCompositorTypedPassThroughAttribute(name, ComponentAttributeButtonText, text, textType, component)
        End If

        If toolTip IsNot Nothing AndAlso toolTip.Trim <> "" Then
            ' Text Type
            Dim textType As Cdf.Generated.PassThroughValueType = Cdf.Generated.PassThroughValueType.Resource

            If (Not isToolTipFromResource) Then
                textType = Cdf.Generated.PassThroughValueType.Literal
            End If
            CreateOrUpdateCompositorTypedPassThroughAttribute(name, ComponentAttributeToolTip, toolTip, textType, component)
        End If

        If cssClass IsNot Nothing AndAlso cssClass.Trim <> "" Then
            component.CreateOrUpdateCompositorPassthroughAttribute(name, "CssClass", cssClass, False)
        End If

        ' set InsideControl and InsideItemTemplate attributes
        SetInsideAttributes(name, insideControlName, isInsideItemTemplate, component)
    End Sub

    ''' <summary>
    ''' Wrapper for hooking up pagination labels.
    ''' </summary>
    ''' <param name="name">The name of the compositor to hook up pagination labels.</param>
    ''' <param name="paginationName">The name of the pagination used for hookup.</param>
    ''' <remarks></remarks>
    Friend Shared Sub HookupPaginationLabels(ByVal name As String, ByVal paginationName As String, ByVal component As ComponentDefinition, Optional ByVal skipSantityCheck As Boolean = False)
        ' skipSantityCheck skips the name and existence checks. The caller then answers for both
        ' compositors existing.
        If skipSantityCheck = False Then
            ValidateParams(name, component)
            ValidateParams(paginationName, component)

            If Not component.IsCompositorExisting(name) Then
                Throw New Exception("The component " + name + " does not exist.")
            End If

            If Not component.IsCompositorExisting(paginationName) Then
                Throw New Exception("The component " + paginationName + " does not exist.")
            End If
        End If


        'create or update Pagination current page field
        Dim compositor As ComponentAttributeGroup = component.GetCompositor(name, False)

        ' set current page attribute
        Dim paginationCurrentPageString As String = String.Format(PanelControlIdName, paginationName, ComponentNameCurrentPage)
        ' Appends e.g. 'Pagination1-CurrentPage' to the PaginationCurrentPage list. Each call
        ' appends without looking for an existing entry, so a pair should be hooked up only once.
        CreateOrUpdateCommaSeperatedPassthroughAttribute(name, PaginationCurrentPage, paginationCurrentPageString, component)

        ' set total items attribute
        Dim paginationTotalItemsString As String = String.Format(PanelControlIdName, paginationName, ComponentNameTotalItems)
        CreateOrUpdateCommaSeperatedPassthroughAttribute(name, PaginationTotalItems, paginationTotalItemsString, component)

        ' set total pages attribute
        Dim paginationTotalPagesString As String = String.Format(PanelControlIdName, paginationName, ComponentNameTotalPages)
        CreateOrUpdateCommaSeperatedPassthroughAttribute(name, PaginationTotalPages, paginationTotalPagesString, component)

        ' set page size attribute
        Dim paginationPageSizeString As String = String.Format(PanelControlIdName, paginationName, ComponentNamePageSize)
        CreateOrUpdateCommaSeperatedPassthroughAttribute(name, PaginationPageSize, paginationPageSizeString, component)

    End Sub

    ''' <summary>
    ''' This is the opposite of the HookupPaginationLabels function call. This is used to 
    ''' unbind pagination labels from compositors. This is called when the panel type is changed from
    ''' tabular panel to other panels.
    ''' </summary>
    ''' <param name="name">The name of the panel. Ex: HyperLink1</param>
    ''' <param name="paginationName">The name of the pagination compositor. Ex: Pagination1</param>
    ''' <remarks></remarks>
    Friend Shared Sub UnhookPaginationLabels(ByVal name As String, ByVal paginationName As String, ByVal component As ComponentDefinition)

        ValidateParams(name, component)
        ValidateParams(paginationName, component)

        If Not component.IsCompositorExisting(name) Then
            Throw New Exception("The component " + name + " does not exist.")
        End If

        If Not component.IsCompositorExisting(paginationName) Then
            Throw New Exception("The component " + paginationName + " does not exist.")
        End If


        'create or update Pagination current page field
        Dim compositor As ComponentAttributeGroup = component.GetCompositor(name, False)

        ' remove current page attribute
        Dim paginationCurrentPageString As String = String.Format(PanelControlIdName, paginationName, ComponentNameCurrentPage)
        ' Removes every copy of the IDs HookupPaginationLabels added. The attributes stay,
        ' possibly empty.
        RemoveCommaSeperatedPassthroughAttribute(name, PaginationCurrentPage, paginationCurrentPageString, component)

        ' remove total items attribute
        Dim paginationTotalItemsString As String = String.Format(PanelControlIdName, paginationName, ComponentNameTotalItems)
        RemoveCommaSeperatedPassthroughAttribute(name, PaginationTotalItems, paginationTotalItemsString, component)

        ' remove total pages attribute
        Dim paginationTotalPagesString As String = String.Format(PanelControlIdName, paginationName, ComponentNameTotalPages)
        RemoveCommaSeperatedPassthroughAttribute(name, PaginationTotalPages, paginationTotalPagesString, component)

        ' remove page size attribute
        Dim paginationPageSizeString As String = String.Format(PanelControlIdName, paginationName, ComponentNamePageSize)
        RemoveCommaSeperatedPassthroughAttribute(name, PaginationPageSize, paginationPageSizeString, component)


    End Sub

    Friend Shared Sub CreateOrUpdateCommaSeperatedPassthroughAttribute(ByVal name As String, ByVal attributeName As String, ByVal attributeValue As String, ByVal component As ComponentDefinition)
        ValidateParams(name, component)
        ' The value is checked like a name, so Nothing or blank throws.
        ValidateParams(attributeValue, component)

        Dim compositor As ComponentAttributeGroup = component.GetCompositor(name, False)

        ' if the attribute does not exists, create it by setting the current attribute value.
        ' we break out of the if-then-else statement here
        If compositor.IsPropertyExists(attributeName, False) = False Then
            ' A missing attribute is created holding just this value.
            component.CreateOrUpdateCompositorPassthroughAttribute(name, attributeName, attributeValue, False)
        Else
            ' it exists. So wee need to check if it contains a value it's value
            Dim attributeValues As String = component.GetCompositorPassthroughAttribute(name, attributeName)

            ' if old attriubte value is not null, add a ","
            If attributeValues.Length > 0 Then
                ' 'Pagination1-PageSize' plus 'Pagination2-PageSize' gives
                ' 'Pagination1-PageSize,Pagination2-PageSize'. An existing empty value gets no
                ' leading comma.
                attributeValues += ","
            End If

            ' add new value
            attributeValues += attributeValue

            ' set the attribute
            component.CreateOrUpdateCompositorPassthroughAttribute(name, attributeName, attributeValues, False)
        End If
    End Sub

    Friend Shared Sub RemoveCommaSeperatedPassthroughAttribute(ByVal attributeName As String, ByVal attributeValue As String, ByVal compositor As ComponentAttributeGroup)
        If compositor.IsPropertyExists(attributeName, False) Then
            ' Remove the attribute - but first we have to check the other values in the attribute
            ' to ensure that we don't remove it.
            Dim currentValue As String = compositor.GetPropertyString(attributeName, False, Nothing)
            ' Entries are trimmed for comparison but kept as written, and every matching entry is
            ' removed. 'A-PageSize, B-PageSize' less 'B-PageSize' gives 'A-PageSize'.
            Dim attributeValues() As String = currentValue.Split(New Char() {","c})
            Dim attributes As String = ""

            For Each attributeComponent As String In attributeValues
                If attributeComponent.Trim <> attributeValue Then
                    attributes += attributeComponent + ","
                End If
            Next

            attributes = attributes.TrimEnd(New Char() {","c})
            ' The attribute is rewritten even when nothing matched or the list became empty.
            compositor.CreateOrUpdatePassthroughAttribute(attributeName, attributes)
        End If
    End Sub

    Friend Shared Sub RemoveCommaSeperatedPassthroughAttribute(ByVal name As String, ByVal attributeName As String, ByVal attributeValue As String, ByVal component As ComponentDefinition)
        ValidateParams(name, component)
        ValidateParams(attributeValue, component)

        Dim compositor As ComponentAttributeGroup = component.GetCompositor(name, False)

        RemoveCommaSeperatedPassthroughAttribute(attributeName, attributeValue, compositor)
    End Sub

    ''' <summary>
    ''' Bind Button to Producer - Consumer
    ''' </summary>
    ''' <param name="name">Button name.</param>
    ''' <param name="type">Type of button.</param>
    ''' <param name="consumerName">Producer-consumer link.</param>
    ''' <param name="connectorName">Represents the producer.</param>
    ''' <param name="imageUrl">Image url.</param>
    ''' <param name="cssClass">Style sheet class.</param>
    ''' <param name="causesValidation">Affects the validation behavior.</param>
    ''' <param name="commandName">Command name.</param>
    ''' <param name="createEvents">Create events or not.</param>
    ''' <param name="commandArgument">Command argument.</param>
    ''' <param name="consumers">List of consumers.</param>
    ''' <param name="redirectURL">The redirect url.</param>
    ''' <param name="redirectArgument">The redirect field argument.</param>
    ''' <param name="toolTip">Tool tip.</param>
    ''' <param name="isToolTipFromResource">Whether the tool tip is from resource file.</param>
    ''' <param name="relativeLayoutFileName">The relative layout path of the Layout attribute.</param>
    ''' <param name="text">Button text.</param>
    ''' <param name="isTextFromResource">Whether the text is from the resource file.</param>
    ''' <remarks></remarks>
    Friend Shared Sub BindButton(ByVal name As String, ByVal type As String, ByVal consumerName As String, ByVal consumerType As String, ByVal connectorName As String, ByVal imageUrl As String, ByVal cssClass As String, ByVal causesValidation As String, ByVal commandName As String, ByVal createEvents As Boolean, ByVal commandArgument As String, ByVal consumers As Collections.ArrayList, ByVal redirectURL As String, ByVal redirectArgument As String, ByVal toolTip As String, ByVal isToolTipFromResource As Boolean, ByVal text As String, ByVal isTextFromResource As Boolean, ByVal relativeLayoutFileName As String, ByVal insideControlName As String, ByVal isInsideItemTemplate As Boolean, ByVal component As ComponentDefinition, Optional ByVal ConfirmMsg As String = Nothing, Optional ByVal onmouseover As String = Nothing, Optional ByVal onmouseout As String = Nothing)

        ValidateParams(name, component)

        If type Is Nothing OrElse type.Trim() = "" Then
            Throw New ArgumentException("The type cannot be nothing or empty string")
        End If

        ' The type match is case-sensitive, and only 'Button' and 'ImageButton' are accepted.
        ' imageUrl, cssClass, ConfirmMsg and the mouse scripts reach only the ImageButton path.
        ' text, isTextFromResource and relativeLayoutFileName reach only the Button path.
        Select Case type
            Case "Button"
                BindButton(name, consumerName, consumerType, connectorName, causesValidation, commandName, createEvents, commandArgument, consumers, redirectURL, redirectArgument, toolTip, isToolTipFromResource, text, isTextFromResource, relativeLayoutFileName, insideControlName, isInsideItemTemplate, component)
            Case "ImageButton"
                BindImageButton(name, consumerName, consumerType, connectorName, imageUrl, cssClass, causesValidation, commandName, createEvents, commandArgument, consumers, redirectURL, redirectArgument, toolTip, isToolTipFromResource, insideControlName, isInsideItemTemplate, component, ConfirmMsg, onmouseover, onmouseout)
            Case Else
                Throw New ArgumentException("The button type is not supported. Only ImageButton and Button are supported.")
        End Select

    End Sub

    ''' <summary>
    ''' Reads only the plain 'Consumers' list, not the 'Button-' or producer-control lists. Entries
    ''' come back as stored, without trimming. A missing or blank list gives an empty list.
    ''' </summary>
    Friend Shared Function GetConsumers(ByVal producerName As String, ByVal component As ComponentDefinition) As ArrayList
        If (producerName Is Nothing) OrElse (producerName.Trim() = "") Then
            Throw New ArgumentException("The producer name cannot be nothing or empty string.")
        End If

        ' set consumers
        Dim compositor As ComponentAttributeGroup = component.GetCompositor(producerName, False)
        Dim consumerAttribute As String = PanelBinder.ComponentAttributeConsumers
        Dim consumers As New ArrayList()

        If compositor.IsPropertyExists(consumerAttribute, False) Then
            ' attribute exists -> add consumer name to the consumers
            Dim consumersString As String = compositor.GetProperty(consumerAttribute, False).ToString()

            If consumersString IsNot Nothing AndAlso consumersString.Trim <> "" Then
                Dim consumersArray As String() = Split(consumersString, ",")

                For i As Integer = 0 To consumersArray.Length - 1
                    consumers.Add(consumersArray(i))
                Next
            End If
        End If

        Return consumers
    End Function

    ''' <summary>
    ''' The wrapper for binding events.
    ''' </summary>
    ''' <param name="producerName">The producer name.</param>
    ''' <param name="producerType">The producer type.</param>
    ''' <param name="consumerName">The consumer name.</param>
    ''' <param name="consumerType">The consumer type.</param>
    ''' <remarks></remarks>
    Friend Shared Sub BindEvents(ByVal producerName As String, ByVal producerType As String, ByVal consumerName As String, ByVal consumerType As String, ByVal isPlaceHolder As Boolean, ByVal component As ComponentDefinition)
        If (producerName Is Nothing) OrElse (producerName.Trim() = "") Then
            Throw New ArgumentException("The producer name cannot be nothing or empty string.")
        End If

        If (producerType Is Nothing) OrElse (producerType.Trim() = "") Then
            Throw New ArgumentException("The producer type cannot be nothing or empty string.")
        End If

        If (consumerName Is Nothing) OrElse (consumerName.Trim() = "") Then
            Throw New ArgumentException("The consumer name cannot be nothing or empty string.")
        End If

        If (consumerType Is Nothing) OrElse (consumerType.Trim() = "") Then
            Throw New ArgumentException("The consumer type cannot be nothing or empty string.")
        End If

        If component Is Nothing Then
            Throw New ArgumentNullException("componet")
        End If

        ' Placeholders pass every check above and then bind nothing.
        If isPlaceHolder Then
            Return
        End If

        ' bind producer's event to consumer's OnEvent attribute
        If producerType = "Pagination" AndAlso consumerType = "Table" Then

            ' the page size button can exist only in the case of a PageSizeField being
            ' selected, else it will be null. In that case however, we do not need to bind the null
            ' only add binding if it exists.
            BindConsumer(consumerName, producerName, Nothing, ComponentNamePageSizeButton, False, component)

            ' bind consumers

            BindConsumer(consumerName, producerName, Nothing, ComponentNameFirstPage, False, component)
            ' Each paging button keeps its own consumer list on the pagination compositor, such as
            ' 'FirstPage-Consumers' or 'NextPage-Consumers'. UpdatePassthroughAttributeForRename
            ' renames these lists only when their whole value is the old name.
            BindConsumer(consumerName, producerName, Nothing, ComponentNamePreviousPage, False, component)
            BindConsumer(consumerName, producerName, Nothing, ComponentNameNextPage, False, component)
            BindConsumer(consumerName, producerName, Nothing, ComponentNameLastPage, False, component)

        ElseIf producerType = ButtonSearchCommandName AndAlso consumerType = "Table" Then
            BindConsumer(consumerName, producerName, Nothing, "SearchArea", False, component)

        ElseIf producerType = "FieldFilter" AndAlso consumerType = "Table" Then
            BindConsumer(consumerName, producerName, Nothing, Nothing, False, component)

        ElseIf producerType = "CategoryFilter" AndAlso consumerType = "Table" Then
            BindConsumer(consumerName, producerName, Nothing, Nothing, False, component)

        ElseIf producerType = "FieldLabel" AndAlso consumerType = "Table" Then
            BindConsumer(consumerName, producerName, Nothing, Nothing, False, component)
        ElseIf producerType = "Button" Then
            ' Any Button producer writes to 'Button-Consumers', whatever the consumer type.
            ' RemoveEvents and RenameEvents read this list.
            BindConsumer(consumerName, producerName, Nothing, "Button", False, component)
        Else
            ' ImageButton and all other producer types use the plain 'Consumers' list.
            BindConsumer(consumerName, producerName, Nothing, Nothing, False, component)
        End If
    End Sub

    ''' <summary>
    ''' Builds producer/consumer pairs for a link without touching any compositor. Pagination to
    ''' Table yields 20 pairs. Each of ten members (PageSize, CurrentPage, TotalPages, FirstPage,
    ''' PreviousPage, NextPage, LastPage, FirstItem, LastItem, TotalItems) appears in both
    ''' directions, e.g. 'Pagination1.PageSize' to 'Table1' and 'Table1' to 'Pagination1.PageSize'.
    ''' A Button gives one pair from 'name.Button'. All other known pairings give two plain pairs,
    ''' and unknown ones give one.
    ''' </summary>
    Friend Shared Function GetEvents(ByVal producerName As String, ByVal producerType As String, ByVal consumerName As String, ByVal consumerType As String) As Collections.ArrayList
        If (producerName Is Nothing) OrElse (producerName.Trim() = "") Then
            Throw New ArgumentException("The producer name cannot be nothing or empty string.")
        End If

        If (producerType Is Nothing) OrElse (producerType.Trim() = "") Then
            Throw New ArgumentException("The producer type cannot be nothing or empty string.")
        End If

        If (consumerName Is Nothing) OrElse (consumerName.Trim() = "") Then
            Throw New ArgumentException("The consumer name cannot be nothing or empty string.")
        End If

        If (consumerType Is Nothing) OrElse (consumerType.Trim() = "") Then
            Throw New ArgumentException("The consumer type cannot be nothing or empty string.")
        End If

        ' bind producer's event to consumer's OnEvent attribute
        Dim producerConsumer As Cdf.ComponentDefinitionTypes.ProducerConsumerPair
        Dim producerConsumers As New ArrayList(10)

        If producerType = "Pagination" AndAlso consumerType = "Table" Then

            ' Pagination -> PageSize, currentPage, TotalPages
            producerConsumer = New Cdf.ComponentDefinitionTypes.ProducerConsumerPair(producerName + ".PageSize", consumerName)
            producerConsumers.Add(producerConsumer)

            producerConsumer = New Cdf.ComponentDefinitionTypes.ProducerConsumerPair(producerName + ".CurrentPage", consumerName)
            producerConsumers.Add(producerConsumer)

            producerConsumer = New Cdf.ComponentDefinitionTypes.ProducerConsumerPair(producerName + ".TotalPages", consumerName)
            producerConsumers.Add(producerConsumer)

            ' Pagination -> FirstPage, PreviousPage, NextPage, LastPage, FirstItem, LastItem, TotalItems
            producerConsumer = New Cdf.ComponentDefinitionTypes.ProducerConsumerPair(producerName + ".FirstPage", consumerName)
            producerConsumers.Add(producerConsumer)
            producerConsumer = New Cdf.ComponentDefinitionTypes.ProducerConsumerPair(producerName + ".PreviousPage", consumerName)
            producerConsumers.Add(producerConsumer)
            producerConsumer = New Cdf.ComponentDefinitionTypes.ProducerConsumerPair(producerName + ".NextPage", consumerName)
            producerConsumers.Add(producerConsumer)
            producerConsumer = New Cdf.ComponentDefinitionTypes.ProducerConsumerPair(producerName + ".LastPage", consumerName)
            producerConsumers.Add(producerConsumer)
            producerConsumer = New Cdf.ComponentDefinitionTypes.ProducerConsumerPair(producerName + ".FirstItem", consumerName)
            producerConsumers.Add(producerConsumer)
            producerConsumer = New Cdf.ComponentDefinitionTypes.ProducerConsumerPair(producerName + ".LastItem", consumerName)
            producerConsumers.Add(producerConsumer)
            producerConsumer = New Cdf.ComponentDefinitionTypes.ProducerConsumerPair(producerName + ".TotalItems", consumerName)
            producerConsumers.Add(producerConsumer)

            ' Connected Table Producer -> Pagination Consumer
            producerConsumer = New Cdf.ComponentDefinitionTypes.ProducerConsumerPair(consumerName, producerName + ".PageSize")
            producerConsumers.Add(producerConsumer)


            producerConsumer = New Cdf.ComponentDefinitionTypes.ProducerConsumerPair(consumerName, producerName + ".CurrentPage")
            producerConsumers.Add(producerConsumer)

            producerConsumer = New Cdf.ComponentDefinitionTypes.ProducerConsumerPair(consumerName, producerName + ".TotalPages")
            producerConsumers.Add(producerConsumer)

            producerConsumer = New Cdf.ComponentDefinitionTypes.ProducerConsumerPair(consumerName, producerName + ".FirstPage")
            producerConsumers.Add(producerConsumer)
            producerConsumer = New Cdf.ComponentDefinitionTypes.ProducerConsumerPair(consumerName, producerName + ".PreviousPage")
            producerConsumers.Add(producerConsumer)
            producerConsumer = New Cdf.ComponentDefinitionTypes.ProducerConsumerPair(consumerName, producerName + ".NextPage")
            producerConsumers.Add(producerConsumer)
            producerConsumer = New Cdf.ComponentDefinitionTypes.ProducerConsumerPair(consumerName, producerName + ".LastPage")
            producerConsumers.Add(producerConsumer)
            producerConsumer = New Cdf.ComponentDefinitionTypes.ProducerConsumerPair(consumerName, producerName + ".FirstItem")
            producerConsumers.Add(producerConsumer)
            producerConsumer = New Cdf.ComponentDefinitionTypes.ProducerConsumerPair(consumerName, producerName + ".LastItem")
            producerConsumers.Add(producerConsumer)
            producerConsumer = New Cdf.ComponentDefinitionTypes.ProducerConsumerPair(consumerName, producerName + ".TotalItems")
            producerConsumers.Add(producerConsumer)
        ElseIf producerType = ButtonSearchCommandName AndAlso consumerType = "Table" Then
            producerConsumer = New Cdf.ComponentDefinitionTypes.ProducerConsumerPair(producerName + ".SearchArea", consumerName)
            producerConsumers.Add(producerConsumer)

            producerConsumer = New Cdf.ComponentDefinitionTypes.ProducerConsumerPair(consumerName, producerName + ".SearchArea")
            producerConsumers.Add(producerConsumer)
        ElseIf producerType = "FieldFilter" AndAlso consumerType = "Table" Then
            producerConsumer = New Cdf.ComponentDefinitionTypes.ProducerConsumerPair(producerName, consumerName)
            producerConsumers.Add(producerConsumer)

            producerConsumer = New Cdf.ComponentDefinitionTypes.ProducerConsumerPair(consumerName, producerName)
            producerConsumers.Add(producerConsumer)
        ElseIf producerType = "CategoryFilter" AndAlso consumerType = "Table" Then
            producerConsumer = New Cdf.ComponentDefinitionTypes.ProducerConsumerPair(producerName, consumerName)
            producerConsumers.Add(producerConsumer)

            producerConsumer = New Cdf.ComponentDefinitionTypes.ProducerConsumerPair(consumerName, producerName)
            producerConsumers.Add(producerConsumer)
        ElseIf producerType = "FieldLabel" AndAlso consumerType = "Table" Then
            producerConsumer = New Cdf.ComponentDefinitionTypes.ProducerConsumerPair(producerName, consumerName)
            producerConsumers.Add(producerConsumer)

            producerConsumer = New Cdf.ComponentDefinitionTypes.ProducerConsumerPair(consumerName, producerName)
            producerConsumers.Add(producerConsumer)

        ElseIf producerType = "Button" Then
            producerConsumer = New Cdf.ComponentDefinitionTypes.ProducerConsumerPair(producerName + ".Button", consumerName)
            producerConsumers.Add(producerConsumer)
        Else
            producerConsumer = New Cdf.ComponentDefinitionTypes.ProducerConsumerPair(producerName, consumerName)
            producerConsumers.Add(producerConsumer)
        End If

        Return producerConsumers
    End Function

    ''' <summary>
    ''' Wrapper for removing the events between compositors.
    ''' </summary>
    ''' <param name="firstCompositor">The name of one side of the compositor to remove events.</param>
    ''' <param name="secondCompositor">The name of the other side of the compositor to remove events.</param>
    ''' <param name="connectorName">The name of the connector.</param>
    ''' <param name="component">The name of the compositor.</param>
    ''' <remarks></remarks>
    Friend Shared Sub RemoveEvents(ByVal firstCompositor As String, ByVal secondCompositor As String, ByVal connectorName As String, ByVal component As ComponentDefinition)

        Dim producerConsumerPairArrayList As ArrayList = Nothing
        Dim cdfProducerConsumerPairs As New ArrayList(25)

        ' A blank connector means the definition's own bindings. Otherwise the connector
        ' compositor's bindings are used, and a missing connector leaves everything unchanged.
        If connectorName Is Nothing OrElse connectorName.Trim() = "" Then
            ' case of table - table, table-record, record - table
            producerConsumerPairArrayList = component.GetEventBindingsForSelf()
        Else
            If (CompositorExists(connectorName, component)) Then
                producerConsumerPairArrayList = component.GetCompositor(connectorName, False).GetAllEventBindings()
            End If
        End If

        ' if the arraylist is null, then return from here
        If (producerConsumerPairArrayList Is Nothing) Then
            Return
        End If

        ' add events not containing firstCompositor or secondCompositor
        For Each producerConsumerPair As Cdf.ComponentDefinitionTypes.ProducerConsumerPair In producerConsumerPairArrayList
            Dim contains As Boolean = False

            ' A pair is dropped if either side names either compositor, exactly or with a '.'
            ' member suffix, ignoring case. 'Table1' matches 'Table1' and 'Table1.PageSize' but
            ' not 'Table10'. Every binding touching either compositor goes, not only those between
            ' the two.
            If StringUtils.InvariantUCase(producerConsumerPair.Producer).Equals(StringUtils.InvariantUCase(firstCompositor)) _
                OrElse StringUtils.InvariantUCase(producerConsumerPair.Producer).StartsWith(StringUtils.InvariantUCase(firstCompositor) + ".") _
                OrElse StringUtils.InvariantUCase(producerConsumerPair.Consumer).Equals(StringUtils.InvariantUCase(firstCompositor)) _
                OrElse StringUtils.InvariantUCase(producerConsumerPair.Consumer).StartsWith(StringUtils.InvariantUCase(firstCompositor) + ".") _
                OrElse StringUtils.InvariantUCase(producerConsumerPair.Producer).Equals(StringUtils.InvariantUCase(secondCompositor)) _
                OrElse StringUtils.InvariantUCase(producerConsumerPair.Producer).StartsWith(StringUtils.InvariantUCase(secondCompositor) + ".") _
                OrElse StringUtils.InvariantUCase(producerConsumerPair.Consumer).Equals(StringUtils.InvariantUCase(secondCompositor)) _
                OrElse StringUtils.InvariantUCase(producerConsumerPair.Consumer).StartsWith(StringUtils.InvariantUCase(secondCompositor) + ".") Then
                ' the current producerConsumerPair contained either one of first or second compositor name
                ' either as consumer or producer, so continue to the next producerConsumerPair
                contains = True
            End If

            If Not contains Then
                ' the current producerConsumerPair did not contain either one of first or second compositor name
                ' either as consumer or producer, add this producerConsumerPair to the list
                cdfProducerConsumerPairs.Add(producerConsumerPair)
            End If
        Next

        ' The filtered list replaces the whole list it came from.
        If connectorName Is Nothing OrElse connectorName.Trim() = "" Then
            ' case of table - table, table-record, record - table
            component.setEventBindingsInSelf(cdfProducerConsumerPairs)
        ElseIf CompositorExists(connectorName, component) Then
            component.setEventBindingsInCompositor(connectorName, cdfProducerConsumerPairs)
        End If

    End Sub

    ''' <summary>
    ''' Removes all the event bindings in a compositor
    ''' </summary>
    ''' <param name="name">The compositor name from which all the event bindings will be removed.</param>
    ''' <remarks></remarks>
    Friend Shared Sub RemoveEvents(ByVal name As String, ByVal component As ComponentDefinition)
        ' case of table - table, table-record, record - table
        Dim compositor As ComponentAttributeGroup

        Dim producerConsumerPairArrayList As ArrayList

        Dim cdfProducerConsumerPairs As New ArrayList()

        Dim dictionaryEntry As Collections.DictionaryEntry

        ' Cleans the definition's own bindings first, then each compositor's bindings and its
        ' consumer list.
        producerConsumerPairArrayList = component.GetEventBindingsForSelf()

        ' add events not containing cdf.producer name or cdf.consumer name
        For Each producerConsumerPair As Cdf.ComponentDefinitionTypes.ProducerConsumerPair In producerConsumerPairArrayList
            Dim contains As Boolean = False

            If StringUtils.InvariantUCase(producerConsumerPair.Producer).Equals(StringUtils.InvariantUCase(name)) _
                OrElse StringUtils.InvariantUCase(producerConsumerPair.Producer).StartsWith(StringUtils.InvariantUCase(name) + ".") _
                OrElse StringUtils.InvariantUCase(producerConsumerPair.Consumer).Equals(StringUtils.InvariantUCase(name)) _
                OrElse StringUtils.InvariantUCase(producerConsumerPair.Consumer).StartsWith(StringUtils.InvariantUCase(name) + ".") Then
                ' the current producerConsumerPair contained the compositor name
                ' either as consumer or producer, so continue to the next producerConsumerPair
                contains = True
            End If

            If Not contains Then
                ' the current producerConsumerPair did not contain the compositor name
                ' either as consumer or producer, add this producerConsumerPair to the list
                cdfProducerConsumerPairs.Add(producerConsumerPair)
            End If
        Next

        ' add self cdf pairs
        component.setEventBindingsInSelf(cdfProducerConsumerPairs)

        ' add child cdf producer consumer pers
        For Each dictionaryEntry In component.GetAttributeGroups()
            ' remove all events and consumers
            cdfProducerConsumerPairs = New ArrayList(10)

            compositor = dictionaryEntry.Value
            producerConsumerPairArrayList = compositor.GetAllEventBindings()

            For Each producerConsumerPair As Cdf.ComponentDefinitionTypes.ProducerConsumerPair In producerConsumerPairArrayList
                Dim contains As Boolean = False

                If StringUtils.InvariantUCase(producerConsumerPair.Producer).Equals(StringUtils.InvariantUCase(name)) _
                    OrElse StringUtils.InvariantUCase(producerConsumerPair.Producer).StartsWith(StringUtils.InvariantUCase(name) + ".") _
                    OrElse StringUtils.InvariantUCase(producerConsumerPair.Consumer).Equals(StringUtils.InvariantUCase(name)) _
                    OrElse StringUtils.InvariantUCase(producerConsumerPair.Consumer).StartsWith(StringUtils.InvariantUCase(name) + ".") Then
                    ' the current producerConsumerPair contained the compositor name
                    ' either as consumer or producer, so continue to the next producerConsumerPair
                    contains = True
                End If

                If Not contains Then
                    ' the current producerConsumerPair did not contain the compositor name
                    ' either as consumer or producer, add this producerConsumerPair to the list
                    cdfProducerConsumerPairs.Add(producerConsumerPair)
                End If
            Next

            ' add the producer-consumer pairs to the compositor 
            compositor.eventBindings = cdfProducerConsumerPairs.Cast(Of Cdf.ComponentDefinitionTypes.ProducerConsumerPair)().Select(Function(p) New Cdf.Generated.EventBindingType With {.Producer = p.Producer, .Consumer = p.Consumer}).ToArray()


            Dim consumerAttribute As String = PanelBinder.ComponentAttributeConsumers
            Dim consumers As String = Nothing

            ' Only one list per compositor is cleaned: 'Consumers' when present, otherwise
            ' 'Button-Consumers'. Lists prefixed by a producer control, such as
            ' 'NextPage-Consumers', are not touched here.
            If compositor.IsPropertyExists(PanelBinder.ComponentAttributeConsumers, False) Then
                consumers = compositor.GetPropertyString(PanelBinder.ComponentAttributeConsumers, False, Nothing)
            ElseIf compositor.IsPropertyExists(PanelBinder.ComponentAttributeButtonConsumers, False) Then
                consumerAttribute = PanelBinder.ComponentAttributeButtonConsumers
                consumers = compositor.GetPropertyString(consumerAttribute, False, Nothing)
            End If

            ' add all consumers whose name is different than the changed
            ' consumer name
            If consumers IsNot Nothing AndAlso consumers.Trim() <> "" Then
                Dim consumer As String
                Dim newConsumers As String = ""
                Dim newConsumersArray As String()

                newConsumersArray = consumers.Split(New Char() {","c})

                For Each consumer In newConsumersArray
                    ' Drops entries equal to the name or starting with 'name-', ignoring case.
                    ' Removing 'Table1' drops 'Table1' and 'Table1-Button' but keeps 'Table10'.
                    If StringUtils.InvariantUCase(consumer).Equals(StringUtils.InvariantUCase(name)) = False AndAlso StringUtils.InvariantUCase(consumer).StartsWith(StringUtils.InvariantUCase(name) + "-") = False Then
                        If newConsumers.Length > 0 Then
                            newConsumers += ","
                        End If
                        newConsumers += consumer
                    End If
                Next

                ' Written back even when the list ends up empty.
                compositor.CreateOrUpdatePassthroughAttribute(consumerAttribute, newConsumers)
            End If

        Next

    End Sub

    ''' <summary>
    ''' Rename all the events defined in the component.
    ''' </summary>
    ''' <param name="oldName">The old name.</param>
    ''' <param name="newName">The new name.</param>
    ''' <param name="component">The component.</param>
    ''' <remarks></remarks>
    Friend Shared Sub RenameEvents(ByVal oldName As String, ByVal newName As String, ByVal component As ComponentDefinition)
        ' case of table - table, table-record, record - table
        Dim compositor As ComponentAttributeGroup
        Dim producerConsumerPairArrayList As ArrayList
        Dim cdfProducerConsumerPairs As New ArrayList()
        Dim dictionaryEntry As Collections.DictionaryEntry

        producerConsumerPairArrayList = component.GetEventBindingsForSelf()

        ' Rename producer name
        For Each producerConsumerPair As Cdf.ComponentDefinitionTypes.ProducerConsumerPair In producerConsumerPairArrayList
            ' Producer and consumer are matched as in RemoveEvents: exactly or with a '.' member
            ' suffix, ignoring case. The suffix is kept, so 'Table1.PageSize' becomes
            ' 'Orders.PageSize'.
            Dim contains As Boolean = False
            Dim newPair As Cdf.ComponentDefinitionTypes.ProducerConsumerPair = Nothing

            ' rename the producer name
            If StringUtils.InvariantUCase(producerConsumerPair.Producer).Equals(StringUtils.InvariantUCase(oldName)) Then
                newPair = New Cdf.ComponentDefinitionTypes.ProducerConsumerPair(newName, producerConsumerPair.Consumer)
            ElseIf StringUtils.InvariantUCase(producerConsumerPair.Producer).StartsWith(StringUtils.InvariantUCase(oldName) + ".") Then
                newPair = New Cdf.ComponentDefinitionTypes.ProducerConsumerPair(producerConsumerPair.Producer.Replace(oldName + ".", newName + "."), producerConsumerPair.Consumer)
            End If

            ' rename the consumer name
            If StringUtils.InvariantUCase(producerConsumerPair.Consumer).Equals(StringUtils.InvariantUCase(oldName)) Then
                newPair = New Cdf.ComponentDefinitionTypes.ProducerConsumerPair(producerConsumerPair.Producer, newName)
            ElseIf StringUtils.InvariantUCase(producerConsumerPair.Consumer).StartsWith(StringUtils.InvariantUCase(oldName) + ".") Then
                newPair = New Cdf.ComponentDefinitionTypes.ProducerConsumerPair(producerConsumerPair.Producer, producerConsumerPair.Consumer.Replace(oldName + ".", newName + "."))
            End If

            If newPair IsNot Nothing Then
                cdfProducerConsumerPairs.Add(newPair)
            Else
                cdfProducerConsumerPairs.Add(producerConsumerPair)
            End If

        Next

        component.setEventBindingsInSelf(cdfProducerConsumerPairs)

        For Each dictionaryEntry In component.GetAttributeGroups()
            ' rename all events and consumers
            cdfProducerConsumerPairs = New ArrayList(10)

            compositor = dictionaryEntry.Value

            producerConsumerPairArrayList = compositor.GetAllEventBindings()

            For Each producerConsumerPair As Cdf.ComponentDefinitionTypes.ProducerConsumerPair In producerConsumerPairArrayList
                Dim newPair As Cdf.ComponentDefinitionTypes.ProducerConsumerPair = Nothing
                ' rename the producer name
                If StringUtils.InvariantUCase(producerConsumerPair.Producer).Equals(StringUtils.InvariantUCase(oldName)) Then
                    newPair = New Cdf.ComponentDefinitionTypes.ProducerConsumerPair(newName, producerConsumerPair.Consumer)
                ElseIf StringUtils.InvariantUCase(producerConsumerPair.Producer).StartsWith(StringUtils.InvariantUCase(oldName) + ".") Then
                    newPair = New Cdf.ComponentDefinitionTypes.ProducerConsumerPair(producerConsumerPair.Producer.Replace(oldName + ".", newName + "."), producerConsumerPair.Consumer)
                End If

                ' rename the consumer name
                If StringUtils.InvariantUCase(producerConsumerPair.Consumer).Equals(StringUtils.InvariantUCase(oldName)) Then
                    newPair = New Cdf.ComponentDefinitionTypes.ProducerConsumerPair(producerConsumerPair.Producer, newName)
                ElseIf StringUtils.InvariantUCase(producerConsumerPair.Consumer).StartsWith(StringUtils.InvariantUCase(oldName) + ".") Then
                    newPair = New Cdf.ComponentDefinitionTypes.ProducerConsumerPair(producerConsumerPair.Producer, producerConsumerPair.Consumer.Replace(oldName + ".", newName + "."))
                End If

                If newPair IsNot Nothing Then
                    cdfProducerConsumerPairs.Add(newPair)
                Else
                    cdfProducerConsumerPairs.Add(producerConsumerPair)
                End If

            Next

            Dim consumerAttribute As String = PanelBinder.ComponentAttributeConsumers
            Dim consumers As String = Nothing

            If compositor.IsPropertyExists(PanelBinder.ComponentAttributeConsumers, False) Then
                consumers = compositor.GetPropertyString(PanelBinder.ComponentAttributeConsumers, False, Nothing)
            ElseIf compositor.IsPropertyExists(PanelBinder.ComponentAttributeButtonConsumers, False) Then
                consumerAttribute = PanelBinder.ComponentAttributeButtonConsumers
                consumers = compositor.GetPropertyString(consumerAttribute, False, Nothing)
            End If

            ' add all consumers whose name is different than the changed consumer name
            If consumers IsNot Nothing AndAlso consumers.Trim() <> "" Then
                Dim consumer As String
                Dim newConsumers As String = ""
                Dim consumersArray As String() = consumers.Split(New Char() {","c})

                ' A consumer list entry is renamed only when it equals oldName, ignoring case.
                For Each consumer In consumersArray
                    If newConsumers.Length > 0 Then
                        newConsumers += ","
                    End If

                    If StringUtils.InvariantUCase(consumer).Equals(StringUtils.InvariantUCase(oldName)) Then
                        newConsumers += newName
                    Else
                        newConsumers += consumer
                    End If
                Next

                compositor.CreateOrUpdatePassthroughAttribute(consumerAttribute, newConsumers)
            End If

            ' The producer name is given as {Name1}:X.Y.Z 
            ' getting 'Name1' and checking if it matches with the old Name1 name (which is at this point already changed to the new name)
            ' if it matches, replacing it with the new name
            If compositor.IsPropertyExists(PanelBinder.ComponentAttributeParentControlName, False) Then
                Dim controlName As String = compositor.GetPropertyString(PanelBinder.ComponentAttributeParentControlName, False, Nothing)
                If StringUtils.InvariantUCase(controlName).Equals(StringUtils.InvariantUCase(oldName)) Then
                    compositor.CreateOrUpdatePassthroughAttribute(PanelBinder.ComponentAttributeParentControlName, newName)
                End If
            End If

            ' add the producer-consumer pairs to the compositor 
            compositor.eventBindings = cdfProducerConsumerPairs.Cast(Of Cdf.ComponentDefinitionTypes.ProducerConsumerPair)().Select(Function(p) New Cdf.Generated.EventBindingType With {.Producer = p.Producer, .Consumer = p.Consumer}).ToArray()

        Next
    End Sub

    ''' <summary>
    ''' Renames the driver in the query definitions of all compositors.
    ''' </summary>
    ''' <param name="oldName">The old name.</param>
    ''' <param name="newName">The new name.</param>
    ''' <param name="component">The component.</param>
    ''' <remarks></remarks>
    Friend Shared Sub RenameDriverInQuery(ByVal oldName As String, ByVal newName As String, ByVal component As ComponentDefinition)
        Dim compositor As ComponentAttributeGroup
        Dim dictionaryEntry As Collections.DictionaryEntry

        For Each dictionaryEntry In component.GetAttributeGroups()
            compositor = dictionaryEntry.Value
            compositor.RenameDriverInQuery(oldName, newName)
        Next
    End Sub

    ''' <summary>
    ''' Renames the control in the controls to filter of all compositors.
    ''' </summary>
    ''' <param name="oldName">The old name.</param>
    ''' <param name="newName">The new name.</param>
    ''' <param name="component">The component.</param>
    ''' <remarks></remarks>
    Friend Shared Sub RenameControlsToFilter(ByVal oldName As String, ByVal newName As String, ByVal component As ComponentDefinition)
        Dim compositors As ComponentAttributeGroup() = component.GetCompositors("")

        For Each compositor As ComponentAttributeGroup In compositors
            If compositor.ControlsToFilter IsNot Nothing Then
                For Each controlToFilter As Cdf.Generated.ControlToFilterType In compositor.ControlsToFilter
                    ' Exact match on the control name. Entries are changed in place.
                    If controlToFilter.ControlName = oldName Then
                        controlToFilter.ControlName = newName
                    End If
                Next
            End If
        Next
    End Sub

    ''' <summary>
    ''' Renames the parent control name of all tables with joins.
    ''' </summary>
    ''' <param name="oldName">The old name.</param>
    ''' <param name="newName">The new name.</param>
    ''' <param name="component">The component.</param>
    ''' <remarks></remarks>
    Friend Shared Sub RenameParentControlName(ByVal oldName As String, ByVal newName As String, ByVal component As ComponentDefinition)
        Dim tablesWithJoins As ComponentAttributeGroup() = component.GetAllTablesWithJoins()

        For Each compositor As ComponentAttributeGroup In tablesWithJoins
            If compositor.ParentControlName IsNot Nothing AndAlso compositor.ParentControlName = oldName Then
                compositor.UpdateAttribute("ParentControlName", newName)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Gets the type of the compositor.
    ''' </summary>
    ''' <param name="name">The compositor name.</param>
    ''' <returns>The compositor type.</returns>
    ''' <remarks></remarks>
    Friend Shared Function GetCompositorType(ByVal name As String, ByVal component As ComponentDefinition) As String
        ValidateParams(name, component)
        ' Returns the compositor's 'Type' attribute as set by CreateCompositor.
        Dim compositorType As String = component.GetCompositorAttribute(name, "Type")
        Return compositorType
    End Function

    ''' <summary>
    ''' The wrapper of CompositorExists.
    ''' </summary>
    ''' <param name="name">The compositor name to check.</param>
    ''' <returns>True if the compositor exists. Otherwise, it returns false.</returns>
    ''' <remarks></remarks>
    Friend Shared Function CompositorExists(ByVal name As String, ByVal component As ComponentDefinition) As Boolean
        ValidateParams(name, component)
        Return component.IsCompositorExisting(name)
    End Function

    Friend Shared Function CompositorAttributeExists(ByVal name As String, ByVal attributeName As String, ByVal component As ComponentDefinition) As Boolean
        ValidateParams(name, component)
        If attributeName Is Nothing OrElse attributeName.Trim = "" Then
            Throw New ArgumentException("The attribute name cannot be nothing or empty.")
        End If

        Return component.IsCompositorAttributeExisting(name, attributeName)
    End Function

    Friend Shared Function GetCompositorAttribute(ByVal name As String, ByVal attributeName As String, ByVal component As ComponentDefinition) As String
        ValidateParams(name, component)

        If attributeName Is Nothing OrElse attributeName.Trim = "" Then
            Throw New ArgumentException("The attribute name cannot be nothing or empty.")
        End If

        Return component.GetCompositorAttribute(name, attributeName)
    End Function

    ''' <summary>
    ''' Wrapper for removing the specified compositor.
    ''' </summary>
    ''' <param name="name">The compositor name to remove.</param>
    ''' <remarks></remarks>
    Friend Shared Sub RemoveCompositor(ByVal name As String, ByVal component As ComponentDefinition)
        ValidateParams(name, component)
        ' A missing compositor is ignored. After removal, RemoveEvents strips the name from every
        ' event binding and consumer list, so no binding is left pointing at it.
        If CompositorExists(name, component) Then
            component.RemoveCompositor(name, False)
            RemoveEvents(name, component)
        End If
    End Sub

    ''' <summary>
    ''' Wrapper for renaming the specified compositor.
    ''' </summary>
    ''' <param name="oldName">The old compositor name to change.</param>
    ''' <param name="newName">The new compositor name to replace.</param>
    ''' <remarks></remarks>
    Friend Shared Sub RenameCompositor(ByVal oldName As String, ByVal newName As String, ByVal component As ComponentDefinition)
        ValidateParams(oldName, component)

        If newName Is Nothing OrElse newName.Trim() = "" Then
            Throw New ArgumentNullException("newNamw")
        End If

        ' Order matters here. RenameInFormula must run while the compositor still has oldName,
        ' because it looks the compositor up by that name and returns early if it is not found.
        ' UpdatePassthroughAttributeForRename must run after component.RenameCompositor, because
        ' it moves validator keys only on the compositor whose Name is already newName. If oldName
        ' does not exist, the whole rename does nothing.
        If CompositorExists(oldName, component) Then
            ' rename the compositor in the formulae
            RenameInFormula(component, oldName, newName)

            ' rename
            component.RenameCompositor(oldName, newName)

            ' rename the events
            RenameEvents(oldName, newName, component)

            RenameDriverInQuery(oldName, newName, component)

            RenameControlsToFilter(oldName, newName, component)

            ' Moves single-name references, pagination label IDs, data source names, redirect
            ' URLs, validator keys and InsideControl values that point at oldName. See that method
            ' for which patterns it matches.
            UpdatePassthroughAttributeForRename(component, oldName, newName)

            ' EnterKeyCaptureToButton holds a comma list of control names. Each entry equal to
            ' oldName after trimming is replaced.
            PanelBinder.RenamePassThroughWithCtrlNameSepByComma(component, "EnterKeyCaptureToButton", oldName, newName)

            ' Covers the ParentControlName property of every table with joins whose value equals
            ' oldName exactly.
            RenameParentControlName(oldName, newName, component)
        End If
    End Sub

    Friend Shared Sub UpdateButtonRedirectURL(ByVal cbf As ComponentDefinition, ByVal oldName As String, ByVal newName As String)

    End Sub

    Friend Shared Sub RenamePassThroughWithCtrlNameSepByComma(ByVal cbf As ComponentDefinition, ByVal attrName As String, ByVal oldName As String, ByVal newName As String)

        For Each compositorAttribGroup As ComponentAttributeGroup In cbf.GetCompositors("")
            If compositorAttribGroup.IsPropertyExists(attrName, False) Then
                Dim controlName As String = compositorAttribGroup.GetPropertyString(attrName, False, Nothing).Trim()
                If controlName <> "" Then
                    Dim ctrlNameArray As String() = controlName.Split(New Char() {","c})

                    Dim newControlName As String = ""

                    For Each ctrlName As String In ctrlNameArray
                        ' Entries are compared after trimming. A renamed entry is written without
                        ' its spaces, and the others are kept as they were. Renaming 'B' to 'C' in
                        ' 'A, B' gives 'A,C'.
                        If (ctrlName.Trim() = oldName) Then
                            newControlName += newName + ","
                        Else
                            newControlName += ctrlName + ","
                        End If
                    Next


                    ' Removes the trailing comma the loop adds. Commas at either end of the
                    ' original value go as well.
                    compositorAttribGroup.CreateOrUpdatePassthroughAttribute(attrName, newControlName.Trim(New Char() {","c}))
                End If
            End If


        Next

    End Sub

    Friend Shared Sub RenameInFormula(ByVal cbf As ComponentDefinition, ByVal oldName As String, ByVal newName As String)
        ' RenameCompositor calls this before the compositor is renamed. After the rename, this
        ' lookup by oldName would fail and no formula would change.
        If Not cbf.IsCompositorExisting(oldName) Then
            Return
        End If

        Dim compositors As ComponentAttributeGroup() = cbf.GetCompositors("")
        Dim oldAttribGroup As ComponentAttributeGroup = cbf.GetCompositor(oldName, False)

        For Each compositorAttribGroup As ComponentAttributeGroup In compositors

            For Each kvp As DictionaryEntry In compositorAttribGroup.PassthroughList

                ' Every pass-through whose key contains 'Formula', in any case, is treated as a
                ' formula. Each one is written back whether or not the text changed.
                If kvp.Key.ToString.IndexOf("Formula", System.StringComparison.OrdinalIgnoreCase) >= 0 Then
                    Dim pval As Cdf.PassthroughValue = kvp.Value
                    Dim formulaStr As String = pval.Value


                    PanelBinder.RenameInFormula(formulaStr, oldAttribGroup, newName)
                    compositorAttribGroup.CreateOrUpdatePassthroughAttribute(kvp.Key.ToString, formulaStr)

                End If

            Next

            If (Not compositorAttribGroup.QueryDefinition Is Nothing) AndAlso (Not compositorAttribGroup.QueryDefinition.whereClauses Is Nothing) Then
                For Each queryHash As Hashtable In compositorAttribGroup.QueryDefinition.whereClauses.Values
                    ' A where-clause operand is rewritten only when Operand.Type is 'Formula' and
                    ' a value is present. The clause hashtable is updated in place.
                    If Not queryHash("Operand.Type") Is Nothing AndAlso queryHash("Operand.Type").ToString = "Formula" AndAlso Not queryHash("Operand.Value") Is Nothing Then

                        Dim stro As String = queryHash("Operand.Value").ToString
                        PanelBinder.RenameInFormula(stro, oldAttribGroup, newName)
                        queryHash("Operand.Value") = stro
                    End If
                Next
            End If

        Next
    End Sub

    ''' <summary>
    ''' Shared state read by RegexRenameMethod. RenameInFormula sets all three fields right before
    ''' each Regex.Replace that uses the evaluator. Every caller shares the same three fields.
    ''' </summary>
    Private Shared _OldValueForRename As String
    Private Shared _ToBeMatchForRename As String = ""
    Private Shared _NewValueForRename As String = ""
    ''' <summary>
    ''' MatchEvaluator for RenameInFormula. With an empty target, every match has the old value
    ''' replaced. Otherwise only a match whose whole text equals the target is rewritten, and all
    ''' other matches come back unchanged. Example: old 'Table1.', target 'Table1.', new 'Orders.'
    ''' turns the match 'Table1.' into 'Orders.' and leaves 'MyTable1.' alone.
    ''' </summary>
    Friend Shared Function RegexRenameMethod(ByVal match As System.Text.RegularExpressions.Match) As String
        If _ToBeMatchForRename = "" Then
            Return match.Value.Replace(_OldValueForRename, _NewValueForRename)
        Else
            If match.Value = _ToBeMatchForRename Then
                Return match.Value.Replace(_OldValueForRename, _NewValueForRename)
            Else
                Return match.Value
            End If
        End If

    End Function


    ''' <summary>
    ''' Replace the old name with newName in the formula field. 
    ''' We get the exact control name from oldCompositor.Name
    ''' For the exact control name such as Table1.Assigned_To, if it's Name1.Assigned_To or Name2.Assigned_To, just replace the Name with newName. 
    ''' For the exact control name such as {Control_Name_1}:Table2.Assigned_To, first coepy the {Control_Name_1}.Assigned_To to TempString, then replace
    ''' the Name in the TempString with newName. Compare the new TempString to old Control Name (Table2.Assigned_To), if it's equal, replace old Name with 
    ''' newName. Otehrwise, do not change the contorl name.
    ''' 
    ''' Compositor Name rename:
    ''' [oldCompositor.Name]. ---newName. such as Name1.Product ---> NewName1.Product
    ''' [oldCompositor.Name]Row. ---newNameRow. such as Name1Row.Product ---> NewName1Row.Product for compositors inside layoutcontainer.
    ''' [oldCompositor.Name]. and [oldCompositor.Name]Row. only rename if it's begin of the expression, if it's inside the parenthesis, 
    ''' other part of the expression will not be affected by it.
    ''' parent.Name1("Table1.Assigned_To") -->parent.NewName1("Table1.Assigned_To")
    ''' parent.Name1Row("Table1.Assigned_To") -->parent.NewName1Row("Table1.Assigned_To")
    ''' </summary>
    ''' <param name="formula"></param>
    ''' <param name="oldCompositor"></param>
    ''' <param name="newName"></param>
    ''' <remarks></remarks>
    Friend Shared Sub RenameInFormula(ByRef formula As String, ByVal oldCompositor As ComponentAttributeGroup, ByVal newName As String)

        ' A missing compositor leaves the formula untouched. The formula is ByRef and is
        ' reassigned only by the Replace calls below. It must not be Nothing, since the Contains
        ' check that follows is called on it. That check is ordinal and case-sensitive.
        If oldCompositor Is Nothing Then
            Return
        End If

        ' If the formulas does not contain the old name, then skip it
        If formula.Contains(oldCompositor.Name) = False Then
            Return
        End If

        ' Table Rename
        If oldCompositor.Type = "Table" OrElse oldCompositor.Type = "Record" Then
            ' Rename Table1. and parent.Table2. (Table1.Assigned_To, {Control_Name_1}:Table1.Assigned_To, parent.Table2.Assigned_To, {Control_Name_1}:parent.Table2.Assigned_To .......)
            ' The examples to be replaced are : (some possible examples in formula, listed here for reference purposes )
            ' Table1.Assigned_To  ---> NewTable1.Assigned_To,            
            ' (Table2.Project = 'test'), [Table3.Project] Like 'ABC', 
            ' IIF (Table1.Owner='bfah', 'hello', 'abcd') ---> IIF (NewTable1.Owner='bfah', 'hello', 'abcd')
            ' {Control_Name_1}:Table1.Assigned_To ---> {Control_Name_1}:NewTable1.Assigned_To
            '{CheckBox1}:parent.Category  ---> {CheckBox1}:parent.Category
            ' parent.Table2.Owner ---> parent.NewTable2.Owner, JOIN (Master_List AS ML), {Control_Name_1}:parent.Record1.ParentId
            ' {Control_Name_1}:parent.Section100.Story_Points * {Control_Name_2}:Releases.Release_Number ---> {Control_Name_1}:parent.NewSection100.Story_Points * {Control_Name_2}:Releases.Release_Number

            Dim oldTableDotName As String = "\w+\."
            Dim oldRowDotName As String = "\w+Row\."

            ' Rename Table1 to newName. such as Table1. ---> NewName1.
            _OldValueForRename = oldCompositor.Name + "."
            _ToBeMatchForRename = oldCompositor.Name + "."
            _NewValueForRename = newName + "."
            ' The pattern matches every word followed by a dot, and the evaluator rewrites only
            ' the one equal to the old name. This gives whole-word matching. For old 'Table1' and
            ' new 'Orders', 'Table1.Qty + Table10.Qty' becomes 'Orders.Qty + Table10.Qty'. In
            ' 'parent.Table1.Qty', only 'Table1.' changes.
            formula = System.Text.RegularExpressions.Regex.Replace(formula, oldTableDotName, AddressOf RegexRenameMethod)

            ' Rename Table1Row to newName. such as Table1Row. ---> NewName1Row. for compositors in Layoutcontainer. Only need for Table and Record.
            _OldValueForRename = oldCompositor.Name + "Row."
            _ToBeMatchForRename = oldCompositor.Name + "Row."

            _NewValueForRename = newName + "Row."
            ' Second pass for the Row suffix. The first pass left 'Table1Row.Qty' alone, because
            ' its match 'Table1Row.' is not 'Table1.'. Here it becomes 'OrdersRow.Qty'.
            formula = System.Text.RegularExpressions.Regex.Replace(formula, oldRowDotName, AddressOf RegexRenameMethod)

            ' DataSource Rename
        ElseIf oldCompositor.Type = "DataSource" Then

            Dim oldSourceName As String = "\w+"

            ' Rename SourceName to newName.
            _OldValueForRename = oldCompositor.Name
            _ToBeMatchForRename = oldCompositor.Name
            _NewValueForRename = newName
            ' Whole-word match on the data source name. For old 'Source1', every 'Source1' token
            ' is replaced and 'Source10' is not.
            formula = System.Text.RegularExpressions.Regex.Replace(formula, oldSourceName, AddressOf RegexRenameMethod)

        Else

            ' Control Rename
            ' For controls in Layoutcontainer. 
            'Control_Name.Compositor_Name.[Table].field  ---> Control_Name.NewCompositor_Name.field
            ' The examples to be replaced are : (some possible examples in formula, listed here for reference purposes )
            'Control_Name.parent.Table.field ---> Control_Name.parent.NewControl_Name.field, Control_Name.Table.field ---> Control_Name.NewControl_Name.field
            ' Control_Name.Compositor_Name("Table.field") ---> Control_Name.NewCompositor_Name("Table.field") 
            '{Control_Name_1}:Control_Name.Compositor_Name("Table.field") ---> {Control_Name_1}:Control_Name.NewCompositor_Name("Table.field")
            '{Control_Name_1}:Control_Name.parent.Compositor_Name2("Table.field") ---> {Control_Name_1}:Control_Name.parent.NewCompositor_Name2("Table.field")

            ' If the panel is not in layoutcontainer then the Control_Name is not a required keyword, then skip it.
            If oldCompositor.InsideControl = "" Then
                Return
            End If

            Dim controlName As String = oldCompositor.InsideControl
            Dim rowControlName As String = oldCompositor.InsideControl

            If oldCompositor.InsideItemTemplate Then
                ' Inside an item template the container is addressed with a Row suffix. For
                ' example, InsideControl 'Table1' gives 'Table1Row'.
                rowControlName = rowControlName + "Row"
            End If

            ' BE carefully about the special case of the parent.Compositor_Name
            Dim oldControlDotCompositorName As String = rowControlName + "." + oldCompositor.Name + "."

            ' whatever existed in Compositor_Name1("Control_Name.Compositor_Name.Table.field") are not required be evaluate. 
            ' Not changing the part inside ( ), but just the part before the ( )
            '"Compositor_Name("Table.field")" replace it with "NewCompositor_Name("Table.field"), (don't change there)
            Dim ctrlNameCompositorNameTablefield As String = "\w+\.\w+\(\s*\" + """" + oldCompositor.Name + "\" + """" + "\s*\)"


            ' Rewrites container-qualified references. For container 'Table1Row', old 'Label1' and
            ' new 'Label2', 'Table1Row.Label1.Text' becomes 'Table1Row.Label2.Text'.
            formula = System.Text.RegularExpressions.Regex.Replace(formula, oldControlDotCompositorName, rowControlName + "." + newName + ".", System.Text.RegularExpressions.RegexOptions.None)

            ' First remove the first '\"' part then add it back to get Table.Firldname part of the string.
            ' Then change the compositor name in formula accordingly.
            _OldValueForRename = """" + oldCompositor.Name + """"
            _ToBeMatchForRename = ""
            _NewValueForRename = """" + newName + """"
            ' Rewrites a quoted name passed as the only argument of a word.word( ) call.
            ' 'Table1Row.Value("Label1")' becomes 'Table1Row.Value("Label2")'. The empty target
            ' makes the evaluator replace inside every match of this pattern.
            formula = System.Text.RegularExpressions.Regex.Replace(formula, ctrlNameCompositorNameTablefield, AddressOf RegexRenameMethod)


        End If

    End Sub

    Friend Shared Function RenameDatabaseField(ByVal formula As String, ByVal oldname As String, ByVal newname As String) As String
        ' If the formulas does not contain the old name, then skip it
        If formula.Contains(oldname) = False Then
            Return formula
        End If

        Dim newformula As String = Nothing

        Return newformula
    End Function

    Friend Shared Sub UpdatePassthroughAttributeForRename(ByVal cbf As ComponentDefinition, ByVal oldName As String, ByVal newName As String)

        ' These attributes hold a single control name. Each is renamed only when its whole value
        ' equals oldName.
        Dim PassAttr As String() = New String() {"FirstPage-Consumers", "InternalUse:TableControl", _
                                "LastPage-Consumers", "NextPage-Consumers", _
                                "PageSizeButton-Consumers", "PreviousPage-Consumers", _
                                "ParentTabContainer", _
                                "ControlToUpdate"}

        Dim concatnames As String() = New String() {"RequiredFieldValidator:Display", "RequiredFieldValidator:Enabled", "RequiredFieldValidator:Text"}

        For Each compositorAttribGroup As ComponentAttributeGroup In cbf.GetCompositors("")

            For Each pass As String In PassAttr
                If compositorAttribGroup.GetPropertyString(pass, True, "") = oldName Then
                    compositorAttribGroup.CreateOrUpdatePassthroughAttribute(pass, newName)
                End If
            Next

            For Each cName As String In concatnames
                ' Validator keys carry the field name as a prefix (see BindFieldValue). They are
                ' moved only on the renamed compositor, whose Name is already newName when
                ' RenameCompositor calls this. 'PriceRequiredFieldValidator:Text' becomes
                ' 'CostRequiredFieldValidator:Text'.
                If compositorAttribGroup.Name = newName AndAlso compositorAttribGroup.IsPropertyExists(oldName + cName, True) Then
                    Dim v As String = compositorAttribGroup.GetPropertyString(oldName + cName, True, "")
                    compositorAttribGroup.RemoveProperty(oldName + cName, True)
                    compositorAttribGroup.CreateOrUpdatePassthroughAttribute(newName + cName, v)
                End If
            Next

            Dim pnames As System.Collections.ICollection = compositorAttribGroup.GetPropertyNames()
            If (Not IsNothing(pnames)) AndAlso pnames.Count > 0 Then

                ' The names are copied first because the loop below creates and updates attributes
                ' on the same compositor.
                Dim pArray As System.Array = Array.CreateInstance(GetType(String), pnames.Count)
                pnames.CopyTo(pArray, 0)

                For Each pkey As String In pArray

                    ' handle pattern of Consumer name. get the full consumer names list and rename all consumer name
                    ' but also need to handle the Repeating option for RedirectURL
                    Dim button_urlname As String = PanelBinder.ComponentAttributeButtonRedirectURL
                    If pkey = PanelBinder.ComponentAttributeRedirectURL Or pkey = button_urlname Then
                        ' when option is ImageButton or LinkButton, the attribute is RedirectURL
                        ' When option LinkButton, the attribute name is Button-RedirectURL
                        Dim button_value As String
                        If compositorAttribGroup.IsPropertyExists(button_urlname, False) Then
                            button_value = compositorAttribGroup.GetPropertyString(button_urlname, False, Nothing)
                        Else
                            button_value = compositorAttribGroup.GetPropertyString(PanelBinder.ComponentAttributeRedirectURL, False, Nothing)
                        End If
                        Dim label_cc As String = ""
                        ' Takes the text between the first '{' and the ':' after it.
                        ' '{Record1ItemTemplate:ControlName}' gives 'Record1ItemTemplate'. If that
                        ' text is the item template record control ID for oldName, it is replaced
                        ' by the item template record control ID for newName.
                        If Not String.IsNullOrEmpty(button_value) Then
                            ' check for {Record1ItemTemplate:ControlName} format
                            Dim braceParts As String() = Split(button_value, "{")
                            If braceParts.Count > 1 Then
                                If braceParts(1).Contains(":") Then
                                    Dim colonParts As String() = Split(braceParts(1), ":")
                                    If colonParts.Count > 0 Then
                                        label_cc = colonParts(0)
                                    End If
                                End If
                            End If
                        End If

                        If label_cc.Length > 0 AndAlso label_cc = NamingPolicy.GetItemTemplateRecordControlId(oldName) Then
                            button_value = button_value.Replace(label_cc, NamingPolicy.GetItemTemplateRecordControlId(newName))
                            compositorAttribGroup.CreateOrUpdatePassthroughAttribute(pkey, button_value)
                        End If
                    End If

                    ' Values like 'Pagination1-CurrentPage' come from HookupPaginationLabels. The
                    ' 'oldName-' test ignores case. Each list entry starting with 'oldName-' then
                    ' gets newName in place of oldName, so 'Pagination1-CurrentPage' becomes
                    ' 'Pagination2-CurrentPage'.
                    If StringUtils.InvariantUCase(pkey).Equals(StringUtils.InvariantUCase(PaginationCurrentPage)) AndAlso StringUtils.InvariantUCase(compositorAttribGroup.GetPropertyString(pkey, False, Nothing)).Contains(StringUtils.InvariantUCase(oldName + "-")) Then
                        Dim value As String = compositorAttribGroup.GetPropertyString(pkey, False, Nothing)
                        value = RenamePaginationIds(value, oldName, newName)
                        compositorAttribGroup.CreateOrUpdatePassthroughAttribute(pkey, value)
                    End If

                    If StringUtils.InvariantUCase(pkey).Equals(StringUtils.InvariantUCase(PaginationTotalItems)) AndAlso StringUtils.InvariantUCase(compositorAttribGroup.GetPropertyString(pkey, False, Nothing)).Contains(StringUtils.InvariantUCase(oldName + "-")) Then
                        Dim value As String = compositorAttribGroup.GetPropertyString(pkey, False, Nothing)
                        value = RenamePaginationIds(value, oldName, newName)
                        compositorAttribGroup.CreateOrUpdatePassthroughAttribute(pkey, value)
                    End If

                    If StringUtils.InvariantUCase(pkey).Equals(StringUtils.InvariantUCase(PaginationTotalPages)) AndAlso StringUtils.InvariantUCase(compositorAttribGroup.GetPropertyString(pkey, False, Nothing)).Contains(StringUtils.InvariantUCase(oldName + "-")) Then
                        Dim value As String = compositorAttribGroup.GetPropertyString(pkey, False, Nothing)
                        value = RenamePaginationIds(value, oldName, newName)
                        compositorAttribGroup.CreateOrUpdatePassthroughAttribute(pkey, value)
                    End If

                    ' DataSourceName is renamed only when its whole value equals oldName, ignoring
                    ' case.
                    If StringUtils.InvariantUCase(pkey).Equals(StringUtils.InvariantUCase(DataSourceName)) AndAlso StringUtils.InvariantUCase(compositorAttribGroup.GetPropertyString(pkey, False, Nothing)) = StringUtils.InvariantUCase(oldName) Then
                        Dim value As String = compositorAttribGroup.GetPropertyString(pkey, False, Nothing)
                        value = newName
                        compositorAttribGroup.CreateOrUpdatePassthroughAttribute(pkey, value)
                    End If

                    If StringUtils.InvariantUCase(pkey).Equals(StringUtils.InvariantUCase(PaginationPageSize)) AndAlso StringUtils.InvariantUCase(compositorAttribGroup.GetPropertyString(pkey, False, Nothing)).Contains(StringUtils.InvariantUCase(oldName + "-")) Then
                        Dim value As String = compositorAttribGroup.GetPropertyString(pkey, False, Nothing)
                        value = RenamePaginationIds(value, oldName, newName)
                        compositorAttribGroup.CreateOrUpdatePassthroughAttribute(pkey, value)
                    End If
                Next
            End If

            ' rename InsideControl attribute
            If compositorAttribGroup.IsAttributePresent(PanelBinder.ComponentAttributeInsideControl) Then

                ' InsideControl is a plain attribute, not a pass-through, so it needs its own
                ' update. Compositors placed inside the renamed container follow it.
                If StringUtils.InvariantEquals(compositorAttribGroup.GetAttribute(PanelBinder.ComponentAttributeInsideControl, Nothing), oldName, True) Then
                    compositorAttribGroup.UpdateAttribute(PanelBinder.ComponentAttributeInsideControl, newName)
                End If
            End If

        Next

    End Sub

    ''' <summary>
    ''' Replaces oldName with newName at the start of each comma-separated entry that begins with
    ''' 'oldName-', ignoring case. Other entries are kept as they are.
    ''' </summary>
    Private Shared Function RenamePaginationIds(ByVal value As String, ByVal oldName As String, ByVal newName As String) As String
        Dim entries As String() = value.Split(New Char() {","c})
        For i As Integer = 0 To entries.Length - 1
            Dim entry As String = entries(i).Trim()
            If StringUtils.InvariantUCase(entry).StartsWith(StringUtils.InvariantUCase(oldName + "-")) Then
                entries(i) = newName + entry.Substring(oldName.Length)
            End If
        Next
        Return String.Join(",", entries)
    End Function

    ''' <summary>
    ''' Wrapper for compositor creation.
    ''' </summary>
    ''' <param name="name">Compositor name.</param>
    ''' <param name="type">Compositor type.</param>
    ''' <remarks></remarks>
    Friend Shared Sub CreateCompositor(ByVal name As String, ByVal type As String, ByVal component As ComponentDefinition)

        ValidateParams(name, component)

        If type Is Nothing OrElse type.Trim() = "" Then
            Throw New ArgumentException("The type cannot be nothing of empty")
        End If

        ' An existing compositor is left untouched even if its type differs. To change a type,
        ' remove the compositor first, as BindFieldLabel does.
        If Not CompositorExists(name, component) Then
            ' Created with a Nothing owner and stored with only its Name and Type attributes.
            Dim compositor As New ComponentAttributeGroup(CType(Nothing, ComponentDefinition))

            compositor.CreateOrUpdateAttribute("Name", name)
            compositor.CreateOrUpdateAttribute("Type", type)

            component.AddCompositor(name, compositor)
        End If
    End Sub

    ''' <summary>
    ''' Wrapper for creating or updating compositor attribute.
    ''' </summary>
    ''' <param name="name">Compositor name.</param>
    ''' <param name="attributeName">Attribute name.</param>
    ''' <param name="attributeValue">Attribute value.</param>
    ''' <remarks></remarks>
    Friend Shared Sub CreateOrUpdateCompositorAttribute(ByVal name As String, ByVal attributeName As String, ByVal attributeValue As String, ByVal component As ComponentDefinition)
        ValidateParams(name, component)

        If attributeName Is Nothing OrElse attributeName.Trim() = "" Then
            Throw New ArgumentException("The attribute name cannot be nothing or empty.")
        End If

        ' attributeValue is passed on as given; Nothing and empty values are not checked here.
        component.CreateOrUpdateCompositorAttribute(name, attributeName, attributeValue)
    End Sub

    ''' <summary>
    ''' Wrapper for creating or updating pass-through compositor attribute.
    ''' </summary>
    ''' <param name="name">Compositor name.</param>
    ''' <param name="attributeName">Attribute name.</param>
    ''' <param name="attributeValue">Attribute value.</param>
    ''' <remarks></remarks>
    Friend Shared Sub CreateOrUpdateCompositorPassthroughAttribute(ByVal name As String, ByVal attributeName As String, ByVal attributeValue As String, ByVal component As ComponentDefinition)
        ValidateParams(name, component)
        If attributeName Is Nothing OrElse attributeName.Trim() = "" Then
            Throw New ArgumentException("The attribute name cannot be nothing or empty.")
        End If

        component.CreateOrUpdateCompositorPassthroughAttribute(name, attributeName, attributeValue, False)
    End Sub

    ''' <summary>
    ''' Wrapper for creating or updating pass-through compositor attribute.
    ''' </summary>
    ''' <param name="name">Compositor name.</param>
    ''' <param name="attributeName">Attribute name.</param>
    ''' <param name="attributeValue">Attribute value.</param>
    ''' <param name="attributeType">Atttribute type.</param>
    ''' <remarks></remarks>
    Friend Shared Sub CreateOrUpdateCompositorTypedPassThroughAttribute(ByVal name As String, ByVal attributeName As String, ByVal attributeValue As String, ByVal attributeType As Cdf.Generated.PassThroughValueType, ByVal component As ComponentDefinition)
        ValidateParams(name, component)
        If attributeName Is Nothing OrElse attributeName.Trim() = "" Then
            Throw New ArgumentException("The attribute name cannot be nothing or empty.")
        End If

        component.CreateOrUpdateCompositorPassthroughAttribute(name, attributeName, attributeValue, attributeType)
    End Sub

    ''' <summary>
    ''' Returns a default-text token instead of the given text when the text is Nothing or equals
    ''' either default UI name of the column. The token is '%LANRODEX_DEFAULT%' + table name (passed
    ''' through SubstituteNonAlphaNumericSpace with '_') + '%' + column UniqueName.
    ''' </summary>
    Friend Shared Function GetDisplayName(ByVal colDef As SchemaManagement.ColumnDefinition, ByVal displayName As String) As String
        '     If the display name has the same display name as the defaultTable.field name convert,
        '     then assign the default name
        ' Note that this is a dirty hack to avoid empty labels names when converting to Tabular layout.
        If displayName Is Nothing OrElse (displayName.Equals(GalvaVik.Designer.CommonUtils.ConvertDBNameToUIName(colDef.UniqueName, True)) OrElse displayName.Equals(colDef.DefaultUiName)) Then
            Return "%LANRODEX_DEFAULT%" + GalvaVik.Designer.NamingPolicy.SubstituteNonAlphaNumericSpace(colDef.TableDef.TableName, "_"c) + "%" + colDef.UniqueName
        Else
            Return displayName
        End If
    End Function


    ''' <summary>
    ''' Removes unwanted compositor from the component..
    ''' </summary>
    ''' <param name="compositorsToKeep">The names of the compositors to keep.</param>
    ''' <remarks></remarks>
    Friend Shared Sub CleanCompositors(ByVal compositorsToKeep As Hashtable, ByVal component As ComponentDefinition)
        ' check input args
        If compositorsToKeep Is Nothing Then
            Throw New ArgumentException("The compositors to keep cannot be nothing.")
        End If

        If component Is Nothing Then
            Throw New ArgumentException("The component cannot be nothing.")
        End If

        ' set default values
        Dim compositor As ComponentAttributeGroup
        Dim compositorName As String
        Dim compositorsToRemove As New ArrayList(10)
        Dim attributeGroupEnumarator As Collections.IDictionaryEnumerator
        Dim dictionaryEntry As Collections.DictionaryEntry

        ' remove empty compositor
        Dim newEnumartor As Collections.IDictionaryEnumerator
        Dim newEntry As Collections.DictionaryEntry
        Dim name As String
        Dim newCompositorList As New ArrayList()

        ' First rebuilds the group collection without entries whose key is empty. The collection
        ' is cleared and refilled in place, so callers holding it see the change.
        newEnumartor = component.GetAttributeGroups().GetEnumerator()

        While newEnumartor.MoveNext()
            newEntry = newEnumartor.Current
            name = newEntry.Key

            If name <> "" Then
                newCompositorList.Add(newEntry)
            End If
        End While

        ' delete all compositors
        component.GetAttributeGroups().Clear()

        ' add only named compositors
        For Each newEntry In newCompositorList
            component.GetAttributeGroups().Add(newEntry.Key, newEntry.Value)
        Next

        ' set enumerator
        attributeGroupEnumarator = component.GetAttributeGroups().GetEnumerator()

        While attributeGroupEnumarator.MoveNext()
            dictionaryEntry = attributeGroupEnumarator.Current
            compositor = dictionaryEntry.Value
            compositorName = compositor.GetAttribute("Name", Nothing)

            ' Keys of compositorsToKeep must be upper-cased with the invariant culture; 'Table1'
            ' is kept only if 'TABLE1' is a key. Compositors without a Name attribute are always
            ' kept.
            If compositorName IsNot Nothing AndAlso Not compositorsToKeep.Contains(compositorName.ToUpper(System.Globalization.CultureInfo.InvariantCulture)) Then
                compositorsToRemove.Add(compositorName)
            End If
        End While

        ' Removal happens after the enumeration because RemoveCompositor changes the collection
        ' being enumerated. Each removal also strips that name from events and consumer lists.
        For Each compositorName In compositorsToRemove
            PanelBinder.RemoveCompositor(compositorName, component)
        Next

    End Sub

    ''' <summary>
    ''' Bind an image button and its events: create "OnEvent" and "Consumers" properties.
    ''' </summary>
    ''' <param name="name">Button name.</param>
    ''' <param name="commandName">Command name.</param>
    ''' <param name="consumerName">Consumer name to register</param>
    ''' <remarks></remarks>
    Private Shared Sub BindImageButton(ByVal name As String, ByVal consumerName As String, ByVal consumerType As String, ByVal connectorName As String, ByVal imageUrl As String, ByVal cssClass As String, ByVal causesValidation As String, ByVal commandName As String, ByVal createEvents As Boolean, ByVal commandArgument As String, ByVal consumers As Collections.ArrayList, ByVal redirectURL As String, ByVal redirectArgument As String, ByVal toolTip As String, ByVal isToolTipFromResource As Boolean, ByVal insideControlName As String, ByVal isInsideItemTemplate As Boolean, ByVal component As ComponentDefinition, ByVal confirmMsg As String, Optional ByVal onmouseover As String = Nothing, Optional ByVal onmouseout As String = Nothing)
        ValidateParams(name, component)
        Dim bindingType As String = "ImageButton"
        Dim exists As Boolean = component.IsCompositorExisting(name)

        ' An existing image button is returned unchanged. No attribute, event or container
        ' attribute is updated.
        If exists Then
            Return
        End If

        CreateCompositor(name, "ImageButton", component)

        ' set pass: through attributes
        If imageUrl IsNot Nothing AndAlso imageUrl.Trim() <> "" Then
            component.CreateOrUpdateCompositorPassthroughAttribute(name, ComponentAttributeImageURL, imageUrl, False)
        End If

        If causesValidation IsNot Nothing AndAlso causesValidation.Trim() <> "" Then
            component.CreateOrUpdateCompositorPassthroughAttribute(name, ComponentAttributeCausesValidation, causesValidation, False)
        End If

        If commandName IsNot Nothing AndAlso commandName.Trim <> "" Then
            component.CreateOrUpdateCompositorPassthroughAttribute(name, ComponentAttributeCommandName, commandName, False)

            ' create |on-event and consumers attributes only for buttons not inside forms
            If createEvents AndAlso consumerName IsNot Nothing AndAlso consumerName.Trim() <> "" Then
                ' Events toward consumerName need a command name, createEvents, and a non-blank
                ' consumer name.
                PanelBinder.BindEvents(name, "ImageButton", consumerName, consumerType, False, component)
            End If
        End If

        If commandArgument IsNot Nothing AndAlso commandArgument.Trim() <> "" Then
            component.CreateOrUpdateCompositorPassthroughAttribute(name, ComponentAttributeCommandArgument, commandArgument, False)
        End If

        ' Every entry in consumers is bound, regardless of commandName and createEvents.
        ' consumerType must then be non-blank, or BindEvents throws.
        If consumers IsNot Nothing AndAlso consumers.Count > 0 Then
            For Each compositorName As String In consumers
                ' create on-event and consumers attributes
                PanelBinder.BindEvents(name, "ImageButton", compositorName, consumerType, False, component)
            Next
        End If

        If redirectURL IsNot Nothing AndAlso redirectURL.Trim <> "" Then
            component.CreateOrUpdateCompositorPassthroughAttribute(name, ComponentAttributeRedirectURL, redirectURL, False)
        End If

        If redirectArgument IsNot Nothing AndAlso redirectArgument.Trim() <> "" Then
            component.CreateOrUpdateCompositorPassthroughAttribute(name, ComponentAttributeRedirectArgument, redirectArgument, False)
        End If

        If toolTip IsNot Nothing AndAlso toolTip.Trim <> "" Then
            ' Text Type
            Dim textType As Cdf.Generated.PassThroughValueType = Cdf.Generated.PassThroughValueType.Resource

            If (Not isToolTipFromResource) Then
                textType = Cdf.Generated.PassThroughValueType.Literal
            End If
            component.CreateOrUpdateCompositorPassthroughAttribute(name, ComponentAttributeToolTip, toolTip, textType)
        End If
        If confirmMsg IsNot Nothing AndAlso confirmMsg.Trim <> "" Then
            component.CreateOrUpdateCompositorPassthroughAttribute(name, "ConfirmMessage", confirmMsg, False)
        End If

        ' Only Nothing skips these. An empty string still stores this.src=''. 'img/go_over.gif'
        ' gives this.src='img/go_over.gif'.
        If onmouseover IsNot Nothing Then
            Dim onmouseoverscript As String = "this.src='" + onmouseover + "'"
            component.CreateOrUpdateCompositorPassthroughAttribute(name, ComponentAttributeOnMouseOver, onmouseoverscript, False)
        End If

        If onmouseout IsNot Nothing Then
            Dim onmouseoutscript As String = "this.src='" + onmouseout + "'"
            component.CreateOrUpdateCompositorPassthroughAttribute(name, ComponentAttributeOnMouseOut, onmouseoutscript, False)
        End If

        ' set InsideControl and InsideItemTemplate attributes
        SetInsideAttributes(name, insideControlName, isInsideItemTemplate, component)

    End Sub

    Private Shared Sub BindButton(ByVal name As String, ByVal consumerName As String, ByVal consumerType As String, ByVal connectorName As String, ByVal causesValidation As String, ByVal commandName As String, ByVal createEvents As Boolean, ByVal commandArgument As String, ByVal consumers As Collections.ArrayList, ByVal redirectURL As String, ByVal redirectArgument As String, ByVal toolTip As String, ByVal isToolTipFromResource As Boolean, ByVal text As String, ByVal isTextFromResource As Boolean, ByVal relativeLayoutFileName As String, ByVal insideControlName As String, ByVal isInsideItemTemplate As Boolean, ByVal component As ComponentDefinition)

        ValidateParams(name, component)

        Dim bindingType As String = "Button"
        Dim exists As Boolean = component.IsCompositorExisting(name)

        ' An existing button is returned unchanged. No attribute, event or container attribute is
        ' updated.
        If (exists) Then
            Return
        End If

        CreateCompositor(name, "Button", component)
        ' relativeLayoutFileName must not be Nothing. Slashes are stored as backslashes, so
        ' 'Layouts/Go.html' becomes 'Layouts\Go.html'.
        component.CreateOrUpdateCompositorAttribute(name, "Layout", relativeLayoutFileName.Replace("/", "\"))

        ' set pass: through attributes
        If (text IsNot Nothing AndAlso text.Trim() <> "") Then
            ' Text Type
            Dim textType As Cdf.Generated.PassThroughValueType = Cdf.Generated.PassThroughValueType.Resource

            If (Not isTextFromResource) Then
                textType = Cdf.Generated.PassThroughValueType.Literal
            End If
            ' Button attributes carry the 'Button-' prefix, e.g. 'Button-Text' and
            ' 'Button-CommandName'. This matches the ComponentAttributeButton constants read
            ' elsewhere.
            component.CreateOrUpdateCompositorPassthroughAttribute(name, bindingType & "-" & ComponentAttributeButtonText, text, textType)
        End If

        If causesValidation IsNot Nothing AndAlso causesValidation.Trim() <> "" Then
            component.CreateOrUpdateCompositorPassthroughAttribute(name, bindingType & "-" & ComponentAttributeCausesValidation, causesValidation, False)
        End If

        If (commandName IsNot Nothing AndAlso commandName.Trim <> "") Then
            component.CreateOrUpdateCompositorPassthroughAttribute(name, bindingType & "-" & ComponentAttributeCommandName, commandName, False)

            ' create |on-event and consumers attributes only for buttons not inside forms
            If (createEvents AndAlso consumerName IsNot Nothing AndAlso consumerName.Trim() <> "") Then
                PanelBinder.BindEvents(name, "Button", consumerName, consumerType, False, component)
            End If
        End If

        If (commandArgument IsNot Nothing AndAlso commandArgument.Trim() <> "") Then
            component.CreateOrUpdateCompositorPassthroughAttribute(name, bindingType & "-" & ComponentAttributeCommandArgument, commandArgument, False)
        End If

        If consumers IsNot Nothing AndAlso consumers.Count > 0 Then

            For Each compositorName As String In consumers

                ' create on-event and consumers attributes
                PanelBinder.BindEvents(name, "Button", compositorName, consumerType, False, component)

            Next

        End If

        If (redirectURL IsNot Nothing AndAlso redirectURL.Trim <> "") Then
            component.CreateOrUpdateCompositorPassthroughAttribute(name, bindingType & "-" & ComponentAttributeRedirectURL, redirectURL, False)
        End If

        If (redirectArgument IsNot Nothing AndAlso redirectArgument.Trim() <> "") Then
            component.CreateOrUpdateCompositorPassthroughAttribute(name, bindingType & "-" & ComponentAttributeRedirectArgument, redirectArgument, False)
        End If

        If (toolTip IsNot Nothing AndAlso toolTip.Trim <> "") Then
            ' Text Type
            Dim textType As Cdf.Generated.PassThroughValueType = Cdf.Generated.PassThroughValueType.Resource

            If (Not isToolTipFromResource) Then
                textType = Cdf.Generated.PassThroughValueType.Literal
            End If
            component.CreateOrUpdateCompositorPassthroughAttribute(name, bindingType & "-" & ComponentAttributeToolTip, toolTip, textType)
        End If

        ' set InsideControl and InsideItemTemplate attributes
        SetInsideAttributes(name, insideControlName, isInsideItemTemplate, component)

    End Sub

    ''' <summary>
    ''' False when the compositor or its FieldDisplayStyle is missing.
    ''' </summary>
    Private Shared Function IsDisplayStyleEditable(ByVal name As String, ByVal component As ComponentDefinition) As Boolean
        ValidateParams(name, component)

        If Not component.IsCompositorExisting(name) Then
            Return False
        End If

        If Not component.IsCompositorAttributeExisting(name, "FieldDisplayStyle") Then
            Return False
        End If
        Dim displayStyle As String = component.GetCompositorAttribute(name, "FieldDisplayStyle")

        ' Same list as the editable case of IsFieldValueDisplayStyleValid. Change both together,
        ' or BindFieldValue and the wizard will disagree on what is editable.
        Select Case displayStyle
            Case "TextBox", _
                 "DropDownList", _
                 "ListBox", _
                 "RadioButtonList", _
                 "QuickSelector", _
                 "CheckBox", _
                 "FileUpload"
                Return True
        End Select

        Return False
    End Function

    ''' <summary>
    ''' Matches are case-sensitive. An unknown style is invalid in both modes, which makes
    ''' BindFieldValue rebuild the compositor with a derived style. Image is valid only when not
    ''' editable.
    ''' </summary>
    Private Shared Function IsFieldValueDisplayStyleValid(ByVal displayStyle As String, ByVal editable As Boolean) As Boolean
        If editable Then
            Select Case displayStyle
                Case "TextBox", _
                     "DropDownList", _
                     "ListBox", _
                     "RadioButtonList", _
                     "QuickSelector", _
                     "CheckBox", _
                     "FileUpload"
                    Return True
            End Select
        Else
            Select Case displayStyle
                Case "Literal", _
                     "Label", _
                     "ImageButton", _
                     "LinkButton", _
                     "PushButton", _
                     "Image"
                    Return True
            End Select
        End If

        Return False

    End Function

    ''' <summary>
    ''' Type names compare ignoring case. Image always gives Image. Boolean, Country and USA State
    ''' give a control when editable and Literal otherwise. Any other type gives a DropDownList when
    ''' editable and the column has foreign keys or a constraint containing a comma, a TextBox when
    ''' editable, and Literal otherwise. For those other types, colConstraint must not be Nothing.
    ''' </summary>
    Friend Shared Function GetFieldValueDisplayStyle(ByVal colType As String, ByVal colHasFks As Boolean, ByVal colConstraint As String, ByVal editable As Boolean) As String
        Dim displaystyle As String = "Literal"
        Dim hasListConstraint As Boolean

        Select Case StringUtils.InvariantUCase(colType)
            Case StringUtils.InvariantUCase("Boolean")
                If editable Then
                    displaystyle = "CheckBox"
                Else
                    displaystyle = "Literal"
                End If
            Case StringUtils.InvariantUCase("Image")
                displaystyle = "Image"
            Case StringUtils.InvariantUCase("Country"), _
                 StringUtils.InvariantUCase("USA State")

                If editable Then
                    displaystyle = "DropDownList"
                Else
                    displaystyle = "Literal"
                End If
            Case Else
                hasListConstraint = False
                If colConstraint.IndexOf(",") >= 0 Then
                    hasListConstraint = True
                End If

                If (editable AndAlso colHasFks) OrElse ((editable) AndAlso (hasListConstraint)) Then
                    displaystyle = "DropDownList"
                Else
                    If editable Then
                        displaystyle = "TextBox"
                    Else
                        displaystyle = "Literal"
                    End If
                End If
        End Select

        Return displaystyle
    End Function

    ''' <summary>
    ''' Merges the definition's own bindings with those of every compositor into one new list.
    ''' AddRange copies the entries, not the source lists.
    ''' </summary>
    Private Shared Function GetAllEvents(ByVal component As Cdf.ComponentDefinition) As ArrayList
        ' get all event bindings
        Dim allEvents As ArrayList
        Dim compositor As ComponentAttributeGroup

        Dim dictionaryEntry As Collections.DictionaryEntry

        ' merge all event bindings
        allEvents = New ArrayList(100)
        allEvents.AddRange(component.GetEventBindingsForSelf)

        For Each dictionaryEntry In component.GetAttributeGroups()

            compositor = dictionaryEntry.Value

            allEvents.AddRange(compositor.GetAllEventBindings())
        Next

        Return allEvents
    End Function

    ''' <summary>
    ''' Appends to oldCdfEvents each new pair whose producer and consumer, ignoring case, match no
    ''' pair in allEvents. Pairs repeated inside newCdfEvents are not checked against each other.
    ''' </summary>
    Private Shared Sub AddNotExistingEvents(ByVal allEvents As ArrayList, ByVal oldCdfEvents As ArrayList, ByVal newCdfEvents As ArrayList)
        ' get events from the new component which do not exists in the old component
        Dim eventsToAdd As New ArrayList(10)

        For Each producerConsumerPair As Cdf.ComponentDefinitionTypes.ProducerConsumerPair In newCdfEvents
            ' foreach new cdf event, check if it exists in the event list, if exists, don't add it

            Dim eventExists As Boolean = False
            For Each producerConsumerPairForArray As Cdf.ComponentDefinitionTypes.ProducerConsumerPair In allEvents
                If BaseClasses.Utils.StringUtils.InvariantUCase(producerConsumerPair.Consumer).Equals(BaseClasses.Utils.StringUtils.InvariantUCase(producerConsumerPairForArray.Consumer)) AndAlso BaseClasses.Utils.StringUtils.InvariantUCase(producerConsumerPair.Producer).Equals(BaseClasses.Utils.StringUtils.InvariantUCase(producerConsumerPairForArray.Producer)) Then
                    eventExists = True
                    Exit For
                End If
            Next

            If Not eventExists Then
                eventsToAdd.Add(producerConsumerPair)
            End If
        Next

        If eventsToAdd.Count > 0 Then
            oldCdfEvents.AddRange(eventsToAdd)
        End If
    End Sub

    ''' <summary>
    ''' Adds consumerName to the producer compositor's consumer list. producerControlName selects
    ''' the list, so 'NextPage' gives 'NextPage-Consumers'; without it the list is 'Consumers'.
    ''' consumerControlName turns the entry into 'consumer-control'.
    ''' </summary>
    Private Shared Sub BindConsumer(ByVal consumerName As String, ByVal producerName As String, ByVal consumerControlName As String, ByVal producerControlName As String, ByVal isTwoWayHookup As Boolean, ByVal component As ComponentDefinition)

        ValidateParams(producerName, component)

        If (consumerName Is Nothing AndAlso consumerName.Trim() <> "") Then
            Throw New Exception("The consumer name cannot be nothing or empty.")
        End If

        ' Get Pagination component and add control Id to the consumers attribute of the pagination object
        Dim compositor As ComponentAttributeGroup = component.GetCompositor(producerName, False)
        Dim consumerAttribute As String = PanelBinder.ComponentAttributeConsumers
        If producerControlName IsNot Nothing AndAlso producerControlName.Trim() <> "" Then

            consumerAttribute = String.Format(PanelControlName, producerControlName, PanelBinder.ComponentAttributeConsumers)

        End If

        Dim consumersString As String = consumerName
        If consumerControlName IsNot Nothing AndAlso consumerControlName.Trim() <> "" Then
            consumersString = String.Format(PanelControlName, consumerName, consumerControlName)
        End If

        If compositor.IsPropertyExists(consumerAttribute, False) Then
            Dim consumers As String = compositor.GetPropertyString(consumerAttribute, False, Nothing)

            If consumers IsNot Nothing AndAlso consumers.Trim() <> "" Then

                Dim updated As Boolean = False
                Dim consumersList() As String = Split(consumers, ",")

                ' A consumer already in the list, compared with consumerName and ignoring case, is
                ' not added again. This makes repeated bindings harmless.
                For i As Integer = 0 To consumersList.Length - 1
                    If StringUtils.InvariantUCase(consumerName).Equals(StringUtils.InvariantUCase(consumersList(i))) Then
                        updated = True
                    End If
                Next

                If Not updated Then
                    consumers += "," + consumersString
                    component.CreateOrUpdateCompositorPassthroughAttribute(producerName, consumerAttribute, consumers, False)
                End If
            Else
                ' An empty list is replaced by this single entry.
                component.CreateOrUpdateCompositorPassthroughAttribute(producerName, consumerAttribute, consumersString, False)
            End If
        Else
            component.CreateOrUpdateCompositorPassthroughAttribute(producerName, consumerAttribute, consumersString, False)
        End If

        ' A two-way hookup swaps the roles once. The inner call passes False, so it goes no
        ' deeper.
        If isTwoWayHookup Then
            Dim newProducerName As String = consumerName
            Dim newProducerControlName As String = consumerControlName
            Dim newConsumerName As String = producerName
            Dim newConsumerControlName As String = producerControlName
            BindConsumer(newConsumerName, newProducerName, newConsumerControlName, newProducerControlName, False, component)
        End If
    End Sub


    ''' <summary>
    ''' Rejects Nothing, empty and whitespace-only names, and a Nothing definition. CompositorExists
    ''' goes through here, so it throws for such names instead of returning False.
    ''' </summary>
    Private Shared Sub ValidateParams(ByVal name As String, ByVal component As ComponentDefinition)
        If (name Is Nothing OrElse name.Trim() = "") Then
            Throw New ArgumentException("The compositor name cannot be nothing or empty")
        End If

        If component Is Nothing Then
            Throw New ArgumentNullException("component")
        End If
    End Sub

    Private Shared Sub ValidateCompositorExistence(ByVal name As String, ByVal component As ComponentDefinition)
        If Not component.IsCompositorExisting(name) Then
            Throw New ArgumentException("The compositor " + name + " does not exist.")
        End If
    End Sub

    ''' <summary>
    ''' Never overwrites: a compositor keeps the container it was first placed in.
    ''' InsideItemTemplate is written only when True, so False leaves it absent. The compositor must
    ''' already exist.
    ''' </summary>
    Private Shared Sub SetInsideAttributes(ByVal name As String, ByVal insideControlName As String, ByVal isInsideItemTemplate As Boolean, ByVal component As ComponentDefinition)

        If (Not (component.GetCompositor(name, False).IsAttributePresent(PanelBinder.ComponentAttributeInsideControl))) AndAlso (insideControlName IsNot Nothing) AndAlso insideControlName.Trim() <> "" Then
            component.CreateOrUpdateCompositorAttribute(name, PanelBinder.ComponentAttributeInsideControl, insideControlName)
        End If

        If (Not (component.GetCompositor(name, False).IsAttributePresent(PanelBinder.ComponentAttributeInsideItemTemplate))) Then
            If (isInsideItemTemplate) Then
                component.CreateOrUpdateCompositorAttribute(name, PanelBinder.ComponentAttributeInsideItemTemplate, isInsideItemTemplate.ToString())
            End If
        End If
    End Sub
#End Region
End Class
End Namespace
