' Generates the ASP.NET markup for one bound field value. From the component's attributes and
' properties it picks a control tag (text box, label, list, button, image, upload, selector or a
' rich text editor), writes it through uiWriter, and adds register directives through uiPageWriter
' where a control needs them. RenderPrimaryTag is the entry point: it copies Field, Table and
' FieldDisplayStyle into fields the other methods read, opens optional span, div or table
' wrappers, calls the matching Render method, then adds the date selector, increment/decrement
' buttons and validators. GetColumnObject resolves the column from the Table and Field attributes
' on every call, and the date, currency and number checks build on it. The rich text editor
' renderers clear _GenerateValidator, so validators are decided only after the control is written,
' and several renderers write normalized values back into cdfAttributes for later reads.
Option Strict Off
Option Explicit On

Imports System.Security.Cryptography
Imports System.IO
Imports System.Linq
Imports CustomDataGridView
Imports GalvaVik.Designer.Cdf
Imports BaseClasses.Data
Imports BaseClasses.Utils
Imports GalvaVik.Designer
Imports GalvaVik.Designer.SchemaManagement
Imports System.Web.UI
Imports System.ComponentModel
Imports GalvaVik.IsxParser.IsxFile


Namespace Designer.CodeGenerator

	''' <summary>
	''' Writes through uiWriter, uiPageWriter, cdfAttributes and InstanceDefinition, which are not
	''' declared in this class. The fields below hold per-render state that RenderPrimaryTag sets
	''' and the Render methods read.
	''' </summary>
	Friend Class ImlFieldValueComponent
		Inherits ImlBaseComponent

		Friend Sub New()
		End Sub


		''' <summary>
		''' Set by RenderPrimaryTag from NeedSpecialTextBox. When True, the text box sits in its own
		''' table with cells for the control, the increment/decrement buttons and the date selector,
		''' and EndSpecialTextBox closes that table.
		''' </summary>
		Private _isSpecialTextBox As Boolean = False
		''' <summary>
		''' Starts True and is cleared by each rich text editor renderer. IsRendersValidatorControls
		''' returns it, so once an editor has been written no required or max-length validator
		''' follows it.
		''' </summary>
		Private _GenerateValidator As Boolean = True
		''' <summary>
		''' Holds the result of IsRendersWithDateSelectorLink, stored at the start of
		''' RenderPrimaryTag.
		''' </summary>
		Private _isDateSeletorLinkRequired As Boolean = False
		''' <summary>
		''' Used as the FieldName token in validator error messages. It stays empty when the column
		''' lookup fails and no Name attribute exists.
		''' </summary>
		Private fieldDisplayName As String = ""
		''' <summary>
		''' field, table and fieldType copy the Field, Table and FieldDisplayStyle attributes in
		''' RenderPrimaryTag. An absent FieldDisplayStyle leaves fieldType empty, and the empty case
		''' renders a plain text box.
		''' </summary>
		Private field As String = ""
		Private fieldType As String = ""
		Private table As String = ""

		' lazy initialization
		Private _schemaMgr As SchemaManagement.SchemaManager
		''' <summary>
		''' Fetched from SchemaManagement.Common.SchemaMgr on first use and kept for later calls on
		''' this instance.
		''' </summary>
		Private ReadOnly Property schemaMgr() As SchemaManagement.SchemaManager
			Get
				If _schemaMgr Is Nothing Then
					_schemaMgr = SchemaManagement.Common.SchemaMgr
				End If
				Return _schemaMgr
			End Get
		End Property

		Private ReadOnly Property IsDateSelectorLinkRequired() As Boolean
			Get
				Return _isDateSeletorLinkRequired
			End Get
		End Property

		''' <summary>
		''' Entry point for the field value markup; nothing is written unless a Field attribute is
		''' present. The output order is fixed: optional wrapper open tag, optional table cell, the
		''' control, the special text box cells and date selector, the validators, then the closing
		''' tags in reverse. Each open write must keep its matching close write.
		''' </summary>
		Protected Overrides Sub RenderPrimaryTag()
			Dim masterPageDeviceSize As Cdf.Constants.DeviceSizeEnum
			Dim closureTag As String
			Dim tagId As String = ""
			Dim validationControlSeparator As String

			' Computed before anything is written, so the flag reflects the attributes as they
			' stand on entry.
			Me._isDateSeletorLinkRequired = Me.IsRendersWithDateSelectorLink()

			' Any failure resolving the column or its label is swallowed. The display name then
			' falls back to ComponentName, but only when a Name attribute exists.
			Try
				Dim column As BaseClasses.Data.BaseColumn
				column = Me.GetColumnObject()
				Me.fieldDisplayName = ImlLiteral.ParseFieldLabelText2(column.Name, Me, column.TableDefinition.Name, True)
			Catch ex As Exception
				If cdfAttributes.IsAttributePresent("Name") Then
					Me.fieldDisplayName = ComponentName ' Best try
				End If
			End Try

			Dim requiredRoles As String
			Dim htmlEncodeValue As Boolean
			Dim masterPagePath As String

			If cdfAttributes.IsAttributePresent("Field") Then
				Me.field = cdfAttributes.GetAttribute("Field", Nothing)
				If cdfAttributes.IsAttributePresent("Table") Then
					Me.table = cdfAttributes.GetAttribute("Table", Nothing)
				End If
				If cdfAttributes.IsAttributePresent("FieldDisplayStyle") Then
					Me.fieldType = cdfAttributes.GetAttribute("FieldDisplayStyle", Nothing)
				End If

				' Must follow the fieldType assignment, because NeedSpecialTextBox compares
				' against it.
				Me.IsSpecialTextBox = Me.NeedSpecialTextBox()

				'Get Required Role Property
				requiredRoles = ""
				Dim propRoles As Cdf.PassthroughValue
				If cdfAttributes.IsPropertyExists("RequiredRoles", True) Then
					propRoles = cdfAttributes.GetProperty("RequiredRoles", True)
					' Strips the wrapper tags from the stored role list, so <PRoles>Admin</PRoles>
					' becomes Admin. The result is later spliced into the increment/decrement
					' button call.
					requiredRoles = propRoles.Value.Replace("<PRoles>", "").Replace("</PRoles>", "")
					requiredRoles = requiredRoles.Replace("<WUG>", "").Replace("</WUG>", "")
					requiredRoles = requiredRoles.Replace("<SP>", "").Replace("</SP>", "")
					requiredRoles = requiredRoles.Replace("<AM>", "").Replace("</AM>", "")
				End If

				closureTag = Nothing
				Dim isClosureDivRenderd As Boolean = False
				' Defaults to Large. Only a MasterLayout self attribute changes it, by looking up
				' the layout file with the ../Master Pages/ prefix removed.
				masterPageDeviceSize = Cdf.Constants.DeviceSizeEnum.Large
				masterPagePath = ""
				If InstanceDefinition.IsSelfAttributeExisting("MasterLayout") Then
					masterPagePath = InstanceDefinition.GetSelfAttribute("MasterLayout")
					masterPagePath.Replace("/", "\")
					Dim masterPageLayoutFile = masterPagePath.Replace("../Master Pages/", "")
					masterPageDeviceSize = DesignerUI.PageBuilder.PageUtils.GetMasterPageDeviceSize(masterPageLayoutFile, False)
				End If

				' Wrapping markup is written unless HTMLEncodeValue is the text false in any
				' letter case.
				htmlEncodeValue = True
				Dim htmlEncodeGeneration As Cdf.PassthroughValue
				If cdfAttributes.IsPropertyExists("HTMLEncodeValue", True) Then
					htmlEncodeGeneration = cdfAttributes.GetProperty("HTMLEncodeValue", True)
					If htmlEncodeGeneration.Value.ToLowerInvariant() = "false" Then
						htmlEncodeValue = False
					End If
				End If
				' Both conditions must hold. Otherwise closureTag stays Nothing and no closing tag
				' is written at the end.
				If htmlEncodeValue AndAlso (Not masterPageDeviceSize = 0) Then
					'Divs are not needed for mobile layouts
					'Reason: mobile layouts have only one instance of the field and hecne no
					'wrapping is neded for any css stylings to be applied
					Select Case fieldType
						' The table is opened only when a required validator will be written, so
						' the selector and the validator get separate cells. isClosureDivRenderd
						' records that those cells must be opened and closed further down.
						Case "QuickSelector"
							If Me.IsRendersRequiredValidatorControls() Then
								uiWriter.WriteLine("<table border=""0"" cellpadding=""0"" cellspacing=""0""><tr>")
								closureTag = "</tr></table>"
								isClosureDivRenderd = True
							End If
						' The nowrap span keeps the list and whatever follows it on one line.
						' closureTag holds the matching close tag, which is written last.
						Case "DropDownList", "ListBox"
							uiWriter.WriteLine("<span style=""white-space:nowrap;"">")
							closureTag = "</span>"
						Case "TextBox"
							' For a MultiLine text box, Exit Select leaves closureTag Nothing, so
							' no span is opened or closed.
							If (cdfAttributes.IsPropertyExists("TextMode", False)) Then
								Dim property4Value As String = cdfAttributes.GetPropertyString("TextMode", True)
								If (property4Value = "MultiLine") Then
									'Html Edtior (WEB/MOB) will have the tables with multi line
									'Dont need the div tags
									Exit Select
								End If

							End If
							uiWriter.WriteLine("<span style=""white-space:nowrap;"">")
							closureTag = "</span>"
						Case "Literal", "Label", "LinkButton"
							' Read-only displays are wrapped according to the schema column type.
							' Currency, Number, Latitude, Longitude and Percentage always get a
							' nowrap span; Date and Web Url get a wrapper only when IsModernFamily
							' is true; other types get none.
							Select Case Me.schemaMgr.GetColumnType(Me.table, Me.field)
								Case "Currency", "Number", "Latitude", "Longitude", "Percentage"
									uiWriter.WriteLine("<span style=""white-space:nowrap;"">")
									closureTag = "</span>"
								Case "Date"
									If SharedUtils.IsModernFamily() Then
										uiWriter.WriteLine("<span style=""white-space:nowrap;"">")
										closureTag = "</span>"
									End If
								Case "Web Url"
									If SharedUtils.IsModernFamily() Then
										uiWriter.WriteLine("<div style=""word-break: break-all;"">")
										closureTag = "</div>"
									End If
							End Select
					End Select
				End If

				' Opens the cell for the control inside the QuickSelector table.
				If isClosureDivRenderd Then
					uiWriter.WriteLine("<td>")
				End If

				' Dispatches on the display style. Comparisons are case-sensitive, and an unlisted
				' value throws ArgumentException, which stops generation for this field.
				Select Case fieldType
					Case "TextBox"
						If Me.IsSpecialTextBox Then
							' Special TextBox like (numeric, currency, date)
							' <tr><td>XXXXtextXXX</td><td>FindControlRecursively("...")</td><td>Validator</td></tr>
							Me.BeginSpecialTextBox(uiWriter)

							' Passed to RenderTextBox as the attribute name. RenderTextBox writes
							' it only when raiseOnKeyDown ends up non-empty.
							Dim attributeToAdd As String = "onkeyup"
							Dim raiseOnKeyDown As String = ""
							Dim incDecButtons As String = ""

							' When buttons are disabled, both the key script and the button markup
							' stay empty, so the text box gets no onkeyup handler.
							If Not ApplicationFunctions.ShouldGenerateIncrementDecrementButtons(cdfAttributes, True) Then
								raiseOnKeyDown = ""
								incDecButtons = ""
							Else
								' Credit card dates are checked first.
								' IsValidDateFormatForIncDecButtons accepts MM/YYYY for such a
								' column, a format a plain date field would fail.
								If Me.IsFieldCreditCardDateType() Then
									incDecButtons = Me.GetIncDecButtonsForDateTextBox(False)
									' An empty result means the date format was rejected, so no
									' DateFormat key script is attached either.
									If incDecButtons <> "" Then
										Dim column As BaseClasses.Data.BaseColumn = Me.GetColumnObject()
										raiseOnKeyDown = "DateFormat(this, this.value, event.keyCode, '" + ApplicationFunctions.GetDatePattern(column, Me.GetDateFormat(column)) + "')"
									End If
								ElseIf Me.IsFieldDateType() Then
									incDecButtons = Me.GetIncDecButtonsForDateTextBox(True)
									If incDecButtons <> "" Then
										Dim column As BaseClasses.Data.BaseColumn = Me.GetColumnObject()
										raiseOnKeyDown = "DateFormat(this, this.value, event.keyCode, '" + ApplicationFunctions.GetDatePattern(column, Me.GetDateFormat(column)) + "')"
									End If
								ElseIf Me.IsFieldCurrencyType() Then
									' The script gets the currency symbol, the decimal separator
									' and whether the symbol trails, each as a quoted string
									' argument taken from the attributes and the column.
									raiseOnKeyDown = "adjustCurrency(this, event.keyCode,'" & ApplicationFunctions.GetCurrencySymbol(cdfAttributes, Me.GetColumnObject()) & "', '" & ApplicationFunctions.GetCurrencyDecimalSeparator(cdfAttributes, Me.GetColumnObject()) & "', '" & ApplicationFunctions.IsCurrencySymbolAtEnd(cdfAttributes, Me.GetColumnObject()).ToString() & "');"
									incDecButtons = Me.GetIncDecButtonsForCurrencyTextBox()
								Else
									' The remaining special text box case, a number column, gets
									' integer key handling and numeric buttons.
									raiseOnKeyDown = "adjustInteger(this, event.keyCode)"
									incDecButtons = Me.GetIncDecButtonsForNumericTextBox()
								End If

								' Adds the roles as a new last argument of the generated call. For
								' roles Admin, ,"","","") %> becomes ,"","","", "Admin") %>.
								If requiredRoles <> "" Then
									requiredRoles = """" + requiredRoles + """"
									incDecButtons = incDecButtons.Replace(") %>", ", " + requiredRoles + ") %>")
								End If

							End If

							' The first cell of the special text box row holds the text box
							' itself.
							uiWriter.WriteLine("<td style=""padding-right: 5px; vertical-align:top"">")
							Me.RenderTextBox(attributeToAdd, raiseOnKeyDown)
							' The button cell is opened here and closed by the </td> written after
							' the Select, so the text box and button cells stay balanced.
							If ApplicationFunctions.ShouldGenerateIncrementDecrementButtons(cdfAttributes, True) Then
								uiWriter.WriteLine("</td>")
								uiWriter.WriteLine("<td style=""padding-right: 5px; white-space:nowrap;"">")
								uiWriter.WriteLine(incDecButtons)
							End If

						Else
							' A TextBox on a column that is not date, currency or number renders
							' plainly, although RenderTextBox may still choose a rich text editor.
							Me.RenderTextBox()
						End If

					Case "Label"
						Me.RenderLabel()
					Case "ListBox"
						Me.RenderListBox()
					Case "Literal"
						Me.RenderLiteral()
					Case "DropDownList"
						Me.RenderDropDown()
					Case "RadioButtonList"
						Me.RenderRadioButtonList()
					Case "QuickSelector"
						Me.RenderSelector()
					Case "FileUpload"
						Me.RenderFileUpload()
					Case "LinkButton"
						Me.RenderLinkButton()
					Case "ImageButton"
						Me.RenderImageButton()
					Case "PushButton"
						Me.RenderPushButton()
					Case "Image"
						Me.RenderImage()
					Case "CheckBox"
						Me.RenderCheckBox()
					Case "FileDownload"
						'backward compatibility.  Both FileDownload and LinkButton will map to the same
						'ui.  so 5.0x tmls will work
						Me.RenderLinkButton()
					' An empty FieldDisplayStyle, including an absent attribute, falls back to a
					' text box.
					Case ""
						Me.RenderTextBox()

					Case Else
						Throw New ArgumentException("ImlFieldValueComponent.RenderControlTag does not yet support " + Me.fieldType)
				End Select

				' Closes the control cell opened inside the QuickSelector table.
				If isClosureDivRenderd Then
					uiWriter.WriteLine("</td>")
				End If

				' Closes the text box or button cell, then opens the cell that holds the date
				' selector and the validators. EndSpecialTextBox closes that cell later.
				If Me.IsSpecialTextBox Then
					uiWriter.WriteLine("</td>")
					Dim selectorControl = "none"
					If (cdfAttributes.IsPropertyExists("DateSelectorType", True)) Then
						selectorControl = cdfAttributes.GetPropertyString("DateSelectorType", True).ToLowerInvariant()
					End If
					' Padding is added when a calendar button is expected beside the field. For
					' default, the application option decides, read from the mobile page options
					' when the device size is 0.
					Select Case (selectorControl)
						Case "none"
							uiWriter.WriteLine("<td>")
						Case "calendarwithbutton"
							uiWriter.WriteLine("<td style=""padding-right: 5px"">")
						Case "default"
							Dim controlInPageOption As String = AppInfoSettings.Current.GetOptionValue("CalendarControl", "GeneralAppOptions/WebPageOptions/PageControls")
							Dim pageLayoutFilePath = InstanceDefinition.GetMasterLayout()
							If masterPageDeviceSize = 0 Then
								controlInPageOption = AppInfoSettings.Current.GetOptionValue("CalendarControl", "GeneralAppOptions/MobilePageOptions/PageControls")
							End If
							If controlInPageOption = "None" Then
								uiWriter.WriteLine("<td>")
							ElseIf controlInPageOption = "Calendar with button" Then
								uiWriter.WriteLine("<td style=""padding-right: 5px"">")
							Else
								uiWriter.WriteLine("<td>")
							End If
						Case Else
							uiWriter.WriteLine("<td style=""padding-right: 5px"">")
					End Select
					' Currency and number special text boxes get the cell but no selector.
					If (Me.IsFieldDateType()) Then
						Me.RenderAjaxDateSelectorLink(masterPageDeviceSize)
					End If
				ElseIf Me.IsFieldDateType() Then
					Me.RenderAjaxDateSelectorLink(masterPageDeviceSize)
				End If

				' Checked after the control is written, because the rich text editor renderers
				' clear _GenerateValidator.
				If Me.IsRendersValidatorControls() Then
					If isClosureDivRenderd Then
						uiWriter.WriteLine("<td>")
					End If

					Me.RenderStandardRequiredFieldValidator()
					Me.RenderStandardTextBoxMaxLengthValidator()

					If isClosureDivRenderd Then
						uiWriter.WriteLine("</td>")
					End If
				End If

				' EndSpecialTextBox closes the selector cell opened above, together with the row
				' and table from BeginSpecialTextBox.
				If Me.IsSpecialTextBox Then
					Me.EndSpecialTextBox(uiWriter)
				End If
				' Written last so the wrapper encloses the control, the selector and the
				' validators.
				If Not IsNothing(closureTag) Then
					uiWriter.WriteLine(closureTag)
				End If

			End If

		End Sub


		''' <summary>
		''' Builds a data-binding expression that the generated page evaluates to produce the
		''' buttons. The first argument is true only for framework 2.0 or 3.5. The control is found
		''' with Container.FindControl when InsideItemTemplate equals True in any case, otherwise
		''' with FindControlRecursively. For controlId Qty outside a template on 3.5 the result is
		''' &lt;%# SystemUtils.GenerateIncrementDecrementButtons(true,
		''' FindControlRecursively("Qty"),"NumberTextBox","","","") %&gt;.
		''' </summary>
		Private Function GetIncDecButtonsForNumericTextBox() As String
			Dim textMode As String = "FindControlRecursively"
			If cdfAttributes.IsAttributePresent("InsideItemTemplate") Then
				If cdfAttributes.GetAttribute("InsideItemTemplate", Nothing).Equals(Boolean.TrueString, StringComparison.InvariantCultureIgnoreCase) Then
					textMode = "Container.FindControl"
				End If
			End If
			If (ApplicationFunctions.IsFrameWork20() OrElse ApplicationFunctions.IsFrameWork35()) Then
				Return "<%# SystemUtils.GenerateIncrementDecrementButtons(true, " + textMode + "(" + Chr(34) & Me.controlId & Chr(34) & "),""NumberTextBox"","""","""","""") %>"
			End If
			Return "<%# SystemUtils.GenerateIncrementDecrementButtons(false, " + textMode + "(" + Chr(34) & Me.controlId & Chr(34) & "),""NumberTextBox"","""","""","""") %>"
		End Function

		''' <summary>
		''' Same expression shape as the numeric version, but with CurrencyTextBox. The currency
		''' symbol, decimal separator and symbol-at-end flag fill the last three arguments instead
		''' of empty strings.
		''' </summary>
		Private Function GetIncDecButtonsForCurrencyTextBox() As String
			Dim currencySymbol As String = ApplicationFunctions.GetCurrencySymbol(cdfAttributes, Me.GetColumnObject())
			Dim decimalSeparator As String = ApplicationFunctions.GetCurrencyDecimalSeparator(cdfAttributes, Me.GetColumnObject())
			Dim isCurrencySymbolAtEnd As String = ApplicationFunctions.IsCurrencySymbolAtEnd(cdfAttributes, Me.GetColumnObject()).ToString()
			Dim textMode As String = "FindControlRecursively"
			If cdfAttributes.IsAttributePresent("InsideItemTemplate") Then
				If cdfAttributes.GetAttribute("InsideItemTemplate", Nothing).Equals(Boolean.TrueString, StringComparison.InvariantCultureIgnoreCase) Then
					textMode = "Container.FindControl"
				End If
			End If
			If (ApplicationFunctions.IsFrameWork20() OrElse ApplicationFunctions.IsFrameWork35()) Then
				Return "<%# SystemUtils.GenerateIncrementDecrementButtons(true, " + textMode + "(" + Chr(34) & Me.controlId & Chr(34) & "),""CurrencyTextBox"",""" + currencySymbol + """,""" + decimalSeparator + """,""" + isCurrencySymbolAtEnd + """) %>"
			End If
			Return "<%# SystemUtils.GenerateIncrementDecrementButtons(false, " + textMode + "(" + Chr(34) & Me.controlId & Chr(34) & "),""CurrencyTextBox"",""" + currencySymbol + """,""" + decimalSeparator + """,""" + isCurrencySymbolAtEnd + """) %>"
		End Function

		''' <summary>
		''' An explicit DataFormat property wins; otherwise the column's display format is used. In
		''' that second case col must not be Nothing.
		''' </summary>
		Private Function GetDateFormat(ByVal col As BaseClasses.Data.BaseColumn) As String
			Dim dateFormat As String = ""
			If cdfAttributes.IsPropertyExists("DataFormat", False) Then
				dateFormat = cdfAttributes.GetPropertyString("DataFormat", False)
			Else
				dateFormat = col.ToDisplayStringFormat
			End If

			Return dateFormat
		End Function

		''' <summary>
		''' Only the short date pattern d qualifies, plus MM/YYYY in any letter case for credit card
		''' date columns. For example, mm/yyyy on such a column is valid, and dd/MM/yyyy never is.
		''' </summary>
		Private Function IsValidDateFormatForIncDecButtons(ByVal dateFormat As String) As Boolean
			Dim validDateFormat As Boolean = False
			If dateFormat.Equals("d") Then
				validDateFormat = True
			ElseIf Me.IsFieldCreditCardDateType Then
				If StringUtils.InvariantUCase(dateFormat).Equals(StringUtils.InvariantUCase("MM/YYYY")) Then
					validDateFormat = True
				End If
			End If
			Return validDateFormat
		End Function

		''' <summary>
		''' Rejects the listed standard patterns by exact, case-sensitive match and accepts anything
		''' else, including custom patterns. RenderAjaxDateSelectorLink falls back to d when a
		''' format is rejected.
		''' </summary>
		Private Function IsValidDateFormatForAjaxCalendar(ByVal dateFormat As String) As Boolean
			Dim res As Boolean = True
			Dim invalidDateFormats() As String = {"g", "G", "u", "U", "o", "O", "r", "R", "f"}
			For Each str As String In invalidDateFormats
				If str.Equals(dateFormat) Then
					res = False
					Exit For
				End If
			Next
			Return res
		End Function

		''' <summary>
		''' Returns an empty string when the date format fails IsValidDateFormatForIncDecButtons,
		''' and callers treat that as no buttons. Otherwise the DateTextBox expression carries the
		''' pattern from GetDatePattern as its fourth argument.
		''' </summary>
		Private Function GetIncDecButtonsForDateTextBox(Optional ByVal isDateField As Boolean = True) As String
			Dim incDecButtonsScriptForCCDateTextBox As Boolean = False
			Dim dateFormatString As String = ""
			Dim textMode As String = ""
			Dim column As BaseClasses.Data.BaseColumn = Me.GetColumnObject()
			textMode = Me.GetDateFormat(column)
			If (Me.IsValidDateFormatForIncDecButtons(textMode)) Then
				dateFormatString = ApplicationFunctions.GetDatePattern(column, textMode)
			Else
				Return ""
			End If

			Dim controlPath As String = "FindControlRecursively"
			If cdfAttributes.IsAttributePresent("InsideItemTemplate") Then
				If cdfAttributes.GetAttribute("InsideItemTemplate", Nothing).Equals(Boolean.TrueString, StringComparison.InvariantCultureIgnoreCase) Then
					controlPath = "Container.FindControl"
				End If
			End If
			If ApplicationFunctions.IsFrameWork20() OrElse ApplicationFunctions.IsFrameWork35() Then
				Return "<%# SystemUtils.GenerateIncrementDecrementButtons(true, " + controlPath + "(" + Chr(34) & Me.controlId & Chr(34) & "),""DateTextBox"",""" + dateFormatString + """,""""," & Chr(34) & Chr(34) & ") %>"
			Else
				Return "<%# SystemUtils.GenerateIncrementDecrementButtons(false, " + controlPath + "(" + Chr(34) & Me.controlId & Chr(34) & "),""DateTextBox"",""" + dateFormatString + """,""""," & Chr(34) & Chr(34) & ") %>"
			End If
		End Function

		Private Property IsSpecialTextBox() As Boolean
			Get
				Return _isSpecialTextBox
			End Get
			Set(ByVal Value As Boolean)
				_isSpecialTextBox = Value
			End Set
		End Property

		''' <summary>
		''' True only for a TextBox display style, compared case-insensitively, on a date, currency
		''' or number column. Every other combination gets the plain layout.
		''' </summary>
		Private Function NeedSpecialTextBox() As Boolean
			If Me.IsFieldDateType() OrElse Me.IsFieldCurrencyType() OrElse Me.IsFieldNumberType() Then
				If StringUtils.InvariantUCase(Me.fieldType).Equals(StringUtils.InvariantUCase("TextBox")) Then
					Return True
				End If
				Return False
			End If
			Return False
		End Function

		''' <summary>
		''' Opens the table and row and leaves the cells to the caller. It always returns Nothing.
		''' </summary>
		Private Function BeginSpecialTextBox(ByRef uiWriter As BaseClasses.Web.AspxTextWriter) As Object
			uiWriter.WriteLine("<table border=""0"" cellpadding=""0"" cellspacing=""0"">")
			uiWriter.WriteLine("<tr>")
			Return Nothing
		End Function

		''' <summary>
		''' Closes the last open cell, then the row and table opened by BeginSpecialTextBox.
		''' </summary>
		Private Function EndSpecialTextBox(ByRef uiWriter As BaseClasses.Web.AspxTextWriter) As Object
			uiWriter.WriteLine("</td>")
			uiWriter.WriteLine("</tr>")
			uiWriter.WriteLine("</table>")
			Return Nothing
		End Function

		''' <summary>
		''' Chooses and writes a rich text editor. withRichTextEditor is true when the column's
		''' length set exceeds the RTEThreshold default for the device size, for example 4000
		''' against 500. It is forced false for types IsValidDataTypeForRTE rejects and for primary
		''' key columns.
		''' </summary>
		Private Sub RenderEditor(Optional ByVal deviceSize As Cdf.Constants.DeviceSizeEnum = Cdf.Constants.DeviceSizeEnum.Large)
			Dim webConfig As New WebConfigSettings(False)

			'RTEs are not deleted for those unsupported data types. If a column type has been
			'changed from "Very Large Text" (supported) to "Number" (unsupported) then the RTEs
			'will not be deleted. We need to handle this situition
			Dim withRichTextEditor As Boolean
			Dim columnLengthSet As Integer
			Try
				Dim columnLength As Long
				columnLengthSet = 0
				columnLength = 0
				Try
					' Val then Fix turns the length text into a whole number, so 4000.00 becomes
					' 4000 and non-numeric text becomes 0. A value too large for Integer is
					' treated as Integer.MaxValue.
					columnLengthSet = Fix(Val(schemaMgr.GetColumnLengthSet(cdfAttributes.GetAttribute("Table", Nothing), cdfAttributes.GetAttribute("Field", Nothing))))
				Catch ex As OverflowException
					columnLengthSet = Integer.MaxValue
				End Try
				Try
					columnLength = CInt(Fix(Val(ComponentDefinitionRoutines.getDefaultRTEValue("RTEThreshold", deviceSize))))
				Catch ex As OverflowException
					columnLength = Long.MaxValue
				End Try
				If columnLengthSet > columnLength Then
					withRichTextEditor = True
				Else
					withRichTextEditor = False
				End If
			Catch ex As Exception
				withRichTextEditor = False

			End Try
			If Not schemaMgr.IsValidDataTypeForRTE(cdfAttributes.GetAttribute("Table", Nothing), cdfAttributes.GetAttribute("Field", Nothing)) OrElse schemaMgr.IsPrimaryKeyColumn(cdfAttributes.GetAttribute("Table", Nothing), cdfAttributes.GetAttribute("Field", Nothing)) Then
				withRichTextEditor = False
			End If

			' With RichTextEditorType set, an explicit editor name is used whatever the column
			' length. Default uses the device's default editor only when withRichTextEditor is
			' true, and no match falls back to a plain text box.
			If (cdfAttributes.IsPropertyExists("RichTextEditorType", False)) Then
				If cdfAttributes.GetPropertyString("RichTextEditorType", False) = "FCKEditor" Or (cdfAttributes.GetPropertyString("RichTextEditorType", False) = "Default" And ComponentDefinitionRoutines.getDefaultRTEValue("RichTextEditorType", deviceSize) = "FCKEditor" And withRichTextEditor = True) Then
					Dim startupScriptForFCK As String = " "
					Dim langCode As String = ""
					Dim langDirection As String = ""
					Dim tableWidth As String = ""
					Dim tableHeight As String = ""
					Dim EditorType As String = ""
					Dim DefaultToolbarStartExpanded As Boolean
					Dim ToolbarSetAttribute As String
					Dim DefaultVisible As String = ""

					' Visible is always written out: True unless the property holds something
					' other than true.
					If cdfAttributes.IsPropertyExists("Visible", False) Then
						If cdfAttributes.GetPropertyString("Visible", False).ToLowerInvariant() = "true" Then
							DefaultVisible = "Visible=""True"" "
						Else
							DefaultVisible = "Visible=""False"" "
						End If
					Else
						DefaultVisible = "Visible=""True"" "
					End If

					langCode = ComponentDefinitionRoutines.getDefaultRTEValue("Language", deviceSize).ToString()

					' A right-to-left language points the editor at an alternate configuration
					' file.
					If (ComponentDefinitionRoutines.getDefaultRTEValue("LanguageDirection", deviceSize) = "rtl") Then
						langDirection = "CustomConfigurationsPath =""..\fckconfig_rtl.js"" "
					Else
						langDirection = ""
					End If

					' A missing toolbar setting is stored as Default, so the Select below always
					' has a value to read.
					If Not cdfAttributes.IsPropertyExists("RichTextEditorShowToolbar", False) Then
						cdfAttributes.CreateOrUpdatePassthroughAttribute("RichTextEditorShowToolbar", "Default")
					End If

					' An InsideControl value containing Record selects the record sizes and
					' toolbar default; everything else uses the table ones.
					If (cdfAttributes.IsAttributePresent("InsideControl")) Then
						If (cdfAttributes.GetAttribute("InsideControl", Nothing).Contains("Record")) Then
							EditorType = "Record"
						ElseIf (cdfAttributes.GetAttribute("InsideControl", Nothing).Contains("Table")) Then
							EditorType = "Table"
						Else
							EditorType = "Table"
						End If
					Else
						EditorType = "Table"
					End If
					' Normalizes the stored toolbar setting: show and true are rewritten as Yes,
					' false and hide as No, and unknown values as Default. Default reads the
					' record or table toolbar default for the device, and a value Boolean.Parse
					' cannot read gives a collapsed toolbar.
					Select Case cdfAttributes.GetPropertyString("RichTextEditorShowToolbar", False).ToLowerInvariant()
						Case "show"
							DefaultToolbarStartExpanded = True
							cdfAttributes.CreateOrUpdatePassthroughAttribute("RichTextEditorShowToolbar", "Yes")
						Case "yes"
							DefaultToolbarStartExpanded = True
						Case "true"
							DefaultToolbarStartExpanded = True
							cdfAttributes.CreateOrUpdatePassthroughAttribute("RichTextEditorShowToolbar", "Yes")
						Case "false"
							DefaultToolbarStartExpanded = False
							cdfAttributes.CreateOrUpdatePassthroughAttribute("RichTextEditorShowToolbar", "No")
						Case "hide"
							DefaultToolbarStartExpanded = False
							cdfAttributes.CreateOrUpdatePassthroughAttribute("RichTextEditorShowToolbar", "No")
						Case "no"
							DefaultToolbarStartExpanded = False
						Case "default"
							Try
								Dim defaultVal As String = "False"
								If EditorType = "Record" Then
									defaultVal = ComponentDefinitionRoutines.getDefaultRTEValue("RTEShowRecordToolbar", deviceSize).ToLowerInvariant()
								Else
									defaultVal = ComponentDefinitionRoutines.getDefaultRTEValue("RTEShowTableToolbar", deviceSize).ToLowerInvariant()
								End If
								DefaultToolbarStartExpanded = Boolean.Parse(defaultVal)
							Catch ex As Exception
								DefaultToolbarStartExpanded = False
							End Try
						Case Else
							cdfAttributes.CreateOrUpdatePassthroughAttribute("RichTextEditorShowToolbar", "Default")
							Try
								Dim defaultVal As String = "False"
								If EditorType = "Record" Then
									defaultVal = ComponentDefinitionRoutines.getDefaultRTEValue("RTEShowRecordToolbar", deviceSize).ToLowerInvariant()
								Else
									defaultVal = ComponentDefinitionRoutines.getDefaultRTEValue("RTEShowTableToolbar", deviceSize).ToLowerInvariant()
								End If
								DefaultToolbarStartExpanded = Boolean.Parse(defaultVal)
							Catch ex As Exception
								DefaultToolbarStartExpanded = False
							End Try
					End Select

					' Width and height are stored as Default when absent. A value that is blank,
					' or neither Default nor a number, is reset to Default: 50% becomes Default
					' while 600 is kept.
					If (Not cdfAttributes.IsPropertyExists("RichTextEditorWidth", False)) Then
						cdfAttributes.CreateOrUpdatePassthroughAttribute("RichTextEditorWidth", "Default")
					End If

					If (Not cdfAttributes.IsPropertyExists("RichTextEditorHeight", False)) Then
						cdfAttributes.CreateOrUpdatePassthroughAttribute("RichTextEditorHeight", "Default")
					End If


					tableHeight = cdfAttributes.GetPropertyString("RichTextEditorHeight", False)
					If Not tableHeight Is Nothing Then
						If (tableHeight.Trim() = "" OrElse (tableHeight <> "Default" And Not Double.TryParse(tableHeight, Nothing))) Then
							cdfAttributes.CreateOrUpdatePassthroughAttribute("RichTextEditorHeight", "Default")
						End If
					Else
						cdfAttributes.CreateOrUpdatePassthroughAttribute("RichTextEditorHeight", "Default")
					End If


					tableWidth = cdfAttributes.GetPropertyString("RichTextEditorWidth", False)
					If Not tableWidth Is Nothing Then
						If (tableWidth.Trim() = "" OrElse (tableWidth <> "Default" And Not Double.TryParse(tableWidth, Nothing))) Then
							cdfAttributes.CreateOrUpdatePassthroughAttribute("RichTextEditorWidth", "Default")
						End If
					Else
						cdfAttributes.CreateOrUpdatePassthroughAttribute("RichTextEditorWidth", "Default")
					End If

					' Suppresses validators once an editor is written.
					Me._GenerateValidator = False

					' Default sizes are replaced with the record defaults here and with the table
					' defaults in the Else branch.
					If (EditorType = "Record") Then
						tableWidth = cdfAttributes.GetPropertyString("RichTextEditorWidth", False).ToString()
						If tableWidth = "Default" Then
							tableWidth = ComponentDefinitionRoutines.getDefaultRTEValue("RichTextEditorRecordDefaultWidth", deviceSize)
						End If
						tableHeight = cdfAttributes.GetPropertyString("RichTextEditorHeight", False).ToString()
						If tableHeight = "Default" Then
							tableHeight = ComponentDefinitionRoutines.getDefaultRTEValue("RichTextEditorRecordDefaultHeight", deviceSize)
						End If
						If (cdfAttributes.IsPropertyExists("RichTextEditorConfigFile", False)) Then
							startupScriptForFCK = "CustomConfigurationsPath = " & """" & cdfAttributes.GetPropertyString("RichTextEditorConfigFile", False).ToString() & """" & " "
						End If
						Dim intheight As Integer = 0
						Dim intwidth As Integer = 0
						Try
							intheight = Fix(Val(tableHeight))
						Catch ex As OverflowException
							intheight = Integer.MaxValue
						End Try
						Try
							intwidth = Fix(Val(tableWidth))
						Catch ex As OverflowException
							intwidth = Integer.MaxValue
						End Try
						' Small editors get the ISTable toolbar set. Height 200 plus width 300 is
						' 500, which gets it; 300 plus 400 is 700, which gets the full toolbar.
						' Val keeps only the leading number, so 300px counts as 300.
						If intheight + intwidth > 599 Then
							ToolbarSetAttribute = ""
						Else
							ToolbarSetAttribute = "ToolbarSet = " & """" & "ISTable" & """" & " "
						End If
						' The control id is GetControlNamePrefix plus controlId, the same target
						' the validators and the calendar extender use.
						uiWriter.Write("<FCKeditorV2:FCKeditor id=" & """" & GetControlNamePrefix() & controlId & """" & " runat=""server""" & " Height=""" & tableHeight & """" & " Width=""" & tableWidth & """ " & startupScriptForFCK & "ToolbarStartExpanded=""" & DefaultToolbarStartExpanded.ToString() & """ " & ToolbarSetAttribute & "AutoDetectLanguage=""false"" DefaultLanguage =" & """" & langCode & """ " & langDirection & DefaultVisible & " ></FCKeditorV2:FCKeditor>")
						' Registers the editor's tag prefix with the page.
						uiPageWriter.AddDirective("<%@ Register TagPrefix=""FCKeditorV2"" Namespace=""FredCK.FCKeditorV2"" Assembly=""FredCK.FCKeditorV2"" %>")

					Else
						tableWidth = cdfAttributes.GetPropertyString("RichTextEditorWidth", False).ToString()
						If tableWidth = "Default" Then
							tableWidth = ComponentDefinitionRoutines.getDefaultRTEValue("RichTextEditorTableDefaultWidth", deviceSize)
						End If
						tableHeight = cdfAttributes.GetPropertyString("RichTextEditorHeight", False).ToString()
						If tableHeight = "Default" Then
							tableHeight = ComponentDefinitionRoutines.getDefaultRTEValue("RichTextEditorTableDefaultHeight", deviceSize)
						End If
						If (cdfAttributes.IsPropertyExists("RichTextEditorConfigFile", False)) Then
							startupScriptForFCK = "CustomConfigurationsPath = " & """" & cdfAttributes.GetPropertyString("RichTextEditorConfigFile", False).ToString() & """" & " "
						End If
						Dim intheight As Integer = 0
						Dim intwidth As Integer = 0
						Try
							intheight = Fix(Val(tableHeight))
						Catch ex As OverflowException
							intheight = Integer.MaxValue
						End Try
						Try
							intwidth = Fix(Val(tableWidth))
						Catch ex As OverflowException
							intwidth = Integer.MaxValue
						End Try
						If intheight + intwidth > 599 Then
							ToolbarSetAttribute = ""
						Else
							ToolbarSetAttribute = "ToolbarSet = " & """" & "ISTable" & """" & " "
						End If
						uiWriter.Write("<FCKeditorV2:FCKeditor id=" & """" & GetControlNamePrefix() & controlId & """" & " runat=""server""" & " Height=""" & tableHeight & """" & " Width=""" & tableWidth & """" & " " & startupScriptForFCK & "ToolbarStartExpanded=""" & DefaultToolbarStartExpanded.ToString() & """ " & ToolbarSetAttribute & "AutoDetectLanguage=""false"" DefaultLanguage =" & """" & langCode & """ " & langDirection & DefaultVisible & " ></FCKeditorV2:FCKeditor>")
						uiPageWriter.AddDirective("<%@ Register TagPrefix=""FCKeditorV2"" Namespace=""FredCK.FCKeditorV2"" Assembly=""FredCK.FCKeditorV2"" %>")

					End If


				ElseIf cdfAttributes.GetPropertyString("RichTextEditorType", False) = "HTML Editor" Or (cdfAttributes.GetPropertyString("RichTextEditorType", False) = "Default" And ComponentDefinitionRoutines.getDefaultRTEValue("RichTextEditorType", deviceSize) = "HTML Editor" And withRichTextEditor = True) Then
					' The other editor names go to their own renderers under the same
					' explicit-or-Default rule.
					RenderHTMLEditor(deviceSize)

				ElseIf cdfAttributes.GetPropertyString("RichTextEditorType", False) = "Cute Editor" Or (cdfAttributes.GetPropertyString("RichTextEditorType", False) = "Default" And ComponentDefinitionRoutines.getDefaultRTEValue("RichTextEditorType", deviceSize) = "Cute Editor" And withRichTextEditor = True) Then
					RenderCuteEditor(deviceSize)
				ElseIf cdfAttributes.GetPropertyString("RichTextEditorType", False) = "CKEditor" Or (cdfAttributes.GetPropertyString("RichTextEditorType", False) = "Default" And ComponentDefinitionRoutines.getDefaultRTEValue("RichTextEditorType", deviceSize) = "CKEditor" And withRichTextEditor = True) Then
					RenderCKEditor(deviceSize)
				Else
					RenderTextBox()
				End If
			Else
				' Without RichTextEditorType, a MultiLine text box stores Default and picks the
				' device's default editor if the column is long enough. Calling RenderEditor again
				' then takes the branch above, because the property now exists.
				If (cdfAttributes.IsPropertyExists("TextMode", False)) Then
					If (cdfAttributes.GetPropertyString("TextMode", True) = "MultiLine") Then
						cdfAttributes.CreateOrUpdatePassthroughAttribute("RichTextEditorType", "Default")
						If withRichTextEditor And ComponentDefinitionRoutines.getDefaultRTEValue("RichTextEditorType", deviceSize) = "FCKEditor" Then
							RenderEditor(deviceSize)
						ElseIf withRichTextEditor And ComponentDefinitionRoutines.getDefaultRTEValue("RichTextEditorType", deviceSize) = "HTML Editor" Then
							RenderHTMLEditor(deviceSize)
						ElseIf withRichTextEditor And ComponentDefinitionRoutines.getDefaultRTEValue("RichTextEditorType", deviceSize) = "Cute Editor" Then
							RenderCuteEditor(deviceSize)
						ElseIf withRichTextEditor And ComponentDefinitionRoutines.getDefaultRTEValue("RichTextEditorType", deviceSize) = "CKEditor" Then
							RenderCKEditor(deviceSize)

						Else
							RenderTextBox()
						End If
					Else
						RenderTextBox()
					End If
				Else
					RenderTextBox()
				End If
			End If

		End Sub

		''' <summary>
		''' Writes an asp:TextBox unless a multi-line field should become a rich text editor. An
		''' editor is considered only when the RichTextEditor license feature is on and TextMode is
		''' MultiLine, using the same name rules as RenderEditor. Columns and MaxLength default from
		''' the column definition unless set explicitly, with or without the controlId: prefix.
		''' </summary>
		Private Sub RenderTextBox(Optional ByVal attributeToAdd As String = "", Optional ByVal attributeToAddValue As String = "")
			Dim deviceSize As Cdf.Constants.DeviceSizeEnum = GetDeviceSize()
			'RTEs are not deleted for those unsupported data types. If a column type has been
			'changed from "Very Large Text" (supported) to "Number" then the RTEs
			'will not be deleted. We need to handle this situition
			Dim withRichTextEditor As Boolean
			Dim columnLengthSet As Integer
			Try
				Dim columnLength As Long
				columnLengthSet = 0
				columnLength = 0
				Try
					columnLengthSet = Fix(Val(schemaMgr.GetColumnLengthSet(cdfAttributes.GetAttribute("Table", Nothing), cdfAttributes.GetAttribute("Field", Nothing))))
				Catch ex As OverflowException
					columnLengthSet = Integer.MaxValue
				End Try
				Try
					columnLength = CInt(Fix(Val(ComponentDefinitionRoutines.getDefaultRTEValue("RTEThreshold", deviceSize))))
				Catch ex As OverflowException
					columnLength = Long.MaxValue
				End Try
				If columnLengthSet > columnLength Then
					withRichTextEditor = True
				Else
					withRichTextEditor = False
				End If
			Catch ex As Exception
				withRichTextEditor = False
			End Try

			' The schema lookups here are guarded, so an unknown table or field only disables the
			' editor.
			Try
				If Not schemaMgr.IsValidDataTypeForRTE(cdfAttributes.GetAttribute("Table", Nothing), cdfAttributes.GetAttribute("Field", Nothing)) OrElse schemaMgr.IsPrimaryKeyColumn(cdfAttributes.GetAttribute("Table", Nothing), cdfAttributes.GetAttribute("Field", Nothing)) Then
					withRichTextEditor = False
				End If
			Catch ex As Exception
				withRichTextEditor = False
			End Try

			If LicenseFeatures.IsFeatureEnabled(LicenseFeatures.Features.RichTextEditor) AndAlso cdfAttributes.IsPropertyExists("TextMode", False) AndAlso cdfAttributes.GetPropertyString("TextMode", True) = "MultiLine" Then
				If cdfAttributes.IsPropertyExists("RichTextEditorType", False) Then
					' Any of the four explicit names, or Default with a long column and a matching
					' device default, hands over to RenderEditor and stops here.
					If cdfAttributes.GetPropertyString("RichTextEditorType", False) = "FCKEditor" Or cdfAttributes.GetPropertyString("RichTextEditorType", False) = "HTML Editor" Or cdfAttributes.GetPropertyString("RichTextEditorType", False) = "Cute Editor" Or cdfAttributes.GetPropertyString("RichTextEditorType", False) = "CKEditor" Or (cdfAttributes.GetPropertyString("RichTextEditorType", False) = "Default" And ComponentDefinitionRoutines.getDefaultRTEValue("RichTextEditorType", deviceSize) = "FCKEditor" And withRichTextEditor = True) Or (cdfAttributes.GetPropertyString("RichTextEditorType", False) = "Default" And ComponentDefinitionRoutines.getDefaultRTEValue("RichTextEditorType", deviceSize) = "HTML Editor" And withRichTextEditor = True) Or (cdfAttributes.GetPropertyString("RichTextEditorType", False) = "Default" And ComponentDefinitionRoutines.getDefaultRTEValue("RichTextEditorType", deviceSize) = "Cute Editor" And withRichTextEditor = True) Or (cdfAttributes.GetPropertyString("RichTextEditorType", False) = "Default" And ComponentDefinitionRoutines.getDefaultRTEValue("RichTextEditorType", deviceSize) = "CKEditor" And withRichTextEditor = True) Then
						Me.RenderEditor(deviceSize)
						Return
					End If
				Else
					' A missing editor type is stored as Default before choosing, so later reads
					' see it. Exceptions during the choice are ignored, and the plain text box is
					' written instead.
					cdfAttributes.CreateOrUpdatePassthroughAttribute("RichTextEditorType", "Default")
					Try
						If withRichTextEditor = True Then
							If ComponentDefinitionRoutines.getDefaultRTEValue("RichTextEditorType", deviceSize) = "FCKEditor" Then
								Me.RenderEditor(deviceSize)
								Return
							End If
							If ComponentDefinitionRoutines.getDefaultRTEValue("RichTextEditorType", deviceSize) = "HTML Editor" Then
								Me.RenderHTMLEditor(deviceSize)
								Return
							End If
							If ComponentDefinitionRoutines.getDefaultRTEValue("RichTextEditorType", deviceSize) = "Cute Editor" Then
								Me.RenderCuteEditor(deviceSize)
								Return
							End If
							If ComponentDefinitionRoutines.getDefaultRTEValue("RichTextEditorType", deviceSize) = "CKEditor" Then
								Me.RenderCKEditor(deviceSize)
								Return
							End If
						End If
					Catch ex As Exception

					End Try
				End If
			End If

			' No column and no Field property means there is nothing to bind, so nothing is
			' written.
			If Me.ShouldSkipGeneration Then
				Me.WarnThatPartiallyBoundFVIsBeingSkipped()
				Return
			End If

			Me.AddIdAndRunat(Me.controlId)

			' Columns comes from the column's default visible width, for example 30. On device
			' size 0, anything above 20 is cut to 20. A missing table, a Nothing width or any
			' failure leaves 25.
			If Not cdfAttributes.IsPropertyExists("Columns", True) AndAlso Not cdfAttributes.IsPropertyExists(Me.controlId & ":Columns", True) Then
				Dim columnSize As String = "25"
				Dim columnWidth As Decimal = 25D
				Try
					Dim fieldName As String = Me.field
					Dim tableName As String
					If cdfAttributes.IsAttributePresent("Table") Then
						tableName = cdfAttributes.GetAttribute("Table", Nothing)
					End If
					If Len(tableName) > 0 Then
						columnSize = ColumnDefinition.GetDefaultVisibleWidth(tableName, fieldName)
						If IsNothing(columnSize) Then
							columnSize = "25" ' arbitrary non-empty length
							columnWidth = 25D
						End If
						If columnSize <> "" Then
							If GetDeviceSize() = 0 Then
								Try
									Dim mobileWidth As Decimal = Decimal.Parse(columnSize)
									If mobileWidth > 20D Then
										columnSize = "20"
										columnWidth = 20D
									End If
								Catch ex As Exception
								End Try
							ElseIf IsModernFamily() Then
								Try
									columnWidth = Decimal.Parse(columnSize)
								Catch ex As Exception
								End Try
							End If
						End If
					End If
				Catch ex As Exception
				End Try

				uiWriter.AddAttribute("Columns", columnSize, False)
			End If

			' MaxLength follows the same pattern using the column's default maximum length,
			' falling back to 25 when unknown.
			If Not cdfAttributes.IsPropertyExists("MaxLength", True) AndAlso Not cdfAttributes.IsPropertyExists(Me.controlId & ":MaxLength", True) Then
				Dim maxLength As String = "25"
				Try
					Dim fieldName As String = Me.field
					Dim tableName As String
					If cdfAttributes.IsAttributePresent("Table") Then
						tableName = cdfAttributes.GetAttribute("Table", Nothing)
					End If
					If Len(tableName) > 0 Then
						maxLength = ColumnDefinition.GetDefaultMaxLength(tableName, fieldName)
						If IsNothing(maxLength) Then
							maxLength = "25" ' arbitrary non-empty length
						End If
					End If
				Catch ex As Exception
				End Try
				uiWriter.AddAttribute("MaxLength", maxLength, False)
			End If

			' Used by the special text box path to attach onkeyup. Both the name and the value
			' must be non-empty.
			If attributeToAdd <> "" AndAlso attributeToAddValue <> "" Then
				uiWriter.AddAttribute(attributeToAdd, attributeToAddValue)
			End If

			Dim additionalPassthroughs As String() = Nothing

			Try

				' Lists designer-only properties and passes them to
				' ProcessPrimaryTagPassthroughAttributes in the slot the other renderers fill from
				' GetFinalExlusions, so they are not copied onto the tag. If building the list
				' fails, Nothing is passed.
				Dim additionalPassthroughList As New ArrayList
				additionalPassthroughList.Add("CaseSensitive")
				additionalPassthroughList.Add("Fields")
				additionalPassthroughList.Add("EnableIncrementDecrementButtons")
				additionalPassthroughList.Add("DateSelectorType")
				additionalPassthroughList.Add("RichTextEditorType")
				additionalPassthroughs = CType(additionalPassthroughList.ToArray(GetType(String)), String())

			Catch ex As Exception
			End Try
			Me.ProcessPrimaryTagPassthroughAttributes(additionalPassthroughs, Nothing)
			Me.uiWriter.RenderBeginAndEndTags("asp:TextBox", False)

		End Sub

		''' <summary>
		''' Writes the HTML editor control: custom:HTMLEditor inside a record and
		''' custom:CustomEditor otherwise. Each property CompareExclusionProperty does not exclude
		''' is copied onto the tag as key="value", collected in errorString. Width and Height come
		''' from the properties or from the device defaults.
		''' </summary>
		Private Sub RenderHTMLEditor(Optional ByVal deviceSize As Cdf.Constants.DeviceSizeEnum = Cdf.Constants.DeviceSizeEnum.Large)
			Dim EditorType As String
			Dim editorId As String = ""
			Dim errorString As String = ""
			Dim hmtctrpKeys As New List(Of String)
			Dim assemblyName As String
			Dim fieldnameSpaceName As String
			Dim appType As SharedUtils.ApplicationProjectType
			Dim appTypeString As String
			Dim tempDouble As Double
			Dim tableWidth As String
			Dim tableHeight As String
			Dim validationControlSeparator As String
			Dim sortedCustomStyle As IDictionary
			Dim customStyleEntry As DictionaryEntry

			If Not IsNothing(cdfAttributes) Then
				sortedCustomStyle = cdfAttributes.GetSortedProperties()
				For Each customStyleEntry In CType(sortedCustomStyle, System.Collections.IEnumerable)
					Dim isExclusionPropertyFlag As Boolean = True
					Dim key As String = CType(customStyleEntry.Key, String)
					Dim value As String = CommonUtils.GetResolvedValue(CType(customStyleEntry.Value, Cdf.PassthroughValue), False)
					' CssClass ends up excluded whether or not its value is field_input, because
					' CompareExclusionProperty also lists it.
					If ("CssClass".Equals(key)) Then
						If (value.Equals("field_input") = False) Then
							isExclusionPropertyFlag = CompareExclusionProperty(key)
						End If
					Else
						isExclusionPropertyFlag = CompareExclusionProperty(key)
					End If
					If (Not isExclusionPropertyFlag) Then
						hmtctrpKeys.Add(CType(key & "=" & """" & value & """", String))
					End If
				Next
			End If
			' ArrayToString puts a space before each item, so ToolTip="a" and TabIndex="2" become
			' ' ToolTip="a" TabIndex="2"', with a leading space.
			If (hmtctrpKeys.Count() > 0) Then
				errorString = Me.ArrayToString(hmtctrpKeys.ToArray())
			End If
			' Stores the instance's PanelStyle in shared state on ComponentDefinitionRoutines.
			ComponentDefinitionRoutines.CurrentTablePanelStyle = Me._InstanceDefinition.GetAttributValueFromAttributeGroup("PanelStyle")

			If (cdfAttributes.IsAttributePresent("InsideControl")) Then
				If (cdfAttributes.GetAttribute("InsideControl", Nothing).Contains("Record")) Then
					EditorType = "Record"
				ElseIf (cdfAttributes.GetAttribute("InsideControl", Nothing).Contains("Table")) Then
					EditorType = "Table"
				Else
					EditorType = "Table"
				End If
			Else
				EditorType = "Table"
			End If

			' Existing RichTextEditorWidth and RichTextEditorHeight values are reset to Default,
			' because this editor sizes itself from Width and Height instead.
			If (cdfAttributes.IsPropertyExists("RichTextEditorWidth", False)) Then
				cdfAttributes.CreateOrUpdatePassthroughAttribute("RichTextEditorWidth", "Default")
			End If

			If (cdfAttributes.IsPropertyExists("RichTextEditorHeight", False)) Then
				cdfAttributes.CreateOrUpdatePassthroughAttribute("RichTextEditorHeight", "Default")
			End If
			' A missing Width or Height is filled from the record or table default for the device
			' size.
			If (Not cdfAttributes.IsPropertyExists("Width", False)) Then
				If ((EditorType) = "Record") Then
					tableWidth = ComponentDefinitionRoutines.getDefaultRTEValue("RichTextEditorRecordDefaultWidth", deviceSize)
				Else
					tableWidth = ComponentDefinitionRoutines.getDefaultRTEValue("RichTextEditorTableDefaultWidth", deviceSize)
				End If
				cdfAttributes.CreateOrUpdatePassthroughAttribute("Width", tableWidth)
			End If

			If (Not cdfAttributes.IsPropertyExists("Height", False)) Then
				If ((EditorType) = "Record") Then
					tableHeight = ComponentDefinitionRoutines.getDefaultRTEValue("RichTextEditorRecordDefaultHeight", deviceSize)
				Else
					tableHeight = ComponentDefinitionRoutines.getDefaultRTEValue("RichTextEditorTableDefaultHeight", deviceSize)
				End If
				cdfAttributes.CreateOrUpdatePassthroughAttribute("Height", tableHeight)
			End If


			tableHeight = cdfAttributes.GetPropertyString("Height", False)
			If Not tableHeight Is Nothing Then
				If (tableHeight.Trim() = "" OrElse (tableHeight <> "Default" And Double.TryParse(tableHeight, tempDouble))) Then
					cdfAttributes.CreateOrUpdatePassthroughAttribute("Height", tableHeight)
				End If
			Else
				cdfAttributes.CreateOrUpdatePassthroughAttribute("Height", tableHeight)
			End If


			tableWidth = cdfAttributes.GetPropertyString("Width", False)
			If Not tableWidth Is Nothing Then
				If (tableWidth.Trim() = "" OrElse (tableWidth <> "Default" And Double.TryParse(tableWidth, tempDouble))) Then
					cdfAttributes.CreateOrUpdatePassthroughAttribute("Width", tableWidth)
				End If
			Else
				cdfAttributes.CreateOrUpdatePassthroughAttribute("Width", tableWidth)
			End If

			' Suppresses validators once an editor is written.
			Me._GenerateValidator = False

			' Web Site projects register the namespace alone; other project types also name the
			' application assembly.
			appTypeString = AppInfoSettings.Current.GetOptionString("ApplicationType")
			appType = SharedUtils.GetAppTypeNum(appTypeString)
			assemblyName = ApplicationFunctions.GetApplicationName()
			fieldnameSpaceName = ApplicationFunctions.GetApplicationNamespace()
			If EditorType = "Record" Then
				tableWidth = cdfAttributes.GetPropertyString("Width", False).ToString()
				If tableWidth = "Default" Then
					tableWidth = ComponentDefinitionRoutines.getDefaultRTEValue("RichTextEditorRecordDefaultWidth", deviceSize)
				End If

				tableHeight = cdfAttributes.GetPropertyString("Height", False).ToString()
				If tableHeight = "Default" Then
					tableHeight = ComponentDefinitionRoutines.getDefaultRTEValue("RichTextEditorRecordDefaultHeight", deviceSize)
				End If

				' When AutoFocus is set it already appears in errorString, since
				' CompareExclusionProperty does not list it. AutoFocus="False" is added only when
				' the property is absent.
				If (cdfAttributes.IsPropertyExists("AutoFocus", False)) Then
					uiWriter.Write("<custom:HTMLEditor ID=" & """" & GetControlNamePrefix() & controlId & """" & " runat=""server""" & " " & errorString & " Height=""" & tableHeight & """" & " Width=""" & tableWidth & """" & " />")
				Else
					uiWriter.Write("<custom:HTMLEditor ID=" & """" & GetControlNamePrefix() & controlId & """" & " runat=""server""" & " " & errorString & " Height=""" & tableHeight & """" & " Width=""" & tableWidth & """" & " AutoFocus=""False""  />")

				End If
				If (appTypeString.Equals("Web Site")) Then
					uiPageWriter.AddDirective("<%@ Register Namespace=""" & fieldnameSpaceName & ".UI"" " + "TagPrefix=""custom"" %>")
				Else
					uiPageWriter.AddDirective("<%@ Register Assembly=""" & assemblyName & """" + " Namespace=" + """" & fieldnameSpaceName & ".UI" & """ " + "TagPrefix=""custom"" %>")
				End If

			Else
				tableWidth = cdfAttributes.GetPropertyString("Width", False).ToString()
				If tableWidth = "Default" Then
					tableWidth = ComponentDefinitionRoutines.getDefaultRTEValue("RichTextEditorTableDefaultWidth", deviceSize)
				End If

				tableHeight = cdfAttributes.GetPropertyString("Height", False).ToString()
				If tableHeight = "Default" Then
					tableHeight = ComponentDefinitionRoutines.getDefaultRTEValue("RichTextEditorTableDefaultHeight", deviceSize)
				End If
				If (cdfAttributes.IsPropertyExists("AutoFocus", False)) Then
					uiWriter.Write("<custom:CustomEditor ID=" & """" & GetControlNamePrefix() & controlId & """" & " runat=""server""" & " " & errorString & " Height=""" & tableHeight & """" & " Width=""" & tableWidth & """" & " />")
				Else
					uiWriter.Write("<custom:CustomEditor ID=" & """" & GetControlNamePrefix() & controlId & """" & " runat=""server""" & " " & errorString & " Height=""" & tableHeight & """" & " Width=""" & tableWidth & """" & " AutoFocus=""False""  />")
				End If
				If (appTypeString.Equals("Web Site")) Then
					uiPageWriter.AddDirective("<%@ Register Namespace=""" & fieldnameSpaceName & ".UI" & """ " + "TagPrefix=""custom"" %>")
				Else
					uiPageWriter.AddDirective("<%@ Register Assembly=""" & assemblyName & """" + " Namespace=" + """" & fieldnameSpaceName & ".UI" & """ " + "TagPrefix=""custom"" %>")
				End If
			End If
		End Sub

		''' <summary>
		''' Writes a CE:Editor tag sized from RichTextEditorWidth and RichTextEditorHeight, with
		''' Default replaced by the record or table default for the device. It then registers the
		''' tag prefix with the page.
		''' </summary>
		Private Sub RenderCuteEditor(Optional ByVal deviceSize As Cdf.Constants.DeviceSizeEnum = Cdf.Constants.DeviceSizeEnum.Large)
			Dim EditorType As String
			Dim editorId As String = ""
			Dim errorString As String = ""
			Dim hmtctrpKeys As New List(Of String)
			Dim assemblyName As String
			Dim fieldnameSpaceName As String
			Dim appType As SharedUtils.ApplicationProjectType
			Dim appTypeString As String
			Dim tempDouble As Double
			Dim tableWidth As String
			Dim tableHeight As String
			Dim validationControlSeparator As String
			Dim Temp As String
			Dim sortedCustomStyle As IDictionary
			Dim customStyleEntry As DictionaryEntry

			If Not IsNothing(cdfAttributes) Then
				sortedCustomStyle = cdfAttributes.GetSortedProperties()
				For Each customStyleEntry In CType(sortedCustomStyle, System.Collections.IEnumerable)
					Dim isExclusionPropertyFlag As Boolean = True
					Dim key As String = CType(customStyleEntry.Key, String)
					Dim value As String = CommonUtils.GetResolvedValue(CType(customStyleEntry.Value, Cdf.PassthroughValue), False)
					If ("CssClass".Equals(key)) Then
						If (value.Equals("field_input") = False) Then
							isExclusionPropertyFlag = CompareExclusionProperty(key)
						End If
					Else
						isExclusionPropertyFlag = CompareExclusionProperty(key)
					End If
					If (Not isExclusionPropertyFlag) Then
						hmtctrpKeys.Add(CType(key & "=" & """" & value & """", String))
					End If
				Next
			End If
			If (hmtctrpKeys.Count() > 0) Then
				errorString = Me.ArrayToString(hmtctrpKeys.ToArray())
			End If

			If (cdfAttributes.IsAttributePresent("InsideControl")) Then
				If (cdfAttributes.GetAttribute("InsideControl", Nothing).Contains("Record")) Then
					EditorType = "Record"
				ElseIf (cdfAttributes.GetAttribute("InsideControl", Nothing).Contains("Table")) Then
					EditorType = "Table"
				Else
					EditorType = "Table"
				End If
			Else
				EditorType = "Table"
			End If

			' Missing sizes are stored as Default first, so the reads below do not return Nothing.
			If (Not cdfAttributes.IsPropertyExists("RichTextEditorWidth", False)) Then
				cdfAttributes.CreateOrUpdatePassthroughAttribute("RichTextEditorWidth", "Default")
			End If

			If (Not cdfAttributes.IsPropertyExists("RichTextEditorHeight", False)) Then
				cdfAttributes.CreateOrUpdatePassthroughAttribute("RichTextEditorHeight", "Default")
			End If


			tableHeight = cdfAttributes.GetPropertyString("RichTextEditorHeight", False)
			If Not tableHeight Is Nothing Then
				If (tableHeight.Trim() = "" OrElse (tableHeight <> "Default" And Double.TryParse(tableHeight, tempDouble))) Then
					cdfAttributes.CreateOrUpdatePassthroughAttribute("RichTextEditorHeight", tableHeight)
				End If
			Else
				cdfAttributes.CreateOrUpdatePassthroughAttribute("RichTextEditorHeight", tableHeight)
			End If


			tableWidth = cdfAttributes.GetPropertyString("RichTextEditorWidth", False)
			If Not tableWidth Is Nothing Then
				If (tableWidth.Trim() = "" OrElse (tableWidth <> "Default" And Double.TryParse(tableWidth, tempDouble))) Then
					cdfAttributes.CreateOrUpdatePassthroughAttribute("RichTextEditorWidth", tableWidth)
				End If
			Else
				cdfAttributes.CreateOrUpdatePassthroughAttribute("RichTextEditorWidth", tableWidth)
			End If

			' Suppresses validators once an editor is written.
			Me._GenerateValidator = False

			appTypeString = AppInfoSettings.Current.GetOptionString("ApplicationType")
			appType = SharedUtils.GetAppTypeNum(appTypeString)
			assemblyName = ApplicationFunctions.GetApplicationName()
			fieldnameSpaceName = ApplicationFunctions.GetApplicationNamespace()

			' An InsideControl value containing Record picks the record default sizes; otherwise
			' the table defaults are used.
			If EditorType = "Record" Then
				tableWidth = cdfAttributes.GetPropertyString("RichTextEditorWidth", False).ToString()
				If tableWidth = "Default" Then
					tableWidth = ComponentDefinitionRoutines.getDefaultRTEValue("RichTextEditorRecordDefaultWidth", deviceSize)
				End If

				tableHeight = cdfAttributes.GetPropertyString("RichTextEditorHeight", False).ToString()
				If tableHeight = "Default" Then
					tableHeight = ComponentDefinitionRoutines.getDefaultRTEValue("RichTextEditorRecordDefaultHeight", deviceSize)
				End If
				uiWriter.Write("<CE:Editor ID=" & """" & GetControlNamePrefix() & controlId & """" & " runat=""server""" & " " & " Height=""" & tableHeight & """" & " Width=""" & tableWidth & """" & " />")
				If (appTypeString.Equals("Web Site")) Then
					uiPageWriter.AddDirective("<%@ Register Namespace= ""CuteEditor""" & "TagPrefix=""CE""  " & "Assembly=""CuteEditor"" %>")
				Else
					uiPageWriter.AddDirective("<%@ Register Namespace= ""CuteEditor""" & "TagPrefix=""CE""  " & "Assembly=""CuteEditor"" %>")
				End If
			Else
				tableWidth = cdfAttributes.GetPropertyString("RichTextEditorWidth", False).ToString()
				If tableWidth = "Default" Then
					tableWidth = ComponentDefinitionRoutines.getDefaultRTEValue("RichTextEditorTableDefaultWidth", deviceSize)
				End If

				tableHeight = cdfAttributes.GetPropertyString("RichTextEditorHeight", False).ToString()
				If tableHeight = "Default" Then
					tableHeight = ComponentDefinitionRoutines.getDefaultRTEValue("RichTextEditorTableDefaultHeight", deviceSize)
				End If
				uiWriter.Write("<CE:Editor ID=" & """" & GetControlNamePrefix() & controlId & """" & " runat=""server""" & " " & " Height=""" & tableHeight & """" & " Width=""" & tableWidth & """" & " />")
				If (appTypeString.Equals("Web Site")) Then
					uiPageWriter.AddDirective("<%@ Register Namespace= ""CuteEditor""" & "TagPrefix=""CE""  " & "Assembly=""CuteEditor"" %>")
				Else
					uiPageWriter.AddDirective("<%@ Register Namespace= ""CuteEditor""" & "TagPrefix=""CE""  " & "Assembly=""CuteEditor"" %>")
				End If
			End If
		End Sub

		''' <summary>
		''' Writes a CKEditor:CKEditorControl tag carrying the non-excluded properties from
		''' errorString, with sizes resolved the same way as in RenderCuteEditor. It then registers
		''' the assembly and tag prefix.
		''' </summary>
		Private Sub RenderCKEditor(Optional ByVal deviceSize As Cdf.Constants.DeviceSizeEnum = Cdf.Constants.DeviceSizeEnum.Large)
			Dim EditorType As String
			Dim editorId As String = ""
			Dim errorString As String = ""
			Dim hmtctrpKeys As New List(Of String)
			Dim assemblyName As String
			Dim fieldnameSpaceName As String
			Dim appType As SharedUtils.ApplicationProjectType
			Dim appTypeString As String
			Dim tempDouble As Double
			Dim tableWidth As String
			Dim tableHeight As String
			Dim validationControlSeparator As String
			Dim Temp As String
			Dim sortedCustomStyle As IDictionary
			Dim customStyleEntry As DictionaryEntry

			If Not IsNothing(cdfAttributes) Then
				sortedCustomStyle = cdfAttributes.GetSortedProperties()
				For Each customStyleEntry In CType(sortedCustomStyle, System.Collections.IEnumerable)
					Dim isExclusionPropertyFlag As Boolean = True
					Dim key As String = CType(customStyleEntry.Key, String)
					Dim value As String = CommonUtils.GetResolvedValue(CType(customStyleEntry.Value, Cdf.PassthroughValue), False)
					If ("CssClass".Equals(key)) Then
						If (value.Equals("field_input") = False) Then
							isExclusionPropertyFlag = CompareExclusionProperty(key)
						End If
					Else
						isExclusionPropertyFlag = CompareExclusionProperty(key)
					End If
					If (Not isExclusionPropertyFlag) Then
						hmtctrpKeys.Add(CType(key & "=" & """" & value & """", String))
					End If
				Next
			End If
			If (hmtctrpKeys.Count() > 0) Then
				errorString = Me.ArrayToString(hmtctrpKeys.ToArray())
			End If

			If (cdfAttributes.IsAttributePresent("InsideControl")) Then
				If (cdfAttributes.GetAttribute("InsideControl", Nothing).Contains("Record")) Then
					EditorType = "Record"
				ElseIf (cdfAttributes.GetAttribute("InsideControl", Nothing).Contains("Table")) Then
					EditorType = "Table"
				Else
					EditorType = "Table"
				End If
			Else
				EditorType = "Table"
			End If

			If (Not cdfAttributes.IsPropertyExists("RichTextEditorWidth", False)) Then
				cdfAttributes.CreateOrUpdatePassthroughAttribute("RichTextEditorWidth", "Default")
			End If

			If (Not cdfAttributes.IsPropertyExists("RichTextEditorHeight", False)) Then
				cdfAttributes.CreateOrUpdatePassthroughAttribute("RichTextEditorHeight", "Default")
			End If

			' Reads the stored sizes; the Record or Table branch below replaces Default with the
			' device default.
			tableHeight = cdfAttributes.GetPropertyString("RichTextEditorHeight", False)
			If Not tableHeight Is Nothing Then
				If (tableHeight.Trim() = "" OrElse (tableHeight <> "Default" And Double.TryParse(tableHeight, tempDouble))) Then
					cdfAttributes.CreateOrUpdatePassthroughAttribute("RichTextEditorHeight", tableHeight)
				End If
			Else
				cdfAttributes.CreateOrUpdatePassthroughAttribute("RichTextEditorHeight", tableHeight)
			End If

			tableWidth = cdfAttributes.GetPropertyString("RichTextEditorWidth", False)
			If Not tableWidth Is Nothing Then
				If (tableWidth.Trim() = "" OrElse (tableWidth <> "Default" And Double.TryParse(tableWidth, tempDouble))) Then
					cdfAttributes.CreateOrUpdatePassthroughAttribute("RichTextEditorWidth", tableWidth)
				End If
			Else
				cdfAttributes.CreateOrUpdatePassthroughAttribute("RichTextEditorWidth", tableWidth)
			End If

			' Suppresses validators once an editor is written.
			Me._GenerateValidator = False

			appTypeString = AppInfoSettings.Current.GetOptionString("ApplicationType")
			appType = SharedUtils.GetAppTypeNum(appTypeString)
			assemblyName = ApplicationFunctions.GetApplicationName()
			fieldnameSpaceName = ApplicationFunctions.GetApplicationNamespace()

			If EditorType = "Record" Then
				tableWidth = cdfAttributes.GetPropertyString("RichTextEditorWidth", False).ToString()
				If tableWidth = "Default" Then
					tableWidth = ComponentDefinitionRoutines.getDefaultRTEValue("RichTextEditorRecordDefaultWidth", deviceSize)
				End If

				tableHeight = cdfAttributes.GetPropertyString("RichTextEditorHeight", False).ToString()
				If tableHeight = "Default" Then
					tableHeight = ComponentDefinitionRoutines.getDefaultRTEValue("RichTextEditorRecordDefaultHeight", deviceSize)
				End If
				uiWriter.Write("<CKEditor:CKEditorControl ID=" & """" & GetControlNamePrefix() & controlId & """" & " runat=""server"" " & errorString & " Height=""" & tableHeight & """" & " Width=""" & tableWidth & """" & " />")
				uiPageWriter.AddDirective("<%@ Register Assembly= ""CKEditor.NET""" & "Namespace=""CKEditor.NET""" & "TagPrefix=""CKEditor""" & "%>")
			Else
				tableWidth = cdfAttributes.GetPropertyString("RichTextEditorWidth", False).ToString()
				If tableWidth = "Default" Then
					tableWidth = ComponentDefinitionRoutines.getDefaultRTEValue("RichTextEditorTableDefaultWidth", deviceSize)
				End If

				tableHeight = cdfAttributes.GetPropertyString("RichTextEditorHeight", False).ToString()
				If tableHeight = "Default" Then
					tableHeight = ComponentDefinitionRoutines.getDefaultRTEValue("RichTextEditorTableDefaultHeight", deviceSize)
				End If
				uiWriter.Write("<CKEditor:CKEditorControl ID=" & """" & GetControlNamePrefix() & controlId & """" & " runat=""server"" " & errorString & " Height=""" & tableHeight & """" & " Width=""" & tableWidth & """" & " />")
				uiPageWriter.AddDirective("<%@ Register Assembly= ""CKEditor.NET""" & "Namespace=""CKEditor.NET""" & "TagPrefix=""CKEditor""" & "%>")
			End If

		End Sub

		''' <summary>
		''' True for keys that must not be copied onto an editor tag: exact, case-sensitive matches
		''' with the list, or any key that starts with internaluse: in any letter case, such as
		''' InternalUse:DataSource.
		''' </summary>
		Public Function CompareExclusionProperty(ByRef propertyName As String) As Boolean
			Dim output As Boolean = False
			Dim propertyExcludedList As String() = {"Columns", "RequiredFieldValidator:Enabled", "RequiredFieldValidator:Text", "EnableIncrementDecrementButtons", "GenerateValidator", "InternalUse:DataSource", "RichTextEditorHeight", "RichTextEditorWidth", "RichTextEditorType", "Rows", "TextMode", "CssClass", "Height", "Width"}
			If (propertyExcludedList.Contains(propertyName) OrElse propertyName.ToLower().StartsWith("internaluse:")) Then
				output = True
			End If
			Return output
		End Function

		''' <summary>
		''' Concatenates the items with a single space before each one, so the result starts with a
		''' space. An empty array gives an empty string.
		''' </summary>
		Public Function ArrayToString(ByVal propertyList As System.Array) As String
			Dim newPropertyList As String = ""
			For Each p As String In propertyList
				newPropertyList = newPropertyList + " " + p
			Next
			Return newPropertyList
		End Function

		''' <summary>
		''' True only at the Enterprise product level.
		''' </summary>
		Private Function IsEnterpriseEdition() As Boolean
			If LicenseFeatures.GetProductLevel() = LicenseFeatures.Levels.Enterprise Then
				Return True
			End If
			Return False
		End Function

		''' <summary>
		''' The simple renderers share one pattern: return when ShouldSkipGeneration, add id and
		''' runat, copy passthrough properties except the named ones, then write a self-closed tag.
		''' </summary>
		Private Sub RenderLabel()
			If Me.ShouldSkipGeneration Then
				Me.WarnThatPartiallyBoundFVIsBeingSkipped()
				Return
			End If

			Me.AddIdAndRunat(Me.controlId)
			Me.ProcessPrimaryTagPassthroughAttributes(Me.GetFinalExlusions("Text"), Nothing)
			Me.uiWriter.RenderBeginAndEndTags("asp:Label", False)
		End Sub

		Private Sub RenderLiteral()
			If Me.ShouldSkipGeneration Then
				Me.WarnThatPartiallyBoundFVIsBeingSkipped()
				Return
			End If

			Me.AddIdAndRunat(Me.controlId)

			' Every property except EnableViewState, Mode and Visible (compared
			' case-insensitively) is added to the exclusions. The literal tag therefore carries
			' only those three, plus id and runat.
			Dim iter As IEnumerator = cdfAttributes.GetPropertyNames().GetEnumerator()
			Dim custom_exceptions As List(Of String) = New List(Of String)
			While iter.MoveNext()
				Dim prop_name As String = iter.Current.ToString()

				If StringUtils.InvariantEquals(prop_name, "EnableViewState", True) OrElse StringUtils.InvariantEquals(prop_name, "Mode", True) OrElse StringUtils.InvariantEquals(prop_name, "Visible", True) Then
					Continue While
				End If

				custom_exceptions.Add(prop_name)
			End While

			Me.ProcessPrimaryTagPassthroughAttributes(Me.GetFinalExlusions(custom_exceptions.ToArray()), Nothing)
			Me.uiWriter.RenderBeginAndEndTags("asp:Literal", False)
		End Sub

		Private Sub RenderImage()
			If Me.ShouldSkipGeneration Then
				Me.WarnThatPartiallyBoundFVIsBeingSkipped()
				Return
			End If

			Me.AddIdAndRunat(Me.controlId)

			' MaxImageWidth is normalized the same way in both branches: blank, missing or Default
			' values are stored as Default, and any other value is kept. Only on device size 0 are
			' failures ignored.
			If GetDeviceSize() = 0 Then
				Try
					Dim listMode As String
					If (cdfAttributes.IsAttributePresent("InsideControl")) Then
						If (cdfAttributes.GetAttribute("InsideControl", Nothing).Contains("Record")) Then
							listMode = "Record"
						ElseIf (cdfAttributes.GetAttribute("InsideControl", Nothing).Contains("Table")) Then
							listMode = "Table"
						Else
							listMode = "Table"
						End If
					Else
						listMode = "Table"
					End If
					If (cdfAttributes.IsPropertyExists("MaxImageWidth", False)) Then
						Dim maxImageWidth As String = cdfAttributes.GetPropertyString("MaxImageWidth", False)
						If maxImageWidth Is Nothing OrElse maxImageWidth.Trim() = "" OrElse maxImageWidth = "Default" Then
							cdfAttributes.CreateOrUpdatePassthroughAttribute("MaxImageWidth", "Default")
						Else
							cdfAttributes.CreateOrUpdatePassthroughAttribute("MaxImageWidth", maxImageWidth)
						End If
					End If
					If Not cdfAttributes.IsPropertyExists("MaxImageWidth", False) Then
						cdfAttributes.CreateOrUpdatePassthroughAttribute("MaxImageWidth", "Default")
					End If

				Catch ex As Exception
				End Try
			Else
				If (cdfAttributes.IsPropertyExists("MaxImageWidth", False)) Then
					Dim maxImageWidth As String = cdfAttributes.GetPropertyString("MaxImageWidth", False)
					If maxImageWidth Is Nothing OrElse maxImageWidth.Trim() = "" OrElse maxImageWidth = "Default" Then
						cdfAttributes.CreateOrUpdatePassthroughAttribute("MaxImageWidth", "Default")
					Else
						cdfAttributes.CreateOrUpdatePassthroughAttribute("MaxImageWidth", maxImageWidth)
					End If
				End If
				If Not cdfAttributes.IsPropertyExists("MaxImageWidth", False) Then
					cdfAttributes.CreateOrUpdatePassthroughAttribute("MaxImageWidth", "Default")
				End If

			End If

			Me.ProcessPrimaryTagPassthroughAttributes(Me.GetFinalExlusions("Text"), Nothing)
			Me.uiWriter.RenderBeginAndEndTags("asp:Image", False)
		End Sub

		''' <summary>
		''' Shared by the drop-down, list box and radio button list renderers; baseClassControlType
		''' becomes the asp: tag name. With AutoGenerateItems unset or true the tag is written
		''' empty; false writes one ListItem per enumeration entry from InstanceDefinition.
		''' </summary>
		Private Sub RenderDropDown(ByVal baseClassControlType As String)
			If Me.ShouldSkipGeneration Then
				Me.WarnThatPartiallyBoundFVIsBeingSkipped()
				Return
			End If

			Me.AddIdAndRunat(Me.controlId)

			Select Case baseClassControlType
				Case "RadioButtonList"
					' Radio lists default to Flow layout unless RepeatLayout is set, with or
					' without the controlId: prefix.
					If Not cdfAttributes.IsPropertyExists("RepeatLayout", True) AndAlso Not cdfAttributes.IsPropertyExists(Me.controlId & ":RepeatLayout", True) Then
						uiWriter.AddAttribute("RepeatLayout", "Flow", False)
					End If
			End Select

			Me.ProcessPrimaryTagPassthroughAttributes(Me.GetFinalExlusions("Text"), Nothing)

			' Boolean.Parse accepts only true or false in any letter case; any other attribute
			' text throws.
			Dim autoGenerateItems As Boolean = Me.IsAutoGenerateItems()

			' Assume that render automaticlly is AutoGenerateItems is not set, else render tag
			If autoGenerateItems Then
				Me.uiWriter.RenderBeginAndEndTags("asp:" & baseClassControlType, False)
			Else
				uiWriter.RenderBeginTag("asp:" & baseClassControlType, False)
				uiWriter.Indent += 1

				Dim fvEnumerations As ArrayList

				fvEnumerations = Me.InstanceDefinition.GetFVEnumerations(Me.ComponentName)

				If fvEnumerations IsNot Nothing Then
					' The entry's Key becomes Value, and its Value becomes Text only when the two
					' differ. Key NY with value New York gives Value="NY" Text="New York"; key A
					' with value A gives only Value="A".
					For Each enumListEntry As DictionaryEntry In fvEnumerations
						Dim description As String
						Dim value As String
						description = CType(enumListEntry.Key, String)
						value = CType(enumListEntry.Value, String)
						uiWriter.AddAttribute("Value", description)
						If description <> value Then
							uiWriter.AddAttribute("Text", value)
						End If
						uiWriter.RenderBeginAndEndTags("asp:ListItem", False)
					Next
				End If
				' Restores the indent before closing the list tag, so the ListItems appear nested.
				uiWriter.Indent -= 1
				uiWriter.RenderEndTag(False)
			End If
		End Sub

		''' <summary>
		''' These three wrappers only choose the tag name passed to the shared renderer.
		''' </summary>
		Private Sub RenderDropDown()
			RenderDropDown("DropDownList")
		End Sub
		Private Sub RenderRadioButtonList()
			RenderDropDown("RadioButtonList")
		End Sub
		Private Sub RenderListBox()
			RenderDropDown("ListBox")
		End Sub

		Private Sub RenderFileUpload()
			If Me.ShouldSkipGeneration Then
				Me.WarnThatPartiallyBoundFVIsBeingSkipped()
				Return
			End If

			Me.AddIdAndRunat(Me.controlId)

			cdfAttributes.IsAttributePresent("Field")

			Me.ProcessPrimaryTagPassthroughAttributes(Me.GetFinalExlusions("Text", "Field", "filenamefield"), Nothing)
			Dim tagname As String = "asp:"
			' Framework 1.0 applications use the BaseClasses: FileUpload tag; all others use asp:.
			If AppInfoSettings.Current.GetFrameworkFromString() = DesignerSettings.WhichFrameworkVersion.v1_0 Then
				tagname = "BaseClasses:"
			End If
			uiWriter.RenderBeginAndEndTags(tagname & "FileUpload", False)

		End Sub

		''' <summary>
		''' Writes a BaseClasses:QuickSelector tag, then calls CreateQuickSelectorPage.
		''' </summary>
		Private Sub RenderSelector()
			If Me.ShouldSkipGeneration Then
				Me.WarnThatPartiallyBoundFVIsBeingSkipped()
				Return
			End If

			Me.AddIdAndRunat(Me.controlId)

			cdfAttributes.IsAttributePresent("Field")

			Dim tagname As String = "BaseClasses:"
			Me.ProcessPrimaryTagPassthroughAttributes(Me.GetFinalExlusions("Text"), Nothing)
			uiWriter.RenderBeginAndEndTags(tagname & "QuickSelector", False)
			CreateQuickSelectorPage()
		End Sub


		Private Sub RenderLinkButton()
			If Me.ShouldSkipGeneration Then
				Me.WarnThatPartiallyBoundFVIsBeingSkipped()
				Return
			End If

			Me.AddIdAndRunat(Me.controlId)

			' CommandName defaults to Redirect unless it is set with or without the controlId:
			' prefix. RedirectURL is kept off the tag.
			If Not cdfAttributes.IsPropertyExists("CommandName", True) AndAlso Not cdfAttributes.IsPropertyExists(Me.controlId & ":CommandName", True) Then
				uiWriter.AddAttribute("CommandName", "Redirect", False)
			End If

			Me.ProcessPrimaryTagPassthroughAttributes(Me.GetFinalExlusions("Text", "RedirectURL"), Nothing)

			Me.uiWriter.RenderBeginAndEndTags("asp:LinkButton", False)
		End Sub

		Private Sub RenderPushButton()
			If Me.ShouldSkipGeneration Then
				Me.WarnThatPartiallyBoundFVIsBeingSkipped()
				Return
			End If

			Me.AddIdAndRunat(Me.controlId)
			' The same CommandName default as the link button applies to push buttons.
			If Not cdfAttributes.IsPropertyExists("CommandName", True) AndAlso Not cdfAttributes.IsPropertyExists(Me.controlId & ":CommandName", True) Then
				uiWriter.AddAttribute("CommandName", "Redirect", False)
			End If
			Me.ProcessPrimaryTagPassthroughAttributes(Me.GetFinalExlusions("Text"), Nothing)
			Me.uiWriter.RenderBeginAndEndTags("asp:Button", False)
		End Sub

		Private Sub RenderImageButton()
			If Me.ShouldSkipGeneration Then
				Me.WarnThatPartiallyBoundFVIsBeingSkipped()
				Return
			End If

			Me.AddIdAndRunat(Me.controlId)
			' The same CommandName default as the link button applies to image buttons.
			If Not cdfAttributes.IsPropertyExists("CommandName", True) AndAlso Not cdfAttributes.IsPropertyExists(Me.controlId & ":CommandName", True) Then
				uiWriter.AddAttribute("CommandName", "Redirect", False)
			End If
			Me.ProcessPrimaryTagPassthroughAttributes(Me.GetFinalExlusions("Text"), Nothing)

			Me.uiWriter.RenderBeginAndEndTags("asp:ImageButton", False)
		End Sub

		Private Sub RenderCheckBox()
			If Me.ShouldSkipGeneration Then
				Me.WarnThatPartiallyBoundFVIsBeingSkipped()
				Return
			End If

			Me.AddIdAndRunat(Me.controlId)
			' The checked and unchecked value properties are kept off the asp:CheckBox tag.
			Me.ProcessPrimaryTagPassthroughAttributes(Me.GetFinalExlusions("CheckedValue", "TreatOtherValuesasChecked", "UncheckedValue"), Nothing)
			Me.uiWriter.RenderBeginAndEndTags("asp:CheckBox", False)
		End Sub

		''' <summary>
		''' Writes the text between the control and a validator: ValSep:Text when set, otherwise a
		''' non-breaking space.
		''' </summary>
		Private Sub RenderStandardValidatorSeparator()
			Dim validationControlSeparator As String

			If Not cdfAttributes.IsPropertyExists("ValSep:Text", True) Then
				validationControlSeparator = "&nbsp;"
			Else
				validationControlSeparator = cdfAttributes.GetPropertyString("ValSep:Text", True)
			End If

			Me.uiWriter.Write(validationControlSeparator)
		End Sub

		''' <summary>
		''' Returns without output unless IsRendersRequiredValidatorControls allows it. The
		''' validator id is controlId plus RequiredFieldValidator, for example
		''' NameRequiredFieldValidator, and it validates GetControlNamePrefix plus controlId.
		''' </summary>
		Private Sub RenderStandardRequiredFieldValidator()
			If Not Me.IsRendersRequiredValidatorControls() Then
				Return
			End If

			Me.RenderStandardValidatorSeparator()

			Dim validatorId As String = Me.GetRequiredFieldValidatorId()
			Me.AddIdAndRunat(validatorId)

			Me.uiWriter.AddAttribute("ControlToValidate", GetControlNamePrefix() & Me.controlId, False)


			' The default message is the localized Val:ValueIsRequired text with FieldName
			' replaced by fieldDisplayName. An explicit validatorId:ErrorMessage property takes
			' its place.
			If Not cdfAttributes.IsPropertyExists(validatorId & ":ErrorMessage", True) Then
				Dim tokens As New Hashtable()

				tokens.Add("FieldName", Me.fieldDisplayName)
				Dim ValueIsRequired As String = Globalization.G10NRoutines.GetLocalizedString("Val:ValueIsRequired", tokens, False)
				Me.uiWriter.AddAttribute("ErrorMessage", ValueIsRequired, True)
				Me.uiWriter.WriteLine()
			End If

			Dim exclusions As String()
			' Text is excluded unless the validator has its own Text property. In that case the
			' base Exclusions list is used, so Text passes through.
			If cdfAttributes.IsPropertyExists(validatorId & ":Text", True) Then
				exclusions = Me.Exclusions
			Else
				exclusions = Me.GetFinalExlusions("Text")
			End If
			Me.ProcessPassthroughAttributes(validatorId, exclusions, Nothing)
			' Quick selectors get BaseClasses:SelectorValidator instead of the standard required
			' field validator.
			If Me.fieldType = "QuickSelector" Then
				Me.uiWriter.RenderBeginAndEndTags("BaseClasses:SelectorValidator", False)
			Else
				Me.uiWriter.RenderBeginAndEndTags("asp:RequiredFieldValidator", False)
			End If
		End Sub

		''' <summary>
		''' Written for every TextBox unless its validator's Enabled property reads FALSE in any
		''' letter case. The required validator, by contrast, needs Enabled to be set.
		''' </summary>
		Private Sub RenderStandardTextBoxMaxLengthValidator()
			If Me.fieldType <> "TextBox" Then
				'Textbox maxlength validator cannot be applied to other (non-TextBox) controls
				Return
			End If

			Dim validatorId As String = Me.GetTextBoxMaxLengthValidatorId()
			If cdfAttributes.IsPropertyExists(validatorId & ":Enabled", True) Then
				If StringUtils.InvariantUCase(cdfAttributes.GetPropertyString(validatorId & ":Enabled", True)) = "FALSE" Then
					'No TextBoxMaxLengthValidator control should be rendered for this control
					Return
				End If
			End If

			Me.RenderStandardValidatorSeparator()

			Me.AddIdAndRunat(validatorId)

			Me.uiWriter.AddAttribute("ControlToValidate", GetControlNamePrefix() & Me.controlId, False)

			' The default message is the localized Val:ValueTooLong text with the field's display
			' name; an explicit ErrorMessage property takes its place.
			If Not cdfAttributes.IsPropertyExists(validatorId & ":ErrorMessage", True) Then
				Dim tokens As New Hashtable()

				tokens.Add("FieldName", Me.fieldDisplayName)
				Dim ValueIsTooLong As String = Globalization.G10NRoutines.GetLocalizedString("Val:ValueTooLong", tokens, False)
				Me.uiWriter.AddAttribute("ErrorMessage", ValueIsTooLong, True)
				Me.uiWriter.WriteLine()
			End If

			Me.ProcessPassthroughAttributes(validatorId, Me.GetFinalExlusions("Text"), Nothing)

			Me.uiWriter.RenderBeginAndEndTags("BaseClasses:TextBoxMaxLengthValidator", False)
		End Sub

		''' <summary>
		''' Writes an ajax calendar extender bound to the text box. It returns without output on
		''' frameworks 1.0 and 2.0, for display styles other than TextBox, when Enabled is false,
		''' when DateSelectorType is absent, and when the selector type or the page option is none
		''' or None.
		''' </summary>
		Private Sub RenderAjaxDateSelectorLink(ByVal deviceSize As Cdf.Constants.DeviceSizeEnum)
			If AppInfoSettings.Current.GetFrameworkFromString() = DesignerSettings.WhichFrameworkVersion.v2_0 Then
				Return
			End If
			If AppInfoSettings.Current.GetFrameworkFromString() = DesignerSettings.WhichFrameworkVersion.v1_0 Then
				'not rendered for FX1.x applications
				Return
			End If

			If cdfAttributes.GetAttribute("FieldDisplayStyle", "") <> "TextBox" Then
				'calender extender should be rendered only for FieldDisplayStyle "TextBox"
				Return
			End If

			Dim dateSelectorLinkId As String = Me.GetAjaxDateSelectorLinkId
			Dim standardSelectorLinkId As String = Me.GetDateSelectorLinkId
			Dim popupButtonId As String = Me.GetAjaxDateSelectorImageButtonId
			Dim column As BaseClasses.Data.BaseColumn = Me.GetColumnObject()
			Dim isCalendarButtonRendered As Boolean = False
			Dim dateFormat As String = "d"

			Dim enabled As Boolean = True
			If cdfAttributes.IsPropertyExists("Enabled", True) Then
				Dim enabledProperty As String = StringUtils.InvariantLCase(cdfAttributes.GetPropertyString("Enabled", True))
				If enabledProperty = "false" Then
					enabled = False
				End If
			End If

			If enabled Then
				If cdfAttributes.IsPropertyExists("DateSelectorType", True) Then
					Dim calendarPropertyValue As String = cdfAttributes.GetPropertyString("DateSelectorType", True)
					If Not IsNothing(calendarPropertyValue) Then
						Select Case StringUtils.InvariantLCase(calendarPropertyValue)
							Case "none"
								Return
							' calendarwithbutton writes an image button, using the mobile icon on
							' small devices, and records it so the extender receives
							' PopupButtonID.
							Case "calendarwithbutton"
								' Calendar with button
								Me.uiWriter.WriteBeginTag("asp:ImageButton")
								Me.uiWriter.WriteAttribute("runat", "server")
								Me.uiWriter.WriteAttribute("ID", popupButtonId)
								If deviceSize = Cdf.Constants.DeviceSizeEnum.Small Then
									Me.uiWriter.WriteAttribute("ImageUrl", "../Images/MobileCalendar.png")
								Else
									Me.uiWriter.WriteAttribute("ImageUrl", "../Images/DateSelector.gif")
								End If
								Me.uiWriter.WriteAttribute("CausesValidation", "false")
								Me.uiWriter.WriteLine(">"c)
								Me.uiWriter.WriteEndTag("asp:ImageButton")

								isCalendarButtonRendered = True
							Case "default"
								' default uses the application's calendar option, switching to the
								' mobile page options when the master layout's device size is 0.
								Dim controlInPageOption As String = AppInfoSettings.Current.GetOptionValue("CalendarControl", "GeneralAppOptions/WebPageOptions/PageControls")
								Dim masterPagePath As String = ""
								Dim pageLayoutFilePath = Me.InstanceDefinition.GetMasterLayout()
								If (Me.InstanceDefinition.IsSelfAttributeExisting("MasterLayout")) Then
									masterPagePath = Me.InstanceDefinition.GetSelfAttribute("MasterLayout")
									masterPagePath.Replace("/", "\")
									Dim masterPageLayoutFile = masterPagePath.Replace("../Master Pages/", "")
									Dim masterLayoutDeviceWidth = DesignerUI.PageBuilder.PageUtils.GetMasterPageDeviceSize(masterPageLayoutFile, False)
									If masterLayoutDeviceWidth = 0 Then
										controlInPageOption = AppInfoSettings.Current.GetOptionValue("CalendarControl", "GeneralAppOptions/MobilePageOptions/PageControls")
									End If
								End If

								If controlInPageOption = "Calendar with button" Then
									Me.uiWriter.WriteBeginTag("asp:ImageButton")
									Me.uiWriter.WriteAttribute("runat", "server")
									Me.uiWriter.WriteAttribute("ID", popupButtonId)
									If deviceSize = Cdf.Constants.DeviceSizeEnum.Small Then
										Me.uiWriter.WriteAttribute("ImageUrl", "../Images/MobileCalendar.png")
									Else
										Me.uiWriter.WriteAttribute("ImageUrl", "../Images/DateSelector.gif")
									End If
									Me.uiWriter.WriteAttribute("CausesValidation", "false")
									Me.uiWriter.WriteLine(">"c)
									Me.uiWriter.WriteEndTag("asp:ImageButton")

									isCalendarButtonRendered = True
								ElseIf controlInPageOption = "None" Then
									Return
								End If
						End Select
					End If

					' Selector values other than none, including unrecognized ones, reach this
					' point; only the two button cases above add PopupButtonID.
					Me.uiWriter.WriteBeginTag("Selectors:CalendarExtendarClass")
					Me.uiWriter.WriteAttribute("runat", "server")
					Me.uiWriter.WriteAttribute("ID", dateSelectorLinkId)
					Me.uiWriter.WriteAttribute("TargetControlID", GetControlNamePrefix() & Me.controlId)
					If deviceSize = Cdf.Constants.DeviceSizeEnum.Small Then
						Me.uiWriter.WriteAttribute("CssClass", "MyCalendarMobile")
						Me.uiWriter.WriteAttribute("OnClientShown", "mobileCalendarShown")
						Me.uiWriter.WriteAttribute("PopupPosition", "BottomLeft")
					Else
						Me.uiWriter.WriteAttribute("CssClass", "MyCalendar")
					End If
					If isCalendarButtonRendered Then
						Me.uiWriter.WriteAttribute("PopupButtonID", popupButtonId)
					End If
					' Lowercase mm is turned into MM, so dd/mm/yyyy becomes dd/MM/yyyy. Formats
					' rejected by IsValidDateFormatForAjaxCalendar become d.
					dateFormat = Me.GetDateFormat(column).Replace("mm", "MM")
					If (Not Me.IsValidDateFormatForAjaxCalendar(dateFormat)) Then
						dateFormat = "d"
					End If
					Me.uiWriter.WriteAttribute("Format", dateFormat)
					Me.uiWriter.WriteLine(">"c)
					Me.uiWriter.WriteEndTag("Selectors:CalendarExtendarClass")
				End If
			End If

		End Sub

		''' <summary>
		''' Writes a Selectors:FvDsHyperLink that targets the text box. Its text defaults to the
		''' localized DS:Text or to select, a Visible False on the control is copied over, and
		''' Format comes from DataFormat or the column's display format.
		''' </summary>
		Private Sub RenderStandardDateSelectorLink()
			Dim dateSelectorLinkId As String = Me.GetDateSelectorLinkId()

			Me.AddIdAndRunat(dateSelectorLinkId)

			Me.uiWriter.AddAttribute("ControlToUpdate", GetControlNamePrefix() & Me.controlId, False)

			If Not cdfAttributes.IsPropertyExists(dateSelectorLinkId & ":Text", True) Then
				Dim tempString As String

				tempString = Globalization.G10NRoutines.GetLocalizedString("DS:Text", New Hashtable(), True)
				If Len(tempString) < 1 Then
					tempString = "select"
				End If

				Me.uiWriter.AddAttribute("Text", tempString, True)
			End If

			If Not cdfAttributes.IsPropertyExists(dateSelectorLinkId & ":Visible", True) Then
				Dim visibleValue As String
				If cdfAttributes.IsPropertyExists("Visible", True) Then
					visibleValue = cdfAttributes.GetPropertyString("Visible", True)
				ElseIf cdfAttributes.IsPropertyExists(Me.controlId & ":Visible", True) Then
					visibleValue = cdfAttributes.GetPropertyString(Me.controlId & ":Visible", True)
				Else
					visibleValue = Nothing
				End If

				If Not IsNothing(visibleValue) Then
					Select Case StringUtils.InvariantLCase(visibleValue)
						Case "true"
							' this is the default value for the fvHyperlink control
						Case "false"
							Me.uiWriter.AddAttribute("Visible", "False", False)
					End Select
				End If
			End If
			Dim column As BaseClasses.Data.BaseColumn
			If cdfAttributes.IsPropertyExists("DataFormat", True) Then
				Me.uiWriter.AddAttribute("Format", cdfAttributes.GetPropertyString("DataFormat", False), False)
			Else
				column = Me.GetColumnObject()
				If Not IsNothing(column) Then
					Me.uiWriter.AddAttribute("Format", column.ToDisplayStringFormat, False)
				End If
			End If

			Me.ProcessPassthroughAttributes(dateSelectorLinkId, Me.GetFinalExlusions("Text"), Nothing)

			Me.uiWriter.RenderBeginAndEndTags("Selectors:FvDsHyperLink", False)
		End Sub

		''' <summary>
		''' Validator and selector ids append a fixed suffix to controlId; the two ajax ids also
		''' prepend GetControlNamePrefix to match the prefixed control id they target.
		''' </summary>
		Private Function GetRequiredFieldValidatorId() As String
			Return Me.controlId & "RequiredFieldValidator"
		End Function

		Private Function GetTextBoxMaxLengthValidatorId() As String
			Return Me.controlId & "TextBoxMaxLengthValidator"
		End Function

		Private Function GetFieldValueValidatorId() As String
			Return Me.controlId & "FieldValueValidator"
		End Function


		Private Function GetRecordControlCustomValidatorId() As String
			Return Me.controlId & "RecordControlCustomValidator"
		End Function

		Private Function GetCustomValidatorId() As String
			Return Me.controlId & "CustomValidator"
		End Function

		''' <summary>
		''' For example, controlId Name at nesting level 2 gives NameRecord2.
		''' </summary>
		Private Function GetRecordControlId(ByVal controlNestingLevel As Integer) As String
			Return Me.controlId & "Record" & controlNestingLevel
		End Function

		Private Function GetLargeListSelectorLinkId() As String
			Return Me.controlId & "FvLlsHyperLink"
		End Function

		Private Function GetDateSelectorLinkId() As String
			Return Me.controlId & "FvDsHyperLink"
		End Function

		Private Function GetAjaxDateSelectorLinkId() As String
			Return GetControlNamePrefix() & Me.controlId & "CalendarExtender"
		End Function

		Private Function GetAjaxDateSelectorImageButtonId() As String
			Return GetControlNamePrefix() & Me.controlId & "PopupButton"
		End Function

		''' <summary>
		''' Returns the InternalUse:DataSource property, or Nothing when it is absent.
		''' </summary>
		Protected Overridable Function GetDataSource() As String
			If cdfAttributes.IsPropertyExists("InternalUse:DataSource", True) Then
				Return cdfAttributes.GetPropertyString("InternalUse:DataSource", True)
			End If
			Return Nothing
		End Function

		''' <summary>
		''' Derives a default visible width in characters from the column type and length set, with
		''' the length set cut at the decimal point so 10.2 becomes 10. Number columns without a
		''' fixed integer size get min(20, n + 4 + n/4): 10 gives 10 + 4 + 2 = 16. Currency and
		''' Percentage add 7 instead: 18 gives 18 + 7 + 4 = 29, capped at 20.
		''' </summary>
		Friend Shared Function CalculateDefaultVisibleWidth(ByVal column As ColumnDefinition) As String
			Dim lengthSetString As String
			Dim maxLengthString As String
			Dim maxLength As String

			If Len(column.LengthSet) > 0 Then
				Dim pointIndex As Integer
				pointIndex = column.LengthSet.IndexOf("."c)
				If pointIndex < 0 Then
					lengthSetString = column.LengthSet
				Else
					lengthSetString = column.LengthSet.Substring(0, pointIndex)
				End If
			End If

			Select Case column.Type
				Case "Boolean"
					maxLengthString = "5"
				Case "Credit Card Date", "Date"
					maxLengthString = "20"
				Case "Workflow ID", "User ID"
					maxLengthString = "15"
				Case "Number", "Latitude", "Longitude"
					' Integer database types get fixed widths by size, whatever the length set
					' says.
					Select Case BaseClasses.Data.DataTypes.DbTypeToOleDbType(column.DatabaseType, column.TableDef.Connection.TypeOfServer)
						Case System.Data.OleDb.OleDbType.BigInt, System.Data.OleDb.OleDbType.UnsignedBigInt
							maxLengthString = "25"
						Case System.Data.OleDb.OleDbType.Integer, System.Data.OleDb.OleDbType.UnsignedInt
							maxLengthString = "14"
						Case System.Data.OleDb.OleDbType.SmallInt, System.Data.OleDb.OleDbType.UnsignedSmallInt
							maxLengthString = "7"
						Case System.Data.OleDb.OleDbType.TinyInt, System.Data.OleDb.OleDbType.UnsignedTinyInt
							maxLengthString = "4"
						Case Else
							If IsNumeric(lengthSetString) Then
								maxLengthString = Math.Min(20, CInt(lengthSetString) + 4 + CInt(CDbl(lengthSetString) / 4))
							End If
					End Select
				Case "Currency", "Percentage"
					If IsNumeric(lengthSetString) Then
						maxLengthString = Math.Min(20, CInt(lengthSetString) + 7 + CInt(CDbl(lengthSetString) / 4))
					End If
				Case "Credit Card Number"
					maxLengthString = "20"
				Case "Unique Identifier"
					maxLengthString = "40"
				Case "USA State"
					maxLengthString = "20"
				' Text-like types use the length set, capped at 40 for the modern family or 50
				' otherwise, so 100 gives 40 or 50. A non-numeric length set gives 20.
				Case "String", "Country", "File", "Password", "USA Phone Number", "USA Zip Code"
					If IsNumeric(lengthSetString) Then
						If SharedUtils.IsModernFamily() Then
							maxLengthString = Math.Min(40, CType(lengthSetString, Integer))
						Else
							maxLengthString = Math.Min(50, CType(lengthSetString, Integer))
						End If
					Else
						maxLengthString = "20"
					End If
				Case "Email"
					If IsNumeric(lengthSetString) Then
						If SharedUtils.IsModernFamily() Then
							maxLengthString = Math.Min(40, CType(lengthSetString, Integer))
						Else
							maxLengthString = Math.Min(50, CType(lengthSetString, Integer))
						End If
					Else
						maxLengthString = "20"
					End If
				Case "Web Url"
					If IsNumeric(lengthSetString) Then
						maxLengthString = Math.Min(120, CType(lengthSetString, Integer))
					Else
						maxLengthString = "20"
					End If
				Case "Very Large String"
					If SharedUtils.IsModernFamily() Then
						maxLengthString = Math.Min(40, CType(lengthSetString, Integer))
					Else
						maxLengthString = Math.Min(50, CType(lengthSetString, Integer))
					End If
				Case Else
					maxLengthString = Nothing
			End Select

			' Final guard: a zero, negative or non-numeric result returns Nothing.
			If IsNumeric(maxLengthString) AndAlso CType(maxLengthString, Double) > 0 Then
				maxLength = maxLengthString
			End If

			Return maxLength
		End Function

		''' <summary>
		''' Skips only when no column resolves and there is also no Field property. This checks a
		''' property, not the Field attribute that RenderPrimaryTag requires.
		''' </summary>
		Private Function ShouldSkipGeneration() As Boolean
			If (Me.GetColumnObject() Is Nothing) AndAlso (Not cdfAttributes.IsPropertyExists("Field", False)) Then
				Return True
			End If
			Return False
		End Function

		''' <summary>
		''' Resolves the Table attribute through the table loader. A missing attribute or any
		''' exception returns Nothing.
		''' </summary>
		Private Function GetTableObject() As BaseClasses.Data.TableDefinition
			Try
				Dim tableName As String
				If cdfAttributes.IsAttributePresent("Table") Then
					tableName = cdfAttributes.GetAttribute("Table", Nothing)
				End If
				If Len(tableName) > 0 Then
					Dim table As BaseClasses.Data.TableDefinition
					Dim loader As TableDefinitionLoader = Me.GetTableLoader()
					table = loader.GetTableDefinition(tableName)
					Return table
				End If
			Catch ex As Exception
			End Try
			Return Nothing
		End Function

		''' <summary>
		''' Looked up again on every call; nothing is cached. Non-virtual tables try the internal
		''' name first and then any name, while virtual tables try any name only. Returns Nothing
		''' when the table is missing or an exception occurs.
		''' </summary>
		Private Function GetColumnObject() As BaseClasses.Data.BaseColumn
			Try
				Dim table As BaseClasses.Data.TableDefinition = Me.GetTableObject()
				If Not IsNothing(table) Then
					Dim columnName As String
					If cdfAttributes.IsAttributePresent("Field") Then
						columnName = cdfAttributes.GetAttribute("Field", Nothing)
					End If
					Dim column As BaseClasses.Data.BaseColumn = Nothing
					If table.TableType <> BaseClasses.Data.TableDefinition.TableTypes.Virtual Then
						column = table.ColumnList.GetByInternalName(columnName)
						If IsNothing(column) Then
							column = table.ColumnList.GetByAnyName(columnName)
						End If
					Else
						column = table.ColumnList.GetByAnyName(columnName)
					End If

					Return column
				End If
			Catch ex As Exception
			End Try
			Return Nothing
		End Function

		Private Function IsFieldNonCompositeFK() As Boolean
			Dim column As BaseClasses.Data.BaseColumn = Me.GetColumnObject()
			If Not IsNothing(column) Then
				Return column.IsNonCompositeForeignKeyElement()
			End If
			Return False
		End Function

		''' <summary>
		''' True for date-time columns unless the database type is time-only, so time columns get no
		''' date selector and no date buttons.
		''' </summary>
		Private Function IsFieldDateType() As Boolean
			Dim column As BaseClasses.Data.BaseColumn = Me.GetColumnObject()

			If Not IsNothing(column) AndAlso column.IsColumnValueTypeDateTime() Then
				If BaseClasses.Data.DataTypes.IsDbTypeTime(column.DbDataType) Then
					Return False
				End If

				Return True

			End If

			Return False
		End Function

		Private Function IsFieldCurrencyType() As Boolean
			Dim column As BaseClasses.Data.BaseColumn = Me.GetColumnObject()

			If Not IsNothing(column) Then
				Return column.ColumnType = BaseClasses.Data.BaseColumn.ColumnTypes.Currency
			End If

			Return False
		End Function

		Private Function IsFieldCreditCardDateType() As Boolean
			Dim column As BaseClasses.Data.BaseColumn = Me.GetColumnObject()

			If Not IsNothing(column) Then
				Return column.ColumnType = BaseClasses.Data.BaseColumn.ColumnTypes.Credit_Card_Date
			End If

			Return False
		End Function

		Private Function IsFieldNumberType() As Boolean
			Dim column As BaseClasses.Data.BaseColumn = Me.GetColumnObject()

			If Not IsNothing(column) Then
				Return column.ColumnType = BaseClasses.Data.BaseColumn.ColumnTypes.Number
			End If

			Return False
		End Function

		''' <summary>
		''' Defaults to true when the attribute is absent.
		''' </summary>
		Private Function IsAutoGenerateItems() As Boolean
			Dim isAutoGenerateOptions As Boolean = True

			If cdfAttributes.IsAttributePresent("AutoGenerateItems") Then
				isAutoGenerateOptions = Boolean.Parse(cdfAttributes.GetAttribute("AutoGenerateItems", Nothing))
			End If
			Return isAutoGenerateOptions
		End Function

		''' <summary>
		''' Overridable. It returns _GenerateValidator, which the editor renderers clear.
		''' </summary>
		Friend Overridable Function IsRendersValidatorControls() As Boolean
			Return Me._GenerateValidator
		End Function

		''' <summary>
		''' True only for the drop-down, text box, quick selector, file upload and radio list
		''' styles, when validators are on, and when the required validator's Enabled property
		''' exists and is not FALSE. File uploads also need framework 2.0 or 3.5.
		''' </summary>
		Private Function IsRendersRequiredValidatorControls() As Boolean
			If Not IsRendersValidatorControls() Then
				Return False
			End If

			Select Case fieldType
				Case "DropDownList", "TextBox", "QuickSelector", "FileUpload", "RadioButtonList"
				Case Else
					Return False
			End Select

			If StringUtils.InvariantUCase(fieldType).Equals(StringUtils.InvariantUCase("FileUpload")) Then
				If Not (ApplicationFunctions.IsFrameWork20() OrElse ApplicationFunctions.IsFrameWork35()) Then
					Return False
				End If
			End If

			Dim requiredFieldValidatorId As String = Me.GetRequiredFieldValidatorId

			If Not cdfAttributes.IsPropertyExists(requiredFieldValidatorId & ":Enabled", True) Then
				Return False
			End If

			If StringUtils.InvariantUCase(cdfAttributes.GetPropertyString(requiredFieldValidatorId & ":Enabled", True)) = "FALSE" Then
				Return False
			End If

			Return True
		End Function

		''' <summary>
		''' Reads the calendar option for web pages, or for mobile pages when the master layout's
		''' device size is 0. None gives False; otherwise the result is True only for a TextBox
		''' display style on a date column.
		''' </summary>
		Friend Overridable Function IsRendersWithDateSelectorLink() As Boolean
			Dim pageWithAjaxCalendar As String = AppInfoSettings.Current.GetOptionValue("CalendarControl", "GeneralAppOptions/WebPageOptions/PageControls")
			Dim masterPagePath As String = ""
			Dim pageLayoutFilePath = Me.InstanceDefinition.GetMasterLayout()
			Dim displayStyleForQickSelector As String = ""
			If (Me.InstanceDefinition.IsSelfAttributeExisting("MasterLayout")) Then
				masterPagePath = Me.InstanceDefinition.GetSelfAttribute("MasterLayout")
				masterPagePath.Replace("/", "\")
				Dim masterPageLayoutFile = masterPagePath.Replace("../Master Pages/", "")
				Dim masterLayoutDeviceWidth = DesignerUI.PageBuilder.PageUtils.GetMasterPageDeviceSize(masterPageLayoutFile, False)
				If masterLayoutDeviceWidth = 0 Then
					pageWithAjaxCalendar = AppInfoSettings.Current.GetOptionValue("CalendarControl", "GeneralAppOptions/MobilePageOptions/PageControls")
				End If
			End If
			If pageWithAjaxCalendar = "None" Then
				Return False
			End If
			If (cdfAttributes.IsAttributePresent("FieldDisplayStyle")) Then
				displayStyleForQickSelector = cdfAttributes.GetAttribute("FieldDisplayStyle", Nothing)
			End If
			Select Case displayStyleForQickSelector
				Case "TextBox"
					If Me.IsFieldDateType Then
						Return True
					End If
			End Select

			Return False

		End Function

		Private Function WarnThatPartiallyBoundFVIsBeingSkipped() As Object
			Return Nothing
		End Function

	End Class

End Namespace
