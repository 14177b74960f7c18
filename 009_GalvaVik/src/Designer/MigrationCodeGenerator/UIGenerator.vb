' Holds the fixed strings used when generating ASP.NET markup and code-behind from component
' definition and layout files, and the entry points that turn one component definition into
' generated panel files. GeneratePageOrComponent resolves the definition's Layout attribute to a
' file and loads the layout and the IML component through their caches. It then casts the
' component to ImlBasePanelComponent and lets it write the files, reporting failures as text
' messages in the returned list. NumberOfFilesToGenerateForComponent follows the same lookup chain
' to count the files that would be written, falling back to 0. The nested Constants classes supply
' tag names, attribute names, directives and message templates whose ${Name} tokens mark where
' values go.
#Region "Imports statements"

Imports GalvaVik.Designer.MigrationCodeGenerator.PageTagBuilder

Imports System.CodeDom.Compiler
Imports System.IO
Imports System.Xml
Imports System.Text.RegularExpressions
Imports System.Xml.Serialization

Imports BaseClasses
Imports BaseClasses.Utils
Imports BaseClasses.Web.UI.WebControls

Imports GalvaVik.Designer
Imports GalvaVik.Designer.Cdf
Imports GalvaVik.Designer.ImlParser
Imports GalvaVik.Designer.Cdf.Constants
Imports GalvaVik.Designer.Xsl

#End Region

