' Holds the fixed texts and numbers the Cdf code uses: attribute names, component type names,
' default values, client markup and lists of choice texts, grouped into nested classes by the kind
' of element they describe. No methods are declared; callers reach values by path, such as
' Constants.FieldValueAttributes.Width. A common pattern is a key constant that holds a setting
' name, beside a DefaultValue constant that holds its default as text, and some numbers also
' appear as an Integer that must be kept equal to its string form. Some texts are shared by
' reference, as in UseStyleType, RTETypeDefaultValue and Internal_Style, and follow a change at
' the source. Others repeat the same literal in several classes and do not follow a change. Const
' values are copied into each compiled caller, while the Shared arrays are built at run time when
' the class is first used.
Namespace Cdf

    Public Class Constants
        ''' <summary>
        ''' Underlying values run from 0 to 2 in size order, so a numeric comparison gives Small
        ''' &lt; Medium &lt; Large. ToString on Small or Large gives the same text as
        ''' DeviceSize.Small and DeviceSize.Large, but Medium has no text in the DeviceSize class.
        ''' </summary>
        Public Enum DeviceSizeEnum
            Small = 0
            Medium = 1
            Large = 2
        End Enum
        ''' <summary>
        ''' Yes is 0 and No is 1, the reverse of the usual Boolean mapping, so CBool(BoolEnum.Yes)
        ''' is False and CBool(BoolEnum.No) is True. Compare against the members themselves instead
        ''' of converting. The SignInConstants Boolean twins hold the plain True values.
        ''' </summary>
        Public Enum BoolEnum
            Yes = 0
            No = 1
        End Enum

        Public Const ClientRestfulApplication As String = "Client"
        Public Const ServerRestfulApplication As String = "Server"

        Public Const LanrodexNamespace As String = "http://www.galvavik.com/designer"

        ''' <summary>
        ''' Marks attribute names as internal. Only CategoryFilterAttributes.Internal_Style is built
        ''' from this constant. The other InternalUse: names, such as
        ''' FieldLabelAttributes.InternalField, FieldValueAttributes.Internal_DataSource and the
        ''' filter Table keys, repeat the prefix as literal text, so changing it here leaves them
        ''' unchanged.
        ''' </summary>
        Public Const NonPassthroughPrefix As String = "InternalUse:"

        ''' <summary>
        ''' The two entries differ in form. FailedOpeningReadOnlyAppInfo holds a key-like token
        ''' equal to its own name, while FailedDeletingReadOnlyCodeFiles holds a full sentence that
        ''' a user can read.
        ''' </summary>
        Public Class Exceptions
            Public Const FailedOpeningReadOnlyAppInfo As String = "FailedOpeningReadOnlyAppInfo"
            Public Const FailedDeletingReadOnlyCodeFiles As String = "Unable to change application code language."
        End Class

        ''' <summary>
        ''' Editor setting names paired with their defaults. A key constant such as
        ''' RTERecordDefaultWidth names the setting, a Value constant holds the default as text, and
        ''' some settings add a ValueInteger twin. A width of 640 therefore appears both as the text
        ''' 640 and as the Integer 640, and both must change together.
        ''' </summary>
        Public Class RichTextEditor
            Public Const Editor As String = "Editor"

            ''' <summary>
            ''' Holds the same text as RTETypeHTMLEditorValue but as a separate literal, so renaming
            ''' one does not update the other. RTETypeDefaultValue, by contrast, is tied to
            ''' RTETypeHTMLEditorValue by reference.
            ''' </summary>
            Public Const DefaultEditor As String = "HTML Editor"

            Public Const RTELanguage As String = "Language"
            Public Const RTELanguageDefaultValue As String = "en"

            Public Const RTELanguageDirection As String = "LanguageDirection"
            Public Const RETLanguageDirectionDefaultValue As String = "ltr"
            Public Const RTEHTMLEncode As String = "HTMLEncodeValue"
            ''' <summary>
            ''' Despite its name, this holds a setting key, its own name as text. The default itself
            ''' is RTEHTMLEncodeDefaultValue, which is the string False and not a Boolean.
            ''' </summary>
            Public Const RTEHTMLEncodeDefault As String = "RTEHTMLEncodeDefault"
            Public Const RTEHTMLEncodeDefaultValue As String = "False"

            Public Const RTEType As String = "RichTextEditorType"

            Public Const RTEDefaultValue As String = "Default"
            Public Const RTETypeFCKEditorValue As String = "FCKEditor"
            Public Const RTETypeHTMLEditorValue As String = "HTML Editor"
            Public Const RTETypeCuteEditorValue As String = "Cute Editor"
            Public Const RTETypeCKEditorValue As String = "CKEditor"
            Public Const RTETypeASPMultilineValue As String = "ASP Multi-line"
            ''' <summary>
            ''' Bound by reference, so it follows any change to RTETypeHTMLEditorValue. It resolves
            ''' to HTML Editor, which is also index 0 of RTETypeValueList.
            ''' </summary>
            Public Const RTETypeDefaultValue As String = RTETypeHTMLEditorValue

            ''' <summary>
            ''' Declared as a Shared array because Visual Basic has no array constants. It holds
            ''' four entries in this order. RTETypeFCKEditorValue and RTEDefaultValue are not among
            ''' them, so Array.IndexOf returns -1 for either text.
            ''' </summary>
            Public Shared RTETypeValueList As String() = _
                New String() {RTETypeHTMLEditorValue, RTETypeASPMultilineValue, RTETypeCuteEditorValue, RTETypeCKEditorValue}

            Public Const RTEShowAsRichText As String = "Rich text"
            Public Const RTEShowAsHTMLSource As String = "HTML source"
            ''' <summary>
            ''' Points at RTEShowAsRichText, which is index 0 of RTEShowAs, so the default sits
            ''' first in that two-entry array.
            ''' </summary>
            Public Const RTEShowAsDefault As String = RTEShowAsRichText
            Public Shared RTEShowAs As String() = _
                New String() {RTEShowAsRichText, RTEShowAsHTMLSource}

            Public Const RTEWidth As String = "RichTextEditorWidth"
            Public Const RTEHeight As String = "RichTextEditorHeight"

            ''' <summary>
            ''' Plain Width and Height keys. They are the same texts as FieldValueAttributes.Width,
            ''' unlike the longer RTEWidth and RTEHeight keys above.
            ''' </summary>
            Public Const HTMLEWidth As String = "Width"
            Public Const HTMLEHeight As String = "Height"

            Public Const RTERecordDefaultWidth As String = "RichTextEditorRecordDefaultWidth"
            ''' <summary>
            ''' The default record editor size is 640 by 350. It falls inside the bounds declared
            ''' below: 640 lies between the minimum width 280 and the maximum width 1920, and 350
            ''' lies between the minimum height 150 and the maximum height 1280.
            ''' </summary>
            Public Const RTERecordWidthDefaultValue As String = "640"
            Public Const RTERecordWidthDefaultValueInteger As Integer = 640

            Public Const RTERecordDefaultHeight As String = "RichTextEditorRecordDefaultHeight"
            Public Const RTERecordHeightDefaultValue As String = "350"
            Public Const RTERecordHeightDefaultValueInteger As Integer = 350
            ''' <summary>
            ''' Has no string twin, unlike the defaults around it, so it exists only as an Integer.
            ''' Keep its spelling as written when referring to it.
            ''' </summary>
            Public Const RTEToolbarswitchThreshholdInteger As Integer = 600

            Public Const RTEShowToolbar As String = "RichTextEditorShowToolbar"

            Public Const RTEShowRecordToolbar As String = "RTEShowRecordToolbar"
            Public Const RTEShowTableToolbar As String = "RTEShowTableToolbar"
            ''' <summary>
            ''' These defaults are the strings Yes and No, not BoolEnum members. The record toolbar
            ''' setting defaults to Yes and the table toolbar setting to No.
            ''' </summary>
            Public Const RTEShowRecordToolbarDefaultValue As String = "Yes"
            Public Const RTEShowTableToolbarDefaultValue As String = "No"

            Public Const RTETableDefaultWidth As String = "RichTextEditorTableDefaultWidth"
            ''' <summary>
            ''' The table editor default of 355 by 200 also stays within the bounds: 355 is above
            ''' the minimum width 280, and 200 is above the minimum height 150.
            ''' </summary>
            Public Const RTETableWidthDefaultValue As String = "355"
            Public Const RTETableWidthDefaultValueInteger As Integer = 355

            Public Const RTETableDefaultHeight As String = "RichTextEditorTableDefaultHeight"
            Public Const RTETableHeightDefaultValue As String = "200"
            Public Const RTETableHeightDefaultValueInteger As Integer = 200

            Public Const RTEAspDefaultHeight As String = "RTEAspDefaultHeight"
            ''' <summary>
            ''' Held only as text, with no Integer twin, and much smaller than the other height
            ''' defaults here.
            ''' </summary>
            Public Const RTEAspDefaultHeightValue As String = "6"

            ''' <summary>
            ''' Keys and values are interleaved out of name order in this block; for example,
            ''' RTEMaxHeightValue sits between the min-width key and the max-height key. Pair each
            ''' key with its value by name, not by position. The bounds are 280 to 1920 for width
            ''' and 150 to 1280 for height.
            ''' </summary>
            Public Const RTEMaxWidth As String = "RTEMaxWidth"
            Public Const RTEMaxWidthValue As String = "1920"
            Public Const RTEMinWidth As String = "RTEMinWidth"
            Public Const RTEMaxHeightValue As String = "1280"
            Public Const RTEMaxHeight As String = "RTEMaxHeight"
            Public Const RTEMinWidthValue As String = "280"
            Public Const RTEMinHeight As String = "RTEMinHeight"
            Public Const RTEMinHeightValue As String = "150"
            ''' <summary>
            ''' RTEThreshold and RTEHTMLThreshold both default to 500, and each has a string form
            ''' and an Integer form. They are separate constants, so changing one default does not
            ''' move the other.
            ''' </summary>
            Public Const RTEThreshold As String = "RTEThreshold"
            Public Const RTEThresholdValue As String = "500"
            Public Const RTEThresholdValueInteger As Integer = 500

            Public Const RTEHTMLThreshold As String = "RTEHTMLThreshold"
            Public Const RTEHTMLThresholdValueInteger As Integer = 500
            Public Const RTEHTMLThresholdValue As String = "500"

            Public Const RTEPanelType As String = "RichTextEditorPanelType"
            ''' <summary>
            ''' Record and Table are the same texts as ComponentType.Record and ComponentType.Table,
            ''' but they are written as separate literals.
            ''' </summary>
            Public Const RTEPanelTypeRecordValue As String = "Record"
            Public Const RTEPanelTypeTableValue As String = "Table"

            Public Const RTEConfigFile As String = "RichTextEditorConfigFile"
            Public Const RTEConfigFileDefaultValue As String = ""

        End Class

        Public Class ChartTypes
            Public Const PIE As String = "Pie"
            Public Const LINE As String = "Line"
            Public Const COLUMN As String = "Column"
            Public Const BAR As String = "Bar"
        End Class

        Public Class ChartsConstants
            Public Const PercentageOfTotal As String = "Percentage of total"
            Public Const AbsoluteValues As String = "Absolute values"
            ''' <summary>
            ''' Names and texts differ here: LargestFirst stores Descending and SmallestFirst stores
            ''' Ascending. A stored value therefore reads as those words, not as the member names.
            ''' </summary>
            Public Const LargestFirst As String = "Descending"
            Public Const SmallestFirst As String = "Ascending"
            Public Const LabelInsideBar As String = "Label inside bar"
            Public Const ValueAtBarEnd As String = "Value at bar end"
            Public Const NothingInside As String = "Nothing"
            Public Const DefaultValue As String = "Default"
        End Class


        ''' <summary>
        ''' Each setting appears twice, once as a BoolEnum and once as a Boolean, and all four pairs
        ''' are Yes with True. Because BoolEnum.Yes is 0, the Boolean form cannot be obtained by
        ''' converting the enum form, so edit both columns together.
        ''' </summary>
        Public Class SignInConstants
            Public Const ShowAutoSignInCheckBoxDefault As BoolEnum = BoolEnum.Yes
            Public Const ShowRememberUserCheckBox As BoolEnum = BoolEnum.Yes
            Public Const ShowRememberPasswordCheckBox As BoolEnum = BoolEnum.Yes
            Public Const ShowUserSignInStatus As BoolEnum = BoolEnum.Yes

            Public Const ShowAutoSignInCheckBoxDefaultBoolean As Boolean = True
            Public Const ShowRememberUserCheckBoxBoolean As Boolean = True
            Public Const ShowRememberPasswordCheckBoxBoolean As Boolean = True
            Public Const ShowUserSignInStatusBoolean As Boolean = True

        End Class

        ''' <summary>
        ''' Several texts repeat in other classes. TextBox, Label, Image, HyperLink and OrderSort
        ''' match FieldValueType members, and Menu and MultiLevelMenu match MenuType, so a bare
        ''' string does not show which class it came from. Within this class, SharePointDefault and
        ''' MasterPageSP are the only two members with equal text.
        ''' </summary>
        Public Class ComponentType
            Public Const Page As String = "Page"
            Public Const Group As String = "Group"
            Public Const ItemTemplate As String = "ItemTemplate"
            Public Const Template As String = "Template"
            Public Const ImageButton As String = "ImageButton"
            Public Const LinkButton As String = "LinkButton"
            Public Const PushButton As String = "PushButton"

            Public Const Any As String = "Any"
            Public Const Button As String = "Button"
            Public Const Footer As String = "Footer"
            Public Const Header As String = "Header"
            Public Const Menu As String = "Menu"
            Public Const MultiLevelMenu As String = "MultiLevelMenu"
            Public Const Pagination As String = "Pagination"
            Public Const DatePagination As String = "DatePagination"
            Public Const PagingControl As String = "PagingControl"
            Public Const RangeFilter As String = "RangeFilter"
            Public Const Search As String = "Search"
            Public Const Table As String = "Table"
            Public Const UserControl As String = "UserControl"
            Public Const Master As String = "Master"

            Public Const SharePointDefault As String = "SharePointDefault"
            Public Const SharePointNested As String = "SharePointNested"

            Public Const DotNet As String = "DotNet"

            Public Const DataSource As String = "DataSource"

            ' Field Values
            Public Const FieldValue As String = "FieldValue"

            ' Filters
            Public Const CategoryFilter As String = "CategoryFilter"
            Public Const DateFilter As String = "DateFilter"
            Public Const FieldFilter As String = "FieldFilter"

            ' Field Labels
            Public Const FieldLabel As String = "FieldLabel"
            Public Const FieldSort As String = "FieldSort"
            Public Const SearchFilter As String = "SearchFilter"

            ' Literals
            Public Const Html As String = "Html"
            Public Const HyperLink As String = "HyperLink"
            Public Const Image As String = "Image"
            Public Const Label As String = "Label"
            Public Const Panel As String = "Panel"
            Public Const Literal As String = "Literal"
            Public Const Text As String = "Text"
            Public Const TextBox As String = "TextBox"
            Public Const FileUpload As String = "FileUpload"
            Public Const FileDownload As String = "FileDownload"

            Public Const Record As String = "Record"
            Public Const OrderSort As String = "OrderSort"
            Public Const FieldStatistic As String = "FieldStatistic"
            Public Const Selection As String = "Selection"
            Public Const TableStatistic As String = "TableStatistic"
            Public Const ParameterBinding As String = "ParameterBinding"
            Public Const TabContainer As String = "TabContainer"
            Public Const TabPanel As String = "TabPanel"
            Public Const UpdatePanel As String = "UpdatePanel"

            Public Const Aspx As String = "Aspx"
            ''' <summary>
            ''' The master page texts do not follow the member names: MasterPageHori is
            ''' HorizontalMenu and MasterPageVerti is VerticalMenu. MasterPageSP repeats
            ''' SharePointDefault as a separate literal, so both names match the same text.
            ''' </summary>
            Public Const MasterPageHori As String = "HorizontalMenu"
            Public Const MasterPageVerti As String = "VerticalMenu"
            Public Const MasterPageMobile As String = "Mobile"
            Public Const MasterPageSP As String = "SharePointDefault"
            Public Const MasterPageSPMobile As String = "SharePointMobile"
            Public Const MasterPageSPBasic As String = "SharePointBasic"
            Public Const MasterpageSPFull As String = "SharePointFull"
            Public Const MasterpageSPBlank As String = "SharePointBlank"
            Public Const MasterPageBlank As String = "Blank"
            Public Const MasterPagePopup As String = "Popup"
            Public Const MasterPageBlankMobile As String = "BlankMobile"
            Public Const MasterPageEmail As String = "Email"
            Public Const MasterPagePrint As String = "Print"

            Public Const CustomControl As String = "CustomControl"
        End Class

        ''' <summary>
        ''' Each Tag constant names a placeholder, and the Content constant beside it holds the
        ''' markup text that goes with it.
        ''' </summary>
        Public Class PageContent
            Public Const PageContent_PageContent As String = "PageContent"
            Public Const PageContent_PlaceHolderMain As String = "PlaceHolderMain"
            Public Const PageContent_PlaceHolderPageTitle As String = "PlaceHolderPageTitle"
            Public Const PageContent_PlaceHolderFormatDetection As String = "FormatDetection"

            Public Const Page_ScriptManager_Tag As String = "PlaceHolderScriptManager"
            ''' <summary>
            ''' The markup is stored entity-escaped, as &amp;amp;lt; instead of a raw angle bracket,
            ''' so it must be unescaped before it becomes a tag. Both script manager variants use
            ''' the ID scriptManager1, so one page can hold only one of them without an ID clash.
            ''' </summary>
            Public Const Page_ScriptManager_Content As String = "&amp;lt;asp:ScriptManager ID=""scriptManager1"" runat=""server"" EnablePartialRendering=""True"" EnablePageMethods=""True"" EnableScriptGlobalization=""True"" EnableScriptLocalization=""True"" /&amp;gt;"
            ''' <summary>
            ''' Identical to Page_ScriptManager_Content except for the tag name,
            ''' ToolkitScriptManager instead of ScriptManager. The four Enable attributes are True
            ''' in both.
            ''' </summary>
            Public Const Page_ToolkitScriptManager_Content As String = "&amp;lt;asp:ToolkitScriptManager ID=""scriptManager1"" runat=""server"" EnablePartialRendering=""True"" EnablePageMethods=""True"" EnableScriptGlobalization=""True"" EnableScriptLocalization=""True"" /&amp;gt;"

            Public Const Page_ScriptMobile_Tag As String = "PlaceHolderScriptMobile"
            Public Const Page_ScriptMobile_Content As String = ""

            Public Const Page_BrowserLocation_Tag As String = "PlaceHolderBrowserLocation"
            ''' <summary>
            ''' The hidden input uses the same text for its name and id. The emitted script calls
            ''' LANRODEX_GeolocationInit, which must already be defined when this block runs. The parts
            ''' are joined with ControlChars.NewLine, giving six lines of output.
            ''' </summary>
            Public Const Page_BrowserLocation_Content As String = "&amp;lt;input type=""hidden"" name=""lanrodex_geo_location"" id=""lanrodex_geo_location"" value=""&amp;lt;%= BaseFormulaUtils.GetBrowserLocationForHiddenField() %&amp;gt;"" /&amp;gt;" & _
            ControlChars.NewLine & "&amp;lt;script type=""text/javascript""&amp;gt;" & ControlChars.NewLine & _
            "&amp;lt;!--" & ControlChars.NewLine & _
            "LANRODEX_GeolocationInit();" & ControlChars.NewLine & _
            "//--&amp;gt;" & ControlChars.NewLine & _
            "&amp;lt;/script&amp;gt;"

        End Class


        ''' <summary>
        ''' Control kinds for showing a field value, plus the two texts Editable and NonEditable.
        ''' CheckBox, DropDownList, ListBox, RadioButtonList and QuickSelector appear only here,
        ''' while the other control texts equal their ComponentType counterparts.
        ''' </summary>
        Public Class FieldValueType
            Public Const CheckBox As String = "CheckBox"
            Public Const DropDownList As String = "DropDownList"
            Public Const OrderSort As String = "OrderSort"
            Public Const FileUpload As String = "FileUpload"
            Public Const Label As String = "Label"
            Public Const ListBox As String = "ListBox"
            Public Const Literal As String = "Literal"
            Public Const RadioButtonList As String = "RadioButtonList"
            Public Const QuickSelector As String = "QuickSelector"
            Public Const TextBox As String = "TextBox"
            Public Const Image As String = "Image"
            Public Const ImageButton As String = "ImageButton"
            Public Const LinkButton As String = "LinkButton"
            Public Const PushButton As String = "PushButton"
            Public Const HyperLink As String = "HyperLink"

            Public Const Editable As String = "Editable"
            Public Const NonEditable As String = "NonEditable"
        End Class

        Public Class PaginationType
            Public Const CurrentPage As String = "CurrentPage"
            Public Const FirstItem As String = "FirstItem"
            Public Const FirstPage As String = "FirstPage"
            Public Const LastItem As String = "LastItem"
            Public Const LastPage As String = "LastPage"
            Public Const NextPage As String = "NextPage"
            Public Const PageSize As String = "PageSize"
            Public Const PreviousPage As String = "PreviousPage"
            Public Const TotalItems As String = "TotalItems"
            Public Const TotalPages As String = "TotalPages"
        End Class

        ''' <summary>
        ''' The component types a Use element can stand for; the same text as ComponentType.
        ''' </summary>
        Public Class UseStyleType
            ''' <summary>
            ''' Each member is a Const bound to ComponentType, so an edit there flows here when this
            ''' code is compiled. A caller compiled earlier keeps the value it was built with until
            ''' it is rebuilt.
            ''' </summary>
            Public Const Header As String = ComponentType.Header
            Public Const Footer As String = ComponentType.Footer
            Public Const Menu As String = ComponentType.Menu
            Public Const Button As String = ComponentType.Button
            Public Const ImageButton As String = ComponentType.ImageButton
            Public Const LinkButton As String = ComponentType.LinkButton
            Public Const PushButton As String = ComponentType.PushButton
            Public Const Pagination As String = ComponentType.Pagination
            Public Const DatePagination As String = ComponentType.DatePagination
        End Class

        ''' <summary>
        ''' The application option naming the default deployment folder.
        ''' </summary>
        Public Const DefaultDeploymentFolder As String = AppInfoConstants.o_DefaultDeploymentFolder

        ''' <summary>
        ''' The text forms of DeviceSizeEnum.Small and DeviceSizeEnum.Large; DeviceSizeEnum.Medium
        ''' has no text here.
        ''' </summary>
        Public Class DeviceSize
            Public Const Small As String = "Small"
            Public Const Large As String = "Large"
        End Class

        ''' <summary>
        ''' These texts equal ComponentType.Menu and ComponentType.MultiLevelMenu.
        ''' PropertyGridValues.MenuTypeValueList shows Classic and Multi-level instead, so stored
        ''' text and list text differ.
        ''' </summary>
        Public Class MenuType
            Public Const Menu As String = "Menu"
            Public Const MultiLevelMenu As String = "MultiLevelMenu"
        End Class

        ''' <summary>
        ''' FieldStatisticType has the single value Sum. FieldStatisticScope has AllPages and
        ''' CurrentPage, and its CurrentPage is the same text as PaginationType.CurrentPage.
        ''' </summary>
        Public Class FieldStatisticType
            Public Const Sum As String = "Sum"
        End Class

        Public Class FieldStatisticScope
            Public Const AllPages As String = "AllPages"
            Public Const CurrentPage As String = "CurrentPage"
        End Class

        ' Common Attribute Names
        Public Class CommonAttributes
            Public Const Name As String = "Name"
            Public Const DisplayName As String = "DisplayName"
            Public Const Type As String = "Type"
            Public Const SubType As String = "SubType"
            Public Const PanelStyle As String = "PanelStyle"
            Public Const Description As String = "Description"

            ' Common Positioning Attributes
            Public Const Layout As String = "Layout"

            ' Common Role Attributes
            Public Const RequiredRoles As String = "RequiredRoles"

            ' Substitutions
            Public Const Substitutions As String = "Substitutions"

            ' Common Hierarchical Attributes
            Public Const InsideControl As String = "InsideControl"
            Public Const ControlClass As String = "ControlClass"
            Public Const InsideItemTemplate As String = "InsideItemTemplate"
            Public Const ParentControlName As String = "ParentControlName"
        End Class

        ' Self Object Attribute Names
        Public Class SelfAttributes
            ' Common Application Info
            Public Const GenerateDirectory As String = "GenerateDirectory"
            Public Const DeviceSize As String = "DeviceSize"

            Public Const GenClassInterfaces As String = "GenClassInterfaces"
            Public Const GenClassConstructorCode As String = "GenClassConstructorCode"
            Public Const GenClassCustomCode As String = "GenClassCustomCode"

            ' Common FileInfo
            Public Const CdfReadOnly As String = "ReadOnly"

            ' Common Page Info
            Public Const LoginRequired As String = "LoginRequired"
            Public Const CheckSum As String = "CheckSum"
            Public Const RootLayout As String = "RootLayout"
            Public Const MasterLayout As String = "MasterLayout"
            Public Const TopMasterLayout As String = "TopMasterLayout"
            Public Const PopupMasterLayout As String = "PopupMasterLayout"
            Public Const NewWindowMasterLayout As String = "NewWindowMasterLayout"
            Public Const MenuType As String = "MenuType"
            Public Const MenuOrientation As String = "MenuOrientation"
            Public Const Title As String = "Title"
            Public Const GenClassCustomCodeInSec1 As String = "GenClassCustomCodeInSec1"
            Public Const MenuFileToHilite As String = "MenuFileToHilite"
            Public Const MenuHiliteItem As String = "MenuHiliteItem"

            ' Common Control Info
            ' Self Attribute Name
            Public Const PopupCssClass As String = "PopupCssClass"
        End Class

        ' Record Attribute Names
        Public Class RecordAttributes
            Public Const Table As String = "Table"
            Public Const RecordSource As String = "RecordSource"
        End Class

        ''' <summary>
        ''' Style holds a lowercase style key, the only lowercase key in this class, while ImageUrl
        ''' and MaxImageWidth keep their capitals.
        ''' </summary>
        Public Class ImageAttributes
            Public Const ImageUrl As String = "ImageUrl"
            Public Const Style As String = "style"
            Public Const MaxImageWidth As String = "MaxImageWidth"

        End Class

        ''' <summary>
        ''' Root of the literal attribute chain. LiteralAttributes, HTMLAttributes,
        ''' HyperLinkAttributes, LabelAttributes and FieldLabelAttributes all inherit from it,
        ''' directly or through each other, so each exposes Text, with the value Text, through its
        ''' own name.
        ''' </summary>
        Public Class TextAttributes
            Public Const Text As String = "Text"
        End Class

        ' Literal Hierarchy
        Public Class LiteralAttributes
            Inherits TextAttributes
        End Class

        Public Class HTMLAttributes
            Inherits LiteralAttributes
        End Class

        ''' <summary>
        ''' Adds NavigateURL and Target to the inherited Text, so HyperLinkAttributes.Text,
        ''' HyperLinkAttributes.NavigateURL and HyperLinkAttributes.Target are all available.
        ''' </summary>
        Public Class HyperLinkAttributes
            Inherits LiteralAttributes
            Public Const NavigateURL As String = "NavigateURL"
            Public Const Target As String = "Target"
        End Class

        Public Class LabelAttributes
            Inherits LiteralAttributes
        End Class

        ''' <summary>
        ''' Field and Table are plain keys. InternalField and InternalTable are the same names
        ''' behind the InternalUse: prefix, written as literals and not built from
        ''' NonPassthroughPrefix. FieldLabelAttributes.Text, inherited through LabelAttributes,
        ''' still gives Text.
        ''' </summary>
        Public Class FieldLabelAttributes
            Inherits LabelAttributes

            Public Const Field As String = "Field"
            Public Const Table As String = "Table"
            Public Const InternalField As String = "InternalUse:Field"
            Public Const InternalTable As String = "InternalUse:Table"

            Public Const FieldDisplayStyle As String = "FieldDisplayStyle"

            ' HTML Attributes
            Public Const Enabled As String = "Enabled"
            Public Const EnableViewState As String = "EnableViewState"
        End Class

        ''' <summary>
        ''' Mixes attribute keys with other kinds of text. SearchCssClass and FilterCssClass hold
        ''' CSS class names, OnKeyPress holds a lowercase HTML event attribute, and
        ''' DropDownListTypeAhead holds script meant for that attribute.
        ''' </summary>
        Public Class FieldValueAttributes
            Public Const SearchCssClass As String = "Search_Input"
            Public Const FilterCssClass As String = "Filter_Input"

            Public Const Field As String = "Field"
            Public Const FieldDisplayStyle As String = "FieldDisplayStyle"
            Public Const FieldValueStyle As String = "FieldValueStyle"
            Public Const Width As String = "Width"
            Public Const Editable As String = "Editable"
            Public Const Table As String = "Table"
            Public Const RecordSource As String = "RecordSource"
            Public Const UrlKey As String = "UrlKey"
            Public Const NullValueText As String = "NullValueText"
            Public Const TextFormat As String = "TextFormat"
            Public Const AutoGenerateItems As String = "AutoGenerateItems"
            Public Const MaxItems As String = "MaxItems"
            Public Const SpecifiedItems As String = "SpecifiedItems"
            Public Const Internal_DataSource As String = "InternalUse:DataSource"
            Public Const Internal_DataSourceArg As String = "InternalUse:DataSourceArg"
            Public Const Internal_ParentFK As String = "InternalUse:ParentFK"

            Public Const EnableViewState As String = "EnableViewState"
            Public Const GenerateValidator As String = "GenerateValidator"
            Public Const AutoFocus As String = "AutoFocus"
            ''' <summary>
            ''' The handler text calls dropDownListTypeAhead with the element itself and false, so a
            ''' page that uses it needs a client-side function of that name taking two arguments.
            ''' </summary>
            Public Const OnKeyPress As String = "onkeypress"
            Public Const DropDownListTypeAhead As String = "dropDownListTypeAhead(this,false)"

            Public Const PopupDisplay As String = "PopupDisplay"
            ''' <summary>
            ''' Boolean-style defaults in this class are strings. PopupDisplay and
            ''' PopupWindowScrollBar default to True, and PopupWindowPersist defaults to False.
            ''' </summary>
            Public Const PopupDisplayDefaultValue As String = "True"
            Public Const ImagePercentSize As String = "ImagePercentSize"
            Public Const FieldMaxLength As String = "FieldMaxLength"
            Public Const PopupThreshold As String = "PopupThreshold"

            ''' <summary>
            ''' PopupThreshold, FieldMaxLength, MaxGenItem and MinListItems all default to the text
            ''' 100. They are separate literals, so changing one leaves the others at 100.
            ''' </summary>
            Public Const PopupThresholdDefaultValue As String = "100"
            Public Const FieldMaxLengthDefaultValue As String = "100"
            Public Const MaxGenItem As String = "MaxGenItem"
            Public Const MaxGenItemDefaultValue As String = "100"
            Public Const MinListItems As String = "MinListItems"
            Public Const MinListItemsDefaultValue As String = "100"

            Public Const ImagePercentSizeValue As String = "20"

            ' Common Field Value Atrtibute
            Public Const DefaultString As String = "Default"

            Public Const EnablePopupForStringFields As String = "EnablePopupForStringFields"
            Public Const EnablePopupForImageFields As String = "EnablePopupForImageFields"

            Public Const GenerateIncrementDecrementButtons As String = "GenerateIncrementDecrementButtons"

            Public Const PopupWindowTitle As String = "PopupWindowTitle"
            Public Const PopupWindowPersist As String = "PopupWindowPersist"
            Public Const PopupWindowPersistDefaultValue As String = "False"

            ''' <summary>
            ''' The popup window defaults are 200 high by 300 wide. Height is declared before width
            ''' here, the reverse of the order used in RichTextEditor.
            ''' </summary>
            Public Const PopupWindowHeight As String = "PopupWindowHeight"
            Public Const PopupWindowHeightDefaultValue As String = "200"

            Public Const PopupWindowWidth As String = "PopupWindowWidth"
            Public Const PopupWindowWidthDefaultValue As String = "300"
            Public Const PopupWindowScrollBar As String = "PopupWindowScrollBar"
            Public Const PopupWindowScrollBarDefaultValue As String = "True"

            Public Const AddRecordDropDown As String = "AddRecordDropDown"
            Public Const ShowRecordEditButton As String = "ShowRecordEditButton"
            Public Const ShowRecordDeleteButton As String = "ShowRecordDeleteButton"
            Public Const AddRecordSaveNNewButton As String = "AddRecordSaveNNewButton"
            Public Const SkipNavigationLink As String = "SkipNavigationLink"
            Public Const PrintButton As String = "PrintButton"
            Public Const SetLanguageButton As String = "SetLanguageButton"
            Public Const ForeignKeyLinks As String = "ForeignKeyLinks"
            Public Const ShowRecordForeignKeyLinks As String = "ShowRecordForeignKeyLinks"
            Public Const AddRecord As String = "AddRecord"
            Public Const EditEditRecord As String = "EditEditRecord"
            Public Const ShowEditRecord As String = "ShowEditRecord"
            Public Const NewRecord As String = "NewRecord"
            Public Const CopyRecord As String = "CopyRecord"
            Public Const ResetFilters As String = "ResetFilters"
            Public Const EditPanelResetFilters As String = "EditPanelResetFilters"
            Public Const EditDeleteRecord As String = "EditDeleteRecord"
            Public Const ShowDeleteRecord As String = "ShowDeleteRecord"
            Public Const SaveRecord As String = "SaveRecord"
            Public Const EditRefreshRecord As String = "EditRefreshRecord"
            Public Const ShowRefreshRecord As String = "ShowRefreshRecord"
            Public Const ExportToPDF As String = "ExportToPDF"
            Public Const ExportToWord As String = "ExportToWord"
            Public Const ExportToExcel As String = "ExportToExcel"
            Public Const ExportToCSV As String = "ExportToCSV"
            Public Const Import As String = "Import"

            Public Const MenuType As String = "MenuType"
            Public Const MenuStyle As String = "MenuStyle"
            Public Const MenuItems As String = "MenuItems"
            Public Const MenuItemsDefaultValue As String = "50"

            ' Table Layout related names
            Public Const ShowTablePanelStyle As String = "ShowTablePanelStyle"
            Public Const EditTablePanelStyle As String = "EditTablePanelStyle"

            Public Const ShowTableSize As String = "ShowTableSize"
            Public Const EditTableSize As String = "EditTableSize"
            ''' <summary>
            ''' The one default declared next to the ShowTableSize and EditTableSize keys: 10, held
            ''' as text.
            ''' </summary>
            Public Const TableSizeDefaultValue As String = "10"

            Public Const AddRecordDetailTablesNum As String = "AddRecordDetailTablesNum"
            Public Const EditRecordDetailTablesNum As String = "EditRecordDetailTablesNum"
            Public Const ShowRecordDetailTablesNum As String = "ShowRecordDetailTablesNum"
            ''' <summary>
            ''' All three detail table defaults are Two, the same text as PropertyGridValues.Two,
            ''' which is index 0 of DetailTableNumValeList.
            ''' </summary>
            Public Const AddRecordDetailTablesNumDefaultValue As String = "Two"
            Public Const EditRecordDetailTablesNumDefaultValue As String = "Two"
            Public Const ShowRecordDetailTablesNumDefaultValue As String = "Two"

            Public Const ShowDropDownFilter As String = "ShowDropDownFilter"
            Public Const EditDropDownFilter As String = "EditDropDownFilter"
            ''' <summary>
            ''' The stored default is AboveTable, with no space. The list text
            ''' PropertyGridValues.AboveTable is Above Table, so matching a stored value against
            ''' DropdownFilterValueList needs a mapping, not direct equality.
            ''' </summary>
            Public Const FilterableDefaultValue As String = "AboveTable"

            ' Record Layout related names
            Public Const AddRecordPanelStyle As String = "AddRecordPanelStyle"
            Public Const EditRecordPanelStyle As String = "EditRecordPanelStyle"
            Public Const ShowRecordPanelStyle As String = "ShowRecordPanelStyle"
            Public Const EditRecordRowEdit As String = "EditRecordRowEdit"
            Public Const ShowRecordRowEdit As String = "ShowRecordRowEdit"
            Public Const EditRecordRowShow As String = "EditRecordRowShow"
            Public Const ShowRecordRowShow As String = "ShowRecordRowShow"
            Public Const EditRecordRowDelete As String = "EditRecordRowDelete"
            Public Const ShowRecordRowDelete As String = "ShowRecordRowDelete"
            Public Const ShowRecordRowCopy As String = "ShowRecordRowCopy"
            Public Const ShowRecordLabelOnSide As String = "ShowRecordLabelOnSide"
            Public Const ShowRecordLabelOnTop As String = "ShowRecordLabelOnTop"

            Public Const ShowSelectRecord As String = "ShowSelectRecord"
            Public Const ShowTableScrolling As String = "ShowTableScrolling"
            Public Const ShowTable As String = "ShowTable"
            Public Const TableInsideTable As String = "TableInsideTable"
            Public Const ShowSearchPage As String = "ShowSearchPage"

            Public Const AddRecordLabelOnSide As String = "AddRecordLabelOnSide"
            Public Const AddRecordLabelOnTop As String = "AddRecordLabelOnTop"

            Public Const EditRecordLabelOnSide As String = "EditRecordLabelOnSide"
            Public Const EditRecordLabelOnTop As String = "EditRecordLabelOnTop"
            Public Const EditTableScrolling As String = "EditTableScrolling"
            Public Const EditTable As String = "EditTable"

            Public Const EditSearchPage As String = "EditSearchPage"
            Public Const EditSelectRecord As String = "EditSelectRecord"
            Public Const BlankPage As String = "BlankPage"

            Public Const PageWithHeaderAndMenu As String = "PageWithHeaderAndMenu"
            Public Const ScrollingContentPage As String = "ScrollingContentPage"
            Public Const WebReport As String = "WebReport"

            Public Const ShowTableRowSelectionCheckbox As String = "EditTableRowSelectionCheckbox"
            Public Const EditTableRowSelectionCheckbox As String = "ShowTableRowSelectionCheckbox"
            Public Const SelectRecordPage As String = "SelectRecordPage"
            Public Const TableWithinTablePage As String = "TableWithinTablePage"
            Public Const ShowTablePanelHeading As String = "ShowTablePanelHeading"
            Public Const ShowTableColumnHeadings As String = "ShowTableColumnHeadings"
            Public Const ShowTablePaginationControl As String = "ShowTablePaginationControl"
            Public Const EditTablePanelHeading As String = "EditTablePanelHeading"
            Public Const EditTableColumnHeadings As String = "EditTableColumnHeadings"
            Public Const EditTablePaginationControl As String = "EditTablePaginationControl"

            Public Const PageFooter As String = "PageFooter"
            Public Const PageHeader As String = "PageHeader"
            Public Const MenuControl As String = "MenuControl"

        End Class

        ''' <summary>
        ''' ThemeDefaultValue is DefaultToTheme, which is the member name of
        ''' PropertyGridValues.DefaultToTheme; that member's own text is Design Theme Default.
        ''' HorizonatalMenu and VerticalMenu exactly equal PropertyGridValues.Horizontal and
        ''' PropertyGridValues.Vertical.
        ''' </summary>
        Public Class Menu
            Public Const ThemeDefaultValue As String = "DefaultToTheme"
            Public Const HorizonatalMenu As String = "Horizontal"
            Public Const VerticalMenu As String = "Vertical"
        End Class

        ' Category Filter Attribute Names
        Public Class CategoryFilterAttributes
            ' HTML Attributes
            Public Const Enabled As String = "Enabled"

            ' Internal Attributes
            Public Const Table As String = "InternalUse:Table"
            ''' <summary>
            ''' Built when this code is compiled as NonPassthroughPrefix followed by Style, giving
            ''' InternalUse:Style. Unlike Table just above, it follows any change to the prefix.
            ''' </summary>
            Public Const Internal_Style As String = NonPassthroughPrefix & "Style"

            ' Dynamic Object Attribtues
            Public Const Fields As String = "Fields"
        End Class

        ' Field Filter Attribute Names
        Public Class FieldFilterAttributes
            ' HTML Attributes
            Public Const Enabled As String = "Enabled"

            ''' <summary>
            ''' Bracketed because Operator is a Visual Basic keyword. Callers write
            ''' FieldFilterAttributes.Operator and get FilterOperator.
            ''' </summary>
            Public Const [Operator] As String = "FilterOperator"
            Public Const Table As String = "InternalUse:Table"
            Public Const Field As String = "Field"

            Public Const FieldDisplayStyle As String = "FieldDisplayStyle"

            Public Const Columns As String = "Columns"
            Public Const Button As String = "Button"

            Public Const FilterType As String = "FilterType"

            ' Dynamic Object Attributes
            Public Const OnKeyUp As String = "OnKeyUp"
        End Class

        ''' <summary>
        ''' Same texts as ComponentType.FieldFilter and ComponentType.DateFilter, written again as
        ''' literals.
        ''' </summary>
        Public Class FieldFilterTypes
            Public Const FieldFilter As String = "FieldFilter"
            Public Const DateFilter As String = "DateFilter"
        End Class

        Public Class DateFieldAttributes
            Public Const DateSelectorType As String = "DateSelectorType"
        End Class

        ' Search Filter Attribute Names
        Public Class SearchFilterAttributes
            ' HTML Attributes
            Public Const Enabled As String = "Enabled"

            ''' <summary>
            ''' The same FilterOperator key as FieldFilterAttributes.Operator, so both filter kinds
            ''' use one attribute name for their operator.
            ''' </summary>
            Public Const [Operator] As String = "FilterOperator"
            Public Const CaseSensitive As String = "CaseSensitive"
            ''' <summary>
            ''' Table is InternalUse:Table here, as in CategoryFilterAttributes and
            ''' FieldFilterAttributes. TableAttributes.Table and RecordAttributes.Table use the
            ''' plain text Table.
            ''' </summary>
            Public Const Table As String = "InternalUse:Table"
            Public Const Fields As String = "Fields"
            Public Const Columns As String = "Columns"
            Public Const Button As String = "Button"
            Public Const AutoTypeAhead As String = "AutoTypeAhead"
            Public Const AutoTypeAheadMinChars As String = "AutoTypeAheadMinChars"
            Public Const AutoTypeAheadDelay As String = "AutoTypeAheadDelay"

            ''' <summary>
            ''' The type-ahead defaults are all text: enabled True, a minimum of 2 characters, a
            ''' delay of 700, and a list size of 10 below.
            ''' </summary>
            Public Const AutoTypeAheadDefaultValue As String = "True"
            Public Const AutoTypeAheadMinCharsDefaultValue As String = "2"
            Public Const AutoTypeAheadDelayDefaultValue As String = "700"

            Public Const AutoTypeAheadListSize As String = "AutoTypeAheadListSize"
            Public Const AutoTypeAheadListSizeDefaultValue As String = "10"

            Public Const AutoTypeAheadSearch As String = "AutoTypeAheadSearch"
            ''' <summary>
            ''' The stored default is the member name WordsStartingWithSearchString, not that
            ''' member's text in PropertyGridValues, which is Words starting with search string.
            ''' AutoTypeAheadDisplayFoundTextDefaultValue below follows the same pattern, so stored
            ''' values and list entries do not compare equal directly.
            ''' </summary>
            Public Const AutoTypeAheadSearchDefaultValue As String = "WordsStartingWithSearchString"
            Public Const AutoTypeAheadDisplayFoundText As String = "AutoTypeAheadDisplayFoundText"
            Public Const AutoTypeAheadDisplayFoundTextDefaultValue As String = "AtBeginningOfMatchedString"
            Public Const AutoTypeAheadWordSeparators As String = "AutoTypeAheadWordSeparators"
            ''' <summary>
            ''' A regular expression character class that matches any single character that is not
            ''' an ASCII letter or digit. For example, in new-york city the hyphen and the space
            ''' both match, splitting the text into new, york and city. Accented letters such as é
            ''' also count as separators.
            ''' </summary>
            Public Const AutoTypeAheadWordSeparatorsDefaultValue As String = "[^a-zA-Z0-9]"

            Public Const ColumnsDefaultValue As String = "50"
        End Class

        ' Table attribute names
        Public Class TableAttributes
            ' Common Table Attributes
            Public Const Table As String = "Table"
            Public Const PageSize As String = "PageSize"
            ''' <summary>
            ''' The default is stored as the text True, not as a Boolean.
            ''' </summary>
            Public Const SmoothPanelUpdate As String = "SmoothPanelUpdate"
            Public Const SmoothPanelUpdateDefaultValue As String = "True"
        End Class

        ' Use attribute names
        Public Class UseAttributes
            ' Use attributes
            Public Const Layout As String = "Layout"
        End Class

        ' Button attribute names
        Public Class ButtonAttributes
            ' Button attributes
            Public Const Layout As String = "Layout"
            Public Const PostBack As String = "PostBack"
        End Class

        ' Header attribute names
        Public Class HeaderAttributes
            ' Header attributes
            Public Const Layout As String = "Layout"
        End Class

        ' Footer attribute names
        Public Class FooterAttributes
            ' Footer attributes
            Public Const Layout As String = "Layout"
        End Class

        ' Pagination attribute names
        Public Class PaginationAttributes
            ' Pagination attributes
            Public Const PaginationType As String = "PaginationType"
            Public Const ControlName As String = "ControlName"
            Public Const Layout As String = "Layout"
            Public Const PaginationDisplayStyle As String = "PaginationDisplayStyle"
        End Class

        ' FieldStatistic attribute names
        Public Class FieldStatisticAttributes
            ' FieldStatistic attributes
            Public Const FieldStatisticType As String = "FieldStatisticType"
            Public Const FieldStatisticScope As String = "FieldStatisticScope"
        End Class

        ''' <summary>
        ''' Choice texts grouped with a Shared array that lists each group in order. One Const can
        ''' appear in several lists: DefaultToTheme opens MenuStyleValueList,
        ''' TablePanelStyleValueList and RecordPanelStyleValueList, and None appears in
        ''' ForeignKeyValueList, DropdownFilterValueList and DetailTableNumValeList.
        ''' </summary>
        Public Class PropertyGridValues
            Public Const None As String = "None"
            Public Const ShowRecordPage As String = "Show Record Page"
            Public Const EditRecordPage As String = "Edit Record Page"
            ''' <summary>
            ''' Index 0 is None, followed by the two page choices. These texts contain spaces, so
            ''' they are not the same as FieldValueAttributes keys such as
            ''' ShowRecordForeignKeyLinks.
            ''' </summary>
            Public Shared ForeignKeyValueList As String() = _
                New String() {None, ShowRecordPage, EditRecordPage}

            Public Const DefaultToTheme As String = "Design Theme Default"
            Public Const Horizontal As String = "Horizontal"
            Public Const Vertical As String = "Vertical"
            Public Shared MenuStyleValueList As String() = _
                New String() {DefaultToTheme, Horizontal, Vertical}

            Public Const ClassicMenu As String = "Classic"
            Public Const MultilevelMenu As String = "Multi-level"
            Public Shared MenuTypeValueList As String() = _
                New String() {ClassicMenu, MultilevelMenu}

            Public Const Regular As String = "Regular"
            Public Const Scrolling As String = "Scrolling"
            Public Const Gallery As String = "Gallery"
            Public Shared TablePanelStyleValueList As String() = _
                New String() {DefaultToTheme, Regular, Scrolling, Gallery}

            Public Const LabelOnSide As String = "Label on Side"
            Public Const LabelOnTop As String = "Label on Top"
            Public Shared RecordPanelStyleValueList As String() = _
                New String() {DefaultToTheme, LabelOnSide, LabelOnTop}

            Public Const AboveTable As String = "Above Table"
            Public Const AboveColumn As String = "Above Column"
            ''' <summary>
            ''' Holds Above Table, Above Column and None in that order. Above Table, at index 0, is
            ''' the text form of the stored default AboveTable.
            ''' </summary>
            Public Shared DropdownFilterValueList As String() = _
                New String() {AboveTable, AboveColumn, None}

            Public Const Two As String = "Two"
            Public Const All As String = "All"
            ''' <summary>
            ''' Holds Two, None and All in that order, so the Two default used in
            ''' FieldValueAttributes is at index 0.
            ''' </summary>
            Public Shared DetailTableNumValeList As String() = _
                New String() {Two, None, All}

            Public Const WordsStartingWithSearchString As String = "Words starting with search string"
            Public Const AnyWhereInString As String = "Any text containing search string"
            Public Shared AutoTypeAheadSearchValueList As String() = _
                New String() {WordsStartingWithSearchString, AnyWhereInString}

            Public Const AtBeginningOfMatchedString As String = "At beginning of matched string"
            Public Const InMiddleOfMatchedString As String = "In middle of matched string"
            Public Const AtEndOfMatchedString As String = "At end of matched string"
            Public Shared AutoTypeAheadDisplayFoundTextValueList As String() = _
                New String() {AtBeginningOfMatchedString, InMiddleOfMatchedString, AtEndOfMatchedString}


        End Class

        ''' <summary>
        ''' Two version labels that carry the version number inside the text. As plain strings, they
        ''' have no numeric ordering.
        ''' </summary>
        Public Class SqlCEVersion

            Public Const SqlCE35 As String = "SqlCe3.5"
            Public Const SqlCE40 As String = "SqlCe4.0"
        End Class

        ''' <summary>
        ''' Display labels, two of which contain spaces (Cell Editor and Data Sources).
        ''' </summary>
        Public Class LayoutRelatedText


            Public Const Formulas As String = "Formulas"
            Public Const CellEditor As String = "Cell Editor"
            Public Const DataSources As String = "Data Sources"
            Public Const Code As String = "Code"

        End Class

        ''' <summary>
        ''' Layout names that are all written like identifiers except MasterPage, whose text Master
        ''' page contains a space. Header and Panel repeat ComponentType texts as separate literals.
        ''' </summary>
        Public Class LayoutTypeConstansForImageToolTip

            Public Const MasterPage As String = "Master page"

            Public Const MasterLayout As String = "MasterLayout"
            Public Const Selector As String = "Selector"
            Public Const BlankPanel As String = "BlankPanel"
            Public Const BlankPanelTitleRegion As String = "BlankPanelTitleRegion"
            Public Const BlankPanelHeader As String = "BlankPanelHeader"
            Public Const BlankPanelFields As String = "BlankPanelFields"

            Public Const BlankPanelWithHeader As String = "BlankPanelWithHeader"
            Public Const BlankPanelNoHeader As String = "BlankPanelNoHeader"

            Public Const Blank As String = "Blank"
            Public Const PageButtonsPanel As String = "PageButtonsPanel"
            Public Const PageButtons As String = "PageButtons"
            Public Const TitleRegion As String = "TitleRegion"
            Public Const Action As String = "Action"
            Public Const ActionPanel As String = "ActionPanel"
            Public Const Panel As String = "Panel"
            Public Const ButtonsPanel As String = "ButtonsPanel"
            Public Const PanelHeader As String = "PanelHeader"
            Public Const BlankFramePanel As String = "BlankFramePanel"

            Public Const RecordPanel As String = "RecordPanel"
            Public Const Header As String = "Header"
            Public Const SelectorHeader As String = "SelectorHeader"
            Public Const ActionSearch As String = "ActionSearch"
            Public Const PaginationPanel As String = "PaginationPanel"
            Public Const Filters As String = "Filters"
            Public Const RecordGrid As String = "RecordGrid"

        End Class
    End Class
End Namespace
