' Holds the string constants a code generator uses to write ASP.NET markup: tag and attribute
' names, fixed attribute values, directive templates, and HTML comment and error text. Nested
' classes group the constants by role and hold no state or logic. Many templates carry ${Name}
' placeholders that nothing here fills in; a caller has to substitute them before the text is
' emitted. Other constants are complete strings, built at compile time by joining literals with
' VBQuote.
#Region "Imports statements"

Option Explicit On 
Option Strict On

#End Region

Namespace Designer.CodeGenerator
''' <summary>
''' Every member shown is a Const or a nested class, so all values are reached through the class
''' name, for example Constants.Tags.Label.
''' </summary>
Friend Class Constants

    ''' <summary>
    ''' The colon is included so a tag name can be appended directly, e.g. "asp:" &amp; Tags.Label
    ''' gives "asp:Label".
    ''' </summary>
    Friend Const BaseClassesTagPrefix As String = "asp:"
    ''' <summary>
    ''' Like BaseClassesTagPrefix, this ends with a colon so a tag name can follow without a
    ''' separator.
    ''' </summary>
    Friend Const AppControlTagPrefix As String = "Selectors:"
    Friend Const RepeaterName As String = "Repeater"
    ''' <summary>
    ''' Inside a VB string literal a doubled quote stands for one quote, so this is a one-character
    ''' string holding a double quote; the directive templates below use it to wrap attribute
    ''' values.
    ''' </summary>
    Friend Const VBQuote As String = """"

    ''' <summary>
    ''' All values are upper case and equal to their member names. Several share a word with Tags
    ''' but not its case, e.g. GenTags.Label is "LABEL" while Tags.Label is "Label", so the two sets
    ''' do not match under a case-sensitive comparison.
    ''' </summary>
    Friend Class GenTags
        Friend Const Template As String = "TEMPLATE"
        Friend Const Insert As String = "INSERT"
        Friend Const Group As String = "GROUP"
        Friend Const Control As String = "CONTROL"
        Friend Const Panel As String = "PANEL"
        Friend Const ImageButton As String = "IMAGEBUTTON"
        Friend Const PushButton As String = "PUSHBUTTON"
        Friend Const LinkButton As String = "LINKBUTTON"
        Friend Const Use As String = "USE"
        Friend Const FieldValue As String = "FIELDVALUE"
        Friend Const CategoryFilter As String = "CATEGORYFILTER"
        Friend Const FieldFilter As String = "FIELDFILTER"
        Friend Const FieldLabel As String = "FIELDLABEL"
        Friend Const SearchFilter As String = "SEARCHFILTER"
        Friend Const RangeFilter As String = "RANGEFILTER"
        Friend Const Html As String = "HTML"
        Friend Const HyperLink As String = "HYPERLINK"
        Friend Const Image As String = "IMAGE"
        Friend Const Label As String = "LABEL"
        Friend Const Literal As String = "LITERAL"
        Friend Const Text As String = "TEXT"
        Friend Const TextBox As String = "TEXTBOX"
        Friend Const OrderSort As String = "ORDERSORT"
        Friend Const Record As String = "RECORD"
        Friend Const Table As String = "TABLE"
        Friend Const FieldStatistic As String = "FIELDSTATISTIC"
        Friend Const Pagination As String = "PAGINATION"
        Friend Const DatePagination As String = "DATEPAGINATION"
        Friend Const PagingControl As String = "PAGINGCONTROL"
        Friend Const Selection As String = "SELECTION"
        Friend Const TableStatistic As String = "TABLESTATISTIC"
        Friend Const ItemTemplate As String = "ITEMTEMPLATE"
        Friend Const AlternatingItemTemplate As String = "ALTERNATINGITEMTEMPLATE"
        Friend Const SeparatorTemplate As String = "SEPARATORTEMPLATE"
        Friend Const HeaderTemplate As String = "HEADERTEMPLATE"
        Friend Const FooterTemplate As String = "FOOTERTEMPLATE"
        Friend Const TabContainer As String = "TABCONTAINER"
        Friend Const TabPanel As String = "TABPANEL"
        Friend Const Menu As String = "MENU"
        Friend Const Footer As String = "FOOTER"
        Friend Const Header As String = "HEADER"
        Friend Const Button As String = "BUTTON"
        Friend Const Search As String = "SEARCH"
        Friend Const UpdatePanel As String = "UPDATEPANEL"

    End Class

    ''' <summary>
    ''' Holds the same five template values that GenTags also defines, kept as their own group.
    ''' </summary>
    Friend Class StandAloneTags
        Friend Const ItemTemplate As String = "ITEMTEMPLATE"
        Friend Const AlternatingItemTemplate As String = "ALTERNATINGITEMTEMPLATE"
        Friend Const SeparatorTemplate As String = "SEPARATORTEMPLATE"
        Friend Const HeaderTemplate As String = "HEADERTEMPLATE"
        Friend Const FooterTemplate As String = "FOOTERTEMPLATE"

    End Class

    ''' <summary>
    ''' Mixed-case control tag names, written as they appear after a tag prefix.
    ''' </summary>
    Friend Class Tags
        Friend Const CustomValidator As String = "CustomValidator"
        Friend Const FieldValueValidator As String = "FieldValueValidator"
        Friend Const NumberValidator As String = "NumberValidator"
        Friend Const RecordControlCustomValidator As String = "RecordControlCustomValidator"
        Friend Const RequiredFieldValidator As String = "RequiredFieldValidator"
        Friend Const TextBoxMaxLengthValidator As String = "TextBoxMaxLengthValidator"
        Friend Const SelectorValidator As String = "SelectorValidator"
        Friend Const DropDownList As String = "DropDownList"
        Friend Const HyperLink As String = "HyperLink"
        Friend Const Image As String = "Image"
        Friend Const ImageButton As String = "ImageButton"
        Friend Const Label As String = "Label"
        Friend Const LinkButton As String = "LinkButton"
        Friend Const Literal As String = "Literal"
        Friend Const Button As String = "Button"
        Friend Const ListBox As String = "ListBox"
        Friend Const TextBox As String = "TextBox"
        Friend Const RadioButtonList As String = "RadioButtonList"
        Friend Const QuickSelector As String = "QuickSelector"
        Friend Const CheckBox As String = "CheckBox"
        Friend Const TableControl As String = "TableControl"
        ''' <summary>
        ''' The value "Row" differs from the member name, so code looking for "RecordControl" text
        ''' will not find this tag.
        ''' </summary>
        Friend Const RecordControl As String = "Row"
        Friend Const Cell As String = "Cell"
        ''' <summary>
        ''' Unlike its neighbours, this value already carries the "asp:" prefix; prepending
        ''' BaseClassesTagPrefix would give "asp:asp:ListItem".
        ''' </summary>
        Friend Const AspListItem As String = "asp:ListItem"
        Friend Const Repeater As String = "Repeater"
        Friend Const FileUpload As String = "FileUpload"
        Friend Const TabContainer As String = "TabContainer"
        Friend Const TabPanel As String = "TabPanel"
        Friend Const UpdatePanel As String = "UpdatePanel"
    End Class

    ''' <summary>
    ''' Standard ASP.NET control attribute names, in the case they are written in markup.
    ''' </summary>
    Friend Class AspAttributes
        ''' <summary>
        ''' Paired with Values.Runat, this gives runat="server".
        ''' </summary>
        Friend Const Runat As String = "runat"
        Friend Const ControlToValidate As String = "ControlToValidate"
        Friend Const ErrorMessage As String = "ErrorMessage"
        Friend Const MaxLength As String = "MaxLength"
        Friend Const Columns As String = "Columns"
        Friend Const CssClass As String = "CssClass"
        Friend Const ImageUrl As String = "ImageUrl"
        Friend Const AutoGenerateItems As String = "AutoGenerateItems"
        Friend Const Text As String = "Text"
    End Class

    ''' <summary>
    ''' Attribute names read from or written to the data-bound controls, as opposed to the standard
    ''' ASP.NET ones in AspAttributes.
    ''' </summary>
    Friend Class BaseClassAttributes
        Friend Const Field As String = "Field"
        Friend Const TableName As String = "TableName"
        Friend Const UrlParam As String = "UrlParam"
        Friend Const PageSize As String = "PageSize"
        Friend Const DataSource As String = "DataSource"
        Friend Const ParentIdField As String = "ParentIdField"
        Friend Const ParentControlName As String = "ParentControlName"
        Friend Const ParentIdFieldOfContainer As String = "ParentIdFieldOfContainer"
    End Class

    Friend Class HtmlComments
        ''' <summary>
        ''' ${GenTagName} and ${ComponentName} are left for the caller; the doubled quotes put the
        ''' component name in double quotes in the output. Begin and End differ only in their first
        ''' word, so a matching pair brackets the markup made for one component.
        ''' </summary>
        Friend Const BindingBegin As String = "<!-- Begin binding for ${GenTagName} name=""${ComponentName}"" -->"
        Friend Const BindingEnd As String = "<!-- End binding for ${GenTagName} name=""${ComponentName}"" -->"
    End Class

    ''' <summary>
    ''' Each message is an HTML comment that starts and ends with vbCrLf, so the error sits on its
    ''' own lines inside the generated page instead of breaking the surrounding markup.
    ''' </summary>
    Friend Class ErrorMessages
        ''' <summary>
        ''' ${ComponentXml} takes the unbound tag's markup and ${CdfPath} the file searched, giving
        ''' a message such as "The tag &lt;x/&gt; was not bound in a.cdf".
        ''' </summary>
        Friend Const NoBindingForThisTag As String = vbCrLf & "<!-- *************** BEGIN BINDING ERROR ********************** " & vbCrLf & _
            "     The tag " & vbCrLf & _
            "     ${ComponentXml}" & vbCrLf & _
            "     was not bound in ${CdfPath}" & vbCrLf & _
            "     *************** END BINDING ERROR ************************ -->" & vbCrLf
        ''' <summary>
        ''' The list placeholder's token has to be replaced using exactly the spelling shown here,
        ''' or it stays in the output as literal text.
        ''' </summary>
        Friend Const RequiredBindingMissing As String = vbCrLf & "<!-- *************** BEGIN BINDING ERROR ********************** " & vbCrLf & _
            "     Required bindings [${MiisingAttributeList} ] not found for component ${ComponentName} in ${CdfPath}" & vbCrLf & _
            "     *************** END BINDING ERROR ************************ -->" & vbCrLf
    End Class

    ''' <summary>
    ''' Every directive here ends with vbCrLf, so several can be concatenated and each lands on its
    ''' own line.
    ''' </summary>
    Friend Class AspDirectives
        ''' <summary>
        ''' Names the assembly as well as the namespace.
        ''' </summary>
        Friend Const Framework_11_Register As String = _
            "<%@ Register Tagprefix=""${TagPrefix}"" Namespace=""${NameSpace}"" Assembly=""${Assembly}"" %>" & vbCrLf

        ''' <summary>
        ''' Same as Framework_11_Register but without the Assembly attribute, leaving only
        ''' ${TagPrefix} and ${NameSpace} to fill.
        ''' </summary>
        Friend Const Framework_20_Register As String = _
            "<%@ Register Tagprefix=""${TagPrefix}"" Namespace=""${NameSpace}"" %>" & vbCrLf

        ''' <summary>
        ''' Its text is identical to Framework_11_Register, so this variant again carries the
        ''' Assembly attribute.
        ''' </summary>
        Friend Const Framework_20_WAP_Register As String = _
            "<%@ Register Tagprefix=""${TagPrefix}"" Namespace=""${NameSpace}"" Assembly=""${Assembly}"" %>" & vbCrLf

        ''' <summary>
        ''' Registers a user control by source path rather than by namespace, so it takes ${TagName}
        ''' and ${Src} instead.
        ''' </summary>
        Friend Const RegisterAscx As String = _
            "<%@ Register Tagprefix=""${TagPrefix}"" TagName=""${TagName}"" Src=""${Src}"" %>" & vbCrLf

        ''' <summary>
        ''' Imports a namespace into the page; only ${NameSpace} needs filling.
        ''' </summary>
        Friend Const Framework_35_WAPSP_Import As String = _
            "<%@ Import Namespace=""${NameSpace}"" %>" & vbCrLf
    End Class

    Friend Class Values
        Friend Const Runat As String = "server"
        Friend Const FieldInput As String = "field_input"
        Friend Const FieldValue As String = "field_value"
        ''' <summary>
        ''' Uses {Name} without a dollar sign, a different placeholder style from the ${Name}
        ''' templates, so it will not be caught by a ${...} substitution.
        ''' </summary>
        Friend Const ScriptLangDir As String = "{ScriptDirectionTemplate}"
        ''' <summary>
        ''' {0} is a composite-format slot, so String.Format(ImageDirectory, "x.gif") gives
        ''' "../Images/x.gif".
        ''' </summary>
        Friend Const ImageDirectory As String = "../Images/{0}"

        ''' <summary>
        ''' Has no placeholders. The concatenation is of constants only, which VB allows in a Const,
        ''' and yields &lt;%@ Register Tagprefix="BaseClasses"
        ''' Namespace="BaseClasses.Web.UI.WebControls" Assembly="BaseClasses" %&gt;. Unlike the
        ''' AspDirectives entries, it has no trailing vbCrLf.
        ''' </summary>
        Friend Const ISTAG_REGISTER_TEMPLATE As String = _
            "<%@ Register Tagprefix=" & CodeGenerator.Constants.VBQuote & _
            "BaseClasses" & CodeGenerator.Constants.VBQuote & _
            " Namespace=" & Constants.VBQuote & "BaseClasses.Web.UI.WebControls" & _
            Constants.VBQuote & _
            " Assembly=" & Constants.VBQuote & "BaseClasses" & _
            Constants.VBQuote & " %>"

        '  Asp Directives

        Friend Const FRAMEWORK_11_PAGE_DIRECTIVE_TEMPLATE As String = _
            "<%@ Page Language=" & CodeGenerator.Constants.VBQuote & "${CodeLanguage}" & Constants.VBQuote & _
            " AutoEventWireup=" & CodeGenerator.Constants.VBQuote & "false" & Constants.VBQuote & _
            " Codebehind=" & CodeGenerator.Constants.VBQuote & "${CodeBehindFile}" & Constants.VBQuote & _
            " Inherits=" & CodeGenerator.Constants.VBQuote & "${AppNameSpace}.${SafeClassName}" & Constants.VBQuote & " %>"

        ''' <summary>
        ''' Compared with the 1.1 page template, this adds a literal EnableEventValidation="false"
        ''' plus Culture and MasterPageFile. The code-behind attribute name is itself a placeholder,
        ''' ${CodeBehindName}. Inherits joins ${AppNameSpace} and ${SafeClassName} with a dot.
        ''' </summary>
        Friend Const FRAMEWORK_20_PAGE_DIRECTIVE_TEMPLATE As String = _
            "<%@ Page Language=" & CodeGenerator.Constants.VBQuote & "${CodeLanguage}" & Constants.VBQuote & _
            " EnableEventValidation=""false""" & _
            " AutoEventWireup=" & CodeGenerator.Constants.VBQuote & "false" & Constants.VBQuote & _
            " ${CodeBehindName}=" & CodeGenerator.Constants.VBQuote & "${CodeBehindFile}" & Constants.VBQuote & _
            " Culture=" & CodeGenerator.Constants.VBQuote & "${CultureName}" & Constants.VBQuote & _
            " MasterPageFile=" & CodeGenerator.Constants.VBQuote & "${MasterPageFile}" & Constants.VBQuote & _
            " Inherits=" & CodeGenerator.Constants.VBQuote & "${AppNameSpace}.${SafeClassName}" & Constants.VBQuote & " %>"

        ''' <summary>
        ''' A master page directive that needs only ${CodeLanguage}.
        ''' </summary>
        Friend Const FRAMEWORK_20_MASTERPAGE_DIRECTIVE_TEMPLATE As String = _
            "<%@ Master Language=" & CodeGenerator.Constants.VBQuote & "${CodeLanguage}" & Constants.VBQuote & " %>"

        ''' <summary>
        ''' Sets a fixed relative MasterPageFile, so the generated master is nested inside another
        ''' master page one folder up.
        ''' </summary>
        Friend Const SHAREPOINT_NESTED_MASTERPAGE_DIRECTIVE_TEMPLATE As String = _
            "<%@ Master Language=" & CodeGenerator.Constants.VBQuote & "${CodeLanguage}" & Constants.VBQuote & _
             " MasterPageFile=" & CodeGenerator.Constants.VBQuote & "../Master Pages/SharePointMaster.master" & Constants.VBQuote & " %>"

        ''' <summary>
        ''' Same as the nested template above but pointing at the mobile master file.
        ''' </summary>
        Friend Const SHAREPOINT_NESTED_MASTERPAGE_MOBILE_DIRECTIVE_TEMPLATE As String = _
            "<%@ Master Language=" & CodeGenerator.Constants.VBQuote & "${CodeLanguage}" & Constants.VBQuote & _
             " MasterPageFile=" & CodeGenerator.Constants.VBQuote & "../Master Pages/SharePointMobile.master" & Constants.VBQuote & " %>"


        ''' <summary>
        ''' Fully literal. It registers the toolkit under the tag prefix "asp", the same prefix as
        ''' BaseClassesTagPrefix without its colon, so toolkit controls are written as asp: tags.
        ''' </summary>
        Friend Const FRAMEWORK_20_AJAXCONTROLTOOLKIT_DIRECTIVE_TEMPLATE As String = _
            "<%@ Register Assembly=""AjaxControlToolkit"" Namespace=""AjaxControlToolkit"" TagPrefix=""asp"" %>"

        ''' <summary>
        ''' Differs from the 2.0 control template by adding a TargetSchema attribute, written with
        ''' single quotes rather than VBQuote.
        ''' </summary>
        Friend Const FRAMEWORK_11_CONTROL_DIRECTIVE_TEMPLATE As String = _
            "<%@ Control Language=" & CodeGenerator.Constants.VBQuote & "${CodeLanguage}" & Constants.VBQuote & _
              " TargetSchema='http://schemas.microsoft.com/intellisense/ie5'" & _
              " AutoEventWireup=" & CodeGenerator.Constants.VBQuote & "false" & Constants.VBQuote & _
              " ${CodeBehindName}=" & CodeGenerator.Constants.VBQuote & "${CodeBehindFile}" & Constants.VBQuote & _
            " Inherits=" & CodeGenerator.Constants.VBQuote & "${AppNameSpace}.${SafeClassName}" & Constants.VBQuote & " %>"


        ''' <summary>
        ''' Fills the same placeholders as the 2.0 page template's language, code-behind and
        ''' Inherits parts, with no culture or master page.
        ''' </summary>
        Friend Const FRAMEWORK_20_CONTROL_DIRECTIVE_TEMPLATE As String = _
            "<%@ Control Language=" & CodeGenerator.Constants.VBQuote & "${CodeLanguage}" & Constants.VBQuote & _
              " AutoEventWireup=" & CodeGenerator.Constants.VBQuote & "false" & Constants.VBQuote & _
              " ${CodeBehindName}=" & CodeGenerator.Constants.VBQuote & "${CodeBehindFile}" & Constants.VBQuote & _
            " Inherits=" & CodeGenerator.Constants.VBQuote & "${AppNameSpace}.${SafeClassName}" & Constants.VBQuote & " %>"

        Friend Const HTML_PROLOGUE_TEMPLATE As String = ""
        Friend Const HTML_EPILOGUE_TEMPLATE As String = ""

    End Class
End Class
End Namespace