Namespace Designer.MigrationCodeGenerator

	''' <summary>
	''' Constants definitions
	''' </summary>
	''' <remarks>
	''' </remarks>
	Friend Class Constants

		''' <summary>
		''' Both prefixes include the trailing colon, so a tag name is appended directly: asp: plus
		''' TextBox gives asp:TextBox.
		''' </summary>
		Friend Const BaseClassesTagPrefix As String = "asp:"
		Friend Const AppControlTagPrefix As String = "Selectors:"
		Friend Const RepeaterName As String = "Repeater"
		''' <summary>
		''' A single double-quote character, for building VB source text in which a literal quote
		''' must appear.
		''' </summary>
		Friend Const VBQuote As String = """"

		''' <summary>
		''' Upper-case names of the GEN tags found in layout markup, such as the FIELDLABEL and
		''' FIELDVALUE tags that the tree objects emit in the form &lt;GEN:FIELDLABEL NAME="..."
		''' /&gt;.
		''' </summary>
		Friend Class GenTags
			Friend Const Template As String = "TEMPLATE"
			Friend Const Insert As String = "INSERT"
			Friend Const [Group] As String = "GROUP"
			Friend Const Control As String = "CONTROL"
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
			Friend Const Record As String = "RECORD"
			Friend Const Table As String = "TABLE"
			Friend Const FieldStatistic As String = "FIELDSTATISTIC"
			Friend Const Pagination As String = "PAGINATION"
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
		''' The five repeater template names kept as a group of their own; each value matches the
		''' GenTags entry of the same name exactly.
		''' </summary>
		Friend Class StandAloneTags
			Friend Const ItemTemplate As String = "ITEMTEMPLATE"
			Friend Const AlternatingItemTemplate As String = "ALTERNATINGITEMTEMPLATE"
			Friend Const SeparatorTemplate As String = "SEPARATORTEMPLATE"
			Friend Const HeaderTemplate As String = "HEADERTEMPLATE"
			Friend Const FooterTemplate As String = "FOOTERTEMPLATE"
		End Class

		''' <summary>
		''' Control and validator type names in the case used in markup; RecordControl maps to Row
		''' rather than to its own name, and AspListItem already carries the asp: prefix.
		''' </summary>
		Friend Class Tags
			Friend Const CustomValidator As String = "CustomValidator"
			Friend Const FieldValueValidator As String = "FieldValueValidator"
			Friend Const NumberValidator As String = "NumberValidator"
			Friend Const RecordControlCustomValidator As String = "RecordControlCustomValidator"
			Friend Const RequiredFieldValidator As String = "RequiredFieldValidator"
			Friend Const TextBoxMaxLengthValidator As String = "TextBoxMaxLengthValidator"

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
			Friend Const CheckBox As String = "CheckBox"
			Friend Const TableControl As String = "TableControl"
			Friend Const RecordControl As String = "Row"
			Friend Const AspListItem As String = "asp:ListItem"
			Friend Const Repeater As String = "Repeater"
			Friend Const FileUpload As String = "FileUpload"
			Friend Const TabContainer As String = "TabContainer"
			Friend Const TabPanel As String = "TabPanel"
			Friend Const UpdatePanel As String = "UpdatePanel"
		End Class

		''' <summary>
		''' Standard ASP.NET attribute names; Runat pairs with Values.Runat to give runat="server".
		''' </summary>
		Friend Class AspAttributes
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
		''' Attributes that bind BaseClasses controls to data: the field, table, URL parameter, page
		''' size, data source and the links to a parent record or container.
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

		''' <summary>
		''' Markers placed around each bound tag in generated HTML, with ${GenTagName} and
		''' ${ComponentName} as the slots, so a FIELDVALUE named Price gives &lt;!-- Begin binding
		''' for FIELDVALUE name="Price" --&gt;.
		''' </summary>
		Friend Class HtmlComments
			Friend Const BindingBegin As String = "<!-- Begin binding for ${GenTagName} name=""${ComponentName}"" -->"
			Friend Const BindingEnd As String = "<!-- End binding for ${GenTagName} name=""${ComponentName}"" -->"

		End Class

		''' <summary>
		''' Both messages are wrapped in an HTML comment with line breaks around it, so a binding
		''' error shows up in the generated page source without breaking the surrounding markup.
		''' </summary>
		Friend Class ErrorMessages
			Friend Const NoBindingForThisTag As String = vbCrLf & _
				  "<!-- *************** BEGIN BINDING ERROR ********************** " & vbCrLf & _
				  "     The tag " & vbCrLf & _
				  "     ${ComponentXml}" & vbCrLf & _
				  "     was not bound in ${CdfPath}" & vbCrLf & _
				  "     *************** END BINDING ERROR ************************ -->" & vbCrLf

			''' <summary>
			''' The slots are ${MiisingAttributeList}, ${ComponentName} and ${CdfPath}; any
			''' replacement must match these token spellings exactly.
			''' </summary>
			Friend Const RequiredBindingMissing As String = vbCrLf & _
				  "<!-- *************** BEGIN BINDING ERROR ********************** " & vbCrLf & _
				  "     Required bindings [${MiisingAttributeList} ] not found for component ${ComponentName} in ${CdfPath}" & vbCrLf & _
				  "     *************** END BINDING ERROR ************************ -->" & vbCrLf
		End Class

		''' <summary>
		''' The 1.1 register form names the Assembly and the 2.0 form leaves it out; RegisterAscx
		''' registers a user control by its Src path instead of a namespace.
		''' </summary>
		Friend Class AspDirectives
			Friend Const Framework_11_Register As String = "<%@ Register Tagprefix=""${TagPrefix}"" Namespace=""${NameSpace}"" Assembly=""${Assembly}"" %>" & vbCrLf
			Friend Const Framework_20_Register As String = "<%@ Register Tagprefix=""${TagPrefix}"" Namespace=""${NameSpace}"" %>" & vbCrLf
			Friend Const RegisterAscx As String = "<%@ Register Tagprefix=""${TagPrefix}"" TagName=""${TagName}"" Src=""${Src}"" %>" & vbCrLf

		End Class

		''' <summary>
		''' ImageDirectory is a String.Format pattern, so String.Format(ImageDirectory, "logo.gif")
		''' gives ../Images/logo.gif.
		''' </summary>
		Friend Class Values
			Friend Const Runat As String = "server"
			Friend Const FieldInput As String = "field_input"
			Friend Const FieldValue As String = "field_value"
			Friend Const ImageDirectory As String = "../Images/{0}"
			Friend Const ISTAG_REGISTER_TEMPLATE As String = "<%@ Register Tagprefix=""BaseClasses"" Namespace=""BaseClasses.Web.UI.WebControls"" Assembly=""BaseClasses"" %>"

			''' <summary>
			''' The 1.1 page directive points at the code-behind with Codebehind; the 2.0 form uses
			''' CodeFile and adds EnableEventValidation and a Culture slot.
			''' </summary>
			Friend Const FRAMEWORK_11_PAGE_DIRECTIVE_TEMPLATE As String = _
				"<%@ Page Language=""${CodeLanguage}"" AutoEventWireup=""false"" Codebehind=""${CodeBehindFile}"" Inherits=""${AppNameSpace}.${SafeClassName}"" %>"
			Friend Const FRAMEWORK_20_PAGE_DIRECTIVE_TEMPLATE As String = _
				"<%@ Page Language=""${CodeLanguage}"" EnableEventValidation=""false"" AutoEventWireup=""false"" CodeFile=""${CodeBehindFile}"" Culture=""${CultureName}"" Inherits=""${AppNameSpace}.${SafeClassName}"" %>"

			''' <summary>
			''' Registers AjaxControlToolkit under the asp prefix, the same prefix as
			''' BaseClassesTagPrefix without its colon.
			''' </summary>
			Friend Const FRAMEWORK_20_AJAXCONTROLTOOLKIT_DIRECTIVE_TEMPLATE As String = _
				"<%@ Register Assembly=""AjaxControlToolkit"" Namespace=""AjaxControlToolkit"" TagPrefix=""asp"" %>"

			''' <summary>
			''' Control directives for user controls, split by framework in the same way as the page
			''' directives.
			''' </summary>
			Friend Const FRAMEWORK_11_CONTROL_DIRECTIVE_TEMPLATE As String = _
				"<%@ Control Language=""${CodeLanguage}"" TargetSchema='http://schemas.microsoft.com/intellisense/ie5' AutoEventWireup=""false"" CodeBehind=""${CodeBehindFile}"" Inherits=""${AppNameSpace}.${SafeClassName}"" %>"
			Friend Const FRAMEWORK_20_CONTROL_DIRECTIVE_TEMPLATE As String = _
				"<%@ Control Language=""${CodeLanguage}"" AutoEventWireup=""false"" CodeFile=""${CodeBehindFile}"" Inherits=""${AppNameSpace}.${SafeClassName}"" %>"

			Friend Const HTML_PROLOGUE_TEMPLATE As String = ""
			Friend Const HTML_EPILOGUE_TEMPLATE As String = ""
		End Class
	End Class

	''' <summary>
	''' UIGenerator class used to generate UI code from .cdf files and .iml files
	''' </summary>
	''' <remarks>
	''' </remarks>
	Friend Class UIGenerator

