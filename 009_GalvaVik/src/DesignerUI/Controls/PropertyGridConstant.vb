' Holds the fixed strings that label and explain properties in a property grid: category headings,
' display names and description texts, told apart by the Category, Display and Desc endings of
' their names. Being Const, each is a compile-time constant, which is what lets OrderSort pass
' them as arguments to its DisplayName, Description and Category attributes, because attribute
' arguments must be constant expressions. A name ending in Display and one ending in Desc with the
' same stem describe one grid property together, as ControlTypeDisplay and ControlTypeDesc do on
' OrderSort.ControlType. The class has no fields that change, no methods and no state.
Namespace DesignerUI.Controls
    ''' <summary>
    ''' Constant values are copied into every caller when it is compiled, so a changed text appears
    ''' elsewhere only after those callers are rebuilt.
    ''' </summary>
    Public Class PropertyGridConstant

        ''' <summary>
        ''' The angle brackets are part of the text; code that compares a selection against this
        ''' constant, rather than against a copied literal, stays in step if the wording changes.
        ''' </summary>
        Public Const PleaseSelectAField As String = "<Please Select>"
        ''' <summary>
        ''' This is the assembly-qualified name of the .NET MultilineStringEditor type in
        ''' System.Design, kept as a string so it can be given to the EditorAttribute constructor
        ''' that takes type names, which names an editor without a compile-time reference to its
        ''' assembly; every part, including culture and public key token, must match that assembly
        ''' for the type to resolve.
        ''' </summary>
        Public Const MultiLineTypeEditor As String = "System.ComponentModel.Design.MultilineStringEditor, System.Design, Version=2.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a"

        ''' <summary>
        ''' OrderSort places ControlType, Security and PriorityNumber under this heading; the square
        ''' brackets are part of the heading text the grid shows.
        ''' </summary>
        Public Const AttributeCategory As String = "[Application generation]"

        ''' <summary>
        ''' Unlike its neighbours this heading has no brackets, and "Appearance" is also the
        ''' category that standard .NET controls use for many of their own properties, so properties
        ''' tagged with it share a heading with those.
        ''' </summary>
        Public Const AppearanceCategory As String = "Appearance"
        ''' <summary>
        ''' Each bracketed heading below groups the properties of one feature area, and the brackets
        ''' appear in the grid exactly as written.
        ''' </summary>
        Public Const AutoTypeAheadCategory As String = "[Automatic type ahead]"
        Public Const SearchCategory As String = "[Search]"
        Public Const EventCategory As String = "[Events]"
        Public Const PopUpCategory As String = "[Pop ups]"
        Public Const FormattingCategory As String = "[Formatting]"
        Public Const ImagesCategory As String = "[Images]"
        Public Const ValidatorCategory As String = "[Validator]"
        ''' <summary>
        ''' These three headings each belong to one rich text editor, and their names are used as
        ''' they stand.
        ''' </summary>
        Public Const FCKEditorCateogry As String = "[FCKeditor]"
        Public Const CKEditorCateogry As String = "[CKeditor]"
        Public Const CuteEditorCateogry As String = "[Cute Editor]"

        ''' <summary>
        ''' Distinct from PriorityNo, which labels OrderSort.PriorityNumber with the different text
        ''' "Priority Number".
        ''' </summary>
        Public Const Priority As String = "Priority"

        ''' <summary>
        ''' Display constants supply the label the grid shows in place of a property's member name,
        ''' so OrderSort.PriorityNumber appears as "Priority Number" through PriorityNo.
        ''' </summary>
        Public Const DisplayDisplay As String = "Display"
        ''' <summary>
        ''' The leading parenthesis sorts this label ahead of names that start with a letter when
        ''' properties are listed alphabetically.
        ''' </summary>
        Public Const IDDisplay As String = "(ID)"
        Public Const ButtonDisplay As String = "Button"
        Public Const ControlTypeDisplay As String = "Control type"
        Public Const ChartTypeDisplay As String = "Chart type"
        Public Const PageTypeDisplay As String = "Page type"
        Public Const InitialValueDisplay As String = "Initial value"
        Public Const IndexFieldDisplay As String = "Index field"
        Public Const SecurityDisplay As String = "Security"
        ''' <summary>
        ''' Holds the same text as CustomPropertiesDisplay; they are separate constants, so changing
        ''' one leaves the other as it is.
        ''' </summary>
        Public Const CustomAttributesDisplay As String = "Custom properties"
        Public Const TextDisplay As String = "Text"
        Public Const FieldMaxLengthDisplay As String = "Maximum display length"
        Public Const HTMLEncodeValueDisplay As String = "HTML encode value"
        Public Const AllowWrappingDisplay As String = "Allow wrapping"
        Public Const HTMLEncodeWhiteSpaceDisplay As String = "HTML encode white space"
        Public Const PopupDisplayDisplay As String = "Pop ups"
        Public Const PopupThresholdDisplay As String = "Display threshold"
        Public Const PopupWindowPersistDisplay As String = "Window persistance"
        Public Const PopupWindowScrollBarDisplay As String = "Window scroll bars"
        Public Const PopupWindowTitleDisplay As String = "Window title"
        ''' <summary>
        ''' Has no Display ending but pairs with PopupCssClassDesc.
        ''' </summary>
        Public Const PopupCssClass As String = "Pop-up CSS class"
        Public Const PopupWindowWidthDisplay As String = "Window width"
        Public Const PopupWindowHeightDisplay As String = "Window height"
        Public Const NullValueTextDisplay As String = "Display when NULL"
        Public Const SaveDataDisplay As String = "Save field value"
        Public Const EnterKeyCaptureDisplay As String = "Enter key button ID"
        Public Const TableFieldDisplay As String = "Database field"
        Public Const FieldFilterTableFieldDisplay As String = "Field to filter"
        Public Const TableDisplay As String = "Data source table"
        ''' <summary>
        ''' This is only the label OrderSort shows for PriorityNumber; the passthrough key
        ''' "PriorityNo" that the property reads and writes is a separate literal in OrderSort, so
        ''' changing this text does not change the stored key.
        ''' </summary>
        Public Const PriorityNo As String = "Priority Number"
        Public Const MaxGeneratedItemsDisplay As String = "Maximum generated items"
        Public Const FilterOperatorDisplay As String = "Filter operator"
        ''' <summary>
        ''' The text is written as one word without a space, unlike the other labels.
        ''' </summary>
        Public Const SelectionModeDisplay As String = "SelectionMode"
        Public Const QuickSelectorFileNameDisplay As String = "Quick Selector file name"
        Public Const IgnoreTimeWhenFilteringDateDisplay As String = "Ignore time when filtering dates"
        Public Const ButtonActionDisplay As String = "Button actions"
        Public Const ImagePercentSizeDisplay As String = "Image percent size"
        Public Const PermittedValDisplay As String = "Permitted values"
        Public Const FilenameFieldDisplay As String = "File name field"
        Public Const RichTextEditorTypeDisplay As String = "Editor type"
        Public Const RichTextEditorShowToolbarDisplay As String = "Display tool bar"
        Public Const RichTextEditorHeightDisplay As String = "Editor height"
        Public Const RichTextEditorWidthDisplay As String = "Editor width"
        Public Const AutoTypeAheadDisplay As String = "Automatic type ahead"
        Public Const AutoTypeAheadDelayDisplay As String = "Delay before fetching"
        Public Const AutoTypeAheadDisplayFoundTextDisplay As String = "Matched string display"
        Public Const AutoTypeAheadListSizeDisplay As String = "Maximum list size"
        Public Const AutoTypeAheadMinCharsDisplay As String = "Minimum number of characters"
        Public Const AutoTypeAheadSearchDisplay As String = "Search method"
        Public Const AutoTypeAheadWordSeparatorsDisplay As String = "Word separators"
        Public Const CaseSensitiveDisplay As String = "Case sensitive"
        Public Const PageSizeDisplay As String = "Number of rows"
        Public Const NumberOfColumnsDisplay As String = "Number of columns"
        Public Const HideDataUntilSearchedDisplay As String = "Hide until searched"
        Public Const WhereClauseDisplay As String = "SQL query"
        ''' <summary>
        ''' The event labels OnClick, OnKeyPress, OnMouseOut and OnMouseOver repeat the JavaScript
        ''' event attribute names as written, matching the JavaScript meaning their descriptions
        ''' give.
        ''' </summary>
        Public Const OnClickDisplay As String = "OnClick"
        Public Const ASCXControlFileDisplay As String = "ASCX file path"
        Public Const FieldsDisplay As String = "Search fields"
        Public Const TimeStringDisplay As String = "Time"
        Public Const InitialRowDisplayStyleDisplay As String = "Initial row display style"
        Public Const OnKeyPressDisplay As String = "OnKeyPress"
        Public Const DateSelectorTypeDisplay As String = "Date selector type"
        Public Const EnableIncrementDecrementButtonsDisplay As String = "Increment/decrement buttons"
        Public Const LoadDataDisplay As String = "Load data"
        Public Const CheckedValueDisplay As String = "Checked value"
        Public Const UncheckedValueDisplay As String = "Unchecked value"
        Public Const TreatOtherValuesAsCheckedDisplay As String = "Treat other values as checked"
        Public Const OffsetDisplay As String = "Offset"
        Public Const OnMouseOutDisplay As String = "OnMouseOut"
        Public Const OnMouseOverDisplay As String = "OnMouseOver"
        Public Const PostBackDisplay As String = "Postback"
        Public Const QueryFunctionDisplay As String = "Query function"
        Public Const PanelLayoutDisplay As String = "Panel layout"
        ''' <summary>
        ''' The RequiredValidator labels repeat the texts of TextDisplay, DisplayDisplay and
        ''' InitialValueDisplay; they are kept as separate constants so either set can change alone.
        ''' </summary>
        Public Const RequiredValidatorDisplay As String = "Required"
        Public Const RequiredValidatorTextDisplay As String = "Text"
        Public Const RequiredValidatorDisplayDisplay As String = "Display"
        Public Const RequiredValidatorInitialValueDisplay As String = "Initial value"
        Public Const DataFormatDisplay As String = "Display format"
        Public Const SmoothPanelUpdateDisplay As String = "Smooth panel update"
        Public Const ScopeDisplay As String = "Scope"
        Public Const URLDisplay As String = "URL"
        Public Const ImageWidthDisplay As String = "Image width"
        Public Const ImageHeightDisplay As String = "Image height"
        Public Const MaxImageWidthDisplay As String = "Maximum image width"
        Public Const MaxImageHeightDisplay As String = "Maximum image height"
        Public Const TitleDisplay As String = "Title"
        Public Const ChartLabelFormatDisplay As String = "Format for label value"
        Public Const DataSourceNameDisplay As String = "Data source name"

        ''' <summary>
        ''' From here the labels cover chart colors, layout and text, and they pair with the chart
        ''' descriptions further down.
        ''' </summary>
        Public Const UseDefaultColorSchemeDisplay As String = "Use default color scheme"
        Public Const PaletteDisplay As String = "Palette"
        Public Const ColorDisplay As String = "Color"
        Public Const UsePaletteDisplay As String = "Use palette"
        Public Const BarWidthDisplay As String = "Bar width"
        Public Const LargestFirstDisplay As String = "Show largest first"
        Public Const XAxisLabelAngleDisplay As String = "X-Axis label angle"
        Public Const InternalLabelColorDisplay As String = "Internal label color"
        Public Const ShowInsideBarDisplay As String = "Show inside bar"
        Public Const DateIntervalDisplay As String = "Date interval"
        Public Const StartDateDisplay As String = "Start date"
        Public Const LabelFormatDisplay As String = "Label format"
        Public Const CustomPropertiesDisplay As String = "Custom properties"
        Public Const GeneratePercentageDisplay As String = "Show percentage"
        Public Const GridColorDisplay As String = "Grid color"
        Public Const BackgroundColorDisplay As String = "Background color"
        Public Const FontTypeDisplay As String = "Font type"
        Public Const ForeColorDisplay As String = "Font color"
        Public Const ConsumerDisplay As String = "Consumer"
        ''' <summary>
        ''' The seven font size labels each name one text element of a chart, and each pairs with a
        ''' description that has the same stem.
        ''' </summary>
        Public Const ChartTitleFontSizeDisplay As String = "Chart title font size"
        Public Const AxisTitleFontSizeDisplay As String = "Axis label font size"
        Public Const LabelFontSizeDisplay As String = "Label font size"
        Public Const ScaleFontSizeDisplay As String = "Axis scale font size"
        Public Const LabelInsideFontSizeDisplay As String = "Label inside font size"
        Public Const LegendFontSizeDisplay As String = "Legend font size"
        Public Const LegendTitleFontSizeDisplay As String = "Legend title font size"