#Region "Generate UI from component definition logic "

		''' <summary>
		''' Generate UI for all the components in the file with this extension. This extension is only supported by panels only
		''' Please also refer to FilerUicodeGenerator.GenerateUI.
		''' There are two cases:
		'''   1.Already regenerating UI: Same logic as FileUicodeGenerator.GenerateUI
		'''
		'''   2. Not regenerating UI:
		'''     Read iml file and try to generate from iml. This logic can be complex, so
		'''     First, we define component definition objects from them, and define the iml components
		'''     Secondly, foreach iml component, we generate a page or component file for SinglePage, TabOfMultipageLayout, PopupPage components
		'''      Similar to FileUicodeGenerator's way to generate a page, it will call ImlBasePanelComponent's CreatePanelFiles to generate page file
		'''      It the page or component file is not created or changed, a message will be logged
		'''      For other components not supported by above list, they can only be generated in all other panels.
		''' </summary>
		''' <param name="cdfPath"></param>
		''' <param name="regenerateFilesOlderThan"></param>
		''' <param name="codeBehindGenerator"></param>
		''' <param name="messageDelegate"></param>
		''' <param name="incrementDelegate"></param>
		''' <returns></returns>
		''' <remarks></remarks>
		Friend Shared Function GeneratePageOrComponent(ByVal cdfPath As String, ByVal regenerateFilesOlderThan As Date, ByVal codeBehindGenerator As XSLTGenerator, ByVal messageDelegate As StatusMessageEventHandler, ByVal incrementDelegate As BuildStatusDialog.IncrementCounterDelegate) As IList
			' On the success path this list is replaced by the one CreatePanelFiles returns; each
			' failure path below adds a single message to it.
			Dim errorMessageList As IList = New ArrayList
			' The definition lookup and the attribute reads run before the Try, so failures there
			' reach the caller as exceptions rather than as messages.
			Dim componentDef As ComponentDefinition = CodeGenerator.ComponentDefinitionCache.GetComponentDefinition(cdfPath, False)
			Dim layoutPath As String = SharedUtils.GetApplicationPath(componentDef.GetSelfAttribute("Layout", Nothing), "")
			' A missing layout ends the run early with one message naming both the layout path and
			' the binding file, before any layout cache lookup.
			If Not File.Exists(layoutPath) Then
				Dim layoutNotExistMessage As String = "Layout at path " + layoutPath + " could not be found. Please check component binding file " + cdfPath + " ."
				errorMessageList.Add(layoutNotExistMessage)
				Return errorMessageList
			End If
			Dim generatePath As String = SharedUtils.GetApplicationPath(componentDef.GetSelfAttribute("GenerateDirectory", Nothing), "")
			Directory.Exists(generatePath)
			Dim layoutDefinition As XmlElement
			Try
				' The CType throws InvalidCastException if the cached component is not an
				' ImlBasePanelComponent, and that exception is reported through the general Catch
				' by its Message.
				layoutDefinition = GalvaVik.Designer.LayoutDefinitionCache.GetLayoutDefinition(layoutPath, False)
				Dim imlComponent As ImlBasePanelComponent
				imlComponent = CType(ImlComponentCache.GetImlComponent(layoutDefinition, componentDef, False), ImlBasePanelComponent)
				errorMessageList = imlComponent.CreatePanelFiles(regenerateFilesOlderThan, codeBehindGenerator, messageDelegate, incrementDelegate)
			Catch ipe As ImlParseException
				Try
					'The exception is thrown if an undefined symbol persists in the iml; we give the user a detailed message for it.
					'There are two times of errors if the error persists, so to log the first one here
					Dim errorMessages As IList = ipe.GetErrorOrWarnMessages()
					Dim errorMessage As String = "Error parsing layout file " + layoutPath + ". Details = "
					Dim detailedErrorMessage As String = ""
					Dim messageIndex As Integer = 0
					For Each message As Object In errorMessages
						If IsNothing(message) Then
							messageIndex += 1
							Continue For
						ElseIf TypeOf message Is ImlParseMessage Then
							Dim imlMessage As ImlParseMessage = CType(message, ImlParseMessage)
							If IsNothing(imlMessage.token) Then
								detailedErrorMessage = detailedErrorMessage + String.Format("Error {0}: {1}.  ", messageIndex, imlMessage.rawErrorMessage)
							Else
								' The format slots are reordered: {2} and {3} take the token's
								' line and column, although they come after the message text in
								' the argument list.
								detailedErrorMessage = detailedErrorMessage + String.Format("Error {0} at line {2} column {3}: {1}.  ", messageIndex, imlMessage.rawErrorMessage, imlMessage.token.beginLine, imlMessage.token.beginColumn)
							End If
						Else
							detailedErrorMessage = detailedErrorMessage + String.Format("Error {0}: {1}.  ", messageIndex, message.ToString())
						End If
						messageIndex += 1
					Next
					errorMessage = errorMessage + detailedErrorMessage + ". Please correct the file."
					errorMessageList.Add(errorMessage)
				Catch ex As Exception
					' If building the detailed text fails, the exception is logged and a shorter
					' message without details is added, so the caller still gets exactly one
					' entry.
					CommonUtils.LogException(ex, "Failed to handle ImlParseException.", "UIGenerator.GeneratePageOrComponent", EventLogEntryType.Error)
					Dim errorMessage As String = "Error parsing layout file " + layoutPath + ". Please correct the file."
					errorMessageList.Add(errorMessage)
				End Try
			Catch ex As Exception
				' Any other failure, the cast included, is reported by its Message alone.
				errorMessageList.Add(ex.Message)
			End Try
			Return errorMessageList
		End Function

		''' <summary>
		''' Returns the count from ImlBasePanelComponent.NumberOfPanelFilesToGenerate for the given
		''' cutoff date.
		''' </summary>
		Friend Shared Function NumberOfFilesToGenerateForComponent(ByVal cdfPath As String, ByVal regenerateFilesOlderThan As Date) As Integer
			Dim componentDef As ComponentDefinition = CodeGenerator.ComponentDefinitionCache.GetComponentDefinition(cdfPath, False)
			Dim layoutPath As String = SharedUtils.GetApplicationPath(componentDef.GetSelfAttribute("Layout", Nothing), "")
			' Any exception while loading the layout, building or casting the component, or
			' counting is swallowed and the result is 0; the definition lookup above the Try can
			' still throw to the caller.
			Try
				Dim layoutDefinition As XmlElement = GalvaVik.Designer.LayoutDefinitionCache.GetLayoutDefinition(layoutPath, False)
				Dim imlComponent As ImlBasePanelComponent = CType(ImlComponentCache.GetImlComponent(layoutDefinition, componentDef, False), ImlBasePanelComponent)
				Return imlComponent.NumberOfPanelFilesToGenerate(regenerateFilesOlderThan)
			Catch ex As Exception
			End Try
			Return 0
		End Function

#End Region

		''' <summary>
		''' Code-behind field for a control: ComponentName Save with ComponentType Button gives
		''' Protected WithEvents V_Save As BaseClasses.Web.UI.WebControls.Button.
		''' </summary>
		Private Const controlVariableDeclTemplate As String = _
			"Protected WithEvents V_${ComponentName} As BaseClasses.Web.UI.WebControls.${ComponentType}" & vbCrLf
		''' <summary>
		''' The matching read-only property P_${ComponentName} returns the V_ field, and the
		''' template ends with a blank line so consecutive properties stay separated.
		''' </summary>
		Private Const controlPropertyDefnTemplate As String = _
			"Public ReadOnly Property P_${ComponentName}() As BaseClasses.Web.UI.WebControls.${ComponentType}" & vbCrLf & _
			"    Get" & vbCrLf & _
			"        Return Me.V_${ComponentName}" & vbCrLf & _
			"    End Get" & vbCrLf & _
			"End Property" & vbCrLf & vbCrLf

	End Class

End Namespace