#Region "Property Descriptions"

        ''' <summary>
        ''' Description constants supply the help text shown under the grid when a property is
        ''' selected; several, starting here, contain typographic apostrophes, which display
        ''' correctly only if the file keeps its text encoding.
        ''' </summary>
        Public Const DisplayDesc As String = "Specifies the page’s title and master page."
        Public Const IDDesc As String = "Programmatic name of the control."
        Public Const ButtonDesc As String = "Button"
        Public Const ChartTypeDesc As String = "The type of chart to display."
        ''' <summary>
        ''' OrderSort shows this text for ControlType, whose value cannot be changed from the grid.
        ''' </summary>
        Public Const ControlTypeDesc As String = "The type of control to display."
        Public Const PageTypeDesc As String = "Indicates the type of page to generate."
        ''' <summary>
        ''' OrderSort shows this text for Security, whose displayed value comes from
        ''' PropertyGridUtils.GetSecurityText and whose edits go through PropertyUITypeEditor.
        ''' </summary>
        Public Const SecurityDesc As String = "A semi-colon (';') separated list of permitted security role names."
        Public Const CustomAttributesDesc As String = "Additional user-defined properties passed through to the generated ASP.NET controls."
        Public Const TextDesc As String = "The text to display."
        Public Const FieldMaxLengthDesc As String = "The maximum number of characters displayed for a text field, limiting the display of long ‘note’ fields."
        Public Const HTMLEncodeValueDesc As String = "Specifies whether to render HTML tags when displaying text."
        Public Const AllowWrappingDesc As String = "Specifies whether displayed text can be wrapped."
        Public Const HTMLEncodeWhiteSpaceDesc As String = "Specifies whether to HTML encode white space, limiting word-wrapping."
        Public Const PopupDisplayDesc As String = "Enables Ajax-based text and image pop-ups for the field. (Applicable to web pages only)"
        Public Const PopupThresholdDesc As String = "The minimum number of characters before an Ajax-enabled text pop-up can be displayed."
        Public Const PopupWindowPersistDesc As String = "Specifies whether a pop-up window should persist until the mouse is moved."
        Public Const PopupWindowScrollBarDesc As String = "Enables scroll bars in a pop-up."
        Public Const PopupWindowTitleDesc As String = "The title for the pop-up window."
        Public Const PopupWindowWidthDesc As String = "The pop-up window width, in pixels."
        Public Const PopupWindowHeightDesc As String = "The pop-up window height, in pixels."
        Public Const PopupCssClassDesc As String = "CSS class name to be applied with width and height when the page is pop-up."
        ''' <summary>
        ''' The doubled quotation marks inside a Visual Basic string literal stand for one quotation
        ''' mark, so the grid shows the word null in quotes.
        ''' </summary>
        Public Const NullValueTextDesc As String = "The text to be displayed or inserted into the database if the underlying database field has a ""null"" value (no value)."
        Public Const SaveDataDesc As String = "Forces or suppresses saving the field’s data to the database."
        Public Const EnterKeyCaptureDesc As String = "ID of the button to execute when the ‘Enter’ key is pressed."
        Public Const FieldFilterTableFieldDesc As String = "The database field to filter."
        ''' <summary>
        ''' This description and the other TableField descriptions except FieldFilterTableFieldDesc
        ''' have no Display partner with the same stem in this class.
        ''' </summary>
        Public Const FieldLabelTableFieldDesc As String = "The database field whose field name is displayed in the label."
        Public Const FieldStatisticTableFieldDesc As String = "The database field for which the statistic is calculated."
        Public Const FieldValueTableFieldDesc As String = "The database field to be displayed."
        Public Const IndexFieldDesc As String = "Database field from which value is populated"
        Public Const TableStatisticTableFieldDesc As String = "Specifies the database field for which the calculation is performed."
        Public Const TableDesc As String = "Data Source Table"
        Public Const MaxGeneratedItemsDesc As String = "The maximum number of database query values automatically populated in the control."
        ''' <summary>
        ''' Shown for OrderSort.PriorityNumber, whose setter also ignores zero, negative numbers and
        ''' any number already used by another OrderSort on the same table, which this text does not
        ''' tell the user.
        ''' </summary>
        Public Const PriorityNoDesc As String = "The Prioirity Number For the OrderSort."
        Public Const FilterOperatorDesc As String = "The filtering operation to apply."
        Public Const SelectionModeDesc As String = "Selection mode for the list."
        Public Const IgnoreTimeWhenFilteringDateDesc As String = "Performs a less precise comparison match on date fields."
        Public Const PermittedValDesc As String = "The list of individual items to be displayed, if the list is not created from the database."
        Public Const ButtonActionDesc As String = "The particular commands to execute upon button click."
        Public Const ImagePercentSizeDesc As String = "The size of the thumbnail image displayed."
        Public Const FilenameFieldDesc As String = "The companion database field containing the file name of an uploaded or downloaded file."
        Public Const RichTextEditorTypeDesc As String = "The type of editor."
        Public Const RichTextEditorShowToolbarDesc As String = "Specifies whether editor’s menu toolbar should be shown when the page is opened for editing."
        Public Const RichTextEditorHeightDesc As String = "The height of the editor control window, in pixels."
        Public Const RichTextEditorWidthDesc As String = "The width of the editor control window, in pixels."
        Public Const AutoTypeAheadDesc As String = "Enables automatic type-ahead search. (Applicable to web pages only)"
        ''' <summary>
        ''' The delay is stated in milliseconds, so any value entered for it is read in that unit.
        ''' </summary>
        Public Const AutoTypeAheadDelayDesc As String = "The time, in milliseconds, that must pass before the Automatic Type Ahead feature fetches suggestions from the database."
        Public Const AutoTypeAheadListSizeDesc As String = "The maximum number of suggestions returned from the database by the Automatic Type Ahead feature."
        Public Const AutoTypeAheadMinCharsDesc As String = "The minimum number of characters that must be entered (typed) into the search control before Automatic Type Ahead fetches suggestions from the database."
        Public Const AutoTypeAheadSearchDesc As String = "Specifies how to search within text strings."
        ''' <summary>
        ''' This text tells the user the value is a regular expression, so the character class for
        ''' separators is expected in regular expression syntax.
        ''' </summary>
        Public Const AutoTypeAheadWordSeparatorsDesc As String = "Specifies a regular expression representing non-alphabetic characters that form a word boundary."
        Public Const AutoTypeAheadDisplayFoundTextDesc As String = "Specifies how to display matched text strings."
        Public Const CaseSensitiveDesc As String = "Indicates whether the search should be case sensitive."
        Public Const PageSizeDesc As String = "The default number of rows to display within the table at one time."
        Public Const NumberOfColumnsDesc As String = "The default number of columns to display within the table"
        Public Const HideDataUntilSearchedDesc As String = "Controls whether the table’s data grid is initially displayed when the panel is rendered on the screen."
        Public Const WhereClauseDesc As String = "The SQL query used to generate the panel’s displayed results."
        Public Const OnClickDesc As String = "JavaScript executed when the control is clicked or selected."
        Public Const ASCXControlFileDesc As String = "Specifies the location of the associated ASCX control to include."
        Public Const FieldsDesc As String = "Specifies the database fields to be searched."
        Public Const TimeStringDesc As String = "Time of day used when filtering."
        Public Const InitialRowDisplayStyleDesc As String = "Specifies how to display table rows when a table panel is first displayed."
        Public Const OnKeyPressDesc As String = "JavaScript executed when a key is pressed."
        Public Const DateSelectorTypeDesc As String = "The type of calendar date selector control displayed in date fields."
        Public Const EnableIncrementDecrementButtonsDesc As String = "Specifies whether increment and decrement buttons are displayed."
        Public Const LoadDataDesc As String = "Specifies whether to load the field’s data, overriding any default (initial) value."
        Public Const CheckedValueDesc As String = "The value saved into the database when a selected check box field is saved."
        Public Const UncheckedValueDesc As String = "Specifies the value saved into the database when an unselected check box field is saved."
        Public Const TreatOtherValuesAsCheckedDesc As String = "Specifies whether a check box field is displayed as selected when other values are encountered in the database."
        Public Const OffsetDesc As String = "Specifies the width of the image header to be removed when displaying the image."
        Public Const OnMouseOutDesc As String = "JavaScript executed when your mouse leaves the button."
        Public Const OnMouseOverDesc As String = "JavaScript executed when your mouse is over the button."
        Public Const PostBackDesc As String = "Specifies whether certain controls inside an Ajax-enabled update panel trigger a traditional post back."
        Public Const QueryFunctionDesc As String = "The statistic to calculate."
        Public Const PanelLayoutDesc As String = "Specifies how child panels are organized on a page."
        Public Const RequiredValidatorDisplayDesc As String = "The display behavior for the validation control."
        Public Const RequiredValidatorDesc As String = "Indicates that the field is required and an application user must provide a value for the field."
        Public Const RequiredValidatorTextDesc As String = "Message displayed on the web page when an incorrect value is entered."
        Public Const RequiredValidatorInitialValueDesc As String = "The value used for comparison with the selected value to determine if a selection was made."
        Public Const DataFormatDesc As String = "The display format of the data displayed in the control."
        Public Const SmoothPanelUpdateDesc As String = "Specifies whether to generate Ajax-based panel update code for Table and Record controls."
        Public Const ScopeDesc As String = "The portion of data included in the calculation."
        Public Const URLDesc As String = "The name of the primary key parameter passed in the URL and used to fetch a record for display."
        ''' <summary>
        ''' Width and height here share the same wording, as do the two maximum size descriptions
        ''' that follow.
        ''' </summary>
        Public Const ImageWidthDesc As String = "The displayed image size in pixels."
        Public Const ImageHeightDesc As String = "The displayed image size in pixels."
        Public Const MaxImageWidthDesc As String = "The displayed maximum image size in pixels."
        Public Const MaxImageHeightDesc As String = "The displayed maximum image size in pixels."
        Public Const TitleDesc As String = "The panel’s title displayed in the tab."
        Public Const ChartLabelFormatDesc As String = "Label to be shown as value or percentage."
        Public Const DataSourceNameDesc As String = "Name of the data source."

        ''' <summary>
        ''' The chart descriptions from here pair with the chart labels above by stem, for example
        ''' PaletteDisplay with PaletteDesc.
        ''' </summary>
        Public Const PaletteDesc As String = "The palette of the bar, column, or pie."
        Public Const ColorDesc As String = "The color of the bar, column, or line."
        ''' <summary>
        ''' The text states that a pie chart always uses the palette, so this setting only matters
        ''' for bar, column and line charts.
        ''' </summary>
        Public Const UsePaletteDesc As String = "Use multicolor palette for Bar, Column or Line chart. Palette is always used for a Pie chart."
        Public Const BarWidthDesc As String = "The width of the bar or column."
        Public Const LargestFirstDesc As String = "Show largest value first. (Non-time interval charts only.)"
        Public Const XAxisLabelAngleDesc As String = "The angle at which the font is drawn."
        Public Const InternalLabelColorDesc As String = "Internal label color."
        Public Const ShowInsideBarDesc As String = "Indicates what to show inside chart: index labels inside bars or values at bar end or nothing."
        Public Const DateIntervalDesc As String = "Indicates the default interval."
        Public Const StartDateDesc As String = "Indicates the start date of the pagination."
        ''' <summary>
        ''' Single quotes need no escaping inside a Visual Basic string literal, so the sample
        ''' format appears exactly as written.
        ''' </summary>
        Public Const LabelFormatDesc As String = "The format for the label string such as '00.0%'."
        Public Const GeneratePercentageDesc As String = "Show percentage instead of actual value."
        Public Const UseDefaultColorSchemeDesc As String = "Apply default color scheme according to the settings of Application Generation Option."
        Public Const CustomPropertiesDesc As String = "Add customer properties for the charts."
        Public Const GridColorDesc As String = "Specifies the color of the chart grid lines."
        Public Const BackgroundColorDesc As String = "Specifies background color of the chart."
        Public Const FontTypeDesc As String = "Specifies font type of the text for the chart."
        Public Const ForeColorDesc As String = "Specifies font color for the chart."
        Public Const ConsumerDesc As String = "Specifies a consumer of this control"
        Public Const ChartTitleFontSizeDesc As String = "The font size of the chart title."
        Public Const AxisTitleFontSizeDesc As String = "The font size of the axis title."
        Public Const LabelFontSizeDesc As String = "The font size of the label."
        Public Const ScaleFontSizeDesc As String = "The font size of the scale."
        Public Const LabelInsideFontSizeDesc As String = "The font size of the internal label."
        Public Const LegendFontSizeDesc As String = "The font size of the legend."
        Public Const LegendTitleFontSizeDesc As String = "The font size of the Legend title"
        ''' <summary>
        ''' Placed after the chart entries, this still pairs with QuickSelectorFileNameDisplay in
        ''' the label list.
        ''' </summary>
        Public Const QuickSelectorFileNameDesc As String = "Specifies the location of the associated Quick Selector page."

#End Region '" Property Descriptions "

    End Class
End Namespace
